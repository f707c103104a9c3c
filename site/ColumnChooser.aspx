<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ColumnChooser" %>
<html>
<head><title>Column Chooser</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlColumnChooser" runat="server">
<asp:Label ID="lblClient" runat="server" Text="Show or hide columns" />
<asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
<asp:DataGrid ID="grdShowHideCols" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkShowHide" runat="server" Checked='<%# (bool)Eval("IsVisible") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="FieldName" HeaderText="Column" SortExpression="FieldName" />
</Columns>
</asp:DataGrid>
</asp:Panel>
</form>
</body>
</html>
