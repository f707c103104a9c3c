' Declares the server-side state of an ASP.NET page class: WithEvents fields for its controls, an
' OleDb data adapter with select, insert, update and delete commands plus one further command, a
' DataTable and a DataSet, and a long run of unsized array fields. The controls form an action
' strip of paired image and link buttons, a filter area, a GridView, and a block of caption/value
' labels with a details list. The only method is an empty constructor, so every field starts at
' its initializer or its type's default.
Imports System.Web.UI.Page
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource.ReportClass

Namespace RenneLin
Partial Class BillingReviewPage

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each action comes as an ImageButton and a LinkButton with the same stem (Help, Print,
    ''' ProcessDraft, Process, Close), and WithEvents lets one handler list both controls in its
    ''' Handles clause.
    ''' </summary>
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProcessDraft As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcessDraft As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProcess As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlactionstrip As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Filter inputs are two drop-down lists, an ID range whose boxes each have an Image beside
    ''' them, a date range and a minimum bill amount box. TextBox values arrive as raw strings, so
    ''' dates and amounts must be parsed before use.
    ''' </summary>
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblItemFrom As System.Web.UI.WebControls.Label
    Protected WithEvents txtIDFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkListIDFrom As System.Web.UI.WebControls.Image
    Protected WithEvents lblItemTo As System.Web.UI.WebControls.Label
    Protected WithEvents txtIDTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkListIDTo As System.Web.UI.WebControls.Image
    Protected WithEvents lblPeriod As System.Web.UI.WebControls.Label
    Protected WithEvents cmbPeriod As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblDateFrom As System.Web.UI.WebControls.Label
    Protected WithEvents txtDateFrom As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblDateTo As System.Web.UI.WebControls.Label
    Protected WithEvents txtDateTo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtminBillAmt As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Refresh is again a link and image pair, while lnkFilter has no image twin.
    ''' </summary>
    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFilter As System.Web.UI.WebControls.LinkButton
    Protected WithEvents gridBR As System.Web.UI.WebControls.GridView
    ''' <summary>
    ''' Each lbl control is a caption, and its txt partner, despite the prefix, is also a Label, so
    ''' these values are display-only and never come back as posted user input.
    ''' </summary>
    Protected WithEvents lblCurrentID As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectID As System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectID As System.Web.UI.WebControls.Label
    Protected WithEvents lblConType As System.Web.UI.WebControls.Label
    Protected WithEvents txtConType As System.Web.UI.WebControls.Label
    Protected WithEvents lblConAmount As System.Web.UI.WebControls.Label
    Protected WithEvents txtConAmount As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectName As System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectName As System.Web.UI.WebControls.Label
    Protected WithEvents lblManager As System.Web.UI.WebControls.Label
    Protected WithEvents txtManager As System.Web.UI.WebControls.Label
    Protected WithEvents lblClientID As System.Web.UI.WebControls.Label
    Protected WithEvents txtClientID As System.Web.UI.WebControls.Label
    Protected WithEvents lblBilled As System.Web.UI.WebControls.Label
    Protected WithEvents txtBilled As System.Web.UI.WebControls.Label
    Protected WithEvents lblPaid As System.Web.UI.WebControls.Label
    Protected WithEvents txtPaid As System.Web.UI.WebControls.Label
    Protected WithEvents lblOwed As System.Web.UI.WebControls.Label
    Protected WithEvents txtOwed As System.Web.UI.WebControls.Label
    Protected WithEvents lblFixedFee As System.Web.UI.WebControls.Label
    Protected WithEvents txtFixedFee As System.Web.UI.WebControls.Label
    Protected WithEvents lblRetainage As System.Web.UI.WebControls.Label
    Protected WithEvents txtRetainage As System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectRetainer As System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectRetainer As System.Web.UI.WebControls.Label
    Protected WithEvents lblClientRetainer As System.Web.UI.WebControls.Label
    Protected WithEvents txtClientRetainer As System.Web.UI.WebControls.Label
    Protected WithEvents lblMST As System.Web.UI.WebControls.Label
    Protected WithEvents txtMST As System.Web.UI.WebControls.Label
    Protected WithEvents lstDetails As System.Web.UI.WebControls.ListBox
    Protected WithEvents pnlDetails As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' HiddenField values travel with each form post, so these two can carry strings between
    ''' browser and server across postbacks. The plain fields below do not, because a new page
    ''' instance is built for every request.
    ''' </summary>
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents currentDateString As System.Web.UI.WebControls.HiddenField


    Protected WithEvents MainForm As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' The table is created with a name but no columns, and it is rebuilt empty on every request.
    ''' </summary>
    Dim f_dtBillingReview As DataTable = New DataTable("f_dtBillingReview")

    Dim fs_UnApprovedTE As String 'Has the user clicked to see exactly where the timeentries are that are yet to be approved.

    Dim fs_UnApprovedEL As String 'Has the user clicked to see exactly where the expenses are that are yet to be approved.

    Dim fb_TEDetailsClicked As Boolean = False 'Has the user clicked to see exactly where the timeentries are that are yet to be approved.

    Dim fb_ELDetailsClicked As Boolean = False 'Has the user clicked to see exactly where the expenses are that are yet to be approved.

    Dim fb_DeleteJournalEntries As Boolean = False

    ''' <summary>
    ''' Public so code outside the class can set it, and it starts as an empty string rather than
    ''' Nothing.
    ''' </summary>
    Public ls_ProjectFromReminder As String = ""

    Dim strTempInvNum As String
    ''' <summary>
    ''' Int16 caps fi_Rows and fi_LastRow at 32767, and VB's default overflow checking throws rather
    ''' than wraps past that.
    ''' </summary>
    Dim fi_Rows As Int16

    ''' <summary>
    ''' Booleans without an initializer, such as this one and blnUsePercent, start False.
    ''' </summary>
    Dim fb_pretaxdiscount As Boolean

    Dim blnUsePercent As Boolean
    ''' <summary>
    ''' Friend, unlike decMETCeil, so other classes in the same assembly can read it; both Decimals
    ''' start at 0.
    ''' </summary>
    Friend decMSTCeil As Decimal
    Dim decMETCeil As Decimal

    ''' <summary>
    ''' Defaults differ here: blnConAmtIncTax and fb_SkipEmployeeControl start True, while
    ''' fb_PercentageChanged, fb_validProcess and fb_DraftInvoice start False.
    ''' </summary>
    Dim blnConAmtIncTax As Boolean = True

    Dim fb_SkipEmployeeControl As Boolean = True
    Dim fb_PercentageChanged As Boolean

    Dim fb_validProcess As Boolean
    Dim fb_DraftInvoice As Boolean = False

    Dim fi_LastRow As Int16

    ''' <summary>
    ''' The adapter and its four commands are declared but not created, so they stay Nothing until
    ''' assigned. f_BillSchedUpdCmd is a separate command outside the adapter.
    ''' </summary>
    Protected WithEvents f_daTransaction As OleDb.OleDbDataAdapter
    Protected WithEvents f_cmdTranSel As OleDb.OleDbCommand
    Protected WithEvents f_cmdTranIns As OleDb.OleDbCommand
    Protected WithEvents f_cmdTranUpd As OleDb.OleDbCommand
    Protected WithEvents f_cmdTranDel As OleDb.OleDbCommand
    Protected WithEvents f_BillSchedUpdCmd As OleDbCommand


    Dim f_dsTransaction As New DataSet

    Dim BR_SessionGUID As System.Guid


    Dim fb_Confirm As Boolean = False

    ''' <summary>
    ''' None of these arrays has bounds, so each is Nothing until ReDim or an assignment sizes it,
    ''' and indexing one before that throws a NullReferenceException. Most amounts are typed as
    ''' String, so arithmetic needs a conversion such as CDec, which throws on non-numeric text.
    ''' </summary>
    Dim fs_Grp() As String
    Dim fs_Description() As String
    Dim fs_ConType() As String
    Dim ContractAmounts() As String

    Dim fs_InvNum() As String
    Dim fs_DueDate() As String
    Dim fs_VenServiceAmt() As String
    Dim fs_VenServiceTaxAmt() As String
    Dim fs_VenExpAmt() As String
    Dim fs_VenExpTaxAmt() As String
    Dim fs_HasRules() As String
    Friend ServiceRatios() As String
    Dim fs_ClientRetAvail() As String
    Dim fs_ClientRetApplied() As String
    Dim fs_ActualServiceAmt() As String
    Dim fs_PONum() As String
    Dim fs_Memo2() As String
    Dim fs_TermID() As String
    Dim fs_CurID() As String
    Dim fs_AmtBilled() As String
    Dim fs_AmtPaid() As String
    Dim fs_AmtOwed() As String
    Dim _hours() As String
    Dim fs_AmtBillable() As String
    Dim fs_Exp() As String
    Dim fs_Retainer() As String
    Dim fs_Discount() As String
    Friend fs_AmtNextDue() As String
    Dim fs_Bill() As String
    Dim fs_Joint() As String
    Dim fs_ClientID() As String
    Dim fs_ProjMgr() As String
    Dim fs_Row() As String
    Dim fs_BillSched() As String
    ''' <summary>
    ''' Along with the Boolean fs_ProjJointFlag, these three (Guid, Short, Short) are the only
    ''' non-String arrays in this group.
    ''' </summary>
    Dim fs_BSDCounter() As System.Guid
    Dim fi_BSDInclExp As Short()
    Dim fi_BSDInclExtra As Short()
    Dim fs_Memo() As String
    Friend fs_ServiceAmt() As String
    Dim fs_ExpAmt() As String
    Friend fs_ServiceTaxAmt() As String
    Dim fs_ExpTaxAmt() As String
    Dim fs_ProjJointFlag() As Boolean
    Dim fs_InvDate() As String
    Dim _clientContractIds() As String

    ''' <summary>
    ''' A Short count that starts at 0, declared beside the fs_BillSched-prefixed arrays and
    ''' fs_BSDCounterReal.
    ''' </summary>
    Dim fi_BillSchedCount As Short
    Dim fs_BillSchedProjects() As String
    Dim fs_bsRetainer() As String
    Dim fs_BillSchedAmount() As String
    Dim fs_BSDCounterReal() As System.Guid
    Dim fs_BSDNotes() As String

    ''' <summary>
    ''' Several names here and below pair a current amount with a ...BilledtoDate or ...ToDate
    ''' array; nothing in these declarations ties their lengths together.
    ''' </summary>
    Dim fs_TotalLabour() As String
    Dim fs_TotalExpense() As String
    Dim fs_ServiceAmtBilledtoDate() As String
    Dim fs_ServiceTaxAmtBilledtoDate() As String
    Dim fs_RetApply() As String
    Dim fs_RetPaid() As String
    Dim fs_RetAvail() As String
    Dim fs_MainServiceTax() As String
    Dim fs_MainExpenseTax() As String
    Friend fs_MainServiceTaxAmt() As String
    Friend fs_MainExpenseTaxAmt() As String
    Friend fs_RetainageAmt() As String
    Dim fs_retainageTillDate() As String
    Dim fs_MaxRetainageAmt() As String
    Friend fs_fixedFee() As String
    Friend fs_ExcludeServiceLineTaxes() As String
    Friend fs_ExcludeExpenseLineTaxes() As String
    Dim fs_fixedFeeToDate() As String
    Dim fs_ProjectFixedFee() As String
    Dim fs_ExpensesPartOfContract() As String
    Dim fs_SkipCustomInvoiceUpdate() As String
    Dim fs_RetainagePayAmtToDate() As String

    ''' <summary>
    ''' Friend arrays such as this one are visible to other classes in the assembly, while the Dim
    ''' fields at class level are Private.
    ''' </summary>
    Friend fs_ExtraTaxAmount() As String
    Dim fs_ExtraTaxAmtBilledToDate() As String

    Friend fs_ExtraExpAmount() As String
    Dim fs_ExtraExpAmountBilledToDate() As String

    Friend fs_ExtraExpTaxAmount() As String
    Dim fs_ExtraExpTaxAmtBilledToDate() As String

    Friend fs_ExtraAmount() As String
    Dim fs_ExtraAmountBilledToDate() As String

    Dim fs_MSTBilledToDate() As String
    Dim fs_METBilledToDate() As String

    Dim fs_ExpTaxAmtBilledToDate() As String
    Dim fs_ExpAmtBilledtoDate() As String
    Friend fs_USEDWUD() As String

    ''' <summary>
    ''' Group arrays with their own Short count, fi_GroupCount, which starts at 0.
    ''' </summary>
    Dim fs_GroupID() As String
    Dim fs_GroupInv() As String
    Dim fi_GroupCount As Short
    Dim fs_GroupCLient() As String

    ''' <summary>
    ''' Print arrays with fi_PrintCount, declared next to the Guid array fl_PrintTransactionID.
    ''' </summary>
    Dim fs_PrintInvoiceNum() As String
    Dim fs_PrintContractType() As String
    Dim fi_PrintCount As Short

    Dim fl_PrintTransactionID() As System.Guid

    ''' <summary>
    ''' Besides the base Page constructor call and the field initializers, which VB runs before this
    ''' body, the constructor does nothing.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
