<%@ Page Language="C#" AutoEventWireup="false" Inherits="AccNavigator" %>
<!DOCTYPE html>
<html>
<head><title>Accounting</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlBodyMain" runat="server">
<asp:Panel ID="pnlBody1" runat="server"><asp:ImageButton ID="imgPO" runat="server" ImageUrl="images/Navigator/PO_75x75.jpg" /><asp:Label ID="lblPO" runat="server" /></asp:Panel>
<asp:Panel ID="pnlBody2" runat="server"><asp:ImageButton ID="imgRI" runat="server" ImageUrl="images/Navigator/RI_75x75.jpg" /><asp:Label ID="lblRI" runat="server" Text="Receive Items" /></asp:Panel>
<asp:Panel ID="pnlBody3" runat="server"><asp:ImageButton ID="imgVB" runat="server" ImageUrl="images/Navigator/VendorBill_75x75.jpg" /><asp:Label ID="lblVB" runat="server" /></asp:Panel>
<asp:Panel ID="pnlBody4" runat="server"><asp:ImageButton ID="imgChartofAccounts" runat="server" ImageUrl="images/Navigator/ChartofAccounts_75x75.jpg" /><asp:Label ID="lblChartofAccounts" runat="server" Text="Chart of Accounts" /></asp:Panel>
</asp:Panel>
</form>
</body>
</html>
