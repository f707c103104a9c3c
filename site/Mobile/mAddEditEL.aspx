<%@ Page Language="C#" AutoEventWireup="false" Inherits="mAddEditEL" %>
<!DOCTYPE html>
<html>
<head runat="server"><title>Expense Log</title></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlAddEditTE" runat="server">
  <asp:Label ID="lblTitle" runat="server" /><br />
  <asp:Label ID="lblProect" runat="server" /><asp:DropDownList ID="ddProjID" runat="server" /><br />
  <asp:Label ID="lblName" runat="server" Text="Name:" /><asp:TextBox ID="lblProjectName" runat="server" ReadOnly="True" /><br />
  <asp:Label ID="lblExpense" runat="server" /><asp:DropDownList ID="ddExpID" runat="server" /><br />
  <asp:Label ID="lblDate" runat="server" Text="Date:" /><asp:DropDownList ID="ddMonth" runat="server" AutoPostBack="True" /><asp:DropDownList ID="ddDay" runat="server" /><asp:DropDownList ID="ddYear" runat="server" /><br />
  <asp:Label ID="lblUnits" runat="server" Text="Units:" /><asp:TextBox ID="txtUnits" runat="server" /><br />
  <asp:Label ID="lblCost" runat="server" Text="Cost:" /><asp:TextBox ID="txtCost" runat="server" /><br />
  <asp:Label ID="lblMU" runat="server" Text="Markup %:" /><asp:TextBox ID="txtMU" runat="server" /><br />
  <asp:Label ID="lblAmount" runat="server" Text="Amount:" /><asp:TextBox ID="txtchgAmt" runat="server" ReadOnly="True" /><br />
  <asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><asp:CheckBox ID="chkReimb" runat="server" Text="Reimbursable" /><asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /><asp:CheckBox ID="chkSub" runat="server" Text="Vendor" Enabled="False" /><br />
  <asp:Label ID="lblDescription" runat="server" Text="Description:" /><asp:TextBox ID="txtELDescription" runat="server" /><br />
  <asp:Label ID="lblMemo" runat="server" Text="Memo:" /><asp:TextBox ID="txtELMemo" runat="server" TextMode="MultiLine" /><br />
  <asp:Label ID="lblSpace" runat="server" />
  <asp:Button ID="cmdSave" runat="server" Text="Save" /><asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
</asp:Panel>
</form>
</body>
</html>
