#Region "Imports"
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.IO.File
Imports System.Math
Imports System.Web.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports System.Globalization
#End Region

Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page


#Region " Routines "
    ''' <summary>
    ''' Builds the rows of the billing review for the current bill-run session. It first fills nine
    ''' summary tables (posted time, expenses, time and expenses of IsSub employees, project
    ''' transactions, project and client retainers) through one shared command and adapter. It then
    ''' walks PTran, one row per project passing strFilter, and packs each billable project into the
    ''' next free slot of the page's parallel fs_ arrays, handing kept slots to fp_AddData.
    ''' strFilter is spliced raw into the time, expense and PTran WHERE clauses, so it must be a
    ''' boolean SQL fragment valid in all three, which limits it to columns those queries share,
    ''' such as Project columns.
    ''' </summary>
    Private Sub fp_RetrieveBills(ByVal strFilter As String)

        Dim cmData As New OleDb.OleDbCommand
        Dim daData As New OleDb.OleDbDataAdapter

        Dim dsData As New DataSet
        Dim strFrom As String
        Dim strTo As String
        Dim strSQL As String

        Dim strNumberFormat As String
        ' The session number format has its commas turned into dots before it is embedded in the
        ' FORMAT() calls of the non-SQL provider branch; the SQL Server branch rounds with
        ' ROUND/CAST instead and never uses it.
        strNumberFormat = Session("NumberFormat")
        strNumberFormat = strNumberFormat.Replace(",", ".")

        Dim iAllowCount As Integer


        Try

            ' The row counter and the page's billing review table are reset before any query runs,
            ' so a second call in the same request or postback starts from empty page state
            ' instead of appending to the previous run.
            fi_Rows = 0
            f_dtBillingReview.Clear()

            ' Both range ends are converted once and reused verbatim in every date BETWEEN clause
            ' below, the unapproved counts and the extra-work query included, wrapped in
            ' apostrophes for the SQL provider and in # delimiters for the other provider.
            strFrom = MakeUSDATE(txtDateFrom.Text, False)
            strTo = MakeUSDATE(txtDateTo.Text, False)

            ' Single quotes in the user ID are doubled because the ID is only ever placed inside
            ' quoted literals of the employee-control conditions and subqueries below.
            Dim strUserID As String = Strings.Replace(CStr(Session("gs_UserID")), "'", "''")

            ' The command runs on the session's shared connection; later queries reuse this same
            ' command through daData.SelectCommand and only swap its text, so its connection is
            ' set only here.
            With cmData
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With

            'Get  Project information
            strSQL = "SELECT TimeEntry.ProjectID, Sum(TimeEntry.TEHours) AS Hrs, "

            ' Each time entry contributes WUD × hours × rate × (1 + (tax1+tax2+tax3)/100). SQL
            ' Server rounds every product to two decimals after a DECIMAL(14,4) cast, while the
            ' other provider uses FORMAT with the session format. Example: WUD 1, 10 hours, rate
            ' 100 and taxes 5+3+0 give AmtBillable 1080 and ServiceAmt 1000; the loop later turns
            ' the 80 difference into the service tax.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"

                    'Billing for current bill

                    strSQL = strSQL & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS AmtBillable, "

                    'Changed all the extra amount calculations with WUD to then -1 * extra * hrs * rate to make the Extra value negative for Edit TE

                    strSQL = strSQL & "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS ExtraAmount, "
                    ' Extra amounts multiply by -1 × TEXtraWork, so only entries carrying the
                    ' extra flag contribute: with the flag at -1 an entry of 10 hours at 100 adds
                    ' +1000, with 0 it adds nothing. ExtraTaxAmount applies the same sign to the
                    ' tax portion alone, using the tax percentages without the leading 1+.
                    strSQL = strSQL & "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS ExtraTaxAmount , "

                    strSQL = strSQL & "MAX(Project.ClientID) AS ClientID, SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*"
                    ' ClientID goes through MAX only because the query groups by ProjectID.
                    ' AvgofWUD is read in the loop to mark whether any entry in the project had a
                    ' WUD other than 1.
                    strSQL = strSQL & "TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS ServiceAmt, Avg(TimeEntry.WUD) AS AvgofWUD "

                Case Else

                    'Billing for current bill

                    strSQL = strSQL & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    ' The non-SQL branch computes the same four sums as the SQL branch, but each
                    ' product is passed through FORMAT with the dot-separated session format
                    ' before summing, so column names and meanings match across providers.
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & strNumberFormat & "')) AS AmtBillable, "

                    strSQL = strSQL & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" & strNumberFormat & "')) AS ExtraAmount, "
                    strSQL = strSQL & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & strNumberFormat & "')) AS ExtraTaxAmount, "

                    strSQL = strSQL & "MAX(Project.ClientID) AS ClientID, SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*"
                    strSQL = strSQL & "TimeEntry.TEBillRate,'" & strNumberFormat & "')) AS ServiceAmt, Avg(TimeEntry.WUD) AS AvgofWUD "
            End Select

            ' The employee-control test recurs before each query: unless employee control is
            ' skipped, security is off or the user is SUPERVISOR, the FROM clause joins
            ' EmployeeControl to the project and a later clause restricts it to ControlType 1 rows
            ' for this user, so only projects assigned to the user are summed. Both halves of each
            ' query test the same condition; changing one copy and not its partner would leave a
            ' WHERE referring to a table the FROM no longer joins.
            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID )"
                ' EmployeeControl is joined on ControlID = ProjectID, so one project row per
                ' matching control row reaches the grouping; the ControlType and EmployeeID test
                ' added after the WHERE group is what narrows it to the current user.
                strSQL = strSQL & " ON EmployeeControl.ControlID =Project.ProjectID  "
            Else
                'System admin and the supervisor can see all
                strSQL = strSQL & " FROM Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID "
            End If

            ' The WHERE opens an outer parenthesis that stays open through strFilter and is closed
            ' by the TEPosted clause. Entries must be locked to this bill run: status 'L', BRID
            ' equal to the session's run GUID wrapped in braces, and TEBill set. The {guid {...}}
            ' literal form is emitted only when the provider is JET; every other provider gets the
            ' GUID as a quoted string.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strSQL = strSQL & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
                Case Else
                    strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strSQL = strSQL & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
            End Select

            ' Date literal syntax is chosen per provider: apostrophe-quoted for SQL Server,
            ' #-delimited otherwise, matching the format MakeUSDATE produced above.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "((TimeEntry.TEDate) Between '" & strFrom & "' And '" & strTo & "') AND "
                Case Else
                    strSQL = strSQL & "((TimeEntry.TEDate) Between #" & strFrom & "# And #" & strTo & "#) AND "
            End Select

            'add the filter to the SQL
            strSQL = strSQL & strFilter

            ' The double closing parenthesis ends both the TEPosted test and the outer group
            ' opened at WHERE, so only posted entries are summed; both provider arms emit
            ' identical text.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
            End Select

            ' Appended after the outer group is closed, this condition is ANDed with the whole
            ' group and limits EmployeeControl rows to ControlType 1 for the current user.
            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "')"
            End If

            ' Grouping by ProjectID yields at most one PTE row per project, which is why the loop
            ' reads only rows(0) of each Select on this table.
            strSQL = strSQL & " GROUP BY TimeEntry.ProjectID "
            strSQL = strSQL & " ORDER BY TimeEntry.ProjectID; "

            'Every time we pass through this procedure we start out with a new empty data set
            If dsData.Tables("PTE") Is Nothing Then
            Else
                dsData.Tables("PTE").Clear()
            End If

            ' The adapter is bound to the command once here; every later query only replaces
            ' SelectCommand.CommandText before filling its own named table in dsData.
            cmData.CommandText = strSQL
            With daData
                .SelectCommand = cmData
                .Fill(dsData, "PTE")
            End With

            'get count of unapproved time and expense entries
            Dim strCountSQL As String
            ' The unapproved counts run inside their own Try, so a failure while counting does not
            ' stop the billing queries that follow; it only leaves the counts unset.
            Try
                ' The ID range bounds are quote-doubled because they are placed inside quoted
                ' BETWEEN literals in both count queries.
                Dim strIDFrom As String = Strings.Replace(txtIDFrom.Text, "'", "''")
                Dim strIDTo As String = Strings.Replace(txtIDTo.Text, "'", "''")

                ' Under employee control the count joins a subquery of this user's ControlType 1
                ' project IDs, so only assigned projects are counted. Project is LEFT joined, so
                ' entries whose project row is missing are still counted whenever the range filter
                ' does not reference Project columns.
                If Not fb_SkipEmployeeControl And
                    Session("gb_SecurityOn") = True And
                    Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    strCountSQL = " SELECT COUNT(*) FROM (TimeEntry  "
                    strCountSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & strUserID & "') EC "
                    strCountSQL += " ON TimeEntry.ProjectID = EC.ControlID) "
                    strCountSQL += "LEFT JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                    strCountSQL += "WHERE "

                Else
                    ' Without employee control every time entry in the date range is a candidate;
                    ' the same LEFT JOIN to Project supplies the manager and client columns used
                    ' by the range filter.
                    strCountSQL = "SELECT COUNT(*) FROM TimeEntry "
                    strCountSQL += "LEFT JOIN Project On TimeEntry.ProjectID = Project.ProjectID "
                    strCountSQL += "WHERE "
                End If

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        strCountSQL = strCountSQL & "((TimeEntry.TEDate) Between '" & strFrom & "' And '" & strTo & "') "
                    Case Else
                        strCountSQL = strCountSQL & "((TimeEntry.TEDate) Between #" & strFrom & "# And #" & strTo & "#) "
                End Select

                ' The ID range is applied to the column selected in cmbViewBy, compared with
                ' session-defined labels: the project label filters TimeEntry.ProjectID, that
                ' label plus " Manager" filters Project.EmployeeID, and the client label filters
                ' Project.ClientID. Any other selection leaves the count limited by date only.
                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        strCountSQL = strCountSQL & "AND (TimeEntry.ProjectID Between '" & strIDFrom & "' And '" & strIDTo & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        strCountSQL = strCountSQL & "AND (Project.EmployeeID Between '" & strIDFrom & "' And '" & strIDTo & "') "
                    Case Session("Client_CustomLabel")
                        strCountSQL = strCountSQL & "AND (Project.ClientID Between '" & strIDFrom & "' And '" & strIDTo & "') "
                End Select

                ' Unposted means TEPosted is NULL or 0, the complement of the TEPosted = -1 test
                ' used for billing, so this counts entries in the date and ID range that the
                ' billing queries leave out.
                strCountSQL = strCountSQL & "AND (TimeEntry.TEPosted IS NULL OR TimeEntry.TEPosted = 0);"

                fs_UnApprovedTE = ""
                ' The field is cleared just before the query, so if the scalar query throws, the
                ' count stays empty instead of keeping a value from a previous call.
                fs_UnApprovedTE = gf_ExecuteQueryScalar(strCountSQL, Session("cnGlobal"))

                If Not fb_SkipEmployeeControl And
                    Session("gb_SecurityOn") = True And
                    Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    ' The expense count repeats the time-entry count against ExpenseLog, with
                    ' ELDate as the date column and ELPosted as the posted flag.
                    strCountSQL = " SELECT COUNT(*) FROM (ExpenseLog  "
                    strCountSQL += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & strUserID & "') EC "
                    strCountSQL += " ON ExpenseLog.ProjectID = EC.ControlID) "
                    strCountSQL += "LEFT JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "
                    strCountSQL += "WHERE "

                Else
                    strCountSQL = "SELECT COUNT(*) FROM ExpenseLog "
                    strCountSQL += "LEFT JOIN Project On ExpenseLog.ProjectID = Project.ProjectID "
                    strCountSQL += "WHERE "
                End If

                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        strCountSQL = strCountSQL & "((ExpenseLog.ELDate) Between '" & strFrom & "' And '" & strTo & "') "
                    Case Else
                        strCountSQL = strCountSQL & "((ExpenseLog.ELDate) Between #" & strFrom & "# And #" & strTo & "#) "
                End Select

                Select Case cmbViewBy.Text
                    Case Session("gs_Project_CusLabels_0")
                        strCountSQL = strCountSQL & "AND (ExpenseLog.ProjectID Between '" & strIDFrom & "' And '" & strIDTo & "') "
                    Case Session("gs_Project_CusLabels_0") & " Manager"
                        strCountSQL = strCountSQL & "AND (Project.EmployeeID Between '" & strIDFrom & "' And '" & strIDTo & "') "
                    Case Session("Client_CustomLabel")
                        strCountSQL = strCountSQL & "AND (Project.ClientID Between '" & strIDFrom & "' And '" & strIDTo & "') "
                End Select

                ' As for time, unposted expenses are those with ELPosted NULL or 0.
                strCountSQL = strCountSQL & "AND (ExpenseLog.ELPosted IS NULL OR ExpenseLog.ELPosted = 0);"

                fs_UnApprovedEL = ""
                ' Like the time count, the field is emptied first so a thrown query leaves it
                ' empty.
                fs_UnApprovedEL = gf_ExecuteQueryScalar(strCountSQL, Session("cnGlobal"))
            Catch ex As Exception
            End Try


            'Expense Log
            strSQL = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS Exp, "
            strSQL = strSQL & "MAX(Project.ClientID) AS ClientID, "
            ' ELChgAmt is treated as tax-inclusive and the three tax percentages are backed out: a
            ' charge of 108 with taxes 5+3+0 gives ExpAmt 108 / 1.08 = 100. The loop later derives
            ' the expense tax as Exp − ExpAmt, here 8.
            strSQL = strSQL & "Sum(ExpenseLog.ElchgAmt / (1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as ExpAmt, "
            ' Extra expenses use -1 × ELXtra just as the time query uses TEXtraWork, so only
            ' flagged expenses add to ExtraExpAmount, and a flag of -1 makes the contribution
            ' positive.
            strSQL = strSQL & "Sum( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as ExtraExpAmount, "
            ' The extra expense tax takes the pre-tax extra amount above and applies the summed
            ' tax percentages to it: 100 at 8% gives 8.
            strSQL = strSQL & "Sum(( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)))*((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100)) as ExtraExpTaxAmount "

            ' The expense query applies the same employee-control condition as the time query,
            ' joining EmployeeControl on the project in the FROM and restricting it after the
            ' WHERE group.
            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) "
                strSQL = strSQL & " ON  EmployeeControl.ControlID =Project.ProjectID "
            Else
                strSQL = strSQL & " FROM Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID "
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Expenses must be locked to this run: ELBilled 'L', the session BRID, and
                    ' ELPosted set. The group opened here is closed by the parenthesis appended
                    ' after strFilter.
                    strSQL = strSQL & "WHERE (((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)= -1) AND "
                        Case Else
                            strSQL = strSQL & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)= -1) AND "
                    End Select
                Case Else
                    strSQL = strSQL & "WHERE (((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)= -1) AND "
                        Case Else
                            strSQL = strSQL & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)= -1) AND "
                    End Select
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Only expenses marked billable are included; both provider arms emit the same
                    ' text.
                    strSQL = strSQL & "((ExpenseLog.ELBillable)= -1) AND "
                Case Else
                    strSQL = strSQL & "((ExpenseLog.ELBillable)= -1) AND "
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between '" & strFrom & "' And '" & strTo & "') AND "
                Case Else
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between #" & strFrom & "# And #" & strTo & "#) AND "
            End Select

            ' This closing parenthesis ends the group opened at WHERE, so the employee-control
            ' condition appended next is ANDed outside it.
            strSQL = strSQL & strFilter & ") "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "')"
            End If

            ' One PEL row per project results from the grouping, read through rows(0) in the loop.
            strSQL = strSQL & " GROUP BY ExpenseLog.ProjectID "
            strSQL = strSQL & " ORDER BY ExpenseLog.ProjectID; "

            If dsData.Tables("PEL") Is Nothing Then
            Else
                dsData.Tables("PEL").Clear()
            End If
            ' Only the command text changes between fills; connection and command stay shared.
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "PEL")
            End With

            ' VTE repeats the PTE amount formulas under Ven-prefixed names but joins Employee and
            ' keeps only entries whose employee has IsSub = -1, giving per-project totals for
            ' those employees' time.
            strSQL = "SELECT TimeEntry.ProjectID, "
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"

                    'Billing for current bill

                    strSQL = strSQL & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS VenAmtBillable, "

                    'Changed all the extra amount calculations with WUD to then -1 * extra * hrs * rate to make the Extra value negative for Edit TE

                    strSQL = strSQL & "SUM(ROUND(CAST(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS VenExtraAmount, "
                    strSQL = strSQL & "SUM(ROUND(CAST(-1*(TimeEntry.TEXtraWork) *(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)) AS DECIMAL(14,4))," & 2 & ")) AS VenExtraTaxAmount , "
                    strSQL = strSQL & "SUM(ROUND(CAST((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate AS DECIMAL(14,4))," & 2 & ")) AS VenServiceAmt "
                Case Else
                    strSQL = strSQL & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & strNumberFormat & "')) AS VenAmtBillable, "

                    strSQL = strSQL & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" & strNumberFormat & "')) AS VenExtraAmount, "
                    strSQL = strSQL & "SUM(FORMAT(-1 * (TimeEntry.TEXtraWork) * (TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                    strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)),'" & strNumberFormat & "')) AS VenExtraTaxAmount, "

                    strSQL = strSQL & "SUM(FORMAT((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate,'" & strNumberFormat & "')) AS VenServiceAmt "

            End Select

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN ((Project INNER JOIN TimeEntry ON Project.ProjectID = TimeEntry.ProjectID ) INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID)"
                strSQL = strSQL & " ON  EmployeeControl.ControlID = Project.ProjectID "
                ' Here the WHERE starts with the IsSub test and the employee-control condition is
                ' placed before the run-lock group, not after it as in PTE; the resulting row set
                ' is governed by the same conditions.
                strSQL = strSQL & " WHERE Employee.IsSub = -1 AND "
            Else
                'System admin and the supervisor can see all
                strSQL = strSQL & "FROM (Project INNER JOIN TimeEntry on Project.ProjectID = TimeEntry.ProjectID) "
                strSQL = strSQL & "INNER JOIN Employee on TimeEntry.EmployeeID = Employee.EmployeeID "
                strSQL = strSQL & "WHERE Employee.IsSub = -1 AND "
            End If
            ' The user restriction ends with AND because the run-lock group still follows it.
            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= "  (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') AND "
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' The run-lock group opened here is closed by the TEPosted clause after
                    ' strFilter, exactly as in the PTE query.
                    strSQL = strSQL & "(((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}})  AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strSQL = strSQL & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}')  AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
                Case Else
                    strSQL = strSQL & "(((TimeEntry.TEBillStatus)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1) AND "
                        Case Else
                            strSQL = strSQL & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1) AND "
                    End Select
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "((TimeEntry.TEDate) Between '" & strFrom & "' And '" & strTo & "') AND "
                Case Else
                    strSQL = strSQL & "((TimeEntry.TEDate) Between #" & strFrom & "# And #" & strTo & "#) AND "
            End Select

            'add the filter to the SQL
            strSQL = strSQL & strFilter

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                Case Else
                    strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
            End Select

            strSQL = strSQL & " GROUP BY TimeEntry.ProjectID "
            strSQL = strSQL & " ORDER BY TimeEntry.ProjectID; "

            If dsData.Tables("VTE") Is Nothing Then
            Else
                dsData.Tables("VTE").Clear()
            End If
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "VTE")
            End With

            'Expense Log
            strSQL = "SELECT ExpenseLog.ProjectID, SUM(ExpenseLog.ELChgAmt) AS VenExp, "
            ' VEL mirrors PEL for expenses of IsSub = -1 employees, backing taxes out the same
            ' way; it has no extra-tax sum.
            strSQL = strSQL & "Sum(ExpenseLog.ElchgAmt/(1 + ((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExpAmt, "
            strSQL = strSQL & "Sum( -1 * ExpenseLog.ELXtra * ExpenseLog.ElchgAmt / (1+((ExpenseLog.ElTax1+ExpenseLog.ElTax2+ExpenseLog.ElTax3)/100))) as VenExtraExpAmount "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN ((Project INNER JOIN ExpenseLog ON Project.ProjectID = ExpenseLog.ProjectID ) INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID )"
                strSQL = strSQL & " ON  EmployeeControl.ControlID = Project.ProjectID "
                ' The WHERE again opens with the IsSub test, followed by the optional user
                ' restriction and then the run-lock group.
                strSQL = strSQL & " WHERE Employee.IsSub = -1 AND "
            Else
                'System admin and the supervisor can see all
                strSQL = strSQL & "FROM (Project INNER JOIN ExpenseLog on Project.ProjectID = ExpenseLog.ProjectID) "
                strSQL = strSQL & "INNER JOIN Employee on ExpenseLog.EmployeeID = Employee.EmployeeID "
                strSQL = strSQL & "WHERE Employee.IsSub = -1 AND "
            End If
            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') AND "
            End If
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "(((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)=-1) AND "
                        Case Else
                            strSQL = strSQL & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)=-1) AND "
                    End Select
                Case Else
                    strSQL = strSQL & "(((ExpenseLog.ELBilled)='L') AND "
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "JET"
                            strSQL = strSQL & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((ExpenseLog.ELPosted)=-1) AND "
                        Case Else
                            strSQL = strSQL & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND ((ExpenseLog.ELPosted)=-1) AND "
                    End Select
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "((ExpenseLog.ELBillable)=-1) AND "
                Case Else
                    strSQL = strSQL & "((ExpenseLog.ELBillable)=-1) AND "
            End Select

            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between '" & strFrom & "' And '" & strTo & "') AND "
                Case Else
                    strSQL = strSQL & "((ExpenseLog.ELDate) Between #" & strFrom & "# And #" & strTo & "#) AND "
            End Select

            ' The appended parenthesis closes the run-lock group; the user restriction was already
            ' placed before it.
            strSQL = strSQL & strFilter & ") "

            strSQL = strSQL & " GROUP BY ExpenseLog.ProjectID "
            strSQL = strSQL & " ORDER BY ExpenseLog.ProjectID;"

            If dsData.Tables("VEL") Is Nothing Then
            Else
                dsData.Tables("VEL").Clear()
            End If
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "VEL")
            End With

            'Project Transaction
            strSQL = "SELECT SUM(TransactionTable.TransactionPayAmtApplied) AS AmtPaid, "
            ' PTran collects to-date totals per project from TransactionTable. AmtOwed is computed
            ' in SQL as billed minus payments applied; for a project with no transactions every
            ' SUM is NULL, and the loop substitutes "0" or recomputes owed from the defaults.
            strSQL = strSQL & "SUM(TransactionTable.TransactionInvBillAmt) AS AmtBilled, (Sum(TransactionTable.TransactionInvBillAmt))-(Sum(TransactionTable.TransactionPayAmtApplied)) AS AmtOwed, "
            strSQL = strSQL & "SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, SUM(TransactionTable.ExpAmt) AS ExpAmtBilledtoDate, "
            strSQL = strSQL & "SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
            strSQL = strSQL & "SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
            strSQL = strSQL & "SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "

            strSQL = strSQL & "SUM(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate, "

            strSQL = strSQL & "SUM(TransactionTable.RetainageAmount) AS RetainageAmountToDate, "
            strSQL = strSQL & "SUM(TransactionTable.FixedFee) AS FixedFeeToDate, "
            strSQL = strSQL & "SUM(TransactionTable.RetainagePayAmt) AS RetainagePayAmtToDate, "

            strSQL = strSQL & "SUM(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate, "

            strSQL = strSQL & "SUM(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate, "

            strSQL = strSQL & "SUM(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate, "

            ' Project attributes are wrapped in MAX or MIN only to satisfy the GROUP BY
            ' Project.ProjectID; all rows of a group share the project ID, so each aggregate
            ' returns that project's value.
            strSQL = strSQL & "Max(Project.ClientID) AS ClientID, Max(Project.CliConID) as CliConID, Max(Project.EmployeeID) AS ProjMgr, "
            strSQL = strSQL & "Min(Project.Joint_Invoice) AS Joint_Invoice, Max(Project.PercentComplete) AS PercentComplete, "
            strSQL = strSQL & "Max(Project.ProjectBillSchedRecurrAmt) AS RecurrAmt, Max(Project.ProjectBillSchedFreq) "
            strSQL = strSQL & "AS BSFreq, Project.ProjectID AS ProjID, Max(Project.ProjectName) AS Description, Max(Project.ProjectPONum) as ProjectPONum, "
            strSQL = strSQL & "Max(Project.ProjectConType) AS ConType, Max(Project.ProjectConAmt) AS ConAmt, Max(Project.DueDate) AS DueDate, "

            ' On SQL Server TermID and CurrencyID are converted to VARCHAR(40) before MAX, so the
            ' loop receives them as text on both providers.
            If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                strSQL = strSQL & "Max(CONVERT(VARCHAR(40),Project.TermID)) as TermID, Max(CONVERT(VARCHAR(40),Project.CurrencyID)) as CurrencyID, "
            Else
                strSQL = strSQL & "Max(Project.TermID) as TermID, Max(Project.CurrencyID) as CurrencyID, "
            End If

            strSQL = strSQL & "Max(Project.MainServiceTax) as MainServiceTax, Max(Project.MainExpenseTax) as MainExpenseTax, Max(Project.SelectionFlag) AS SelectionFlag "


            ' Project is LEFT joined to TransactionTable so projects without any transactions
            ' still produce a PTran row and can reach the loop.
            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID)"
                strSQL = strSQL & " ON EmployeeControl.ControlID = Project.ProjectID  "
            Else
                strSQL = strSQL & " FROM Project LEFT JOIN TransactionTable ON Project.ProjectID = TransactionTable.ProjectID "
            End If
            ' strFilter gets its own parentheses here because no other condition precedes it in
            ' this query.
            strSQL = strSQL & " WHERE (" & strFilter & ") "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            ' The IS NULL arm keeps projects with no transaction rows, since the LEFT JOIN gives
            ' them NULLs; late-fee invoices are left out of every to-date total.
            strSQL = strSQL & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "

            ' PTran drives the main loop: one row per project, ordered by ProjectID, so slots are
            ' claimed in project order.
            strSQL = strSQL & " GROUP BY Project.ProjectID "
            strSQL = strSQL & " ORDER BY Project.ProjectID; "

            If dsData.Tables("PTran") Is Nothing Then
            Else
                dsData.Tables("PTran").Clear()
            End If
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "PTran")
            End With

            'Retainer Paid
            If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                ' Pay sums retainer payments (PayRetainer = -1) per project through the
                ' transactions that reference each payment; PayID becomes text on SQL Server
                ' before MAX.
                strSQL = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "

            Else
                strSQL = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End If
            strSQL = strSQL & "AS MaxOfClientID, Sum(Payment.PayAmt) AS RetPayAmt, TransactionTable.ProjectID "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                strSQL = strSQL & " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                ' Without employee control Payment is LEFT joined, so retainer payments with no
                ' transaction group under a NULL ProjectID and match no project in the loop.
                strSQL = strSQL & " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If

            strSQL = strSQL & "WHERE (Payment.PayRetainer = -1) "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            strSQL = strSQL & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "


            strSQL = strSQL & " GROUP BY TransactionTable.ProjectID "
            strSQL = strSQL & " ORDER BY TransactionTable.ProjectID;"

            If dsData.Tables("Pay") Is Nothing Then
            Else
                dsData.Tables("Pay").Clear()
            End If
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "Pay")
            End With

            'Retainer Applied project level
            strSQL = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.PRA) AS RetAmtApplied, "
            ' Transac sums per project the PRA and CRA columns of transactions that applied a
            ' retainer (InvRetainerAmtApplied non-zero); the loop reads only RetAmtApplied from
            ' it.
            strSQL = strSQL & "SUM(TransactionTable.CRA) AS ClientRetAmtApplied "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN TransactionTable ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strSQL = strSQL & " FROM TransactionTable "
            End If
            strSQL = strSQL & " WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If
            strSQL = strSQL & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "

            strSQL = strSQL & " GROUP BY TransactionTable.ProjectID "
            strSQL = strSQL & " ORDER BY TransactionTable.ProjectID; "

            If dsData.Tables("Transac") Is Nothing Then
            Else
                dsData.Tables("Transac").Clear()
            End If

            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "Transac")
            End With
            'Retainer Applied project level

            'Retainer Applied client level
            strSQL = "SELECT TransactionTable.ClientID, Sum(TransactionTable.CRA) AS ClientRetAmtApplied "
            ' Transac2 totals CRA per client over every transaction that applied a retainer, with
            ' no employee-control join and no late-fee test, so it reflects all projects of the
            ' client.
            strSQL = strSQL & "FROM TransactionTable WHERE (TransactionTable.InvRetainerAmtApplied <> 0) "

            strSQL = strSQL & "GROUP BY TransactionTable.ClientID "
            strSQL = strSQL & "ORDER BY TransactionTable.ClientID; "

            If dsData.Tables("Transac2") Is Nothing Then
            Else
                dsData.Tables("Transac2").Clear()
            End If
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "Transac2")
            End With
            'Retainer Applied client level

            'Retainer Available Client Level
            If UCase(Session("gs_DataProvider")).ToUpper = "SQL" Then
                ' ClientRetPaid sums client-level retainer payments: only transactions whose
                ' ProjectID is the literal '{CLIENT RETAINER}' marker count, grouped per client.
                strSQL = "SELECT Max(CONVERT(VARCHAR(40),Payment.PayID)) AS MaxOfPayID, Max(Payment.ClientID) "

            Else
                strSQL = "SELECT Max(Payment.PayID) AS MaxOfPayID, Max(Payment.ClientID) "
            End If
            strSQL = strSQL & "AS MaxOfClientID, Sum(Payment.PayAmt) AS ClientRetPayAmt "

            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strSQL = strSQL & " FROM EmployeeControl INNER JOIN (Payment INNER JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID)"
                strSQL = strSQL & " ON EmployeeControl.ControlID = TransactionTable.ProjectID  "
            Else
                strSQL = strSQL & " FROM Payment LEFT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID "
            End If
            ' Because the grouping column TransactionTable.ClientID is not selected, the loop
            ' matches these rows on MaxOfClientID instead.
            strSQL = strSQL & "WHERE (((Payment.PayRetainer) = -1) AND TransactionTable.ProjectID = '{CLIENT RETAINER}') "


            If Not fb_SkipEmployeeControl And
                Session("gb_SecurityOn") = True And
                Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'This section is to control employee access to the projects
                strSQL &= " AND (EmployeeControl.ControlType=1 AND  EmployeeControl.EmployeeID='" & strUserID & "') "
            End If

            strSQL = strSQL & " GROUP BY TransactionTable.ClientID "
            strSQL = strSQL & " ORDER BY TransactionTable.ClientID;"

            If dsData.Tables("ClientRetPaid") Is Nothing Then
            Else
                dsData.Tables("ClientRetPaid").Clear()
            End If
            With daData
                .SelectCommand.CommandText = strSQL
                .Fill(dsData, "ClientRetPaid")
            End With
            'Retainer Available Client Level

            fs_Grp = Nothing
            ' These arrays are dropped and then resized below without Preserve, so no value from
            ' an earlier call survives into this run's slots.
            fs_ProjID = Nothing
            fs_Description = Nothing
            fs_ConType = Nothing
            ContractAmounts = Nothing
            fs_InvNum = Nothing
            fs_DueDate = Nothing

            fs_VenServiceAmt = Nothing
            fs_VenServiceTaxAmt = Nothing
            fs_VenExpAmt = Nothing
            fs_VenExpTaxAmt = Nothing

            fs_HasRules = Nothing
            ServiceRatios = Nothing
            fs_ClientRetAvail = Nothing
            fs_ClientRetApplied = Nothing
            fs_ActualServiceAmt = Nothing
            fs_PONum = Nothing
            fs_Memo2 = Nothing
            fs_TermID = Nothing
            fs_CurID = Nothing
            fs_AmtBilled = Nothing
            fs_AmtPaid = Nothing
            fs_AmtOwed = Nothing
            _hours = Nothing
            fs_AmtBillable = Nothing
            fs_Exp = Nothing
            fs_Retainer = Nothing
            fs_Discount = Nothing
            fs_AmtNextDue = Nothing
            fs_Bill = Nothing
            fs_Joint = Nothing
            fs_ClientID = Nothing
            fs_ProjMgr = Nothing
            fs_Row = Nothing
            fs_BillSched = Nothing
            fs_BSDCounter = Nothing
            fs_Memo = Nothing
            fs_RetPaid = Nothing
            fs_RetApply = Nothing
            fs_RetAvail = Nothing
            fs_ExtraAmount = Nothing
            fs_ExtraAmountBilledToDate = Nothing
            fs_ServiceAmt = Nothing
            fs_ExpAmt = Nothing
            fs_ServiceTaxAmt = Nothing
            fs_ExpTaxAmt = Nothing
            fs_ProjJointFlag = Nothing
            fs_InvDate = Nothing
            _clientContractIds = Nothing
            fs_MainServiceTax = Nothing
            fs_MainExpenseTax = Nothing
            fs_MainServiceTaxAmt = Nothing
            fs_MainExpenseTaxAmt = Nothing
            fs_PercentComplete = Nothing
            fs_ServiceAmtBilledtoDate = Nothing
            fs_ExpAmtBilledtoDate = Nothing
            fs_USEDWUD = Nothing
            fs_ServiceTaxAmtBilledtoDate = Nothing
            fs_MSTBilledToDate = Nothing

            fs_METBilledToDate = Nothing

            fs_ExpTaxAmtBilledToDate = Nothing
            fs_RetainageAmt = Nothing
            fs_retainageTillDate = Nothing
            fs_fixedFee = Nothing
            fs_fixedFeeToDate = Nothing
            fs_ProjectFixedFee = Nothing
            fs_MaxRetainageAmt = Nothing
            fs_ExcludeServiceLineTaxes = Nothing
            fs_ExcludeExpenseLineTaxes = Nothing
            fs_ExpensesPartOfContract = Nothing
            fs_SkipCustomInvoiceUpdate = Nothing
            fs_RetainagePayAmtToDate = Nothing
            fs_ExtraTaxAmount = Nothing
            fs_ExtraExpAmount = Nothing
            fs_ExtraExpTaxAmount = Nothing
            fs_ExtraTaxAmtBilledToDate = Nothing

            fs_ExtraExpAmountBilledToDate = Nothing
            fs_ExtraExpTaxAmtBilledToDate = Nothing

            Dim iRowsPT As Long

            iRowsPT = 0
            ' Every array gets an upper bound equal to the PTran row count, one more element than
            ' the loop can use, since iAllowCount rises at most once per PTran row: 5 projects
            ' give bounds 0..5 while at most slots 0..4 are filled.
            iRowsPT = dsData.Tables("PTran").Rows.Count

            ReDim fs_Grp(iRowsPT)
            ReDim fs_ProjID(iRowsPT)
            ReDim fs_Description(iRowsPT)
            ReDim fs_ConType(iRowsPT)
            ReDim ContractAmounts(iRowsPT)
            ReDim fs_InvNum(iRowsPT)
            ReDim fs_DueDate(iRowsPT)

            ReDim fs_VenServiceAmt(iRowsPT)
            ReDim fs_VenServiceTaxAmt(iRowsPT)
            ReDim fs_VenExpAmt(iRowsPT)
            ReDim fs_VenExpTaxAmt(iRowsPT)

            ReDim fs_HasRules(iRowsPT)
            ReDim ServiceRatios(iRowsPT)
            ReDim fs_ClientRetAvail(iRowsPT)
            ReDim fs_ClientRetApplied(iRowsPT)
            ReDim fs_ActualServiceAmt(iRowsPT)
            ReDim fs_PONum(iRowsPT)
            ReDim fs_Memo2(iRowsPT)
            ReDim fs_TermID(iRowsPT)
            ReDim fs_CurID(iRowsPT)
            ReDim fs_AmtBilled(iRowsPT)
            ReDim fs_AmtPaid(iRowsPT)
            ReDim fs_AmtOwed(iRowsPT)
            ReDim _hours(iRowsPT)
            ReDim fs_AmtBillable(iRowsPT)
            ReDim fs_Exp(iRowsPT)
            ReDim fs_Retainer(iRowsPT)
            ReDim fs_Discount(iRowsPT)
            ReDim fs_AmtNextDue(iRowsPT)
            ReDim fs_Bill(iRowsPT)
            ReDim fs_Joint(iRowsPT)
            ReDim fs_ClientID(iRowsPT)
            ReDim fs_ProjMgr(iRowsPT)
            ReDim fs_Row(iRowsPT)
            ReDim fs_BillSched(iRowsPT)
            ReDim fs_BSDCounter(iRowsPT)
            ReDim fs_Memo(iRowsPT)
            ReDim fs_RetPaid(iRowsPT)
            ReDim fs_RetApply(iRowsPT)
            ReDim fs_RetAvail(iRowsPT)
            ReDim fs_ExtraAmount(iRowsPT)
            ReDim fs_ExtraAmountBilledToDate(iRowsPT)
            ReDim fs_ServiceAmt(iRowsPT)
            ReDim fs_ExpAmt(iRowsPT)
            ReDim fs_ServiceTaxAmt(iRowsPT)
            ReDim fs_ExpTaxAmt(iRowsPT)
            ReDim fs_ProjJointFlag(iRowsPT)
            ReDim fs_InvDate(iRowsPT)
            ReDim _clientContractIds(iRowsPT)
            ReDim fs_MainServiceTax(iRowsPT)
            ReDim fs_MainExpenseTax(iRowsPT)
            ReDim fs_MainServiceTaxAmt(iRowsPT)
            ReDim fs_MainExpenseTaxAmt(iRowsPT)
            ReDim fs_PercentComplete(iRowsPT)
            ReDim fs_TotalLabour(iRowsPT)
            ReDim fs_TotalExpense(iRowsPT)
            ReDim fs_ServiceAmtBilledtoDate(iRowsPT)
            ReDim fs_ServiceTaxAmtBilledtoDate(iRowsPT)
            ReDim fs_MSTBilledToDate(iRowsPT)
            ReDim fs_METBilledToDate(iRowsPT)
            ReDim fs_ExpAmtBilledtoDate(iRowsPT)
            ReDim fs_ExpTaxAmtBilledToDate(iRowsPT)
            ReDim fs_USEDWUD(iRowsPT)
            ReDim fs_RetainageAmt(iRowsPT)
            ReDim fs_retainageTillDate(iRowsPT)
            ReDim fs_MaxRetainageAmt(iRowsPT)
            ReDim fs_fixedFee(iRowsPT)
            ReDim fs_fixedFeeToDate(iRowsPT)
            ReDim fs_ProjectFixedFee(iRowsPT)
            ReDim fs_ExcludeServiceLineTaxes(iRowsPT)
            ReDim fs_ExcludeExpenseLineTaxes(iRowsPT)
            ReDim fs_ExpensesPartOfContract(iRowsPT)
            ReDim fs_SkipCustomInvoiceUpdate(iRowsPT)
            ReDim fs_RetainagePayAmtToDate(iRowsPT)
            ReDim fs_ExtraTaxAmount(iRowsPT)
            ReDim fs_ExtraExpAmount(iRowsPT)
            ReDim fs_ExtraExpTaxAmount(iRowsPT)
            ReDim fs_ExtraTaxAmtBilledToDate(iRowsPT)

            ReDim fs_ExtraExpAmountBilledToDate(iRowsPT)
            ReDim fs_ExtraExpTaxAmtBilledToDate(iRowsPT)

            Dim strClientID As String = ""
            Dim iSelectionFlag As Integer
            ' iAllowCount holds the last claimed slot, with -1 meaning none yet. A slot is claimed
            ' at most once per project and released again at the minimum-bill check, so kept slots
            ' stay dense from 0 and fs_Row equals the slot index.
            iAllowCount = -1
            Dim strProjId As String = ""
            For intIdx As Integer = 0 To dsData.Tables("PTran").Rows.Count - 1
                Dim rows() As Data.DataRow
                Dim blnPostedTEorEL As Boolean = False
                ' Both IDs are used only inside quoted filter and SQL text below, so their quotes are doubled here.
                strProjId = Strings.Replace(dsData.Tables("PTran").Rows(intIdx).Item("ProjID") & "", "'", "''")
                strClientID = Strings.Replace(dsData.Tables("PTran").Rows(intIdx).Item("ClientID") & "", "'", "''")
                ' A SelectionFlag of -1 lets the project bypass the minimum-bill cut at the end of
                ' the loop; NULL reads as 0.
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("SelectionFlag")) Then
                    iSelectionFlag = dsData.Tables("PTran").Rows(intIdx).Item("SelectionFlag") & ""
                Else
                    iSelectionFlag = 0
                End If

                ' A project claims a slot as soon as it has run-locked posted time, posted
                ' expenses or a due billing schedule line; blnPostedTEorEL keeps those three
                ' checks to one claim between them.
                If dsData.Tables("PTE").Rows.Count > 0 Then
                    rows = dsData.Tables("PTE").Select("ProjectID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        'Time Entry Amount
                        blnPostedTEorEL = True

                        ' Time is checked first, so when a project has time its slot is claimed
                        ' here and the expense and schedule checks reuse it.
                        iAllowCount = iAllowCount + 1 'incrementing row count

                        If Not IsDBNull(rows(0).Item("AmtBillable")) Then
                            ' FormatNumber gives a two-decimal string in the current culture, e.g.
                            ' 1080 becomes "1,080.00"; later parsing uses NumberStyles.Currency,
                            ' which accepts the group separator.
                            fs_AmtBillable(iAllowCount) = FormatNumber(rows(0).Item("AmtBillable"), 2)
                        Else
                            fs_AmtBillable(iAllowCount) = "0"
                        End If

                        If Not IsDBNull(rows(0).Item("Hrs")) Then
                            _hours(iAllowCount) = rows(0).Item("Hrs")
                        Else
                            _hours(iAllowCount) = "0"
                        End If

                        If Not IsDBNull(rows(0).Item("ServiceAmt")) Then
                            fs_ServiceAmt(iAllowCount) = FormatNumber(rows(0).Item("ServiceAmt"), 2)
                            ' The actual posted service amount is kept apart because recurring and
                            ' schedule rules overwrite fs_ServiceAmt; ServiceRatios compares the
                            ' two.
                            fs_ActualServiceAmt(iAllowCount) = fs_ServiceAmt(iAllowCount)
                        Else
                            fs_ServiceAmt(iAllowCount) = "0"
                            fs_ActualServiceAmt(iAllowCount) = "0"
                        End If

                        ' The ratio defaults to 1, billed service equal to posted service; it is
                        ' reset again after the defaults below and changes only for recurring or
                        ' scheduled billing.
                        ServiceRatios(iAllowCount) = "1"

                        If Not IsDBNull(rows(0).Item("AvgofWUD")) Then
                            ' Any average WUD other than exactly 1 marks the slot "-1": entries at
                            ' 0.8 and 1.0 average 0.9 and mark it, while all entries at 1 give
                            ' "0".
                            If rows(0).Item("AvgofWUD") <> 1 Then
                                fs_USEDWUD(iAllowCount) = "-1"
                            Else
                                fs_USEDWUD(iAllowCount) = "0"
                            End If
                        Else
                            fs_USEDWUD(iAllowCount) = "0"
                        End If

                        If Not IsDBNull(rows(0).Item("ExtraAmount")) Then
                            fs_ExtraAmount(iAllowCount) = rows(0).Item("ExtraAmount")
                        Else
                            fs_ExtraAmount(iAllowCount) = "0"
                        End If
                        If Not IsDBNull(rows(0).Item("ExtraTaxAmount")) Then
                            fs_ExtraTaxAmount(iAllowCount) = rows(0).Item("ExtraTaxAmount")
                        Else
                            fs_ExtraTaxAmount(iAllowCount) = "0"
                        End If

                        ' Service tax is the billable total minus the pre-tax service amount, e.g.
                        ' 1,080.00 − 1,000.00 = 80.
                        fs_ServiceTaxAmt(iAllowCount) = CDec(fs_AmtBillable(iAllowCount)) - CDec(fs_ServiceAmt(iAllowCount))

                    End If
                End If

                ' The row count is used as a Boolean here; any non-zero count enters the lookup.
                If dsData.Tables("PEL").Rows.Count Then
                    rows = dsData.Tables("PEL").Select("ProjectID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        'Expense Log Amount
                        If Not blnPostedTEorEL Then
                            ' An expense-only project claims its slot here; a project that already
                            ' claimed one for time keeps that slot.
                            iAllowCount = iAllowCount + 1 'incrementing row count
                            blnPostedTEorEL = True
                        End If

                        If Not IsDBNull(rows(0).Item("Exp")) Then
                            fs_Exp(iAllowCount) = rows(0).Item("Exp")
                        Else
                            fs_Exp(iAllowCount) = "0"
                        End If

                        If Not IsDBNull(rows(0).Item("ExpAmt")) Then
                            fs_ExpAmt(iAllowCount) = rows(0).Item("ExpAmt")
                        Else
                            fs_ExpAmt(iAllowCount) = "0"
                        End If

                        If Not IsDBNull(rows(0)("ExtraExpAmount")) Then
                            fs_ExtraExpAmount(iAllowCount) = rows(0).Item("ExtraExpAmount")
                        Else
                            fs_ExtraExpAmount(iAllowCount) = "0"
                        End If

                        If Not IsDBNull(rows(0)("ExtraExpTaxAmount")) Then
                            fs_ExtraExpTaxAmount(iAllowCount) = rows(0).Item("ExtraExpTaxAmount")
                        Else
                            fs_ExtraExpTaxAmount(iAllowCount) = "0"
                        End If

                        ' Expense tax is the tax-inclusive charge minus the backed-out amount,
                        ' e.g. 108 − 100 = 8.
                        fs_ExpTaxAmt(iAllowCount) = CDec(fs_Exp(iAllowCount)) - CDec(fs_ExpAmt(iAllowCount))

                    End If
                End If

                ' VTE applies PTE's conditions plus the Employee join, so any project found here
                ' already claimed its slot in the PTE step and iAllowCount points to it.
                If dsData.Tables("VTE").Rows.Count > 0 Then
                    rows = dsData.Tables("VTE").Select("ProjectID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        'Vendor Time Entry Amount

                        If Not IsDBNull(rows(0).Item("VenAmtBillable")) Then
                            If Not IsDBNull(rows(0).Item("VenServiceAmt")) Then
                                fs_VenServiceAmt(iAllowCount) = FormatNumber(rows(0).Item("VenServiceAmt"), 2)
                                ' Vendor service tax is the formatted billable total minus the raw
                                ' service amount, e.g. 540.00 − 500 = 40; both values are set to
                                ' "0" when either sum is NULL.
                                fs_VenServiceTaxAmt(iAllowCount) = CStr(FormatNumber(rows(0).Item("VenAmtBillable"), 2) - rows(0).Item("VenServiceAmt"))
                            Else
                                fs_VenServiceAmt(iAllowCount) = "0"
                                fs_VenServiceTaxAmt(iAllowCount) = "0"
                            End If
                        Else
                            fs_VenServiceAmt(iAllowCount) = "0"
                            fs_VenServiceTaxAmt(iAllowCount) = "0"
                        End If

                    End If
                End If

                ' VEL applies PEL's conditions plus the Employee join, so a match here falls in
                ' the slot claimed by the expense step.
                If dsData.Tables("VEL").Rows.Count Then
                    rows = dsData.Tables("VEL").Select("ProjectID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        'Vendor Expense Log Amount
                        If Not IsDBNull(rows(0).Item("VenExp")) Then
                            If Not IsDBNull(rows(0).Item("VenExpAmt")) Then
                                fs_VenExpAmt(iAllowCount) = rows(0).Item("VenExpAmt")
                                ' Vendor expense tax is the tax-inclusive total minus the
                                ' backed-out amount, e.g. 54 − 50 = 4.
                                fs_VenExpTaxAmt(iAllowCount) = rows(0).Item("VenExp") - rows(0).Item("VenExpAmt")
                            Else
                                fs_VenExpAmt(iAllowCount) = "0"
                                fs_VenExpTaxAmt(iAllowCount) = "0"
                            End If
                        Else
                            fs_VenExpAmt(iAllowCount) = "0"
                            fs_VenExpTaxAmt(iAllowCount) = "0"
                        End If
                    End If
                End If

                'Check to see if there are any billing schedule
                strSQL = "SELECT COUNT(*) FROM BillingScheduleDetail "
                ' The first count looks for any open schedule line (status NULL, 'N' or 'L'); the
                ' narrower date-limited count runs only when one exists.
                strSQL &= "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                strSQL = strSQL & "(ProjectID='" & strProjId & "')"
                Dim strTemp As String

                strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                ' The scalar result is compared as text, with "" or "0" meaning no matching lines.
                If strTemp <> "" And strTemp <> "0" Then
                    strSQL = "SELECT Count(*) FROM BillingScheduleDetail "
                    strSQL &= "WHERE ((BSDStatus Is Null) OR (BSDStatus ='N') OR (BSDStatus ='L')) AND "
                    strSQL = strSQL & "(ProjectID='" & strProjId & "') AND "

                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ' Lines dated up to today are due, and a due line makes the project
                            ' billable even with nothing posted in this run.
                            strSQL = strSQL & "(BSDDate <= '" & MakeUSDATE(Today, False) & "')"
                        Case Else
                            strSQL = strSQL & "(BSDDate <= #" & MakeUSDATE(Today, False) & "#)"

                    End Select

                    strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                    If strTemp <> "" And strTemp <> "0" Then
                        ' The schedule claims a slot only when neither time nor expenses already
                        ' did.
                        If Not blnPostedTEorEL Then
                            blnPostedTEorEL = True
                            iAllowCount = iAllowCount + 1 'incrementing row count
                        End If
                    End If
                End If

                ' Projects without posted time, posted expenses or a due schedule line are skipped
                ' without claiming a slot, so iAllowCount is unchanged and the next project may
                ' still use this position.
                If Not blnPostedTEorEL Then
                    'No posted TE or EL, do not copy to the crystRep dataset
                    Continue For
                End If

                ' A slot claimed only by expenses or a schedule, or reused after a blanked
                ' project, has empty amount fields; each is set to "0" here because the CDec and
                ' CDbl arithmetic below throws on an empty string.
                If fs_AmtBillable(iAllowCount) = "" Then
                    fs_AmtBillable(iAllowCount) = "0"
                End If
                If _hours(iAllowCount) = "" Then
                    _hours(iAllowCount) = "0"
                End If
                If fs_Exp(iAllowCount) = "" Then
                    fs_Exp(iAllowCount) = "0"
                End If

                If fs_ExtraAmount(iAllowCount) = "" Then
                    fs_ExtraAmount(iAllowCount) = "0"
                End If
                If fs_ExtraAmountBilledToDate(iAllowCount) = "" Then
                    fs_ExtraAmountBilledToDate(iAllowCount) = "0"
                End If

                If fs_ExtraTaxAmtBilledToDate(iAllowCount) = "" Then
                    fs_ExtraTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                If fs_ExtraExpAmountBilledToDate(iAllowCount) = "" Then
                    fs_ExtraExpAmountBilledToDate(iAllowCount) = "0"
                End If

                If fs_ExtraExpTaxAmtBilledToDate(iAllowCount) = "" Then
                    fs_ExtraExpTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                If fs_ServiceAmt(iAllowCount) = "" Then
                    fs_ServiceAmt(iAllowCount) = "0"
                End If
                If fs_ServiceTaxAmt(iAllowCount) = "" Then
                    fs_ServiceTaxAmt(iAllowCount) = "0"
                End If
                If fs_ActualServiceAmt(iAllowCount) = "" Then
                    fs_ActualServiceAmt(iAllowCount) = "0"
                End If
                If fs_VenServiceAmt(iAllowCount) = "" Then
                    fs_VenServiceAmt(iAllowCount) = "0"
                End If
                If fs_VenServiceTaxAmt(iAllowCount) = "" Then
                    fs_VenServiceTaxAmt(iAllowCount) = "0"
                End If
                If fs_VenExpAmt(iAllowCount) = "" Then
                    fs_VenExpAmt(iAllowCount) = "0"
                End If
                If fs_VenExpTaxAmt(iAllowCount) = "" Then
                    fs_VenExpTaxAmt(iAllowCount) = "0"
                End If
                If fs_ExpAmt(iAllowCount) = "" Then
                    fs_ExpAmt(iAllowCount) = "0"
                End If
                If fs_ExpTaxAmt(iAllowCount) = "" Then
                    fs_ExpTaxAmt(iAllowCount) = "0"
                End If

                ' Trim makes whitespace-only retainer values count as empty too.
                If Trim(fs_RetPaid(iAllowCount)) = "" Then
                    fs_RetPaid(iAllowCount) = "0"
                End If
                If Trim(fs_RetApply(iAllowCount)) = "" Then
                    fs_RetApply(iAllowCount) = "0"
                End If
                If fs_ExtraTaxAmount(iAllowCount) = "" Then
                    fs_ExtraTaxAmount(iAllowCount) = "0"
                End If
                If fs_ExtraExpAmount(iAllowCount) = "" Then
                    fs_ExtraExpAmount(iAllowCount) = "0"
                End If
                If fs_ExtraExpTaxAmount(iAllowCount) = "" Then
                    fs_ExtraExpTaxAmount(iAllowCount) = "0"
                End If
                ' HasRules starts at "0" and ServiceRatio at "1" for every slot; recurring
                ' contracts or a matching billing schedule raise HasRules to "-1", which exempts
                ' the project from the minimum-bill cut and from percent billing.
                fs_HasRules(iAllowCount) = "0"
                ServiceRatios(iAllowCount) = "1"

                'Retainer Paid
                If dsData.Tables("Pay").Rows.Count Then
                    ' When Pay has rows but none for this project RetPaid becomes "0"; when Pay is
                    ' empty, the "0" default set above stays.
                    rows = dsData.Tables("Pay").Select("ProjectID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        If Not IsDBNull(rows(0).Item("RetPayAmt")) Then
                            fs_RetPaid(iAllowCount) = rows(0).Item("RetPayAmt")
                        Else
                            fs_RetPaid(iAllowCount) = "0"
                        End If
                    Else
                        fs_RetPaid(iAllowCount) = "0"
                    End If
                End If

                'Retainer Applied
                If dsData.Tables("Transac").Rows.Count Then
                    ' Retainer applied is looked up the same way, falling back to "0" when the
                    ' project has no row.
                    rows = dsData.Tables("Transac").Select("ProjectID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        If Not IsDBNull(rows(0).Item("RetAmtApplied")) Then
                            fs_RetApply(iAllowCount) = rows(0).Item("RetAmtApplied")
                        Else
                            fs_RetApply(iAllowCount) = "0"
                        End If
                    Else
                        fs_RetApply(iAllowCount) = "0"
                    End If
                End If


                'Retainer Applied for Client level
                If dsData.Tables("Transac2").Rows.Count Then
                    ' Client-level figures are looked up by client, so every project of one client
                    ' starts from the same client totals; the schedule step later subtracts what
                    ' earlier slots of that client used.
                    rows = dsData.Tables("Transac2").Select("ClientID = '" & strClientID & "'")
                    If rows.Length > 0 Then
                        If Not IsDBNull(rows(0).Item("ClientRetAmtApplied")) Then
                            fs_ClientRetApplied(iAllowCount) = rows(0).Item("ClientRetAmtApplied")
                        Else
                            fs_ClientRetApplied(iAllowCount) = "0"
                        End If
                    Else
                        fs_ClientRetApplied(iAllowCount) = "0"
                    End If
                End If
                'Retainer Applied for Client level

                'Retainer Available for Client level
                If dsData.Tables("ClientRetPaid").Rows.Count Then
                    ' Client retainer paid is matched on MaxOfClientID, the only client column
                    ' ClientRetPaid selects.
                    rows = dsData.Tables("ClientRetPaid").Select("MaxOfClientID = '" & strClientID & "'")
                    If rows.Length > 0 Then
                        If Not IsDBNull(rows(0).Item("ClientRetPayAmt")) Then
                            ' Available client retainer is paid minus applied, e.g. 1000 − 400 =
                            ' 600.
                            fs_ClientRetAvail(iAllowCount) = rows(0).Item("ClientRetPayAmt") - CDec(fs_ClientRetApplied(iAllowCount))
                        Else
                            fs_ClientRetAvail(iAllowCount) = "0"
                        End If
                    Else
                        fs_ClientRetAvail(iAllowCount) = "0"
                    End If
                End If
                'Retainer Available for Client level

                fs_ClientRetApplied(iAllowCount) = "0"

                ' ClientRetApplied was reset to "0" just above, after the availability used it, so
                ' from here on it holds only the retainer this slot itself applies through a
                ' billing schedule, which later slots of the same client subtract.
                fs_Grp(iAllowCount) = ""
                ' The unescaped project ID is stored here; the quote-doubled strProjId serves only
                ' the DataTable filters and SQL text.
                fs_ProjID(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("ProjID") & ""       '***document

                fs_Description(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("Description") & ""
                fs_ConType(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("ConType") & ""
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("TermID")) Then
                    fs_TermID(iAllowCount) = Convert.ToString(dsData.Tables("PTran").Rows(intIdx).Item("TermID"))
                End If
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("CurrencyID")) Then
                    fs_CurID(iAllowCount) = Convert.ToString(dsData.Tables("PTran").Rows(intIdx).Item("CurrencyID"))
                End If
                fs_PONum(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("ProjectPONum") & ""
                If IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("DueDate")) Then
                    fs_DueDate(iAllowCount) = ""
                Else
                    ' Due date is rendered in the current culture's short date pattern; a NULL
                    ' date stays empty.
                    fs_DueDate(iAllowCount) = Format(dsData.Tables("PTran").Rows(intIdx).Item("DueDate"), "Short Date")
                End If
                fs_ProjJointFlag(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("Joint_Invoice")
                fs_PercentComplete(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("PercentComplete") & ""
                If fs_PercentComplete(iAllowCount) = "" Then
                    fs_PercentComplete(iAllowCount) = "0"
                End If
                fs_MainServiceTax(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("MainServiceTax") & ""
                If fs_MainServiceTax(iAllowCount) = "" Then
                    fs_MainServiceTax(iAllowCount) = "0"
                End If
                fs_MainExpenseTax(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("MainExpenseTax") & ""
                If fs_MainExpenseTax(iAllowCount) = "" Then
                    fs_MainExpenseTax(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ConAmt")) Then
                    ContractAmounts(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("ConAmt")
                Else
                    ContractAmounts(iAllowCount) = "0"
                End If
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("AmtBilled")) Then      '***document
                    fs_AmtBilled(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("AmtBilled"))
                Else
                    fs_AmtBilled(iAllowCount) = "0"  '***document
                End If
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("AmtPaid")) Then      '***document
                    fs_AmtPaid(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("AmtPaid"))
                Else
                    fs_AmtPaid(iAllowCount) = "0"  '***document
                End If
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("AmtOwed")) Then      '***document
                    ' Owed amounts within a cent of zero are stored as "0". When AmtOwed is NULL
                    ' (no transactions), it is recomputed from the already defaulted billed and
                    ' paid values, giving 0.
                    If Abs(dsData.Tables("PTran").Rows(intIdx).Item("AmtOwed")) < 0.01 Then fs_AmtOwed(iAllowCount) = "0" Else fs_AmtOwed(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("AmtOwed"))
                Else
                    fs_AmtOwed(iAllowCount) = CDec(fs_AmtBilled(iAllowCount)) - CDec(fs_AmtPaid(iAllowCount))
                    If Abs(CDec(fs_AmtOwed(iAllowCount))) < 0.01 Then fs_AmtOwed(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ServiceAmtBilledtoDate")) Then      '***document
                    fs_ServiceAmtBilledtoDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ServiceAmtBilledtoDate"))
                Else
                    fs_ServiceAmtBilledtoDate(iAllowCount) = "0"  '***document
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ExpAmtBilledtoDate")) Then      '***document
                    fs_ExpAmtBilledtoDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ExpAmtBilledtoDate"))
                Else
                    fs_ExpAmtBilledtoDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ExtraAmountBilledtoDate")) Then
                    fs_ExtraAmountBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ExtraAmountBilledtoDate"))
                Else
                    fs_ExtraAmountBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ExtraTaxAmtBilledtoDate")) Then
                    fs_ExtraTaxAmtBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ExtraTaxAmtBilledtoDate"))
                Else
                    fs_ExtraTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ExtraExpAmountBilledtoDate")) Then
                    fs_ExtraExpAmountBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ExtraExpAmountBilledtoDate"))
                Else
                    fs_ExtraExpAmountBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ExtraExpTaxAmtBilledtoDate")) Then
                    fs_ExtraExpTaxAmtBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ExtraExpTaxAmtBilledtoDate"))
                Else
                    fs_ExtraExpTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ServiceTaxAmtBilledtoDate")) Then      '***document
                    fs_ServiceTaxAmtBilledtoDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ServiceTaxAmtBilledtoDate"))
                Else
                    fs_ServiceTaxAmtBilledtoDate(iAllowCount) = "0"
                End If
                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("MSTBilledToDate")) Then
                    fs_MSTBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("MSTBilledToDate"))
                Else
                    fs_MSTBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("METBilledToDate")) Then
                    fs_METBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("METBilledToDate"))
                Else
                    fs_METBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("ExpTaxAmtBilledToDate")) Then      '***document
                    fs_ExpTaxAmtBilledToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("ExpTaxAmtBilledToDate"))
                Else
                    fs_ExpTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("RetainagePayAmtToDate")) Then
                    fs_RetainagePayAmtToDate(iAllowCount) = CDec(dsData.Tables("PTran").Rows(intIdx).Item("RetainagePayAmtToDate"))
                Else
                    fs_RetainagePayAmtToDate(iAllowCount) = "0"
                End If

                ' Retainer, discount, bill and joint all start at zero; fs_Retainer changes only
                ' when a billing schedule matches.
                fs_Retainer(iAllowCount) = "0"     '***document
                fs_Discount(iAllowCount) = "0"     '***document
                fs_Bill(iAllowCount) = "0"           '***document
                fs_Joint(iAllowCount) = "0"

                fs_ClientID(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("ClientID") & ""     '***document
                _clientContractIds(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("CliConID") & ""     '***document
                fs_ProjMgr(iAllowCount) = dsData.Tables("PTran").Rows(intIdx).Item("ProjMgr") & ""     '***document

                ' fs_Row records the slot index itself, which the dense slot numbering keeps in
                ' step with the kept rows.
                fs_Row(iAllowCount) = iAllowCount
                fs_Memo(iAllowCount) = ""
                fs_Memo2(iAllowCount) = ""

                ' Project retainer available is paid minus applied, floored at zero: 300 paid and
                ' 350 applied gives "0", not −50.
                If (fs_RetPaid(iAllowCount) - fs_RetApply(iAllowCount)) < 0 Then   '***document
                    fs_RetAvail(iAllowCount) = "0"  '***document
                Else
                    fs_RetAvail(iAllowCount) = fs_RetPaid(iAllowCount) - fs_RetApply(iAllowCount)  '***document
                End If
                ' Retainer payments are taken out of AmtPaid and owed is recomputed: billed 1000
                ' and paid 800, of which 300 is retainer, give paid 500 and owed 500.
                If fs_RetPaid(iAllowCount) <> "0" Then
                    fs_AmtPaid(iAllowCount) = fs_AmtPaid(iAllowCount) - fs_RetPaid(iAllowCount)  '***document
                    fs_AmtOwed(iAllowCount) = fs_AmtBilled(iAllowCount) - fs_AmtPaid(iAllowCount)
                End If

                ' The base amount next due is billable time plus expenses, e.g. 1080 + 108 = 1188;
                ' contract rules and schedules below may replace it, and main taxes are added
                ' afterwards.
                fs_AmtNextDue(iAllowCount) = CDbl(fs_AmtBillable(iAllowCount)) + CDbl(fs_Exp(iAllowCount))

                'Checking for Recurring and Recurring with Cap
                If fs_ConType(iAllowCount) <> "" Then
                    ' Recurring contract types are matched case-insensitively through UCase.
                    Select Case UCase(fs_ConType(iAllowCount))

                        ' A non-NULL RecurrAmt, even zero, sets HasRules; only a non-zero amount
                        ' replaces the posted service amount, keeping the project's service tax
                        ' rate.
                        Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                            Dim strRecurrAmt As String
                            If Not IsDBNull(dsData.Tables("PTran").Rows(intIdx).Item("RecurrAmt")) Then      '***document
                                strRecurrAmt = dsData.Tables("PTran").Rows(intIdx).Item("RecurrAmt")
                                fs_HasRules(iAllowCount) = "-1"
                            Else
                                strRecurrAmt = ""
                            End If
                            If strRecurrAmt <> "" And strRecurrAmt <> "0" Then
                                Dim decSTX As Decimal
                                ' The tax rate is the posted tax over posted service, e.g. 80 /
                                ' 1000 = 0.08, so a recurring 540 splits into 500 service and 40
                                ' tax; zero tax gives rate 0.
                                If CDec(fs_ServiceTaxAmt(iAllowCount)) = 0 Then decSTX = 0 Else decSTX = CDec(fs_ServiceTaxAmt(iAllowCount)) / CDec(fs_ServiceAmt(iAllowCount))
                                fs_ServiceAmt(iAllowCount) = CStr(CDec(strRecurrAmt) / (1 + decSTX))
                                fs_ServiceTaxAmt(iAllowCount) = CStr(CDec(strRecurrAmt) - CDec(fs_ServiceAmt(iAllowCount)))

                                'Now for Recurring + Expense Condition
                                If fs_ConType(iAllowCount).ToUpper = "RECURRING + EXPENSE" Then
                                    ' Recurring + Expense bills the recurring amount plus
                                    ' expenses, e.g. 540 + 108 = 648, keeping the 500/40 split.
                                    fs_AmtNextDue(iAllowCount) = CDbl(strRecurrAmt) + CDbl(fs_Exp(iAllowCount))
                                Else
                                    ' Other recurring types treat the recurring amount as the
                                    ' whole bill, expenses included: next due stays 540, and
                                    ' service is recomputed from 540 − 108 = 432, giving 400
                                    ' service and 32 tax.
                                    fs_AmtNextDue(iAllowCount) = strRecurrAmt
                                    'Adjusted for recurring condition
                                    strRecurrAmt = CDbl(strRecurrAmt) - CDbl(fs_Exp(iAllowCount))
                                    fs_ServiceAmt(iAllowCount) = CStr(CDec(strRecurrAmt) / (1 + decSTX))
                                    fs_ServiceTaxAmt(iAllowCount) = CStr(CDec(strRecurrAmt) - CDec(fs_ServiceAmt(iAllowCount)))
                                End If

                                'for G&A 
                                If CDec(fs_ServiceTaxAmt(iAllowCount)) < 0 Then
                                    ' When expenses exceed the recurring amount the split turns
                                    ' negative, e.g. 100 − 108 = −8 gives tax about −0.59; tax is
                                    ' then set to 0 and the whole −8 is booked as service.
                                    fs_ServiceTaxAmt(iAllowCount) = CStr(0)
                                    fs_ServiceAmt(iAllowCount) = CStr(CDec(strRecurrAmt))
                                End If

                                ' ServiceRatio is billed service over posted service, e.g. 400 /
                                ' 1000 = 0.4; no posted service or a parse failure leaves it at 1.
                                Try
                                    If Decimal.Parse(fs_ActualServiceAmt(iAllowCount), NumberStyles.Currency) > 0 Then
                                        ServiceRatios(iAllowCount) = Convert.ToDouble(Decimal.Parse(fs_ServiceAmt(iAllowCount), NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(iAllowCount), NumberStyles.Currency)).ToString
                                    Else
                                        ServiceRatios(iAllowCount) = "1"
                                    End If
                                Catch ex As Exception
                                    ServiceRatios(iAllowCount) = "1"
                                End Try

                            End If
                    End Select
                End If

                'Calculate fs_BillSched: don't bill if only below min allow and has no rules.
                strSQL = "SELECT ExpPartofContract FROM Project " & " WHERE ProjectID = '" & Strings.Replace(fs_ProjID(iAllowCount), "'", "''") & "'"
                ' Three project flags are read with separate scalar queries; a result of -1 stores
                ' "1", any other value stores "0".
                If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = -1 Then
                    fs_ExpensesPartOfContract(iAllowCount) = CStr(1)
                Else : fs_ExpensesPartOfContract(iAllowCount) = CStr(0)
                End If
                strSQL = "SELECT MSTNoItemTax from Project where ProjectID = '" & Strings.Replace(fs_ProjID(iAllowCount), "'", "''") & "'"
                If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = -1 Then
                    fs_ExcludeServiceLineTaxes(iAllowCount) = CStr(1)
                Else
                    fs_ExcludeServiceLineTaxes(iAllowCount) = CStr(0)
                End If
                strSQL = "SELECT METNoItemTax from Project where ProjectID = '" & Strings.Replace(fs_ProjID(iAllowCount), "'", "''") & "'"
                If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) = -1 Then
                    fs_ExcludeExpenseLineTaxes(iAllowCount) = CStr(1)
                Else
                    fs_ExcludeExpenseLineTaxes(iAllowCount) = CStr(0)
                End If

                ' boolBillSched records whether a schedule set this slot's amounts, which selects
                ' the main-tax path after the fixed-fee step.
                Dim boolBillSched As Boolean = False
                fs_BillSched(iAllowCount) = "0"   '***document
                fs_BSDCounter(iAllowCount) = Nothing
                Dim iIdx2 As Int16
                ' The schedule arrays, fi_BillSchedCount entries long and parallel to
                ' fs_BillSchedProjects, are searched for this project; the Exit For applies only
                ' the first match.
                If fi_BillSchedCount > 0 Then
                    For iIdx2 = 0 To fi_BillSchedCount - 1
                        If fs_BillSchedProjects(iIdx2) = fs_ProjID(iAllowCount) Then

                            fs_HasRules(iAllowCount) = "-1"
                            fs_BillSched(iAllowCount) = True
                            'Adjust Client Retainer to check if there is sufficient balance in case the retainer changed.

                            Dim decSameClientMinus As Decimal = 0
                            ' Client retainer already applied by earlier kept slots of the same
                            ' client is subtracted, so two projects cannot draw the same client
                            ' balance: 600 available and 200 applied earlier leave 400.
                            For iPrev As Integer = 0 To iAllowCount - 1
                                If fs_ClientID(iPrev) = fs_ClientID(iAllowCount) AndAlso fs_ClientRetApplied(iPrev) <> "" Then decSameClientMinus += CDec(fs_ClientRetApplied(iPrev))
                            Next
                            fs_ClientRetAvail(iAllowCount) = fs_ClientRetAvail(iAllowCount) - decSameClientMinus
                            ' If the schedule's retainer exceeds project plus client availability,
                            ' only what is available is applied and the shortfall is billed:
                            ' retainer 300 against 100 + 50 available gives retainer 150 and next
                            ' due = schedule amount + 150. Otherwise the full retainer is applied,
                            ' recorded as client retainer applied, and next due is the schedule
                            ' amount.
                            If Convert.ToDecimal(fs_bsRetainer(iIdx2)) > Convert.ToDecimal(fs_RetAvail(iAllowCount)) + Convert.ToDecimal(fs_ClientRetAvail(iAllowCount)) Then
                                fs_Retainer(iAllowCount) = (Convert.ToDecimal(fs_RetAvail(iAllowCount)) + Convert.ToDecimal(fs_ClientRetAvail(iAllowCount))).ToString
                                fs_AmtNextDue(iAllowCount) = Convert.ToString(Convert.ToDecimal(fs_BillSchedAmount(iIdx2)) + (Convert.ToDecimal(fs_bsRetainer(iIdx2)) - Convert.ToDecimal(fs_Retainer(iAllowCount))))
                            Else
                                fs_Retainer(iAllowCount) = fs_bsRetainer(iIdx2)
                                fs_ClientRetApplied(iAllowCount) = fs_Retainer(iAllowCount)
                                fs_AmtNextDue(iAllowCount) = fs_BillSchedAmount(iIdx2)
                            End If
                            'end adjustment
                            fs_BSDCounter(iAllowCount) = fs_BSDCounterReal(iIdx2)
                            ' The schedule line's counter and notes travel with the slot into the
                            ' row added later.
                            fs_Memo(iAllowCount) = fs_BSDNotes(iIdx2)

                            'Billing Schedule has previously calculated elapse, we have to include it if it {has setting to do}
                            If fi_BSDInclExp(iIdx2) = -1 Then
                            Else
                                ' Expenses are added to the schedule amount unless the schedule
                                ' line's include-expense flag is -1, in which case nothing is
                                ' added.
                                fs_AmtNextDue(iAllowCount) = CDbl(fs_AmtNextDue(iAllowCount)) + CDbl(fs_Exp(iAllowCount))
                            End If
                            ' Unless the line's extra flag is -1, billable extra work locked to
                            ' this run and dated in range is summed with taxes, and a positive
                            ' total is added to next due.
                            If fi_BSDInclExtra(iIdx2) = -1 Then
                            Else
                                'Checking for extra entry
                                strSQL = "SELECT SUM(ROUND((TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*(1+(((TimeEntry.tetax1)+ "
                                strSQL = strSQL & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100))," & 2 & ")) AS AmtXtraBillable FROM TimeEntry "

                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        ' The GUID literal form here follows the SQL/other
                                        ' provider split: quoted for SQL Server, {guid {...}}
                                        ' otherwise.
                                        strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.BRID)='{" & Session("BR_SessionGUID").ToString & "}') AND ((TimeEntry.TEBill)=-1)  AND ((TimeEntry.TEXtraWork)=-1) AND "
                                    Case Else
                                        strSQL = strSQL & "WHERE (((TimeEntry.TEBillStatus)='L') AND ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND ((TimeEntry.TEBill)=-1)  AND ((TimeEntry.TEXtraWork)=-1) AND "
                                End Select

                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strSQL = strSQL & "((TimeEntry.TEDate) Between '" & strFrom & "' And '" & strTo & "') AND "
                                    Case Else
                                        strSQL = strSQL & "((TimeEntry.TEDate) Between #" & strFrom & "# And #" & strTo & "#) AND "
                                End Select

                                strSQL = strSQL & " TimeEntry.ProjectID = '" & Strings.Replace(fs_ProjID(iAllowCount), "'", "''") & "' "


                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                                    Case Else
                                        strSQL = strSQL & " AND ((TimeEntry.TEPosted)=-1)) "
                                End Select
                                Dim strXtraBillable As String
                                strXtraBillable = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                                If strXtraBillable = "" Then strXtraBillable = "0"
                                ' An empty result was turned into "0" above, so CDbl cannot fail
                                ' on it; zero or negative totals leave next due unchanged.
                                If CDbl(strXtraBillable) > 0 Then
                                    fs_AmtNextDue(iAllowCount) = CDbl(fs_AmtNextDue(iAllowCount)) + CDbl(strXtraBillable)
                                End If
                                'end check for extra
                            End If

                            ' The pre-tax base is next due minus expenses plus the applied
                            ' retainer, split by the slot's service tax rate: next due 1080, no
                            ' expenses or retainer, rate 0.08 give tax 1080 − 1000 = 80 and
                            ' service 1000.
                            Dim dblWithoutTaxes As Double = CDbl(fs_AmtNextDue(iAllowCount)) - CDbl(fs_Exp(iAllowCount)) + CDbl(fs_Retainer(iAllowCount))
                            Dim dblTax As Double
                            If fs_ServiceAmt(iAllowCount) <> 0 Then dblTax = CDbl(fs_ServiceTaxAmt(iAllowCount)) / CDbl(fs_ServiceAmt(iAllowCount)) Else dblTax = 0

                            fs_ServiceTaxAmt(iAllowCount) = dblWithoutTaxes - CDbl(dblWithoutTaxes / (1 + dblTax))

                            ' A negative tax is floored at zero, leaving the whole base as
                            ' service.
                            If CDec(fs_ServiceTaxAmt(iAllowCount)) < 0 Then fs_ServiceTaxAmt(iAllowCount) = 0
                            fs_ServiceAmt(iAllowCount) = dblWithoutTaxes - CDbl(fs_ServiceTaxAmt(iAllowCount))

                            ' The ratio is recomputed against posted service after the schedule
                            ' rewrote fs_ServiceAmt.
                            If Decimal.Parse(fs_ActualServiceAmt(iAllowCount), NumberStyles.Currency) > 0 Then
                                ServiceRatios(iAllowCount) = Convert.ToDouble(Decimal.Parse(fs_ServiceAmt(iAllowCount), NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(iAllowCount), NumberStyles.Currency)).ToString
                            Else
                                ServiceRatios(iAllowCount) = "1"
                            End If

                            'Main Service Tax Calculation
                            If fs_ExcludeServiceLineTaxes(iAllowCount) = True Then
                                ' With line taxes excluded, the main service tax falls on service
                                ' alone; otherwise on service plus its line tax: at 5%, 1000
                                ' service and 80 tax give 50 or 54.
                                fs_MainServiceTaxAmt(iAllowCount) = CDbl(fs_ServiceAmt(iAllowCount)) * CDbl(fs_MainServiceTax(iAllowCount)) / 100
                            Else
                                fs_MainServiceTaxAmt(iAllowCount) = (CDbl(fs_ServiceTaxAmt(iAllowCount)) + CDbl(fs_ServiceAmt(iAllowCount))) * (CDbl(fs_MainServiceTax(iAllowCount)) / 100)
                            End If

                            If fs_MainExpenseTaxAmt(iAllowCount) Is Nothing Then fs_MainExpenseTaxAmt(iAllowCount) = 0

                            'Main Expense Tax Calculation
                            If fs_ExcludeExpenseLineTaxes(iAllowCount) = "1" Then
                                ' Main expense tax follows the same rule: at 5%, 100 pre-tax
                                ' expense with 8 line tax gives 5 or 5.40.
                                fs_MainExpenseTaxAmt(iAllowCount) = CDec((CDbl(fs_MainExpenseTax(iAllowCount)) / 100) * CDbl(fs_ExpAmt(iAllowCount)))
                            Else
                                fs_MainExpenseTaxAmt(iAllowCount) = CDec((CDbl(fs_MainExpenseTax(iAllowCount)) / 100) * CDec(CDec(fs_ExpAmt(iAllowCount)) + CDec(fs_ExpTaxAmt(iAllowCount))))
                            End If
                            ' The round trip through FormatCurrency rounds both main taxes to two
                            ' decimals before they are added to next due.
                            fs_MainServiceTaxAmt(iAllowCount) = Double.Parse(FormatCurrency(fs_MainServiceTaxAmt(iAllowCount), 2), NumberStyles.Currency)
                            fs_MainExpenseTaxAmt(iAllowCount) = Double.Parse(FormatCurrency(fs_MainExpenseTaxAmt(iAllowCount), 2), NumberStyles.Currency)
                            fs_AmtNextDue(iAllowCount) = CDbl(fs_AmtNextDue(iAllowCount)) + CDbl(fs_MainServiceTaxAmt(iAllowCount)) + CDbl(fs_MainExpenseTaxAmt(iAllowCount))

                            ' The flag steers this slot past the no-schedule tax block below,
                            ' since main taxes were already added here.
                            boolBillSched = True
                            Exit For

                        End If
                    Next
                End If

                'Fixed Fee and cost plus 

                If fs_ConType(iAllowCount) = "Cost + Fixed Fee" Or fs_ConType(iAllowCount) = "Cost + Percentage" Then
                    'get the fixed fee total from the project table
                    strSQL = "SELECT FixedFee FROM Project WHERE ProjectID = '" & Strings.Replace(fs_ProjID(iAllowCount), "'", "''") & "'"
                    ' Fixed-fee types are matched case-sensitively here, unlike the UCase match
                    ' for recurring types. The project's fee total and the fee billed to date are
                    ' gathered before fp_calculateFixedFee runs on this slot.
                    fs_ProjectFixedFee(iAllowCount) = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
                    If dsData.Tables("PTran").Rows.Count Then
                        rows = dsData.Tables("PTran").Select("ProjID = '" & strProjId & "'")
                        If rows.Length > 0 Then
                            If Not IsDBNull(rows(0).Item("FixedFeeToDate")) Then
                                fs_fixedFeeToDate(iAllowCount) = rows(0).Item("FixedFeeToDate")
                            Else
                                fs_fixedFeeToDate(iAllowCount) = "0"
                            End If
                        Else
                            fs_fixedFeeToDate(iAllowCount) = "0"
                        End If
                    End If

                    fp_calculateFixedFee(iAllowCount)
                Else
                    ' Slots of other contract types carry a fixed fee of "0".
                    fs_fixedFee(iAllowCount) = "0"
                End If
                'fixed fee and cost plus end
                strSQL = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" & Strings.Replace(fs_ProjID(iAllowCount), "'", "''") & "'"
                ' MaxRetainageAmt and retainage to date are collected before fp_calculateRetainage
                ' runs for this slot.
                fs_MaxRetainageAmt(iAllowCount) = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                If dsData.Tables("PTran").Rows.Count Then
                    rows = dsData.Tables("PTran").Select("ProjID = '" & strProjId & "'")
                    If rows.Length > 0 Then
                        If Not IsDBNull(rows(0).Item("RetainageAmountToDate")) Then
                            fs_retainageTillDate(iAllowCount) = rows(0).Item("RetainageAmountToDate")
                        Else
                            fs_retainageTillDate(iAllowCount) = "0"
                        End If
                    Else
                        fs_retainageTillDate(iAllowCount) = "0"
                    End If
                End If

                ' Without a schedule the main taxes are computed here from the current service and
                ' expense amounts and added to next due; schedule slots already have them and go
                ' to fp_CalculateFinalMST.
                If Not boolBillSched Then
                    'not billing in billing schedule
                    'calculated the original values of the service tax amount, expense tax amount and add to the amount next 

                    Dim decServiceTaxableBaseAmt As Decimal = CDec(fs_ServiceAmt(iAllowCount)) + CDec(fs_ServiceTaxAmt(iAllowCount))
                    Dim decExpenseTaxableBaseAmt As Decimal = CDec(fs_ExpAmt(iAllowCount)) + CDec(fs_ExpTaxAmt(iAllowCount))
                    Dim dcMainServiceTaxAmt As String
                    Dim dcMainExpenseTaxAmt As String
                    ' A flag of "1" taxes service alone; otherwise the base includes the service
                    ' line tax, as in the schedule path.
                    If fs_ExcludeServiceLineTaxes(iAllowCount) = "1" Then
                        dcMainServiceTaxAmt = CDec(CDbl(fs_MainServiceTax(iAllowCount)) / 100 * CDbl(fs_ServiceAmt(iAllowCount)))
                    Else
                        dcMainServiceTaxAmt = CDec(CDbl(fs_MainServiceTax(iAllowCount)) / 100 * CDbl(decServiceTaxableBaseAmt))
                    End If

                    If fs_ExcludeExpenseLineTaxes(iAllowCount) = "1" Then
                        dcMainExpenseTaxAmt = CDec(CDbl(fs_MainExpenseTax(iAllowCount)) / 100 * CDbl(fs_ExpAmt(iAllowCount)))
                    Else
                        dcMainExpenseTaxAmt = CDec(CDbl(fs_MainExpenseTax(iAllowCount)) / 100 * CDbl(decExpenseTaxableBaseAmt))
                    End If

                    ' Main taxes under a cent are zeroed before rounding.
                    If Abs(CDec(dcMainServiceTaxAmt)) < 0.01 Then dcMainServiceTaxAmt = "0"
                    If Abs(CDec(dcMainExpenseTaxAmt)) < 0.01 Then dcMainExpenseTaxAmt = "0"

                    dcMainServiceTaxAmt = Double.Parse(FormatCurrency(dcMainServiceTaxAmt, 2), NumberStyles.Currency)
                    dcMainExpenseTaxAmt = Double.Parse(FormatCurrency(dcMainExpenseTaxAmt, 2), NumberStyles.Currency)

                    ' Example: next due 1188 plus main taxes 54 and 5.40 becomes 1247.40.
                    fs_AmtNextDue(iAllowCount) = CDec(fs_AmtNextDue(iAllowCount)) + CDec(dcMainServiceTaxAmt) + CDec(dcMainExpenseTaxAmt)
                    fs_MainServiceTaxAmt(iAllowCount) = Double.Parse(FormatCurrency(dcMainServiceTaxAmt, 2), NumberStyles.Currency)
                    fs_MainExpenseTaxAmt(iAllowCount) = Double.Parse(FormatCurrency(dcMainExpenseTaxAmt, 2), NumberStyles.Currency)
                Else

                    ' Schedule slots call this after their main taxes were already added inside
                    ' the schedule loop.
                    fp_CalculateFinalMST(iAllowCount)
                End If

                ' Retainage is computed after the main taxes have been added to next due.
                fp_calculateRetainage(iAllowCount)

                ' Residual amounts within a cent of zero are stored as "0"; this and the checks
                ' below run after every amount-changing step for the slot.
                If Abs(CDec(fs_ExtraAmount(iAllowCount))) < 0.01 Then
                    fs_ExtraAmount(iAllowCount) = "0"

                End If
                If Abs(CDec(fs_ExtraAmountBilledToDate(iAllowCount))) < 0.01 Then
                    fs_ExtraAmountBilledToDate(iAllowCount) = "0"

                End If

                If Abs(CDec(fs_ServiceAmt(iAllowCount))) < 0.01 Then
                    fs_ServiceAmt(iAllowCount) = "0"
                End If
                If Abs(CDec(fs_ExpAmt(iAllowCount))) < 0.01 Then
                    fs_ExpAmt(iAllowCount) = "0"
                End If
                If Abs(CDec(fs_ServiceTaxAmt(iAllowCount))) < 0.01 Then
                    fs_ServiceTaxAmt(iAllowCount) = "0"
                End If
                If Abs(CDec(fs_ExpTaxAmt(iAllowCount))) < 0.01 Then
                    fs_ExpTaxAmt(iAllowCount) = "0"
                End If

                ' Invoice date defaults to today in short-date form.
                fs_InvDate(iAllowCount) = Format(Now, "Short Date")
                If Abs(CDec(fs_ExtraTaxAmount(iAllowCount))) < 0.01 Then
                    fs_ExtraTaxAmount(iAllowCount) = "0"
                End If


                If Abs(CDec(fs_ExtraExpAmount(iAllowCount))) < 0.01 Then
                    fs_ExtraExpAmount(iAllowCount) = "0"
                End If

                If Abs(CDec(fs_ExtraExpTaxAmount(iAllowCount))) < 0.01 Then
                    fs_ExtraExpTaxAmount(iAllowCount) = "0"
                End If

                If Abs(CDec(fs_ExtraTaxAmtBilledToDate(iAllowCount))) < 0.01 Then
                    fs_ExtraTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                If Abs(CDec(fs_ExtraExpAmountBilledToDate(iAllowCount))) < 0.01 Then
                    fs_ExtraExpAmountBilledToDate(iAllowCount) = "0"
                End If

                If Abs(CDec(fs_ExtraExpTaxAmtBilledToDate(iAllowCount))) < 0.01 Then
                    fs_ExtraExpTaxAmtBilledToDate(iAllowCount) = "0"
                End If

                ' Runs once main taxes and next due are final for the slot, receiving the main
                ' service tax, main expense tax and next due of this slot.
                subApplyTaxCeiling(fs_MainServiceTaxAmt(iAllowCount), fs_MainExpenseTaxAmt(iAllowCount), fs_AmtNextDue(iAllowCount))

                ' Percent billing runs only when blnUsePercent is set and the slot has no rules,
                ' that is, when HasRules parses to 0.
                If blnUsePercent And Not Convert.ToInt16(fs_HasRules(iAllowCount).Trim()) <> 0 Then
                    CalcAmtPercent(iAllowCount)
                End If

                ' Minimum-bill cut: a slot whose next due is below the page's GSMinimumBillAmount,
                ' with no rules and no SelectionFlag of -1, is dropped; e.g. a minimum of 50 and
                ' next due of 30 drops the project.
                If Convert.ToDecimal(fs_AmtNextDue(iAllowCount)) < Decimal.Parse(ViewState("GSMinimumBillAmount"), NumberStyles.Currency) And Not fs_HasRules(iAllowCount).Trim() = "-1" And iSelectionFlag <> -1 Then
                    fs_Grp(iAllowCount) = ""
                    fs_ProjID(iAllowCount) = ""
                    fs_Description(iAllowCount) = ""
                    fs_ConType(iAllowCount) = ""
                    ContractAmounts(iAllowCount) = ""
                    fs_DueDate(iAllowCount) = ""
                    fs_VenServiceAmt(iAllowCount) = ""
                    fs_VenServiceTaxAmt(iAllowCount) = ""
                    fs_VenExpAmt(iAllowCount) = ""
                    fs_VenExpTaxAmt(iAllowCount) = ""

                    fs_HasRules(iAllowCount) = ""
                    ServiceRatios(iAllowCount) = ""
                    fs_AmtBilled(iAllowCount) = ""
                    fs_AmtPaid(iAllowCount) = ""
                    fs_AmtOwed(iAllowCount) = ""
                    _hours(iAllowCount) = ""
                    fs_AmtBillable(iAllowCount) = ""
                    fs_Exp(iAllowCount) = ""
                    fs_Retainer(iAllowCount) = ""
                    fs_Discount(iAllowCount) = ""
                    fs_AmtNextDue(iAllowCount) = ""
                    fs_Bill(iAllowCount) = ""
                    fs_Joint(iAllowCount) = ""
                    fs_ClientID(iAllowCount) = ""
                    fs_ProjMgr(iAllowCount) = ""
                    fs_Row(iAllowCount) = ""
                    fs_BillSched(iAllowCount) = ""
                    fs_BSDCounter(iAllowCount) = Nothing
                    fs_Memo(iAllowCount) = ""
                    fs_Memo2(iAllowCount) = ""
                    fs_RetPaid(iAllowCount) = ""
                    fs_RetApply(iAllowCount) = ""
                    fs_RetAvail(iAllowCount) = ""
                    fs_ClientRetAvail(iAllowCount) = ""
                    fs_ExtraAmount(iAllowCount) = ""
                    fs_ExtraAmountBilledToDate(iAllowCount) = ""
                    fs_ServiceAmt(iAllowCount) = ""
                    fs_ExpAmt(iAllowCount) = ""
                    fs_ServiceTaxAmt(iAllowCount) = ""
                    fs_ExpTaxAmt(iAllowCount) = ""
                    fs_ProjJointFlag(iAllowCount) = False
                    fs_InvDate(iAllowCount) = ""
                    _clientContractIds(iAllowCount) = ""
                    fs_MainServiceTax(iAllowCount) = ""
                    fs_MainExpenseTax(iAllowCount) = ""
                    fs_MainServiceTaxAmt(iAllowCount) = ""
                    fs_MainExpenseTaxAmt(iAllowCount) = ""
                    fs_PercentComplete(iAllowCount) = ""
                    fs_ServiceAmtBilledtoDate(iAllowCount) = ""
                    fs_ServiceTaxAmtBilledtoDate(iAllowCount) = ""
                    fs_MSTBilledToDate(iAllowCount) = ""
                    fs_METBilledToDate(iAllowCount) = ""
                    fs_ExpAmtBilledtoDate(iAllowCount) = ""
                    fs_ExpTaxAmtBilledToDate(iAllowCount) = ""
                    fs_USEDWUD(iAllowCount) = ""
                    fs_RetainageAmt(iAllowCount) = ""
                    fs_retainageTillDate(iAllowCount) = ""

                    fs_MaxRetainageAmt(iAllowCount) = ""
                    fs_fixedFee(iAllowCount) = "0"
                    fs_fixedFeeToDate(iAllowCount) = ""
                    fs_ProjectFixedFee(iAllowCount) = ""


                    fs_ExcludeServiceLineTaxes(iAllowCount) = ""

                    fs_ExcludeExpenseLineTaxes(iAllowCount) = ""
                    fs_ExpensesPartOfContract(iAllowCount) = ""

                    fs_SkipCustomInvoiceUpdate(iAllowCount) = ""
                    fs_RetainagePayAmtToDate(iAllowCount) = ""
                    fs_ExtraTaxAmount(iAllowCount) = ""
                    fs_ExtraExpAmount(iAllowCount) = ""

                    fs_ExtraExpTaxAmount(iAllowCount) = ""
                    fs_ExtraTaxAmtBilledToDate(iAllowCount) = ""
                    fs_ExtraExpAmountBilledToDate(iAllowCount) = ""

                    fs_ExtraExpTaxAmtBilledToDate(iAllowCount) = ""

                    ' Releasing the slot lets the next project reuse it; the fields were blanked
                    ' to "" so the defaults above turn them into "0" instead of inheriting this
                    ' project's values.
                    iAllowCount = iAllowCount - 1

                Else
                    ' Kept slots are passed to fp_AddData with the slot index.
                    fp_AddData(CShort(iAllowCount), False)
                End If
            Next

        Catch ex As Exception

        Finally
            ' The Finally disposes the command, adapter and dataset whether the loop completes or
            ' an exception stops it at some project; slots already passed to fp_AddData remain.
            cmData.Dispose()
            daData.Dispose()
            dsData.Dispose()
        End Try
    End Sub

#End Region

End Class
End Namespace
