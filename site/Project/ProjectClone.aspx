<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ProjectClone" %>
<!DOCTYPE html>
<html>
<head><title>Clone Project</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlClone" runat="server">
<asp:Label ID="Label1" runat="server" Text="Clone:" /> <asp:TextBox ID="txtProjClone" runat="server" AutoPostBack="true" />
<asp:Image ID="imgList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /><br />
<asp:Label ID="lblPrj" runat="server" /><br />
<asp:Label ID="Label2" runat="server" Text="Code:" /> <asp:TextBox ID="txtCloneCode" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Phase:" /> <asp:TextBox ID="txtClonePhase" runat="server" /><br />
<asp:Label ID="Label4" runat="server" Text="ID:" /> <asp:TextBox ID="txtCloneID" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label5" runat="server" Text="Description:" /> <asp:TextBox ID="txtCloneDescrpt" runat="server" /><br />
<asp:CheckBox ID="chkClonePhase" runat="server" /> <asp:CheckBox ID="chkSkipCopyingMemos" runat="server" Text="Skip copying memos" />
</asp:Panel>
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
