Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''cmdHelp control.
    '''</summary>
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdTD control.
    '''</summary>
    Protected WithEvents cmdTD As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkTD control.
    '''</summary>
    Protected WithEvents lnkTD As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdCancel control.
    '''</summary>
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkCancel control.
    '''</summary>
    Protected WithEvents lnkCancel As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdSave control.
    '''</summary>
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkSave control.
    '''</summary>
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdNew control.
    '''</summary>
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkNew control.
    '''</summary>
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdClose control.
    '''</summary>
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lblVendorID control.
    '''</summary>
    Protected WithEvents lblVendorID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDate control.
    '''</summary>
    Protected WithEvents lblDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddday control.
    '''</summary>
    Protected WithEvents ddday As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddMonth control.
    '''</summary>
    Protected WithEvents ddMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddYear control.
    '''</summary>
    Protected WithEvents ddYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''lblMemo control.
    '''</summary>
    Protected WithEvents lblMemo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblBillNo control.
    '''</summary>
    Protected WithEvents lblBillNo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ImgCalendar control.
    '''</summary>
    Protected WithEvents ImgCalendar As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''lblDueDate control.
    '''</summary>
    Protected WithEvents lblDueDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddDueDay control.
    '''</summary>
    Protected WithEvents ddDueDay As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddDuemonth control.
    '''</summary>
    Protected WithEvents ddDuemonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''ddDueYear control.
    '''</summary>
    Protected WithEvents ddDueYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Img1 control.
    '''</summary>
    Protected WithEvents Img1 As Global.System.Web.UI.HtmlControls.HtmlImage

    '''<summary>
    '''FilterEmpVen control.
    '''</summary>
    Protected WithEvents FilterEmpVen As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''imgListVendorID control.
    '''</summary>
    Protected WithEvents imgListVendorID As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''imgBillNo control.
    '''</summary>
    Protected WithEvents imgBillNo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblReference control.
    '''</summary>
    Protected WithEvents lblReference As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkAttachFiles control.
    '''</summary>
    Protected WithEvents lnkAttachFiles As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''chkFilters control.
    '''</summary>
    Protected WithEvents chkFilters As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblTextDesc control.
    '''</summary>
    Protected WithEvents lblTextDesc As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cmdPnlOk control.
    '''</summary>
    Protected WithEvents cmdPnlOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Button1 control.
    '''</summary>
    Protected WithEvents Button1 As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblItem control.
    '''</summary>
    Protected WithEvents lblItem As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblRate control.
    '''</summary>
    Protected WithEvents lblRate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUnits control.
    '''</summary>
    Protected WithEvents lblUnits As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Lblproject control.
    '''</summary>
    Protected WithEvents Lblproject As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''imgListPro control.
    '''</summary>
    Protected WithEvents imgListPro As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ImgListActivity control.
    '''</summary>
    Protected WithEvents ImgListActivity As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''lblAmount control.
    '''</summary>
    Protected WithEvents lblAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDescription control.
    '''</summary>
    Protected WithEvents lblDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label1 control.
    '''</summary>
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''FilterAct control.
    '''</summary>
    Protected WithEvents FilterAct As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''FilterExp control.
    '''</summary>
    Protected WithEvents FilterExp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''FilterProject control.
    '''</summary>
    Protected WithEvents FilterProject As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Panel2 control.
    '''</summary>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblTitle control.
    '''</summary>
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel4 control.
    '''</summary>
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''cmdPORecvHelp control.
    '''</summary>
    Protected WithEvents cmdPORecvHelp As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkPORecvHelp control.
    '''</summary>
    Protected WithEvents lnkPORecvHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPORecvPrint control.
    '''</summary>
    Protected WithEvents lnkPORecvPrint As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdPORecvPrint control.
    '''</summary>
    Protected WithEvents cmdPORecvPrint As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkPORecvClose control.
    '''</summary>
    Protected WithEvents lnkPORecvClose As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''cmdPORecvClose control.
    '''</summary>
    Protected WithEvents cmdPORecvClose As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''cmdOk control.
    '''</summary>
    Protected WithEvents cmdOk As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkOk control.
    '''</summary>
    Protected WithEvents lnkOk As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''HiddenFieldUnReceivedPOs control.
    '''</summary>
    Protected WithEvents HiddenFieldUnReceivedPOs As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Panel5 control.
    '''</summary>
    Protected WithEvents Panel5 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''gridPORecv control.
    '''</summary>
    Protected WithEvents gridPORecv As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlPODetails control.
    '''</summary>
    Protected WithEvents pnlPODetails As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel7 control.
    '''</summary>
    Protected WithEvents Panel7 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnHelpTE control.
    '''</summary>
    Protected WithEvents btnHelpTE As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkHelpTE control.
    '''</summary>
    Protected WithEvents lnkHelpTE As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkPrintTE control.
    '''</summary>
    Protected WithEvents lnkPrintTE As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnPrintTE control.
    '''</summary>
    Protected WithEvents btnPrintTE As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkCloseTE control.
    '''</summary>
    Protected WithEvents lnkCloseTE As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''btnCloseTE control.
    '''</summary>
    Protected WithEvents btnCloseTE As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''btnOkTE control.
    '''</summary>
    Protected WithEvents btnOkTE As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lnkOkTE control.
    '''</summary>
    Protected WithEvents lnkOkTE As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''HiddenFieldUnbilledTE control.
    '''</summary>
    Protected WithEvents HiddenFieldUnbilledTE As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''Panel8 control.
    '''</summary>
    Protected WithEvents Panel8 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''grdFrmTE control.
    '''</summary>
    Protected WithEvents grdFrmTE As Global.System.Web.UI.WebControls.DataGrid

    '''<summary>
    '''pnlfrmTE control.
    '''</summary>
    Protected WithEvents pnlfrmTE As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''BtnOkPnlMsgOnbilled control.
    '''</summary>
    Protected WithEvents BtnOkPnlMsgOnbilled As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''BtnCancelPnlMsgOnbilled control.
    '''</summary>
    Protected WithEvents BtnCancelPnlMsgOnbilled As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''HiddenField1 control.
    '''</summary>
    Protected WithEvents HiddenField1 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''HiddenField2 control.
    '''</summary>
    Protected WithEvents HiddenField2 As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''cmdAlertOk control.
    '''</summary>
    Protected WithEvents cmdAlertOk As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''cmdAlertCancel control.
    '''</summary>
    Protected WithEvents cmdAlertCancel As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' These fields are private because Dim is used at class level, and they belong to one page
    ''' instance. ASP.NET Web Forms creates a new instance for every request, postbacks included, so
    ''' nothing stored here survives to the next request unless it is put back explicitly. Making
    ''' them Shared would expose one user's values to every request that runs on the same
    ''' application.
    ''' </summary>
    Dim VendorGuid As Guid
    ''' <summary>
    ''' The bill date is held as text, not as a Date. Anything that compares or orders it must
    ''' convert it first, or the comparison will be between strings.
    ''' </summary>
    Dim ls_VBdate As String
    ''' <summary>
    ''' The due date is held as text like ls_VBdate. Any rule that relates the two dates needs both
    ''' values converted to Date before comparing them.
    ''' </summary>
    Dim ls_VBduedate As String
    ''' <summary>
    ''' IsClosed is a String while blnIsClosed is a Boolean. Nothing in this class ties the two
    ''' together, so changing one does not change the other.
    ''' </summary>
    Dim IsClosed As String
    ''' <summary>
    ''' A Boolean field starts as False, so this reads as not closed until code in the current
    ''' request sets it.
    ''' </summary>
    Dim blnIsClosed As Boolean
    ''' <summary>
    ''' Like the other string fields, this is Nothing until it is assigned. Calling a string method
    ''' on it before then throws a NullReferenceException.
    ''' </summary>
    Dim fs_VBInvNumFull As String

    ''' <summary>
    ''' The page class ASP.NET generates from the markup derives from this class and calls this
    ''' parameterless constructor. Removing it, or adding a constructor with parameters and no
    ''' parameterless one, breaks that generated class. The WithEvents control fields are still
    ''' Nothing when this runs, because they are assigned later while the control tree is built, so
    ''' no control or request work belongs here.
    ''' </summary>
    Public Sub New()
    End Sub

End Class
End Namespace
