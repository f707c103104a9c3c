<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ExpenseCodes" %>
<html>
<head id="Head1" runat="server"><title>Expense Codes</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:HiddenField ID="txtDecPlaces" runat="server" />
<asp:Panel ID="pnlTB" runat="server">
<asp:TextBox ID="txtFind" runat="server" /><asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Label ID="Label11" runat="server" Text="Rows:" /><asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
<asp:CheckBox ID="chk_Status" runat="server" Text="Show active only" AutoPostBack="true" />
</asp:Panel>
<asp:DataGrid ID="gridExp" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:ButtonColumn CommandName="Select" Text="Select" />
<asp:BoundColumn DataField="ExpID" HeaderText="ID" SortExpression="ExpID" />
<asp:BoundColumn DataField="ExpCode" HeaderText="Code" SortExpression="ExpCode" />
<asp:BoundColumn DataField="ExpSub" HeaderText="Sub" SortExpression="ExpSub" />
<asp:BoundColumn DataField="ExpDescription" HeaderText="Description" SortExpression="ExpDescription" />
<asp:BoundColumn DataField="ExpCost" HeaderText="Cost" SortExpression="ExpCost" />
<asp:BoundColumn DataField="ExpMarkup" HeaderText="Markup" SortExpression="ExpMarkup" />
<asp:BoundColumn DataField="ExpBillable" HeaderText="Billable" SortExpression="ExpBillable" />
<asp:BoundColumn DataField="Reimbursable" HeaderText="Reimbursable" SortExpression="Reimbursable" />
<asp:BoundColumn DataField="Tax1_Rate" SortExpression="Tax1_Rate" />
<asp:BoundColumn DataField="Tax2_Rate" SortExpression="Tax2_Rate" />
<asp:BoundColumn DataField="Tax3_Rate" SortExpression="Tax3_Rate" />
<asp:BoundColumn DataField="IsInActive" HeaderText="Inactive" SortExpression="IsInActive" />
<asp:BoundColumn DataField="IsProduct" HeaderText="Product" SortExpression="IsProduct" />
<asp:BoundColumn DataField="ExpType" HeaderText="Type" SortExpression="ExpType" />
<asp:BoundColumn DataField="IncomeAccountID" HeaderText="Income Account" SortExpression="IncomeAccountID" />
<asp:BoundColumn DataField="ExpenseAccountID" HeaderText="Expense Account" SortExpression="ExpenseAccountID" />
<asp:BoundColumn DataField="Other1" HeaderText="Other1" />
<asp:ButtonColumn CommandName="Delete" Text="Delete" />
</Columns>
</asp:DataGrid>
<asp:Image ID="imgCover" runat="server" Visible="false" />
<asp:Panel ID="pnlTBNew" runat="server" Style="display:none">
<asp:ImageButton ID="cmdAddNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkAddNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdGroup" runat="server" AlternateText="Group" /><asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
<asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="Attach Files" /><asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:ImageButton ID="cmdPrintEditPanel" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrintEditPanel" runat="server" Text="Print" />
<asp:LinkButton ID="lnkHelpEditPanel" runat="server" Text="Help" />
</asp:Panel>
<asp:Panel ID="pnlDataEntry" runat="server" Style="display:none">
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" /><asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" /><asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
<asp:TextBox ID="txtExpID" runat="server" Visible="false" />
<asp:Label ID="Label6" runat="server" Text="Code:" /><asp:TextBox ID="txtExpCode" runat="server" />
<asp:Label ID="Label3" runat="server" Text="Sub:" /><asp:TextBox ID="txtExpSub" runat="server" /><br />
<asp:Label ID="Label5" runat="server" Text="Description:" /><asp:TextBox ID="txtExpDesc" runat="server" /><br />
<asp:Label ID="Label9" runat="server" Text="Type:" /><asp:DropDownList ID="ddExpenseType" runat="server" AutoPostBack="true"><asp:ListItem Value="0">Other Charge Item</asp:ListItem><asp:ListItem Value="1">Inventory</asp:ListItem><asp:ListItem Value="2">Non-Inventory</asp:ListItem></asp:DropDownList><br />
<asp:Label ID="Label4" runat="server" Text="Cost:" /><asp:TextBox ID="txtExpCost" runat="server" />
<asp:Label ID="Label7" runat="server" Text="Markup %:" /><asp:TextBox ID="txtExpMark" runat="server" AutoPostBack="true" /><br />
<asp:Label ID="lblExpCodeTax1" runat="server" Text="Tax1:" /><asp:TextBox ID="txtExpTax1" runat="server" />
<asp:Label ID="lblExpCodeTax2" runat="server" Text="Tax2:" /><asp:TextBox ID="txtExpTax2" runat="server" />
<asp:Label ID="lblExpCodeTax3" runat="server" Text="Tax3:" /><asp:TextBox ID="txtExpTax3" runat="server" /><br />
<asp:CheckBox ID="chkExpBillable" runat="server" Text="Billable" /><asp:CheckBox ID="chkExpRem" runat="server" Text="Reimbursable" /><asp:CheckBox ID="chkExpProd" runat="server" Text="Product" /><asp:CheckBox ID="chkExpInActive" runat="server" Text="Inactive" /><br />
<asp:Label ID="Label2" runat="server" Text="Income Account:" /><asp:DropDownList ID="DDIncAccntID" runat="server" />
<asp:Label ID="Label8" runat="server" Text="Expense Account:" /><asp:DropDownList ID="DDExpnseAccntID" runat="server" /><br />
<asp:Label ID="Lbl1Other1" runat="server" Text="Other1:" /><asp:TextBox ID="TxtOther1" runat="server" /><asp:Image ID="imgCustom1" runat="server" Visible="false" />
<asp:Label ID="Lbl1Other2" runat="server" Text="Other2:" /><asp:TextBox ID="TxtOther2" runat="server" /><asp:Image ID="imgCustom2" runat="server" Visible="false" />
<asp:Label ID="Lbl1Other3" runat="server" Text="Other3:" /><asp:TextBox ID="TxtOther3" runat="server" /><asp:Image ID="imgCustom3" runat="server" Visible="false" /><br />
<asp:Label ID="lblMemo" runat="server" Text="Memo:" /><asp:TextBox ID="txtExpMemo" runat="server" TextMode="MultiLine" />
</asp:Panel>
<asp:Panel ID="PanelAlert" runat="server" Visible="false">
<asp:Label ID="lblTextDesc" runat="server" /><asp:Button ID="cmdPnlOk" runat="server" Text="Ok" /><asp:Button ID="cmdPnlCancel" runat="server" Text="Cancel" />
</asp:Panel>
</form>
</body>
</html>
