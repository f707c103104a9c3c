<%@ Page AutoEventWireup="false" Language="C#" Inherits="changePwd" %>
<!DOCTYPE html>
<html>
<head><title>Change Password</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTop" runat="server">
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlMiddle" runat="server">
<asp:Label ID="Label1" runat="server" Text="User ID:" /> <asp:TextBox ID="txtID" runat="server" ReadOnly="true" /><br />
<asp:Label ID="lblOldPwd" runat="server" Text="Old Password:" /> <asp:TextBox ID="txtPW" runat="server" TextMode="Password" /><br />
<asp:Label ID="lblNewPwd" runat="server" Text="New Password:" /> <asp:TextBox ID="txtNewPwd" runat="server" TextMode="Password" /><br />
<asp:Label ID="lblConfirmPwd" runat="server" Text="Confirm Password:" /> <asp:TextBox ID="txtConfirmPwd" runat="server" TextMode="Password" /><br />
<asp:Label ID="lblStatus" runat="server" />
</asp:Panel>
</form>
</body>
</html>
