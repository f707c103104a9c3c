<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.WebiTimer" %>
<!DOCTYPE html>
<html>
<head><title>Timer</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="watch" runat="server">
<asp:HiddenField ID="HiddenField1" runat="server" />
<asp:Panel ID="pnlTB" runat="server">
<asp:ImageButton ID="btnNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdStart" runat="server" AlternateText="Start" /><asp:LinkButton ID="lnkStart" runat="server" Text="Start" />
<asp:ImageButton ID="cmdStop" runat="server" AlternateText="Stop" /><asp:LinkButton ID="lnkStop" runat="server" Text="Stop" />
<asp:ImageButton ID="btnClear" runat="server" AlternateText="Clear" /><asp:LinkButton ID="lnkClear" runat="server" Text="Clear" />
<asp:ImageButton ID="btnLog" runat="server" AlternateText="Log" /><asp:LinkButton ID="lnkLog" runat="server" Text="Log" />
<asp:Image ID="btnHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="btnClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlMain" runat="server">
<asp:TextBox ID="time" runat="server" Text="00:00:00" ReadOnly="true" />
<asp:Label ID="Label1" runat="server" /> <asp:Label ID="lblHrs" runat="server" Text="Hrs" /><asp:ListBox ID="lbHrs" runat="server" /> <asp:Label ID="lblMins" runat="server" Text="Mins" /><asp:ListBox ID="lbMins" runat="server" /> <asp:Label ID="lblSecs" runat="server" Text="Secs" /><asp:ListBox ID="lbSecs" runat="server" /><br />
<asp:Label ID="lbl_AdjTime" runat="server" Text="Time:" /> <asp:TextBox ID="txtTime" runat="server" Text="0" /> <asp:Label ID="lbl_hrs1" runat="server" Text="hrs" /> <a id="lnk1" href="#"></a>
<asp:Label ID="lbl_beep" runat="server" Text="Beep after:" /> <asp:TextBox ID="txtBeep" runat="server" /> <asp:CheckBox ID="chkRem" runat="server" Text="Remember" />
<asp:TextBox ID="txtStartTime" runat="server" Style="display:none" /> <asp:TextBox ID="txtMinTimeIncrement" runat="server" Style="display:none" /><br />
<asp:Label ID="lbl_date" runat="server" Text="Date:" />
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddDay" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddYear" runat="server"><asp:ListItem>1980</asp:ListItem><asp:ListItem>1981</asp:ListItem><asp:ListItem>1982</asp:ListItem><asp:ListItem>1983</asp:ListItem><asp:ListItem>1984</asp:ListItem><asp:ListItem>1985</asp:ListItem><asp:ListItem>1986</asp:ListItem><asp:ListItem>1987</asp:ListItem><asp:ListItem>1988</asp:ListItem><asp:ListItem>1989</asp:ListItem><asp:ListItem>1990</asp:ListItem><asp:ListItem>1991</asp:ListItem><asp:ListItem>1992</asp:ListItem><asp:ListItem>1993</asp:ListItem><asp:ListItem>1994</asp:ListItem><asp:ListItem>1995</asp:ListItem><asp:ListItem>1996</asp:ListItem><asp:ListItem>1997</asp:ListItem><asp:ListItem>1998</asp:ListItem><asp:ListItem>1999</asp:ListItem><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem></asp:DropDownList>
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="&lt;" /><asp:LinkButton ID="lnkToday" runat="server" Text="Today" /><asp:LinkButton ID="lnkNextDay" runat="server" Text="&gt;" /><br />
<asp:Label ID="lbl_Project" runat="server" /> <asp:TextBox ID="txtempProj" runat="server" AutoPostBack="true" /> <asp:Image ID="lstProject" runat="server" AlternateText="List" /> <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" /><br />
<asp:Label ID="lbl_ProjName" runat="server" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
<asp:Label ID="lbl_emp" runat="server" /> <asp:TextBox ID="txtempproj2" runat="server" /> <asp:Image ID="lstEmp" runat="server" AlternateText="List" /><br />
<asp:Label ID="lbl_Activity" runat="server" /> <asp:TextBox ID="txtActivity" runat="server" /> <asp:Image ID="lstActivity" runat="server" AlternateText="List" /><br />
<asp:Label ID="lbl_ActDesc" runat="server" /> <asp:TextBox ID="txtTEDescription" runat="server" /><br />
<asp:Panel ID="btnInfo" runat="server">
<asp:Label ID="lbl_BR" runat="server" Text="Bill rate:" /> <asp:TextBox ID="txtBR" runat="server" /> <asp:Label ID="lbl_CR" runat="server" Text="Cost rate:" /> <asp:TextBox ID="txtCR" runat="server" />
<asp:Label ID="lbl_tax1" runat="server" Text="Tax 1:" /> <asp:TextBox ID="TxtTax1" runat="server" /> <asp:Label ID="lbl_tax2" runat="server" Text="Tax 2:" /> <asp:TextBox ID="TxtTax2" runat="server" /> <asp:Label ID="lbl_tax3" runat="server" Text="Tax 3:" /> <asp:TextBox ID="TxtTax3" runat="server" />
</asp:Panel>
<asp:Panel ID="btnMore" runat="server">
<asp:CheckBox ID="chkBhrs" runat="server" Text="Billable hours:" /> <asp:TextBox ID="txtBhrs" runat="server" />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /> <asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /> <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" />
<asp:CheckBox ID="chkFlag1" runat="server" /> <asp:CheckBox ID="chkFlag2" runat="server" /> <asp:CheckBox ID="chkFlag3" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlMemo" runat="server"><asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtTEMemo" runat="server" /></asp:Panel>
<asp:Label ID="lblStatus" runat="server" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
