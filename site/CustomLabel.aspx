<%@ Page Language="C#" AutoEventWireup="false" Inherits="CustomLabel" %>
<!DOCTYPE html>
<html>
<head><title>Custom Labels</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="Panel1" runat="server">
  <asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
  <asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Reset" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Reset" />
  <asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
  <asp:Label ID="lblMsg" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server">
  <asp:HiddenField ID="hidoprstatus" runat="server" />
  <asp:Label ID="Label2" runat="server" Text="Caption:" /><asp:TextBox ID="txtcaption" runat="server" />
  <asp:Label ID="Label8" runat="server" Text="Mask:" /><asp:DropDownList ID="cmbMask" runat="server" /><asp:TextBox ID="txtMask" runat="server" />
  <asp:Label ID="Label1" runat="server" Text="Data Type:" /><asp:DropDownList ID="cmbDataType" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlTreeview" runat="server">
<asp:TreeView ID="trvCustomLabel" runat="server" ExpandDepth="1">
<Nodes><asp:TreeNode Text="Custom Label">
<asp:TreeNode Text="Company"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Main Expense Tax (MET)" /><asp:TreeNode Text="Main Service Tax (MST)" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /><asp:TreeNode Text="Custom4" /><asp:TreeNode Text="Custom5" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="CoTaxID" /></asp:TreeNode>
<asp:TreeNode Text="Employee"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /><asp:TreeNode Text="Custom4" /><asp:TreeNode Text="Custom5" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="Phone" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="SSN Label" /></asp:TreeNode>
<asp:TreeNode Text="Vendor"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="Phone" /><asp:TreeNode Text="Fax" /></asp:TreeNode>
<asp:TreeNode Text="Client"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /><asp:TreeNode Text="Custom4" /><asp:TreeNode Text="Custom5" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /><asp:TreeNode Text="Phone" /><asp:TreeNode Text="Fax" /><asp:TreeNode Text="FedID Label" /></asp:TreeNode>
<asp:TreeNode Text="Client Contact"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /></asp:TreeNode>
<asp:TreeNode Text="Project"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /><asp:TreeNode Text="Custom4" /><asp:TreeNode Text="Custom5" /><asp:TreeNode Text="Custom6" /><asp:TreeNode Text="Custom7" /><asp:TreeNode Text="State Label" /><asp:TreeNode Text="Zip Label" /></asp:TreeNode>
<asp:TreeNode Text="Time Entry"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Flag1" /><asp:TreeNode Text="Flag2" /><asp:TreeNode Text="Flag3" /></asp:TreeNode>
<asp:TreeNode Text="Expense Log"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Flag1" /><asp:TreeNode Text="Flag2" /><asp:TreeNode Text="Flag3" /></asp:TreeNode>
<asp:TreeNode Text="Activity Code"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /></asp:TreeNode>
<asp:TreeNode Text="Expense Code"><asp:TreeNode Text="Caption" /></asp:TreeNode>
<asp:TreeNode Text="Budget"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /></asp:TreeNode>
<asp:TreeNode Text="Estimate"><asp:TreeNode Text="Caption" /><asp:TreeNode Text="Custom1" /><asp:TreeNode Text="Custom2" /><asp:TreeNode Text="Custom3" /></asp:TreeNode>
<asp:TreeNode Text="Purchase Order"><asp:TreeNode Text="Caption" /></asp:TreeNode>
</asp:TreeNode></Nodes>
</asp:TreeView>
</asp:Panel>
<asp:Label ID="Label3" runat="server" Text="Table:" /><asp:TextBox ID="lblTableName" runat="server" />
<asp:Label ID="Label4" runat="server" Text="Field:" /><asp:TextBox ID="lblFieldName" runat="server" />
</form>
</body>
</html>
