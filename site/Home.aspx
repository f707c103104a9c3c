<%@ Page AutoEventWireup="false" Language="C#" Inherits="Home" %>
<!DOCTYPE html>
<html>
<head><title>Home</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<div>
<b>Quick Summary</b> <asp:Label ID="Label4" runat="server" Text="Employee:" Visible="false" /> <asp:DropDownList ID="ddEmployeeID" runat="server" Visible="false" AutoPostBack="true" />
<asp:Label ID="QuickSummaryContent" runat="server" />
</div>
<div>
<b>Approvals</b>
<asp:TreeView ID="TN1" runat="server" />
</div>
<div><b>Reminders</b> <asp:Label ID="lblReminderContent" runat="server" /></div>
<div><b>Messages</b> <asp:Label ID="lblMessagesContent" runat="server" /></div>
<asp:HiddenField ID="Hidden1" runat="server" />
</form>
</body>
</html>
