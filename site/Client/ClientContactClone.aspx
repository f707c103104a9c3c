<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ClientContactClone" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title id="title1" runat="server">Clone</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlMain" runat="server">
<asp:Label ID="Label1" runat="server" Text="Clone from ID:" /> <asp:TextBox ID="txtcClientConID" runat="server" />
<asp:Image ID="imgListCli" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /><br />
<asp:Label ID="Label2" runat="server" Text="New ID:" /> <asp:TextBox ID="txtCloneID" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtCloneID" ErrorMessage="*" />
</asp:Panel>
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="cmbSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmbCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
