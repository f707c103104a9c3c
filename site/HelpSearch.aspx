<%@ Page Language="C#" AutoEventWireup="false" Inherits="HelpSearch" %>
<!DOCTYPE html>
<html>
<head><title>Help Search</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
</form>
</body>
</html>
