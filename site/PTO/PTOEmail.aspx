<%@ Page Language="C#" AutoEventWireup="false" Inherits="PTO_PTOEmail" %>
<!DOCTYPE html>
<html>
<head><title>PTO E-mail</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlBottom" runat="server">
  <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdSend" runat="server" AlternateText="Send" /><asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="lblTo" runat="server" Text="To:" /><asp:TextBox ID="txtTo" runat="server" />
  <asp:Label ID="lblBody" runat="server" Text="Message:" /><textarea id="txtAreaBody" runat="server" rows="10" cols="60"></textarea>
</asp:Panel>
</form>
</body>
</html>
