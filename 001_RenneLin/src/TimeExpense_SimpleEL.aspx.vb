' Declares one part of a partial ASP.NET page class that asks for read and write access to session
' state. It holds the page's server control fields and a set of working fields: a DataTable, two
' Boolean flags and six strings that start empty. ASP.NET builds a new page instance for each
' request, so none of these fields keep their values from one request to the next.
Imports System.Data
Imports System
Imports System.Data.SqlTypes
Imports WSControls
Imports WSWebFunctions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Globalization
Imports System.Web
Imports System.Web.SessionState
Imports RenneLin.AJAXEngine


Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' WithEvents lets methods in other parts of this partial class handle these controls' events
    ''' through Handles clauses instead of wiring handlers by hand.
    ''' </summary>
    Protected WithEvents txtMsg As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdAttachFiles As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkSubmitted As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowMemo As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkSELShowMore As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkShowTotals As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents cmdSubmit As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTB As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lstcmbEmp1 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents LnkEmpProjFilters As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblPeriodIncl As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkPreviousDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents Calendar1 As Global.System.Web.UI.WebControls.Calendar
    Protected WithEvents optAmount As Global.System.Web.UI.WebControls.RadioButton

    ''' <summary>
    ''' A fresh DataTable with no columns or rows is created for every page instance.
    ''' </summary>
    Dim dtNew As DataTable = New DataTable

    ''' <summary>
    ''' Starts False on each request and stays False unless other code in the class sets it.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False

    ''' <summary>
    ''' All six of these strings begin as empty strings on every page instance.
    ''' </summary>
    Dim fs_InsertedGUIDArray As String = ""
    Dim fs_deletedGUIDArray As String = ""
    Dim fs_notdeletedGUIDArray As String = ""
    Dim fs_updatedGUIDArray As String = ""
    Dim fs_notupdatedGUIDArray As String = ""
    Dim fs_MissingCostGUIDArray As String = ""

    ''' <summary>
    ''' Defaults to False for each page instance.
    ''' </summary>
    Dim fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' The constructor does no work of its own, but Visual Basic still calls the Page base
    ''' constructor before it returns.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
