Imports System.Globalization
Imports VRMRTTypes
Imports VRMRTExceptions
Imports System.Data.SqlTypes
Imports VRMRTQueries

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Each field is bound to the control with the same ID in the page markup, and WithEvents lets
    ''' handlers attach with Handles clauses. Renaming a field without its markup ID leaves it
    ''' Nothing at run time.
    ''' </summary>
    Protected WithEvents txtMsg As System.Web.UI.WebControls.TextBox
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton 'Web control (image button)
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton 'Web control (link button)
    Protected WithEvents cmdAttachFiles As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkAttachFiles As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton 'Web control (image button)
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton 'Web control (link button)
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkSubmitted As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkMemoOnJournal As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkMatchByName As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkShowMemo As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkSTCMoreOptions As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkMemoOnInvoice As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents chkShowTotals As System.Web.UI.WebControls.CheckBox 'Web control (check box)!
    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton 'Web control (image button)
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton 'Web control (link button)
    Protected WithEvents cmdNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    Protected WithEvents lblViewBy As System.Web.UI.WebControls.Label
    Protected WithEvents lblEmpProj As System.Web.UI.WebControls.Label
    Protected WithEvents lblPeriodIncl As System.Web.UI.WebControls.Label
    Protected WithEvents lnkPreviousDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNextDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Calendar1 As System.Web.UI.WebControls.Calendar
    Protected WithEvents cmdPrevious As System.Web.UI.WebControls.ImageButton 'Web control (image button)
    Protected WithEvents lnkPrevious As System.Web.UI.WebControls.LinkButton 'Web control (link button)
    Protected WithEvents cmdNext As System.Web.UI.WebControls.ImageButton 'Web control (image button)
    Protected WithEvents lnkNext As System.Web.UI.WebControls.LinkButton 'Web control (link button)
    Protected WithEvents cmdRefresh As System.Web.UI.WebControls.ImageButton 'Web control (image button)
    Dim dtNew As New DataTable
    Dim obj_GetDataTable As RenneLin.AJAXEngine.GetDataTables
    ''' <summary>
    ''' Starts False on every request, because page fields are not kept between postbacks.
    ''' </summary>
    Dim IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' These start as empty strings on every request, so any list built here covers only the
    ''' current postback.
    ''' </summary>
    Dim fs_InsertedGUIDArray As String = ""
    Dim fs_deletedGUIDArray As String = ""
    Dim fs_notdeletedGUIDArray As String = ""
    Dim fs_updatedGUIDArray As String = ""
    Dim fs_notupdatedGUIDArray As String = ""
    ''' <summary>
    ''' Starts False on every request, like the other page fields.
    ''' </summary>
    Dim fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' ASP.NET builds the page through this public parameterless constructor, so it must stay
    ''' public and take no arguments.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
