<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.TC1_AJAX" %>
<!DOCTYPE html>
<html>
<head><title>Sheet View</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="Form1" runat="server">
<asp:HiddenField ID="txtDecPlaces" runat="server" /><asp:HiddenField ID="txtBufferState" runat="server" /><asp:HiddenField ID="HiddenField1" runat="server" /><input type="hidden" id="HdnDoPostBkActLst" value="0" />
<asp:Panel ID="pnlMain" runat="server">
<asp:Label ID="lblCompany" runat="server" />
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /><asp:LinkButton ID="NewLink" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /><asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdUpdate" runat="server" AlternateText="Update" /><asp:LinkButton ID="lnkUpdate" runat="server" Text="Update" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" /><asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdCancelAll" runat="server" AlternateText="Cancel" /><asp:LinkButton ID="lnkCancelAll" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" /><asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdPrevious" runat="server" AlternateText="Previous" /><asp:LinkButton ID="lnkPrevious" runat="server" Text="Previous" />
<asp:ImageButton ID="cmdNext" runat="server" AlternateText="Next" /><asp:LinkButton ID="lnkNext" runat="server" Text="Next" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /><asp:LinkButton ID="lnkPrint" runat="server" Text="Print" /><asp:LinkButton ID="lnkPrintTE" runat="server" Text="Print time entries" />
<asp:ImageButton ID="cmdAttachFiles" runat="server" AlternateText="Attach Files" /><asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
<asp:ImageButton ID="cmdFind" runat="server" AlternateText="Find" /><asp:LinkButton ID="lnkFind" runat="server" Text="Find" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /><asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /><asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlViewBy" runat="server">
<asp:Label ID="lblViewBy" runat="server" Text="View By:" />
<asp:DropDownList ID="cmbViewBy" runat="server" AutoPostBack="true"><asp:ListItem>Employee</asp:ListItem><asp:ListItem>Project</asp:ListItem><asp:ListItem>Vendor</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblEmpProj" runat="server" /> <asp:TextBox ID="txtEmpProj" runat="server" /> <asp:Image ID="lstcmbEmp1" runat="server" AlternateText="List" />
<asp:LinkButton ID="LnkEmpProjFilters" runat="server" Text="Filters" /> <asp:LinkButton ID="lnkLastTen" runat="server" Text="Recent" />
</asp:Panel>
<asp:Panel ID="pnlSelection" runat="server">
<asp:Label ID="lblPeriod" runat="server" Text="Period:" />
<asp:DropDownList ID="cmbPeriod" runat="server"><asp:ListItem>Day</asp:ListItem><asp:ListItem>Week</asp:ListItem><asp:ListItem>Bi-Weekly</asp:ListItem><asp:ListItem>Month</asp:ListItem><asp:ListItem>Bi-Monthly</asp:ListItem><asp:ListItem>Semi-Monthly</asp:ListItem><asp:ListItem>Year</asp:ListItem><asp:ListItem>All</asp:ListItem></asp:DropDownList>
<asp:Label ID="lblPeriodIncl" runat="server" Text="Including:" />
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddDay" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddYear" runat="server"><asp:ListItem>1980</asp:ListItem><asp:ListItem>1981</asp:ListItem><asp:ListItem>1982</asp:ListItem><asp:ListItem>1983</asp:ListItem><asp:ListItem>1984</asp:ListItem><asp:ListItem>1985</asp:ListItem><asp:ListItem>1986</asp:ListItem><asp:ListItem>1987</asp:ListItem><asp:ListItem>1988</asp:ListItem><asp:ListItem>1989</asp:ListItem><asp:ListItem>1990</asp:ListItem><asp:ListItem>1991</asp:ListItem><asp:ListItem>1992</asp:ListItem><asp:ListItem>1993</asp:ListItem><asp:ListItem>1994</asp:ListItem><asp:ListItem>1995</asp:ListItem><asp:ListItem>1996</asp:ListItem><asp:ListItem>1997</asp:ListItem><asp:ListItem>1998</asp:ListItem><asp:ListItem>1999</asp:ListItem><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem></asp:DropDownList>
<asp:LinkButton ID="lnkPreviousDay" runat="server" Text="&lt;" /><asp:LinkButton ID="lnkToday" runat="server" Text="Today" /><asp:LinkButton ID="lnkNextDay" runat="server" Text="&gt;" />
<asp:DropDownList ID="ddApplyFilters" runat="server"><asp:ListItem Value="">All</asp:ListItem><asp:ListItem>Submitted</asp:ListItem><asp:ListItem>Un-Submitted</asp:ListItem><asp:ListItem>Approved</asp:ListItem><asp:ListItem>Un-Approved</asp:ListItem><asp:ListItem>Rejected</asp:ListItem></asp:DropDownList>
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" /> <asp:CheckBox ID="chkMatchByName" runat="server" Text="Match by name" /> <asp:CheckBox ID="chkShowTotals" runat="server" Text="Show totals" />
<asp:ImageButton ID="cmdRefresh" runat="server" AlternateText="Refresh" /><asp:LinkButton ID="lnkRefresh" runat="server" Text="Refresh" />
<asp:Label ID="lblRows" runat="server" Text="Rows:" />
<asp:DropDownList ID="ddRows" runat="server" AutoPostBack="true"><asp:ListItem>10</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>50</asp:ListItem></asp:DropDownList>
</asp:Panel>
<asp:Panel ID="pnlEdit" runat="server">
<asp:Image ID="ImgCover" runat="server" Visible="false" />
<asp:TextBox ID="txtTEID" runat="server" Style="display:none" />
<asp:Label ID="lblEmpProj2" runat="server" /> <asp:TextBox ID="txtEmpProj2" runat="server" /> <asp:Image ID="lstcmbEmp2" runat="server" AlternateText="List" /> <asp:LinkButton ID="lnkEmpProj2Filters" runat="server" Text="Filters" /><br />
<asp:Label ID="lblProjectName" runat="server" /> <asp:TextBox ID="txtProjectName" runat="server" /><br />
<asp:Label ID="lblActivityID" runat="server" /> <asp:TextBox ID="txtActivity" runat="server" /> <asp:Image ID="lstActivity" runat="server" AlternateText="List" /> <asp:LinkButton ID="lnkActivityFilters" runat="server" Text="Filters" /><br />
<asp:Label ID="lblTEDescription" runat="server" Text="Description:" /> <asp:TextBox ID="txtTEDescription" runat="server" /><br />
<asp:Label ID="lblTEDate" runat="server" Text="Date:" />
<asp:DropDownList ID="ddMonth2" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddDay2" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddYear2" runat="server"><asp:ListItem>1980</asp:ListItem><asp:ListItem>1981</asp:ListItem><asp:ListItem>1982</asp:ListItem><asp:ListItem>1983</asp:ListItem><asp:ListItem>1984</asp:ListItem><asp:ListItem>1985</asp:ListItem><asp:ListItem>1986</asp:ListItem><asp:ListItem>1987</asp:ListItem><asp:ListItem>1988</asp:ListItem><asp:ListItem>1989</asp:ListItem><asp:ListItem>1990</asp:ListItem><asp:ListItem>1991</asp:ListItem><asp:ListItem>1992</asp:ListItem><asp:ListItem>1993</asp:ListItem><asp:ListItem>1994</asp:ListItem><asp:ListItem>1995</asp:ListItem><asp:ListItem>1996</asp:ListItem><asp:ListItem>1997</asp:ListItem><asp:ListItem>1998</asp:ListItem><asp:ListItem>1999</asp:ListItem><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem></asp:DropDownList>
<asp:LinkButton ID="lnkPreviousDay2" runat="server" Text="&lt;" /><asp:LinkButton ID="lnkToday2" runat="server" Text="Today" /><asp:LinkButton ID="lnkNextDay2" runat="server" Text="&gt;" /><br />
<asp:Label ID="Label1" runat="server" Text="Start:" /> <asp:DropDownList ID="ddStartTime" runat="server" /> <asp:Label ID="Label2" runat="server" Text="Stop:" /> <asp:DropDownList ID="ddStopTime" runat="server" /><br />
<asp:Label ID="lblaHours" runat="server" Text="Actual hours:" /> <asp:TextBox ID="txtaHours" runat="server" /> <asp:Label ID="lblTEHours" runat="server" Text="Billable hours:" /> <asp:TextBox ID="txtTEHours" runat="server" /><br />
<asp:Panel ID="TimeBillingPanel" runat="server">
<asp:Label ID="lblTEBillRate" runat="server" Text="Bill rate:" /> <asp:TextBox ID="txtTEBillRate" runat="server" /> <asp:Label ID="lblTECostRate" runat="server" Text="Cost rate:" /> <asp:TextBox ID="txtTECostRate" runat="server" />
</asp:Panel>
<asp:Label ID="TimeEntryTax1Label" runat="server" Text="Tax 1:" /> <asp:TextBox ID="txtTETax1" runat="server" /> <asp:Label ID="TimeEntryTax2Label" runat="server" Text="Tax 2:" /> <asp:TextBox ID="txtTETax2" runat="server" /> <asp:Label ID="TimeEntryTax3Label" runat="server" Text="Tax 3:" /> <asp:TextBox ID="txtTETax3" runat="server" /><br />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /> <asp:CheckBox ID="OvertimeCheckBox" runat="server" Text="Overtime" /> <asp:CheckBox ID="chkComp" runat="server" Text="Comp time" /> <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" />
<asp:CheckBox ID="chkSubmit" runat="server" Text="Submitted" /> <asp:CheckBox ID="chkApproved" runat="server" Text="Approved" /> <asp:CheckBox ID="chkBillStatus" runat="server" Text="Billed" />
<asp:CheckBox ID="chkFlag1" runat="server" /> <asp:CheckBox ID="chkFlag2" runat="server" /> <asp:CheckBox ID="chkFlag3" runat="server" /><br />
<asp:Label ID="lblTEOther1" runat="server" /> <asp:TextBox ID="txtTEOther1" runat="server" />
<asp:Label ID="lblOther1" runat="server" /> <asp:TextBox ID="txtOther1" runat="server" /> <asp:Label ID="lblOther2" runat="server" /> <asp:TextBox ID="txtOther2" runat="server" /> <asp:Label ID="lblOther3" runat="server" /> <asp:TextBox ID="txtOther3" runat="server" /><br />
<asp:TextBox ID="txtTEMemo" runat="server" TextMode="MultiLine" />
<asp:CheckBox ID="chkMemoOnInvoice" runat="server" Text="Show memo on invoice" /> <asp:CheckBox ID="chkMemoOnJournal" runat="server" Text="Show memo on journal" />
<asp:Label ID="lblVB" runat="server" Text="Vendor bill" /> <asp:Image ID="imgVB" runat="server" />
<asp:Label ID="Label3" runat="server" /> <asp:Label ID="Label4" runat="server" />
</asp:Panel>
<div id="MessageText" runat="server">No time entries for this selection.</div>
<asp:DataGrid ID="gridTE" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" AllowSorting="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:ImageButton ID="imgEdit" runat="server" CommandName="Select" AlternateText="Edit" /><asp:ImageButton ID="imgDeleteButton" runat="server" CommandName="Delete" AlternateText="Delete" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><HeaderTemplate><asp:CheckBox ID="chkSelectHeader" runat="server" /></HeaderTemplate><ItemTemplate> <asp:CheckBox ID="chkSelected" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="TEID" HeaderText="ID" />
<asp:BoundColumn DataField="TEDate" HeaderText="Date" SortExpression="TEDate" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="ProjectID" SortExpression="ProjectID" />
<asp:BoundColumn DataField="EmployeeID" HeaderText="Employee" SortExpression="EmployeeID" />
<asp:BoundColumn DataField="ActivityID" SortExpression="ActivityID" />
<asp:BoundColumn DataField="aHours" HeaderText="Actual hours" SortExpression="aHours" />
<asp:BoundColumn DataField="TEHours" HeaderText="Billable hours" SortExpression="TEHours" />
<asp:BoundColumn DataField="TEDescription" HeaderText="Description" SortExpression="TEDescription" />
<asp:BoundColumn DataField="ProjectName" SortExpression="ProjectName" />
<asp:BoundColumn DataField="TEBill" HeaderText="Billable" SortExpression="TEBill" />
<asp:BoundColumn DataField="TEPosted" HeaderText="Approved" SortExpression="TEPosted" />
<asp:BoundColumn DataField="TEBillStatus" HeaderText="Bill status" SortExpression="TEBillStatus" />
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgVendorBill" runat="server" /></ItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Panel ID="pnlTotal" runat="server">
<asp:ImageButton ID="imgCloseShowTotalPanel" runat="server" AlternateText="Close" />
<asp:Label ID="lblTotHrs" runat="server" /> <asp:Label ID="lblBillableHours" runat="server" /> <asp:Label ID="lblNonBillableHours" runat="server" /> <asp:Label ID="lblBillablePercentage" runat="server" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
