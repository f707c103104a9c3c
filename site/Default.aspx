<%@ Page AutoEventWireup="false" Language="C#" Inherits="RenneLin.wbFrmLogin" %>
<!DOCTYPE html>
<html>
<head><title>Login</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel2" runat="server">
<asp:HyperLink ID="Hyperlink1" runat="server" NavigateUrl="~/Default.aspx">Web Suite</asp:HyperLink>
<asp:Label ID="lblVersion" runat="server" /> <asp:Label ID="lblCompany" runat="server" />
<asp:Label ID="txtMessage" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Login" />
</asp:Panel>
<asp:Panel ID="pnlLogin" runat="server">
<asp:Label ID="lblID" runat="server" Text="User ID:" /> <asp:TextBox ID="txtID" runat="server" /><br />
<asp:Label ID="lblPwd" runat="server" Text="Password:" /> <asp:TextBox ID="txtPW" runat="server" TextMode="Password" /><br />
<asp:Button ID="cmdOK" runat="server" Text="Login" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" /> <asp:LinkButton ID="lnkStartUpOptions" runat="server" Text="Start-up Options" />
</asp:Panel>
<asp:Panel ID="pnlDisclaimer" runat="server">
<asp:Label ID="lblStatus" runat="server" /><br />
<asp:CheckBox ID="chkDisclaimer" runat="server" Text="I agree" /><br />
<asp:TextBox ID="txtDisclaimer" runat="server" TextMode="MultiLine" ReadOnly="true" />
</asp:Panel>
<asp:Panel ID="pnlEvalAlert" runat="server" Visible="false">
<asp:Label ID="lblEvalMsg" runat="server" /><br />
<asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to buy?" /> <asp:LinkButton ID="lnkLicense" runat="server" Text="Enter license keys" />
</asp:Panel>
</form>
</body>
</html>
