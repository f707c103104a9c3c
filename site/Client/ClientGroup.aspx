<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ClientGroup" %>
<!DOCTYPE html>
<html>
<head><title>Client Group</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="Hidden1" name="Hidden1" value="0" /><input type="hidden" id="Hidden2" name="Hidden2" value="0" />
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="lblTitle" runat="server" Text="Client Group" />
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="pnlClientGroup" runat="server">
<asp:Label ID="Label1" runat="server" Text="Client ID:" /> <asp:TextBox ID="txtcClientIDGr" runat="server" AutoPostBack="true" />
<asp:Image ID="imgListCli" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /><br />
<asp:Label ID="Label2" runat="server" Text="Client Company:" /> <asp:Label ID="lblCliName" runat="server" /><br />
<asp:Label ID="Label4" runat="server" Text="Client Manager:" /> <asp:Label ID="lblCliManager" runat="server" /><br />
<asp:Label ID="lblNoGroup" runat="server" Visible="false" />
<asp:DataGrid ID="gridGroup" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PagerStyle-Mode="NumericPages" PagerStyle-Position="Top">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="CGID" HeaderText="Group ID" SortExpression="CGID" />
<asp:BoundColumn DataField="CGName" HeaderText="Group Name" SortExpression="CGName" />
<asp:TemplateColumn HeaderText="Inactive"><ItemTemplate><asp:CheckBox ID="ChkGSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="Clear All" /> <asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /> <asp:LinkButton ID="LnkReturn" runat="server" Text="Return" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
