Option Strict On
Option Explicit On


Namespace RenneLin
Partial Public Class ReportsNavigator

    '''<summary>
    '''pnlBody1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlBody1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''LinkWorkInHand control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkWorkInHand As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkStaffPerf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkStaffPerf As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkCompany control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkCompany As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkAgingNormal control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkAgingNormal As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkAgingSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkAgingSummary As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkAging control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkAging As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkAgingCredits control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkAgingCredits As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkBilling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkBilling As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkWUD control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkWUD As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkPMBilling control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkPMBilling As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkPayment As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkCashReceiptMonthly control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkCashReceiptMonthly As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkCashReceipt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkCashReceipt As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkPMFull control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkPMFull As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkProject control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkProject As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkWIP control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkWIP As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LinkAllReports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LinkAllReports As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''Panel1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlBodyMain control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlBodyMain As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm
End Class
End Namespace
