<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.PurchaseOrder_POTransHistory" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Purchase Order History</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="HiddnDoPostBkPONO" name="HiddnDoPostBkPONO" value="0" />
<asp:Panel ID="pnlTB" runat="server">
<asp:ImageButton ID="btnRefresh" runat="server" AlternateText="Refresh" /> <asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlSchedule" runat="server">
<asp:Label ID="lblScheduleStatus" runat="server" Text="PO Number:" /> <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="true" />
<asp:Image ID="ImgListPONOS" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:CheckBox ID="ChkShowActive" runat="server" Text="Show active only" AutoPostBack="true" /><br />
<asp:Label ID="lblVendorID" runat="server" Text="Vendor ID:" /> <asp:TextBox ID="TxtVendor" runat="server" />
<asp:Label ID="Label1" runat="server" Text="Date:" /> <asp:TextBox ID="txtReciveDate" runat="server" />
<asp:Label ID="LblApprovalStatus" runat="server" Text="Status:" /> <asp:Image ID="imgApprovalStatus" runat="server" AlternateText="Approval status" Visible="false" /><br />
<asp:Label ID="lblAddress" runat="server" Text="Vendor Address:" /> <asp:TextBox ID="txtVendorAddress" runat="server" TextMode="MultiLine" />
<asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
</asp:Panel>
<asp:DataGrid ID="GridPOHistory" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:BoundColumn DataField="Type" HeaderText="Type" SortExpression="Type" />
<asp:BoundColumn DataField="Date" HeaderText="Date" SortExpression="[Date]" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="Project ID" HeaderText="Project ID" SortExpression="[Project ID]" />
<asp:BoundColumn DataField="Item ID" HeaderText="Item ID" SortExpression="[Item ID]" />
<asp:BoundColumn DataField="Units/Hrs (Actual)" HeaderText="Units/Hrs (Actual)" />
<asp:BoundColumn DataField="Units/Hrs (Recieved/Billed)" HeaderText="Units/Hrs (Received/Billed)" />
<asp:BoundColumn DataField="Remaining" HeaderText="Remaining" />
<asp:TemplateColumn HeaderText="Memo"><ItemTemplate><asp:LinkButton ID="LnkMemo" runat="server" Text="Memo" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<span id="txtMsg" runat="server">No history for this purchase order.</span>
<asp:Panel ID="pnlMemo" runat="server"><asp:TextBox ID="txtliMemo" runat="server" TextMode="MultiLine" /></asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
