<%@ Page AutoEventWireup="false" Language="C#" Inherits="RenneLin.AddNewEFS" %>
<!DOCTYPE html>
<html>
<head><title>New Expense Fee Schedule</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="Panel2" runat="server">
<asp:ImageButton ID="img_Nsave" runat="server" AlternateText="save" /> <asp:LinkButton ID="lnk_Nsave" runat="server" Text="save" />
<asp:ImageButton ID="img_NCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnk_NCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="img_NHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnk_NHelp" runat="server" Text="Help" />
</asp:Panel><asp:Panel ID="pnlNewScheduleID" runat="server">
<asp:Label ID="lblSchedID" runat="server" Text="Schedule ID:" /> <asp:TextBox ID="txtNewScheduleID" runat="server" /><br /><asp:Label ID="lblSchedDesc" runat="server" Text="Name:" /> <asp:TextBox ID="txtNewScheduleDesc" runat="server" /><br />
<asp:CheckBox ID="chkBasedOn" runat="server" Text="Based on" /> <asp:DropDownList ID="ddbasedOn" runat="server" />
</asp:Panel>
</form>
</body>
</html>
