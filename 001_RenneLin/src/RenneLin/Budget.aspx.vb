' Declares the server controls and per-request working fields of a budget Web Forms page built on
' OleDb data access. The controls fall into a toolbar of paired image and link buttons, header
' inputs, total text boxes, two data grids, and an edit panel with its own toolbar and item
' inputs. The private fields (a SQL string, command, reader, table, row, column and three running
' totals) are instance state that any method of the class can read or overwrite. ASP.NET creates a
' new page instance for each request, so none of these fields keep their values across postbacks.
Imports System.Data.OleDb
Imports Jayrock.Json
Imports System.Web.Hosting
Imports System.Web

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' HtmlImage has no server click event, so WithEvents here only exposes the ordinary control
    ''' lifecycle events. A click on this image can only be handled in the browser.
    ''' </summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Most commands are declared as an ImageButton and LinkButton pair. Both post back and raise
    ''' Click, but the ImageButton's event argument also carries the click coordinates.
    ''' </summary>
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddAct As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewAct As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddExp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewExp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdEstimate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCreateEst As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDeleteBudget As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDeleteBudget As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdDelete As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Panel visibility is saved in view state, so a panel hidden on one request stays hidden on
    ''' the next postback until code shows it again.
    ''' </summary>
    Protected WithEvents pnlBottom As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdInvoice As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkInvoice As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAssign As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAssign As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblBudgetID As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' SelectedValue is always a string, and it is empty when the list has no items. Numeric or ID
    ''' use needs a conversion that can fail on that empty value.
    ''' </summary>
    Protected WithEvents ddBudgetId As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label11 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCreatedby As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A WebControls.Image raises no click postback. Like the other Image fields, any picking
    ''' action it offers happens on the client.
    ''' </summary>
    Protected WithEvents lstEmp As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Label10 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBudgetDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddSFS As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label12 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddEFS As Global.System.Web.UI.WebControls.DropDownList
    ''' <summary>
    ''' A CheckBox raises CheckedChanged at once only when AutoPostBack is on. Otherwise its new
    ''' state is read only when some other control posts the form.
    ''' </summary>
    Protected WithEvents chkShowVendors As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkApprove As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkbtnshowEst As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ChkApprovedOnly As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' The total boxes hold text. Using them in arithmetic needs parsing, which throws on blank or
    ''' non-numeric input unless the text is checked first.
    ''' </summary>
    Protected WithEvents txtLabTotal As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtExpTotal As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMiscAmt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTotal As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlTotalSummary As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents chkGetRatesFromActivity As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnExpense As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlExpense As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents btnService As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlService As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' A DataGrid shows nothing until DataSource is set and DataBind is called. Its rows come back
    ''' from view state on postback, so rebinding replaces any edits the grid still holds.
    ''' </summary>
    Protected WithEvents gridService As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents GridExpense As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents cmdHelpPnlEdit As Global.System.Web.UI.HtmlControls.HtmlImage
    Protected WithEvents lnkHelpPnlEdit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrintPnlEdit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrintPnlEdit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdUpdate As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkUpdate As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddExpPnlEdit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewExpPnlEdit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgaddActPnlEdit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAddNewActPnlEdit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNewClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNewClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlToolBarNewEdit As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label25 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtEmp As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' Like lstEmp, this Image and the two that follow it can only act in the browser, for example
    ''' to fill the nearby text box.
    ''' </summary>
    Protected WithEvents lnkEmpList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblEC As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtExp As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lnkactList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lnkExpList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents lblAC As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtact As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblHrs As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtHrs As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblUnit As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtUnit As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label14 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddEmpGroupId As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblAGID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddAGID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblXGID As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddXGID As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblCost As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCost As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblCostRate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtCostRate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label17 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDesc As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblRate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtRate As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Lbl1Other1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgCustom1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Lbl1Other2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgCustom2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents Lbl1Other3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents TxtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgCustom3 As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' These three custom-field text boxes and images sit inside one panel, so hiding the panel
    ''' hides all of them together.
    ''' </summary>
    Protected WithEvents PanelCustomFields22 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblTax1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax1 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label24 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtDone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax2 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMU As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMU As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblTax3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtTax3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label6 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtBudget_ItemMemo As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Panel8 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lnkCancel0 As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkShowCustomFields As Global.System.Web.UI.WebControls.LinkButton
    ''' <summary>
    ''' Holds the item-entry controls and has its own toolbar panel. Showing it alongside pnlMain or
    ''' in place of it is purely a matter of setting Visible.
    ''' </summary>
    Protected WithEvents pnlEditPanel As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents imgBudget As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' A HiddenField round-trips its Value to the browser unchanged unless script edits it. Any
    ''' value read back is text that must be parsed before it is used as a digit count.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Every server control above must sit inside this form for its postback data and events to
    ''' reach the page.
    ''' </summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' The command text is held in a shared field, so each method that builds SQL overwrites
    ''' whatever an earlier method left here.
    ''' </summary>
    Dim sSql As String
    ''' <summary>
    ''' Page-level fields are reset on every request. A table loaded here must be reloaded on each
    ''' postback, or kept in session or view state.
    ''' </summary>
    Dim _dataTable As DataTable
    Dim _dataRow As DataRow
    ''' <summary>
    ''' One command field is reused across methods. Its CommandText, Connection and Parameters must
    ''' all be set again before each execution, or earlier settings carry over.
    ''' </summary>
    Dim cmd As OleDbCommand
    ''' <summary>
    ''' An open OleDbDataReader keeps its connection in use until Close is called. A second command
    ''' on the same connection can fail while this reader is still open.
    ''' </summary>
    Dim dreader As OleDbDataReader
    ''' <summary>
    ''' Each of these Double totals starts at 0 on every request. A sum must therefore be built in
    ''' full within the same request that displays it.
    ''' </summary>
    Dim totalExp As Double
    Dim totalLab As Double
    Dim totalMisc As Double
    Dim dc As DataColumn
    ''' <summary>
    ''' Starting at an empty string rather than Nothing lets code call string members such as Length
    ''' on it without first checking for Nothing.
    ''' </summary>
    Dim strLastUpdated As String = ""

    ''' <summary>
    ''' ASP.NET builds the page through this parameterless constructor. Controls are not yet created
    ''' here, so setup belongs in the page lifecycle events instead.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
