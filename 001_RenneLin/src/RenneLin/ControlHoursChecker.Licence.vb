Imports System.Data.OleDb
Imports System.Resources
Imports System.Web
Imports System.Web.Security
Imports System.Web.Configuration

Namespace RenneLin
Partial Public Module ControlHoursChecker
    ''' <summary>
    ''' Runs the licence chain in a fixed order: load the single Company row into session, then
    ''' gf_IsRegistered, then gf_LicKeyCheck70. The company name has to be in session first because
    ''' both later calls read gs_CoName. The result is False with RtnStatusMsg set when the row is
    ''' missing or its name is blank, and False when gf_IsRegistered fails. Otherwise it is whatever
    ''' gf_LicKeyCheck70 returns. An exception puts an error text in RtnEvalMsg and returns False.
    ''' </summary>
    Public Function gf_IsLicencedCopy(ByRef RtnEvalMsg As String, ByRef RtnStatusMsg As String) As Boolean
        '************************************************************************************************
        'Desc: This function returns TRUE FALSE values 
        '       RETURN: True if it is validated, otherwise returns false.
        '************************************************************************************************

        Dim lrsComp As OleDbDataReader
        Dim lcmdCoReg As OleDbCommand
        Dim lsSQL As String
        ' The Short holds -1 or 0 and converts to Boolean when returned, so -1 gives True and 0
        ' gives False. Only the Catch path reaches the final Return, and by then liError has been
        ' set to 0.
        Dim liError As Short = -1

        gp_cnGlobal(True)
        lsSQL = "SELECT CoName, COAddress, COAddress2, COCity, COState, COZip,CoPhone,CoFax FROM Company;"

        'Get company record
        lcmdCoReg = New OleDbCommand(lsSQL, HttpContext.Current.Session("cnGlobal"))
        lcmdCoReg.CommandText = lsSQL
        ' SingleRow asks the provider for at most one row, so only the first Company record is
        ' used.
        lrsComp = lcmdCoReg.ExecuteReader(CommandBehavior.SingleRow)
        Try
            If lrsComp.Read Then
                ' Both later licensing calls are passed gs_CoName, so an empty company name stops
                ' the chain here.
                If lrsComp.Item("CoName").ToString.Trim = "" Then
                    gf_IsLicencedCopy = False
                    RtnStatusMsg = "The Company Name in your database is blank. Please enter your company name in BillQuick application."
                    gf_IsLicencedCopy = False
                    ' Exit Function inside Try still runs the Finally block; the function returns
                    ' the False assigned above.
                    Exit Function
                End If

                ' These trimmed session copies are what the rest of the chain reads; gs_CoName in
                ' particular feeds key validation and gf_CheckLicensing.
                HttpContext.Current.Session("gs_CoName") = lrsComp.Item("CoName").ToString.Trim
                HttpContext.Current.Session("gs_CoAddress") = lrsComp.Item("CoAddress").ToString.Trim
                HttpContext.Current.Session("gs_CoAddress2") = lrsComp.Item("CoAddress2").ToString.Trim
                HttpContext.Current.Session("gs_CoCity") = lrsComp.Item("CoCity").ToString.Trim
                HttpContext.Current.Session("gs_CoState") = lrsComp.Item("CoState").ToString.Trim
                HttpContext.Current.Session("gs_CoZip") = lrsComp.Item("CoZip").ToString.Trim
                HttpContext.Current.Session("gs_CoPhone") = lrsComp.Item("CoPhone").ToString.Trim
                HttpContext.Current.Session("gs_CoFax") = lrsComp.Item("CoFax").ToString.Trim
            Else
                ' A missing Company row produces the same blank-name message as an empty name.
                gf_IsLicencedCopy = False
                RtnStatusMsg = "The Company Name in your database is blank. Please enter your company name in BillQuick application."
                gf_IsLicencedCopy = False
                Exit Function
            End If

            ' The reader is closed before the next calls reuse the same session connection, since
            ' an OleDb connection generally allows only one open data reader at a time.
            If Not lrsComp.IsClosed Then lrsComp.Close()

            ' gf_IsRegistered also sets session InEvalMode, which gf_LicKeyCheck70 reads, so this
            ' call must come first.
            If Not gf_IsRegistered(RtnEvalMsg, RtnStatusMsg) Then
                Return False
            End If

            Dim cncs As OleDbConnection
            cncs = HttpContext.Current.Session("cnGlobal")
            Return gf_LicKeyCheck70(cncs)
        Catch lexErr As Exception
            liError = 0
            ' Errors are reported through RtnEvalMsg, not RtnStatusMsg.
            RtnEvalMsg = "An Error Occurred While Validating Licence Key" & vbCrLf & "Error: " & lexErr.Message & vbCrLf & "Please Contact Technical Support for Assistance."
        Finally
            If lrsComp IsNot Nothing Then lrsComp.Close()
            lcmdCoReg.Dispose()
            lrsComp = Nothing
        End Try

        Return liError
    End Function

    ''' <summary>
    ''' Decides between registered, evaluation and expired, returning through the function-name
    ''' variable. With a key stored under WS2010_REGKEY, the key is validated against the company
    ''' name, and a failed key falls back to the evaluation expiry date. Without a key, only the
    ''' evaluation date counts, and it must fall within a 30-day window. Every path ends by setting
    ''' session InEvalMode, which gf_LicKeyCheck70 and gf_IsWebUser depend on.
    ''' </summary>
    Public Function gf_IsRegistered(ByRef RtnEvalMsg As String, ByRef RtnStatusMsg As String) As Boolean

        Dim lsExpDate As String
        Dim llDaysLeft As Object
        Dim lsDBRegKey As String
        ' The DataMode value, read from the settings location in session gs_SettingPath, holds the
        ' encrypted evaluation expiry date that DoDecrypt turns back into text below.
        Dim lsSettingTBL As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataMode", System.Web.HttpContext.Current.Session("gs_SettingPath"))

        ' An empty result means no key is stored, which sends control to the evaluation-only
        ' branch.
        lsDBRegKey = gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WS2010_REGKEY", "", False, "")

        'Check License Key
        If lsDBRegKey <> "" Then
            ' Validation uses gs_CoName, which gf_IsLicencedCopy must already have loaded.
            gf_IsRegistered = TimeLockRegLic.gf_IsRegKeyOK(lsDBRegKey, CStr(HttpContext.Current.Session("gs_CoName")), "WS2010E", "2010V110")
            If Not gf_IsRegistered Then
                lsExpDate = DoDecrypt(lsSettingTBL)
                ' In this branch the expiry only has to be later than today; there is no upper
                ' limit, unlike the keyless branch.
                If CDate(lsExpDate) > Today Then
                    ' DateDiff counts whole days, so an expiry ten days after today gives 10.
                    llDaysLeft = DateDiff(DateInterval.Day, Today, CDate(lsExpDate))
                    HttpContext.Current.Session("EvalMessage") = "You are currently using an evaluation copy of BillQuick Web Suite 2010."
                    HttpContext.Current.Session("EvalMessage") += "The program will expire on " & lsExpDate
                    HttpContext.Current.Session("EvalMessage") += ". Days remaining = " & llDaysLeft
                    gf_IsRegistered = True
                    ' EVAL is only a marker, checked at the end to set InEvalMode; it is not
                    ' stored anywhere.
                    lsDBRegKey = "EVAL"
                Else
                    '++++ End of evaluation - expired
                    RtnEvalMsg = "Your Evaluation period has expired." & vbLf
                    RtnEvalMsg += "Please call 800-555-0100 to purchase license keys." & vbLf
                    gf_IsRegistered = False
                    ' The status text is cleared so the caller shows only the evaluation message.
                    RtnStatusMsg = ""
                End If
            End If


        Else
            ' A missing or unparseable date is replaced with yesterday, which lands in the expired
            ' branch below.
            lsExpDate = DoDecrypt(lsSettingTBL)
            If lsExpDate <> "" Then
                If Not IsDate(lsExpDate) Then
                    lsExpDate = Today.AddDays(-1).ToShortDateString
                End If
            Else
                lsExpDate = Today.AddDays(-1).ToShortDateString
            End If
            ' The accepted window runs from tomorrow to 30 days ahead. An expiry 30 days out
            ' passes, while one 31 days out fails, and so does an expiry of today.
            If CDate(lsExpDate) > Today And CDate(lsExpDate) < Today.AddDays(31) Then
                llDaysLeft = DateDiff(DateInterval.Day, Today, CDate(lsExpDate))
                HttpContext.Current.Session("EvalMessage") = "You are currently using an evaluation copy of Web Suite 2010."
                HttpContext.Current.Session("EvalMessage") += "The program will expire on " & lsExpDate
                HttpContext.Current.Session("EvalMessage") += ". Days remaining = " & llDaysLeft
                gf_IsRegistered = True
                lsDBRegKey = "EVAL"
            Else
                '++++ End of evaluation - expired
                RtnEvalMsg = "Your Evaluation period has expired." & vbLf
                RtnEvalMsg += "Please call 800-555-0100 to purchase license keys." & vbLf
                gf_IsRegistered = False
                RtnStatusMsg = ""
            End If
        End If

        ' A valid key leaves lsDBRegKey holding the key, so InEvalMode becomes False. An expired
        ' evaluation also ends with False.
        If lsDBRegKey = "EVAL" Then
            HttpContext.Current.Session("InEvalMode") = True
        Else
            HttpContext.Current.Session("InEvalMode") = False
        End If

    End Function

    ''' <summary>
    ''' Runs the licensing check, applies evaluation defaults and copies the product fields of
    ''' TimeLockRegLic into session. It always returns True. The icheck result only matters for the
    ''' evaluation override.
    ''' </summary>
    Public Function gf_LicKeyCheck70(ByRef pCN As OleDbConnection) As Boolean
        '*************************************************************************************************
        'Desc: This function checks the customer licensing and stores the licensed product in the session
        '       pCN as connection
        '
        '       RETURN: Returns true
        '**************************************************************************************************
        Dim icheck As Integer
        ' Outside evaluation mode the value of icheck is not used.
        icheck = TimeLockRegLic.gf_CheckLicensing(pCN, CStr(HttpContext.Current.Session("gs_CoName").ToString.Trim), "WS2010", "BillQuick Web Suite 2010", "2010V110", "")

        'Auto-set to Enterprise when in Eval mode
        If HttpContext.Current.Session("InEvalMode") = True Then
            ' A paid-user count of zero becomes 5 during evaluation. This writes the
            ' TimeLockRegLic field itself, not just the session copy.
            If TimeLockRegLic.gvi_NumOfPaidUsers = 0 Then TimeLockRegLic.gvi_NumOfPaidUsers = 5
            ' A nonzero check result during evaluation forces the Enterprise product code, flavour
            ' and name.
            If icheck <> 0 Then
                TimeLockRegLic.gs_ProdFlavor = "ENT"
                TimeLockRegLic.gs_ProdCode = "WS2010E"
                TimeLockRegLic.gs_ProdName = "BillQuick Web Suite Enterprise"
            End If
        End If

        ' Later code reads these session copies; gf_IsWebUser filters WebUsers on ProdCode.
        HttpContext.Current.Session("gvi_NumOfPaidWebUsers") = TimeLockRegLic.gvi_NumOfPaidUsers
        HttpContext.Current.Session("gs_ProdFlavor") = TimeLockRegLic.gs_ProdFlavor
        HttpContext.Current.Session("ProdCode") = TimeLockRegLic.gs_ProdCode
        HttpContext.Current.Session("gs_ProdName") = TimeLockRegLic.gs_ProdName

        Return True
    End Function

    ''' <summary>
    ''' Evaluation mode authorizes everyone. Otherwise an ordinary user needs at least one WebUsers
    ''' row for the current product code, while SUPERVISOR skips that lookup. Both non-evaluation
    ''' paths then store the product's total web-user count in giBQWebUsers. liError is returned
    ''' through Boolean conversion, so -1 means allowed and 0 means denied.
    ''' </summary>
    Public Function gf_IsWebUser(ByVal UID As String, ByRef RtnStatusMsg As String) As Boolean
        If HttpContext.Current.Session("InEvalMode") = True Then
            Return True
        Else
            Dim cmdUser As OleDbCommand = Nothing
            Dim lsSQL As String = String.Empty
            Dim liError As Short = -1

            Try
                If UID.ToUpper <> "SUPERVISOR" Then
                    ' OleDb binds ? placeholders by position, so parameters must be added in the
                    ' same order as the ? marks; the @ names are ignored.
                    lsSQL = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.Misc1 = ? AND EmployeeID=?;"
                    cmdUser = New OleDbCommand(lsSQL, HttpContext.Current.Session("cnGlobal"))
                    cmdUser.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))
                    cmdUser.Parameters.AddWithValue("@EmployeeID", UID)

                    ' COUNT(*) yields a number even when no rows match, so a zero count, not a
                    ' null, is the usual way a user fails.
                    If Not IsDBNull(cmdUser.ExecuteScalar) Then
                        HttpContext.Current.Session("giBQWebUsers") = cmdUser.ExecuteScalar
                        ' Zero matching rows for this employee and product code denies access.
                        If HttpContext.Current.Session("giBQWebUsers") < 1 Then liError = 0
                    Else
                        liError = 0
                    End If
                Else
                    ' SUPERVISOR is authorized here without any WebUsers lookup.
                    liError = -1
                End If

                ' This runs for every non-evaluation caller and overwrites giBQWebUsers. After
                ' return it holds the product-wide count, not the per-user count.
                lsSQL = "SELECT COUNT(*) FROM WebUsers WHERE  WebUsers.Misc1 = ?;"
                cmdUser = New OleDbCommand(lsSQL, HttpContext.Current.Session("cnGlobal"))
                cmdUser.Parameters.AddWithValue("@Misc1", CStr(HttpContext.Current.Session("ProdCode")))

                If Not IsDBNull(cmdUser.ExecuteScalar) Then
                    HttpContext.Current.Session("giBQWebUsers") = cmdUser.ExecuteScalar
                Else
                    HttpContext.Current.Session("giBQWebUsers") = 0
                End If


            Catch lexError As Exception
                ' Any error denies access. Because liError is 0, the detailed text set here is
                ' then replaced by the not-authorized message below.
                liError = 0
                RtnStatusMsg = "An Error Occurred While Validating Web Users" & vbCrLf & "Error: " & lexError.Message & vbCrLf & "Please Contact Technical Support for Assistance."
            Finally
                cmdUser.Dispose()
            End Try

            If liError = 0 Then
                RtnStatusMsg = "You are not authorized to use Web Suite." & vbCrLf & "Please contact your system administrator."
            End If
            Return liError
        End If

    End Function

    ''' <summary>
    ''' A non-supervisor must first exist in Employee. The expected password is the text before the
    ''' first pipe in security record 0, compared ignoring case. With no settings or no pipe, the
    ''' password must equal the user ID instead. On success, gs_UserID and gs_UserPassword are set.
    ''' The Short result converts to Boolean, with -1 as True and 0 as False.
    ''' </summary>
    Public Function gf_IsValidBQPassword(ByVal UID As String, ByVal PWD As String, ByRef RtnStatusMsg As String) As Boolean
        Dim lsBQPass As String = ""
        Dim liFound As Short = 0
        Dim SecuritySettingsStr As String = ""

        Try
            ' Exceptions from this lookup are swallowed, so a failed query does not deny access by
            ' itself; flow continues to the password check.
            Try
                If UID.ToUpper.Trim <> "SUPERVISOR" Then
                    HttpContext.Current.Session("gs_UserID") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE EmployeeID = '" & gf_CleanString(UID.Trim) & "';", HttpContext.Current.Session("cnGlobal"))
                    If HttpContext.Current.Session("gs_UserID") = "" Then
                        liFound = 0
                        RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."
                        Return liFound
                    End If
                End If
            Catch ex As Exception
            End Try

            SecuritySettingsStr = gf_GetSecuritySettings(0, UID, HttpContext.Current.Session("cnGlobal"), False)
            If SecuritySettingsStr.Trim <> "" Then
                ' For example, settings "abc|1|0" give the password abc. PWD is compared untrimmed
                ' here, unlike in the fallback branches.
                Dim loc As Integer = SecuritySettingsStr.IndexOf("|")
                If loc <> (-1) Then
                    lsBQPass = SecuritySettingsStr.Substring(0, loc)
                    If PWD.ToUpper = lsBQPass.ToUpper Then
                        liFound = -1
                    Else
                        liFound = 0
                    End If
                Else
                    ' With no separator, the password must match the user ID, ignoring case and
                    ' surrounding spaces. The empty-settings branch below applies the same rule.
                    If PWD.Trim.ToUpper = UID.Trim.ToUpper Then
                        liFound = -1
                    Else
                        liFound = 0
                    End If
                End If
            Else
                If PWD.Trim.ToUpper = UID.Trim.ToUpper Then
                    liFound = -1
                Else
                    liFound = 0
                End If
            End If

            If liFound = 0 Then
                RtnStatusMsg = "Access Denied: Not a Valid User ID or Password."
            Else
                ' The uppercased user ID is stored first so SUPERVISOR keeps a value. For other
                ' users it is replaced by EmployeeID as stored in Employee.
                HttpContext.Current.Session("gs_UserID") = UID.ToUpper.Trim
                Try
                    If UID.ToUpper.Trim <> "SUPERVISOR" Then
                        HttpContext.Current.Session("gs_UserID") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Employee WHERE EmployeeID = '" & gf_CleanString(UID.Trim) & "';", HttpContext.Current.Session("cnGlobal"))
                        ' An empty lookup turns a matched password into a failed result.
                        If HttpContext.Current.Session("gs_UserID") = "" Then liFound = 0
                    End If
                Catch ex As Exception

                End Try
                HttpContext.Current.Session("gs_UserPassword") = PWD.Trim
            End If
            Return liFound
        Catch lexErr As Exception
            ' An unexpected error returns False without setting RtnStatusMsg.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads security record 0 for UID, splits it on pipes and stores chosen fields as session
    ''' Booleans by fixed position. Some fields feed two keys: 4 feeds BR and MI, 27 feeds SEARCH
    ''' and Find, and 44 feeds PurchaseOrder and ReceiveItems.
    ''' </summary>
    Public Sub gp_GetMainSecurity(ByVal UID As String)
        Dim SecuritySettingsStr As String = ""

        SecuritySettingsStr = gf_GetSecuritySettings(0, UID, HttpContext.Current.Session("cnGlobal"), True)

        ' Empty fields become 1, meaning allowed. Replace works left to right without overlap, so
        ' "|||" becomes "|1||" after one pass and "|1|1|" after the second. The repeated passes
        ' cover runs of empty fields.
        SecuritySettingsStr = SecuritySettingsStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If SecuritySettingsStr <> "" Then
            Try
                ' Index 0 holds the text before the first pipe and is not read here.
                Dim RetStr() As String = Split(SecuritySettingsStr, "|")
                ' CBool accepts numeric text such as 1 or 0 as well as True or False. A missing or
                ' unconvertible field throws, and the empty Catch then leaves this key and every
                ' later one at their earlier session values.
                HttpContext.Current.Session("MainSecurity_BR") = CBool(RetStr(4))
                HttpContext.Current.Session("MainSecurity_IR") = CBool(RetStr(13))
                HttpContext.Current.Session("MainSecurity_CLIENT") = CBool(RetStr(6))
                HttpContext.Current.Session("MainSecurity_PROJECT") = CBool(RetStr(16))
                HttpContext.Current.Session("MainSecurity_EMPLOYEE") = CBool(RetStr(9))
                HttpContext.Current.Session("MainSecurity_TC") = CBool(RetStr(8))
                HttpContext.Current.Session("MainSecurity_TIMER") = CBool(RetStr(23))
                HttpContext.Current.Session("MainSecurity_EL") = CBool(RetStr(10))
                HttpContext.Current.Session("MainSecurity_SEARCH") = CBool(RetStr(27))
                HttpContext.Current.Session("MainSecurity_AC") = CBool(RetStr(1))
                HttpContext.Current.Session("MainSecurity_EC") = CBool(RetStr(21))
                HttpContext.Current.Session("MainSecurity_REPORTS") = CBool(RetStr(17))
                HttpContext.Current.Session("MainSecurity_MOREREPORTS") = CBool(RetStr(19))
                HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = CBool(RetStr(20))
                HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = CBool(RetStr(15))
                HttpContext.Current.Session("MainSecurity_BUDGET") = CBool(RetStr(5))
                HttpContext.Current.Session("MainSecurity_ESTIMATE") = CBool(RetStr(33))
                HttpContext.Current.Session("MainSecurity_PAYMENT") = CBool(RetStr(14))
                HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = CBool(RetStr(31))
                HttpContext.Current.Session("MainSecurity_SFS") = CBool(RetStr(11))
                HttpContext.Current.Session("MainSecurity_EFS") = CBool(RetStr(12))
                HttpContext.Current.Session("MainSecurity_Vendor") = CBool(RetStr(29))
                HttpContext.Current.Session("MainSecurity_CL") = CBool(RetStr(30))
                HttpContext.Current.Session("MainSecurity_MI") = CBool(RetStr(4))
                HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = CBool(RetStr(42))
                HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = CBool(RetStr(45))
                HttpContext.Current.Session("MainSecurity_SECURITY") = CBool(RetStr(28))
                HttpContext.Current.Session("MainSecurity_COMPANY") = CBool(RetStr(7))
                HttpContext.Current.Session("MainSecurity_LOGVIEWER") = CBool(RetStr(35))

                HttpContext.Current.Session("MainSecurity_VendorBill") = CBool(RetStr(46))
                HttpContext.Current.Session("MainSecurity_PurchaseOrder") = CBool(RetStr(44))
                HttpContext.Current.Session("MainSecurity_ReceiveItems") = CBool(RetStr(44))

                HttpContext.Current.Session("MainSecurity_Terms") = CBool(RetStr(38))
                HttpContext.Current.Session("MainSecurity_BillingSchedule") = CBool(RetStr(2))
                HttpContext.Current.Session("MainSecurity_Reminder") = CBool(RetStr(26))
                HttpContext.Current.Session("MainSecurity_Message") = CBool(RetStr(37))
                HttpContext.Current.Session("MainSecurity_ProjectJournalCategory") = CBool(RetStr(48))
                HttpContext.Current.Session("MainSecurity_Find") = CBool(RetStr(27))
                HttpContext.Current.Session("MainSecurity_PTO") = CBool(RetStr(49))
                HttpContext.Current.Session("MainSecurity_Reviewer") = CBool(RetStr(50))
                HttpContext.Current.Session("MainSecurity_FileAttach") = CBool(RetStr(51))
                HttpContext.Current.Session("MainSecurity_MemorizedInvoice") = CBool(RetStr(53))
                HttpContext.Current.Session("MainSecurity_AllocateHoursAndUnits") = CBool(RetStr(54))
            Catch ex As Exception
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Reads security record 17 as single-character flags separated by pipes and turns each 0 into
    ''' a False report permission in session. It never sets True, so a key whose flag is 1 keeps
    ''' whatever value it already had.
    ''' </summary>
    Public Sub gp_GetStandardReportsSecurity(ByVal UID As String)
        'Allows or prevents a user from viewing a group of reports
        'The sub routine is to be called whenever an event triggers opening a report.
        Dim SecuritySettingsStr As String = ""
        ' There are 13 slots, 0 to 12, each defaulting to 1; the string "1" converts to Byte 1.
        ' Slot 12 is filled but not read below.
        Dim lsReportSecurityFlags(12) As Byte
        Dim liPos As Short = 0
        For liPos = 0 To 12
            lsReportSecurityFlags(liPos) = "1"
        Next

        SecuritySettingsStr = gf_GetSecuritySettings(17, UID, HttpContext.Current.Session("cnGlobal"), True)

        ' Empty flags are filled with 1 in the same way as in gp_GetMainSecurity.
        SecuritySettingsStr = SecuritySettingsStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' When the string starts with a pipe, Mid drops both the first and the last character, so
        ' "|1|0|1|" (7 characters) becomes "1|0|1".
        If Left(SecuritySettingsStr, 1) = "|" Then SecuritySettingsStr = Mid(SecuritySettingsStr, 2, SecuritySettingsStr.Length - 2)
        Dim liPosSecSettings As Int32
        Dim ii As Short

        ' liPosSecSettings is never assigned, so the loop starts at 0. Stepping by 2 reads the
        ' characters between separators when each flag is one character. For "1|0|1" it reads
        ' positions 0, 2 and 4, giving flags 1, 0 and 1.
        For liPos = liPosSecSettings To Len(Trim(SecuritySettingsStr)) - 1 Step 2
            Try
                ' The slot is reset to 1 first so a failed conversion keeps the allowed default.
                ' Once ii passes 12, both assignments throw and are ignored, so extra flags are
                ' dropped.
                lsReportSecurityFlags(ii) = "1"
            Catch
            End Try
            Try
                lsReportSecurityFlags(ii) = CByte(SecuritySettingsStr.Substring(liPos, 1))
            Catch
            End Try
            ii = ii + 1
        Next

        ' Only zero flags change the session; the twelve keys below map to slots 0 through 11.
        If lsReportSecurityFlags(0) = 0 Then HttpContext.Current.Session("giAllowRead") = False
        If lsReportSecurityFlags(1) = 0 Then HttpContext.Current.Session("giAgingReports") = False
        If lsReportSecurityFlags(2) = 0 Then HttpContext.Current.Session("giActivityReports") = False
        If lsReportSecurityFlags(3) = 0 Then HttpContext.Current.Session("giExpenseReports") = False
        If lsReportSecurityFlags(4) = 0 Then HttpContext.Current.Session("giBillingReports") = False
        If lsReportSecurityFlags(5) = 0 Then HttpContext.Current.Session("giClientReports") = False
        If lsReportSecurityFlags(6) = 0 Then HttpContext.Current.Session("giCompanyReports") = False
        If lsReportSecurityFlags(7) = 0 Then HttpContext.Current.Session("giEmployeeReports") = False
        If lsReportSecurityFlags(8) = 0 Then HttpContext.Current.Session("giProjectReports") = False
        If lsReportSecurityFlags(9) = 0 Then HttpContext.Current.Session("giPaymentReports") = False
        If lsReportSecurityFlags(10) = 0 Then HttpContext.Current.Session("giAnalysisReports") = False
        If lsReportSecurityFlags(11) = 0 Then HttpContext.Current.Session("giRecentReports") = False
    End Sub


End Module
End Namespace
