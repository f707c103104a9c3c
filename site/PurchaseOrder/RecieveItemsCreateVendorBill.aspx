<%@ Page Language="C#" AutoEventWireup="false" Inherits="RenneLin.PurchaseOrder_RecieveItemsCreateVendorBill" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Receive Items</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<input type="hidden" id="HiddnDoPostBkPONO" name="HiddnDoPostBkPONO" value="0" />
<asp:Panel ID="CommandPanel" runat="server">
<asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" Enabled="false" /> <asp:LinkButton ID="lnkSave" runat="server" Text="Save" Enabled="false" />
<asp:ImageButton ID="cmdCancel" runat="server" AlternateText="Cancel" /> <asp:LinkButton ID="lnkCancel" runat="server" Text="Cancel" />
<asp:ImageButton ID="cmdSubmit" runat="server" AlternateText="Submit" /> <asp:LinkButton ID="lnkSubmit" runat="server" Text="Submit" />
<asp:ImageButton ID="cmdPrint" runat="server" AlternateText="Print" /> <asp:LinkButton ID="lnkPrint" runat="server" Text="Print" />
<asp:ImageButton ID="cmdHelp" runat="server" AlternateText="Help" /> <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
<asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" /> <asp:LinkButton ID="LnlClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlSchedule" runat="server">
<asp:Label ID="lblScheduleStatus" runat="server" Text="PO Number:" /> <asp:TextBox ID="TxtBxAjxListPON" runat="server" AutoPostBack="true" />
<asp:Image ID="ImgListPONOS" runat="server" ImageUrl="../images/Buttons/List.gif" AlternateText="List" />
<asp:CheckBox ID="ChckShowAllPOS" runat="server" Text="Show all" /> <asp:Image ID="imgSubmit" runat="server" AlternateText="Status" Visible="false" /><br />
<asp:Label ID="lblVendorID" runat="server" Text="Vendor ID:" /> <asp:TextBox ID="TxtAjxVendor" runat="server" />
<asp:Label ID="LblEmp" runat="server" Text="Ship To:" /> <asp:DropDownList ID="cmbShipTo" runat="server" DataTextField="ShipTo" />
<asp:Label ID="lblShipTo" runat="server" /> <asp:TextBox ID="txtShipToAjx" runat="server" /><br />
<asp:Label ID="lblMemo" runat="server" Text="Ship To Address:" /> <asp:TextBox ID="txtShipAddress" runat="server" TextMode="MultiLine" />
<asp:Label ID="lblShipTo0" runat="server" Text="Approved By:" /> <asp:TextBox ID="txtApprovedBy" runat="server" /><br />
<asp:Label ID="Label1" runat="server" Text="Date Received:" />
<asp:DropDownList ID="cmbMonth" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList><asp:DropDownList ID="cmbDay" runat="server"><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem><asp:ListItem>5</asp:ListItem><asp:ListItem>6</asp:ListItem><asp:ListItem>7</asp:ListItem><asp:ListItem>8</asp:ListItem><asp:ListItem>9</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList><asp:DropDownList ID="cmbYear" runat="server"><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem></asp:DropDownList><br />
<asp:CheckBox ID="chkShowAll" runat="server" Text="Show all items" AutoPostBack="true" />
<asp:CheckBox ID="CheckBox1" runat="server" Text="Receive several items" AutoPostBack="true" />
<asp:CheckBox ID="ChkBxCreateVndrBill" runat="server" Text="Create Vendor Bill" />
</asp:Panel>
<asp:DataGrid ID="GridPODetail" runat="server" AutoGenerateColumns="false" AllowSorting="true" AllowPaging="true" AllowCustomPaging="true" PagerStyle-Mode="NumericPages">
<Columns>
<asp:TemplateColumn Visible="false"><ItemTemplate><asp:CheckBox ID="ChckApply" runat="server" /> <asp:LinkButton ID="LnkMemo" runat="server" Text="Memo" /></ItemTemplate></asp:TemplateColumn>
<asp:EditCommandColumn EditText="Receive" UpdateText="Update" CancelText="Cancel" />
<asp:TemplateColumn HeaderText="Project ID" SortExpression="ProjectID"><ItemTemplate><asp:Label ID="PODetailID" runat="server" Text='<%# Eval("PODetailID") %>' Visible="false" /><asp:Label ID="ProjectID" runat="server" Text='<%# Eval("ProjectID") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Item" SortExpression="ItemID"><ItemTemplate><asp:Label ID="ItemID" runat="server" Text='<%# Eval("ItemID") %>' /> <asp:CheckBox ID="ChckBxSrvcExp" runat="server" Enabled="false" Text="Service" Checked='<%# Convert.ToString(Eval("ItemType")) == "1" %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Description"><ItemTemplate><asp:Label ID="Description" runat="server" Text='<%# Eval("Description") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:BoundColumn DataField="Units" HeaderText="Units" SortExpression="Units" ReadOnly="true" />
<asp:BoundColumn DataField="ReceivedUnits" HeaderText="Received" ReadOnly="true" />
<asp:TemplateColumn HeaderText="Rate"><ItemTemplate><asp:Label ID="Rate" runat="server" Text='<%# Eval("Rate") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Amount"><ItemTemplate><asp:Label ID="Amount" runat="server" Text='<%# Eval("Amount") %>' /></ItemTemplate></asp:TemplateColumn>
<asp:TemplateColumn HeaderText="Receive Units"><ItemTemplate><asp:TextBox ID="TxtBxunitsRcvd" runat="server" /></ItemTemplate><EditItemTemplate><asp:TextBox ID="TxtBxunitsRcvd" runat="server" /></EditItemTemplate></asp:TemplateColumn>
</Columns>
</asp:DataGrid>
<asp:Label ID="lblAmount" runat="server" />
<asp:Panel ID="pnlMemo" runat="server">
<asp:TextBox ID="TxtBxID_Hidden" runat="server" /> <asp:TextBox ID="txtMemo" runat="server" TextMode="MultiLine" /> <asp:LinkButton ID="lnkSaveMemo" runat="server" Text="OK" />
</asp:Panel>
<select id="lstMatch" size="5" style="visibility:hidden"></select>
</form>
</body>
</html>
