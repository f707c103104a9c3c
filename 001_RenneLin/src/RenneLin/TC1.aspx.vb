' Declares the server controls and per-request working state of a partial ASP.NET page class.
' Implementing IRequiresSessionState gives the page read-write access to session state. ASP.NET
' assigns the controls declared WithEvents to the markup elements with matching IDs when it builds
' the page. The DataTables and flags are plain instance fields, so they start from their
' initialisers on every request.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Web
Imports System.Web.Configuration
Imports System.Web.mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft.Web.UI.WebControls
Imports Jayrock.Json
Imports System.Web.Services

Imports System.Security.AccessControl
Imports RenneLin.AJAXEngine


Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' This field is typed Object and starts as Nothing, so any reader must handle Nothing until
    ''' something assigns it. As an instance field it resets on each request.
    ''' </summary>
    Private _RequestingControl As Object = Nothing
    ''' <summary>
    ''' Each toolbar action is declared as an ImageButton and LinkButton pair. WithEvents lets
    ''' handler methods attach to either control through Handles clauses.
    ''' </summary>
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdFind As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkFind As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdate As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton



    Protected WithEvents lblOther2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtOther2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblOther3 As System.Web.UI.WebControls.Label
    Protected WithEvents txtOther3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkFlag1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lstcmbEmp2 As System.Web.UI.WebControls.Image
    Protected WithEvents lstActivity As System.Web.UI.WebControls.Image
    Protected WithEvents imgVB As System.Web.UI.WebControls.Image
    Protected WithEvents chkMemoOnInvoice As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkMemoOnJournal As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblTEOther1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEOther1 As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' These panels are server controls, so their visibility and contents are set per request and
    ''' carried between postbacks through view state.
    ''' </summary>
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents pnlEdit As System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents cmbViewBy As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents LnkEmpProjFilters As System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtEmpProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
    Protected WithEvents pnlViewBy As System.Web.UI.WebControls.Panel
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblCompany As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEID As System.Web.UI.WebControls.TextBox
    Protected WithEvents ImgCover As System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Hidden fields hold string values that the browser posts back with the form. Unlike the
    ''' instance fields below, they survive between requests, but any numeric use of them needs
    ''' parsing first.
    ''' </summary>
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents imgCloseShowTotalPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblBillablePercentage As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotHrs As System.Web.UI.WebControls.Label
    Protected WithEvents pnlTotal As System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Each page instance gets a fresh, empty DataTable with no columns, and ASP.NET builds a new
    ''' page instance per request. Rows added here are therefore lost after the response unless they
    ''' are stored elsewhere.
    ''' </summary>
    Dim _timeEntryTable As New DataTable
    ''' <summary>
    ''' These Short flags start at 0, and nothing in their declarations limits them to 0 or 1.
    ''' </summary>
    Dim _overtimeFlag As Short = 0
    Dim fi_isComp As Short = 0

    ''' <summary>
    ''' Each of these lookup tables also begins empty on every request, with the same lifetime as
    ''' the table above.
    ''' </summary>
    Dim dt_Emp As New DataTable
    Dim dt_Proj As New DataTable
    Dim dt_Activity As New DataTable
    Dim dt_Vendor As New DataTable
    Dim dt_Emp_Ven As New DataTable

    ''' <summary>
    ''' This field is declared without New, so it stays Nothing until assigned. Calling one of its
    ''' members before then raises a NullReferenceException.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables
    ''' <summary>
    ''' This switch starts False on every request and does not persist across postbacks.
    ''' </summary>
    Private IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False


    ''' <summary>
    ''' Both switches start False per request, so anything that sets them must do so again on each
    ''' postback.
    ''' </summary>
    Dim fb_EvaluateTEBillableOnly As Boolean = False
    Dim fb_ApplyToBHoursOnly As Boolean = False

End Class
End Namespace
