<%@ Page Language="C#" AutoEventWireup="false" Inherits="TimeExpense_SimpleTE" %>
<!DOCTYPE html>
<html>
<head><title>Simple Time Card</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:TextBox ID="txtMsg" runat="server" Visible="false" />
<asp:HiddenField ID="txtDecPlaces" runat="server" /><asp:HiddenField ID="HiddenF1" runat="server" />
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
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" />
<asp:CheckBox ID="chkSubmitted" runat="server" Text="Submitted only" />
<asp:CheckBox ID="chkMatchByName" runat="server" Text="Match by Project name" />
<asp:CheckBox ID="chkShowMemo" runat="server" Text="Show memo" />
<asp:CheckBox ID="chkSTCMoreOptions" runat="server" Text="More options" />
<asp:CheckBox ID="chkShowTotals" runat="server" Text="Show totals" /><br />
<asp:Label ID="lblPeriodIncl" runat="server" Text="Week including:" />
<asp:DropDownList ID="ddMonth" runat="server" /><asp:DropDownList ID="ddDay" runat="server" /><asp:DropDownList ID="ddYear" runat="server" />
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="&lt;" /><asp:LinkButton ID="lnkToday" runat="server" Text="Today" /><asp:LinkButton ID="lnkNextDay" runat="server" Text="&gt;" />
<asp:Calendar ID="Calendar1" runat="server" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous week" /><asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous week" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" /><asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next week" /><asp:LinkButton ID="lnkNext" runat="server" Text="Next week" />
</asp:Panel>
<asp:LinkButton ID="lstProject" runat="server" Text="Project list" /> <asp:LinkButton ID="lstActivity" runat="server" Text="Activity list" />
<asp:GridView ID="gridTESimple" runat="server" AutoGenerateColumns="false" ShowFooter="true">
<Columns>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtProjectName" runat="server" Text='<%# Eval("ProjectName") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtActivityID" runat="server" Text='<%# Eval("ActivityID") %>' OnTextChanged="txtActivityID_TextChanged" /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="txtTEDescription" runat="server" Text='<%# Eval("TEDescription") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H0" runat="server" Width="40px" Text='<%# Eval("H0") %>' /><asp:TextBox ID="TEMemo0" runat="server" Style="display:none" Text='<%# Eval("TEMemo0") %>' /><asp:HiddenField ID="hdnSTCMoreOptions0" runat="server" Value='<%# (Eval("TEBill0") + "," + Eval("TEOT0") + "," + Eval("TEXtraWork0")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H1" runat="server" Width="40px" Text='<%# Eval("H1") %>' /><asp:TextBox ID="TEMemo1" runat="server" Style="display:none" Text='<%# Eval("TEMemo1") %>' /><asp:HiddenField ID="hdnSTCMoreOptions1" runat="server" Value='<%# (Eval("TEBill1") + "," + Eval("TEOT1") + "," + Eval("TEXtraWork1")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H2" runat="server" Width="40px" Text='<%# Eval("H2") %>' /><asp:TextBox ID="TEMemo2" runat="server" Style="display:none" Text='<%# Eval("TEMemo2") %>' /><asp:HiddenField ID="hdnSTCMoreOptions2" runat="server" Value='<%# (Eval("TEBill2") + "," + Eval("TEOT2") + "," + Eval("TEXtraWork2")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H3" runat="server" Width="40px" Text='<%# Eval("H3") %>' /><asp:TextBox ID="TEMemo3" runat="server" Style="display:none" Text='<%# Eval("TEMemo3") %>' /><asp:HiddenField ID="hdnSTCMoreOptions3" runat="server" Value='<%# (Eval("TEBill3") + "," + Eval("TEOT3") + "," + Eval("TEXtraWork3")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H4" runat="server" Width="40px" Text='<%# Eval("H4") %>' /><asp:TextBox ID="TEMemo4" runat="server" Style="display:none" Text='<%# Eval("TEMemo4") %>' /><asp:HiddenField ID="hdnSTCMoreOptions4" runat="server" Value='<%# (Eval("TEBill4") + "," + Eval("TEOT4") + "," + Eval("TEXtraWork4")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H5" runat="server" Width="40px" Text='<%# Eval("H5") %>' /><asp:TextBox ID="TEMemo5" runat="server" Style="display:none" Text='<%# Eval("TEMemo5") %>' /><asp:HiddenField ID="hdnSTCMoreOptions5" runat="server" Value='<%# (Eval("TEBill5") + "," + Eval("TEOT5") + "," + Eval("TEXtraWork5")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:TemplateField><ItemTemplate><asp:TextBox ID="H6" runat="server" Width="40px" Text='<%# Eval("H6") %>' /><asp:TextBox ID="TEMemo6" runat="server" Style="display:none" Text='<%# Eval("TEMemo6") %>' /><asp:HiddenField ID="hdnSTCMoreOptions6" runat="server" Value='<%# (Eval("TEBill6") + "," + Eval("TEOT6") + "," + Eval("TEXtraWork6")).Replace("True", "-1").Replace("False", "0") %>' /></ItemTemplate></asp:TemplateField>
<asp:BoundField DataField="RowTotal" HeaderText="Total" />
</Columns>
</asp:GridView>
<asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /><asp:CheckBox ID="chkXtra" runat="server" Text="Extra" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" Text="Show memo on invoice" /><asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Show memo on journal" />
<asp:Panel ID="pnlTotal" runat="server">
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" />
<asp:Label ID="lblTotHrs" runat="server" /> <asp:Label ID="lblBillableHours" runat="server" /> <asp:Label ID="lblNonBillableHours" runat="server" /> <asp:Label ID="lblBillablePercentage" runat="server" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
