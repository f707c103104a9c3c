<%@ Page Language="C#" AutoEventWireup="false" Inherits="Groups" %>
<html>
<head id="Head1" runat="server"><title>Groups</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Label ID="lblTitle" runat="server" />
<asp:Panel ID="pnlTB" runat="server">
<asp:Panel ID="Panel1" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" CausesValidation="false" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" CausesValidation="false" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" CausesValidation="false" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" CausesValidation="false" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" CausesValidation="false" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" CausesValidation="false" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" CausesValidation="false" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" CausesValidation="false" />
</asp:Panel>
</asp:Panel>
<asp:Panel ID="pnlCtrls" runat="server">
<asp:Label ID="LblGroupId" runat="server" Text="Group ID:" /><asp:TextBox ID="txtGrpID" runat="server" MaxLength="20" />
<asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtGrpID" ErrorMessage="Group ID is required." /><br />
<asp:Label ID="Label8" runat="server" Text="Group Name:" /><asp:TextBox ID="txtGrpName" runat="server" />
<asp:CheckBox ID="chkinactive" runat="server" Text="Inactive" />
</asp:Panel>
<asp:DataGrid ID="gridGrps" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Select" CausesValidation="false" />
<asp:BoundColumn DataField="GID" HeaderText="Group ID" SortExpression="GID" />
<asp:BoundColumn DataField="GNAME" HeaderText="Group Name" SortExpression="GNAME" />
<asp:BoundColumn DataField="IsInActive" HeaderText="Inactive" SortExpression="IsInActive" />
</Columns>
</asp:DataGrid>
</form>
</body>
</html>
