' Runs the login page. On first display it reads version, mode and database settings from an INI
' file in a Setting folder one level above this page, and stores them in session. On a login click
' it runs licence, web-user and password checks, then loads the user's permissions and redirects
' to the navigator page. Almost all state passes through Session, so values set on first load are
' in place when the click runs. Time-card and expense-log permissions are parsed from
' pipe-separated digit strings into byte arrays that start fully allowed, then copied into session
' flags.
Imports ControlHoursChecker

Partial Public Class Mobile_Default
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs on every request. The settings path is rebuilt and stored each time, but everything
    ''' else happens only on the first display of the page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' MapPath("../") resolves the folder above this page, so the INI file sits in a Setting
        ' folder beside this page's folder.
        Dim gs_SettingPath As String = Server.MapPath("../") & "Setting\BQWEBIS2010.ini"
        Session("gs_SettingPath") = gs_SettingPath

        If IsPostBack = False Then

            ' A request with Action=Logout ends the session and redirects back to this page, so a
            ' fresh load follows.
            If Request("Action") = "Logout" Then
                fp_logout()
            End If

            ' The executing assembly's file version is preferred. The INI AppVer value is used
            ' only when that version is missing, empty or 0.0.0.0.
            Dim ls_Version As String = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion

            If ls_Version Is Nothing Or ls_Version = "" Or ls_Version = "0.0.0.0" Then
                ls_Version = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", Session("gs_SettingPath"))
            End If

            ls_Version = "Version: " & ls_Version

            Session("ls_Version") = ls_Version
            Session("BQAppMode") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "BQAPPMODE", Session("gs_SettingPath"))

            Dim ls_AppPath As String = Request.Url.OriginalString.Substring(0, Request.Url.OriginalString.LastIndexOf("/"))
            Dim ls_StartUpOptionsPageUrl, ls_StartUpOptionsQueryParam, ls_StartUpOptionsUrl As String

            ls_StartUpOptionsPageUrl = ls_AppPath & "/default.aspx"
            ' ReturnPath carries this page's physical folder with backslashes turned into forward
            ' slashes, e.g. C:\web\Mobile becomes C:/web/Mobile.
            ls_StartUpOptionsQueryParam = "ReturnURL=" & ls_StartUpOptionsPageUrl & "&ReturnPath=" & Server.MapPath(".").Replace("\", "/")
            ls_StartUpOptionsUrl = ls_AppPath & "/Admin/frmStartupOptions.aspx?" & ls_StartUpOptionsQueryParam

            Session("strAdminPage") = ls_StartUpOptionsUrl

            If Session("BQAppMode") IsNot Nothing Then
                If Session("BQAppMode") = "" Or CStr(Session("BQAppMode")).ToUpper.Contains("NEW") Then

                End If
            End If

            ' Provider, database name and initial catalog all come from the APPSETTINGS section.
            ' The provider value (JET or SQL) decides which of the two name settings the checks
            ' below look at.
            Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", CStr(HttpContext.Current.Session("gs_SettingPath")))

            Session("DBName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", CStr(HttpContext.Current.Session("gs_SettingPath")))
            Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", CStr(HttpContext.Current.Session("gs_SettingPath")))
            If Session("DBName") = "" And Session("gs_DataProvider") = "JET" Then

            End If

            If Session("gs_InitialCatalog") = "" And Session("gs_DataProvider") = "SQL" Then

            End If

            ' Run last, after the settings path and provider values are already in session.
            ControlHoursChecker.gp_SetCultureSessions()
            ControlHoursChecker.gs_InitializeGlobilization()
        End If

    End Sub

    ''' <summary>
    ''' Validates the input, then runs the licence, web-user and password checks. On success it
    ''' loads permissions and redirects. Otherwise it leaves a status message and closes the session
    ''' connection.
    ''' </summary>
    Protected Sub bn_login_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bn_login.Click
        lblStatus.Visible = True

        lblStatus.Text = ""

        ' Blank or whitespace-only IDs and the SUPERVISOR account (in any case) are refused before
        ' anything else is done.
        If Txt_Userid.Text.Trim = "" Then
            lblStatus.Text = "Status: Please enter a valid User ID."

        ElseIf Txt_Userid.Text.Trim.ToUpper = "SUPERVISOR" Then
            lblStatus.Text = "Status: Supervisor is not allowed to login. Enter a valid Wed Suite User ID."

        Else
            Session("gs_ClientIPAddress") = Request.UserHostName
            gp_cnGlobal(True)
            Session("ID") = Session.SessionID
            ' Security starts off for each login. The per-module security loads below run only if
            ' gb_SecurityOn is True after gp_SetSecuritySessionVariables.
            Session("gb_SecurityOn") = False

            ' Passed into the licence and user checks. Whatever text these hold afterwards is the
            ' fallback status message.
            Dim ls_CompanyName = ""
            Dim ls_VersionHistory = ""
            ' AndAlso short-circuits, so the web-user check runs only for a licensed copy and the
            ' password check only after that passes. The ID and password are trimmed first.
            If gf_IsLicencedCopy(ls_CompanyName, ls_VersionHistory) AndAlso gf_IsWebUser(Txt_Userid.Text.Trim, ls_VersionHistory) AndAlso gf_IsValidBQPassword(Txt_Userid.Text.Trim, Txt_Passcode.Text.Trim, ls_VersionHistory) Then

                gp_SetSecuritySessionVariables()

                If Session("gb_SecurityOn") = True Then
                    gp_GetMainSecurity(Session("gs_UserID").ToString)
                    gp_GetStandardReportsSecurity(Session("gs_UserID").ToString)
                    gp_getOtherUserSecurity(Session("gs_UserID").ToString)
                    gf_GetSystemSettingUserSecurity(Session("gs_UserID").ToString)
                End If

                ' Settings, decimal format, custom labels and custom activities load whether or
                ' not security is on.
                gp_GetWebiSettings()
                gp_SetDecFormat()
                gp_GetCustomLabels()
                gp_GetCustomActivities()


                ' Login proceeds when the LOGON entry succeeds or the session is in evaluation
                ' mode. Or evaluates both sides, so the LOGON entry is attempted in either case.
                If gf_UserLog(Session("gs_UserID"), "LOGON") = True Or Session("InEvalMode") = True Then
                    Try
                        ' An error while writing the event log is swallowed, so it cannot stop the
                        ' login.
                        Call WriteToEventLogFile(Session("gs_UserID").ToString, "Login", "Logged In", Trim(Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString & ")")
                    Catch ex As Exception
                    End Try

                    'Security of Time & Expense
                    fp_GetTimeCardUserSecurity(Session("gs_UserID"))
                    ' If expense-log access is denied under security, this call writes a message
                    ' and ends the response before the redirect.
                    fp_GetExpenseLogUserSecurity(Session("gs_UserID"))

                    ' Redirect with True ends the response, so the status and close code below
                    ' runs only for attempts that did not redirect.
                    Response.Redirect("mNavigator.aspx", True)
                Else
                    ' Session gsMessage is shown as the reason, and the stored credentials are
                    ' blanked so no user is left in session.
                    lblStatus.Text = Session("gsMessage")
                    Session("gs_UserID") = ""
                    Session("gs_UserPassword") = ""
                End If

            End If

            lblStatus.Visible = True
            ' A message set above is kept. Otherwise the company name wins, otherwise the version
            ' history text.
            If lblStatus.Text <> "" Then
            ElseIf ls_CompanyName <> "" Then
                lblStatus.Text = ls_CompanyName
            Else
                lblStatus.Text = ls_VersionHistory
            End If

            Try
                ' The session connection is closed after every attempt that reaches this point.
                ' Any error, including a missing connection, is ignored.
                Session("cnGlobal").Close()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' On Error Resume Next lets each later step run even if an earlier one fails, so clearing the
    ''' session and the redirect are still attempted.
    ''' </summary>
    Private Sub fp_logout()
        On Error Resume Next
        gf_UserLog(Session("gs_UserID"), "LOGOFF")
        Dim objConn As OleDb.OleDbConnection = Session("cnGlobal")
        If objConn IsNot Nothing Then
            If objConn.State = ConnectionState.Open Then
                objConn.Close()
            End If
        End If

        'Delete Export folder Of User
        If System.IO.Directory.Exists(Session("ExportFolder")) Then
            ' Deletes the folder recursively, with everything in it.
            IO.Directory.Delete(Session("ExportFolder"), True)
        End If

        Call WriteToEventLogFile(Session("gs_UserID").ToString, "Login", "Logged Out", Trim(Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString & ")")
        ' Clear empties the values at once. Abandon ends the session, so a new one starts on the
        ' next request.
        Session.Clear()
        Session.Abandon()
        MaintainScrollPositionOnPostBack = False
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' Starts every time-card flag as allowed, then, under security, turns off each flag whose slot
    ''' holds 0. The same parse is then repeated for report security.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        'TimeCard--------------------------
        Dim aryTCsec(23) As Byte
        Dim aryReportsSec(4) As Byte
        Dim i, j, k As Short
        Dim ls_SecuritySettings As String

        'READ THES DATE ONLY IF THE SECURYTS 1 (ON)
        'THERE MUST BE WAY TO GET THE SECMODS AND CONVERT TO TEXT
        'IT IS IN U_SecGroups Table.
        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("giTE_SkipEmployeeControl") = True

        If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            Exit Sub
        Else
            'As of Beta 9 Only Using First 23
            For k = 0 To aryTCsec.Length - 1
                ' Every slot defaults to 1 (allowed), so any slot the settings string does not
                ' reach stays allowed.
                aryTCsec(k) = "1"
            Next

            ' The returned string is parsed as single characters separated by |.
            ls_SecuritySettings = gf_GetSecuritySettings(CByte(8), UID, Session("cnGlobal"), True)
            ' Empty slots become 1. One pass over a run like ||| fills only alternate gaps (|||
            ' gives |1||, then |1|1|), hence the repeated Replace.
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' With a leading pipe, Mid drops the first and last characters, e.g. |1|0|1| (7
            ' characters) becomes 1|0|1.
            If Left(ls_SecuritySettings, 1) = "|" Then
                ls_SecuritySettings = Mid(ls_SecuritySettings, 2, (ls_SecuritySettings.Length - 2))
            End If

            j = 0
            ' Reads every second character, so 1|0|1 fills slots 0, 1 and 2 from offsets 0, 2 and
            ' 4. A non-digit fails CByte and leaves the slot at 1. A slot past the array end
            ' raises an error that the Try blocks ignore.
            For k = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
                Try
                    aryTCsec(j) = 1
                Catch
                End Try
                Try
                    aryTCsec(j) = CByte(ls_SecuritySettings.Substring(k, 1))
                Catch
                End Try
                j = j + 1
            Next
            ' Flags are revoked only when security is on. With it off, every flag keeps its
            ' granted default.
            If Session("gb_SecurityOn") = True Then
                If aryTCsec(0) = 0 Then Session("giAllowToUseTC") = False
                If aryTCsec(1) = 0 Then Session("giTEAllowUpdate") = False
                If aryTCsec(2) = 0 Then Session("giTEAllowDelete") = False
                If aryTCsec(3) = 0 Then Session("giTEAllowAddNew") = False
                If aryTCsec(4) = 0 Then Session("giTERUDNUrTEs") = False
                If aryTCsec(6) = 0 Then Session("giAllowToApproveTEs") = False
                If aryTCsec(7) = 0 Then Session("giAllowBN_NB") = False
                If aryTCsec(9) = 0 Then Session("giTEAccesTopEval") = False
                If aryTCsec(10) = 0 Then Session("giTEAllowPrint") = False
                If aryTCsec(12) = 0 Then Session("giTEAdjustDateBeyondSystemSettings") = False
                If aryTCsec(13) = 0 Then Session("gi_TEAllowBilledEdit") = False
                If aryTCsec(14) = 0 Then Session("giTEAllowMemo") = False
                If aryTCsec(15) = 0 Then Session("gi_TEShowBill_CostRates") = False
                If aryTCsec(16) = 0 Then Session("gi_TEAllowPostedEdit") = False
                If aryTCsec(17) = 0 Then Session("gi_TEAllowDescriptionEdit") = False
                If aryTCsec(18) = 0 Then Session("gi_TEAllow_RUD_EmpMNGR") = False
                If aryTCsec(19) = 0 Then Session("gi_TEAllow_OT") = False
                If aryTCsec(21) = 0 Then Session("gi_TEAllowApproveOwnTime") = False
                ' With fewer than 5 paid users, employee control is always skipped. Otherwise slot
                ' 22 decides, and any non-zero value means skip.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giTE_SkipEmployeeControl") = True
                Else
                    Session("giTE_SkipEmployeeControl") = CBool(aryTCsec(22))
                End If
            End If
            If Session("giAllowToUseTC") = False Then
            End If
            'END OF TIME & EXP CARDS ADDED. DO NOT TOUCH
            '------------CODE TO GET AND SELECT SECURITY---------------------------------------
            'reports Security---------
            For k = 0 To aryReportsSec.Length - 1
                aryReportsSec(k) = "1"
            Next

            ' Module 31 is parsed the same way into the five report slots.
            ls_SecuritySettings = gf_GetSecuritySettings(CByte(31), UID, Session("cnGlobal"), True)
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(ls_SecuritySettings, 1) = "|" Then
                ls_SecuritySettings = Mid(ls_SecuritySettings, 2, (ls_SecuritySettings.Length - 2))
            End If

            j = 0
            For k = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
                Try
                    aryReportsSec(j) = 1
                Catch
                End Try
                Try
                    aryReportsSec(j) = CByte(ls_SecuritySettings.Substring(k, 1))
                Catch
                End Try
                j = j + 1
            Next
            ' A 0 in either of the first two report slots turns project control off. Nothing here
            ' turns it back on.
            If aryReportsSec(0) = 0 Then
                Session("gi_AllowProjectControl") = False
            End If
            If aryReportsSec(1) = 0 Then
                Session("gi_AllowProjectControl") = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Follows the time-card pattern for module 10, with 28 slots. Unlike the time-card flags, some
    ''' expense flags are set both ways and some start off.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean

        'ExpenseLog------------------------
        Dim aryELsec(27) As Byte
        Dim i, j, k As Short
        Dim ls_SecuritySettings As String

        'exp log start-------------------
        'ALLOW ALL SECURITY TO BE ON
        'THEN IF SECMOD A DIGIT READ USE 1 OR 0 AS SECURITY SETTING
        'IF GROUP DOES NOT ALLOW ALL THE USERS ARE ALLOWED
        'READ THES DATE ONLY IF THE SECURYTS 1 (ON)
        'THERE MUST BE WAY TO GET THE SECMODS AND CONVERT TO TEXT
        'IT IS IN U_SecGroups Table.
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        ' These two start off, but under security slots 5 and 13 set them both ways, so with a
        ' default slot of 1 they become True.
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True
        Session("giEL_SkipEmployeeControl") = True

        ' For SUPERVISOR every flag above stays at its starting value.
        If Session("gs_UserID").ToUpper() = "SUPERVISOR" Then
            Exit Function
        Else

            'As of Beta 9 Only Using First 23
            For k = 0 To aryELsec.Length - 1
                aryELsec(k) = "1"
            Next

            ' As in the timesheet parse, a leading separator is stripped before offsets are read.
            ls_SecuritySettings = gf_GetSecuritySettings(CByte(10), UID, Session("cnGlobal"), True)
            ls_SecuritySettings = ls_SecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(ls_SecuritySettings, 1) = "|" Then
                ls_SecuritySettings = Mid(ls_SecuritySettings, 2, (ls_SecuritySettings.Length - 2))
            End If

            j = 0
            For k = 0 To Len(Trim(ls_SecuritySettings)) - 1 Step 2
                Try
                    aryELsec(j) = 1
                Catch ex As Exception
                End Try
                Try
                    aryELsec(j) = CByte(ls_SecuritySettings.Substring(k, 1))
                Catch ex As Exception
                End Try
                j = j + 1
            Next

            If Session("gb_SecurityOn") = True Then
                If aryELsec(0) = 0 Then Session("giAllowToUseEL") = False
                If aryELsec(1) = 0 Then Session("giELAllowUpdate") = False
                If aryELsec(2) = 0 Then Session("giELAllowDelete") = False
                If aryELsec(3) = 0 Then Session("giELAllowAddNew") = False
                If aryELsec(4) = 0 Then Session("giELReadAllEmpData") = False
                ' This slot sets the flag both ways, so if the slot is missing from the settings
                ' (left at 1) the flag becomes True.
                If aryELsec(5) = 0 Then Session("giELPostWhenEmpIsMgr") = False Else Session("giELPostWhenEmpIsMgr") = True
                'By default its false, the user set it true in Security Group
                If aryELsec(6) = 0 Then Session("giELAllowPost") = False
                If aryELsec(7) = 0 Then Session("giELAccesBillCol") = False
                If aryELsec(9) = 0 Then Session("giELAllowRemb") = False
                If aryELsec(10) = 0 Then Session("giELAllowMarkPaid") = False
                If aryELsec(12) = 0 Then Session("giELAccesTopEval") = False
                If aryELsec(13) = 0 Then
                    Session("giELAllowAdjustDate") = False
                Else
                    Session("giELAllowAdjustDate") = True
                End If
                If aryELsec(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
                If aryELsec(15) = 0 Then Session("gi_ELAllowPostedEdit") = False
                If aryELsec(16) = 0 Then Session("giELAllowMemo") = False
                If aryELsec(17) = 0 Then Session("giELAllowPrint") = False
                If aryELsec(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
                If aryELsec(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False

                ' Slots 24 to 27 must be exactly 1 to show these columns. Any other digit hides
                ' them, not just 0.
                If aryELsec(24) = 1 Then Session("gi_ELShowMarkup") = True Else Session("gi_ELShowMarkup") = False
                If aryELsec(25) = 1 Then Session("gi_ELShowChargeAmount") = True Else Session("gi_ELShowChargeAmount") = False
                If aryELsec(26) = 1 Then Session("gi_ELShowCostAmount") = True Else Session("gi_ELShowCostAmount") = False
                If aryELsec(27) = 1 Then Session("gi_ELShowCost") = True Else Session("gi_ELShowCost") = False

                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giEL_SkipEmployeeControl") = True
                Else
                    Session("giEL_SkipEmployeeControl") = CBool(aryELsec(22))
                End If
                ' Without expense-log access the user gets an HTML message and the response ends
                ' here.
                If Session("giAllowToUseEL") = False Then
                    Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                    Response.End()
                End If
            End If

        End If

    End Function
End Class
