<%@ Page Language="C#" AutoEventWireup="false" Inherits="ManagementNavExp_ManagementNavExp" %>
<!DOCTYPE html>
<html>
<head><title>Management</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="ManagementNavExp" runat="server">
<asp:Panel ID="PnlMain" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server"><asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblUser" runat="server" /> <asp:Label ID="lblVersion" runat="server" /></asp:Panel>
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" runat="server" width="100%" height="600"></iframe></asp:Panel>
</asp:Panel>
</form>
</body>
</html>
