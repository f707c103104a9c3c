<%@ Page AutoEventWireup="false" Language="C#" Inherits="RenneLin.BillingReviewPage" ClientIDMode="AutoID" %>
<!DOCTYPE html>
<html>
<head><title>Billing Review</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="MainForm" runat="server">
<asp:Panel ID="pnlactionstrip" runat="server">
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" /> <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdProcess" runat="server" AlternateText="Process" /> <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
<asp:ImageButton ID="cmdProcessDraft" runat="server" AlternateText="Process Draft" /> <asp:LinkButton ID="lnkProcessDraft" runat="server" Text="Process Draft" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Label ID="lblViewBy" runat="server" Text="View By:" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true">
<asp:ListItem>Client</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Project Manager</asp:ListItem>
<asp:ListItem>Client Group</asp:ListItem><asp:ListItem>Project Group</asp:ListItem><asp:ListItem>Project Manager Group</asp:ListItem>
<asp:ListItem>Client Manager</asp:ListItem><asp:ListItem>Contract Type</asp:ListItem>
</asp:DropDownList>
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" /> <asp:LinkButton ID="lnkFilter" runat="server" Text="Filter" /><br />
<asp:Label ID="lblItemFrom" runat="server" Text="From:" /> <asp:TextBox ID="txtIDFrom" runat="server" /> <asp:Image ID="lnkListIDFrom" runat="server" />
<asp:Label ID="lblItemTo" runat="server" Text="To:" /> <asp:TextBox ID="txtIDTo" runat="server" /> <asp:Image ID="lnkListIDTo" runat="server" />
<select id="lstMatch" size="5" style="visibility:hidden"></select><br />
<asp:Label ID="lblPeriod" runat="server" Text="Period:" />
<asp:DropDownList ID="cmbPeriod" runat="server" AutoPostBack="true">
<asp:ListItem>All</asp:ListItem><asp:ListItem>This Month</asp:ListItem><asp:ListItem Selected="True">Last Month</asp:ListItem>
<asp:ListItem>As of Last Month</asp:ListItem><asp:ListItem>This Year To Date</asp:ListItem><asp:ListItem>Last 2 Months</asp:ListItem>
<asp:ListItem>Last 3 Months</asp:ListItem><asp:ListItem>Custom</asp:ListItem>
</asp:DropDownList>
<asp:Label ID="lblDateFrom" runat="server" Text="From:" /> <asp:TextBox ID="txtDateFrom" runat="server" />
<asp:Label ID="lblDateTo" runat="server" Text="To:" /> <asp:TextBox ID="txtDateTo" runat="server" />
<asp:TextBox ID="txtminBillAmt" runat="server" Visible="false" />
<asp:HiddenField ID="txtBufferState" runat="server" /> <asp:HiddenField ID="currentDateString" runat="server" />
<asp:GridView ID="gridBR" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateField HeaderText="Bill"><ItemTemplate><asp:CheckBox ID="chkBill" runat="server" Checked='<%# Eval("Bill").Equals(true) %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Joint"><ItemTemplate><asp:CheckBox ID="chkJoint" runat="server" Checked='<%# Eval("Joint").Equals(true) %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="ProjectID" HeaderText="ProjectID" />
<asp:TemplateField HeaderText="AmtNextDue"><ItemTemplate><asp:TextBox ID="txtAmtNextDue" runat="server" AutoPostBack="true" OnTextChanged="txtAmtNextDue_TextChanged" Text='<%# Eval("AmtNextDue") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Retainer"><ItemTemplate><asp:TextBox ID="txtRetainer" runat="server" AutoPostBack="true" OnTextChanged="txtRetainer_TextChanged" Text='<%# Eval("Retainer") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Discount"><ItemTemplate><asp:TextBox ID="txtDiscount" runat="server" AutoPostBack="true" OnTextChanged="txtDiscount_TextChanged" Text='<%# Eval("Discount") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="PercentComplete"><ItemTemplate><asp:TextBox ID="txtPercentComplete" runat="server" AutoPostBack="true" OnTextChanged="txtPercentComplete_TextChanged" Text='<%# Eval("PercentComplete") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="InvDate"><ItemTemplate><asp:TextBox ID="txtInvDate" runat="server" AutoPostBack="true" OnTextChanged="txtInvDate_TextChanged" Text='<%# Eval("InvDate", "{0:d}") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="ClientID" HeaderText="ClientID" />
<asp:BoundField DataField="ContractAmount" HeaderText="ContractAmount" />
<asp:BoundField DataField="AmtBillable" HeaderText="AmtBillable" />
<asp:BoundField DataField="Exp" HeaderText="Exp" />
<asp:BoundField DataField="ServiceAmt" HeaderText="ServiceAmt" />
<asp:BoundField DataField="ServiceTaxAmt" HeaderText="ServiceTaxAmt" />
<asp:BoundField DataField="ExpAmt" HeaderText="ExpAmt" />
<asp:BoundField DataField="ExpTaxAmt" HeaderText="ExpTaxAmt" />
<asp:BoundField DataField="MainServiceTaxAmt" HeaderText="MainServiceTaxAmt" />
<asp:BoundField DataField="MainExpenseTaxAmt" HeaderText="MainExpenseTaxAmt" />
<asp:BoundField DataField="MST" HeaderText="MST" />
<asp:BoundField DataField="MET" HeaderText="MET" />
<asp:BoundField DataField="RetAvail" HeaderText="RetAvail" />
<asp:BoundField DataField="ClientRetAvail" HeaderText="ClientRetAvail" />
<asp:BoundField DataField="RetainageAmt" HeaderText="RetainageAmt" />
<asp:BoundField DataField="MaxRetainageAmt" HeaderText="MaxRetainageAmt" />
<asp:BoundField DataField="RetainageTillDate" HeaderText="RetainageTillDate" />
<asp:BoundField DataField="FixedFeeAmt" HeaderText="FixedFeeAmt" />
<asp:BoundField DataField="TotalLabour" HeaderText="TotalLabour" />
<asp:BoundField DataField="TotalExpense" HeaderText="TotalExpense" />
<asp:BoundField DataField="ServiceAmtBilledtoDate" HeaderText="ServiceAmtBilledtoDate" />
<asp:BoundField DataField="ServiceTaxAmtBilledtoDate" HeaderText="ServiceTaxAmtBilledtoDate" />
<asp:BoundField DataField="ExpAmtBilledtoDate" HeaderText="ExpAmtBilledtoDate" />
<asp:BoundField DataField="ExpTaxAmtBilledToDate" HeaderText="ExpTaxAmtBilledToDate" />
<asp:BoundField DataField="ExtraAmount" HeaderText="ExtraAmount" />
<asp:BoundField DataField="ExtraTaxAmount" HeaderText="ExtraTaxAmount" />
<asp:BoundField DataField="ExtraExpAmount" HeaderText="ExtraExpAmount" />
<asp:BoundField DataField="ExtraExpTaxAmount" HeaderText="ExtraExpTaxAmount" />
<asp:BoundField DataField="ExtraAmountBilledToDate" HeaderText="ExtraAmountBilledToDate" />
<asp:BoundField DataField="ExtraTaxAmtBilledToDate" HeaderText="ExtraTaxAmtBilledToDate" />
<asp:BoundField DataField="ExtraExpAmountBilledToDate" HeaderText="ExtraExpAmountBilledToDate" />
<asp:BoundField DataField="ExtraExpTaxAmtBilledToDate" HeaderText="ExtraExpTaxAmtBilledToDate" />
</Columns>
</asp:GridView>
<asp:Panel ID="pnlDetails" runat="server">
<asp:Label ID="lblCurrentID" runat="server" />
<asp:Label ID="lblProjectID" runat="server" Text="Project ID:" /> <asp:Label ID="txtProjectID" runat="server" />
<asp:Label ID="lblConType" runat="server" Text="Contract type:" /> <asp:Label ID="txtConType" runat="server" />
<asp:Label ID="lblConAmount" runat="server" Text="Contract amount:" /> <asp:Label ID="txtConAmount" runat="server" />
<asp:Label ID="lblProjectName" runat="server" Text="Project name:" /> <asp:Label ID="txtProjectName" runat="server" />
<asp:Label ID="lblManager" runat="server" Text="Manager:" /> <asp:Label ID="txtManager" runat="server" />
<asp:Label ID="lblClientID" runat="server" Text="Client ID:" /> <asp:Label ID="txtClientID" runat="server" />
<asp:Label ID="lblBilled" runat="server" Text="Billed:" /> <asp:Label ID="txtBilled" runat="server" />
<asp:Label ID="lblPaid" runat="server" Text="Paid:" /> <asp:Label ID="txtPaid" runat="server" />
<asp:Label ID="lblOwed" runat="server" Text="Owed:" /> <asp:Label ID="txtOwed" runat="server" />
<asp:Label ID="lblFixedFee" runat="server" Text="Fixed fee:" /> <asp:Label ID="txtFixedFee" runat="server" />
<asp:Label ID="lblRetainage" runat="server" Text="Retainage:" /> <asp:Label ID="txtRetainage" runat="server" />
<asp:Label ID="lblProjectRetainer" runat="server" Text="Project retainer:" /> <asp:Label ID="txtProjectRetainer" runat="server" />
<asp:Label ID="lblClientRetainer" runat="server" Text="Client retainer:" /> <asp:Label ID="txtClientRetainer" runat="server" />
<asp:Label ID="lblMST" runat="server" Text="Service tax:" /> <asp:Label ID="txtMST" runat="server" />
<asp:ListBox ID="lstDetails" runat="server" />
</asp:Panel>
</form>
</body>
</html>
