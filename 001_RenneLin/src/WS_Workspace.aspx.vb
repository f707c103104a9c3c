Imports System.Data.OleDb
Imports System.IO
Imports System.IO.File
Imports Jayrock
Imports Jayrock.JavaScript
Imports System.Convert


''' <summary>
''' Page that writes an HTML table of billed and unbilled hours and expenses for the employee named
''' by the "path" request value, for today, the current week, two weeks and the current month.
''' </summary>
Public Class GetSummary
    Inherits System.Web.UI.Page

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' As the home page's quick summary offers: SUPERVISOR any employee, another user self or an employee they manage
        If UCase(Session("gs_UserID") & "") <> "SUPERVISOR" AndAlso UCase(Request("path") & "") <> UCase(Session("gs_UserID") & "") _
            AndAlso (Session("cnGlobal") Is Nothing OrElse lf_Command(Session("cnGlobal"), "SELECT COUNT(*) FROM Employee WHERE EmployeeID = ? AND EmpManager = ?", Request("path") & "", Session("gs_UserID") & "").ExecuteScalar() = 0) Then
            ' Reached only when the user is not SUPERVISOR (compared in upper case), is not asking
            ' about themself, and is not the employee's EmpManager; a missing session connection
            ' also denies, because OrElse skips the count query.
            Response.Write(gs_SecurityPermissionMessage)
            ' Ending the response here keeps the summary from being appended after the permission
            ' message.
            Response.End()
        End If
        fp_GetQuickSummary()

    End Sub

    ''' <summary>
    ''' Builds four rows with the same shape: two time cells and two expense cells, each from a
    ''' separate ff_GetQuickSummaryData query, so one page load issues sixteen queries.
    ''' </summary>
    Private Sub fp_GetQuickSummary()

        Dim lsData As String = ""
        Dim pDate As Date = Now

        lsData = "<table width='450' align='center' class='quickSummaryTable'><tr >"
        lsData &= "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'><u>Time Summary</u></td>"
        lsData &= "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'><u>Expense Summary</u></td></tr>"

        lsData &= "<tr style='font-size:small; text-align:center; '><td></td>"
        lsData &= "<td title='Billed Hours'><u>Billed</u></td><td title='Unbilled Hours'><u>Unbilled</u></td>"
        lsData &= "<td></td><td title='Billed Expense'><u>Billed</u></td><td title='Unbilled Expense'><u>Unbilled</u></td></tr>"

        ' Today spans midnight to 23:59:59 of the same date; per the column titles, 'P' selects
        ' billed rows and 'N' selects unbilled rows.
        lsData &= "<tr><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(pDate.Date, pDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate.Date, pDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        lsData &= "<td>Today</td><td align='center'>" & ff_GetQuickSummaryData(pDate.Date, pDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate.Date, pDate.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

        Dim cnt As Integer
        Dim pInterval As String = "d"
        ' With Weekday's default numbering, Sunday is 1 and Saturday is 7.
        cnt = Weekday(pDate)
        ' Moves back to the configured week start by subtracting the current weekday and adding
        ' the begin day's number; when no setting exists, the default is DayNames(0), the
        ' culture's name for Sunday.
        pDate = DateAdd(pInterval, -cnt + gf_ConvertWeekDayToNumber(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0))), pDate)

        ' Adding six days to the start gives an inclusive seven-day week.
        Dim pDateTo As Date = pDate.AddDays(6)

        lsData &= "<tr><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"

        lsData &= "<td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

        ' Bi-weekly keeps the same end but starts one week earlier, covering fourteen days.
        lsData &= "<tr><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(pDate.AddDays(-7), pDateTo, Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate.AddDays(-7), pDateTo, Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        lsData &= "<td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(pDate.AddDays(-7), pDateTo, Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate.AddDays(-7), pDateTo, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

        pDate = Today
        ' Subtracting day-of-month minus one lands on the 1st; e.g. on the 17th it adds -16 days.
        pDate = DateAdd("D", (-1 * DatePart("D", pDate) + 1), pDate)
        ' Adding a month and removing one second gives the last second of the month; e.g. 1 Feb
        ' becomes 23:59:59 on the last day of February.
        pDateTo = pDate.AddMonths(1).AddSeconds(-1)

        lsData &= "<tr><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " TEBillStatus='N'", "TimeSummary") & "</td>"
        lsData &= "<td>Month</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(pDate, pDateTo, Request("path"), " ELBilled='N'", "ExpenseSummary") & "</td></tr></table>"

        ' The finished table is written directly into the response rather than into a page
        ' control.
        Response.Write(lsData)

    End Sub

    ''' <summary>
    ''' Sums hours, or units times cost, for one employee between two dates with SQL BETWEEN
    ''' (inclusive), adds the given status filter, and returns the total formatted for display.
    ''' </summary>
    Private Function ff_GetQuickSummaryData(ByVal pDateFrom As Date, ByVal pDateTo As Date, ByVal pEmpID As String, ByVal pWhereClause As String, ByVal pSummaryType As String) As String

        Dim lsQuery As String
        Dim lsData As String

        Try

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Doubling single quotes keeps the employee ID inside its SQL string literal.
                    lsQuery = "SELECT SUM(aHours) FROM TimeEntry where EmployeeID='" & Microsoft.VisualBasic.Strings.Replace(pEmpID, "'", "''") & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ' Jet needs #-delimited date literals, while other providers get quoted
                        ' strings; MakeUSDATE supplies the text in both cases.
                        lsQuery &= "AND TEDate BETWEEN #" & MakeUSDATE(pDateFrom) & "# AND #" & MakeUSDATE(pDateTo) & "#"
                    Else
                        lsQuery &= "AND TEDate BETWEEN '" & MakeUSDATE(pDateFrom) & "' AND '" & MakeUSDATE(pDateTo) & "'"
                    End If
                Case "EXPENSESUMMARY"
                    lsQuery = "SELECT SUM (ELUnits * ELCost) as ELCost FROM ExpenseLog where EmployeeID='" & Microsoft.VisualBasic.Strings.Replace(pEmpID, "'", "''") & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        lsQuery &= "AND ELDate BETWEEN #" & MakeUSDATE(pDateFrom) & "# AND #" & MakeUSDATE(pDateTo) & "#"
                    Else
                        lsQuery &= "AND ELDate BETWEEN '" & MakeUSDATE(pDateFrom) & "' AND '" & MakeUSDATE(pDateTo) & "'"
                    End If
            End Select
            ' The filter is appended as raw SQL; the callers in this page pass only fixed
            ' bill-status conditions.
            lsQuery &= " AND " & pWhereClause & ";"

            lsData = gf_ExecuteQueryScalar(lsQuery, Session("cnGlobal"))

            ' An empty scalar, as when no rows match, becomes zero built with gs_decChar so that
            ' the formatting below can parse it.
            If lsData = "" Then
                lsData = "0" & gs_decChar & "0"
            End If

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Hours are shown as a number with two decimals, while expenses are shown as
                    ' currency in the current culture.
                    ff_GetQuickSummaryData = FormatNumber(lsData, 2)
                Case "EXPENSESUMMARY"
                    ff_GetQuickSummaryData = FormatCurrency(lsData, 2)
            End Select

        Catch exp As Exception
            ' After an exception the function returns Nothing, which concatenates as an empty
            ' table cell.
            gp_ExceptionHandler(exp)
        End Try

    End Function

End Class
