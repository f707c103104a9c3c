<%@ Page Language="C#" AutoEventWireup="false" Inherits="Message_MessageView" %>
<!DOCTYPE html>
<html>
<head><title>Message</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="MessageViewForm" runat="server">
<asp:Panel ID="pnlTB" runat="server">
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
  <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="Link File" /><asp:LinkButton ID="lnkLinkFile" runat="server" Text="Link File" />
  <asp:ImageButton ID="cmdReply" runat="server" AlternateText="Reply" PostBackUrl="MessageCompose.aspx?ComposeType=REPLY" /><asp:LinkButton ID="lnkReply" runat="server" Text="Reply" PostBackUrl="MessageCompose.aspx?ComposeType=REPLY" />
  <asp:ImageButton ID="cmdForward" runat="server" AlternateText="Forward" PostBackUrl="MessageCompose.aspx?ComposeType=FORWARD" /><asp:LinkButton ID="lnkForward" runat="server" Text="Forward" PostBackUrl="MessageCompose.aspx?ComposeType=FORWARD" />
  <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
  <asp:LinkButton ID="lnkComposeMessage" runat="server" Text="Compose" PostBackUrl="MessageCompose.aspx" />
  <asp:LinkButton ID="lnkInbox" runat="server" Text="Inbox" />
  <asp:LinkButton ID="lnkSendItem" runat="server" Text="Sent Items" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
  <asp:Label ID="Label1" runat="server" Text="Message:" />
  <asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" Rows="12" Columns="60" ReadOnly="True" />
  <asp:TextBox ID="txtFromID" runat="server" Style="display:none" />
</asp:Panel>
</form>
</body>
</html>
