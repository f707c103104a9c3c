' Declares the server controls and per-request fields of an ASP.NET review page: a toolbar of
' image and link buttons, date-range and view-by selectors, status and entry-type filter
' checkboxes, a DataGrid and a memo panel. The class derives from Page and implements
' IRequiresSessionState, so requests it serves get read/write session access. ASP.NET creates a
' new page instance for each request, so the totals, sort and filter values held in instance
' fields start afresh every time. Only bToggle is Shared, so it outlives a single request.
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports RenneLin.Components
Imports System.Web.UI.HtmlControls
Imports System.Web.UI
Imports System.Drawing.Color
Imports System.Web.HttpContext
Imports RenneLin.Tools
Imports System.Web.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Globalization.CultureInfo
Imports System.Threading.Thread
Imports System.Web.UI.WebControls.ListItem
Imports CrystalDecisions.Shared
Imports RenneLin.Components.ReportHandler


Namespace RenneLin
Partial Public Class Reviewer
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each control field is WithEvents so that methods can attach to its events with Handles
    ''' clauses. Its name must match a control ID in the page markup for ASP.NET to assign it. The
    ''' Global qualifier keeps System resolving to the framework namespace inside the RenneLin
    ''' namespace.
    ''' </summary>
    Protected WithEvents lblRows As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdApprove As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkApprove As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlToolBar As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkFilterEmpVen As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkFilterProj As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents LnkBtnShowMoreCols As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFrom As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbFrom As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgListFrom As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmbTo As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents imgListTo As Global.System.Web.UI.WebControls.Image
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkShowFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddFromMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblToday As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddToMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lstReporttypes As Global.System.Web.UI.WebControls.ListBox
    ''' <summary>
    ''' TxtBxID_Hidden and LblHidden_Type are both TextBox controls, despite the Lbl prefix on the
    ''' second. Their text therefore posts back with the form like any other input.
    ''' </summary>
    Protected WithEvents TxtBxID_Hidden As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LblHidden_Type As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents grdReviewer As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents txtMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkSaveMemo As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlMemo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkApprovedOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnApprovedOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkBilledOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnBilledOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSubmittedOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkUnSubmittedOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkRejectedOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Chck_ShowVendorBills As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Chck_ShowBillableOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Chck_ShowNonBillableOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Chck_ShowTEntryOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Chck_ShowExpenseEntryOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents PanelMoreFilters As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A HiddenField shows nothing on the page, but its Value round-trips on each postback.
    ''' </summary>
    Protected WithEvents HidenFocus As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' A new DataTable is created for each page instance, so rows loaded into it do not survive to
    ''' the next postback unless they are kept in ViewState, Session or similar.
    ''' </summary>
    Dim _reviewTable As New DataTable
    Dim sortField As String = String.Empty

    ''' <summary>
    ''' Shared makes this one value for the whole application domain. Every request and user reads
    ''' and changes the same flag at once, rather than having one per session.
    ''' </summary>
    Private Shared bToggle As Boolean
    ''' <summary>
    ''' In VB.NET both names take the As String type. Unlike ls_SelectedListAll, they start as
    ''' Nothing rather than as an empty string.
    ''' </summary>
    Dim ls_tempdatefrom, ls_tempdateto As String
    Dim ls_SelectedListAll As String = String.Empty

    ''' <summary>
    ''' Each Double starts at 0 on every new page instance, so these totals build up only within a
    ''' single request.
    ''' </summary>
    Dim sumHrs As Double
    Dim totHrs As Double
    Dim totCostRate As Double
    Dim totBillRate As Double
    Dim totCHargeAmnt As Double
    Dim totCostAmnt As Double
    Dim totwud As Double
    ''' <summary>
    ''' Set explicitly to False, which matches the Boolean default.
    ''' </summary>
    Dim blnFilter As Boolean = False

    ''' <summary>
    ''' ASP.NET creates the page through this public parameterless constructor. Field initializers
    ''' such as the new DataTable and the empty sortField run before its empty body.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
