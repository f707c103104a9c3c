<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.EmployeeClone" %>
<html>
<head><title>Clone Employee</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="Label3" runat="server" Text="Clone Employee" />
<asp:ImageButton ID="cmbSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmbCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</asp:Panel>
<asp:Panel ID="pnlBottom" runat="server">
<asp:Label ID="Label1" runat="server" Text="Clone from:" /><asp:TextBox ID="txtEmpClone" runat="server" /><asp:Image ID="imgList" runat="server" ImageUrl="~/images/Buttons/List.gif" /><br />
<asp:Label ID="Label2" runat="server" Text="New ID:" /><asp:TextBox ID="txtCloneID" runat="server" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
