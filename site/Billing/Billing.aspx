<%@ Page Language="C#" AutoEventWireup="false" Inherits="Billing_Billing" %>
<!DOCTYPE html>
<html>
<head><title>Billing</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Billing" runat="server">
<asp:Panel ID="pnlMain" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server"><asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblUser" runat="server" /> <asp:Label ID="lblVersion" runat="server" /></asp:Panel>
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" width="100%" height="600"></iframe></asp:Panel>
</asp:Panel>
</form>
</body>
</html>
