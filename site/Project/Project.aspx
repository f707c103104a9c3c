<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.Project" %>
<!DOCTYPE html>
<html>
<head><title>Project</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="Hidden3" runat="server" />
<asp:TextBox ID="txtFind" runat="server" /> <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:Label ID="Label3" runat="server" Text="Rows:" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>50</asp:ListItem></asp:DropDownList>
<asp:CheckBox ID="chkShowActive" runat="server" Text="Show active only" AutoPostBack="true" />
<asp:DataGrid ID="gridProject" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Select" />
<asp:BoundColumn DataField="ProjectID" HeaderText="Project ID:" SortExpression="ProjectID" />
<asp:BoundColumn DataField="ProjectName" HeaderText="Project Name" SortExpression="ProjectName" />
<asp:BoundColumn DataField="ClientID" HeaderText="Client ID" SortExpression="ClientID" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="Manager" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="ProjectStatus" HeaderText="Status" />
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
</form>
</body>
</html>
