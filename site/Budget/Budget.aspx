<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Budget" %>
<!DOCTYPE html>
<html>
<head><title>Budget</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="Hidden2" value="0" />
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:Panel ID="pnlMain" runat="server">
<asp:Label ID="lblBudgetID" runat="server" Text="Budget ID:" /> <asp:DropDownList ID="ddBudgetId" runat="server" AutoPostBack="true" />
<asp:Label ID="Label11" runat="server" Text="Status:" /> <asp:DropDownList ID="ddStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList><br />
<asp:Label ID="Label8" runat="server" Text="Created by:" /> <asp:TextBox ID="txtCreatedby" runat="server" />
<asp:Image ID="lstEmp" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="Label10" runat="server" Text="Description:" /> <asp:TextBox ID="txtBudgetDesc" runat="server" /><br />
<asp:Label ID="Label9" runat="server" Text="Service Fee Schedule:" /> <asp:DropDownList ID="ddSFS" runat="server" AutoPostBack="true" />
<asp:Label ID="Label12" runat="server" Text="Expense Fee Schedule:" /> <asp:DropDownList ID="ddEFS" runat="server" AutoPostBack="true" /><br />
<asp:CheckBox ID="chkShowVendors" runat="server" Text="Show Vendors" AutoPostBack="true" />
<asp:CheckBox ID="chkApprove" runat="server" Text="Approved" />
<asp:CheckBox ID="chkGetRatesFromActivity" runat="server" Text="Get rates from activity" AutoPostBack="true" />
<asp:CheckBox ID="ChkApprovedOnly" runat="server" Text="Approved only" AutoPostBack="true" />
<asp:LinkButton ID="lnkbtnshowEst" runat="server" Text="Show Estimate..." /> <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:Image ID="imgBudget" runat="server" Visible="false" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
<asp:Panel ID="pnlService" runat="server"><asp:LinkButton ID="btnService" runat="server" Text="Services" /></asp:Panel>
<asp:Panel ID="pnlExpense" runat="server"><asp:LinkButton ID="btnExpense" runat="server" Text="Expenses" /></asp:Panel>
</asp:Panel>
<asp:DataGrid ID="gridService" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:BoundColumn DataField="BAID" HeaderText="Line" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelectSrvc" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Select" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="EGID" HeaderText="Employee Group" SortExpression="EGID" />
<asp:BoundColumn DataField="ActivityID" HeaderText="Activity" SortExpression="ActivityID" />
<asp:BoundColumn DataField="AGID" HeaderText="Activity Group" SortExpression="AGID" />
<asp:BoundColumn DataField="BADescription" HeaderText="Description" SortExpression="BADescription" />
<asp:BoundColumn DataField="BAHours" HeaderText="Hours" SortExpression="BAHours" />
<asp:BoundColumn DataField="BARate" HeaderText="Rate" SortExpression="BARate" />
<asp:BoundColumn DataField="PercentComplete" HeaderText="% Done" SortExpression="PercentComplete" />
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmt" runat="server" ReadOnly="true" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButtonSrvc" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:DataGrid ID="GridExpense" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:BoundColumn DataField="BEID" HeaderText="Line" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelectExpense" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Select" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="EGID" HeaderText="Employee Group" SortExpression="EGID" />
<asp:BoundColumn DataField="ExpID" HeaderText="Expense" SortExpression="ExpID" />
<asp:BoundColumn DataField="XGID" HeaderText="Expense Group" SortExpression="XGID" />
<asp:BoundColumn DataField="BEDescription" HeaderText="Description" SortExpression="BEDescription" />
<asp:BoundColumn DataField="BEUnits" HeaderText="Units" SortExpression="BEUnits" />
<asp:BoundColumn DataField="BEAmt" HeaderText="Cost" SortExpression="BEAmt" />
<asp:BoundColumn DataField="BEMarkup" HeaderText="Markup" SortExpression="BEMarkup" />
<asp:BoundColumn DataField="PercentComplete" HeaderText="% Done" SortExpression="PercentComplete" />
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:TextBox ID="txtAmountExp" runat="server" ReadOnly="true" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButtonExpense" runat="server" CommandName="Select" CommandArgument="DeleteRow" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlToolBarNewEdit" runat="server" style="display:none">
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /> <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="imgaddActPnlEdit" runat="server" AlternateText="Add Activity" /> <asp:LinkButton ID="lnkAddNewActPnlEdit" runat="server" Text="Add Activity" />
<asp:ImageButton ID="imgaddExpPnlEdit" runat="server" AlternateText="Add Expense" /> <asp:LinkButton ID="lnkAddNewExpPnlEdit" runat="server" Text="Add Expense" />
<asp:ImageButton ID="cmdPrintPnlEdit" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrintPnlEdit" runat="server" Text="Print" />
<img id="cmdHelpPnlEdit" runat="server" alt="Help" /> <asp:LinkButton ID="lnkHelpPnlEdit" runat="server" Text="Help" />
<asp:ImageButton ID="cmdNewClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkNewClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlEditPanel" runat="server" style="display:none">
<asp:Label ID="Label25" runat="server" Text="Line" /><br />
<asp:Label ID="Label13" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmp" runat="server" AutoPostBack="true" />
<asp:Image ID="lnkEmpList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="Label14" runat="server" Text="Employee Group:" /> <asp:DropDownList ID="ddEmpGroupId" runat="server" AutoPostBack="true" /><br />
<asp:Label ID="lblAC" runat="server" Text="Activity:" /> <asp:TextBox ID="txtact" runat="server" AutoPostBack="true" />
<asp:Image ID="lnkactList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="lblAGID" runat="server" Text="Activity Group" /> <asp:DropDownList ID="ddAGID" runat="server" AutoPostBack="true" />
<asp:Label ID="lblEC" runat="server" Text="Expense:" /> <asp:TextBox ID="txtExp" runat="server" AutoPostBack="true" />
<asp:Image ID="lnkExpList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="lblXGID" runat="server" Text="Expense Group:" /> <asp:DropDownList ID="ddXGID" runat="server" AutoPostBack="true" /><br />
<asp:Label ID="Label17" runat="server" Text="Description:" /> <asp:TextBox ID="txtDesc" runat="server" /><br />
<asp:Label ID="lblHrs" runat="server" Text="Hours:" /> <asp:TextBox ID="txtHrs" runat="server" />
<asp:Label ID="lblRate" runat="server" Text="Rate:" /> <asp:TextBox ID="txtRate" runat="server" />
<asp:Label ID="lblCostRate" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="TxtCostRate" runat="server" />
<asp:Label ID="lblUnit" runat="server" Text="Units:" /> <asp:TextBox ID="txtUnit" runat="server" />
<asp:Label ID="lblCost" runat="server" Text="Cost:" /> <asp:TextBox ID="txtCost" runat="server" />
<asp:Label ID="lblMU" runat="server" Text="Markup %:" /> <asp:TextBox ID="txtMU" runat="server" /><br />
<asp:Label ID="lblTax1" runat="server" Text="Tax1 %:" /> <asp:TextBox ID="txtTax1" runat="server" />
<asp:Label ID="lblTax2" runat="server" Text="Tax2 %:" /> <asp:TextBox ID="txtTax2" runat="server" />
<asp:Label ID="lblTax3" runat="server" Text="Tax3 %:" /> <asp:TextBox ID="txtTax3" runat="server" />
<asp:Label ID="Label24" runat="server" Text="% Done:" /> <asp:TextBox ID="txtDone" runat="server" /><br />
<asp:Label ID="Label5" runat="server" /><asp:LinkButton ID="lnkShowCustomFields" runat="server" Text="(+) Custom Fields" />
<asp:Panel ID="PanelCustomFields22" runat="server" Visible="false">
<asp:Label ID="Lbl1Other1" runat="server" Text="Custom1" /> <asp:TextBox ID="TxtOther1" runat="server" /><asp:Image ID="imgCustom1" runat="server" Visible="false" />
<asp:Label ID="Lbl1Other2" runat="server" Text="Custom2" /> <asp:TextBox ID="TxtOther2" runat="server" /><asp:Image ID="imgCustom2" runat="server" Visible="false" />
<asp:Label ID="Lbl1Other3" runat="server" Text="Custom3" /> <asp:TextBox ID="TxtOther3" runat="server" /><asp:Image ID="imgCustom3" runat="server" Visible="false" />
</asp:Panel>
<asp:LinkButton ID="lnkCancel0" runat="server" Text="(+) Memo" />
<asp:Panel ID="Panel8" runat="server" Visible="false">
<asp:Label ID="Label6" runat="server" Text="Memo:" /> <asp:TextBox ID="txtBudget_ItemMemo" runat="server" TextMode="MultiLine" />
</asp:Panel>
</asp:Panel>
<asp:Panel ID="pnlTotalSummary" runat="server">
<asp:Label ID="Label1" runat="server" Text="Labor Total:" /> <asp:TextBox ID="txtLabTotal" runat="server" ReadOnly="true" />
<asp:Label ID="Label2" runat="server" Text="Expense Total:" /> <asp:TextBox ID="txtExpTotal" runat="server" ReadOnly="true" />
<asp:Label ID="Label3" runat="server" Text="Misc:" /> <asp:TextBox ID="txtMiscAmt" runat="server" />
<asp:Label ID="Label4" runat="server" Text="Total:" /> <asp:TextBox ID="txtTotal" runat="server" ReadOnly="true" />
</asp:Panel>
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="imgaddAct" runat="server" AlternateText="Add Activity" /> <asp:LinkButton ID="lnkAddNewAct" runat="server" Text="Add Activity" />
<asp:ImageButton ID="imgaddExp" runat="server" AlternateText="Add Expense" /> <asp:LinkButton ID="lnkAddNewExp" runat="server" Text="Add Expense" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete Line" /> <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete Line" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New Budget" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New Budget" />
<asp:ImageButton ID="cmdDeleteBudget" runat="server" AlternateText="Delete Budget" /> <asp:LinkButton ID="lnkDeleteBudget" runat="server" Text="Del Budget" />
<asp:ImageButton ID="cmdEstimate" runat="server" AlternateText="Create Estimate" /> <asp:LinkButton ID="lnkCreateEst" runat="server" Text="Create Est" />
<asp:ImageButton ID="cmdInvoice" runat="server" AlternateText="Invoice" /> <asp:LinkButton ID="lnkInvoice" runat="server" Text="Invoice" />
<asp:ImageButton ID="cmdAssign" runat="server" AlternateText="Assign" /> <asp:LinkButton ID="lnkAssign" runat="server" Text="Assign" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<img id="cmdHelp" runat="server" alt="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
