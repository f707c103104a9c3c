<%@ Page Language="C#" AutoEventWireup="false" Inherits="FileAttach_FileAttach" %>
<!DOCTYPE html>
<html>
<head><title>Linked Files</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTB" runat="server">
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
  <asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" /><asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:GridView ID="gridFileAttach" runat="server" AutoGenerateColumns="False" AllowSorting="True">
  <Columns>
    <asp:TemplateField HeaderText="File" SortExpression="FileName"><ItemTemplate><asp:HyperLink ID="FileLink" runat="server" Text='<%# Eval("FileName") %>' Target="_blank" /></ItemTemplate></asp:TemplateField>
    <asp:TemplateField HeaderText="Description" SortExpression="Description"><ItemTemplate><asp:TextBox ID="txtDescription" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateField>
    <asp:BoundField DataField="Location" HeaderText="Location" SortExpression="Location" />
    <asp:BoundField DataField="LastUpdated" HeaderText="Last Updated" SortExpression="LastUpdated" />
    <asp:BoundField DataField="LinkedFileID" />
    <asp:BoundField DataField="LinkedRecordID" Visible="False" />
    <asp:BoundField DataField="EntryType" Visible="False" />
    <asp:BoundField DataField="FileURL" Visible="False" />
    <asp:CommandField ShowSelectButton="True" SelectText="Save" />
    <asp:CommandField ShowDeleteButton="True" />
  </Columns>
</asp:GridView>
<asp:Panel ID="pnlMsg" runat="server"><asp:Label ID="Label1" runat="server" Text="No files are linked to this record." /></asp:Panel>
</form>
</body>
</html>
