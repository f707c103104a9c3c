Imports System.Web
Imports System.Web.SessionState
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Module ControlHoursChecker
#Region "Check Control Hours Units"
    ''' <summary>
    ''' Looks up the control amount of hours (time, IsExpense 0) or units (expense, IsExpense -1)
    ''' that EmployeeProjectData sets for a project, employee or vendor and activity or expense ID
    ''' on a date, and how much is already logged against it. It tries four matches in order:
    ''' direct, item group, employee group, then both groups together. It stops at the first match
    ''' whose summed Units is above zero. That match fills ControlHoursUnits, sets
    ''' ControlHoursUnitsPresent and sums the matching TimeEntry or ExpenseLog rows in its date
    ''' window into HoursUnitsAlreadyLogged. The session's gs_DataProvider picks the literal syntax,
    ''' and cnGlobal supplies the connection.
    ''' </summary>
    Public Sub gp_CheckControlHoursUnits(ByVal session As HttpSessionState, ByVal strProjectID As String, _
            ByVal strEmpVendID As String, ByVal strID As String, ByVal IsExpense As Integer, _
            ByRef HoursUnitsAlreadyLogged As Double, ByRef ControlHoursUnits As Double, _
            ByRef ControlHoursUnitsPresent As Boolean, ByVal strTEELID As String, _
            ByVal pDate As String)
        Try
            ' Under the SQL provider an empty strTEELID (or Nothing, which VB compares equal to
            ' "") is swapped for a fixed GUID string. The later strTEELID <> "" tests then still
            ' append the TEID/ELID exclusion clause. Reading gs_DataProvider with ToString means
            ' the session must hold that key, or this line throws and the Catch rethrows.
            If (session.Item("gs_DataProvider").ToString.Trim.ToUpper = "SQL" AndAlso strTEELID = "") Then
                strTEELID = "00000000-0000-0000-0000-000000000000"
            End If

            ' Each single quote is doubled before the value is concatenated into a quoted SQL
            ' literal, so a quote inside an ID does not end the literal early. Only the Nothing
            ' case is skipped here, but the query builders below call Trim on strProjectID,
            ' strEmpVendID and strID, so those three must not be Nothing.
            If strProjectID IsNot Nothing Then strProjectID = strProjectID.Replace("'", "''")
            If strEmpVendID IsNot Nothing Then strEmpVendID = strEmpVendID.Replace("'", "''")
            If strID IsNot Nothing Then strID = strID.Replace("'", "''")
            If strTEELID IsNot Nothing Then strTEELID = strTEELID.Replace("'", "''")

            Dim oleData As OleDbCommand = Nothing
            ' With no date given, the check runs for today. The string from Today.ToString is
            ' parsed back with CDate below, so it round-trips in the same culture.
            If pDate = "" Then
                pDate = Today.ToString
            End If

            ' Stage one, the direct match. It sums every EmployeeProjectData row for this project,
            ' employee and ID whose StartDate..EndDate range covers pDate. It also returns the
            ' earliest start and latest end among those rows, which become the window for counting
            ' already-logged amounts.
            Dim SQLText As String = "SELECT SUM(Units) as Hours, Min(StartDate) as mStartDate, " & _
                "Max(EndDate) as mEndDate FROM EmployeeProjectData "
            ' IsExpense is embedded as a number, so 0 selects time control rows and -1 expense
            ' rows, matching the flag values tested further down.
            SQLText &= "WHERE ((IsExpense=" & IsExpense & ") AND (ProjectID='" & strProjectID.Trim & "') "
            ' Provider check reads HttpContext.Current.Session rather than the session argument,
            ' so the method expects to run inside a request whose session is the one passed in.
            ' SQL gets quoted date strings, any other provider gets #-delimited dates. A NULL
            ' StartDate or EndDate counts as open-ended on that side.
            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                SQLText = SQLText & "AND (StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR StartDate IS NULL) "
                SQLText = SQLText & "AND (EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EndDate IS NULL) "
            Else
                SQLText = SQLText & "AND (StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR StartDate IS NULL) "
                SQLText = SQLText & "AND (EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EndDate IS NULL) "
            End If
            ' The closing pair of parentheses ends the WHERE group opened after WHERE. The HAVING
            ' that follows filters the single aggregate row.
            SQLText = SQLText & _
            "AND (EmployeeID='" & strEmpVendID.Trim & "') AND (ID='" & strID.Trim & "')) "

            ' Because of HAVING, a zero or negative total (or no matching rows) returns no row at
            ' all. In that case Rows.Count is 0 and control falls through to the next stage
            ' instead of reading a NULL sum.
            SQLText &= "HAVING (Sum(Units) > 0);"
            ' The result table is read only through row 0, since an aggregate without GROUP BY
            ' yields at most one row.
            Dim dtCntrlRec As DataTable = gf_GetDataTable(CType(session.Item("cnGlobal"), OleDbConnection), SQLText, 0, 0, 0, True)
            Dim strControlHoursUnits, strmStartDate, strmEndDate As String
            ' A NULL Hours is treated as "0", so the > 0 test below rejects it. A NULL start or
            ' end falls back to 01/01/1990 or 01/01/2090, so the logged-amount window stays open
            ' on that side.
            If Not dtCntrlRec Is Nothing AndAlso dtCntrlRec.Rows.Count > 0 Then
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("Hours")) Then
                    strControlHoursUnits = CStr(dtCntrlRec.Rows(0).Item("Hours"))
                Else : strControlHoursUnits = "0"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mStartDate")) Then
                    strmStartDate = CStr(dtCntrlRec.Rows(0).Item("mStartDate"))
                Else : strmStartDate = "01/01/1990"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mEndDate")) Then
                    strmEndDate = CStr(dtCntrlRec.Rows(0).Item("mEndDate"))
                Else : strmEndDate = "01/01/2090"
                End If

                ' Second guard on the total. For example, two covering rows with Units 30 and 10
                ' give Hours 40, so ControlHoursUnits becomes 40 and ControlHoursUnitsPresent
                ' becomes True before the logged query runs.
                If CDbl(strControlHoursUnits) > 0 Then
                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CDbl(strControlHoursUnits)

                    'Already Logged Units
                    If IsExpense = 0 Then
                        ' Time case: sums aHours this employee logged on this project for the same
                        ' activity (ActivityID = strID), but only inside the window from the
                        ' earliest StartDate to the latest EndDate of the control rows, not just
                        ' on pDate.
                        SQLText = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry "
                        SQLText &= "WHERE ((ProjectID='" & strProjectID.Trim & "') "
                        SQLText &= "AND (EmployeeID='" & strEmpVendID.Trim & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (TEDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (TEDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (TEDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (TEDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        SQLText = SQLText & "AND ActivityID='" & strID.Trim & "' "
                        ' The entry identified by strTEELID is left out of the sum. Its own hours
                        ' are then not counted twice when it is being re-saved or edited. The SQL
                        ' provider compares against a braced string, the other provider against a
                        ' {guid {...}} literal.
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND TEID <> '{" & strTEELID.Trim & "}' "
                            Else
                                SQLText = SQLText & "AND TEID <> {guid {" & strTEELID.Trim & "}} "
                            End If
                        End If
                        ' Closes the WHERE group opened after WHERE.
                        SQLText &= ");"
                    ElseIf IsExpense = -1 Then
                        ' Expense case: the same window and exclusion logic, applied to ELUnits in
                        ' ExpenseLog and matched on ExpID instead of ActivityID.
                        SQLText = "SELECT SUM(ExpenseLog.ELUnits) FROM ExpenseLog "
                        SQLText = SQLText & "WHERE (ProjectID='" & strProjectID.Trim & "' "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (ELDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (ELDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (ELDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (ELDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        ' Both provider branches append the same employee and ExpID filter. Only
                        ' the ELID literal syntax differs, and the non-SQL branch adds no trailing
                        ' space before the closing parenthesis.
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & _
                            "AND EmployeeID='" & strEmpVendID.Trim & "' AND ExpID='" & strID.Trim & "' "
                            If strTEELID <> "" Then
                                SQLText = SQLText & "AND ELID <> '{" & strTEELID.Trim & "}' "
                            End If
                            SQLText &= ");"
                        Else
                            SQLText = SQLText & _
                            "AND EmployeeID='" & strEmpVendID.Trim & "' AND ExpID='" & strID.Trim & "' "
                            If strTEELID <> "" Then
                                SQLText = SQLText & "AND ELID <> {guid {" & strTEELID.Trim & "}}"
                            End If
                            SQLText &= ");"
                        End If
                    End If

                    ' An empty result string, or Nothing, which VB also compares equal to "",
                    ' leaves the logged amount at 0. A numeric string is converted with CDbl, so a
                    ' non-numeric result would throw and be rethrown.
                    Dim strHrs As String = gf_ExecuteQueryScalar(SQLText, CType(session.Item("cnGlobal"), OleDbConnection))
                    If strHrs <> "" Then
                        HoursUnitsAlreadyLogged = CDbl(strHrs)
                    Else : HoursUnitsAlreadyLogged = 0
                    End If

                    ' The first stage that finds a positive control total decides the outcome. The
                    ' group stages below are never consulted once a direct row exists.
                    Exit Sub
                End If
            End If

            'Second step - check if there are Item Groups containing the ID
            'Here the row is returned only if control hours are testated to the Group ID
            If IsExpense = 0 Then
                ' Stage two, item group. Here EmployeeProjectData.ID holds a group ID, joined to
                ' ActivityGroupDetail.AGID, and the requested activity must be a member of that
                ' group. When several groups qualify, Hours sums them all, while MAX(ID) keeps a
                ' single group ID (AGXGID) for the logged-amount query.
                SQLText = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                SQLText &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "
                ' The inner join drops control rows whose ID is not an activity group, so direct
                ' activity rows already checked in stage one are not picked up again here.
                SQLText &= "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "
                SQLText &= "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                SQLText &= "AND (EmployeeProjectData.EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' Only rows flagged as item groups and not as employee groups are taken, so this
                ' stage matches the employee directly. Rows set for employee groups are left to
                ' stages three and four.
                SQLText = SQLText & "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) " & _
                "AND (ActivityGroupDetail.ActivityID = '" & strID.Trim & "')) "

                ' As in stage one, no row comes back unless the summed Units is above zero.
                SQLText &= "HAVING (Sum(Units) > 0);"
            Else
                ' The expense variant joins ExpenseGroupDetail on XGID and tests membership by
                ' ExpID. Any IsExpense other than 0 lands in this branch.
                SQLText = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                SQLText &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.ID) AS AGXGID FROM EmployeeProjectData "
                SQLText &= "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "
                SQLText &= "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                SQLText &= "AND (EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                SQLText = SQLText & "AND (EmployeeProjectData.IsEmployeeGroup = 0) AND (EmployeeProjectData.IsItemGroup <> 0) " & _
                "AND (ExpenseGroupDetail.ExpID = '" & strID.Trim & "')) "

                SQLText &= "HAVING (Sum(Units) > 0);"
            End If

            dtCntrlRec = Nothing

            ' Runs the stage-two query. The table variable from stage one is reused, and the same
            ' row-0 reading and NULL defaults follow.
            dtCntrlRec = gf_GetDataTable(CType(session.Item("cnGlobal"), OleDbConnection), SQLText, 0, 0, 0, True)

            If Not dtCntrlRec Is Nothing AndAlso dtCntrlRec.Rows.Count > 0 Then
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("Hours")) Then
                    strControlHoursUnits = CStr(dtCntrlRec.Rows(0).Item("Hours"))
                Else : strControlHoursUnits = "0"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mStartDate")) Then
                    strmStartDate = CStr(dtCntrlRec.Rows(0).Item("mStartDate"))
                Else : strmStartDate = "01/01/1990"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mEndDate")) Then
                    strmEndDate = CStr(dtCntrlRec.Rows(0).Item("mEndDate"))
                Else : strmEndDate = "01/01/2090"
                End If

                ' A positive group total claims the check. Everything logged under that group
                ' counts, not just the requested activity.
                If CDbl(strControlHoursUnits) > 0 Then
                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CDbl(strControlHoursUnits)

                    'Already Logged Units
                    If IsExpense = 0 Then
                        ' AGXGID is concatenated with "" so that a DBNull becomes an empty string
                        ' instead of failing the CStr conversion.
                        Dim strAGXGID As String = CStr(dtCntrlRec.Rows(0).Item("AGXGID") & "")
                        SQLText = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                        SQLText = SQLText & _
                        "FROM TimeEntry INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                        ' Logged time is summed across every activity that belongs to the chosen
                        ' group. For example, if the group holds activities A and B, the sum
                        ' covers hours booked to both, limited to this project, employee and the
                        ' group rows' date window.
                        SQLText &= "WHERE (ActivityGroupDetail.AGID='" & strAGXGID.Replace("'", "''") & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (TimeEntry.TEDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (TimeEntry.TEDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (TimeEntry.TEDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (TimeEntry.TEDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        ' Same exclusion of the entry being edited, so its current hours are not
                        ' counted as already logged.
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim & "}') "
                            Else
                                SQLText = SQLText & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                            End If
                        End If
                        ' The project and employee filters come last, and the semicolon ends the
                        ' statement. This query has no outer parentheses around the WHERE
                        ' conditions.
                        SQLText = SQLText & _
                        "AND (TimeEntry.ProjectID='" & strProjectID.Trim & "') AND (TimeEntry.EmployeeID='" & strEmpVendID.Trim & "');"
                    ElseIf IsExpense = -1 Then
                        ' Expense twin of the group sum: ExpenseLog rows whose ExpID is in the
                        ' chosen expense group.
                        Dim strXGXGID As String = CStr(dtCntrlRec.Rows(0).Item("AGXGID") & "")
                        SQLText = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                        SQLText = SQLText & _
                        "FROM ExpenseLog INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                        ' This WHERE opens a parenthesis that the final append on this branch
                        ' closes with "));".
                        SQLText &= "WHERE ((ExpenseGroupDetail.XGID='" & strXGXGID.Replace("'", "''") & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim & "}') "
                            Else
                                SQLText = SQLText & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                            End If
                        End If
                        SQLText = SQLText & _
                        "AND (ExpenseLog.ProjectID='" & strProjectID.Trim & "') AND (ExpenseLog.EmployeeID='" & strEmpVendID.Trim & "'));"
                    End If

                    ' Same conversion rule as stage one: an empty scalar gives 0, otherwise CDbl
                    ' of the returned text.
                    Dim strHrs As String = gf_ExecuteQueryScalar(SQLText, CType(session.Item("cnGlobal"), OleDbConnection))
                    If strHrs <> "" Then
                        HoursUnitsAlreadyLogged = CDbl(strHrs)
                    Else : HoursUnitsAlreadyLogged = 0
                    End If

                    ' The item-group match ends the search, so employee-group rows are not checked
                    ' when an item group already applies.
                    Exit Sub
                End If
            End If

            'Third step - check if there are Employee Groups containing the EmployeeID
            'Here the row is returned only if control hours are testated to the Employee Group ID
            If IsExpense = 0 Then
                ' Stage three, employee group. Here EmployeeProjectData.EmployeeID holds an
                ' employee group ID joined to EmployeeGroupDetail.EGID, and the employee must be a
                ' member. The control row's ID must equal the requested activity or expense ID
                ' itself. MAX(EmployeeID) returns one group ID as EGID.
                SQLText = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                SQLText &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "
                SQLText &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "
                SQLText &= "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                SQLText &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' Employee-group rows that are not item groups. Rows with both flags are handled
                ' in the final stage.
                SQLText = SQLText & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) " & _
                "AND (EmployeeProjectData.ID = '" & strID.Trim & "')) "

                SQLText &= "HAVING (Sum(Units) > 0);"
            Else
                ' The expense variant differs only in IsExpense = -1. It uses the same
                ' employee-group join and the direct ID match.
                SQLText = "SELECT Sum(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                SQLText &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID FROM EmployeeProjectData "
                SQLText &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID "
                SQLText &= "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                SQLText &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                SQLText = SQLText & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup = 0) " & _
                "AND (EmployeeProjectData.ID = '" & strID.Trim & "')) "

                SQLText &= "HAVING (Sum(Units) > 0);"
            End If

            dtCntrlRec = Nothing
            ' Runs the stage-three query. Its row is read with the same NULL defaults for hours
            ' and dates.
            dtCntrlRec = gf_GetDataTable(CType(session.Item("cnGlobal"), OleDbConnection), SQLText, 0, 0, 0, True)

            If Not dtCntrlRec Is Nothing AndAlso dtCntrlRec.Rows.Count > 0 Then
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("Hours")) Then
                    strControlHoursUnits = CStr(dtCntrlRec.Rows(0).Item("Hours"))
                Else : strControlHoursUnits = "0"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mStartDate")) Then
                    strmStartDate = CStr(dtCntrlRec.Rows(0).Item("mStartDate"))
                Else : strmStartDate = "01/01/1990"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mEndDate")) Then
                    strmEndDate = CStr(dtCntrlRec.Rows(0).Item("mEndDate"))
                Else : strmEndDate = "01/01/2090"
                End If

                ' A positive employee-group total means the limit is shared by the group, so the
                ' logged amount below spans all its members.
                If CDbl(strControlHoursUnits) > 0 Then
                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CDbl(strControlHoursUnits)

                    'Already Logged Units
                    If IsExpense = 0 Then
                        ' EGID is read with & "" so that a NULL group ID becomes an empty string
                        ' before it is embedded.
                        Dim strEGID As String = CStr(dtCntrlRec.Rows(0).Item("EGID") & "")
                        SQLText = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                        SQLText = SQLText & _
                        "FROM TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID "
                        ' Sums hours booked by every employee in the group on this project and
                        ' activity. For example, members X (5 hours) and Y (7 hours) inside the
                        ' window give 12.
                        SQLText &= "WHERE (EmployeeGroupDetail.EGID='" & strEGID.Replace("'", "''") & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (TimeEntry.TEDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (TimeEntry.TEDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (TimeEntry.TEDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (TimeEntry.TEDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim & "}') "
                            Else
                                SQLText = SQLText & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                            End If
                        End If
                        ' The activity filter uses strID directly, because in this stage the
                        ' control row names the activity itself, not a group.
                        SQLText = SQLText & _
                        "AND (TimeEntry.ProjectID='" & strProjectID.Trim & "') AND (TimeEntry.ActivityID='" & strID.Trim & "');"
                    ElseIf IsExpense = -1 Then
                        ' Expense twin: units logged by any group member for this project and
                        ' ExpID within the window.
                        Dim strEGID As String = CStr(dtCntrlRec.Rows(0).Item("EGID") & "")
                        SQLText = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                        SQLText = SQLText & _
                        "FROM ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID "
                        SQLText = SQLText & "WHERE ((EmployeeGroupDetail.EGID='" & strEGID.Replace("'", "''") & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim & "}') "
                            Else
                                SQLText = SQLText & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                            End If
                        End If
                        ' The closing "));" balances the "((" opened in the WHERE above.
                        SQLText = SQLText & _
                        "AND (ExpenseLog.ProjectID='" & strProjectID.Trim & "') AND (ExpenseLog.ExpID ='" & strID.Trim & "'));"
                    End If

                    ' Same scalar conversion as the earlier stages.
                    Dim strHrs As String = gf_ExecuteQueryScalar(SQLText, CType(session.Item("cnGlobal"), OleDbConnection))
                    If strHrs <> "" Then
                        HoursUnitsAlreadyLogged = CDbl(strHrs)
                    Else : HoursUnitsAlreadyLogged = 0
                    End If

                    ' The employee-group match ends the search before the combined stage.
                    Exit Sub
                End If
            End If

            'Finally - check for Employee and Item groups together
            'EmployeeID is in EmployeeGroupDetail and ID is in ActivityGroupDetail or ExpenseGroupDetail
            If IsExpense = 0 Then
                ' Final stage, both groups. The control row's EmployeeID is an employee group
                ' containing the employee, and its ID is an item group containing the activity.
                ' The join is parenthesised, as nested inner joins must be written for the #-date
                ' provider. EGID and AGXGID each take the MAX across qualifying rows.
                SQLText = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                SQLText &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "
                ' The parentheses around the first join keep two INNER JOINs valid in one FROM for
                ' both providers.
                SQLText &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                SQLText &= "INNER JOIN ActivityGroupDetail ON EmployeeProjectData.ID = ActivityGroupDetail.AGID "
                SQLText &= "WHERE ((EmployeeProjectData.IsExpense= 0) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                SQLText &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' Time rows must be flagged as both an employee group and an item group (nonzero
                ' flags).
                SQLText = SQLText & "AND (EmployeeProjectData.IsEmployeeGroup <> 0) AND (EmployeeProjectData.IsItemGroup <> 0) " & _
                "AND (ActivityGroupDetail.ActivityID = '" & strID.Trim & "')) "

                SQLText &= "HAVING (Sum(Units) > 0);"
            Else
                ' Expense variant of the combined lookup, joined through ExpenseGroupDetail on
                ' XGID.
                SQLText = "SELECT SUM(EmployeeProjectData.Units) as Hours, Min(EmployeeProjectData.StartDate) as mStartDate, "
                SQLText &= "Max(EmployeeProjectData.EndDate) as mEndDate, MAX(EmployeeProjectData.EmployeeID) as EGID, MAX(EmployeeProjectData.ID) AS AGXGID FROM (EmployeeProjectData "
                SQLText &= "INNER JOIN EmployeeGroupDetail ON EmployeeProjectData.EmployeeID = EmployeeGroupDetail.EGID) "
                SQLText &= "INNER JOIN ExpenseGroupDetail ON EmployeeProjectData.ID = ExpenseGroupDetail.XGID "
                SQLText &= "WHERE ((EmployeeProjectData.IsExpense= -1) AND (EmployeeProjectData.ProjectID='" & strProjectID.Trim & "') "
                SQLText &= "AND (EmployeeGroupDetail.EmployeeID='" & strEmpVendID.Trim & "') "
                If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= '" & MakeUSDATE(CDate(pDate), False) & "' OR EmployeeProjectData.EndDate IS NULL) "
                Else
                    SQLText = SQLText & "AND (EmployeeProjectData.StartDate <= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.StartDate IS NULL) "
                    SQLText = SQLText & "AND (EmployeeProjectData.EndDate >= #" & MakeUSDATE(CDate(pDate), False) & "# OR EmployeeProjectData.EndDate IS NULL) "
                End If
                ' The expense branch requires both flags to equal -1 rather than just nonzero.
                SQLText = SQLText & "AND (EmployeeProjectData.IsEmployeeGroup = -1) AND (EmployeeProjectData.IsItemGroup = -1) " & _
                "AND (ExpenseGroupDetail.ExpID = '" & strID.Trim & "')) "

                SQLText &= "HAVING (Sum(Units) > 0);"
            End If
            dtCntrlRec = Nothing
            ' Runs the combined query. If it returns no row or a non-positive total, the method
            ' falls through to the no-control result below.
            dtCntrlRec = gf_GetDataTable(CType(session.Item("cnGlobal"), OleDbConnection), SQLText, 0, 0, 0, True)

            If Not dtCntrlRec Is Nothing AndAlso dtCntrlRec.Rows.Count > 0 Then
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("Hours")) Then
                    strControlHoursUnits = CStr(dtCntrlRec.Rows(0).Item("Hours"))
                Else : strControlHoursUnits = "0"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mStartDate")) Then
                    strmStartDate = CStr(dtCntrlRec.Rows(0).Item("mStartDate"))
                Else : strmStartDate = "01/01/1990"
                End If
                If Not IsDBNull(dtCntrlRec.Rows(0).Item("mEndDate")) Then
                    strmEndDate = CStr(dtCntrlRec.Rows(0).Item("mEndDate"))
                Else : strmEndDate = "01/01/2090"
                End If

                If CDbl(strControlHoursUnits) > 0 Then
                    ControlHoursUnitsPresent = True
                    ControlHoursUnits = CDbl(strControlHoursUnits)

                    'Already Logged Units
                    If IsExpense = 0 Then
                        ' Both group IDs are needed: one to widen the sum to all group members and
                        ' one to widen it to all group activities.
                        Dim strEGID As String = CStr(dtCntrlRec.Rows(0).Item("EGID") & "")
                        Dim strAGXGID As String = CStr(dtCntrlRec.Rows(0).Item("AGXGID") & "")
                        SQLText = "SELECT Sum(TimeEntry.aHours) AS SumHours "
                        SQLText &= _
                        "FROM (TimeEntry INNER JOIN EmployeeGroupDetail ON TimeEntry.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                        ' Logged time counts any member of the employee group booking any activity
                        ' of the item group on this project, within the window and excluding the
                        ' entry being edited.
                        SQLText &= "INNER JOIN ActivityGroupDetail ON TimeEntry.ActivityID = ActivityGroupDetail.ActivityID "
                        SQLText &= "WHERE (EmployeeGroupDetail.EGID='" & strEGID.Replace("'", "''") & "') "
                        SQLText &= "AND (ActivityGroupDetail.AGID='" & strAGXGID.Replace("'", "''") & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (TimeEntry.TEDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (TimeEntry.TEDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (TimeEntry.TEDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (TimeEntry.TEDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND (TimeEntry.TEID <> '{" & strTEELID.Trim & "}') "
                            Else
                                SQLText = SQLText & "AND (TimeEntry.TEID <> {guid {" & strTEELID.Trim & "}}) "
                            End If
                        End If
                        ' No employee or activity filter is added here; the two group joins
                        ' already define who and what is counted.
                        SQLText = SQLText & _
                        "AND (TimeEntry.ProjectID='" & strProjectID.Trim & "');"
                    ElseIf IsExpense = -1 Then
                        ' Expense twin: any member of the employee group logging any expense item
                        ' of the expense group.
                        Dim strEGID As String = CStr(dtCntrlRec.Rows(0).Item("EGID") & "")
                        Dim strXGXGID As String = CStr(dtCntrlRec.Rows(0).Item("AGXGID") & "")
                        SQLText = "SELECT Sum(ExpenseLog.ELUnits) AS SumUnits "
                        SQLText &= _
                        "FROM (ExpenseLog INNER JOIN EmployeeGroupDetail ON ExpenseLog.EmployeeID = EmployeeGroupDetail.EmployeeID) "
                        SQLText &= "INNER JOIN ExpenseGroupDetail ON ExpenseLog.ExpID = ExpenseGroupDetail.ExpID "
                        ' The opening "((" is closed by the "));" appended after the project
                        ' filter.
                        SQLText &= "WHERE ((EmployeeGroupDetail.EGID='" & strEGID.Replace("'", "''") & "') "
                        SQLText &= "AND (ExpenseGroupDetail.XGID='" & strXGXGID.Replace("'", "''") & "') "
                        If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                            SQLText = SQLText & "AND (ExpenseLog.ELDate >= '" & MakeUSDATE(CDate(strmStartDate), False) & "') "
                            SQLText = SQLText & "AND (ExpenseLog.ELDate <= '" & MakeUSDATE(CDate(strmEndDate), False) & "') "
                        Else
                            SQLText = SQLText & "AND (ExpenseLog.ELDate >= #" & MakeUSDATE(CDate(strmStartDate), False) & "#) "
                            SQLText = SQLText & "AND (ExpenseLog.ELDate <= #" & MakeUSDATE(CDate(strmEndDate), False) & "#) "
                        End If
                        If strTEELID <> "" Then
                            If UCase(HttpContext.Current.Session.Item("gs_DataProvider")) = "SQL" Then
                                SQLText = SQLText & "AND (ExpenseLog.ELID <> '{" & strTEELID.Trim & "}') "
                            Else
                                SQLText = SQLText & "AND (ExpenseLog.ELID <> {guid {" & strTEELID.Trim & "}}) "
                            End If
                        End If
                        ' Only the project narrows the expense sum beyond the two groups and the
                        ' date window.
                        SQLText = SQLText & _
                        "AND (ExpenseLog.ProjectID='" & strProjectID.Trim & "'));"
                    End If

                    ' Same scalar conversion; an empty result counts as nothing logged.
                    Dim strHrs As String = gf_ExecuteQueryScalar(SQLText, CType(session.Item("cnGlobal"), OleDbConnection))
                    If strHrs <> "" Then
                        HoursUnitsAlreadyLogged = CDbl(strHrs)
                    Else : HoursUnitsAlreadyLogged = 0
                    End If

                    ' Leaving here skips the final assignment, so ControlHoursUnitsPresent stays
                    ' True for the combined-group match.
                    Exit Sub
                End If
            End If
            ' Reached only when no stage found a positive control total. HoursUnitsAlreadyLogged
            ' and ControlHoursUnits are not assigned on this path, so the caller's ByRef values
            ' come back unchanged.
            ControlHoursUnitsPresent = False
        Catch ex As Exception
            ' Rethrows with the original stack, so query, conversion or missing-session errors
            ' reach the caller unchanged.
            Throw
        End Try
    End Sub
#End Region

End Module
End Namespace
