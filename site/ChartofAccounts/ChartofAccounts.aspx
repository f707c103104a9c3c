<%@ Page AutoEventWireup="false" Language="C#" Inherits="ChartOfAccounts_ChartOfAccounts" %>
<!DOCTYPE html>
<html>
<head><title>Chart of Accounts</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlToolBar" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="LnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /> <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" /> <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="LnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="CmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlAccountTree" runat="server"><asp:Label ID="Label8" runat="server" Text="Accounts" /><asp:TreeView ID="TreeView1" runat="server" /></asp:Panel>
<asp:Panel ID="pnlAccountEdit" runat="server"><asp:Label ID="Label10" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Account Type:" /> <asp:DropDownList ID="DDAcctype" runat="server" AutoPostBack="true" /><br />
<asp:Label ID="Label9" runat="server" Text="Account No:" /> <asp:TextBox ID="txtaccno" runat="server" /> <asp:Label ID="lblNewGroupID" runat="server" /><br />
<asp:Label ID="Label2" runat="server" Text="Account Name:" /> <asp:TextBox ID="txtaccname" runat="server" /><br />
<asp:Label ID="Label3" runat="server" Text="Sub-account of:" /> <asp:DropDownList ID="DDSubAcctOf" runat="server" /><br />
<asp:Label ID="Label4" runat="server" Text="Opening Balance:" /> <asp:TextBox ID="txtaccBlnc" runat="server" /> <asp:Label ID="Label5" runat="server" Text="as of" /> <asp:DropDownList ID="cmbMonth" runat="server"><asp:ListItem>MM</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="cmbDay" runat="server"><asp:ListItem>DD</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="cmbYear" runat="server"><asp:ListItem>YYYY</asp:ListItem><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem></asp:DropDownList><br />
<asp:Label ID="Label6" runat="server" Text="Inactive:" /> <asp:CheckBox ID="chkinactive" runat="server" Text="" /><br />
<asp:Label ID="Label7" runat="server" Text="Description:" /> <asp:TextBox ID="txtaccDescrpsn" runat="server" TextMode="MultiLine" />
</asp:Panel><asp:HiddenField ID="txtDecPlaces" runat="server" />
</form>
</body>
</html>
