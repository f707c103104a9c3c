<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.NewEstimate" %>
<!DOCTYPE html>
<html>
<head><title>New Estimate</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel3" runat="server"><asp:Label ID="lblTitle" runat="server" Text="Create New Estimate" /></asp:Panel>
<asp:Panel ID="pnlNewScheduleID" runat="server">
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="lblID2" runat="server" Text="Estimate ID:" /> <asp:TextBox ID="txtID" runat="server" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtID" ErrorMessage="*" /><br />
<asp:Label ID="lblSchedDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtDesc" runat="server" /><br />
<asp:CheckBox ID="chkBasedOn" runat="server" Text=" Base Estimate On" /> <asp:DropDownList ID="ddBasedOn" runat="server" />
</asp:Panel>
<asp:ImageButton ID="cmdNewOk" runat="server" AlternateText="OK" /> <asp:LinkButton ID="lnkNewOk" runat="server" Text="OK" />
<asp:ImageButton ID="cmdNewCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkNewCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
</asp:Panel>
</form>
</body>
</html>
