Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the lookup list for one view category. It picks a query by pTableName, narrows it
    ''' using the user's session flags and saved filter settings, and sorts it by a session-held
    ''' field, filling that field with a default when it is blank. The rows come from
    ''' gf_GetDataTable. Each query returns a single column named ID in the form "code |. name". An
    ''' unmatched pTableName returns the empty table created below.
    ''' </summary>
    Private Function ff_Build_DataTables(ByVal pTableName As String) As DataTable
        'AJAX Lists
        Dim ls_sql As String = String.Empty
        Dim dt As New DataTable
        Dim Filters As Boolean
        ' The page checkbox decides whether the user's saved filter lists are read and applied to
        ' the query.
        Filters = chkFilters.Checked

        Dim ls_UserID As String = UCase(Session("gs_UserID"))
        Dim MaxRecords As Integer = Session("MaximumRecords")
        Dim l_DB As OleDbConnection = Session("cnGlobal")
        Dim ls_DataProvider As String = UCase(Session("gs_DataProvider"))
        Select Case pTableName
            Case "ProjectManager"
                ' Each row reads like "E01 |. First Last"; the ' |. ' separator joins the ID and
                ' the display name in one column.
                ls_sql = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "

                ' IsSub=0 opens the WHERE clause so every optional clause after it can begin with
                ' AND. gs_EmpFilter is appended as raw SQL, so it must carry its own leading AND
                ' and a trailing space for the next clause to join correctly.
                ls_sql = ls_sql & "WHERE IsSub=0 "
                If Session("gs_EmpFilter") <> "" Then
                    ls_sql = ls_sql + Session("gs_EmpFilter")
                End If

                If Filters = True Then
                    ' The EMP_FILTERS setting is cached in session and inserted verbatim inside
                    ' IN(...), so it must already be a comma-separated list of literal IDs.
                    Session("fs_EmployeeFilterList") = gf_GetSettings(l_DB, "EMP_FILTERS", "", True, ls_UserID)
                    If Session("fs_EmployeeFilterList") <> "" Then ls_sql += "AND (EmployeeID IN(" & Session("fs_EmployeeFilterList") & ")) "
                End If
                ' Without the right to bill for other managers, the list shrinks to the user's own
                ' employee row. Single quotes are doubled, so an ID like O'Neil stays one valid
                ' literal.
                If Session("AllowBillOtherMgrs_BR") = False Then
                    ls_sql = ls_sql & " AND EmployeeID = '" & Replace(Session("gs_UserID").ToString, "'", "''") & "' "
                End If
                ' The sort column is kept in session and defaults to EmployeeID on first use. It
                ' is inserted unquoted as a column name.
                If Session("BR_EmployeeListSortField") = "" Then Session("BR_EmployeeListSortField") = "EmployeeID"
                ls_sql += "ORDER BY " & Session("BR_EmployeeListSortField") & ";"
                dt = gf_GetDataTable(l_DB, ls_sql, 0, 10, MaxRecords, True)

            Case "Project"

                ls_sql = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project "

                ' Project access is restricted only when employee control is not skipped, security
                ' is on and the user is not SUPERVISOR (compared case-insensitively). In that case
                ' the inner join keeps only projects listed for this user in EmployeeControl rows
                ' with ControlType 1.
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_sql += " INNER JOIN (" & _
                        "SELECT ControlID " & _
                        "FROM EmployeeControl " & _
                        "WHERE  ControlType = 1 " & _
                        "AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    ls_sql = ls_sql & " ON Project.ProjectID = EC.ControlID "
                End If
                ' Only Active projects are listed. The WHERE clause comes after the optional join,
                ' so the saved filter below starts with AND.
                ls_sql = ls_sql & " WHERE (ProjectStatus = 'Active') "
                If Filters = True Then
                    Session("fs_ProjectFilterList") = gf_GetSettings(l_DB, "PROJ_FILTERS", "", True, ls_UserID)
                    Dim ls_Filter As String = Session("fs_ProjectFilterList")
                    ' One trailing comma is trimmed, so "P1,P2," becomes "P1,P2" and IN(...) stays
                    ' valid. The trimmed list is written back to session.
                    If ls_Filter.EndsWith(",") Then
                        ls_Filter = ls_Filter.Substring(0, ls_Filter.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = ls_Filter
                    If Session("fs_ProjectFilterList") <> "" Then ls_sql += "AND (ProjectID IN(" & Session("fs_ProjectFilterList") & ")) "
                End If
                If Session("BR_ProjectListSortField") = "" Then Session("BR_ProjectListSortField") = "ProjectID"
                ls_sql += "ORDER BY " & Session("BR_ProjectListSortField") & ";"
                dt = gf_GetDataTable(l_DB, ls_sql, 0, 10, MaxRecords, True)
            Case "Client"
                'Filter for related tables, since Microsoft Access can't handle > 1 table in a where clause.

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' JET takes the IIF(ISNULL(col)) form and the other provider takes
                    ' ISNULL(col,''). Either way a null company yields "C01 |. " instead of a null
                    ' ID.
                    ls_sql = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    ls_sql = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If
                If Session("giBR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' The nested join collects the distinct client IDs of projects the user
                    ' controls, so only clients with at least one such project remain.
                    ls_sql = ls_sql & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    ls_sql = ls_sql & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    ls_sql += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                    ls_sql = ls_sql & "ON Project.ProjectID = EC2.ControlID) EC "
                    ls_sql = ls_sql & "ON Client.ClientID = EC.ClientID "
                End If
                If Filters = True Then
                    Session("fs_ClientFilterList") = gf_GetSettings(l_DB, "CLIENT_FILTERS", "", True, ls_UserID)
                    ' In the Client query this is the first condition, so the saved filter opens
                    ' with WHERE rather than AND.
                    If Session("fs_ClientFilterList") <> "" Then ls_sql += " WHERE (Client.ClientID IN(" & Session("fs_ClientFilterList") & ")) "
                End If
                'Following runs if Employee Control is being skipped
                If Session("giBR_SkipEmployeeControl") = True Then
                    If Session("AllowBillOtherMgrs_BR") = False Then
                        If ls_DataProvider = "JET" Then
                            ls_sql = "SELECT DISTINCT(Client.ClientID & ' |. ' & Client.ClientCompany)  as ID "
                        Else
                            ls_sql = "SELECT DISTINCT(Client.ClientID + ' |. ' + Client.ClientCompany)  as ID "
                        End If
                        ls_sql = ls_sql & " FROM Client INNER JOIN Project ON Client.ClientID = Project.ClientID  "
                        ls_sql = ls_sql & " WHERE Project.EmployeeID ='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' AND Project.ProjectStatus <> 'Main' "
                    Else    'If AllowBillOther = True
                        If Session("BR_ClientListSortField") = "" Then Session("BR_ClientListSortField") = "ClientID"
                        ls_sql += "ORDER BY Client." & Session("BR_ClientListSortField") & ";"
                    End If
                End If

                dt = gf_GetDataTable(l_DB, ls_sql, 0, 10, MaxRecords, True)
            ' The three group lists are not limited by user or by saved filters. Each has its own
            ' session sort key with a default of its ID column.
            Case "ClientGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_sql = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    ls_sql = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If
                If Session("fs_CGListSortField") = "" Then Session("fs_CGListSortField") = "CGID"
                ls_sql += "ORDER BY " & Session("fs_CGListSortField") & ";"
                dt = gf_GetDataTable(l_DB, ls_sql, 0, 10, MaxRecords, True)
            Case "ProjectGroup"
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_sql = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    ls_sql = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If
                If Session("fs_PGListSortField") = "" Then Session("fs_PGListSortField") = "PGID"
                ls_sql += "ORDER BY " & Session("fs_PGListSortField") & ";"
                dt = gf_GetDataTable(l_DB, ls_sql, 0, 10, MaxRecords, True)
            Case "ProjectManagerGroup"
                ' The employee-group label joins with & on JET and + otherwise; a null EGName is
                ' not replaced here as it is for the other groups.
                If ls_DataProvider = "JET" Then
                    ls_sql = "SELECT EGID & ' |. ' & EGName  as ID FROM EmployeeGroup "
                Else
                    ls_sql = "SELECT EGID + ' |. ' + EGName  as ID FROM EmployeeGroup "
                End If
                If Session("fs_PMGListSortField") = "" Then Session("fs_PMGListSortField") = "EGID"
                ls_sql += "ORDER BY " & Session("fs_PMGListSortField") & ";"
                dt = gf_GetDataTable(l_DB, ls_sql, 0, 10, MaxRecords, True)
        End Select
        Return dt
    End Function
    ''' <summary>
    ''' Maps the view index to a list: 0 client, 1 project, 2 and 6 project manager, 3 client group,
    ''' 4 project group, 5 manager group, and 7 a fixed set of billing types. The index is saved in
    ''' ViewBy, and the result is stored in BRTableAjax for the From/To lists. For an index outside
    ''' 0–7, Nothing is stored.
    ''' </summary>
    Private Sub fp_FillFromToAjaxText()
        'Sets the Ajax list from text boxes and populates ajax data table

        Dim dt As DataTable = Nothing
        Session("ViewBy") = cmbViewBy.SelectedIndex
        ' The filter link is hidden first and shown again only for the client, project and manager
        ' views, the same cases lnkFilter_Click handles.
        lnkFilter.Visible = False
        Select Case cmbViewBy.SelectedIndex
            Case 0
                dt = ff_Build_DataTables("Client")
                lnkFilter.Visible = True
            Case 1
                lnkFilter.Visible = True
                dt = ff_Build_DataTables("Project")
            Case 2, 6
                dt = ff_Build_DataTables("ProjectManager")
                lnkFilter.Visible = True
            Case 3
                dt = ff_Build_DataTables("ClientGroup")
            Case 4
                dt = ff_Build_DataTables("ProjectGroup")
            Case 5
                dt = ff_Build_DataTables("ProjectManagerGroup")
            'Build overhead user-defined groupings
            Case 7
                ' View 7 is built in memory rather than read from the database. It uses a single
                ' column named ID, like the database lists, so the same consumer can read it.
                Dim BRUDGROUpings() As String = {"Fixed", "Hourly", "Hourly Not to Exceed", "Marketing", "Overhead", "Percentage", "Recurring", "Recurring With Cap", "Recurring + Expense", "Cost + Percentage", "Cost + Fixed Fee"}
                dt = New DataTable
                Dim dc As DataColumn = New DataColumn
                dt.Columns.AddRange(New DataColumn() {dc})
                dt.TableName = "WS"

                dc.Caption = "ID"
                dc.ColumnName = "ID"
                ' 0 To 10 covers exactly the 11 array entries, so adding a grouping means raising
                ' this bound too.
                For MyGroup As Short = 0 To 10
                    Dim datarow As DataRow = dt.NewRow()
                    datarow("ID") = BRUDGROUpings(MyGroup)
                    dt.Rows.Add(datarow)
                Next
                ' AcceptChanges leaves every row in the Unchanged state, the same state as a
                ' freshly loaded table.
                dt.AcceptChanges()
                dc = Nothing

        End Select
        Session("BRTableAjax") = dt
        ' For view 7 the From/To list links keep their current visibility; every other view shows
        ' both.
        If cmbViewBy.SelectedIndex = 7 Then
            'hide ajax texbox
        Else
            lnkListIDFrom.Visible = True
            lnkListIDTo.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Stores view index, period index, ID range and date range as one string joined by " .| ",
    ''' e.g. "1 .| 2 .| P100 .| P200 .| from .| to", under BR_DisplaySettings. fp_GetLastUserInfo
    ''' splits on the same separator by position, so the order must match there, and a text value
    ''' containing " .| " would shift the fields. Any exception is caught here and not passed on.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim ls_UserID As String = CStr(Session("gs_UserID").ToUpper)
            Dim ls_LineItem As String

            ls_LineItem = cmbViewBy.SelectedIndex

            'separates by .|
            ls_LineItem = ls_LineItem & " .| " & cmbPeriod.SelectedIndex
            ls_LineItem = ls_LineItem & " .| " & txtIDFrom.Text
            ls_LineItem = ls_LineItem & " .| " & txtIDTo.Text

            ls_LineItem = ls_LineItem & " .| " & txtDateFrom.Text
            ls_LineItem = ls_LineItem & " .| " & txtDateTo.Text
            Dim l_DB As OleDbConnection = Session("cnGlobal")
            gf_WriteSettings(l_DB, "BR_DisplaySettings", ls_LineItem, True, ls_UserID)

        Catch Ex As Exception

        End Try

    End Sub

    'Sub to load user's last info into controls
    Private Sub fp_GetLastUserInfo()
        ' Any failing statement, such as a bad index or a value the combo cannot select, is
        ' skipped and execution continues with the next line.
        On Error Resume Next
        Dim ls_UserID As String = UCase(CStr(Session("gs_UserID")))
        ' Saved settings are restored only when employee control is skipped and billing for other
        ' managers is allowed. The default "0" splits into a single element, so nothing is
        ' restored.
        If Session("giBR_SkipEmployeeControl") = True AndAlso Session("AllowBillOtherMgrs_BR") = True Then
            Dim l_DB As OleDbConnection = Session("cnGlobal")
            Dim ls_DisplaySettings As String = gf_GetSettings(l_DB, "BR_DisplaySettings", "0", True, ls_UserID)

            Dim DisplayArray() As String = Split(ls_DisplaySettings, " .| ")
            ' UBound > 2 guarantees only four parts. If indexes 4 or 5 are absent, those
            ' assignments fail and are skipped by On Error Resume Next.
            If UBound(DisplayArray) > 2 Then

                cmbViewBy.SelectedIndex = DisplayArray(0)
                cmbPeriod.SelectedIndex = DisplayArray(1)
                txtIDFrom.Text = DisplayArray(2)
                txtIDTo.Text = DisplayArray(3)
                txtDateFrom.Text = DisplayArray(4)
                txtDateTo.Text = DisplayArray(5)
            End If
        End If

    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Sets CalledFrom in session before gp_OpenReport opens the BR report.
    ''' </summary>
    Protected Sub fp_PrintReport()
        Session("CalledFrom") = "Billing\BR.aspx"
        gp_OpenReport("BR", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' For data rows, adds client-side handlers to the percent-complete box; each data row must
    ''' contain txtPercentComplete, or the cast fails. Editable boxes are then disabled according to
    ''' the user's rights. The Nothing checks cover rows such as headers that lack these boxes.
    ''' </summary>
    Protected Sub gridBR_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridBR.RowCreated
        Dim txtbox As Control
        If e.Row.RowType = DataControlRowType.DataRow Then
            txtbox = e.Row.FindControl("txtPercentComplete")
            CType(txtbox, TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
            CType(txtbox, TextBox).Attributes.Add("onblur", "javascript:textPercentComplete(this)")

        End If
        If Session("AllowUpdate_BR") = False Then
            If Not e.Row.FindControl("txtDiscount") Is Nothing Then CType(e.Row.FindControl("txtDiscount"), TextBox).Enabled = False
            If Not e.Row.FindControl("txtRetainer") Is Nothing Then CType(e.Row.FindControl("txtRetainer"), TextBox).Enabled = False
            If Not e.Row.FindControl("txtAmtNextDue") Is Nothing Then CType(e.Row.FindControl("txtAmtNextDue"), TextBox).Enabled = False
            If Not e.Row.FindControl("txtPercentComplete") Is Nothing Then CType(e.Row.FindControl("txtPercentComplete"), TextBox).Enabled = False
            If Not e.Row.FindControl("txtInvDate") Is Nothing Then CType(e.Row.FindControl("txtInvDate"), TextBox).Enabled = False
        End If

        ' Retainer and discount are each disabled if either update rights or their own apply right
        ' is off.
        If Session("ApplyRetainer_BR") = False Then
            If Not e.Row.FindControl("txtRetainer") Is Nothing Then CType(e.Row.FindControl("txtRetainer"), TextBox).Enabled = False
        End If
        If Session("ApplyDiscount_BR") = False Then
            If Not e.Row.FindControl("txtDiscount") Is Nothing Then CType(e.Row.FindControl("txtDiscount"), TextBox).Enabled = False
        End If
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Clears ReturnURL and opens the filter window for the current view's type, aimed at
    ''' txtIDFrom. Other views do nothing, matching where fp_FillFromToAjaxText shows the link.
    ''' </summary>
    Protected Sub lnkFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkFilter.Click
        Session("ReturnURL") = ""
        Select Case cmbViewBy.SelectedIndex
            Case 0
                gp_OpenFilterWindow("CLIENT", Page, "txtIDFrom")
            Case 1
                gp_OpenFilterWindow("PROJECT", Page, "txtIDFrom")
            Case 2, 6
                gp_OpenFilterWindow("EMPLOYEE", Page, "txtIDFrom")
        End Select
    End Sub
End Class
End Namespace
