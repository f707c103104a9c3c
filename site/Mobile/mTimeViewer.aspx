<%@ Page Language="C#" AutoEventWireup="false" Inherits="Mobile_mTimeViewer" %>
<!DOCTYPE html>
<html>
<head><title>Time Entries</title></head>
<body>
<form id="form1" runat="server">
<asp:HyperLink ID="lnkNew" runat="server" NavigateUrl="mAddEditTE.aspx" Text="New" />
<asp:HyperLink ID="lnlMemu" runat="server" NavigateUrl="mNavigator.aspx" Text="Menu" />
<asp:HyperLink ID="lnkLogout" runat="server" NavigateUrl="Default.aspx" Text="Logout" />
<asp:Panel ID="pnlAddEditTE" runat="server">
<asp:Label ID="lblPeriod" runat="server" Text="Period:" />
<asp:DropDownList ID="ddPeriod" runat="server" AutoPostBack="true"><asp:ListItem>This Week</asp:ListItem><asp:ListItem>Today</asp:ListItem><asp:ListItem>Last Week</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem>Last Month</asp:ListItem><asp:ListItem>This Year</asp:ListItem><asp:ListItem>Last Year</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>All Dates</asp:ListItem></asp:DropDownList>
<asp:Button ID="cmdRefresh" runat="server" Text="Refresh" />
<asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PageSize="10" PagerStyle-Mode="NumericPages">
<Columns>
<asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="ProjectID" HeaderText="Project" SortExpression="ProjectID" />
<asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
<asp:BoundColumn DataField="aHours" HeaderText="Hours" SortExpression="aHours" />
<asp:BoundColumn DataField="TEDescription" HeaderText="Description" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkEdit" runat="server" CommandName="edit" CommandArgument='<%# Eval("TEID") %>' Text="Edit" /> <asp:LinkButton ID="lnkDelete" runat="server" CommandName="delete" CommandArgument='<%# Eval("TEID") %>' Text="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblmessage" runat="server" />
</asp:Panel>
</form>
</body>
</html>
