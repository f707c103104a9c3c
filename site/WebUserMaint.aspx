<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.UserManagement" %>
<!DOCTYPE html>
<html>
<head><title>Manage Web Users</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlTop" runat="server">
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="ibtnSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="ilnkbtnSave" runat="server" Text="Save" />
  <asp:ImageButton ID="ibtnRefresh" runat="server" AlternateText="Refresh" /><asp:LinkButton ID="ilnkbtnRefresh" runat="server" Text="Refresh" />
  <asp:ImageButton ID="ibtnReturn" runat="server" AlternateText="Close" /><asp:LinkButton ID="ilnkbtnReturn" runat="server" Text="Close" />
  <asp:Label ID="lblRows" runat="server" Text="Rows:" />
  <asp:DropDownList ID="ddRows" runat="server" AutoPostBack="True"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem></asp:DropDownList>
  <asp:Label ID="lblShow" runat="server" Text="Show:" />
  <asp:DropDownList ID="ddShowList" runat="server" AutoPostBack="True"><asp:ListItem>All</asp:ListItem><asp:ListItem>Employees Only</asp:ListItem><asp:ListItem>Vendors Only</asp:ListItem><asp:ListItem>Web Users Only</asp:ListItem></asp:DropDownList>
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="Label1" runat="server" Text="Licenses:" /><asp:TextBox ID="itxtnoOfLicense" runat="server" ReadOnly="True" />
  <asp:Label ID="Label2" runat="server" Text="Assigned:" /><asp:TextBox ID="itxtNoOfAssignedUsers" runat="server" ReadOnly="True" />
  <asp:Label ID="Label3" runat="server" Text="Available:" /><asp:TextBox ID="itxtNoOfAvailableLicense" runat="server" ReadOnly="True" />
</asp:Panel>
<asp:DataGrid ID="igridWebUsers" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowSorting="True" PageSize="10">
  <Columns>
    <asp:TemplateColumn HeaderText="Web User" SortExpression="IsRenneLinUser"><ItemTemplate> <asp:CheckBox ID="ichkWebUsers" runat="server" /></ItemTemplate></asp:TemplateColumn>
    <asp:BoundColumn DataField="EmployeeID" HeaderText="ID" SortExpression="EmployeeID" />
    <asp:BoundColumn DataField="EmpLName" HeaderText="Last Name" SortExpression="EmpLName" />
    <asp:BoundColumn DataField="EmpFName" HeaderText="First Name" SortExpression="EmpFName" />
  </Columns>
</asp:DataGrid>
</form>
</body>
</html>
