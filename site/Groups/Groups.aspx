<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Groups" %>
<html>
<head id="Head1" runat="server"><title>Groups</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="lblTitle" runat="server" />
<asp:ImageButton ID="cmdOk" runat="server" AlternateText="Ok" /><asp:LinkButton ID="lnkOk" runat="server" Text="Ok" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="pnlCtrls" runat="server">
<asp:Panel ID="pnlBottom" runat="server">
<asp:Label ID="LblGroupId" runat="server" Text="Group ID:" /><asp:TextBox ID="txtGrpID" runat="server" MaxLength="20" /><br />
<asp:Label ID="lblGroupName" runat="server" Text="Group Name:" /><asp:TextBox ID="txtGrpName" runat="server" /><br />
<asp:CheckBox ID="chkBasedOn" runat="server" /><asp:Label ID="lblBasedOn" runat="server" Text="Based on" />
<asp:Label ID="lblBasedOnL" runat="server" Text="Group:" /><asp:DropDownList ID="ddBasedOnPrevGrps" runat="server" DataTextField="GNAME" DataValueField="GID" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
