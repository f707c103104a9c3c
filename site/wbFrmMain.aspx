<%@ Page AutoEventWireup="false" Language="C#" Inherits="RenneLin.wbFrmMain" %>
<!DOCTYPE html>
<html>
<head><title>Web Suite</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlHdrTop" runat="server">
<asp:Label ID="lblCompany" runat="server" /> <asp:Label ID="lblUser" runat="server" /> <asp:Label ID="lblVersion" runat="server" />
<asp:LinkButton ID="lnkLogOut" runat="server" Text="Logout" />
</asp:Panel>
<div>
<a id="btnhome" runat="server" href="javascript:pageLoad('Home.aspx','ts_home','Home','btnhome')">Home</a>
<a id="btntime" runat="server" href="javascript:pageLoad('TimeExpense/TimeandExpense.aspx','ts_time','Time','btntime')">Time</a>
<a id="btnlist" runat="server">Lists</a>
<a id="btnbilling" runat="server" href="javascript:pageLoad('Billing/Billing.aspx','ts_billing','Billing','btnbilling')">Billing</a>
<a id="btnmanagement" runat="server">Management</a>
<a id="btnaccounting" runat="server" href="javascript:pageLoad('AccNavigator.aspx','ts_accounting','Accounting','btnaccounting')">Accounting</a>
<a id="btnreport" runat="server" href="javascript:pageLoad('ReportsNavigator.aspx','ts_report','Reports','btnreport')">Reports</a>
<a id="btnsetting" runat="server" href="javascript:pageLoad('GlobalSettings.aspx','ts_setting','Settings','btnsetting')">Settings</a>
</div>
<div>
<a id="tab_dashboard" runat="server" href="javascript:pageLoadfromTabs('Home.aspx','ts_home','Home','tab_dashboard')">Dashboard</a>
<a id="tab_message" runat="server" href="javascript:pageLoadfromTabs('Message/MessageList.aspx','ts_home','Messages','tab_message')">Messages</a>
<a id="tab_help" runat="server">Help</a>
<a id="tab_find" runat="server" href="javascript:pageLoadfromTabs('Wbfrm_Find.aspx','ts_home','Find','tab_find')">Find</a>
<a id="tab_simpletc" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/SimpleTE.aspx','ts_time','Simple Time Card','tab_simpletc')">Simple Time Card</a>
<a id="tab_simpleel" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/SimpleEL.aspx','ts_time','Simple Expense Log','tab_simpleel')">Simple Expense Log</a>
<a id="tab_timer" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/WbfrmTimer.aspx','ts_time','Timer','tab_timer')">Timer</a>
<a id="tab_sheetview" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/TC1_AJAX.aspx','ts_time','Sheet View','tab_sheetview')">Sheet View</a>
<a id="tab_expenselog" runat="server">Expense Log</a>
<a id="tab_reviewer" runat="server" href="javascript:pageLoadfromTabs('TimeExpense/Reviewer.aspx','ts_time','Reviewer','tab_reviewer')">Reviewer</a>
<a id="tab_ptorequest" runat="server" href="javascript:pageLoadfromTabs('PTO/PTORequest.aspx','ts_time','PTO Request','tab_ptorequest')">PTO Request</a>
<a id="tab_ptoreview" runat="server" href="javascript:pageLoadfromTabs('PTO/PTOReview.aspx','ts_time','PTO Review','tab_ptoreview')">PTO Review</a>
<a id="tab_employee" runat="server">Employee</a>
<a id="tab_vendor" runat="server">Vendor</a>
<a id="tab_client" runat="server">Client</a>
<a id="tab_clientcontact" runat="server">Client Contact</a>
<a id="tab_project" runat="server">Project</a>
<a id="tab_activity" runat="server">Activity</a>
<a id="tab_expense" runat="server">Expense</a>
<a id="tab_term" runat="server" href="javascript:pageLoadfromTabs('Terms.aspx','ts_list','Terms','tab_term')">Terms</a>
<a id="tab_billingschedule" runat="server" href="javascript:pageLoadfromTabs('Billing/BillingSchedule.aspx','ts_billing','Billing Schedule','tab_billingschedule')">Billing Schedule</a>
<a id="tab_billingreview" runat="server" href="javascript:pageLoadfromTabs('Billing/BR.aspx','ts_billing','Billing Review','tab_billingreview')">Billing Review</a>
<a id="tab_manualinvoice" runat="server" href="javascript:pageLoadfromTabs('Billing/ManualInvoice.aspx','ts_billing','Manual Invoice','tab_manualinvoice')">Manual Invoice</a>
<a id="tab_invoicereview" runat="server" href="javascript:pageLoadfromTabs('Billing/InvReview.aspx','ts_billing','Invoice Review','tab_invoicereview')">Invoice Review</a>
<a id="tab_memorizedinvoices" runat="server" href="javascript:pageLoadfromTabs('Billing/MemorizedInvoicesMain.aspx','ts_billing','Memorized Invoices','tab_memorizedinvoices')">Memorized Invoices</a>
<a id="tab_payment" runat="server" href="javascript:pageLoadfromTabs('Payments/Payment.aspx','ts_billing','Payments','tab_payment')">Payments</a>
<a id="tab_budget" runat="server">Budget</a>
<a id="tab_estimate" runat="server">Estimate</a>
<a id="tab_sfs" runat="server" href="javascript:pageLoadfromTabs('FeeSchedule/ServiceFeeSchedule.aspx','ts_management','Service Fee','tab_sfs')">Service Fee</a>
<a id="tab_efs" runat="server" href="javascript:pageLoadfromTabs('FeeSchedule/ExpenseFeeSchedule.aspx','ts_management','Expense Fee','tab_efs')">Expense Fee</a>
<a id="tab_projectcontrol" runat="server">Project Control</a>
<a id="tab_employeecontrol" runat="server">Employee Control</a>
<a id="tab_projectjournal" runat="server">Project Journal</a>
<a id="tab_allocate" runat="server" href="javascript:pageLoadfromTabs('Project/ProjectControl2.aspx','ts_management','Allocate','tab_allocate')">Allocate</a>
<a id="tab_assign" runat="server" href="javascript:pageLoadfromTabs('Project/assign.aspx','ts_management','Assign','tab_assign')">Assign</a>
<a id="tab_chartofaccount" runat="server" href="javascript:pageLoadfromTabs('ChartofAccounts/ChartofAccounts.aspx','ts_accounting','Chart of Accounts','tab_chartofaccount')">Chart of Accounts</a>
<a id="tab_vendorbill" runat="server">Vendor Bills</a>
<a id="tab_purchaseorder" runat="server">Purchase Order</a>
<a id="tab_receiveitem" runat="server" href="javascript:pageLoadfromTabs('PurchaseOrder/ShowReceiveItems.aspx','ts_accounting','Receive Items','tab_receiveitem')">Receive Items</a>
<a id="tab_rptaging" runat="server" href="javascript:pageLoadfromTabs('WebiReports/MoreReports.aspx','ts_report','Reports','tab_rptaging')">Reports</a>
<a id="tab_company" runat="server">Company</a>
<a id="tab_globalsetting" runat="server" href="javascript:pageLoadfromTabs('GlobalSettings.aspx','ts_setting','Global Settings','tab_globalsetting')">Global Settings</a>
<a id="tab_userpreference" runat="server" href="javascript:pageLoadfromTabs('UserPreference.aspx','ts_setting','User Preferences','tab_userpreference')">User Preferences</a>
<a id="tab_security" runat="server">Security</a>
<a id="tab_managewebuser" runat="server" href="javascript:pageLoadfromTabs('WebUserMaint.aspx','ts_setting','Manage Web Users','tab_managewebuser')">Manage Web Users</a>
<a id="tab_customlabel" runat="server" href="javascript:pageLoadfromTabs('CustomLabel.aspx','ts_setting','Custom Labels','tab_customlabel')">Custom Labels</a>
<a id="tab_logviewer" runat="server" href="javascript:pageLoadfromTabs('Logviewer.aspx','ts_setting','Log Viewer','tab_logviewer')">Log Viewer</a>
<a id="tab_password" runat="server" href="javascript:pageLoadfromTabs('changePwd.aspx','ts_setting','Password','tab_password')">Password</a>
<a id="tab_changeidfeature" runat="server" href="javascript:pageLoadfromTabs('ChangeID.aspx','ts_setting','Change ID','tab_changeidfeature')">Change ID</a>
<a id="tab_reassignemployee" runat="server">Reassign Employee</a>
</div>
<asp:LinkButton ID="lnkMessages" runat="server" />
<asp:Label ID="lblMainMessage" runat="server" />
<asp:Panel ID="pnlEvalAlert" runat="server">
<asp:Label ID="lblEvalMsg" runat="server" />
<asp:LinkButton ID="lnkReadyToBuy" runat="server" Text="Ready to buy?" /> <asp:LinkButton ID="lnkLicense" runat="server" Text="Enter license keys" />
</asp:Panel>
<asp:Panel ID="pnliFrame" runat="server">
<iframe id="f1" runat="server" name="f1" width="100%" height="100%" frameborder="0"></iframe>
</asp:Panel>
<asp:HiddenField ID="Hidden1" runat="server" />
</form>
</body>
</html>
