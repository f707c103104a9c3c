<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.NamedSecuritySettingsPage" %>
<!DOCTYPE html>
<html>
<head><title>Named Security Settings</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlBottom" runat="server">
  <asp:ImageButton ID="btnClose" runat="server" AlternateText="Close" />
  <asp:ImageButton ID="btnSave" runat="server" AlternateText="Save" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
  <asp:ImageButton ID="btnHelp" runat="server" AlternateText="Help" />
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmbLoad" runat="server" AlternateText="Load" />
  <asp:LinkButton ID="lnkLoad" runat="server" Text="Load" />
  <asp:ImageButton ID="btnDel" runat="server" AlternateText="Delete" />
  <asp:LinkButton ID="lnkDel" runat="server" Text="Delete" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
  <asp:DropDownList ID="cmdTemplate" runat="server" DataTextField="myText" DataValueField="myText" />
  <asp:Label ID="lbl_first" runat="server" Text="Security template" />
  <asp:Label ID="lbl_three" runat="server" Text="for user" />
  <asp:Label ID="lbl_four" runat="server" />
</asp:Panel>
</form>
</body>
</html>
