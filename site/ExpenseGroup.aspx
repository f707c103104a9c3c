<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ExpenseGroup" %>
<html>
<head><title>Expense Groups</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="Panel1" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="Clear All" /><asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /><asp:LinkButton ID="LnkReturn" runat="server" Text="Return" />
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
<asp:Panel ID="pnlExpense" runat="server">
<asp:Label ID="Label1" runat="server" /><asp:DropDownList ID="ddExpID" runat="server" AutoPostBack="true" /><br />
<asp:Label ID="Label2" runat="server" Text="Code / Sub:" /><asp:TextBox ID="txtExpCode" runat="server" ReadOnly="true" /> <asp:TextBox ID="txtExpSub" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label3" runat="server" Text="Description:" /><asp:TextBox ID="txtExpDesc" runat="server" ReadOnly="true" />
</asp:Panel>
<asp:Label ID="lblNewGroupID" runat="server" />
</asp:Panel>
<asp:Label ID="lblNoGroup" runat="server" Visible="false" />
<asp:DataGrid ID="gridGroup" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="100" AllowSorting="true">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="XGID" HeaderText="Group ID" SortExpression="XGID" />
<asp:BoundColumn DataField="XGName" HeaderText="Group Name" SortExpression="XGName" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
