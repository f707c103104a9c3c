Option Strict On
Option Explicit On


Namespace RenneLin
Partial Public Class wbFrmLogin

    '''<summary>
    '''Hyperlink1 control.
    '''</summary>
    Protected WithEvents Hyperlink1 As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lblVersion control.
    '''</summary>
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCompany control.
    '''</summary>
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtMessage control.
    '''</summary>
    Protected WithEvents txtMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Label3 control.
    '''</summary>
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Panel2 control.
    '''</summary>
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblID control.
    '''</summary>
    Protected WithEvents lblID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtID control.
    '''</summary>
    Protected WithEvents txtID As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblPwd control.
    '''</summary>
    Protected WithEvents lblPwd As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPW control.
    '''</summary>
    Protected WithEvents txtPW As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''cmdOK control.
    '''</summary>
    Protected WithEvents cmdOK As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lnkHelp control.
    '''</summary>
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkStartUpOptions control.
    '''</summary>
    Protected WithEvents lnkStartUpOptions As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''pnlLogin control.
    '''</summary>
    Protected WithEvents pnlLogin As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblStatus control.
    '''</summary>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkDisclaimer control.
    '''</summary>
    Protected WithEvents chkDisclaimer As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtDisclaimer control.
    '''</summary>
    Protected WithEvents txtDisclaimer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlDisclaimer control.
    '''</summary>
    Protected WithEvents pnlDisclaimer As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblEvalMsg control.
    '''</summary>
    Protected WithEvents lblEvalMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lnkReadyToBuy control.
    '''</summary>
    Protected WithEvents lnkReadyToBuy As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''lnkLicense control.
    '''</summary>
    Protected WithEvents lnkLicense As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''pnlEvalAlert control.
    '''</summary>
    Protected WithEvents pnlEvalAlert As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Form1 control.
    '''</summary>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Gets the strongly typed profile object.
    '''</summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''Gets the strongly typed application instance.
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
End Class
End Namespace
