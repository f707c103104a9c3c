' Builds a reports menu page whose links are relabelled from session values and enabled or
' disabled by session security flags. Page_Load first rejects a request whose stored session ID
' does not match the live one. On the first request it sets link captions and computes the
' "MoreReport" permissions into session through fp_MoreReportSecurity. On every request
' fp_ImplementMainSecurity reads those flags, so the permission step must have run earlier in the
' session. Link clicks either register script that opens the MoreReports window or call
' fp_OpenReport, which prepares a Crystal report and opens the viewer page.
Option Strict Off
Option Explicit On
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI
Namespace RenneLin
Partial Class ReportsNavigator
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    'NOTE: The following procedure is required by the Web Form Designer
    'It can be modified using the Web Form Designer.  
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A mismatch means the session was not set up by this application's login. The expiry
        ' message is written and Response.End stops the request, so no captions or security are
        ' applied.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If


        ' Captions and the MoreReport permissions are computed once. Link text survives postbacks
        ' through view state, and the permissions persist in session.
        If Not Page.IsPostBack Then
            ' Requires "CompanyCustomLabel" in session; a value of "Firm" gives "Firm Reports".
            Me.LinkCompany.Text = Session("CompanyCustomLabel").ToString & " Reports"
            Me.LinkPMBilling.Text = Session("gs_Project_CusLabels_0") & " Manager Billing Analysis"
            Me.LinkWUD.Text = "Write-Up,Write-Down Report by " & Session("gs_Project_CusLabels_0") & "(Summary)"
            Me.LinkProject.Text = Session("gs_Project_CusLabels_0") & " Reports"
            Me.LinkPMFull.Text = Session("gs_Project_CusLabels_0") & " Management Report"
            Me.LinkWIP.Text = Session("gs_Project_CusLabels_0") & " Summary by Activity"

            Call fp_MoreReportSecurity(Session("gs_UserID"))
        End If

        ' Runs on postbacks too, after the MoreReport flags are already in session.
        Call fp_ImplementMainSecurity()
    End Sub

    Private Sub LinkCompany_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkCompany.Click
        ' The script uses window.opener as a marker. The first click opens a sized window named
        ' RptsWindow and sets the marker. Later clicks reuse that named window and refresh it
        ' through history.go().
        Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=925px,height=600px');window.opener='Opener';NWnd.focus()}</script>")
    End Sub
    Private Sub fp_MoreReportSecurity(ByVal UID As String)
        ' Sixteen slots, indices 0 to 15; only the first four are read below.
        Dim Security(15) As Byte
        Dim Ctr As Short
        Dim Sz As Short
        Dim i As Short
        Dim Setting As String

        Try

            ' Everything is allowed by default. If security is off or the user is SUPERVISOR (any
            ' case), these values stay as set. If an exception is thrown, all four are denied.
            Session("AllowToUse_MoreReport") = True
            Session("AllowUpdate_MoreReport") = True
            Session("AllowDelete_MoreReport") = True
            Session("AllowAddNew_MoreReport") = True

            ' Under Option Strict Off the string "1" converts to byte 1, so every slot starts as
            ' allowed.
            For i = 0 To Security.Length() - 1
                Security(i) = "1"
            Next i
            ' And evaluates both sides, so a missing gs_UserID throws even with security off, and
            ' the Catch then denies all four.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then


                Setting = gf_GetSecuritySettings(19, UID, CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), True)
                ' Empty fields become "1" (allowed). Replace handles non-overlapping pairs, so
                ' "|0|||1|" becomes "|0|1||1|" after one pass and "|0|1|1|1|" after the second.
                Setting = Setting.Replace("||", "|1|")
                Setting = Setting.Replace("||", "|1|")
                Setting = Setting.Replace("||", "|1|")

                ' Assumes a trailing pipe as well: Mid drops the first and last characters, so
                ' "|0|1|1|1|" (9 chars) becomes "0|1|1|1".
                If Left(Setting, 1) = "|" Then Setting = Mid(Setting, 2, Setting.Length - 2)

                Ctr = 0
                ' The loop reads every second character, which assumes single-digit fields with
                ' one separator. For "0|1|1|1", Sz is 6 and i takes 0, 2, 4, 6, giving slots 0, 1,
                ' 1, 1.
                Sz = CShort(Len(Trim(Setting)) - 1)
                For i = 0 To Sz Step 2
                    ' Once Ctr passes 15 the index is out of range and the error is swallowed, so
                    ' extra fields are ignored.
                    Try
                        Security(Ctr) = "1"
                    Catch

                    End Try
                    Try
                        ' A non-digit character makes CByte throw; the slot then keeps the 1 set
                        ' just above.
                        Security(Ctr) = CByte(Setting.Substring(i, 1))
                    Catch

                    End Try
                    Ctr = Ctr + 1
                Next


                ' A zero in one of the first four fields revokes that permission; any other value
                ' leaves it granted.
                If Security(0) = 0 Then Session("AllowToUse_MoreReport") = False
                If Security(1) = 0 Then Session("AllowUpdate_MoreReport") = False
                If Security(2) = 0 Then Session("AllowDelete_MoreReport") = False
                If Security(3) = 0 Then Session("AllowAddNew_MoreReport") = False
            End If


        Catch ex As Exception
            Session("AllowToUse_MoreReport") = False
            Session("AllowUpdate_MoreReport") = False
            Session("AllowDelete_MoreReport") = False
            Session("AllowAddNew_MoreReport") = False
        End Try

    End Sub

    Private Sub fp_ImplementMainSecurity()

        ' With security off, every link keeps its designed state.
        If Session("gb_SecurityOn") = False Then
            Exit Sub
        End If

        ' Each report group needs its own category flag, MainSecurity_REPORTS and giAllowRead. Any
        ' one being False disables the whole group. These blocks only disable and never re-enable
        ' a link.
        If Session("giCompanyReports") = False Or Session("MainSecurity_REPORTS") = False Or _
            Session("giAllowRead") = False Then
            Me.LinkCompany.Enabled = False
            Me.LinkStaffPerf.Enabled = False
            Me.LinkWorkInHand.Enabled = False
        End If

        If Session("giAgingReports") = False Or Session("MainSecurity_REPORTS") = False Or _
           Session("giAllowRead") = False Then
            Me.LinkAging.Enabled = False
            Me.LinkAgingSummary.Enabled = False
            Me.LinkAgingNormal.Enabled = False
        End If

        If Session("giBillingReports") = False Or Session("MainSecurity_REPORTS") = False Or _
          Session("giAllowRead") = False Then
            Me.LinkBilling.Enabled = False
            Me.LinkPMBilling.Enabled = False
            Me.LinkWUD.Enabled = False
            Me.LinkAgingCredits.Enabled = False
        End If

        If Session("giProjectReports") = False Or Session("MainSecurity_REPORTS") = False Or _
          Session("giAllowRead") = False Then
            Me.LinkProject.Enabled = False
            Me.LinkPMFull.Enabled = False
            Me.LinkWIP.Enabled = False
        End If

        If Session("giPaymentReports") = False Or Session("MainSecurity_REPORTS") = False Or _
          Session("giAllowRead") = False Then
            Me.LinkPayment.Enabled = False
            Me.LinkCashReceipt.Enabled = False
            Me.LinkCashReceiptMonthly.Enabled = False
        End If


        ' Unlike the groups above, this link is set explicitly both ways. It depends on
        ' AllowToUse_MoreReport, which fp_MoreReportSecurity computed.
        If Session("AllowToUse_MoreReport") = False Or Session("MainSecurity_MOREREPORTS") = False Then
            Me.LinkAllReports.Enabled = False
        Else
            Me.LinkAllReports.Enabled = True
        End If

    End Sub
    Private Sub LinkProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkProject.Click
        ' Same script as the company link, but on the first open the new window is also reloaded.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=925px,height=600px');window.opener='Opener';NWnd.focus();NWnd.location.reload();}</script>")
    End Sub

    Private Sub LinkAging_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkAging.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=925px,height=600px');window.opener='Opener';NWnd.focus();NWnd.location.reload();}</script>")
    End Sub

    Private Sub LinkBilling_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkBilling.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=925px,height=600px');window.opener='Opener';NWnd.focus();NWnd.location.reload();}</script>")
    End Sub

    Private Sub LinkPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkPayment.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=925px,height=600px');window.opener='Opener';NWnd.focus();NWnd.location.reload();}</script>")
    End Sub

    Private Sub LinkAllReports_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkAllReports.Click
        ' Identical to the other MoreReports launchers except for the wider first-open width of
        ' 1101px.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWebIRpts", "<script language=Javascript>if( window.opener=='Opener'){ var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1');NWnd.history.go();NWnd.focus();} else { var NWnd=window.open('WebiReports/MoreReports.aspx','RptsWindow','toolbar=0,scrollbars=1,resizable=1,status=1,width=1101px,height=600px');window.opener='Opener';NWnd.focus();NWnd.location.reload();}</script>")
    End Sub

    Private Sub LinkStaffPerf_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkStaffPerf.Click

        ' Paths are relative to the Reports folder beneath this page's directory.
        fp_OpenReport("Company\Staff Performance Report(dd).rpt")

    End Sub

    Private Sub LinkWorkInHand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkWorkInHand.Click

        fp_OpenReport("Billing\Work In Hand(dd).rpt")

    End Sub


    Private Sub LinkAgingSummary_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkAgingSummary.Click

        fp_OpenReport("Aging\Aging Report(Summary)(dd).rpt")

    End Sub

    Private Sub LinkAgingNormal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkAgingNormal.Click

        fp_OpenReport("Aging\Aging Report.rpt")

    End Sub

    Private Sub LinkPMBilling_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkPMBilling.Click

        fp_OpenReport("Project\Project Manager Billing Analysis.rpt")

    End Sub

    Private Sub LinkAgingCredits_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkAgingCredits.Click

        fp_OpenReport("Aging\Aging Summary with Credits.rpt")

    End Sub

    Private Sub LinkWUD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkWUD.Click

        fp_OpenReport("Billing\WriteUpWriteDown by Project (Summary).rpt")

    End Sub

    Private Sub LinkPMFull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkPMFull.Click

        fp_OpenReport("Project\Project Management(active).rpt")

    End Sub

    Private Sub LinkWIP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkWIP.Click

        fp_OpenReport("Billing\Work In Progress(dd).rpt")

    End Sub

    Private Sub LinkCashReceipt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkCashReceipt.Click

        fp_OpenReport("Payment\Cash Receipt Journal.rpt")

    End Sub

    Private Sub LinkCashReceiptMonthly_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkCashReceiptMonthly.Click

        fp_OpenReport("Payment\Cash Receipt Journal by Client.rpt")

    End Sub

    ''' <summary>
    ''' Hands the report to mdlReports.gp_PrintReportNET. If that returns a message, the message is
    ''' shown as an alert. Otherwise a script opens Report_View.aspx in a window named after the
    ''' report. An empty pFilterString leaves the selection formula empty.
    ''' </summary>
    Public Sub fp_OpenReport(ByVal ReportName As String, Optional ByVal pFilterString As String = "")
        Dim sWC As String = ""
        Dim bPrompt As Boolean = True
        Dim sReportLocation As String = Me.Server.MapPath("Reports\" & ReportName)
        Dim sReportTitle As String
        Dim sWebPage As String

        If pFilterString <> "" Then
            sWC = pFilterString
        End If

        ' Takes the text between the last backslash and the first dot. It assumes the only dot is
        ' the extension after the last backslash. "Aging\Aging Report(Summary)(dd).rpt" gives
        ' Substring(6, 31 - 5 - 1 = 25), which is "Aging Report(Summary)(dd)".
        sReportTitle = ReportName.Substring(ReportName.LastIndexOf("\") + 1, ReportName.IndexOf(".") - ReportName.LastIndexOf("\") - 1)
        ' After these replacements the example becomes "AgingReportSummarydd". It serves as the
        ' target window name, so each report gets its own window and repeat clicks reuse it.
        sReportTitle = sReportTitle.Replace(" ", "")   'Remove spaces from name
        sReportTitle = sReportTitle.Replace("(", "")   'Remove brackets from name
        sReportTitle = sReportTitle.Replace(")", "")   'Remove brackets from name


        ' One-element arrays with no values are passed, so no formula field is set by name.
        Dim sFormulaFields(0) As String
        Dim sFormulaValues(0) As String
        Dim sPrinter As String = ""
        Dim IRC As Short = 0 'Number of copies.
        Dim sRptSource As String = "PV"

        sWebPage = "WebiReports/Report_View.aspx"

        ' A non-empty return is treated as a failure message; an empty string means the report is
        ' ready.
        Dim sRetMess As String = mdlReports.gp_PrintReportNET(sRptSource, sReportLocation, sWC, IRC, sFormulaFields, sFormulaValues, sPrinter, bPrompt)

        If sRetMess <> "" Then
            ' JavaScriptStringEncode escapes quotes and line breaks, so the message cannot end the
            ' alert's string literal early.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportsNavigator), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(sRetMess) & "' ); </script>")
            Exit Sub
        End If
        ' The viewer URL carries no report name. The window name is the title built above, so
        ' opening the same report twice targets the same window.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ReportsNavigator), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & sWebPage & "','" & sReportTitle & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")

    End Sub

End Class
End Namespace
