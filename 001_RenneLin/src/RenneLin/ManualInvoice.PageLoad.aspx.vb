Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace RenneLin
	Partial Public Class ManualInvoice
		Inherits System.Web.UI.Page
		Implements System.Web.SessionState.IRequiresSessionState

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A request whose Session("ID") differs from this SessionID gets the expiry message, and
        ' Response.End stops it there, so none of the setup below runs.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            'The batch of time and expense entries this session locks for the invoice
            If Session("ManInv_SessionGUID") Is Nothing Then Session("ManInv_SessionGUID") = System.Guid.NewGuid()
            fp_GetBRSecurity(Session("gs_UserID").ToString)
            fp_CreateDataStructure()
            fp_MICustomLabels()
            'Back from the time or expense details the invoice in work is restored
            If Session("ReturnURL") = "ManualInvoice.aspx" Then
                fp_getLastSettings()
                Session("ReturnURL") = ""
            Else
                fp_NewMInvoice()
            End If
            fp_GetLastUserInfo()
            ' A BudgetID in the request selects that budget and builds the invoice from it after
            ' the new or restored invoice is in place.
            If Request("BudgetID") & "" <> "" Then
                ddBudget.SelectedValue = Request("BudgetID")
                fp_CreateInvFromBudget(Request("BudgetID"))
            End If
        ElseIf Request.Form("__EVENTTARGET") & "" Like "calTotalAmt_*" Then
            fp_RecalcAmountDue(Request.Form("__EVENTTARGET"))
        End If
        ' Security runs on every request, after any of the loading above, so it has the last say
        ' on control states.
        fp_ImplementSecurity()
    End Sub
    End Class
End Namespace
