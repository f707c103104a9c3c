<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ActivityGroup" %>
<html>
<head><title>Activity Groups</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="Panel1" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdClearAll" runat="server" AlternateText="Clear All" /><asp:LinkButton ID="lnkClearAll" runat="server" Text="Clear All" />
<asp:ImageButton ID="cmdReturn" runat="server" AlternateText="Return" /><asp:LinkButton ID="LnkReturn" runat="server" Text="Return" />
<asp:ImageButton ID="cmdNewHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkNewHelp" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
<asp:Label ID="Label1" runat="server" /><asp:TextBox ID="txtcActivityIDGr" runat="server" AutoPostBack="true" /><asp:Image ID="imgListActID" runat="server" ImageUrl="~/images/Buttons/List.gif" />
<asp:CheckBox ID="chkShowActiveOnly" runat="server" Text="Show active only" /><br />
<asp:Label ID="Label2" runat="server" Text="Code / Sub:" /><asp:Label ID="lblActCode" runat="server" /> <asp:Label ID="lblSub" runat="server" Text=":" /> <asp:Label ID="lblActSub" runat="server" /><br />
<asp:TextBox ID="txtActivityDesc" runat="server" ReadOnly="true" /><asp:TextBox ID="txtExpDesc" runat="server" Visible="false" />
</asp:Panel>
<asp:Panel ID="pnlNewScheduleID" runat="server"><asp:Label ID="lblNewGroupID" runat="server" /></asp:Panel>
<asp:Label ID="lblNoGroup" runat="server" Visible="false" />
<asp:DataGrid ID="gridActGrp" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="100">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="AGID" HeaderText="Group ID" />
<asp:BoundColumn DataField="AGDesc" HeaderText="Description" />
</Columns>
</asp:DataGrid>
<input type="hidden" id="Hidden1" value="0" /><select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
