' Shared helpers for the web application. gp_cnGlobal reads the connection settings from the file
' named by Session("gs_SettingPath") into session state. It builds an OLE DB connection string for
' either a Jet data file or a SQL Server database, and keeps one OleDbConnection per session in
' Session("cnGlobal"). gp_CheckRetainer and gf_ConvertWeekDayToNumber work through that stored
' connection, so gp_cnGlobal must run first. gf_ConvertTimeInToDecimal turns an hours:minutes
' string into a decimal using the module-wide gs_DecimalSeperator. Configuration and open failures
' end the response with an HTML error page instead of returning to the caller.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports RenneLin.DBCommon


Namespace RenneLin
Partial Public Module ControlHoursChecker
    ''' <summary>
    ''' Because this is a field of a Module, it holds one value shared by every session and request,
    ''' not one per user. gf_ConvertTimeInToDecimal puts it between the whole hours and the minutes.
    ''' If it is still Nothing, the parts are joined with nothing between them, so "4:25" would
    ''' become 442.
    ''' </summary>
    Public gs_DecimalSeperator As String 'used to know about the decimal seperator

    ''' <summary>
    ''' Every call re-reads all settings and rebuilds the connection string before acting on Flag,
    ''' so a changed settings file takes effect on the next call. With Flag True it leaves an open
    ''' connection in Session("cnGlobal"), by reusing, reopening or replacing the stored one.
    ''' </summary>
    Public Sub gp_cnGlobal(Optional ByVal Flag As Boolean = True)
        'This procedure maintains a connection to database. when Flag = True and the connection is closed, it opens the connection. 
        'When Flag = False and the Connection is open, it closes the connection. Flag is always set true when not specified.
        Dim strMessage As String = "" 'Holds the error message.
        Dim strDesc As String = "" 'Holds the detailed description.

        ' These session values are overwritten on each call. The Jet password, the product code
        ' and the SQL password pass through DoDecrypt before they are stored.
        HttpContext.Current.Session("gs_DataProvider") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataProvider", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("DBName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DBName", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("Password") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "Password",
                                                                                          HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("ProdCode") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProdCode",
                                                                                          HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("gs_ServerName") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ServerName", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_InitialCatalog") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "InitialCatalog", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_saUID") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UID", HttpContext.Current.Session("gs_SettingPath"))
        HttpContext.Current.Session("gs_saPWD") = DoDecrypt(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "PWD", HttpContext.Current.Session("gs_SettingPath")))
        HttpContext.Current.Session("UseWinAuth") = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))

        ' The provider name is upper-cased, so "jet" or "Jet" also selects the Jet branch. Any
        ' other value, including an empty one, builds a SQLOLEDB string.
        Select Case UCase(HttpContext.Current.Session("gs_DataProvider"))
            Case "JET"
                Dim gsJetPWD As String = HttpContext.Current.Session("Password")
                HttpContext.Current.Session("gs_ConnectString") = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & HttpContext.Current.Session("DBName") & ";Jet OLEDB:Database Password=" & gsJetPWD

            Case Else
                ' A blank UseWinAuth counts as "0", which gives a SQL login with the UID and PWD
                ' settings. Any other value switches to integrated Windows security, and UID and
                ' PWD are left out of the string.
                Dim UseWinAuth As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "UseWinAuth", HttpContext.Current.Session("gs_SettingPath"))
                If UseWinAuth.Trim = "" Then
                    UseWinAuth = "0"
                End If
                If UseWinAuth.Trim = "0" Then
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";User ID=" & HttpContext.Current.Session("gs_saUID") & ";Password=" & HttpContext.Current.Session("gs_saPWD")
                Else
                    HttpContext.Current.Session("gs_ConnectString") = "Provider=SQLOLEDB;Data Source=" & HttpContext.Current.Session("gs_ServerName") & ";Initial Catalog=" & HttpContext.Current.Session("gs_InitialCatalog") & ";Integrated Security = SSPI;"
                End If


        End Select
        ' A missing product code stops the request here, before any open is tried. Response.End
        ' ends the request, so nothing after it runs for this page.
        If HttpContext.Current.Session("gs_ConnectString") = "" Or HttpContext.Current.Session("ProdCode") = "" Then
            strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                ' Passwords are masked before the connection string appears on the error page.
                ' Both the SQL and the Jet password are replaced with *****, and the second
                ' replace works on the text the first one already masked. If neither password is
                ' set, strDesc stays empty and no connection string is shown.
                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                    strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                End If
                If HttpContext.Current.Session("Password") <> "" Then
                    strDesc = If(strDesc <> "", strDesc, HttpContext.Current.Session("gs_ConnectString").ToString).Replace(HttpContext.Current.Session("Password").ToString, "*****")
                End If

            Else
                strDesc = ""
            End If
            strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
            strMessage += "<b>Product Code:-</b>  " & HttpContext.Current.Session("ProdCode") & "<BR><BR>"
            strDesc = "Web Suite is not properly configured, please click on go to Company File Options Link.<br>If the problem still persists, please Contact Technical Support for more Assistance. "
            ' Appending "" turns a missing strAdminPage session value into an empty string for the
            ' link on the error page.
            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage") & ""))
            HttpContext.Current.Response.End()
            Exit Sub
        End If

        If Flag Then
            ' A connection already in the session is reused only when it was built from the same
            ' connection string; otherwise a new one replaces it.
            If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                'Connection opened
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).ConnectionString = HttpContext.Current.Session("gs_ConnectString") Then
                    ' A matching but closed connection, such as one closed by a Flag False call,
                    ' is reopened in place. Any exception ends the request with a page showing the
                    ' masked string and the exception message.
                    If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Closed Then
                        Try
                            CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Open()
                        Catch ex As Exception
                            strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                            strDesc = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                                If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                                    If HttpContext.Current.Session("Password") <> "" Then
                                        strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                    End If
                                Else
                                    If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                        strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                    End If
                                End If
                            Else
                                strDesc = ""
                            End If
                            strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
                            strMessage += "Error Message:-  " & ex.Message & "<BR><BR><BR>"
                            System.Diagnostics.Trace.TraceError(ex.ToString())
                            strDesc = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage").ToString))
                            HttpContext.Current.Response.End()
                        End Try
                    End If
                Else
                    ' The new connection is opened before the old one is disposed. If the open
                    ' throws an OleDbException, the old connection object stays in the session and
                    ' the error page is written instead.
                    Dim cnGlobal As New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                    Try
                        'Connection string changed
                        cnGlobal.Open()
                        CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Dispose()
                        HttpContext.Current.Session("cnGlobal") = cnGlobal
                    Catch oleEx As OleDbException
                        strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                        strDesc = ""
                        If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                            If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                                If HttpContext.Current.Session("Password") <> "" Then
                                    strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            End If
                        Else
                            strDesc = ""
                        End If
                        strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
                        strMessage += "Error Message:-  " & oleEx.Message & "<BR><BR><BR>"
                        System.Diagnostics.Trace.TraceError(oleEx.ToString())
                        strDesc = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                        HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage").ToString))
                        HttpContext.Current.Response.End()
                    End Try
                End If
            Else
                ' This session has no connection yet, so a fresh one is opened and stored only
                ' after the open succeeds.
                Dim cnGlobal As New OleDbConnection(HttpContext.Current.Session("gs_ConnectString"))
                Try
                    'Connection not created
                    cnGlobal.Open()
                    HttpContext.Current.Session("cnGlobal") = cnGlobal
                Catch oleEx As OleDbException
                    ' Two known login failures get their own advice, matched by text in the
                    ' provider's message: a wrong Jet data file password and a failed SQL Server
                    ' login. Each ends the request, and a message matching neither falls through
                    ' to the generic page below.
                    If HttpContext.Current.Session("gs_DataProvider") = "JET" Then
                        If oleEx.Message.ToLower().Contains("not a valid password") Then
                            strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                            strDesc = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then

                                If HttpContext.Current.Session("Password") <> "" Then
                                    strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                                End If
                            Else
                                strDesc = ""
                            End If
                            strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
                            strMessage += "Your data file password is incorrect. "
                            strDesc = "If you are administrator, please click on below link and open your existing data file."""
                            strDesc += "To open data file, you will be prompted with Windows Authentication Login.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage").ToString))
                            HttpContext.Current.Response.End()
                        End If

                    Else
                        If oleEx.Message.ToLower().Contains("login failed for user") Then
                            strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                            strDesc = ""
                            If HttpContext.Current.Session("gs_ConnectString") <> "" Then

                                If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                    strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                                End If
                            Else
                                strDesc = ""
                            End If
                            strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
                            strMessage += "Your database password is incorrect. "
                            strDesc = "If you are administrator, please click on below link and open your existing data file."""
                            strDesc += "To open database screen, you will be prompted with Windows Authentication Logon Dialog.<BR>"
                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage").ToString))
                            HttpContext.Current.Response.End()
                        End If
                    End If

                    ' This is the generic OleDbException page, reached when the message matched
                    ' neither known login failure; the full exception also goes to the trace log.
                    strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                    strDesc = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        strDesc = ""
                    End If
                    strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
                    strMessage += "Error Message:-  " & oleEx.Message & "<BR><BR><BR>"
                    System.Diagnostics.Trace.TraceError(oleEx.ToString())
                    strDesc = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage").ToString))
                    HttpContext.Current.Response.End()
                Catch ex As Exception
                    strMessage = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                    strDesc = ""
                    If HttpContext.Current.Session("gs_ConnectString") <> "" Then
                        If HttpContext.Current.Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
                            If HttpContext.Current.Session("Password") <> "" Then
                                strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("Password").ToString, "*****")
                            End If
                        Else
                            If HttpContext.Current.Session("gs_saPWD") <> "" Then
                                strDesc = HttpContext.Current.Session("gs_ConnectString").ToString.Replace(HttpContext.Current.Session("gs_saPWD").ToString, "*****")
                            End If
                        End If
                    Else
                        strDesc = ""
                    End If
                    strMessage = strMessage & "Database Connection String : " & strDesc & "<BR>"
                    strMessage += "Error Message:-  " & ex.Message & "<BR><BR><BR>"
                    System.Diagnostics.Trace.TraceError(ex.ToString())
                    strDesc = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"
                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strMessage, strDesc, HttpContext.Current.Session("strAdminPage").ToString))
                    HttpContext.Current.Response.End()
                End Try
            End If
        Else
            ' Closing keeps the object in Session("cnGlobal"), so later callers still find it, and
            ' the Flag True path reopens it when the connection string is unchanged.
            If HttpContext.Current.Session("cnGlobal") IsNot Nothing Then
                If CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).State = ConnectionState.Open Then
                    CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection).Close()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the retainer balance left for a project: retainer payments received, minus retainer
    ''' amounts already applied on invoices, minus the value of billable time still in draft. For
    ''' example, payments of 1000, 300 applied and two draft hours at 50 give 1000 - 300 - 100 =
    ''' 600. It needs the session connection opened by gp_cnGlobal, and any exception leaves the
    ''' function value at its default of 0.
    ''' </summary>
    Function gp_CheckRetainer(ByVal project As String) As Double
        Try
            Dim cmdWrk As New OleDbCommand
            Dim strTRT As String
            Dim sumOfPayAmt As Double
            Dim sumOfRetAmtApplied As Double
            Dim RetainerAmtLeft As Double
            ' Single quotes are doubled so that a project ID such as AB'C stays inside the quoted
            ' SQL literal.
            Dim strProject As String = Replace(project, "'", "''")
            'find sum of retainer amt
            With cmdWrk
                .CommandType = CommandType.Text
                .Connection = HttpContext.Current.Session("cnGlobal")
                .CommandTimeout = 90
            End With
            strTRT = "SELECT Sum(Payment.PayAmt) AS SumOfPayAmt "
            strTRT += "FROM [TransactionTable] INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "
            strTRT += "WHERE TransactionTable.ProjectID ='" & strProject & "' "
            ' Only payments whose PayRetainer flag is -1 are summed. A Sum over no rows gives
            ' DBNull, which is skipped, so the total stays 0.
            strTRT += "AND Payment.PayRetainer=-1;"
            cmdWrk.CommandText = strTRT
            If Not IsDBNull(cmdWrk.ExecuteScalar) Then sumOfPayAmt = CType(cmdWrk.ExecuteScalar(), Double)
            'Find sum of amouny in invRetAmtLeft
            strTRT = "SELECT Sum(TransactionTable.InvRetainerAmtApplied) AS RetAmtApplied "
            strTRT += "From TransactionTable "
            strTRT += "Where (TransactionTable.InvRetainerAmtApplied <> 0) "
            strTRT += "AND (TransactionTable.ProjectID ='" & strProject & "') "
            ' Because of GROUP BY, a project with no applied amounts returns no row at all.
            ' ExecuteScalar then gives Nothing rather than DBNull, which passes the IsDBNull test
            ' and converts to 0.
            strTRT += "GROUP BY TransactionTable.ProjectID;"
            cmdWrk.CommandText = strTRT
            If Not IsDBNull(cmdWrk.ExecuteScalar) Then sumOfRetAmtApplied = CType(cmdWrk.ExecuteScalar(), Double)
            'Get retainer amt left
            RetainerAmtLeft = CDbl(CDec(sumOfPayAmt) - CDec(sumOfRetAmtApplied))
            Dim RetAmtLeft As Double = RetainerAmtLeft
            'Find amount in draft invoices
            strTRT = "SELECT SUM(TEHours*TEBillRate) as Amount FROM TimeEntry "
            strTRT += "WHERE (TEBill = -1) AND (ProjectID = '" & strProject & "') "
            strTRT += "AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = ''));"
            Dim AmtInDraftInvoices As Double = gf_ExecuteQueryScalar(strTRT, HttpContext.Current.Session("cnGlobal"), "Double")
            ' FormatCurrency rounds to the session's No_Decimals places and returns text, and
            ' assigning that text to the Double converts it back to a number. With 2 places, a
            ' balance of 600.456 becomes 600.46.
            RetAmtLeft = FormatCurrency(CDec(RetainerAmtLeft) - CDec(AmtInDraftInvoices), CType(HttpContext.Current.Session("No_Decimals"), Integer))
            gp_CheckRetainer = RetAmtLeft
        Catch Ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Maps the WEEK_WEEKBEGINDAY setting, read through the session connection, to a number from 1
    ''' for Sunday to 7 for Saturday. The same number is also stored in Session("FirstDayOfWeek")
    ''' for later use.
    ''' </summary>
    Function gf_ConvertWeekDayToNumber(ByVal WeekDay As String) As String
        Dim strWeekBeginDay As String = ""
        'Convert weekday to number
        Dim firstDayOfWeekNumber As String = ""
        ' DayNames is always ordered with Sunday first, so the default passed here, DayNames(0),
        ' is the current culture's name for Sunday.
        strWeekBeginDay = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")
        Dim dayNames() As String = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames
        If Trim(strWeekBeginDay) = "" Then
            firstDayOfWeekNumber = dayNames(0)
        Else
            firstDayOfWeekNumber = strWeekBeginDay
        End If
        ' Names are compared in lower case against the current culture's day names, so a setting
        ' of "monday" gives "2" under an English culture. A name in another language, or any
        ' unrecognised text, falls to Case Else and gives "1".
        Select Case firstDayOfWeekNumber.ToLower
            Case dayNames(1).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "2"
                Return "2"
            Case dayNames(2).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "3"
                Return "3"
            Case dayNames(3).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "4"
                Return "4"
            Case dayNames(4).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "5"
                Return "5"
            Case dayNames(5).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "6"
                Return "6"
            Case dayNames(6).ToLower
                HttpContext.Current.Session("FirstDayOfWeek") = "7"
                Return "7"
            Case Else
                HttpContext.Current.Session("FirstDayOfWeek") = "1"
                Return "1"
        End Select
    End Function
    ''' <summary>
    ''' Function to convert strHours 4:25 to decimal 4.42
    ''' </summary>
    ''' <param name="strHours">Hours to be converted e.g. 6:25</param>
    ''' <returns>converted decimal number</returns>
    Public Function gf_ConvertTimeInToDecimal(ByVal strHours As String, Optional ByVal pDecimalPlaces As Short = 2) As Decimal
        ' Minutes become a fraction scaled by 10 to the power pDecimalPlaces. With 3 places,
        ' "4:25" gives 25/60*1000 = 416.67, rounded to 417, for 4.417. The whole-hour part is
        ' copied as text, and the two parts are joined with gs_DecimalSeperator before CDec parses
        ' the result.
        Dim decHours As Long
        Dim decHrCapacity As Double
        Dim strDecimalHours As String
        ' Appending "00" lets a one-digit minute be read as two digits. "4:5" becomes "4:500", so
        ' its minutes read as 50 and give 4.83, and "4:" becomes "4:00", giving 4.00. Text without
        ' a colon is left as it is and ends as 0, either through the exception handler or, for an
        ' empty string, by skipping the If.
        If strHours.Contains(":") Then strHours = strHours & "00"
        Try

            ' Only the two characters after the first colon are read as minutes. Anything past
            ' them, such as the seconds in "4:25:30", is ignored, which gives 4.42.
            If strHours.Length - strHours.IndexOf(":") > 1 Then
                decHrCapacity = CDbl(strHours.Substring(strHours.IndexOf(":") + 1, 2))
                ' CLng rounds to the nearest whole number, so 59 minutes with 2 places gives
                ' 98.33, stored as 98, for x.98.
                decHours = CLng((decHrCapacity / 60) * (10 ^ pDecimalPlaces))
                strDecimalHours = CStr(decHours)
                ' Small fractions are left-padded so they keep their place: 3 minutes give 5,
                ' padded to "05", so "2:03" becomes 2.05.
                If strDecimalHours.Trim.Length < pDecimalPlaces Then
                    strDecimalHours = strDecimalHours.PadLeft(pDecimalPlaces, "0")
                End If
                ' A value above 10^places - 1 only arises from minutes of 60 or more. Its first
                ' digit is split off as a carry and the rest becomes the fraction. The + on the
                ' string and the number then adds numerically: "1:75" gives 125, then "1.25" + 1 =
                ' 2.25.
                If CDbl(strDecimalHours) > ((10 ^ pDecimalPlaces) - 1) Then
                    Dim strToAdd = strDecimalHours.Substring(0, 1)
                    strDecimalHours = strDecimalHours.Substring(1)
                    strDecimalHours = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & _
                                       strDecimalHours
                    strDecimalHours = strDecimalHours + Int(strToAdd)
                Else
                    strDecimalHours = strHours.Substring(0, strHours.IndexOf(":")) & gs_DecimalSeperator & _
                       strDecimalHours
                End If

                If strDecimalHours.Contains(":") Then
                    strDecimalHours = strDecimalHours.Substring(0, strDecimalHours.IndexOf(":"))
                End If
                ' CDec reads the text with the current culture's number format, so the result
                ' depends on gs_DecimalSeperator agreeing with that culture's decimal separator.
                Return CDec(strDecimalHours)
            End If
        Catch ex As Exception
            ' Any parse or substring failure returns 0 instead of raising an error to the caller.
            Return 0
        Finally

        End Try

    End Function
End Module
End Namespace
