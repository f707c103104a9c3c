<%@ Page Language="C#" AutoEventWireup="false" Inherits="TimeExpense_TimeandExpense" %>
<!DOCTYPE html>
<html>
<head><title>Time and Expense</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="TimeandExpense" runat="server">
<asp:Panel ID="pnlMain" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server"><asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblUser" runat="server" /> <asp:Label ID="lblVersion" runat="server" /></asp:Panel>
<asp:LinkButton ID="lnkTimer" runat="server" Text="Timer" />
<asp:Panel ID="pnliFrame" runat="server"><iframe id="objiframe" runat="server" width="100%" height="600"></iframe></asp:Panel>
<asp:HiddenField ID="Hidden1" runat="server" />
</asp:Panel>
</form>
</body>
</html>
