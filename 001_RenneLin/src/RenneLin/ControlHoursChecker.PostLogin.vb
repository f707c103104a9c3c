' Runs the work that follows a web login: settings are read from an ini file and from the database
' into the ASP.NET session, the shared connection is opened, and the licence, web-user account and
' password are checked. Security flags and per-company defaults are loaded only after those checks
' pass. gf_DoPostLoginWork drives the whole path. gp_SetSecuritySessionVariables first sets every
' permission flag to True, and only when gp_IsBQSecurityOn reports security enabled are the
' per-user security loaders called afterwards. The methods share state only through Session keys,
' and the database readers need Session("cnGlobal"), so gp_cnGlobal must run before them.
Imports System.Data.OleDb

Namespace RenneLin
    Partial Public Module ControlHoursChecker

        ''' <summary>
        ''' Each setting follows the same pattern: write a default to the session, then overwrite it
        ''' only when BQSTable returns a non-blank ParamValue. A failed query is swallowed, so the
        ''' default stays and the key is never left unset.
        ''' </summary>
        Public Sub gp_GetCustomActivities()
            Dim rdCommand As New OleDbCommand
            Dim sResult As String

            ' Uses the shared session connection, so this must run after gp_cnGlobal; if the
            ' connection is missing, every ExecuteScalar throws and is caught, leaving all five
            ' defaults in place.
            rdCommand.Connection = Web.HttpContext.Current.Session("cnGlobal")

            Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = "GEN:COMP"
            Try
                rdCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
                ' Concatenating with "" turns a missing row (Nothing) into an empty string, so the
                ' Trim test below does not fail on null.
                sResult = rdCommand.ExecuteScalar() & ""
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = sResult
                End If
            Catch
            End Try

            Web.HttpContext.Current.Session("gs_DefaultGENHOL") = "GEN:HOL"
            Try
                rdCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
                sResult = rdCommand.ExecuteScalar() & ""
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("gs_DefaultGENHOL") = sResult
                End If
            Catch
            End Try

            Web.HttpContext.Current.Session("gs_DefaultGENSICK") = "GEN:SICK"
            Try
                rdCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
                sResult = rdCommand.ExecuteScalar() & ""
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("gs_DefaultGENSICK") = sResult
                End If
            Catch
            End Try

            Web.HttpContext.Current.Session("gs_DefaultGENVAC") = "GEN:VAC"
            Try
                rdCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
                sResult = rdCommand.ExecuteScalar() & ""
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("gs_DefaultGENVAC") = sResult
                End If
            Catch
            End Try

            ' The default is the Integer 2, unlike the string defaults above.
            Web.HttpContext.Current.Session("No_Decimals") = 2
            Try
                rdCommand.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
                sResult = rdCommand.ExecuteScalar() & ""
                If sResult.Trim <> "" Then
                    ' CInt throws on non-numeric text, and the Catch keeps the default; for
                    ' example "3" stores 3, while "abc" leaves 2.
                    Web.HttpContext.Current.Session("No_Decimals") = CInt(sResult)
                End If
            Catch
            End Try


            ' Only the command is disposed; the connection belongs to the session and stays open
            ' for later queries.
            rdCommand.Dispose()
        End Sub

        ''' <summary>
        ''' Stores the security-on result first, because gf_DoPostLoginWork reads gb_SecurityOn
        ''' right after this call. All flags are then set to True as a baseline, so with security
        ''' off every feature stays enabled.
        ''' </summary>
        Public Sub gp_SetSecuritySessionVariables()
            Web.HttpContext.Current.Session("gb_SecurityOn") = gp_IsBQSecurityOn()
            'MAIN MENU SECURITY
            Web.HttpContext.Current.Session("MainSecurity_BR") = True				'Browser	'M0070
            Web.HttpContext.Current.Session("MainSecurity_IR") = True				'Item Receipt	'M0043
            Web.HttpContext.Current.Session("MainSecurity_CLIENT") = True				'Client	'M0010
            Web.HttpContext.Current.Session("MainSecurity_PROJECT") = True				'Project	'M0011
            Web.HttpContext.Current.Session("MainSecurity_EMPLOYEE") = True				'Employee	'M0012
            Web.HttpContext.Current.Session("MainSecurity_Vendor") = True	'Vendor	'M0013
            Web.HttpContext.Current.Session("MainSecurity_TC") = True				'Timecard	'M0022
            Web.HttpContext.Current.Session("MainSecurity_TIMER") = True				'Timer	'M0023
            Web.HttpContext.Current.Session("MainSecurity_EL") = True				'Expense Log	'M0031
            Web.HttpContext.Current.Session("MainSecurity_SEARCH") = True				'Search	'M0200
            Web.HttpContext.Current.Session("MainSecurity_AC") = True				'Create Activity	'M1050
            Web.HttpContext.Current.Session("MainSecurity_EC") = True				'Create Expense	'M1051
            Web.HttpContext.Current.Session("MainSecurity_REPORTS") = True				'Reports	'M0101
            Web.HttpContext.Current.Session("MainSecurity_MOREREPORTS") = True				'More Reports	'M0102
            Web.HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = True				'System Settings	'M0201
            Web.HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = True	'User Settings		'M0202
            Web.HttpContext.Current.Session("MainSecurity_CL") = True			'Client Location	'M0234
            Web.HttpContext.Current.Session("MainSecurity_BUDGET") = True		'Budget	'M0203
            Web.HttpContext.Current.Session("MainSecurity_ESTIMATE") = True		'Project Wrap Up	'M0204
            Web.HttpContext.Current.Session("MainSecurity_PAYMENT") = True	' Billing Cycle		'M0205
            Web.HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = True	'Project Control	'M0206
            Web.HttpContext.Current.Session("MainSecurity_SFS") = True				'Standard Fee Structure	'M0207
            Web.HttpContext.Current.Session("MainSecurity_EFS") = True				'Effective Fee Structure	'M0208

            'Timer Security
            Web.HttpContext.Current.Session("giAllowMutipleTimer") = True			' Allow to use multiple timer
            Web.HttpContext.Current.Session("giTimerAllowRun") = True
            'System Setting Security
            Web.HttpContext.Current.Session("SYS_AllowRead") = True
            Web.HttpContext.Current.Session("SYS_AllowUpdate") = True
            'Timecard Security
            Web.HttpContext.Current.Session("giAllowToUseTC") = True
            'Item Receipt Security
            Web.HttpContext.Current.Session("AllowRead_IR") = True
            'EL Security
            Web.HttpContext.Current.Session("giAllowToUseEL") = True
            Web.HttpContext.Current.Session("giAllowRead") = True
            'Standard Reports Security
            Web.HttpContext.Current.Session("giAgingReports") = True
            Web.HttpContext.Current.Session("giActivityReports") = True
            Web.HttpContext.Current.Session("giExpenseReports") = True
            Web.HttpContext.Current.Session("giBillingReports") = True
            Web.HttpContext.Current.Session("giClientReports") = True
            Web.HttpContext.Current.Session("giCompanyReports") = True
            Web.HttpContext.Current.Session("giEmployeeReports") = True
            Web.HttpContext.Current.Session("giProjectReports") = True
            Web.HttpContext.Current.Session("giPaymentReports") = True
            Web.HttpContext.Current.Session("giAnalysisReports") = True
            Web.HttpContext.Current.Session("giRecentReports") = True
            'Other User Security
            Web.HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = True
            Web.HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = True
            Web.HttpContext.Current.Session("MainSecurity_SECURITY") = True
            Web.HttpContext.Current.Session("MainSecurity_COMPANY") = True
            Web.HttpContext.Current.Session("MainSecurity_LOGVIEWER") = True
            Web.HttpContext.Current.Session("MainSecurity_VendorBill") = True
            Web.HttpContext.Current.Session("MainSecurity_PurchaseOrder") = True
            Web.HttpContext.Current.Session("MainSecurity_ReceiveItems") = True
            Web.HttpContext.Current.Session("MainSecurity_Terms") = True
            Web.HttpContext.Current.Session("MainSecurity_BillingSchedule") = True	' Not Use Anymore
            Web.HttpContext.Current.Session("MainSecurity_Reminder") = True
            Web.HttpContext.Current.Session("MainSecurity_Message") = True
            Web.HttpContext.Current.Session("MainSecurity_ProjectJournalCategory") = True
            Web.HttpContext.Current.Session("MainSecurity_Find") = True
            Web.HttpContext.Current.Session("MainSecurity_Reviewer") = True
            Web.HttpContext.Current.Session("MainSecurity_FileAttach") = True
            Web.HttpContext.Current.Session("MainSecurity_PTO") = True
            Web.HttpContext.Current.Session("MainSecurity_MemorizedInvoice") = True
            Web.HttpContext.Current.Session("MainSecurity_AllocateHoursAndUnits") = True

        End Sub
        ''' <summary>
        ''' Security counts as on only when the first character of the SUPERVISOR setting converts
        ''' to 1. For example "1..." gives True and "0..." gives False; a non-numeric first
        ''' character makes the conversion throw, giving 0 and therefore False.
        ''' </summary>
        Public Function gp_IsBQSecurityOn() As Boolean
            Dim sSupervisor As String
            Dim iStatus As Short

            sSupervisor = gf_GetSecuritySettings(0, "SUPERVISOR", Web.HttpContext.Current.Session("cnGlobal"), True)
            If sSupervisor <> "" Then
                Try
                    ' Left returns a String, and assigning it to a Short forces a numeric
                    ' conversion, which is why it is wrapped in Try.
                    iStatus = Left(sSupervisor, 1)
                Catch
                    iStatus = 0
                End Try
                If iStatus = 1 Then
                    gp_IsBQSecurityOn = True
                Else
                    gp_IsBQSecurityOn = False
                End If
            Else
                gp_IsBQSecurityOn = False
            End If
        End Function
        ''' <summary>
        ''' Returns sErr when the web-user or password check fails, and the session message
        ''' gsMessage when the logon log fails. An empty string comes back after a completed login.
        ''' </summary>
        Public Function gf_DoPostLoginWork(ByVal pUserID As String, ByVal pPassword As String, ByVal pUserHostName As String) As String
            Dim sResult As String
            Dim sResultMsg As String = ""
            Dim sErr As String = ""
            Dim sSettingPath As String

            'Sets default to null string
            gf_DoPostLoginWork = ""

            'Set Path to main .ini file
            sSettingPath = Web.HttpContext.Current.Server.MapPath("..") & "\Setting\" & "BQWEBIS2010" & ".ini"
            ' The setting path must be in session before any ff_GetSettings call below, since each
            ' one reads it from there.
            Web.HttpContext.Current.Session("gs_SettingPath") = sSettingPath
            Web.HttpContext.Current.Session("ID") = Web.HttpContext.Current.Session.SessionID
            'Set Default Settings
            Web.HttpContext.Current.Session("gb_SecurityOn") = False
            gs_InitializeGlobilization()
            Web.HttpContext.Current.Session("BQAppMode") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "BQAPPMODE", Web.HttpContext.Current.Session("gs_SettingPath"))
            Web.HttpContext.Current.Session("NOOFAJAXRECORDS") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", Web.HttpContext.Current.Session("gs_SettingPath"))
            ' A Nothing or empty setting compares equal to "" in VB, so a missing key also falls
            ' back to 29.
            If Web.HttpContext.Current.Session("NOOFAJAXRECORDS") = "" Then
                ' Set Default to 29
                Web.HttpContext.Current.Session("NOOFAJAXRECORDS") = 29
            End If
            'Create connection string
            Web.HttpContext.Current.Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", Web.HttpContext.Current.Session("gs_SettingPath"))
            Web.HttpContext.Current.Session("DBName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", Web.HttpContext.Current.Session("gs_SettingPath"))
            Web.HttpContext.Current.Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", Web.HttpContext.Current.Session("gs_SettingPath"))
            Web.HttpContext.Current.Session("gs_ClientIPAddress") = pUserHostName


            ' Opens the session connection from the provider and database keys read just above;
            ' every database read after this line depends on it.
            Call gp_cnGlobal(True)

            Try
                ' If the query throws, gs_ClosingDate is not set at all, because no default is
                ' written before the Try.
                sResult = gf_ExecuteQueryScalar("SELECT MAX(ClosingDate) FROM Company", Web.HttpContext.Current.Session("cnGlobal"))
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("gs_ClosingDate") = CDate(sResult)
                Else
                    ' Falls back to 1 January 1900 when no closing date exists; day and month are
                    ' both 01, so CDate gives the same date under any culture's order.
                    Web.HttpContext.Current.Session("gs_ClosingDate") = CDate("01/01/1900")
                End If
            Catch
            End Try

            ' Holds the Integer 0 by default but the raw string from BQSTable when overridden, so
            ' readers must not assume one type.
            Web.HttpContext.Current.Session("DisplayExceptions") = 0 ' so that it is not null
            Try
                sResult = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='DORVEDOR2009_DISPLAY_ERROR_MESSAGE';", Web.HttpContext.Current.Session("cnGlobal"))
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("DisplayExceptions") = sResult
                End If
            Catch
            End Try

            ' Same default-then-override pattern as DisplayExceptions, again storing the
            ' unconverted string.
            Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0 ' so that it is not null
            Try
                sResult = gf_ExecuteQueryScalar("SELECT ParamValue FROM BQSTable WHERE ParamName ='DORVEDOR2009_TURN_OFF_SAVEUPDATE_MESSAGE';", Web.HttpContext.Current.Session("cnGlobal"))
                If sResult.Trim <> "" Then
                    Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = sResult
                End If
            Catch
            End Try

            Web.HttpContext.Current.Session("LinkedFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Web.HttpContext.Current.Session("gs_SettingPath"))
            Web.HttpContext.Current.Session("LogFilePath") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", Web.HttpContext.Current.Session("gs_SettingPath"))
            ' Set time culture
            gp_SetCultureSessions()
            ' verify the copy is licensed
            If gf_IsLicencedCopy(sResultMsg, sErr) Then
                ' verify it is a webuser account and not running at the same time as BQ
                If gf_IsWebUser(pUserID, sErr) Then
                    ' Verify if password is correct
                    If gf_IsValidBQPassword(pUserID, pPassword, sErr) Then
                        ' Runs only after all three checks pass. It overwrites the False written
                        ' at the start with the real security state before the test on the next
                        ' line.
                        gp_SetSecuritySessionVariables()
                        If Web.HttpContext.Current.Session("gb_SecurityOn") = True Then
                            ' gs_UserID must already be in session at this point, since ToString
                            ' on a missing key throws.
                            gp_GetMainSecurity(Web.HttpContext.Current.Session("gs_UserID").ToString)
                            gp_GetStandardReportsSecurity(Web.HttpContext.Current.Session("gs_UserID").ToString)
                            gp_getOtherUserSecurity(Web.HttpContext.Current.Session("gs_UserID").ToString)
                            gf_GetSystemSettingUserSecurity(Web.HttpContext.Current.Session("gs_UserID").ToString)

                        End If
                        ' These loaders run after security so they see the final flags;
                        ' gp_GetCustomActivities reads through the connection opened earlier.
                        gp_GetWebiSettings()
                        gp_SetDecFormat()
                        gp_GetCustomLabels()
                        ' for version 4.1 - to get the default values for activities
                        gp_GetCustomActivities()

                        ' Or, not OrElse, so gf_UserLog always runs, even in evaluation mode.
                        ' Login proceeds if the logon was logged or evaluation mode is on.
                        If gf_UserLog(Web.HttpContext.Current.Session("gs_UserID"), "LOGON") Or Web.HttpContext.Current.Session("InEvalMode") = True Then
                            Try
                                ' Event-log failures are swallowed so that a logging problem never
                                ' blocks an otherwise valid login.
                                WriteToEventLogFile(Web.HttpContext.Current.Session("gs_UserID").ToString, "Login", "Logged In", Trim(Web.HttpContext.Current.Session("gs_CoName") & "") & " -- " & Web.HttpContext.Current.Request.PhysicalApplicationPath & " (" & Web.HttpContext.Current.Session("gs_UserID").ToString & ")")
                            Catch ex As Exception
                            End Try
                        Else
                            ' When the logon cannot be recorded, the session message is returned
                            ' and the stored user ID and password are cleared, so the session is
                            ' not left logged in.
                            gf_DoPostLoginWork = Web.HttpContext.Current.Session("gsMessage")
                            Web.HttpContext.Current.Session("gs_UserID") = ""
                            Web.HttpContext.Current.Session("gs_UserPassword") = ""
                        End If
                    Else
                        ' Wrong password: returns the message filled in by gf_IsValidBQPassword.
                        gf_DoPostLoginWork = sErr
                    End If
                Else
                    ' Not a web-user account: returns the message filled in by gf_IsWebUser, and
                    ' the password is never checked.
                    gf_DoPostLoginWork = sErr
                End If
            End If
        End Function

    End Module
End Namespace
