<%@ Page Language="C#" AutoEventWireup="false" Inherits="GlobalSettings" %>
<!DOCTYPE html>
<html>
<head><title>Global Settings</title><script type="text/javascript" src="/RenneLin.js"></script></head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlTop" runat="server">
  <asp:LinkButton ID="lnkHelp" runat="server" Text="Help" />
  <asp:ImageButton ID="cmdSave" runat="server" AlternateText="Save" />
  <asp:LinkButton ID="lnkSave" runat="server" Text="Save" />
  <asp:ImageButton ID="cmdClose" runat="server" AlternateText="Close" />
  <asp:LinkButton ID="lnkClose" runat="server" Text="Close" />
</asp:Panel>
<asp:Panel ID="pnlTimeExp" runat="server">Time &amp; Expense</asp:Panel>
<asp:Panel ID="pnlTabActivity" runat="server">Activity</asp:Panel>
<asp:Panel ID="pnlTabTemplate" runat="server">Templates</asp:Panel>
<asp:Panel ID="pnlTabOptions" runat="server">Options</asp:Panel>
<asp:Panel ID="pnlTabMisc" runat="server">Miscellaneous</asp:Panel>
<asp:Panel ID="pnlTabMore" runat="server">More</asp:Panel>
<asp:Panel ID="pnlMailSettings" runat="server">Mail Settings</asp:Panel>
<asp:Panel ID="pnlHdrMain" runat="server">
</asp:Panel>
<div>
<asp:Panel ID="pnlTE" runat="server">
  <asp:Label ID="lblTimeEntry" runat="server" />
  <asp:CheckBox ID="chkTEAuto" runat="server" />
  <asp:ImageButton ID="cmdApplyAutoApproveTE" runat="server" AlternateText="Apply" />
  <asp:CheckBox ID="ichkAllowNegTE" runat="server" />
  <asp:CheckBox ID="ichkDoNotShowTotals" runat="server" Text="Do not show totals on entry pages" />
  <asp:CheckBox ID="chkHNBEEI" runat="server" Text="Hide no-charge expense entries" />
  <asp:CheckBox ID="chkEvalTEBillableHrs" runat="server" Text="Evaluate only billable hours against the contract amount" />
  <asp:CheckBox ID="ichkShowAHrs" runat="server" Text="Show actual hours" />
  <asp:CheckBox ID="ichkShowBHrs" runat="server" Text="Show billable hours" />
  <asp:CheckBox ID="chkAllowZeroHrTE" runat="server" Text="Allow zero-hour time entries" />
  <asp:CheckBox ID="ichkUseProjectCtrl" runat="server" Text="Use project control" />
  <asp:CheckBox ID="chkTnEentryEval" runat="server" />
  <asp:CheckBox ID="chkShowMemoOnInvoice" runat="server" />
  <asp:CheckBox ID="chkHNBTEI" runat="server" Text="Hide no-charge time entries" />
  <asp:CheckBox ID="chkShowMemoOnJournal" runat="server" />
  <asp:CheckBox ID="chkStartStopBHrs" runat="server" Text="Set the stop time from the billable hours" />
  <asp:Label ID="lblTEDateBefore" runat="server" />
  <asp:TextBox ID="itxtDateEntOlder" runat="server" />
  <asp:Label ID="lblTENumberDays1" runat="server" Text="days" />
  <asp:Label ID="lblTEDateAfter" runat="server" />
  <asp:TextBox ID="itxtDateEntGreater" runat="server" />
  <asp:Label ID="lblTENumberDays2" runat="server" Text="days" />
  <asp:Label ID="Label58" runat="server" Text="Start/Stop Time:" />
  <asp:Label ID="Label59" runat="server" Text="Time increment (minutes):" />
  <asp:TextBox ID="txtSSTimeIncr" runat="server" />
  <asp:Label ID="Label40" runat="server" Text="Minimum time increment:" />
  <asp:TextBox ID="txtMinTIncVal" runat="server" />
  <asp:Label ID="Label43" runat="server" Text="(h:mm)" />
  <asp:CheckBox ID="chkBHrsOnly" runat="server" Text="Apply the minimum time increment to billable hours only" />
  <asp:Label ID="lblExpenseEntry" runat="server" />
  <asp:CheckBox ID="chkAppExpLog" runat="server" />
  <asp:ImageButton ID="cmdApplyAutoApproveEL" runat="server" AlternateText="Apply" />
  <asp:Label ID="lblELDateBefore" runat="server" />
  <asp:TextBox ID="itxtDateEntOlderexp" runat="server" />
  <asp:Label ID="lblELNumberDays1" runat="server" Text="days" />
  <asp:Label ID="lblELDateAfter" runat="server" />
  <asp:TextBox ID="itxtDateEntGreaterexp" runat="server" />
  <asp:Label ID="lblELNumberDays2" runat="server" Text="days" />
</asp:Panel>
<asp:Panel ID="pnlActivity" runat="server" style="display:none">
  <asp:Label ID="lblActivity" runat="server" />
  <asp:Label ID="Label2" runat="server" />
  <asp:Label ID="Label5" runat="server" Text="Vacation:" />
  <asp:Label ID="Label6" runat="server" Text="Sick:" />
  <asp:Label ID="Label7" runat="server" Text="Holiday:" />
  <asp:Label ID="Label8" runat="server" Text="Comp time:" />
  <asp:DropDownList ID="ddVacationTime" runat="server" />
  <asp:DropDownList ID="ddSickTime" runat="server" />
  <asp:DropDownList ID="ddHolidayTime" runat="server" />
  <asp:DropDownList ID="ddCompTime" runat="server" />
</asp:Panel>
<asp:Panel ID="pnlTemplate" runat="server" style="display:none">
  <asp:Label ID="lblDefaultInvoice" runat="server" Text="Default Invoice Templates:" />
  <asp:Label ID="lblDefaultStatement" runat="server" Text="Default Statement Templates:" />
  <asp:Label ID="Label22" runat="server" Text="Fixed statement," />
  <asp:Label ID="Label23" runat="server" Text="Hourly statement," />
  <asp:Label ID="Label24" runat="server" Text="Manual statement," />
  <asp:Label ID="Label25" runat="server" Text="Retainer statement," />
  <asp:Label ID="Label26" runat="server" Text="Manual invoice," />
  <asp:Label ID="Label27" runat="server" Text="Retainer invoice," />
  <asp:Label ID="Label28" runat="server" Text="Recurring invoice," />
  <asp:Label ID="Label29" runat="server" Text="Percentage invoice," />
  <asp:Label ID="Label30" runat="server" Text="Overhead invoice," />
  <asp:Label ID="Label31" runat="server" Text="Marketing invoice," />
  <asp:Label ID="Label32" runat="server" Text="Hourly not to exceed invoice," />
  <asp:Label ID="Label33" runat="server" Text="Hourly invoice," />
  <asp:Label ID="Label34" runat="server" Text="Fixed invoice," />
  <asp:Label ID="Label35" runat="server" Text="Recurring statement," />
  <asp:Label ID="Label36" runat="server" Text="Percentage statement," />
  <asp:Label ID="Label37" runat="server" Text="Overhead statement," />
  <asp:Label ID="Label38" runat="server" Text="Marketing statement," />
  <asp:Label ID="Label39" runat="server" Text="Hourly not to exceed statement," />
  <asp:Label ID="Label45" runat="server" Text="Joint invoice," />
  <asp:Label ID="Label60" runat="server" Text="Cost plus invoice," />
  <asp:Label ID="Label46" runat="server" Text="Retainer payment invoice:" />
  <asp:TextBox ID="txtDSFixed" runat="server" />
  <asp:TextBox ID="txtDSHourly" runat="server" />
  <asp:TextBox ID="txtDSManual" runat="server" />
  <asp:TextBox ID="txtDSRnte" runat="server" />
  <asp:TextBox ID="txtDIManual" runat="server" />
  <asp:TextBox ID="txtDITnte" runat="server" />
  <asp:TextBox ID="txtRecurring" runat="server" />
  <asp:TextBox ID="txtDIPercent" runat="server" />
  <asp:TextBox ID="txtDIOverhead" runat="server" />
  <asp:TextBox ID="txtDIMarketing" runat="server" />
  <asp:TextBox ID="txtDIHnte" runat="server" />
  <asp:TextBox ID="txtDIHourly" runat="server" />
  <asp:TextBox ID="txtDIFixed" runat="server" />
  <asp:TextBox ID="txtDSRecurring" runat="server" />
  <asp:TextBox ID="txtDSPercent" runat="server" />
  <asp:TextBox ID="txtDSOverhead" runat="server" />
  <asp:TextBox ID="txtDSMarketing" runat="server" />
  <asp:TextBox ID="txtDSHnte" runat="server" />
  <asp:TextBox ID="txtDIJoin" runat="server" />
  <asp:TextBox ID="txtCostPlus" runat="server" />
  <asp:TextBox ID="txtDSRetainer" runat="server" />
  <asp:Image ID="cmdBrowseFixed" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseHourly" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseHnte" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseMarketing" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseOverhead" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowsePercent" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseRecurring" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseTnte" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseManual" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSFixed" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSHourly" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSHnte" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSMarketing" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSOverhead" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSPercent" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSRecurring" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSRnte" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseSManual" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseRetainer" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseCostPlus" runat="server" AlternateText="..." />
  <asp:Image ID="cmdBrowseJoint" runat="server" AlternateText="..." />
</asp:Panel>
<asp:Panel ID="pnlOptions" runat="server" style="display:none">
  <asp:Label ID="Label1" runat="server" />
  <asp:Label ID="Label3" runat="server" />
  <asp:TextBox ID="txtEmpStndHrsWeek" runat="server" />
  <asp:Label ID="Label4" runat="server" />
  <asp:TextBox ID="txtEmpStndHrsDay" runat="server" />
  <asp:Label ID="Label9" runat="server" Text="Numbers:" />
  <asp:Label ID="Label10" runat="server" Text="Decimal places:" />
  <asp:DropDownList ID="ddDecNo" runat="server"><asp:ListItem>0</asp:ListItem><asp:ListItem>1</asp:ListItem><asp:ListItem>2</asp:ListItem><asp:ListItem>3</asp:ListItem><asp:ListItem>4</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label44" runat="server" Text="Culture:" />
  <asp:DropDownList ID="ddCulture" runat="server"><asp:ListItem>en-US</asp:ListItem><asp:ListItem>en-GB</asp:ListItem><asp:ListItem>en-IN</asp:ListItem><asp:ListItem>hi-IN</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label15" runat="server" Text="Taxes:" />
  <asp:Label ID="Label16" runat="server" Text="Default rates:" />
  <asp:Label ID="Label17" runat="server" Text="Tax 1:" />
  <asp:TextBox ID="txtRate1" runat="server" />
  <asp:Label ID="Label18" runat="server" Text="Tax 2:" />
  <asp:TextBox ID="txtRate2" runat="server" />
  <asp:Label ID="Label19" runat="server" Text="Tax 3:" />
  <asp:TextBox ID="txtRate3" runat="server" />
  <asp:Label ID="Label11" runat="server" Text="Dates:" />
  <asp:Label ID="Label12" runat="server" Text="Week begins on:" />
  <asp:DropDownList ID="ddDaysofWeek" runat="server" />
  <asp:Label ID="Label13" runat="server" Text="Fiscal year begins (day, month, year):" />
  <asp:DropDownList ID="ddFDOYDay" runat="server"><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList>
  <asp:DropDownList ID="ddFDOYMonth" runat="server"><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList>
  <asp:DropDownList ID="ddFDOYYear" runat="server"><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem><asp:ListItem>2037</asp:ListItem><asp:ListItem>2038</asp:ListItem><asp:ListItem>2039</asp:ListItem><asp:ListItem>2040</asp:ListItem></asp:DropDownList>
  <asp:Label ID="Label14" runat="server" Text="Fiscal year ends (day, month, year):" />
  <asp:DropDownList ID="ddLDOYDay" runat="server"><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem><asp:ListItem>13</asp:ListItem><asp:ListItem>14</asp:ListItem><asp:ListItem>15</asp:ListItem><asp:ListItem>16</asp:ListItem><asp:ListItem>17</asp:ListItem><asp:ListItem>18</asp:ListItem><asp:ListItem>19</asp:ListItem><asp:ListItem>20</asp:ListItem><asp:ListItem>21</asp:ListItem><asp:ListItem>22</asp:ListItem><asp:ListItem>23</asp:ListItem><asp:ListItem>24</asp:ListItem><asp:ListItem>25</asp:ListItem><asp:ListItem>26</asp:ListItem><asp:ListItem>27</asp:ListItem><asp:ListItem>28</asp:ListItem><asp:ListItem>29</asp:ListItem><asp:ListItem>30</asp:ListItem><asp:ListItem>31</asp:ListItem></asp:DropDownList>
  <asp:DropDownList ID="ddLDOYMonth" runat="server"><asp:ListItem>01</asp:ListItem><asp:ListItem>02</asp:ListItem><asp:ListItem>03</asp:ListItem><asp:ListItem>04</asp:ListItem><asp:ListItem>05</asp:ListItem><asp:ListItem>06</asp:ListItem><asp:ListItem>07</asp:ListItem><asp:ListItem>08</asp:ListItem><asp:ListItem>09</asp:ListItem><asp:ListItem>10</asp:ListItem><asp:ListItem>11</asp:ListItem><asp:ListItem>12</asp:ListItem></asp:DropDownList>
  <asp:DropDownList ID="ddLDOYYear" runat="server"><asp:ListItem>2000</asp:ListItem><asp:ListItem>2001</asp:ListItem><asp:ListItem>2002</asp:ListItem><asp:ListItem>2003</asp:ListItem><asp:ListItem>2004</asp:ListItem><asp:ListItem>2005</asp:ListItem><asp:ListItem>2006</asp:ListItem><asp:ListItem>2007</asp:ListItem><asp:ListItem>2008</asp:ListItem><asp:ListItem>2009</asp:ListItem><asp:ListItem>2010</asp:ListItem><asp:ListItem>2011</asp:ListItem><asp:ListItem>2012</asp:ListItem><asp:ListItem>2013</asp:ListItem><asp:ListItem>2014</asp:ListItem><asp:ListItem>2015</asp:ListItem><asp:ListItem>2016</asp:ListItem><asp:ListItem>2017</asp:ListItem><asp:ListItem>2018</asp:ListItem><asp:ListItem>2019</asp:ListItem><asp:ListItem>2020</asp:ListItem><asp:ListItem>2021</asp:ListItem><asp:ListItem>2022</asp:ListItem><asp:ListItem>2023</asp:ListItem><asp:ListItem>2024</asp:ListItem><asp:ListItem>2025</asp:ListItem><asp:ListItem>2026</asp:ListItem><asp:ListItem>2027</asp:ListItem><asp:ListItem>2028</asp:ListItem><asp:ListItem>2029</asp:ListItem><asp:ListItem>2030</asp:ListItem><asp:ListItem>2031</asp:ListItem><asp:ListItem>2032</asp:ListItem><asp:ListItem>2033</asp:ListItem><asp:ListItem>2034</asp:ListItem><asp:ListItem>2035</asp:ListItem><asp:ListItem>2036</asp:ListItem><asp:ListItem>2037</asp:ListItem><asp:ListItem>2038</asp:ListItem><asp:ListItem>2039</asp:ListItem><asp:ListItem>2040</asp:ListItem></asp:DropDownList>
</asp:Panel>
<asp:Panel ID="pnlMisc" runat="server" style="display:none">
  <asp:Label ID="lblBillingInvoice" runat="server" Text="Billing and Invoices:" />
  <asp:CheckBox ID="ichkAutoCompleteProject" runat="server" Text="Mark projects completed when billed 100%" />
  <asp:Label ID="lblInvoiceNo" runat="server" Text="Last Invoice No:" />
  <asp:TextBox ID="itxtLastPrintInvoice" runat="server" />
  <asp:Label ID="lblLstVB" runat="server" />
  <asp:TextBox ID="txtLstVB" runat="server" />
  <asp:Label ID="Label20" runat="server" Text="Minimum billing amount:" />
  <asp:TextBox ID="txtMinBillAmt" runat="server" />
  <asp:Label ID="Label21" runat="server" Text="Aging period:" />
  <asp:TextBox ID="txtAgingPeriod" runat="server" />
  <asp:Label ID="lblShowFields" runat="server" Text="Hide tax fields on entry pages:" />
  <asp:Label ID="Label42" runat="server" />
  <asp:CheckBox ID="chkTETax1" runat="server" Text="Tax 1" />
  <asp:CheckBox ID="chkTETax2" runat="server" Text="Tax 2" />
  <asp:CheckBox ID="chkTETax3" runat="server" Text="Tax 3" />
  <asp:Label ID="Label41" runat="server" />
  <asp:CheckBox ID="chkELTax1" runat="server" Text="Tax 1" />
  <asp:CheckBox ID="chkELTax2" runat="server" Text="Tax 2" />
  <asp:CheckBox ID="chkELTax3" runat="server" Text="Tax 3" />
  <asp:CheckBox ID="chkLogPath" runat="server" Text="Log events" />
  <asp:Label ID="lblLogPath" runat="server" Text="Log file folder:" />
  <asp:TextBox ID="txtLogPath" runat="server" />
  <asp:Image ID="cmdBrowseLogPath" runat="server" AlternateText="..." />
  <asp:Label ID="lblLinkFilePath" runat="server" Text="Linked files folder:" />
  <asp:TextBox ID="txtLinkFilePath" runat="server" />
  <asp:Image ID="cmdBrowseLinkFilePath" runat="server" AlternateText="..." />
  <asp:Label ID="lblShowFields0" runat="server" />
  <asp:LinkButton ID="lnkSetLogFileLocation" runat="server" Text="Set Log File Location" />
  <asp:LinkButton ID="lnkSetLinkFileLocation" runat="server" Text="Set Linked File Location" />
</asp:Panel>
<asp:Panel ID="pnlMore" runat="server" style="display:none">
  <asp:Label ID="lblMaxRecords" runat="server" Text="Maximum records shown in lists:" />
  <asp:TextBox ID="itxtMaxRecords" runat="server" />
  <asp:CheckBox ID="chkAutoIncrProjCode" runat="server" Text="Auto-increment project IDs, last ID:" />
  <asp:TextBox ID="txtAutoIncrProjCode" runat="server" />
  <asp:Label ID="lblAdditionalRules" runat="server" Text="Additional rules:" />
  <asp:CheckBox ID="chkDntDelInv" runat="server" />
  <asp:CheckBox ID="chkContAmtIncTax" runat="server" Text="Contract amount includes tax" />
  <asp:CheckBox ID="chkMrkProCompWenBilled" runat="server" />
  <asp:CheckBox ID="chkRevWrtUpWrtDwnWenInvRev" runat="server" Text="Reverse write-ups and write-downs when an invoice is reversed" />
  <asp:CheckBox ID="chkShowProjMemoOnInv" runat="server" />
  <asp:CheckBox ID="chkShowBillingThruOnInv" runat="server" Text="Show the billing through date on invoices" />
  <asp:CheckBox ID="chkAutoApplyRet" runat="server" Text="Apply retainers automatically" />
  <asp:CheckBox ID="chkVoidInvPayOnDel" runat="server" Text="Void invoices and payments when deleted" />
  <asp:CheckBox ID="chkMSTExcludeServTax" runat="server" Text="New clients: exclude service item tax" />
  <asp:CheckBox ID="chkMETExcludeExpTax" runat="server" Text="New clients: exclude expense item tax" />
  <asp:CheckBox ID="chkDisplayErrorMsg" runat="server" Text="Display error messages" />
  <asp:CheckBox ID="saveUpdateMsgAlerts" runat="server" Text="Turn off save and update message alerts" />
  <asp:CheckBox ID="chkApplyDiscountToPreTaxAmount" runat="server" Text="Apply discounts to the pre-tax amount" />
  <asp:CheckBox ID="chkAllowReceiveUnapprovedPO" runat="server" Text="Allow receiving unapproved purchase orders" />
</asp:Panel>
<asp:Panel ID="pnlMail" runat="server" style="display:none">
  <asp:Label ID="Label47" runat="server" Text="Outgoing mail (SMTP):" />
  <asp:Label ID="lblOutgoingserver" runat="server" Text="Outgoing mail server:" />
  <asp:TextBox ID="txtOutGoingMailServer" runat="server" />
  <asp:Label ID="Label48" runat="server" Text="Login ID:" />
  <asp:TextBox ID="txtLoginID" runat="server" />
  <asp:Label ID="Label49" runat="server" Text="Password:" />
  <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" />
  <asp:Label ID="Label50" runat="server" Text="Outgoing e-mail address:" />
  <asp:TextBox ID="txtOutGoingEmailAdd" runat="server" />
  <asp:Label ID="Label51" runat="server" Text="Use SMTP server authentication:" />
  <asp:CheckBox ID="chkUseSMTPServerAuth" runat="server" />
  <asp:Label ID="Label52" runat="server" Text="Authentication:" />
  <asp:DropDownList ID="ddAuthenticate" runat="server" />
  <asp:Label ID="Label53" runat="server" Text="Delivery method:" />
  <asp:DropDownList ID="ddDeliveryMethod" runat="server" />
  <asp:Label ID="Label54" runat="server" Text="User name:" />
  <asp:TextBox ID="txtUserName" runat="server" />
  <asp:Label ID="Label55" runat="server" Text="User password:" />
  <asp:TextBox ID="txtUserPassword" runat="server" TextMode="Password" />
  <asp:Label ID="Label56" runat="server" Text="Port number:" />
  <asp:TextBox ID="txtPortNo" runat="server" />
  <asp:Label ID="Label57" runat="server" Text="Pickup directory:" />
  <asp:TextBox ID="txtDirName" runat="server" />
  <asp:Image ID="Image1" runat="server" />
  <asp:CheckBox ID="chkUseSSL" runat="server" />
  <asp:Label ID="Label61" runat="server" Text="Use SSL" />
  <asp:ImageButton ID="cmdTestSMTP" runat="server" AlternateText="Test" />
  <div id="divSettingTest" runat="server"></div>
</asp:Panel>
</div>
<asp:TextBox ID="txtpnl" runat="server" />
</form>
</body>
</html>
