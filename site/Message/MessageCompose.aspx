<%@ Page Language="C#" AutoEventWireup="false" Inherits="Message_MessageCompose" %>
<!DOCTYPE html>
<html>
<head><title>Compose Message</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTB" runat="server">
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="Link File" /><asp:LinkButton ID="lnkLinkFile" runat="server" Text="Link File" />
  <asp:ImageButton ID="cmdSend" runat="server" AlternateText="Send" /><asp:LinkButton ID="lnkSend" runat="server" Text="Send" />
  <asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
  <asp:LinkButton ID="lnkComposeMessage" runat="server" Text="Compose" PostBackUrl="MessageCompose.aspx" />
  <asp:LinkButton ID="lnkSendItem" runat="server" Text="Sent Items" />
  <asp:LinkButton ID="lnkInbox" runat="server" Text="Inbox" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
  <asp:RadioButton ID="radioEmployee" runat="server" GroupName="To" Text="Employees" AutoPostBack="True" Checked="True" />
  <asp:TextBox ID="txtEmployeeIDS" runat="server" ReadOnly="True" /><asp:ImageButton ID="Image1" runat="server" AlternateText="Select" />
  <asp:RadioButton ID="radioEmployeeGroup" runat="server" GroupName="To" Text="Employee Group" AutoPostBack="True" />
  <asp:Label ID="Label1" runat="server" Text="Group:" /><asp:DropDownList ID="ddEmployeeGroup" runat="server" Enabled="False" />
  <asp:Label ID="Label3" runat="server" Text="Action:" /><asp:DropDownList ID="ddDiplayOption" runat="server" />
  <asp:Label ID="Label2" runat="server" Text="Message:" /><asp:TextBox ID="txtMessage" runat="server" TextMode="MultiLine" Rows="10" Columns="60" />
</asp:Panel>
<asp:Panel ID="PanEmp" runat="server">
  <asp:DataGrid ID="gridEmployee" runat="server" AutoGenerateColumns="False">
    <Columns>
      <asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSelect" runat="server" /></ItemTemplate></asp:TemplateColumn>
      <asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" />
    </Columns>
  </asp:DataGrid>
</asp:Panel>
</form>
</body>
</html>
