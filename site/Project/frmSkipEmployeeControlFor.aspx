<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Project_frmSkipEmployeeControlFor" %>
<html>
<head><title>Employee Control for Screens</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="lblTitle" runat="server" Text="Employee control for screens" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="pnlMiddle" runat="server">
<asp:Label ID="lblTitle0" runat="server" Text="Time and expense" /><br />
<asp:CheckBox ID="chkTimeEntryScreen" runat="server" SkinID="8,22" Text="Time entry" /><br />
<asp:CheckBox ID="chkExpenseLogScreen" runat="server" SkinID="10,22" Text="Expense log" /><br />
<asp:CheckBox ID="chkTimer" runat="server" SkinID="23,8" Text="Timer" /><br />
<asp:Label ID="lblTitle1" runat="server" Text="Lists" /><br />
<asp:CheckBox ID="chkClientScreen" runat="server" SkinID="6,15" Text="Client" /><br />
<asp:CheckBox ID="chkProjectScreen" runat="server" SkinID="16,14" Text="Project" /><br />
<asp:CheckBox ID="chkActivityScreen" runat="server" SkinID="1,11" Text="Activity" /><br />
<asp:CheckBox ID="chkExpenseScreen" runat="server" SkinID="21,11" Text="Expense" /><br />
<asp:CheckBox ID="chkServiceFeeSchedule" runat="server" SkinID="11,6" Text="Service fee schedule" /><br />
<asp:Label ID="lblTitle2" runat="server" Text="Billing" /><br />
<asp:CheckBox ID="chkBillingFunctions" runat="server" SkinID="4,12" Text="Billing functions" /><br />
<asp:CheckBox ID="chkInvoiceReview" runat="server" SkinID="26,11" Text="Invoice review" /><br />
<asp:Label ID="lblTitle3" runat="server" Text="Management" /><br />
<asp:CheckBox ID="chkBudgetScreen" runat="server" SkinID="5,8" Text="Budget" /><br />
<asp:CheckBox ID="chkAllocateScreen" runat="server" SkinID="54,6" Text="Allocate hours and units" /><br />
<asp:CheckBox ID="chkVendorBill" runat="server" SkinID="46,5" Text="Vendor bill" /><br />
<asp:Label ID="lblTitle4" runat="server" Text="Reports" /><br />
<asp:CheckBox ID="chkCustomReports" runat="server" SkinID="19,4" Text="Custom reports" />
</asp:Panel>
<asp:Panel ID="pnlBottom" runat="server">
<asp:Label ID="lblTitle5" runat="server" Text="Other screens" /><br />
<asp:CheckBox ID="chkStandardReports" runat="server" Enabled="false" Text="Standard reports" />
<asp:CheckBox ID="chkAllReports" runat="server" Enabled="false" Text="All reports" />
<asp:CheckBox ID="chkPaymentScreen" runat="server" Enabled="false" Text="Payment" />
<asp:CheckBox ID="chkCreditMemo" runat="server" Enabled="false" Text="Credit memo" />
<asp:CheckBox ID="chkRetainerHistory" runat="server" Enabled="false" Text="Retainer history" />
<asp:CheckBox ID="chkBillingSchedule" runat="server" Enabled="false" Text="Billing schedule" /><br />
<asp:Label ID="lblTitle6" runat="server" Text="" />
<asp:CheckBox ID="chkEstimate" runat="server" Enabled="false" Text="Estimate" />
<asp:CheckBox ID="chkExpenseFeeSchedule" runat="server" Enabled="false" Text="Expense fee schedule" />
<asp:CheckBox ID="chkPurchaseOrder" runat="server" Enabled="false" Text="Purchase order" />
<asp:CheckBox ID="chkDocumentManagement" runat="server" Enabled="false" Text="Document management" /><br />
<asp:Label ID="lblTitle7" runat="server" Text="" />
<asp:CheckBox ID="chkImport" runat="server" Enabled="false" Text="Import" />
<asp:CheckBox ID="chkExport" runat="server" Enabled="false" Text="Export" />
</asp:Panel>
</form>
</body>
</html>
