<%@ Page AutoEventWireup="false" Language="C#" Inherits="frmLicense" %>
<!DOCTYPE html>
<html>
<head><title>License</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdValidate" runat="server" AlternateText="Validate" /> <asp:LinkButton ID="lnkValidate" runat="server" Text="Validate" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="Label1" runat="server" Text="License and Registration" /><br />
<asp:Label ID="lblCompName" runat="server" /> <asp:TextBox ID="txtCompName" runat="server" /><br />
<asp:Label ID="lblAddress" runat="server" Text="License Key:" /> <asp:TextBox ID="txtLicKey" runat="server" /><br />
<asp:Label ID="Label19" runat="server" Text="Registration Key:" /> <asp:TextBox ID="txtRegKey" runat="server" /><br />
<asp:Label ID="lblMessage" runat="server" ForeColor="Red" />
</asp:Panel>
</form>
</body>
</html>
