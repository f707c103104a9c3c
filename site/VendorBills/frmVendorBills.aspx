<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.frmVendorBills" %>
<!DOCTYPE html>
<html>
<head><title>Vendor Bills</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="hid_f" name="hid_f" /><input type="hidden" id="HiddnDoPostBkActivity" name="HiddnDoPostBkActivity" value="0" /><input type="hidden" id="HiddencDoPostBackProject" name="HiddencDoPostBackProject" value="0" />
<asp:HiddenField ID="HiddenField1" runat="server" Value="0" /><asp:HiddenField ID="HiddenField2" runat="server" Value="0" />
<asp:HiddenField ID="hdnCancel" runat="server" Value="0" /><asp:HiddenField ID="hdnCancel2" runat="server" Value="0" />
<asp:Panel ID="pnlBottom" runat="server">
<asp:ImageButton ID="cmdNew" runat="server" AlternateText="New" /> <asp:LinkButton ID="lnkNew" runat="server" Text="New" />
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdDelete" runat="server" AlternateText="Delete" /> <asp:LinkButton ID="lnkDelete" runat="server" Text="Delete" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" /> <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdTD" runat="server" AlternateText="Import" /> <asp:LinkButton ID="lnkTD" runat="server" Text="Import Time and Expense" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="Panel1" runat="server">
<asp:LinkButton ID="LnkBtnViewVB" runat="server" Text="View Previous Bills" /> <asp:Image ID="imgSubmitVB" runat="server" AlternateText="Status" Visible="false" /><br />
<asp:Label ID="lblVendorID" runat="server" Text="Vendor ID:" /> <asp:TextBox ID="txtVendorID" runat="server" AutoPostBack="true" />
<asp:Image ID="imgListVendorID" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /> <asp:LinkButton ID="FilterEmpVen" runat="server" Text="Filters" />
<asp:CheckBox ID="chkFilters" runat="server" Text="Filters" AutoPostBack="true" /><br />
<asp:Label ID="lblBillNo" runat="server" Text="Bill No:" /> <asp:TextBox ID="txtBillNo" runat="server" AutoPostBack="true" />
<asp:Image ID="imgBillNo" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /><br />
<asp:Label ID="lblDate" runat="server" Text="Date:" />
<asp:DropDownList ID="ddMonth" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>MM</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddday" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem><asp:ListItem>DD</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddYear" runat="server"><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>YYYY</asp:ListItem></asp:DropDownList>
<img id="ImgCalendar" runat="server" alt="Calendar" /><br />
<asp:Label ID="lblDueDate" runat="server" Text="Due Date:" />
<asp:DropDownList ID="ddDuemonth" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>MM</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddDueDay" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem><asp:ListItem>DD</asp:ListItem></asp:DropDownList><asp:DropDownList ID="ddDueYear" runat="server"><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>YYYY</asp:ListItem></asp:DropDownList>
<img id="Img1" runat="server" alt="Calendar" /><br />
<asp:Label ID="lblReference" runat="server" Text="Reference:" /> <asp:TextBox ID="txtReference" runat="server" />
<asp:Label ID="lblMemo" runat="server" Text="Memo:" /> <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" />
<asp:LinkButton ID="lnkAttachFiles" runat="server" Text="Attach Files" />
</asp:Panel>
<asp:Label ID="LblDetails" runat="server" Text="Details" /><hr id="hrDetails" runat="server" />
<asp:Panel ID="PanelAdEditSFSdetail" runat="server">
<asp:Label ID="Lblproject" runat="server" Text="Project ID:" /> <asp:TextBox ID="txtProj" runat="server" AutoPostBack="true" />
<asp:Image ID="imgListPro" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" /> <asp:LinkButton ID="FilterProject" runat="server" Text="Filters" /><br />
<asp:Label ID="lblItem" runat="server" Text="Item:" /> <asp:TextBox ID="txtActivity" runat="server" AutoPostBack="true" />
<asp:Image ID="ImgListActivity" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:LinkButton ID="FilterAct" runat="server" Text="Filters" /><asp:LinkButton ID="FilterExp" runat="server" Text="" />
<asp:CheckBox ID="chkdServiceOrExp" runat="server" Text="Service" /><br />
<asp:Label ID="lblDescription" runat="server" Text="Description:" /> <asp:TextBox ID="TxtDescription" runat="server" /><br />
<asp:Label ID="lblUnits" runat="server" Text="Units:" /> <asp:TextBox ID="txtUnits" runat="server" Text="1" />
<asp:Label ID="lblRate" runat="server" Text="Rate:" /> <asp:TextBox ID="txtrate" runat="server" />
<asp:Label ID="lblAmount" runat="server" Text="Amount:" /> <asp:TextBox ID="txtAmount" runat="server" /><br />
<asp:CheckBox ID="chkBillable" runat="server" Text="Billable" /> <asp:CheckBox ID="chkXtra" runat="server" Text="Extra" /><br />
<asp:Label ID="Label1" runat="server" Text="Memo:" /> <asp:TextBox ID="txtNewMemo" runat="server" TextMode="MultiLine" />
<asp:Image ID="imgJournal" runat="server" AlternateText="Journal" /> <asp:LinkButton ID="lnklistProjJournal" runat="server" Text="Journal" />
</asp:Panel>
<asp:Panel ID="Panel2" runat="server">
<asp:DataGrid ID="gridVendorBills" runat="server" AutoGenerateColumns="false" AllowPaging="true" AllowCustomPaging="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:LinkButton runat="server" CommandName="Select" CommandArgument="SelectRow" Text="Select" /> <asp:LinkButton runat="server" CommandName="Select" CommandArgument="DeleteRow" Text="Delete" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><ItemTemplate><asp:Image ID="imgSubmit" runat="server" AlternateText="Status" /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn><HeaderTemplate><asp:ImageButton ID="btnAdd" runat="server" AlternateText="Add line" OnClick="btnAdd_Click" /></HeaderTemplate><ItemTemplate><asp:ImageButton ID="btnDel" runat="server" AlternateText="Delete line" Enabled="false" OnClick="btnDel_Click" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
<asp:BoundColumn DataField="ItemID" HeaderText="Item" />
<asp:BoundColumn DataField="Description" HeaderText="Description" />
<asp:BoundColumn DataField="Units" HeaderText="Units" />
<asp:BoundColumn DataField="Cost" HeaderText="Rate" />
<asp:BoundColumn DataField="Amount" HeaderText="Amount" />
<asp:BoundColumn DataField="bMemo" HeaderText="Memo" />
<asp:BoundColumn DataField="gID" HeaderText="ID" />
<asp:BoundColumn DataField="VendorBillID" HeaderText="Bill ID" />
<asp:TemplateColumn HeaderText="Service"><ItemTemplate><asp:CheckBox ID="chkService" runat="server" Enabled="false" Checked='<%# Convert.ToString(Eval("IsService")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Extra / Billable"><ItemTemplate><asp:CheckBox ID="chkXtrag" runat="server" Enabled="false" Checked='<%# Eval("Xtra").Equals(true) %>' /><asp:CheckBox ID="chkBillable" runat="server" Enabled="false" Checked='<%# Eval("Billable").Equals(true) %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ApprovedBy" HeaderText="Approved By" />
<asp:BoundColumn DataField="Approved" HeaderText="Posted" />
<asp:BoundColumn DataField="ApprovalStatus" HeaderText="Status" />
<asp:BoundColumn DataField="dDate" HeaderText="Date" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="BillStatus" HeaderText="Bill Status" />
</Columns>
</asp:DataGrid>
<asp:Label ID="lblTotAmt" runat="server" />
</asp:Panel>
<asp:Panel ID="Panel3" runat="server" Visible="false">
<asp:Label ID="lblTextDesc" runat="server" Text="There are received items without a bill for this vendor. Import them?" />
<asp:Button ID="cmdPnlOk" runat="server" Text="Yes" /> <asp:Button ID="Button1" runat="server" Text="No" />
</asp:Panel>
<asp:Panel ID="pnlPODetails" runat="server" Visible="false">
<asp:Panel ID="Panel4" runat="server"><asp:Label ID="lblTitle" runat="server" /></asp:Panel>
<asp:Panel ID="Panel5" runat="server">
<asp:ImageButton ID="cmdOk" runat="server" AlternateText="OK" /> <asp:LinkButton ID="lnkOk" runat="server" Text="OK" />
<asp:ImageButton ID="cmdPORecvPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPORecvPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdPORecvHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkPORecvHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdPORecvClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkPORecvClose" runat="server" Text="Close" />
<asp:HiddenField ID="HiddenFieldUnReceivedPOs" runat="server" />
</asp:Panel>
<asp:DataGrid ID="gridPORecv" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="PONumber" HeaderText="PO Number" />
<asp:BoundColumn DataField="PODate" HeaderText="Date" DataFormatString="{0:d}" />
<asp:BoundColumn DataField="POID" HeaderText="PO ID" />
</Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="PnlUnbilledTes" runat="server" Visible="false">
<asp:Label ID="LblMsgUnbilledTendEl" runat="server" />
<asp:Button ID="BtnOkPnlMsgOnbilled" runat="server" Text="Yes" /> <asp:Button ID="BtnCancelPnlMsgOnbilled" runat="server" Text="No" />
</asp:Panel>
<asp:Panel ID="pnlfrmTE" runat="server" Visible="false">
<asp:Panel ID="Panel7" runat="server"><asp:Label ID="Label3" runat="server" /></asp:Panel>
<asp:Panel ID="Panel8" runat="server">
<asp:ImageButton ID="btnOkTE" runat="server" AlternateText="OK" /> <asp:LinkButton ID="lnkOkTE" runat="server" Text="OK" />
<asp:ImageButton ID="btnPrintTE" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrintTE" runat="server" Text="Print" />
<asp:ImageButton ID="btnHelpTE" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelpTE" runat="server" Text="Help" />
<asp:ImageButton ID="btnCloseTE" runat="server" AlternateText="Close" /> <asp:LinkButton ID="lnkCloseTE" runat="server" Text="Close" />
<asp:HiddenField ID="HiddenFieldUnbilledTE" runat="server" />
</asp:Panel>
<asp:DataGrid ID="grdFrmTE" runat="server" AutoGenerateColumns="false">
<Columns>
<asp:TemplateColumn><ItemTemplate><asp:CheckBox ID="chkSel" runat="server" /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="ItemID" HeaderText="Item" />
<asp:BoundColumn DataField="ProjectID" HeaderText="Project ID" />
<asp:BoundColumn DataField="Description" HeaderText="Description" />
<asp:BoundColumn DataField="Units" HeaderText="Units" />
<asp:BoundColumn DataField="Cost" HeaderText="Cost" />
<asp:BoundColumn DataField="gID" HeaderText="ID" />
<asp:BoundColumn DataField="dDate" HeaderText="Date" DataFormatString="{0:d}" />
</Columns>
</asp:DataGrid>
</asp:Panel>
<asp:Panel ID="PanelAlert" runat="server" Visible="false">
<asp:Label ID="lblAlertTextDesc" runat="server" />
<asp:Button ID="cmdAlertOk" runat="server" Text="OK" /> <asp:Button ID="cmdAlertCancel" runat="server" Text="Cancel" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
