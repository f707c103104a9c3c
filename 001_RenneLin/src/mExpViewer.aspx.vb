' Shows the signed-in user's expense log entries for a chosen period in a paged, sortable grid,
' and sends edit and delete clicks to other pages. Every path ends in fp_GetExpenseEntries, which
' builds a date filter from the period dropdown, counts matching rows for the grid's virtual
' paging, then loads one page. The selected period is kept in Session "mPeriod" so it survives
' navigation, and the last sort field and direction are also kept in Session. The connection and
' the data provider also come from Session, and the provider decides the date syntax.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ControlHoursChecker
Imports RenneLin.mdlReports

Partial Public Class Mobile_mExpViewer
    Inherits System.Web.UI.Page
    Dim iweek As Integer = 1

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' On the first visit the dropdown's default period is saved; on later visits the saved
            ' period is restored.
            If Session.Item("mPeriod") Is Nothing Then
                Session.Item("mPeriod") = ddPeriod.SelectedValue
            Else
                ddPeriod.SelectedValue = Session.Item("mPeriod")
            End If
            ' Falls back to the current culture's DayNames(0), which is Sunday, when
            ' WEEK_WEEKBEGINDAY is not set.
            Session.Item("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
            ' The first load asks for page 0 with up to 1000 records in default date order.
            fp_GetExpenseEntries(0, 1000, "")
        End If
    End Sub

    ''' <summary>
    ''' Gets start and end dates from gp_selStaticDate using the upper-cased period. It returns
    ''' quoted ISO dates for the "SQL" provider and #-delimited US dates for any other provider.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As DateTime, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim StartDate As DateTime
        Dim EndDate As DateTime

        gp_selStaticDate(pPeriod.ToUpper, StartDate, EndDate)
        Select Case UCase(Session.Item("gs_DataProvider"))
            Case "SQL"
                Return "ELDate BETWEEN '" & gf_ConvertDateToISOFormat(StartDate) & "' AND '" & gf_ConvertDateToISOFormat(EndDate) & "'"
            Case Else
                Return "ELDate BETWEEN #" & MakeUSDATE(StartDate, False) & "# AND #" & MakeUSDATE(EndDate, False) & "#"
        End Select
    End Function

    Private Sub fp_GetExpenseEntries(ByVal iPage As Integer, ByVal iRecords As Integer, ByVal strSort As String)

        Dim currentDate As DateTime = DateTime.Today
        Dim sdate As String = gf_ConvertDateToString(currentDate.Day, currentDate.Month, currentDate.Year)

        Dim fromDate As String = ""
        Dim strDateFilter As String = GetDateFilter(ddPeriod.SelectedValue, CDate(sdate), False, fromDate)
        ' The count uses the same filter as the row query, so VirtualItemCount lets the pager
        ' cover every matching row while only one page is bound.
        Dim strSQL As String = "SELECT COUNT(*)FROM ExpenseLog "
        ' Single quotes in the user ID are doubled so the string literal stays intact.
        strSQL &= "WHERE " & strDateFilter & " AND (EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "');"
        Dim iTotalRecords As Integer = gf_ExecuteQueryScalar(strSQL, CType(Session.Item("cnGlobal"), OleDbConnection))
        gridEL.VirtualItemCount = iTotalRecords

        strSQL = "SELECT ExpenseLog.ELDate,ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, "
        strSQL &= "ExpenseLog.ELID, ExpenseLog.ELChgAmt as ELCost, ExpenseLog.ELBillable, ExpenseLog.ELBilled, ExpenseLog.ELPosted, ExpenseLog.ELMemo "
        strSQL &= "FROM ExpenseLog "
        strSQL &= "WHERE " & strDateFilter & " AND (EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') "
        ' A non-empty strSort must be a complete "ORDER BY ...;" clause, as built by
        ' gridEL_SortCommand.
        If strSort.Equals(String.Empty) Then
            strSQL = strSQL & "ORDER BY ExpenseLog.ELDate;"
        Else
            strSQL = strSQL & strSort
        End If
        Dim dtExpense As New DataTable
        dtExpense.BeginLoadData()

        ' The table from gf_GetDataTable replaces the one created above. CShort overflows if the
        ' page or record count is above 32767.
        dtExpense = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), strSQL, CShort(iPage), CShort(iRecords), CInt(Session.Item("MaximumRecords")), False)
        dtExpense.EndLoadData()

        gridEL.DataSource = Nothing        'clear the datagrid's contents
        gridEL.DataSource = dtExpense
        gridEL.DataBind()
        dtExpense = Nothing
    End Sub

    ''' <summary>
    ''' Paging reloads with an empty sort, so a column sort chosen earlier falls back to date order.
    ''' </summary>
    Protected Sub gridEL_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridEL.PageIndexChanged
        gridEL.CurrentPageIndex = e.NewPageIndex
        fp_GetExpenseEntries(e.NewPageIndex, gridEL.PageSize, "")
        gridEL.SelectedIndex = -1
    End Sub

    Protected Sub gridEL_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridEL.ItemCommand
        Dim iELID As String = e.CommandArgument.ToString

        If e.CommandName.ToLower.Equals("edit") Then
            ' Passing True ends the current response right after the redirect.
            Response.Redirect("mAddEditEL.aspx?ELID=" & iELID, True)
        ElseIf e.CommandName.ToLower.Equals("delete") Then
            Response.Redirect("mDelete.aspx?Type=EXP&ID=" & iELID, True)
        End If

    End Sub

    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddPeriod.SelectedIndexChanged
        Session.Item("mPeriod") = ddPeriod.SelectedValue
        ' Returns to the first page because the new period may have fewer pages.
        gridEL.CurrentPageIndex = 0
        fp_GetExpenseEntries(gridEL.CurrentPageIndex, gridEL.PageSize, "")
    End Sub

    Protected Sub gridEL_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridEL.SortCommand
        Dim strSortBy As String

        ' Clicking the same column again flips the direction, and a new column starts ascending.
        ' For example, clicking ELDate gives "ORDER BY ELDate ASC;", and clicking it again gives
        ' DESC.
        If Session.Item("TCSV_LastSortField") = e.SortExpression.ToString Then
            If Session.Item("TCSV_LastSortOrder") = "ASC" Then
                strSortBy = e.SortExpression.ToString & " DESC"
                Session.Item("TCSV_LastSortOrder") = "DESC"
            Else
                strSortBy = e.SortExpression.ToString & " ASC"
                Session.Item("TCSV_LastSortOrder") = "ASC"
            End If
        Else
            strSortBy = e.SortExpression.ToString & " ASC"
            Session.Item("TCSV_LastSortOrder") = "ASC"
        End If
        strSortBy = "ORDER BY " & strSortBy & ";"
        fp_GetExpenseEntries(gridEL.CurrentPageIndex, gridEL.PageSize, strSortBy)
        Session.Item("TCSV_LastSortField") = e.SortExpression.ToString
        gridEL.SelectedIndex = -1
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRefresh.Click
        ' Refresh reuses the period handler, so it also resets to the first page and clears any
        ' sort.
        ddPeriod_SelectedIndexChanged(ddPeriod, EventArgs.Empty)
    End Sub

End Class
