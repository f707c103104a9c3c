<%@ Page Language="C#" AutoEventWireup="false" Inherits="Mobile_mExpViewer" %>
<!DOCTYPE html>
<html>
<head><title>Expenses</title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlAddEditTE" runat="server">
  <asp:HyperLink ID="HyperLink1" runat="server" Text="New" NavigateUrl="mAddEditEL.aspx" />
  <asp:HyperLink ID="lnlMemu" runat="server" Text="Menu" NavigateUrl="mNavigator.aspx" />
  <asp:HyperLink ID="lnkLogout" runat="server" Text="Logout" NavigateUrl="Default.aspx" /><br />
  <asp:Label ID="lblPeriod" runat="server" Text="Period:" />
  <asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="True"><asp:ListItem>Today</asp:ListItem><asp:ListItem Selected="True">This Week</asp:ListItem><asp:ListItem>Last Week</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>All Dates</asp:ListItem></asp:DropDownList>
  <asp:Button ID="cmdRefresh" runat="server" Text="Refresh" />
  <asp:DataGrid ID="gridEL" runat="server" AutoGenerateColumns="False" AllowPaging="True" AllowCustomPaging="True" AllowSorting="True" PageSize="10">
    <PagerStyle Mode="NumericPages" />
    <Columns>
      <asp:BoundColumn DataField="ELDate" HeaderText="Date" SortExpression="ELDate" DataFormatString="{0:d}" />
      <asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="ProjectID" />
      <asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
      <asp:BoundColumn DataField="ELDescription" HeaderText="Description" />
      <asp:BoundColumn DataField="ELCost" HeaderText="Amount" SortExpression="ELChgAmt" />
      <asp:TemplateColumn><ItemTemplate><asp:LinkButton runat="server" CommandName="Edit" CommandArgument='<%# Eval("ELID") %>' Text="Edit" /> <asp:LinkButton runat="server" CommandName="Delete" CommandArgument='<%# Eval("ELID") %>' Text="Delete" /></ItemTemplate></asp:TemplateColumn>
    </Columns>
  </asp:DataGrid>
  <asp:Label ID="lblmessage" runat="server" />
</asp:Panel>
</form>
</body>
</html>
