<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.EmployeeGroup" %>
<html>
<head><title>Employee Groups</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:HiddenField ID="HiddenField1" runat="server" /><asp:HiddenField ID="hiddenTest" runat="server" />
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="Panel1" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="Clear All" /><asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /><asp:LinkButton ID="LnkReturn" runat="server" Text="Return" />
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
<asp:Panel ID="pnlEmpGroup" runat="server">
<asp:Label ID="lblEmpId" runat="server" /><asp:TextBox ID="txtEmpGrp" runat="server" AutoPostBack="true" /><asp:Image ID="imgList" runat="server" ImageUrl="~/images/Buttons/List.gif" /><asp:LinkButton ID="listlink" runat="server" Text="List" /><br />
<asp:Label ID="lblEmpName" runat="server" /><asp:TextBox ID="txtEmpName" runat="server" ReadOnly="true" /><br />
<asp:Label ID="lblNewGroupID" runat="server" /><asp:TextBox ID="txtEmpManager" runat="server" ReadOnly="true" />
</asp:Panel>
</asp:Panel>
<asp:Label ID="lblNoGroup" runat="server" Visible="false" />
<asp:DataGrid ID="gridGroup" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="100" AllowSorting="true">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EGID" HeaderText="Group ID" SortExpression="EGID" />
<asp:BoundColumn DataField="EGName" HeaderText="Group Name" SortExpression="EGName" />
</Columns>
</asp:DataGrid>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
