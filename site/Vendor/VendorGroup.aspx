<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.VendorGroup" %>
<!DOCTYPE html>
<html>
<head><title>Vendor Group</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<input type="hidden" id="hiddenTest" name="hiddenTest" value="0" />
<asp:Panel ID="Panel1" runat="server">
<asp:Label ID="lblTitle" runat="server" Text="Vendor Group" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
<asp:Label ID="lblEmpId" runat="server" Text="Vendor ID:" /> <asp:TextBox ID="txtEmpGrp" runat="server" AutoPostBack="true" />
<asp:Image ID="imgList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /> <asp:LinkButton ID="listlink" runat="server" Text="List" /><br />
<asp:Label ID="lblEmpName" runat="server" Text="Vendor Name:" /> <asp:TextBox ID="txtEmpName" runat="server" /><br />
<asp:Label ID="lblNoGroup" runat="server" Visible="false" />
<asp:DataGrid ID="gridGroup" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PagerStyle-Mode="NumericPages" PagerStyle-Position="Top">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EGID" HeaderText="Group ID" SortExpression="EGID" />
<asp:BoundColumn DataField="EGName" HeaderText="Group Name" SortExpression="EGName" />
</Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="Clear All" /> <asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /> <asp:LinkButton ID="LnkReturn" runat="server" Text="Return" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
