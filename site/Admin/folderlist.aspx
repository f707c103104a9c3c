<%@ Page AutoEventWireup="false" Language="C#" Inherits="FolderList" %>
<!DOCTYPE html>
<html>
<head><title>Select Folder</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:LinkButton ID="LinkButton1" runat="server" Text="Close" OnClientClick="window.close();return false;" />
<asp:TreeView ID="tv" runat="server" PopulateNodesFromClient="false" />
</form>
</body>
</html>
