<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.ActivityCodes" %>
<html>
<head id="Head1" runat="server"><title>Activity Codes</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:HiddenField ID="txtDecPlaces" runat="server" /><asp:HiddenField ID="txtBufferState" runat="server" />
<asp:Panel ID="pnlactionstrip" runat="server">
<asp:TextBox ID="txtFind" runat="server" /><asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:ImageButton ID="cmdAddNew" runat="server" AlternateText="Add New" /><asp:LinkButton ID="lnkAddNew" runat="server" Text="Add New" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
<asp:Label ID="Label11" runat="server" Text="Rows:" /><asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem><asp:ListItem>100</asp:ListItem></asp:DropDownList>
<asp:CheckBox ID="chk_Status" runat="server" Text="Show active only" AutoPostBack="true" />
</asp:Panel>
<asp:DataGrid ID="gridActivity" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Select" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ActivityID" HeaderText="ID" SortExpression="ActivityID" />
<asp:BoundColumn DataField="ActivityCode" HeaderText="Code" SortExpression="ActivityCode" />
<asp:BoundColumn DataField="ActivitySub" HeaderText="Sub" SortExpression="ActivitySub" />
<asp:BoundColumn DataField="ActivityDescription" HeaderText="Description" SortExpression="ActivityDescription" />
<asp:BoundColumn DataField="ActivityBillable" HeaderText="Billable" SortExpression="ActivityBillable" />
<asp:BoundColumn DataField="Tax1_Rate" SortExpression="Tax1_Rate" />
<asp:BoundColumn DataField="Tax2_Rate" SortExpression="Tax2_Rate" />
<asp:BoundColumn DataField="Tax3_Rate" SortExpression="Tax3_Rate" />
<asp:BoundColumn DataField="AC_CostRate" HeaderText="Cost Rate" SortExpression="AC_CostRate" />
<asp:BoundColumn DataField="AC_BillRate" HeaderText="Bill Rate" SortExpression="AC_BillRate" />
<asp:BoundColumn DataField="OTBR" HeaderText="OT Bill Rate" SortExpression="OTBR" />
<asp:BoundColumn DataField="AC_MinHours" HeaderText="Min Hrs" SortExpression="AC_MinHours" />
<asp:BoundColumn DataField="IsInActive" HeaderText="Inactive" SortExpression="IsInActive" />
<asp:BoundColumn DataField="IncomeAccountID" HeaderText="Income Account" SortExpression="IncomeAccountID" />
<asp:BoundColumn DataField="ExpenseAccountID" HeaderText="Expense Account" SortExpression="ExpenseAccountID" />
<asp:BoundColumn DataField="Other1" HeaderText="Other1" />
<asp:TemplateColumn><ItemTemplate><asp:LinkButton ID="lnkDelete" runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlTB" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdGroup" runat="server" AlternateText="Group" /><asp:LinkButton ID="lnkGroup" runat="server" Text="Group" />
<asp:ImageButton ID="cmdLinkFile" runat="server" AlternateText="Attach Files" /><asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:ImageButton ID="cmdPrintEditPanel" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrintEditPanel" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelpEditPanel" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelpEditPanel" runat="server" Text="Help" />
<asp:CheckBox ID="chkFilters" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlEditPanel" runat="server">
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" /><asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" /><asp:LinkButton ID="lnkNext" runat="server" Text="Next" /><br />
<asp:Label ID="Label10" runat="server" Text="Code:" /><asp:TextBox ID="txtactcode" runat="server" />
<asp:Label ID="Label9" runat="server" Text="Sub:" /><asp:TextBox ID="txtactsub" runat="server" /><br />
<asp:Label ID="Label8" runat="server" Text="Description:" /><asp:TextBox ID="txtactdesc" runat="server" /><br />
<asp:Label ID="Label7" runat="server" Text="Cost Rate:" /><asp:TextBox ID="txtactcostrate" runat="server" />
<asp:Label ID="Label6" runat="server" Text="Bill Rate:" /><asp:TextBox ID="txtactbillrate" runat="server" />
<asp:Label ID="Label2" runat="server" Text="OT Bill Rate:" /><asp:TextBox ID="txtactotbillrate" runat="server" />
<asp:Label ID="Label5" runat="server" Text="Min Hours:" /><asp:TextBox ID="txtminhrs" runat="server" /><br />
<asp:Label ID="lbtax1" runat="server" Text="Tax1:" /><asp:TextBox ID="txtactrat1" runat="server" />
<asp:Label ID="lbtax2" runat="server" Text="Tax2:" /><asp:TextBox ID="txtactrat2" runat="server" />
<asp:Label ID="lbtax3" runat="server" Text="Tax3:" /><asp:TextBox ID="txtactrate3" runat="server" /><br />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /><asp:CheckBox ID="chkinactive" runat="server" Text="Inactive" /><br />
<asp:Label ID="Label3" runat="server" Text="Income Account:" /><asp:DropDownList ID="DDIncAccntID" runat="server" />
<asp:Label ID="Label4" runat="server" Text="Expense Account:" /><asp:DropDownList ID="DDExpnseAccntID" runat="server" /><br />
<asp:Label ID="Lbl1Other1" runat="server" Text="Other1:" /><asp:TextBox ID="TxtOther1" runat="server" /><asp:Image ID="imgCustom1" runat="server" Visible="false" />
<asp:Label ID="Lbl1Other2" runat="server" Text="Other2:" /><asp:TextBox ID="TxtOther2" runat="server" /><asp:Image ID="imgCustom2" runat="server" Visible="false" />
<asp:Label ID="Lbl1Other3" runat="server" Text="Other3:" /><asp:TextBox ID="TxtOther3" runat="server" /><asp:Image ID="imgCustom3" runat="server" Visible="false" /><br />
<asp:Label ID="Label12" runat="server" Text="Memo:" /><asp:TextBox ID="txtactmemo" runat="server" TextMode="MultiLine" />
</asp:Panel>
<asp:Panel ID="PanelAlert" runat="server" Visible="false">
<asp:Label ID="lblTextDesc" runat="server" /><asp:Button ID="cmdPnlOk" runat="server" Text="Ok" /><asp:Button ID="cmdPnlCancel" runat="server" Text="Cancel" />
</asp:Panel>
</form>
</body>
</html>
