<%@ Page Language="C#" AutoEventWireup="false" Inherits="Project_ProjectJournalCategory" %>
<!DOCTYPE html>
<html>
<head><title>Project Journal Category</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTB" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:DataGrid ID="gridJournalCategory" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PageSize="15" PagerStyle-Mode="NumericPages">
<Columns>
<asp:TemplateColumn HeaderText="Type" SortExpression="JType"><ItemTemplate><asp:Label ID="JType" runat="server" Text='<%# Eval("JType") %>' /><asp:Label ID="lblJTypeID" runat="server" Visible="false" Text='<%# Eval("JTypeID") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Description" SortExpression="Description">
<ItemTemplate><asp:Label ID="lblJournalDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate>
<EditItemTemplate><asp:TextBox ID="txtEditDescription" runat="server" Text='<%# Eval("Description") %>' /></EditItemTemplate>
<FooterTemplate><asp:TextBox ID="txtNewDescription" runat="server" /></FooterTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Label ID="IsSystemType" runat="server" Visible="false" Text='<%# Eval("IsSystemType") %>' /><asp:Label ID="lblisInActive" runat="server" Visible="false" Text='<%# Eval("isInActive") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Inactive">
<ItemTemplate><asp:CheckBox ID="chkInActive" runat="server" Enabled="false" /></ItemTemplate>
<EditItemTemplate><asp:CheckBox ID="chkInActive" runat="server" /></EditItemTemplate>
<FooterTemplate><asp:CheckBox ID="chkNewInActive" runat="server" /></FooterTemplate>
</asp:TemplateColumn>
<asp:TemplateColumn><FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate></asp:TemplateColumn>
<asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
