' Checks that the request belongs to the current login session, and on a first visit selects a
' billing tab. If the session ID stored in the session does not match, the page writes an expiry
' message and stops. Otherwise it fills the version and company labels from session values. It
' then maps the tabname query value to a tab link and page, which callJS passes to the client-side
' showBillingPages function.
Imports System.Web.UI
Imports System.IO.File
Imports System.Data.SqlClient
Imports RenneLin

Partial Public Class Billing_Billing
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Expire any Page other than the default page. Add this to all Pages
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            ' Ending the response here means expired sessions never reach the label or tab setup
            ' below.
            Response.End()
        End If

        If Not IsPostBack Then
            lblVersion.Text = Session("ls_Version")
            lblCompany.Text = Session("gs_CoNameLoginInfo")

            ' No tabname means no script is registered; an unlisted value such as "xyz" falls to
            ' Case Else and opens BReview.aspx.
            If Request.Item("tabname") <> "" Then
                Select Case Request.Item("tabname")
                    Case "pnlBS"
                        callJS("lnkBS", "BillingSchedule.aspx")
                    Case "pnlTabIR"
                        callJS("lnkIR", "InvReview.aspx")
                    Case "pnlTabMI"
                        callJS("lnkMI", "ManualInvoice.aspx")
                    Case "pnlTabPayment"
                        callJS("lnkPayment", "../Payments/Payment.aspx")
                    Case "pnlTabClient"
                        callJS("lnkClient", "../Client/Client.aspx")
                    Case "pnlTabProject"
                        callJS("lnkProject", "../Project/Project.aspx")
                    Case "pnlTabReports"
                        callJS("lnkReports", "../ReportsNavigator.aspx")
                    Case "pnlTabSettings"
                        callJS("lnkSettings", "../SettingsNavigator.aspx")
                    Case Else 'pnlTabBR
                        callJS("lnkBR", "BReview.aspx")
                End Select
            End If
        End If
    End Sub
    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim csname1 As String = "SelectTabScript"
        Dim cstype As Type = GetType(Object)
        ' Get a ClientScriptManager reference from the Page class.
        Dim cs As ClientScriptManager = Me.Page.ClientScript
        Dim sTabScript As String = "<script language='javascript'>showBillingPages('" + objID + "','" + url + "');</script>"
        ' Because the type and key are fixed, a repeat registration in the same request is
        ' ignored, so only one tab script reaches the page.
        cs.RegisterStartupScript(cstype, csname1, sTabScript)
    End Sub
End Class
