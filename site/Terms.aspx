<%@ Page Language="C#" AutoEventWireup="false" Inherits="Terms" %>
<!DOCTYPE html>
<html>
<head><title>Terms</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlTB" runat="server">
  <asp:TextBox ID="txtFind" runat="server" /><asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:DataGrid ID="gridTerm" runat="server" AutoGenerateColumns="False" ShowFooter="True">
  <Columns>
    <asp:TemplateColumn Visible="False"><ItemTemplate><asp:Label ID="lblTermID" runat="server" Text='<%# Eval("TermID") %>' /></ItemTemplate></asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Name">
      <ItemTemplate><%# Eval("Name") %></ItemTemplate>
      <EditItemTemplate><asp:TextBox ID="txtEditName" runat="server" Text='<%# Eval("Name") %>' /></EditItemTemplate>
      <FooterTemplate><asp:TextBox ID="txtNewName" runat="server" /></FooterTemplate>
    </asp:TemplateColumn>
    <asp:TemplateColumn HeaderText="Grace Days">
      <ItemTemplate><%# Eval("GraceDays") %></ItemTemplate>
      <EditItemTemplate><asp:TextBox ID="txtEditDays" runat="server" Text='<%# Eval("GraceDays") %>' /></EditItemTemplate>
      <FooterTemplate><asp:TextBox ID="txtNewDays" runat="server" /></FooterTemplate>
    </asp:TemplateColumn>
    <asp:EditCommandColumn EditText="Edit" UpdateText="Update" CancelText="Cancel" />
    <asp:TemplateColumn>
      <ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate>
      <FooterTemplate><asp:LinkButton ID="lnkInsert" runat="server" CommandName="Insert" Text="Add" /></FooterTemplate>
    </asp:TemplateColumn>
  </Columns>
</asp:DataGrid>
</form>
</body>
</html>
