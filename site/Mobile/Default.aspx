<%@ Page AutoEventWireup="false" Language="C#" Inherits="Mobile_Default" %>
<!DOCTYPE html>
<html>
<head><title>Mobile Login</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="Label1" runat="server" Text="Web Suite Mobile" /><br />
<asp:Label ID="Label2" runat="server" Text="User ID:" /> <asp:TextBox ID="Txt_Userid" runat="server" /><br />
<asp:Label ID="Label3" runat="server" Text="Password:" /> <asp:TextBox ID="Txt_Passcode" runat="server" TextMode="Password" /><br />
<asp:Button ID="bn_login" runat="server" Text="Login" /><br />
<asp:Label ID="lblStatus" runat="server" />
</form>
</body>
</html>
