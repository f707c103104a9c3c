<%@ Page AutoEventWireup="false" Language="C#" Inherits="Billing_InvoiceTemplate" %>
<!DOCTYPE html>
<html>
<head><title>Invoice Template</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="VScrollPos" runat="server" />
<asp:Panel ID="pnlTB" runat="server">
<asp:TextBox ID="txtFind" runat="server" /> <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:ImageButton ID="cmdView" runat="server" AlternateText="View" /> <asp:LinkButton ID="lnkView" runat="server" Text="View" />
<asp:ImageButton ID="cmdOk" runat="server" AlternateText="Ok" /> <asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" /></asp:Panel>
<asp:Panel ID="pnlTreeView" runat="server"><asp:TreeView ID="InvoiceTree" runat="server" /></asp:Panel>
<asp:Panel ID="pnlImagePanel" runat="server"><asp:ImageButton ID="ImageButton1" runat="server" /></asp:Panel>
</form>
</body>
</html>
