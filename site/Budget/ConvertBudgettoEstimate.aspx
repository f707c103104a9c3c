<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ConvertBudgettoEstimate" %>
<!DOCTYPE html>
<html>
<head><title>Convert Budget to Estimate</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="HiddenShowEstimate" name="HiddenShowEstimate" value="0" />
<asp:Panel ID="pnlEstimate" runat="server">
<asp:Label ID="lblEstimateID" runat="server" Text="Estimate ID:" /> <asp:TextBox ID="txtEstimateID" runat="server" /><br />
<asp:Label ID="lblEstimateDesc" runat="server" Text="Description:" /> <asp:TextBox ID="txtEstimateDesc" runat="server" /><br />
<asp:Label ID="Label1" runat="server" Text="Markup services (hours %):" /> <asp:TextBox ID="txtMarkupSer" runat="server" /><br />
<asp:Label ID="Label2" runat="server" Text="Markup expenses (%):" /> <asp:TextBox ID="txtMarkupExp" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
<asp:ImageButton ID="cmdEstimateOk" runat="server" AlternateText="OK" /> <asp:LinkButton ID="lnkEstimateOk" runat="server" Text="OK" />
<asp:ImageButton ID="cmdEstimateCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkEstimateCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdEstimateHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkEstimateHelp" runat="server" Text="Help" />
</asp:Panel>
</form>
</body>
</html>
