' Declares the server-side class for a web page that needs read/write session state, which it gets
' by implementing IRequiresSessionState. It also declares the page's controls, shown in the order
' listed: toolbar actions, filter and column-chooser links, status labels and checkboxes, and
' layout panels. It holds private per-request state: a row counter, a DataTable, four file-path
' strings, a data-table helper object and six string arrays of identifiers. None of the
' declarations shown carry behaviour; the only method is an empty constructor.
Imports System.Data.SqlClient
Imports System.Web.Configuration
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Color
Imports System.Math
Imports System.Net.Mail


Namespace RenneLin
    Partial Public Class InvReview
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "
        ''' <summary>
        ''' As an Integer field it starts at 0 on every request, since a page instance is created
        ''' fresh per request.
        ''' </summary>
        Private fi_Rows As Integer
        ''' <summary>
        ''' Explicitly starts as Nothing, so any code that reads it before assigning a table must
        ''' check for Nothing first.
        ''' </summary>
        Private dtIR As DataTable = Nothing
        ''' <summary>
        ''' These four path fields start as empty strings rather than Nothing, so string members
        ''' such as Length can be called on them before they are assigned.
        ''' </summary>
        Private fs_ProjectInvoiceFile As String = ""
        Private fs_ProjectStatementFile As String = ""
        Private fs_ProjectMIFile As String = ""
        Private fs_JointInvFile As String = ""
        ''' <summary>
        ''' Each toolbar action is a pair, an ImageButton and a LinkButton; WithEvents lets Handles
        ''' clauses bind click handlers to either one.
        ''' </summary>
        Protected WithEvents cmdMemorize As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkMemorize As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdApprove As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkApprove As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
        Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
        Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
        Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
        Protected WithEvents lnkClientFilters As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkProjFilter As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lnkColChooser As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lblInvStatus As System.Web.UI.WebControls.Label
        Protected WithEvents chkShowVoidInvoices As System.Web.UI.WebControls.CheckBox
        Protected WithEvents Label8 As System.Web.UI.WebControls.Label
        Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
        Protected WithEvents pnlStatus As System.Web.UI.WebControls.Panel
        Protected WithEvents Label10 As System.Web.UI.WebControls.Label
        Protected WithEvents chkUseBalance As System.Web.UI.WebControls.CheckBox
        Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
        Protected WithEvents Label3 As System.Web.UI.WebControls.Label
        Protected WithEvents Label4 As System.Web.UI.WebControls.Label
        Protected WithEvents Label5 As System.Web.UI.WebControls.Label
        Protected WithEvents Label7 As System.Web.UI.WebControls.Label
        Protected WithEvents Label6 As System.Web.UI.WebControls.Label
        Protected WithEvents chkDated As System.Web.UI.WebControls.CheckBox
        Protected WithEvents lnkPMFilters As System.Web.UI.WebControls.LinkButton
        Protected WithEvents pnlMore As System.Web.UI.WebControls.Panel
        Protected WithEvents Label1 As System.Web.UI.WebControls.Label
        Protected WithEvents Label2 As System.Web.UI.WebControls.Label
        Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
        Protected WithEvents Label11 As System.Web.UI.WebControls.Label
        Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
        Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
        ''' <summary>
        ''' A Dim at class level is Private, and this reference stays Nothing until it is assigned.
        ''' </summary>
        Dim obj_GetDataTable As AJAXEngine.GetDataTables
        ''' <summary>
        ''' These arrays are declared without a size, so each one is Nothing until it is assigned,
        ''' and reading Length or looping over it before then throws.
        ''' </summary>
        Dim getProjectIds() As String
        Dim getEmplyeeIds() As String
        Dim getClientIds() As String
        Dim getInvNums() As String
        Dim getPGIds() As String
        Dim getCGIds() As String
        'NOTE: The following placeholder declaration is required by the Web Form Designer.
        'Do not delete or move it.
        Private designerPlaceholderDeclaration As System.Object

#End Region

        ''' <summary>
        ''' The empty constructor still runs the base Page constructor implicitly.
        ''' </summary>
        Public Sub New()
        End Sub

    End Class
End Namespace
