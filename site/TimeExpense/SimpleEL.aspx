<%@ Page Language="C#" AutoEventWireup="false" Inherits="TimeExpense_SimpleEL" %>
<!DOCTYPE html>
<html>
<head><title>Simple Expense Log</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:TextBox ID="txtMsg" runat="server" Visible="false" />
<asp:HiddenField ID="txtDecPlaces" runat="server" /><asp:HiddenField ID="HiddenF1" runat="server" /><asp:HiddenField ID="txtShowAmount" runat="server" Value="0" />
<asp:HiddenField ID="txtBufferState" runat="server" /><asp:HiddenField ID="txtHiddenIsDirty" runat="server" />
<asp:Panel ID="pnlTB" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" /><asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" /><asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlSelection" runat="server">
<asp:Label ID="lblViewBy" runat="server" Text="View By:" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblEmpProj" runat="server" /> <asp:TextBox ID="txtEmpProj" runat="server" AutoPostBack="true" />
<asp:Image ID="lstcmbEmp1" runat="server" AlternateText="List" /> <asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Filters" />
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" />
<asp:CheckBox ID="chkSubmitted" runat="server" Text="Submitted only" />
<asp:CheckBox ID="chkMatchByName" runat="server" Text="Match by Project name" />
<asp:CheckBox ID="chkShowMemo" runat="server" Text="Show memo" />
<asp:CheckBox ID="chkSELShowMore" runat="server" Text="More options" />
<asp:CheckBox ID="chkShowTotals" runat="server" Text="Show totals" />
<asp:RadioButton ID="optUnits" runat="server" GroupName="UnitsAmount" Text="Units" Checked="true" /><asp:RadioButton ID="optAmount" runat="server" GroupName="UnitsAmount" Text="Amount" /><br />
<asp:Label ID="lblPeriodIncl" runat="server" Text="Week including:" />
<asp:DropDownList ID="ddMonth" runat="server" /><asp:DropDownList ID="ddDay" runat="server" /><asp:DropDownList ID="ddYear" runat="server" />
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="&lt;" /><asp:LinkButton ID="lnkToday" runat="server" Text="Today" /><asp:LinkButton ID="lnkNextDay" runat="server" Text="&gt;" />
<asp:Calendar ID="Calendar1" runat="server" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous week" /><asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous week" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" /><asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next week" /><asp:LinkButton ID="lnkNext" runat="server" Text="Next week" />
</asp:Panel>
<asp:LinkButton ID="lstProject" runat="server" Text="Project list" /> <asp:LinkButton ID="lstExpense" runat="server" Text="Expense list" />
<asp:GridView ID="gridELSimple" runat="server" AutoGenerateColumns="false" ShowFooter="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtExpID" runat="server" Text='<%# Eval("ExpID") %>' OnTextChanged="txtExpID_TextChanged" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtELDescription" runat="server" Text='<%# Eval("ELDescription") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H0" runat="server" Width="40px" Text='<%# Eval("H0") %>' /><asp:TextBox ID="ELMemo0" runat="server" Style="display:none" Text='<%# Eval("ELMemo0") %>' /><asp:HiddenField ID="hdnELMoreOptions0" runat="server" Value='<%# Eval("ELMoreOptions0") %>' /><asp:HiddenField ID="ELID0" runat="server" Value='<%# Eval("ELID0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A0" runat="server" Width="50px" Text='<%# Eval("A0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H1" runat="server" Width="40px" Text='<%# Eval("H1") %>' /><asp:TextBox ID="ELMemo1" runat="server" Style="display:none" Text='<%# Eval("ELMemo1") %>' /><asp:HiddenField ID="hdnELMoreOptions1" runat="server" Value='<%# Eval("ELMoreOptions1") %>' /><asp:HiddenField ID="ELID1" runat="server" Value='<%# Eval("ELID1") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A1" runat="server" Width="50px" Text='<%# Eval("A1") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H2" runat="server" Width="40px" Text='<%# Eval("H2") %>' /><asp:TextBox ID="ELMemo2" runat="server" Style="display:none" Text='<%# Eval("ELMemo2") %>' /><asp:HiddenField ID="hdnELMoreOptions2" runat="server" Value='<%# Eval("ELMoreOptions2") %>' /><asp:HiddenField ID="ELID2" runat="server" Value='<%# Eval("ELID2") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A2" runat="server" Width="50px" Text='<%# Eval("A2") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H3" runat="server" Width="40px" Text='<%# Eval("H3") %>' /><asp:TextBox ID="ELMemo3" runat="server" Style="display:none" Text='<%# Eval("ELMemo3") %>' /><asp:HiddenField ID="hdnELMoreOptions3" runat="server" Value='<%# Eval("ELMoreOptions3") %>' /><asp:HiddenField ID="ELID3" runat="server" Value='<%# Eval("ELID3") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A3" runat="server" Width="50px" Text='<%# Eval("A3") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H4" runat="server" Width="40px" Text='<%# Eval("H4") %>' /><asp:TextBox ID="ELMemo4" runat="server" Style="display:none" Text='<%# Eval("ELMemo4") %>' /><asp:HiddenField ID="hdnELMoreOptions4" runat="server" Value='<%# Eval("ELMoreOptions4") %>' /><asp:HiddenField ID="ELID4" runat="server" Value='<%# Eval("ELID4") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A4" runat="server" Width="50px" Text='<%# Eval("A4") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H5" runat="server" Width="40px" Text='<%# Eval("H5") %>' /><asp:TextBox ID="ELMemo5" runat="server" Style="display:none" Text='<%# Eval("ELMemo5") %>' /><asp:HiddenField ID="hdnELMoreOptions5" runat="server" Value='<%# Eval("ELMoreOptions5") %>' /><asp:HiddenField ID="ELID5" runat="server" Value='<%# Eval("ELID5") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A5" runat="server" Width="50px" Text='<%# Eval("A5") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H6" runat="server" Width="40px" Text='<%# Eval("H6") %>' /><asp:TextBox ID="ELMemo6" runat="server" Style="display:none" Text='<%# Eval("ELMemo6") %>' /><asp:HiddenField ID="hdnELMoreOptions6" runat="server" Value='<%# Eval("ELMoreOptions6") %>' /><asp:HiddenField ID="ELID6" runat="server" Value='<%# Eval("ELID6") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="A6" runat="server" Width="50px" Text='<%# Eval("A6") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField HeaderText="Total"><ItemTemplate><%# Eval(ff_BindTotal()) %></ItemTemplate></asp:TemplateField>
</Columns>
</asp:GridView>
<div id="pnlOptions" runat="server">
<asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" Text="Show memo on invoice" /><asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Show memo on journal" />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /><asp:CheckBox ID="chkBillStatus" runat="server" Text="Billed" Enabled="false" />
<asp:CheckBox ID="chkReimb" runat="server" Text="Reimbursable" /><asp:CheckBox ID="chkPaid" runat="server" Text="Paid" /><asp:CheckBox ID="chkELXtra" runat="server" Text="Extra" />
</div>
<asp:Panel ID="pnlTotal" runat="server">
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" />
<asp:Label ID="lblCaptionTotalUnits" runat="server" Text="Total units:" /> <asp:Label ID="lblTotalUnits" runat="server" />
<asp:Label ID="lblCaptionBillableUnits" runat="server" Text="Billable units:" /> <asp:Label ID="lblBillableUnits" runat="server" />
<asp:Label ID="lblCaptionNonBillableUnits" runat="server" Text="Non-billable units:" /> <asp:Label ID="lblNonBillableUnits" runat="server" />
<asp:Label ID="lblCaptionTotalCostAmount" runat="server" Text="Total amount:" /> <asp:Label ID="lblTotalCostAmt" runat="server" />
<asp:Label ID="lblCaptionTotalBillableAmt" runat="server" Text="Billable amount:" /> <asp:Label ID="lblTotalBillableAmt" runat="server" />
<asp:Label ID="lblCaptionTotalNonBillableAmt" runat="server" Text="Non-billable amount:" /> <asp:Label ID="lblTotalNonBillableAmt" runat="server" />
<asp:Label ID="lblTotalBillablePerc" runat="server" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
