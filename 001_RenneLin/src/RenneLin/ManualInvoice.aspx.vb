' Declares the state and server controls for a page that builds a manual invoice, and does no
' processing of its own. The DataTables, DataSet and OleDb adapter are created empty when the page
' object is built, and the remaining fields start at their type defaults. The WithEvents control
' fields cover a toolbar of image and link buttons, date lists, a line-item grid, totals text
' boxes, and a Yes/No/Cancel panel. Implementing IRequiresSessionState gives the page read and
' write access to the ASP.NET session.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.Mail
Imports System.Data.OleDb
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
#End Region

Namespace RenneLin
    Partial Public Class ManualInvoice
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState
#Region "Global Declarations"
        ''' <summary>
        ''' Declared without New, so this field and myTable are Nothing until something assigns
        ''' them, and any member call on them before then throws NullReferenceException.
        ''' </summary>
        Dim obj_GetDataTable As AJAXEngine.GetDataTables
        Dim myTable As DataTable
        ''' <summary>
        ''' Each table here and below is created by its field initializer, so it starts with no
        ''' columns and no rows. Code that reads these tables must add columns or fill them first.
        ''' </summary>
        Dim dtBudget As DataTable = New DataTable
        Dim dtProject As DataTable = New DataTable
        Dim dtEstimate As DataTable = New DataTable
        Dim dtInvoice As DataTable = New DataTable
        Dim dtitems As DataTable = New DataTable
        Private dtBS As DataTable = New DataTable
        ''' <summary>
        ''' The fields from here down to fs_GotFocusAmt belong to this user's invoice in work: the
        ''' session keeps them from one request of the page to the next, with the line-item lists.
        ''' </summary>
        Private bToggle As Boolean
        ''' <summary>
        ''' A compile-time constant, so it cannot be changed at run time. Raising or lowering the
        ''' row limit means rebuilding the page.
        ''' </summary>
        Private Const MAXROWS As Integer = 200
        ''' <summary>
        ''' Until first set, this DateTime is DateTime.MinValue and the Guid fields below are
        ''' Guid.Empty. After that they keep whatever value the user's last request wrote.
        ''' </summary>
        Private f_dtLastRefreshed As DateTime
        ''' <summary>
        ''' Three Guid fields that start as Guid.Empty. A comparison with Guid.Empty is the only way
        ''' to tell an unset ID from a real one.
        ''' </summary>
        Private fg_TermID As Guid
        Private fg_CurID As Guid
        Private fg_CurrTransID As Guid
        ''' <summary>
        ''' Integers that start at 0, so a row number of 0 cannot be told apart from one that was
        ''' never set.
        ''' </summary>
        Private fi_RowNum As Integer
        Private fi_LastRowNum As Integer
        ''' <summary>
        ''' Tax and total are kept as String, not Decimal, and start as Nothing. Arithmetic on them
        ''' needs a parse first, and calling a member such as Length before assignment throws.
        ''' </summary>
        Private fs_CurrTaxAmt As String
        Private fs_CurrTotal As String
        ''' <summary>
        ''' Per-category counters that start at 0, with one counter each for three kinds of
        ''' processed items.
        ''' </summary>
        Private fi_CurrTEProcessed As Integer
        Private fi_CurrExpProcessed As Integer
        Private fi_CurrBSProcessed As Integer
        Private fs_CurrClientID As String
        Private fs_CurrCliConID As String
        ''' <summary>
        ''' These flags and the two below start as False. Where both invoice-source flags are False,
        ''' neither of those modes is in effect.
        ''' </summary>
        Private fb_IsInvByEstimate As Boolean
        Private fb_IsInvByBudget As Boolean
        Private fb_TEDetailsClicked As Boolean
        Private fb_ELDetailsClicked As Boolean
        ''' <summary>
        ''' Kept across the user's requests, while the Decimal fixed-fee fields below reset to zero
        ''' on each request.
        ''' </summary>
        Private li_RetAvail As Double
        ''' <summary>
        ''' Booleans here default to False. fs_GotFocusText and fs_GotFocusAmt below start as
        ''' Nothing.
        ''' </summary>
        Private fb_DeleteJournalEntries As Boolean
        Private fb_WarningDisplayed As Boolean
        Private fs_GotFocusText As String
        Private fs_GotFocusAmt As String
        Private fb_flag As Boolean
        ''' <summary>
        ''' Starts as String.Empty, not Nothing, so its Length and string methods can be called
        ''' before any sort field is chosen.
        ''' </summary>
        Private sortField As String = String.Empty
        ''' <summary>
        ''' Created empty along with the adapter. The adapter has no SelectCommand at this point, so
        ''' calling Fill before one is assigned fails.
        ''' </summary>
        Private f_dsProject As New DataSet
        Private f_daProject As New OleDbDataAdapter
        ''' <summary>
        ''' Decimal fields start at 0D. Decimal keeps base-10 amounts such as 0.10 exact, unlike the
        ''' Double li_RetAvail. Mixing the two types in one expression converts between them.
        ''' </summary>
        Private MET As Decimal
        Private MST As Decimal
        ''' <summary>
        ''' Two flags that start as False, meaning neither kind of line tax is excluded until code
        ''' sets them.
        ''' </summary>
        Private fb_ExcludeServiceLineTaxes As Boolean
        Private fb_ExcludeExpenseLineTaxes As Boolean
        Private fb_Expensepartofcontract As Boolean
        ''' <summary>
        ''' All fixed-fee values start at False or 0D when the page object is created. A calculation
        ''' that reads them before they are set gets a zero fee.
        ''' </summary>
        Private fb_isfixedfee As Boolean
        Private fb_IsoldInv As Boolean
        Private fd_fixedfeepercent As Decimal
        Private fd_fixedfeeTillDate As Decimal
        Private fd_Maxfixedfee As Decimal
        Private fd_fixedfeeamount As Decimal
        ''' <summary>
        ''' Starts as Guid.Empty, and nothing in this class assigns it.
        ''' </summary>
        Private ManInv_SessionGUID As Guid
        ''' <summary>
        ''' The explicit = False matches the Boolean default, so it changes nothing at run time.
        ''' </summary>
        Private mblnEnableDisableControls As Boolean = False
#End Region
        ''' <summary>
        ''' WithEvents lets handler methods attach with Handles clauses. In VB, assigning a new
        ''' control to such a field detaches those handlers from the old object and attaches them to
        ''' the new one.
        ''' </summary>
        Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
        ''' <summary>
        ''' Most toolbar actions are declared as an ImageButton plus a LinkButton. One handler can
        ''' list both in its Handles clause so the icon and the caption do the same thing.
        ''' </summary>
        Protected WithEvents cmdPreview As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkPreview As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdMemorize As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkMemorize As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdTD As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkTD As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdExpDetails As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkExpDetails As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdProcess As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lblRows As System.Web.UI.WebControls.Label
        ''' <summary>
        ''' Read through SelectedValue or SelectedIndex. Both report nothing selected, as Nothing or
        ''' -1, when the list has no items.
        ''' </summary>
        Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
        Protected WithEvents pnlToolBar As System.Web.UI.WebControls.Panel
        Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdProjJournal As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkProjJournal As System.Web.UI.WebControls.LinkButton
        Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
        Protected WithEvents txtProjectID As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblProjectID As System.Web.UI.WebControls.Label
        Protected WithEvents lnkdtPrev As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkdtToday As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkdtNext As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lblInvoiceDate As System.Web.UI.WebControls.Label
        ''' <summary>
        ''' The invoice date is split across three lists. Building a DateTime from them must handle
        ''' impossible combinations such as day 31 with a 30-day month, because the DateTime
        ''' constructor throws ArgumentOutOfRangeException for those.
        ''' </summary>
        Protected WithEvents ddday As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddMonth As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddYear As System.Web.UI.WebControls.DropDownList
        ''' <summary>
        ''' Declared as a TextBox despite its prefix, so its value is read and written through Text,
        ''' and the user can edit it unless ReadOnly is set. The same applies to lblsubtotal,
        ''' lblTaxTot, lblTotal and lblBalDue.
        ''' </summary>
        Protected WithEvents lblClient As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblBillTo As System.Web.UI.WebControls.Label
        Protected WithEvents lblInvoiceNo As System.Web.UI.WebControls.Label
        Protected WithEvents txtInv As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblLoadFrom As System.Web.UI.WebControls.Label
        Protected WithEvents lblLoadFromTE As System.Web.UI.WebControls.Label
        Protected WithEvents ddBudget As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddPrevInvoice As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddEstimate As System.Web.UI.WebControls.DropDownList
        Protected WithEvents lblBudget As System.Web.UI.WebControls.Label
        Protected WithEvents lblEstimate As System.Web.UI.WebControls.Label
        Protected WithEvents lblPrevInvoiceNo As System.Web.UI.WebControls.Label
        Protected WithEvents ddBillingSchedule As System.Web.UI.WebControls.DropDownList
        Protected WithEvents lblBillingSchedule As System.Web.UI.WebControls.Label
        Protected WithEvents pnlLoadFrom As System.Web.UI.WebControls.Panel
        ''' <summary>
        ''' Start and end of a period, each split across day, month and year lists. The same
        ''' invalid-day rule applies, and nothing in the types stops the start date from coming
        ''' after the end date.
        ''' </summary>
        Protected WithEvents ddTEDayFrom As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddTEMonthFrom As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddTEYearFrom As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddTEDayTo As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddTEMonthTo As System.Web.UI.WebControls.DropDownList
        Protected WithEvents ddTEYearTo As System.Web.UI.WebControls.DropDownList
        Protected WithEvents lblPeriodFrom As System.Web.UI.WebControls.Label
        Protected WithEvents lblPeriodTo As System.Web.UI.WebControls.Label
        ''' <summary>
        ''' Previous, today and next links for each end of the period, separate from the three links
        ''' for the invoice date.
        ''' </summary>
        Protected WithEvents lnkTEFromPrev As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkTEFromToday As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkTEFromNext As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkTEToPrev As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkTEToToday As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkTEToNext As System.Web.UI.WebControls.LinkButton
        Protected WithEvents chkNonBilllableItems As System.Web.UI.WebControls.CheckBox
        Protected WithEvents chkShowDates As System.Web.UI.WebControls.CheckBox
        Protected WithEvents cmdRefreshTE As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkRefreshTE As System.Web.UI.WebControls.LinkButton
        Protected WithEvents chkGroupbyItem As System.Web.UI.WebControls.CheckBox
        Protected WithEvents pnlLoadFromTE As System.Web.UI.WebControls.Panel
        Protected WithEvents pnlMainLoad As System.Web.UI.WebControls.Panel
        Protected WithEvents ddInvNum As System.Web.UI.WebControls.DropDownList
        Protected WithEvents imgListProjectID As System.Web.UI.WebControls.Image
        Protected WithEvents Label7 As System.Web.UI.WebControls.Label
        Protected WithEvents txtExemptItemTax As System.Web.UI.WebControls.TextBox
        Protected WithEvents lnkProjFilters As System.Web.UI.WebControls.LinkButton
        Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
        ''' <summary>
        ''' The DataGrid shows whatever DataSource is bound to it when DataBind is called. Without a
        ''' rebind after a change, the grid still shows the earlier rows from view state.
        ''' </summary>
        Protected WithEvents grdManualInv As System.Web.UI.WebControls.DataGrid
        ''' <summary>
        ''' A generic HTML element run at the server, so code can set its attributes or visibility
        ''' but it has no typed properties of its own.
        ''' </summary>
        Protected WithEvents dvGrdMI As System.Web.UI.HtmlControls.HtmlGenericControl
        Protected WithEvents txtMET As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtMST As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtFixedFee As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblsubtotal As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label15 As System.Web.UI.WebControls.Label
        Protected WithEvents Label14 As System.Web.UI.WebControls.Label
        Protected WithEvents Label13 As System.Web.UI.WebControls.Label
        Protected WithEvents Label4 As System.Web.UI.WebControls.Label
        Protected WithEvents Label2 As System.Web.UI.WebControls.Label
        Protected WithEvents txtExpAmt As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtServiceAmt As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtRetAva As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtClientRetainer As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblTax As System.Web.UI.WebControls.Label
        Protected WithEvents lblTaxTot As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label1 As System.Web.UI.WebControls.Label
        ''' <summary>
        ''' Discount, miscellaneous, retainer and paid-today amounts come from plain TextBoxes as
        ''' strings. Each must be parsed, and empty or non-numeric text fails a Decimal.Parse.
        ''' </summary>
        Protected WithEvents mskMisc As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label3 As System.Web.UI.WebControls.Label
        Protected WithEvents mskDisc As System.Web.UI.WebControls.TextBox
        Protected WithEvents mskRetainer As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblFixedFee As System.Web.UI.WebControls.Label
        Protected WithEvents Label8 As System.Web.UI.WebControls.Label
        Protected WithEvents lblTotal As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label5 As System.Web.UI.WebControls.Label
        Protected WithEvents Label6 As System.Web.UI.WebControls.Label
        Protected WithEvents mskPaidToday As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblMET As System.Web.UI.WebControls.Label
        Protected WithEvents lblMST As System.Web.UI.WebControls.Label
        Protected WithEvents Label12 As System.Web.UI.WebControls.Label
        Protected WithEvents txtRetainage As System.Web.UI.WebControls.TextBox
        Protected WithEvents lblBalDue As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label9 As System.Web.UI.WebControls.Label
        Protected WithEvents txtServiceTaxAmt As System.Web.UI.WebControls.TextBox
        Protected WithEvents txtExpTaxAmt As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label18 As System.Web.UI.WebControls.Label
        Protected WithEvents TaxAmt As System.Web.UI.WebControls.TextBox
        Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
        Protected WithEvents lblconformationCap As System.Web.UI.WebControls.Label
        Protected WithEvents lblconformationText As System.Web.UI.WebControls.Label
        ''' <summary>
        ''' Three Button controls inside conformationPanel. They are ordinary postback buttons, so
        ''' each choice reaches the server as a separate request.
        ''' </summary>
        Protected WithEvents btnYes As System.Web.UI.WebControls.Button
        Protected WithEvents btnNo As System.Web.UI.WebControls.Button
        Protected WithEvents btnCancel As System.Web.UI.WebControls.Button
        ''' <summary>
        ''' A Panel with Visible set to False is not rendered to the browser at all, so the
        ''' confirmation buttons cannot be clicked while it is hidden.
        ''' </summary>
        Protected WithEvents conformationPanel As System.Web.UI.WebControls.Panel
        Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label10 As System.Web.UI.WebControls.Label
        Protected WithEvents memoTimeStamp As System.Web.UI.WebControls.Image
        Protected WithEvents pnlMemo As System.Web.UI.WebControls.Panel
        ''' <summary>
        ''' The page's single server-side form. In ASP.NET Web Forms, postback controls such as the
        ''' buttons above must sit inside a server form to render.
        ''' </summary>
        Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm

        ''' <summary>
        ''' Instance field initializers, such as the New DataTable, DataSet and adapter fields, run
        ''' as part of this constructor on every request.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class
End Namespace
