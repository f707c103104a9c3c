' Shows the signed-in employee's time entries for a chosen period in a paged, sortable grid. On
' the first request the period dropdown and the session copy of the period are synced, the
' week-start day is stored in session, and the entries are loaded. Period changes, refresh, paging
' and sorting all go through fp_GetTimeEntries. That method turns the period into a date filter,
' counts the matching rows to size the grid's virtual paging, and then fetches one page. Edit and
' delete commands redirect to other pages, carrying the entry ID.
Imports System.Data
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI.WebControls

Imports ControlHoursChecker
Imports RenneLin.mdlReports

Partial Class Mobile_mTimeViewer
    Inherits System.Web.UI.Page

    Private iweek As Integer = 1

#Region " Page Events "

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Runs only on the first request; later postbacks reload data through the event handlers
        ' below.
        If IsPostBack = False Then
            ' The session keeps the chosen period between visits: the dropdown's default seeds it
            ' when it is absent, and otherwise the dropdown is restored from it.
            If Session("mPeriod") Is Nothing Then
                Session("mPeriod") = ddPeriod.SelectedValue
            Else
                ddPeriod.SelectedValue = CType(Session("mPeriod"), String)
            End If

            ' Reads the week-begin-day setting, falling back to the current culture's first day
            ' name, and stores it as a number in session.
            Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

            ' The first load asks for page 0, up to 1000 records, in the default date order.
            fp_GetTimeEntries(0, 1000, "")

        End If

    End Sub

#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Looks up the period's start and end dates with gp_selStaticDate and returns a TEDate range
    ''' condition to put after WHERE.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, _
                                   ByVal pDate As Date, _
                                   Optional ByVal RptPrint As Boolean = False, _
                                   Optional ByRef fromDate As String = "", _
                                   Optional ByRef toDate As String = "") As String
        Dim dStartDate As Date
        Dim dEndDate As Date

        'Get the start and end date of the given period
        gp_selStaticDate(pPeriod.ToUpper, dStartDate, dEndDate)

        ' The SQL provider gets quoted ISO dates; any other provider gets #-delimited US-format
        ' dates.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            'Build up date filters with the start and end date
            Return "TEDate BETWEEN '" & gf_ConvertDateToISOFormat(dStartDate) & "' AND '" & gf_ConvertDateToISOFormat(dEndDate) & "'"
        Else
            Return "TEDate BETWEEN #" & MakeUSDATE(dStartDate, False) & "# AND #" & MakeUSDATE(dEndDate, False) & "#"
        End If
    End Function

#End Region

#Region " Data Grid "

    ''' <summary>
    ''' iPage is the zero-based page, iRecords the page size, and strSort either empty or a complete
    ''' ORDER BY clause with its semicolon.
    ''' </summary>
    Private Sub fp_GetTimeEntries(ByVal iPage As Integer, _
                                  ByVal iRecords As Integer, _
                                  ByVal strSort As String)


        Dim dateFIlter As String
        Dim CountSQL As String
        Dim dt As DataTable
        Dim strSQL As String
        Dim dateToday As Date = Date.Today
        Dim d As String = gf_ConvertDateToString(CStr(dateToday.Day), CStr(dateToday.Month), CStr(dateToday.Year))
        Dim iCount As Integer


        dateFIlter = GetDateFilter(ddPeriod.SelectedValue, CDate(d))

        ' find the total number of records
        CountSQL = "SELECT COUNT(*)" & _
                   "FROM TimeEntry " & _
                   "WHERE " & dateFIlter & " AND (EmployeeID = '" & Replace(DirectCast(Session("gs_UserID"), String), "'", "''") & "');"

        ' The total count becomes VirtualItemCount, so the pager covers every matching row even
        ' though only one page is bound.
        iCount = CInt(gf_ExecuteQueryScalar(CountSQL, CType(Session("cnGlobal"), OleDbConnection)))
        gridTE.VirtualItemCount = iCount

        ' Get the actual data
        strSQL = "SELECT TimeEntry.TEDate,TimeEntry.ProjectID, TimeEntry.ActivityID, TimeEntry.TEDescription, " & _
                 "TimeEntry.TEID, TimeEntry.aHours, TimeEntry.TEBill, TimeEntry.TEBillStatus, TimeEntry.TEPosted, TimeEntry.TEMemo " & _
                 "FROM TimeEntry "
        ' Doubling single quotes keeps the user ID inside its string literal.
        strSQL = strSQL & _
                 "WHERE " & dateFIlter & " AND (EmployeeID = '" & Replace(DirectCast(Session("gs_UserID"), String), "'", "''") & "') "

        ' Determine sort order
        If strSort.Equals(String.Empty) Then
            strSQL &= "ORDER BY TimeEntry.TEDate;"
        Else
            ' strSort already holds "ORDER BY ...;", as built by gridTE_SortCommand.
            strSQL &= strSort
        End If

        ' Get datatable from the database
        dt = New DataTable
        dt.BeginLoadData()
        ' The page, size and session MaximumRecords are passed to gf_GetDataTable; page and size
        ' are narrowed to Short, so they must fit that range.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, CShort(iPage), CShort(iRecords), CInt(Session("MaximumRecords")), False)
        dt.EndLoadData()

        ' Load datatable into the webgrid
        gridTE.DataSource = Nothing
        gridTE.DataSource = dt
        gridTE.DataBind()

        ' Relase datatable
        dt = Nothing

    End Sub

    Protected Sub gridTE_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridTE.PageIndexChanged

        ' The new index is set before reloading so the grid binds on the right page; the selection
        ' is then cleared because row positions now refer to different entries.
        gridTE.CurrentPageIndex = e.NewPageIndex
        fp_GetTimeEntries(e.NewPageIndex, gridTE.PageSize, "")
        gridTE.SelectedIndex = -1

    End Sub

    Protected Sub gridTE_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTE.ItemCommand
        Dim strParam As String

        ' CommandArgument carries the entry ID passed on to the target page.
        strParam = e.CommandArgument.ToString

        ' Handle the edit button command
        If e.CommandName.ToLower.Equals("edit") Then
            Response.Redirect("mAddEditTE.aspx?TEID=" & strParam, True)

            ' Handle the delete button command
        ElseIf e.CommandName.ToLower.Equals("delete") Then
            Response.Redirect("mDelete.aspx?Type=TIME&ID=" & strParam, True)
        End If

    End Sub

    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged

        ' A new period resets paging to the first page, because the old page index may not exist
        ' in the new result.
        Session("mPeriod") = ddPeriod.SelectedValue
        gridTE.CurrentPageIndex = 0
        fp_GetTimeEntries(gridTE.CurrentPageIndex, gridTE.PageSize, "")

    End Sub

    Protected Sub gridTE_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridTE.SortCommand

        Dim strSort As String

        ' Clicking the same column again flips the order, while a new column starts ascending; for
        ' example, TEDate gives "ORDER BY TEDate ASC;" and a second click gives DESC.
        If Session("TCSV_LastSortField") = e.SortExpression.ToString Then
            If Session("TCSV_LastSortOrder") = "ASC" Then
                strSort = e.SortExpression.ToString & " DESC"
                Session("TCSV_LastSortOrder") = "DESC"
            Else
                strSort = e.SortExpression.ToString & " ASC"
                Session("TCSV_LastSortOrder") = "ASC"
            End If
        Else
            strSort = e.SortExpression.ToString & " ASC"
            Session("TCSV_LastSortOrder") = "ASC"
        End If
        strSort = "ORDER BY " & strSort & ";"

        fp_GetTimeEntries(gridTE.CurrentPageIndex, gridTE.PageSize, strSort)

        ' Saved after the query so that the next click compares against this column.
        Session("TCSV_LastSortField") = e.SortExpression.ToString
        gridTE.SelectedIndex = -1

    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click

        ' Refresh reuses the period handler: it saves the period, returns to page 0 and reloads in
        ' default order.
        ddPeriod_SelectedIndexChanged(ddPeriod, EventArgs.Empty)

    End Sub

#End Region

End Class
