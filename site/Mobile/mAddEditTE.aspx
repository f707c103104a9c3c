<%@ Page Language="C#" AutoEventWireup="false" Inherits="mAddEditTE" %>
<!DOCTYPE html>
<html>
<head><title>Time Entry</title></head>
<body>
<form id="form1" runat="server">
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="pnlAddEditTE" runat="server">
<asp:Label ID="lblProect" runat="server" /> <asp:DropDownList ID="ddProjID" runat="server" AutoPostBack="true" /><br />
<asp:Label ID="lblName" runat="server" Text="Name:" /> <asp:TextBox ID="lblProjectName" runat="server" /><br />
<asp:Label ID="lblActivity" runat="server" /> <asp:DropDownList ID="ddActID" runat="server" /><br />
<asp:Label ID="lblDate" runat="server" Text="Date:" /> <asp:DropDownList ID="ddMonth" runat="server" AutoPostBack="true" /><asp:DropDownList ID="ddDay" runat="server" /><asp:DropDownList ID="ddYear" runat="server" /><br />
<asp:Label ID="lblHours" runat="server" Text="Hours:" /> <asp:TextBox ID="txtTEHours" runat="server" /><br />
<asp:Label ID="lblBRate" runat="server" Text="Bill rate:" /> <asp:TextBox ID="txtTEBillRate" runat="server" /><br />
<asp:Label ID="lblCRate" runat="server" Text="Cost rate:" /> <asp:TextBox ID="txtTECostRate" runat="server" /><br />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /> <asp:CheckBox ID="chkOT" runat="server" Text="Overtime" /> <asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /> <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" /><br />
<asp:Label ID="lblDescription" runat="server" Text="Description:" /> <asp:TextBox ID="txtTEDescription" runat="server" /><br />
<asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtTEMemo" runat="server" /><br />
<asp:Label ID="lblSpace" runat="server" />
<asp:Button ID="cmdSave" runat="server" Text="Save" /> <asp:Button ID="cmdCancel" runat="server" Text="Cancel" />
</asp:Panel>
</form>
</body>
</html>
