Option Strict On
Option Explicit On


Partial Class Billing_Billing

    '''<summary>
    '''lblCompany control.
    '''</summary>
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUser control.
    '''</summary>
    Protected WithEvents lblUser As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblVersion control.
    '''</summary>
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlHdrTop control.
    '''</summary>
    Protected WithEvents pnlHdrTop As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnliFrame control.
    '''</summary>
    Protected WithEvents pnliFrame As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlMain control.
    '''</summary>
    Protected WithEvents pnlMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Billing control.
    '''</summary>
    Protected WithEvents Billing As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
