<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Wbfrm_result" %>
<html>
<head><title>Find Results</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:ImageButton ID="cmdNewSearch" runat="server" AlternateText="New Search" /><asp:LinkButton ID="lnkNewSearch" runat="server" Text="New Search" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:Label ID="lblSearchResults" runat="server" Text="Search Results" />
<asp:Panel ID="Panel3" runat="server">
<div id="lblMessage" runat="server"></div>
<asp:Panel ID="pnlGridResults" runat="server">
<asp:DataGrid ID="gridResults" runat="server" AllowPaging="true" AllowSorting="true" />
</asp:Panel>
</asp:Panel>
</form>
</body>
</html>
