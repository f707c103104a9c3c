<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ProjectControl2.Project_ProjectControl2" %>
<!DOCTYPE html>
<html>
<head><title>Allocate Hours and Units</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="lineid" runat="server" />
<asp:Panel ID="panelmain" runat="server">
<asp:Label ID="lblViewBy" runat="server" Text="View by:" /> <asp:DropDownList ID="ddViewBy" runat="server" AutoPostBack="true" />
<asp:CheckBox ID="chk_Vendor" runat="server" Text="Show vendors" AutoPostBack="true" Visible="false" /><br />
<asp:Label ID="lblProjectID" runat="server" /> <asp:TextBox ID="txtProject" runat="server" AutoPostBack="true" />
<asp:Image ID="imgList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="lblProjectGroup" runat="server" />
<asp:Label ID="lblEmployeeID" runat="server" /> <asp:TextBox ID="txtEmployee" runat="server" AutoPostBack="true" />
<asp:Image ID="imglstEmp" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:TextBox ID="txtIsEmpGroup" runat="server" style="display:none" /><br />
<asp:Label ID="Label11" runat="server" />
</asp:Panel>
<asp:Panel ID="panelmain2" runat="server">
<asp:Label ID="lblActivity" runat="server" /> <asp:TextBox ID="txtActivity" runat="server" />
<asp:Image ID="imgLstAct" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:TextBox ID="txtIsGroup" runat="server" style="display:none" />
<asp:Label ID="lblControlHrs" runat="server" Text="Control Hours:" /> <asp:TextBox ID="txtControlHours" runat="server" /><br />
<asp:Label ID="lblExpense" runat="server" /> <asp:TextBox ID="txtExpense" runat="server" />
<asp:Image ID="imgLstExp" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="lblControlUnits" runat="server" Text="Control Units:" /> <asp:TextBox ID="txtControlUnits" runat="server" /><br />
<asp:Label ID="lblStartDate" runat="server" Text="Start Date:" /> <asp:DropDownList ID="ddStartMonth" runat="server"><asp:ListItem>MM</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddStartDay" runat="server"><asp:ListItem>DD</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddStartYear" runat="server"><asp:ListItem>YYYY</asp:ListItem><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem><asp:ListItem>2037</asp:ListItem><asp:ListItem>2038</asp:ListItem><asp:ListItem>2039</asp:ListItem><asp:ListItem>2040</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblEndDate" runat="server" Text="End Date:" /> <asp:DropDownList ID="ddEndMonth" runat="server"><asp:ListItem>MM</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddEndDay" runat="server"><asp:ListItem>DD</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddEndYear" runat="server"><asp:ListItem>YYYY</asp:ListItem><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem><asp:ListItem>2037</asp:ListItem><asp:ListItem>2038</asp:ListItem><asp:ListItem>2039</asp:ListItem><asp:ListItem>2040</asp:ListItem></asp:DropDownList><br />
<asp:Label ID="InfoLabel" runat="server" />
</asp:Panel>
<asp:DataGrid ID="gridEmpControlData" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Select" />
<asp:BoundColumn DataField="LineID" HeaderText="Line" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" SortExpression="ProjectID" />
<asp:BoundColumn DataField="ID" HeaderText="ID" SortExpression="ID" />
<asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" />
<asp:TemplateColumn HeaderText="Expense"><ItemTemplate><asp:CheckBox ID="chkIsExpense" runat="server" Enabled="false" Checked='<%# Convert.ToBoolean(Eval("IsExpense")) %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="IsEmployeeGroup" HeaderText="Employee Group" />
<asp:BoundColumn DataField="IsItemGroup" HeaderText="Item Group" />
<asp:BoundColumn DataField="StartDate" HeaderText="Start Date" SortExpression="StartDate" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="EndDate" HeaderText="End Date" SortExpression="EndDate" DataFormatString="{0:d}" />
</Columns>
</asp:DataGrid>
<asp:Panel ID="pannelTB" runat="server">
<asp:ImageButton ID="btnNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="btnSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" Visible="false" /> <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" Visible="false" />
<asp:ImageButton ID="cmddelete" runat="server" AlternateText="Delete" /> <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="btnRefresh" runat="server" AlternateText="Refresh" /> <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="btnPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="btnHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="btnClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
