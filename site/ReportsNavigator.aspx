<%@ Page AutoEventWireup="false" Language="C#" Inherits="RenneLin.ReportsNavigator" %>
<html>
<head><title>Reports</title></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlBodyMain" runat="server">
<asp:Panel ID="pnlBody1" runat="server">
<asp:LinkButton ID="LinkCompany" runat="server" /><br />
<asp:LinkButton ID="LinkStaffPerf" runat="server" Text="Staff Performance Report" /><br />
<asp:LinkButton ID="LinkWorkInHand" runat="server" Text="Work In Hand" /><br />
<asp:LinkButton ID="LinkAging" runat="server" Text="Aging Reports" /><br />
<asp:LinkButton ID="LinkAgingSummary" runat="server" Text="Aging Report (Summary)" /><br />
<asp:LinkButton ID="LinkAgingNormal" runat="server" Text="Aging Report" /><br />
<asp:LinkButton ID="LinkBilling" runat="server" Text="Billing Reports" /><br />
<asp:LinkButton ID="LinkPMBilling" runat="server" /><br />
<asp:LinkButton ID="LinkWUD" runat="server" /><br />
<asp:LinkButton ID="LinkAgingCredits" runat="server" Text="Aging Summary with Credits" /><br />
<asp:LinkButton ID="LinkProject" runat="server" /><br />
<asp:LinkButton ID="LinkPMFull" runat="server" /><br />
<asp:LinkButton ID="LinkWIP" runat="server" /><br />
<asp:LinkButton ID="LinkPayment" runat="server" Text="Payment Reports" /><br />
<asp:LinkButton ID="LinkCashReceipt" runat="server" Text="Cash Receipt Journal" /><br />
<asp:LinkButton ID="LinkCashReceiptMonthly" runat="server" Text="Cash Receipt Journal by Client" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
<asp:LinkButton ID="LinkAllReports" runat="server" Text="All Reports" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
