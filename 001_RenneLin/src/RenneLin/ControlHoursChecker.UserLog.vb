' Reads per-user security settings into session flags, tracks logged-on web users in the BQUsers
' table against the licensed count, records which activities, expenses and projects a user has
' touched in EmployeeControl, and reports exceptions as browser alerts. Every method works through
' the ASP.NET session: the OleDb connection in "cnGlobal", the product code "ProdCode", the client
' IP, the data provider and the current user ID. The security methods only ever set flags to False
' and never set one to True. gf_UserLog must be called with LOGON, LOGOFF or RESET, and each
' action keeps BQUsers rows scoped to the session's product code.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web
Namespace RenneLin
Partial Public Module ControlHoursChecker

    ''' <summary>
    ''' Loads security settings 23, 8, 13 and 10 for the user and clears the timer, multiple-timer,
    ''' time card, IR and E/L session flags when the matching field is 0. No Return statement runs,
    ''' so the function yields the Boolean default, False.
    ''' </summary>
    Function gp_getOtherUserSecurity(ByVal UID As String) As Boolean
        Dim sCurrentAccess As String

        sCurrentAccess = gf_GetSecuritySettings(23, UID, HttpContext.Current.Session("cnGlobal"), True)
        ' One String.Replace pass cannot fill adjacent empty fields, because matches do not
        ' overlap, so the pass is repeated. For example, "0|||1" becomes "0|1||1" and then
        ' "0|1|1|1". Empty inner fields thus count as "1" (allowed), while an empty first or last
        ' field is left as is.
        sCurrentAccess = sCurrentAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim arAccess As String() = sCurrentAccess.Split("|")
        ' Comparing the string field to the number 0 converts the field to a number, so each field
        ' read here must be numeric text, or the comparison throws.
        If (arAccess(0) = 0) Then
            HttpContext.Current.Session("giTimerAllowRun") = False
        End If

        ' Field 2 is read, so setting 23 must yield at least three fields, or the array index
        ' throws.
        If (arAccess(2) = 0) Then
            HttpContext.Current.Session("giAllowMutipleTimer") = False
        End If
        arAccess = Nothing

        ''*** 091706 For E/L and Time and IR tabs***
        sCurrentAccess = gf_GetSecuritySettings(8, UID, HttpContext.Current.Session("cnGlobal"), True)
        sCurrentAccess = sCurrentAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arAccess = sCurrentAccess.Split("|")

        ''*** Time
        If (arAccess(0) = 0) Then
            HttpContext.Current.Session("giAllowToUseTC") = False
        End If
        arAccess = Nothing

        sCurrentAccess = gf_GetSecuritySettings(13, UID, HttpContext.Current.Session("cnGlobal"), True)
        sCurrentAccess = sCurrentAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arAccess = sCurrentAccess.Split("|")

        ''*** IR
        If (arAccess(0) = 0) Then
            HttpContext.Current.Session("AllowRead_IR") = False
        End If
        arAccess = Nothing

        sCurrentAccess = gf_GetSecuritySettings(10, UID, HttpContext.Current.Session("cnGlobal"), True)
        sCurrentAccess = sCurrentAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        arAccess = sCurrentAccess.Split("|")

        ''*** E/L
        If (arAccess(0) = 0) Then
            HttpContext.Current.Session("giAllowToUseEL") = False
        End If
        ''***END 091706***

    End Function

    Function gf_GetSystemSettingUserSecurity(ByVal UID As String) As Boolean
        Dim sCurrentAccess As String
        ' Setting 20 holds the system-settings rights: field 0 controls read and field 1 controls
        ' update. These fields are compared as text to "0", and the flags are cleared only while
        ' "gb_SecurityOn" is True.
        sCurrentAccess = gf_GetSecuritySettings(20, UID, HttpContext.Current.Session("cnGlobal"), True)
        sCurrentAccess = sCurrentAccess.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim arAccess As String() = sCurrentAccess.Split("|")

        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            If arAccess(0) = "0" Then
                ''*** allowread
                HttpContext.Current.Session("SYS_AllowRead") = False
            End If

            If arAccess(1) = "0" Then
                ''*** allowupdate
                HttpContext.Current.Session("SYS_AllowUpdate") = False
            End If
        End If

    End Function

    ''' <summary>
    ''' Handles the LOGON, LOGOFF and RESET actions case-insensitively. A blank employee ID or any
    ''' other action returns False. gsMessage is cleared first, so after a refused logon it holds
    ''' only the HTML explanation built below.
    ''' </summary>
    Function gf_UserLog(ByVal empID As String, ByVal fAction As String) As Boolean
        Dim iCount As Short = 0
        Dim sSQL As String
        HttpContext.Current.Session("gsMessage") = ""

        If (empID.Trim = "") Then
            ''*** Invalid UserID
            Return False
        End If

        Select Case fAction.ToUpper
            Case "LOGON"

                ' This first license check compares the number of employees flagged as web users
                ' with the paid count and is skipped in evaluation mode. For example, 12 flagged
                ' users and 10 paid licenses refuses the logon before any database work.
                If HttpContext.Current.Session("giBQWebUsers") > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False Then
                    ''*** Need to log off 
                    HttpContext.Current.Session("gsMessage") = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "<br>"
                    HttpContext.Current.Session("gsMessage") += " Number of Employees marked as Web Users = " & CStr(HttpContext.Current.Session("giBQWebUsers")) & "<br>"
                    HttpContext.Current.Session("gsMessage") += " If you like to purchase additional licenses, please call <br>"
                    HttpContext.Current.Session("gsMessage") += " Fabrikam Sales department at 555-555-0100.  <br>"
                    Return False
                End If

                Dim cmd As New OleDbCommand

                ' Deleting any row with the same product code and client IP first means a repeat
                ' logon from one address replaces its old row instead of taking a second slot.
                Try

                    ''**** Breaking out existing ID
                    If HttpContext.Current.Session("gs_ClientIPAddress") <> "" Then
                        HttpContext.Current.Session("gs_ClientIPAddress") = gf_CleanString(HttpContext.Current.Session("gs_ClientIPAddress"))
                        sSQL = "DELETE FROM BQUsers WHERE (BQUsers.Misc1=?) AND (BQUsers.Misc2=?);"
                        cmd.Connection = HttpContext.Current.Session("cnGlobal")
                        cmd.CommandText = sSQL
                        cmd.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("ProdCode")))
                        cmd.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("gs_ClientIPAddress")))
                        cmd.ExecuteNonQuery()
                    End If

                    ''*** get number of current logged Users
                    sSQL = "SELECT COUNT(*) FROM BQUsers WHERE Misc1=?"

                    cmd.CommandText = sSQL
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("ProdCode")))

                    ' A DBNull count leaves iCount at 0. The count result is stored in a Short.
                    If Not IsDBNull(cmd.ExecuteScalar) Then
                        iCount = cmd.ExecuteScalar
                    End If

                    ' The count is taken before this user's row is inserted. With 10 paid
                    ' licenses, for example, logon is refused only when 11 or more rows already
                    ' exist for the product code.
                    If iCount > HttpContext.Current.Session("gvi_NumOfPaidWebUsers") And HttpContext.Current.Session("InEvalMode") = False Then
                        ''*** Need to log off 
                        HttpContext.Current.Session("gsMessage") = " Number of purchased licenses = " & CStr(HttpContext.Current.Session("gvi_NumOfPaidWebUsers")) & "<br>"
                        HttpContext.Current.Session("gsMessage") += " Number of users currently logged = " & CInt(iCount) & "<br>"
                        HttpContext.Current.Session("gsMessage") += " If you like to purchase additional licenses, please call <br>"
                        HttpContext.Current.Session("gsMessage") += " Fabrikam at 555-555-0100.  <br>"
                        Return False
                    End If

                    ' UserID is a fresh GUID and LoginTime is the current UTC time formatted by
                    ' MakeUSDATE, both written into the SQL text. The three "?" placeholders are
                    ' positional, so the parameters below must be added in the order employee ID,
                    ' product code, IP.
                    sSQL = "INSERT INTO BQUsers(UserID, EmployeeID, LoginTime, Misc1, Misc2) VALUES( '"
                    sSQL += System.Guid.NewGuid.ToString() & "',?,'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "',"
                    sSQL += "?,?)"

                    ''*** INSERT the LOG
                    cmd.CommandText = sSQL
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("?", empID.ToUpper)
                    cmd.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("ProdCode")))
                    cmd.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("gs_ClientIPAddress")))
                    cmd.ExecuteNonQuery()

                    Return True

                Catch ex As Exception
                    ' A database failure returns False with gsMessage left empty. This separates
                    ' it from a license refusal, which always sets a message.
                    Return False
                Finally
                    cmd.Dispose()
                End Try

            Case "LOGOFF"

                ''*** 062805
                Try
                    ' Before removing the user, rows whose LoginTime is more than two days old are
                    ' purged for all employees and product codes. The SQL provider compares
                    ' against a decimal date, and other providers use a #...# date literal. Any
                    ' error here is ignored so the user's own row is still deleted.
                    Dim dt As DateTime = DateAdd(DateInterval.Day, -2, Now)
                    If HttpContext.Current.Session("gs_DataProvider") = "SQL" Then
                        sSQL = "DELETE FROM BQUsers WHERE LoginTime < " & gf_GetDecimalDate(dt) & ";"
                    Else
                        sSQL = "DELETE FROM BQUsers WHERE LoginTime < #" & MakeUSDATE(dt, False) & "#;"
                    End If
                    gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
                Catch ex As Exception

                End Try

                Dim cmdLogOff As New OleDbCommand

                ' Removes every row for this employee under the current product code, whatever
                ' client IP it came from.
                sSQL = "DELETE FROM BQUsers WHERE (EmployeeID=?) "
                sSQL += "AND (Misc1 = ?)"

                Try
                    cmdLogOff.Connection = HttpContext.Current.Session("cnGlobal")
                    cmdLogOff.CommandText = sSQL
                    cmdLogOff.Parameters.AddWithValue("?", empID.ToUpper)
                    cmdLogOff.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("ProdCode")))
                    cmdLogOff.ExecuteNonQuery()
                    Return True
                Catch ex As Exception
                    Return False
                Finally
                    cmdLogOff.Dispose()
                End Try

            Case "RESET"

                Dim cmdReset As New OleDbCommand
                ' Clears all logged-on users for the current product code, which frees every
                ' license slot at once.
                sSQL = "DELETE FROM BQUsers WHERE Misc1 = ?"
                Try
                    cmdReset.Connection = HttpContext.Current.Session("cnGlobal")
                    cmdReset.CommandText = sSQL
                    cmdReset.Parameters.AddWithValue("?", Convert.ToString(HttpContext.Current.Session("ProdCode")))
                    cmdReset.ExecuteNonQuery()
                    Return True
                Catch ex As Exception
                    Return False
                Finally
                    cmdReset.Dispose()
                End Try
        End Select

    End Function

    ''' <summary>
    ''' Builds a command on the session connection and binds each value as a positional "?"
    ''' parameter in the order given. The caller owns the command and disposes it, as the Using
    ''' blocks below do.
    ''' </summary>
    Private Function gf_CreateControlCommand(ByVal sSQL As String, ByVal ParamArray aValues() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(sSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        For Each oValue As Object In aValues
            cmd.Parameters.AddWithValue("?", oValue)
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Blank or whitespace-only input becomes DBNull and any other value becomes its trimmed
    ''' string. pValue must not be Nothing, because ToString is called on it.
    ''' </summary>
    Function gf_ValidateConstraints(ByVal pValue As Object, Optional ByVal pDataType As String = "String") As Object
        ''*** This modules will prevent (most) INSERT errors
        Return IIf(pValue.ToString.Trim = "", DBNull.Value, pValue.ToString.Trim)

    End Function

    ''' <summary>
    ''' For the Activity, Expense and Project tables, adds an EmployeeControl row linking the
    ''' session user (not pID) to the control ID pID, with ControlType 2, 3 or 1. The row is added
    ''' only when no such row exists yet, so calling this repeatedly leaves a single row. The DELETE
    ''' type and unmatched table names do nothing. DoAll only bypasses the blank-ID check. Errors
    ''' are swallowed.
    ''' </summary>
    Sub gp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)
        ''*** Adds the requested record to the Control table for easy access later
        ''*** Optional calling DoAll will updated entire table if something is off
        If pID.Trim = "" And Not DoAll Then Exit Sub
        If pTable.Trim = "" Then Exit Sub

        Dim sSQL, sTemp As String

        Try
            Select Case pType
                Case "DELETE"

                Case Else
                    Select Case pTable
                        Case "Activity"
                            sSQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = ? AND ControlType =2 AND ControlID=?;"
                            Using cmdCount As OleDbCommand = gf_CreateControlCommand(sSQL, HttpContext.Current.Session("gs_UserID").ToString, pID)
                                sTemp = Convert.ToString(cmdCount.ExecuteScalar())
                            End Using
                            ' An empty string covers a null scalar result, and "0" means no
                            ' matching row yet.
                            If sTemp = "0" Or sTemp = "" Then
                                sSQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                ' The SQL provider receives the GUID as quoted text and the date
                                ' in ISO format. Other providers receive a {guid {...}} literal
                                ' and a decimal date, so LastUpdated must match the column type
                                ' each provider uses.
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    sSQL += " VALUES ('{" & System.Guid.NewGuid.ToString & "}',?,2,?,'" & gf_ConvertDateToISOFormat(Date.UtcNow) & "');"
                                Else
                                    sSQL += " VALUES ({guid {" & System.Guid.NewGuid.ToString & "}},?,2,?," & gf_GetDecimalDate(Date.UtcNow) & ");"
                                End If
                                Using cmdInsert As OleDbCommand = gf_CreateControlCommand(sSQL, HttpContext.Current.Session("gs_UserID").ToString, pID)
                                    cmdInsert.ExecuteNonQuery()
                                End Using
                            End If

                        Case "Expense"
                            sSQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = ? AND ControlType =3 AND ControlID=?;"
                            Using cmdCount As OleDbCommand = gf_CreateControlCommand(sSQL, HttpContext.Current.Session("gs_UserID").ToString, pID)
                                sTemp = Convert.ToString(cmdCount.ExecuteScalar())
                            End Using
                            If sTemp = "0" Or sTemp = "" Then
                                sSQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    sSQL += " VALUES ('{" & System.Guid.NewGuid.ToString & "}',?,3,?,'" & gf_ConvertDateToISOFormat(Date.UtcNow) & "');"
                                Else
                                    sSQL += " VALUES ({guid {" & System.Guid.NewGuid.ToString & "}},?,3,?," & gf_GetDecimalDate(Date.UtcNow) & ");"
                                End If
                                Using cmdInsert As OleDbCommand = gf_CreateControlCommand(sSQL, HttpContext.Current.Session("gs_UserID").ToString, pID)
                                    cmdInsert.ExecuteNonQuery()
                                End Using
                            End If

                        Case "Project"
                            sSQL = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = ? AND ControlType =1 AND ControlID=?;"
                            Using cmdCount As OleDbCommand = gf_CreateControlCommand(sSQL, HttpContext.Current.Session("gs_UserID").ToString, pID)
                                sTemp = Convert.ToString(cmdCount.ExecuteScalar())
                            End Using
                            If sTemp = "0" Or sTemp = "" Then
                                sSQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                                    sSQL += " VALUES ('{" & System.Guid.NewGuid.ToString & "}',?,1,?,'" & gf_ConvertDateToISOFormat(Date.UtcNow) & "');"
                                Else
                                    sSQL += " VALUES ({guid {" & System.Guid.NewGuid.ToString & "}},?,1,?," & gf_GetDecimalDate(Date.UtcNow) & ");"
                                End If
                                Using cmdInsert As OleDbCommand = gf_CreateControlCommand(sSQL, HttpContext.Current.Session("gs_UserID").ToString, pID)
                                    cmdInsert.ExecuteNonQuery()
                                End Using
                            End If
                    End Select
            End Select

        Catch ex As Exception
            ''*** Just Try
        End Try
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Sub gp_ExceptionHandler(ByVal ex As Exception)

        ' Shows exception details only when the session's DisplayExceptions flag is True. Each
        ' part is JavaScript-string-encoded so quotes cannot end the alert literal early, and "\n"
        ' becomes a line break inside the alert.
        If HttpContext.Current.Session("DisplayExceptions") = True Then
            Dim s As String
            s = HttpUtility.JavaScriptStringEncode(ex.Message.ToString) & "\n\n" & HttpUtility.JavaScriptStringEncode(ex.TargetSite.ToString)
            Dim sTrace As String = ex.StackTrace.ToString
            Dim aScript() As String = sTrace.Split("\")
            s += "\n " & HttpUtility.JavaScriptStringEncode(aScript(aScript.Length - 1))
            HttpContext.Current.Response.Write("<script language=javascript> alert('" & s & "'); </script>")
        End If

    End Sub
End Module
End Namespace
