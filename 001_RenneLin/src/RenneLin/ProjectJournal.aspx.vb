' Declares an ASP.NET Web Forms page that holds a reference to each of its server controls: a
' toolbar of paired buttons, journal filters (view by, project ID, period, from/to dates), a
' project list grid, a journal grid and a panel for entering a new journal note. Implementing
' IRequiresSessionState gives the page read-write session state during its requests. Instance
' fields hold per-request working data, a journal DataTable, a sort field and two date strings,
' and start fresh with every page instance. The Shared Boolean flags have one copy per application
' domain, so a value set during one request is seen by later requests from any session.
Namespace RenneLin
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' With WithEvents, methods declared with Handles clauses bind to these controls' events, and
    ''' ASP.NET assigns each field the control whose ID matches the field name.
    ''' </summary>
    Protected WithEvents title1 As Global.System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    ''' <summary>
    ''' A HiddenField's Value posts back with the form, so client script and server code can
    ''' exchange a value across postbacks without showing it.
    ''' </summary>
    Protected WithEvents HiddenMultiProjectCountField As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Each toolbar action is declared as a cmd ImageButton with a matching lnk LinkButton, and
    ''' both raise their own Click event.
    ''' </summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdLinkFile As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkLinkFile As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAddJournalCategory As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddJournalCategory As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdRefresh As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkRefresh As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddRows As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddViewBy As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblProjectID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectID As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Declared as an Image, not a list control, despite its lst prefix.
    ''' </summary>
    Protected WithEvents lstProjID As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkShowChildProjectNotes As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblPeriod As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddPeriod As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents chkActiveJournals As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblFrom As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The from date is split into separate month, day and year dropdowns, in that order, and the
    ''' to date below uses the same layout.
    ''' </summary>
    Protected WithEvents ddFromMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddFromYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblTo As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddToMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddToYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents pnlFromTo As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents PnlProjCtlFilters As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Image1 As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents txtMultiProjectIDS As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents gridProjectList As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents PanListProject As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents PanList As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lstReporttypes As Global.System.Web.UI.WebControls.ListBox
    Protected WithEvents txtJournalNotes As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblJournalNotes As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkEditJournalActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents grdProjectJournal As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents pnlProjJournal1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdNewJournalHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNewJournalHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNewLinkFile As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNewLinkFile As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNewJournalSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNewJournalSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNewJournalClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNewJournalClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblDate As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' In the new-journal panel the date dropdowns run day, month, year, unlike the month-first
    ''' filter dropdowns.
    ''' </summary>
    Protected WithEvents cmbDay As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbMonth As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbYear As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblType As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtProjID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblEmployee As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Declared as a Label despite its txt prefix, so it only displays text and takes no user
    ''' input.
    ''' </summary>
    Protected WithEvents txtEmployee As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNewJournalNote As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblJournalNote As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkNewJournalActive As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents ddJournalType As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' Declared as an Image, like lstProjID, rather than a list control.
    ''' </summary>
    Protected WithEvents lstNewProjID As Global.System.Web.UI.WebControls.Image
    Protected WithEvents panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlNewProjJoornal As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Created empty with each page instance, and a new instance serves each request, so it holds
    ''' no rows from earlier requests.
    ''' </summary>
    Dim _journalTable As DataTable = New DataTable
    ''' <summary>
    ''' An Integer field that starts at 0 until assigned.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' Starts as an empty string rather than Nothing, so string operations on it do not fail before
    ''' a sort column is chosen.
    ''' </summary>
    Dim sortField As String = String.Empty
    ''' <summary>
    ''' Shared, so this flag is one value for every request and user in the application domain, not
    ''' per page.
    ''' </summary>
    Private Shared bToggle As Boolean
    Private Shared fb_isNew As Boolean
    Private Shared fb_isNewUpdate As Boolean
    ''' <summary>
    ''' Both date strings start as Nothing until assigned.
    ''' </summary>
    Dim ls_tempdatefrom As String
    Dim ls_tempdateto As String

    ''' <summary>
    ''' ASP.NET builds the page through this parameterless constructor, and field initializers such
    ''' as the DataTable above run before its empty body.
    ''' </summary>
    Public Sub New()
    End Sub
End Class
End Namespace
