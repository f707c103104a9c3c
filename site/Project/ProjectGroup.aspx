<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ProjectGroup" %>
<!DOCTYPE html>
<html>
<head><title>Project Group</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:HiddenField ID="HiddenField1" runat="server" /><asp:HiddenField ID="hiddenTest" runat="server" />
<asp:Panel ID="Panel3" runat="server">
<asp:Label ID="lblTitle" runat="server" Text="Project Group" />
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="pnlClientGroup" runat="server">
<asp:Label ID="lblProjId" runat="server" /> <asp:TextBox ID="txtProjGrp" runat="server" />
<asp:Image ID="imgList" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /><br />
<asp:Label ID="lblProjectName" runat="server" /> <asp:Label ID="lblProjName" runat="server" /><br />
<asp:Label ID="lblProjManager" runat="server" /> <asp:Label ID="lblProjMan" runat="server" /><br />
<asp:Label ID="lblNoGroup" runat="server" Visible="false" />
<asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" PageSize="100">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="PGID" HeaderText="Group ID" SortExpression="PGID" />
<asp:BoundColumn DataField="PGName" HeaderText="Group Name" SortExpression="PGName" />
</Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="Panel4" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="Clear All" /> <asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /> <asp:LinkButton ID="lnkReturn" runat="server" Text="Return" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
