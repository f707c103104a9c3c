<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Employee_Employee" %>
<html>
<head><title>Employees</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:TextBox ID="txtFind" runat="server" /><asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Label ID="Label2" runat="server" Text="Rows:" /><asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
<asp:CheckBox ID="chk_Status" runat="server" Text="Show active only" AutoPostBack="true" />
<asp:Panel ID="pnlBottom" runat="server">
<asp:DataGrid ID="gridEmp" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Select" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee ID" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
<asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
<asp:BoundColumn DataField="EmpDepartment" HeaderText="Department" SortExpression="EmpDepartment" />
<asp:BoundColumn DataField="EmpTitle" HeaderText="Title" SortExpression="EmpTitle" />
<asp:BoundColumn DataField="Status" HeaderText="Status" SortExpression="Status" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</asp:Panel>
</form>
</body>
</html>
