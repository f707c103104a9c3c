<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Client_Edit" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title id="title1" runat="server">Client</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="Hidden1" name="Hidden1" /><input type="hidden" id="Hidden2" name="Hidden2" />
<asp:HiddenField ID="txtDecPlaces" runat="server" /><asp:HiddenField ID="hdnClientViewFocus" runat="server" Value="0" />
<asp:HiddenField ID="txtBufferState" runat="server" /><asp:HiddenField ID="paneltoshow" runat="server" />
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /> <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdContact" runat="server" AlternateText="Contacts" /> <asp:LinkButton ID="LnkContact" runat="server" Text="Contacts" />
<asp:ImageButton ID="cmdClone" runat="server" AlternateText="Clone" /> <asp:LinkButton ID="lnkClone" runat="server" Text="Clone" />
<asp:ImageButton ID="cmdGroup" runat="server" AlternateText="Group" /> <asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
<asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="Attach" /> <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:CheckBox ID="chk_Status" runat="server" Text="Show active only" AutoPostBack="true" /> <asp:CheckBox ID="chkFilters" runat="server" Text="Filters" />
</asp:Panel>
<asp:Panel ID="btnGeneral" runat="server">General</asp:Panel>
<asp:Panel ID="btnOther" runat="server">Details</asp:Panel>
<asp:Panel ID="btnAccount" runat="server">Account</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
<asp:LinkButton ID="lnkClientHistory" runat="server" Text="History" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" /> <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" /> <asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
</asp:Panel>
<asp:Panel ID="ClientGeneral" runat="server">
<asp:CheckBox ID="chkAutoAdd" runat="server" Text="Auto Add New Project" AutoPostBack="true" />
<asp:Panel ID="pnlAddNewProj" runat="server" Visible="false">
<asp:Label ID="Label14" runat="server" Text="Based on:" /> <asp:TextBox ID="txtcProjectID" runat="server" />
<asp:Image ID="ImgListCliProj" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:Label ID="Label3" runat="server" Text="Project Code:" /> <asp:TextBox ID="txtProjCode" runat="server" />
<asp:Label ID="Label5" runat="server" Text="Phase:" /> <asp:TextBox ID="txtProjPhase" runat="server" />
<asp:LinkButton ID="FilterProject" runat="server" Text="Filters" />
</asp:Panel>
<asp:Label ID="lblClient" runat="server" Text="Client ID:" /> <asp:TextBox ID="txtCliID" runat="server" /><br />
<asp:Label ID="lblCompany" runat="server" Text="Company:" /> <asp:TextBox ID="txtCliCo" runat="server" /><br />
<asp:Label ID="Label17" runat="server" Text="Client Manager:" /> <asp:TextBox ID="txtcClientManager" runat="server" />
<asp:Image ID="imgListCli" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:LinkButton ID="FilterEmpVen" runat="server" Text="Filters" /><br />
<asp:Label ID="Label12" runat="server" Text="Fed ID:" /> <asp:TextBox ID="txtCliFedId" runat="server" /><br />
<asp:Label ID="Label6" runat="server" Text="Client Since:" />
<asp:DropDownList ID="cmbMonth" runat="server" /> <asp:DropDownList ID="cmbDay" runat="server" /> <asp:DropDownList ID="cmbYear" runat="server" /><br />
<asp:Label ID="Label16" runat="server" Text="Status:" />
<asp:DropDownList ID="cmbClientStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>InActive</asp:ListItem></asp:DropDownList><br />
<asp:Label ID="Label59" runat="server" Text="Address" /><br />
<asp:Label ID="lblStreet" runat="server" Text="Street:" /> <asp:TextBox ID="txtCliSt" runat="server" />
<asp:Label ID="Label18" runat="server" Text="Street 2:" /> <asp:TextBox ID="txtStreet2" runat="server" /><br />
<asp:Label ID="Label4" runat="server" Text="City:" /> <asp:TextBox ID="txtCliCity" runat="server" />
<asp:Label ID="lblClientState" runat="server" Text="State:" /> <asp:TextBox ID="txtCliState" runat="server" />
<asp:Label ID="lblClientZip" runat="server" Text="Zip:" /> <asp:TextBox ID="txtCliZip" runat="server" />
<asp:Label ID="Label7" runat="server" Text="Country:" /> <asp:TextBox ID="txtCliCountry" runat="server" /><br />
<asp:Label ID="Label8" runat="server" Text="Phone:" /> <asp:TextBox ID="txtCliPhone" runat="server" />
<asp:Label ID="Label10" runat="server" Text="Fax:" /> <asp:TextBox ID="txtCliFax" runat="server" /><br />
<asp:Label ID="Label11" runat="server" Text="Web:" /> <asp:TextBox ID="txtCliWeb" runat="server" />
<asp:Label ID="Label9" runat="server" Text="E-mail:" /> <asp:TextBox ID="txtCliEmail" runat="server" /><br />
<asp:Label ID="lblClientOther1" runat="server" Text="Custom 1:" /> <asp:TextBox ID="txtOther1" runat="server" />
<asp:Label ID="lblClientOther2" runat="server" Text="Custom 2:" /> <asp:TextBox ID="txtOther2" runat="server" /><br />
<asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtCliMemo" runat="server" TextMode="MultiLine" />
</asp:Panel>
<asp:Panel ID="ClientAccounts" runat="server">
<asp:Label ID="LabelCostth" runat="server" Text="Cost" /> <asp:Label ID="Label63" runat="server" Text="Billable" /> <asp:Label ID="Label64" runat="server" Text="Billed" /><br />
<asp:Label ID="LabelTotHrs5" runat="server" Text="Hours:" /> <asp:TextBox ID="lblTEHours" runat="server" ReadOnly="true" />
<asp:Label ID="Label90" runat="server" Text="Actual Hours:" /> <asp:TextBox ID="lblaHours" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label65" runat="server" Text="Labor:" /> <asp:TextBox ID="lblNetLaborCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblNetLaborBillAmt" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblServicesBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label66" runat="server" Text="Extra Labor:" /> <asp:TextBox ID="lblExtraLaborCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblExtraLaborAmt" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblExtraServicesBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label67" runat="server" Text="Total Labor:" /> <asp:TextBox ID="lblTotLbrCostAmt" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblTotLbrBillAmt" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblTotalServicesBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label74" runat="server" Text="Expenses:" /> <asp:TextBox ID="lblExpCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblNonReimbExpCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblExpBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label75" runat="server" Text="Extra Expenses:" /> <asp:TextBox ID="lblExtraExpCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblReimbExpCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblExtraExpBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label76" runat="server" Text="Total Expenses:" /> <asp:TextBox ID="lblTotExpCostAmt" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblTotExpBillAmt" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblTotalExpBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="Label80" runat="server" Text="Total:" /> <asp:TextBox ID="lblTotalCost" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblTotAmtBillable" runat="server" ReadOnly="true" /> <asp:TextBox ID="lblTotalBilled" runat="server" ReadOnly="true" /><br />
<asp:Label ID="LabelRetPaid2" runat="server" Text="Retainer Paid:" /> <asp:TextBox ID="lblRetainerPaid" runat="server" ReadOnly="true" />
<asp:Label ID="LabelRetUsed2" runat="server" Text="Retainer Used:" /> <asp:TextBox ID="lblRetainerUsed" runat="server" ReadOnly="true" />
<asp:Label ID="LabelRetPaid3" runat="server" Text="Retainer Available:" /> <asp:TextBox ID="lblRetainerAvail" runat="server" ReadOnly="true" /><br />
<asp:Label ID="LabelBilledPre_Tax" runat="server" Text="Billed Pre-Tax:" /> <asp:TextBox ID="lblPreTaxBilled" runat="server" ReadOnly="true" />
<asp:Label ID="LabelNetBilled2" runat="server" Text="Net Billed:" /> <asp:TextBox ID="lblNetAmtBilled" runat="server" ReadOnly="true" />
<asp:Label ID="LabelTotBilled2" runat="server" Text="Total Billed:" /> <asp:TextBox ID="lblTotAmtBilled" runat="server" ReadOnly="true" />
<asp:Label ID="LabelTotPaid2" runat="server" Text="Total Paid:" /> <asp:TextBox ID="lblTotAmtPaid" runat="server" ReadOnly="true" />
<asp:Label ID="Label91" runat="server" /> <asp:Label ID="Label89" runat="server" /><br />
<asp:Label ID="Label104" runat="server" Text="Total Owed:" /> <asp:TextBox ID="lblTotalAmtOwed" runat="server" ReadOnly="true" /><br />
<asp:ImageButton ID="btnRefresh" runat="server" AlternateText="Refresh" /> <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="btnPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="Linkbutton1" runat="server" Text="Print" />
</asp:Panel>
<asp:Panel ID="ClientDetails" runat="server">
<asp:Label ID="Label35" runat="server" Text="Main Contact" /><br />
<asp:Label ID="Label36" runat="server" Text="Salutation:" />
<asp:DropDownList ID="ddClientSalute" runat="server"><asp:ListItem></asp:ListItem><asp:ListItem>Mr.</asp:ListItem><asp:ListItem>Mrs.</asp:ListItem><asp:ListItem>Ms.</asp:ListItem><asp:ListItem>Dr.</asp:ListItem></asp:DropDownList>
<asp:Label ID="Label37" runat="server" Text="First Name:" /> <asp:TextBox ID="txtFName" runat="server" />
<asp:Label ID="Label38" runat="server" Text="MI:" /> <asp:TextBox ID="txtMI" runat="server" />
<asp:Label ID="Label39" runat="server" Text="Last Name:" /> <asp:TextBox ID="txtLastName" runat="server" /><br />
<asp:Label ID="Label40" runat="server" Text="Phone:" /> <asp:TextBox ID="txtPhone" runat="server" />
<asp:Label ID="Label41" runat="server" Text="Ext:" /> <asp:TextBox ID="txtExt" runat="server" />
<asp:Label ID="Label42" runat="server" Text="Fax:" /> <asp:TextBox ID="txtFax" runat="server" />
<asp:Label ID="Label56" runat="server" Text="Mobile:" /> <asp:TextBox ID="txtMobile" runat="server" /><br />
<asp:Label ID="Label13" runat="server" Text="Billing" /><br />
<asp:Label ID="Label20" runat="server" Text="Terms:" /> <asp:DropDownList ID="ddClientTerm" runat="server" />
<asp:Label ID="Label19" runat="server" Text="Currency:" /> <asp:DropDownList ID="ddClientCurrency" runat="server" /><br />
<asp:Label ID="Label43" runat="server" Text="Taxes" />
<asp:Label ID="lblClientMST" runat="server" Text="Main Service Tax:" /> <asp:TextBox ID="MainServiceTax" runat="server" />
<asp:Label ID="lblClientMET" runat="server" Text="Main Expense Tax:" /> <asp:TextBox ID="MainExpenseTax" runat="server" /><br />
<asp:CheckBox ID="chkTaxExempted" runat="server" Text="Tax exempt" />
<asp:CheckBox ID="ChckMstToExcludeSrvctax" runat="server" Text="Exclude service item tax" />
<asp:CheckBox ID="ChckMetToExcludeExpnstax" runat="server" Text="Exclude expense item tax" /><br />
<asp:Label ID="Label44" runat="server" Text="Custom" />
<asp:Label ID="lblClientOther3" runat="server" Text="Custom 3:" /> <asp:TextBox ID="txtOther3" runat="server" />
<asp:Label ID="lblClientOther4" runat="server" Text="Custom 4:" /> <asp:TextBox ID="txtOther4" runat="server" />
<asp:Label ID="lblClientOther5" runat="server" Text="Custom 5:" /> <asp:TextBox ID="txtOther5" runat="server" /><br />
<asp:Label ID="Label45" runat="server" Text="Invoices" />
<asp:Label ID="Label57" runat="server" Text="Message on invoice:" /> <asp:TextBox ID="txtMsgOnInvoice" runat="server" TextMode="MultiLine" />
<asp:CheckBox ID="chkEmailInvoice" runat="server" Text="E-mail invoice" /> <asp:CheckBox ID="chkJointInvoice" runat="server" Text="Joint invoice" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
