<%@ Page AutoEventWireup="false" Language="C#" Inherits="RenneLin.ServiceFeeSchedule" %>
<!DOCTYPE html>
<html>
<head><title>Service Fee Schedule</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:Panel ID="pnlCommands" runat="server">
<asp:TextBox ID="txtFind" runat="server" /> <asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" />
<asp:ImageButton ID="cmdAddNewSFS" runat="server" AlternateText="AddNewSFS" /> <asp:LinkButton ID="lnkAddNewSFS" runat="server" Text="AddNewSFS" />
<asp:ImageButton ID="cmdDeleteSFS" runat="server" AlternateText="DeleteSFS" /> <asp:LinkButton ID="lnkDeleteSFS" runat="server" Text="DeleteSFS" />
<asp:ImageButton ID="cmdAssign" runat="server" AlternateText="Assign" /> <asp:LinkButton ID="LnkAssign" runat="server" Text="Assign" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /> <asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" /> <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlSchedule" runat="server"><asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" /> <asp:LinkButton ID="lnkEmpProjFilters" runat="server" Text="EmpProjFilters" /> <asp:LinkButton ID="lnkActivityFilters" runat="server" Text="ActivityFilters" /><br />
<asp:Label ID="lblScheduleID" runat="server" Text="Schedule ID:" /> <asp:DropDownList ID="FSID" runat="server" AutoPostBack="true" /> <asp:Label ID="lblScheduleDesc" runat="server" Text="Name:" /> <asp:TextBox ID="TxtSFSName" runat="server" /> <asp:Label ID="lblScheduleStatus" runat="server" Text="Status:" /> <asp:DropDownList ID="SFSStatus" runat="server"><asp:ListItem>Active</asp:ListItem><asp:ListItem>Inactive</asp:ListItem></asp:DropDownList> <asp:LinkButton ID="lnkAttachFiles" runat="server" Text="AttachFiles" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" /> <asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" /> <asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" /> <asp:LinkButton ID="lnkNext" runat="server" Text="Next" /></asp:Panel>
<asp:DataGrid ID="SFSGrid" runat="server" AutoGenerateColumns="false" AllowSorting="true">
<Columns>
<asp:TemplateColumn HeaderText=""><ItemTemplate><asp:LinkButton ID="lnkSelect" runat="server" CommandName="Select" Text="Select" /> <asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="EmployeeId" HeaderText="Employee" SortExpression="EmployeeId" />
<asp:BoundColumn DataField="EGID" HeaderText="Employee Group" SortExpression="EGID" />
<asp:BoundColumn DataField="ActivityId" HeaderText="Activity" SortExpression="ActivityId" />
<asp:BoundColumn DataField="AGID" HeaderText="Activity Group" SortExpression="AGID" />
<asp:BoundColumn DataField="FSBillRate" HeaderText="Bill Rate" SortExpression="FSBillRate" />
<asp:BoundColumn DataField="FSBRMarkup" HeaderText="Bill Rate Mult." SortExpression="FSBRMarkup" />
<asp:BoundColumn DataField="FSCostRate" HeaderText="Cost Rate" SortExpression="FSCostRate" />
<asp:BoundColumn DataField="FSDirectMulti" HeaderText="Cost Rate Mult." SortExpression="FSDirectMulti" />
<asp:BoundColumn DataField="FSOTMulti" HeaderText="OT Mult." SortExpression="FSOTMulti" />
<asp:BoundColumn DataField="FSMinHours" HeaderText="Min. Hours" SortExpression="FSMinHours" />
<asp:BoundColumn DataField="FSMemo" HeaderText="Memo" SortExpression="FSMemo" />
<asp:BoundColumn DataField="FSCounter" HeaderText="FSCounter" />
</Columns>
</asp:DataGrid>
<asp:Label ID="lblWarning" runat="server" />
<input type="hidden" id="Hidden1" /><select id="lstMatch" size="5" style="visibility:hidden"></select>
<asp:Panel ID="PanelAdEditSFSdetail" runat="server">
<asp:Label ID="LblEmp" runat="server" Text="Employee:" /> <asp:TextBox ID="txtEmp" runat="server" AutoPostBack="true" /> <asp:Image ID="imgListEmp" runat="server" /> <asp:Label ID="lblEGID" runat="server" Text="Employee Group:" /> <asp:DropDownList ID="cboNewEmpGID" runat="server" /><br />
<asp:Label ID="lblActivity" runat="server" Text="Activity:" /> <asp:TextBox ID="txtActivity" runat="server" AutoPostBack="true" /> <asp:Image ID="ImgListActivity" runat="server" /> <asp:Label ID="lblAGID" runat="server" Text="Activity Group:" /> <asp:DropDownList ID="cboNewActivityGID" runat="server" /><br />
<asp:Label ID="lblBillRate" runat="server" Text="Bill Rate:" /> <asp:TextBox ID="txtNewBillRate" runat="server" /><br />
<asp:Label ID="lblBRMul" runat="server" Text="Bill Rate Mult.:" /> <asp:TextBox ID="txtNewBRMult" runat="server" /><br />
<asp:Label ID="lblCostRate" runat="server" Text="Cost Rate:" /> <asp:TextBox ID="txtNewCostRate" runat="server" /><br />
<asp:Label ID="lblCostRateMult" runat="server" Text="Cost Rate Mult.:" /> <asp:TextBox ID="txtNewCostRateMult" runat="server" /><br />
<asp:Label ID="lblOTMul" runat="server" Text="OT Mult.:" /> <asp:TextBox ID="txtNewOTMul" runat="server" /><br />
<asp:Label ID="lblMinHrs" runat="server" Text="Min. Hours:" /> <asp:TextBox ID="txtNewMinHrs" runat="server" /><br />
<asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtNewMemo" runat="server" /><br />
</asp:Panel><asp:TextBox ID="TxtFSAssigned" runat="server" Visible="false" /> <asp:ListBox ID="LstReports" runat="server" />
</form>
</body>
</html>
