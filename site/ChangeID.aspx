<%@ Page Language="C#" AutoEventWireup="false" Inherits="ChangeID" %>
<!DOCTYPE html>
<html>
<head><title>Change ID</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:HiddenField ID="Hidden1" runat="server" /><asp:HiddenField ID="confirmstatus" runat="server" />
<asp:Panel ID="pnlTop" runat="server">
<asp:Label ID="Label2" runat="server" Text="Select the ID to change:" />
<asp:RadioButtonList ID="SelectIDtoChange" runat="server" AutoPostBack="true" RepeatColumns="5">
<asp:ListItem Value="Client">Client ID</asp:ListItem><asp:ListItem Value="Activity">Activity ID</asp:ListItem><asp:ListItem Value="Employee">Employee ID</asp:ListItem>
<asp:ListItem Value="SFS">Service Fee Schedule ID</asp:ListItem><asp:ListItem Value="Budget">Budget ID</asp:ListItem><asp:ListItem Value="Project">Project ID</asp:ListItem>
<asp:ListItem Value="Expense">Expense ID</asp:ListItem><asp:ListItem Value="Vendor">Vendor ID</asp:ListItem><asp:ListItem Value="EFS">Expense Fee Schedule ID</asp:ListItem>
<asp:ListItem Value="Estimate">Estimate ID</asp:ListItem>
</asp:RadioButtonList>
</asp:Panel>
<asp:Panel ID="pnlMiddle" runat="server">
<asp:Label ID="Label1" runat="server" Text="Old ID:" /> <asp:TextBox ID="txtOldID" runat="server" />
<asp:Image ID="imgListOld" runat="server" ImageUrl="images/Buttons/List.gif" AlternateText="List" /><br />
<asp:CheckBox ID="chkMerge" runat="server" Text="Merge" AutoPostBack="true" /><br />
<asp:Label ID="Label3" runat="server" Text="New ID:" /> <asp:TextBox ID="txtNewID" runat="server" /><asp:TextBox ID="CmbMergeID" runat="server" Visible="false" />
<asp:Image ID="imglistNew" runat="server" ImageUrl="images/Buttons/List.gif" AlternateText="List" Visible="false" />
</asp:Panel>
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
