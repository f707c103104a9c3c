<%@ Page AutoEventWireup="false" Language="C#" Inherits="Billing_MemorizedInvoicesList" %>
<!DOCTYPE html>
<html>
<head><title>Memorized Invoices Due</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTB" runat="server">
<asp:ImageButton ID="cmdProcess" runat="server" AlternateText="Process" /> <asp:LinkButton ID="lnkProcess" runat="server" Text="Process" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:DataGrid ID="gridMI" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:BoundColumn DataField="RecurringID" HeaderText="RecurringID" />
<asp:TemplateColumn HeaderText=""><ItemTemplate><asp:CheckBox ID="chkB" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="InvoiceNumber" HeaderText="Invoice" />
<asp:BoundColumn DataField="ProjID" HeaderText="ProjID" />
<asp:BoundColumn DataField="RecurringName" HeaderText="Name" />
<asp:TemplateColumn HeaderText="Type"><ItemTemplate><asp:ImageButton ID="imgType" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Frequency" HeaderText="Frequency" />
<asp:BoundColumn DataField="ScheduledDate" HeaderText="Date" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="Description" HeaderText="Description" />
<asp:BoundColumn DataField="BQTableID" HeaderText="BQTableID" />
<asp:BoundColumn DataField="AlertType" HeaderText="AlertType" />
<asp:BoundColumn DataField="TransactionOption" HeaderText="TransactionOption" />
<asp:BoundColumn DataField="NextInvNo" HeaderText="NextInvNo" />
<asp:BoundColumn DataField="RecMemo" HeaderText="RecMemo" />
<asp:BoundColumn DataField="UseMemoOnInvoice" HeaderText="UseMemoOnInvoice" />
<asp:BoundColumn DataField="FrequencyCounter" HeaderText="FrequencyCounter" />
</Columns>
</asp:DataGrid>
<asp:Panel ID="PnlConfirmPanel" runat="server" Visible="false"><asp:Label ID="lblConfirm" runat="server" /> <asp:Button ID="btnYesConfirm" runat="server" Text="Yes" /> <asp:Button ID="btnNoConfirm" runat="server" Text="No" /></asp:Panel>
</form>
</body>
</html>
