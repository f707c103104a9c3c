<%@ Page Language="C#" AutoEventWireup="false" Inherits="WebiReports_frmGlobalEmail" %>
<!DOCTYPE html>
<html>
<head><title>E-mail</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlBottom" runat="server">
  <asp:ImageButton ID="btnHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="btnSend" runat="server" AlternateText="Send" /><asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
  <asp:ImageButton ID="btnAttach" runat="server" AlternateText="Attach" /><asp:LinkButton ID="lnkAttach" runat="server" Text="Attach" />
  <asp:ImageButton ID="btnCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
  <asp:Label ID="lblTo" runat="server" Text="To:" /><asp:TextBox ID="txtTo" runat="server" />
  <asp:Label ID="lblCC" runat="server" Text="CC:" /><asp:TextBox ID="txtCC" runat="server" />
  <asp:Label ID="lblSubject" runat="server" Text="Subject:" /><asp:TextBox ID="txtSubject" runat="server" />
  <asp:Label ID="lblAttachment" runat="server" Text="Attachment:" /><asp:TextBox ID="txtAttachment" runat="server" ReadOnly="True" />
  <asp:Panel ID="pnlUserAttachments" runat="server" Height="24px" />
  <asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" Height="200px" Width="500px" Style="position:relative;top:0px" />
</asp:Panel>
<asp:HiddenField ID="AttachmentTempName" runat="server" />
<asp:HiddenField ID="DynamicCheckBoxState" runat="server" />
</form>
</body>
</html>
