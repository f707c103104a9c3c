' Declares the server controls and working fields for a page whose form holds client contact,
' payment-term, currency, tax, other and invoice-message inputs. The page also implements the
' marker interface that gives it read and write access to session state. The controls are
' WithEvents fields, so Handles clauses elsewhere in the class can bind to their events. The plain
' Dim fields hold values and tables that last only for the current request.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports CrystalDecisions.ReportSource




Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' ASP.NET assigns each WithEvents field to the markup control with the same ID when the
    ''' control tree is built, so a field is Nothing before then, and renaming one means renaming
    ''' the markup ID too.
    ''' </summary>
    Protected WithEvents title1 As Global.System.Web.UI.HtmlControls.HtmlTitle
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents txtLastName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label40 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtPhone As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label41 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtExt As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label42 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtFax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label56 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMobile As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label13 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label20 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddClientTerm As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label19 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents ddClientCurrency As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label43 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblClientMST As Global.System.Web.UI.WebControls.Label
    Protected WithEvents MainServiceTax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblClientMET As Global.System.Web.UI.WebControls.Label
    Protected WithEvents MainExpenseTax As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkTaxExempted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ChckMstToExcludeSrvctax As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ChckMetToExcludeExpnstax As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label44 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblClientOther3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOther3 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblClientOther4 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOther4 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblClientOther5 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtOther5 As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents Label45 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label57 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMsgOnInvoice As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkEmailInvoice As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkJointInvoice As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents ClientDetails As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Hidden fields send their Value back with each form post, so page script and server code can
    ''' both read and set these four values across postbacks.
    ''' </summary>
    Protected WithEvents txtDecPlaces As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnClientViewFocus As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents paneltoshow As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' A new page object is built for every request, so dt starts as an empty table each time and
    ''' keeps nothing between postbacks unless it is stored elsewhere, such as in session.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' fs_MaxRecords starts at 0, and the string fields below start as Nothing rather than empty
    ''' strings, so code that reads them must allow for Nothing.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    Dim f_strcmbProj As String
    Dim f_strProjCode As String
    Dim f_strProjPhase As String
    Dim f_strProjectManger As String
    Dim f_strCliID As String
    Dim f_strCliCo As String
    Dim f_strCliSt As String
    Dim f_strCliCity As String
    Dim f_strCliState As String
    Dim f_strCliZip As String
    Dim f_strCliMgr As String
    Dim f_strCliCountry As String

    ''' <summary>
    ''' Unlike dt, f_TempDT has no table until one is assigned, so any use needs a Nothing check
    ''' first.
    ''' </summary>
    Dim f_TempDT As DataTable = Nothing

    ''' <summary>
    ''' The constructor does no work, so every field's starting value comes from its declaration,
    ''' and the controls are not yet assigned at this point.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
