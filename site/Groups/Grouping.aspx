<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Grouping" %>
<html>
<head id="Head1" runat="server"><title>Grouping</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="PnlProjCtlFilters" runat="server">
<asp:Label ID="lblName" runat="server" Text="Group ID:" /><asp:TextBox ID="txtGrpID" runat="server" AutoPostBack="true" /><asp:Image ID="lstGpID" runat="server" ImageUrl="~/images/Buttons/List.gif" />
<asp:TextBox ID="txtGrpName" runat="server" /><asp:CheckBox ID="chkInActive" runat="server" Text="Inactive" /><br />
<asp:CheckBox ID="chkIncludeAll" runat="server" Text="Include all" AutoPostBack="true" /><asp:CheckBox ID="chkShowActive" runat="server" Text="Show active only" AutoPostBack="true" />
<asp:TextBox ID="txtFind" runat="server" /><asp:Image ID="cmdFind" runat="server" AlternateText="Find" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
<asp:Label ID="lblHeading1" runat="server" Text="Items Available" />
<asp:GridView ID="gridAvailableItems" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:TemplateField><HeaderTemplate><asp:CheckBox ID="chkAllAssigned" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelIttem" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:ButtonField CommandName="Select" Text="Select" />
<asp:BoundField DataField="Col1" SortExpression="Col1" />
<asp:BoundField DataField="Col2" SortExpression="Col2" />
<asp:BoundField DataField="Col3" SortExpression="Col3" />
<asp:BoundField DataField="Col4" SortExpression="Col4" />
<asp:BoundField DataField="Col5" SortExpression="Col5" />
</Columns>
</asp:GridView>
<asp:Button ID="cmdAdd" runat="server" Text="Add &gt;" /><asp:Button ID="cmdAddAll" runat="server" Text="Add All &gt;&gt;" />
<asp:Button ID="cmdRemove" runat="server" Text="&lt; Remove" /><asp:Button ID="cmdRemoveAll" runat="server" Text="&lt;&lt; Remove All" />
<asp:Label ID="lblHeading2" runat="server" Text="Items Included" />
<asp:GridView ID="gridAssignedItems" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:TemplateField><HeaderTemplate><asp:CheckBox ID="chkAllAssigned" runat="server" /></HeaderTemplate><ItemTemplate><asp:CheckBox ID="chkSelAssignedItem" runat="server" /></ItemTemplate></asp:TemplateField>
<asp:ButtonField CommandName="Select" Text="Select" />
<asp:BoundField DataField="Col1" SortExpression="Col1" />
<asp:BoundField DataField="Col2" SortExpression="Col2" />
<asp:BoundField DataField="Col3" SortExpression="Col3" />
<asp:BoundField DataField="Col4" SortExpression="Col4" />
<asp:BoundField DataField="Col5" SortExpression="Col5" />
</Columns>
</asp:GridView>
</asp:Panel>
<input type="hidden" id="Hidden2" value="0" /><select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
