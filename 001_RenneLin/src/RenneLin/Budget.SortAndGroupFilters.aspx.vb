' Handles the budget page's postbacks for its service (activity) grid and expense grid: column
' sorting, tab switching, cancel, and lookups that fill rate, cost and tax fields. The sort
' handlers flip the direction per column using session keys, append an ORDER BY to the base SQL
' kept in session, rebind the grid and save the sort for the upper-cased user ID. Tab and add-new
' handlers all run fp_CancelBud first, which moves the pending BudgetMode from session into view
' state. That is how lnkCancel_Click later decides whether to reopen an add form. The lookups
' share the page-level cmd, dreader, sSql and _dataTable fields, and release them in Finally
' blocks.
#Region "Imports statements"

Imports System
Imports System.Web
Imports System.Web.Mail
Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls
Imports RenneLin
Imports CrystalDecisions.Shared

#End Region

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Clicking the column already sorted flips ASC and DESC, and any other column starts at ASC.
    ''' For example, clicking "Amount" twice gives "Amount ASC" and then "Amount DESC". Any
    ''' exception is swallowed by the empty Catch. If that happens before LastSortField is stored,
    ''' the next click on that column is treated as a new column and sorts ascending again.
    ''' </summary>
    Private Sub GridExpense_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridExpense.SortCommand
        Try
            Dim sSortStr As String

            ' Before any sort this session entry is empty, so the first click on any column takes
            ' the ascending branch.
            If Session("BudgGridExp_LastSortField") = e.SortExpression.ToString() Then
                If Session("BudgGridExp_LastSortOrder") = "ASC" Then
                    sSortStr = e.SortExpression.ToString() & " DESC"
                    Session("BudgGridExp_LastSortOrder") = "DESC"
                Else
                    sSortStr = e.SortExpression.ToString() & " ASC"
                    Session("BudgGridExp_LastSortOrder") = "ASC"
                End If
            Else
                sSortStr = e.SortExpression.ToString() & " ASC"
                Session("BudgGridExp_LastSortOrder") = "ASC"
            End If

            ' The order clause is stored apart from the base query in ls_BudgExpSql and joined to
            ' it here, for example base & " ORDER BY Amount DESC" & ";". So the base query must
            ' not already end in a semicolon or its own ORDER BY.
            Session("fs_BudgExpOrderBy") = " ORDER BY " & sSortStr
            sSql = Session("ls_BudgExpSql") & Session("fs_BudgExpOrderBy") & ";"

            ' The rows are fetched from the database again in the new order, not re-sorted in
            ' memory.
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)

            BindGrid(GridExpense, _dataTable)

            fp_FillAmtGridColumn("Expenses")

            Session("BudgGridExp_LastSortField") = e.SortExpression.ToString()

            ' The selection is cleared because a row index chosen before the sort would now point
            ' at a different record.
            GridExpense.SelectedIndex = -1

            ' The full sort string, direction included, is written under the BUDGEXP_GRID_SORTFLD
            ' setting for the upper-cased user ID.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGEXP_GRID_SORTFLD", sSortStr, True, Session("gs_UserID").ToUpper())

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the expense sort handler but uses the BudgGridServ and fs_BudgServOrderBy session
    ''' keys, so each grid keeps its own sort column and direction.
    ''' </summary>
    Private Sub gridService_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridService.SortCommand
        Try
            Dim sSortStr As String

            If Session("BudgGridServ_LastSortField") = e.SortExpression.ToString() Then
                If Session("BudgGridServ_LastSortOrder") = "ASC" Then
                    sSortStr = e.SortExpression.ToString() & " DESC"
                    Session("BudgGridServ_LastSortOrder") = "DESC"
                Else
                    sSortStr = e.SortExpression.ToString() & " ASC"
                    Session("BudgGridServ_LastSortOrder") = "ASC"
                End If
            Else
                sSortStr = e.SortExpression.ToString() & " ASC"
                Session("BudgGridServ_LastSortOrder") = "ASC"
            End If

            Session("fs_BudgServOrderBy") = " ORDER BY " & sSortStr
            sSql = Session("ls_BudgServSql") & Session("fs_BudgServOrderBy") & ";"

            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)

            BindGrid(gridService, _dataTable)

            fp_FillAmtGridColumn("Services")

            Session("BudgGridServ_LastSortField") = e.SortExpression.ToString()

            gridService.SelectedIndex = -1

            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGSERV_GRID_SORTFLD", sSortStr, True, Session("gs_UserID").ToUpper())

        Catch ex As Exception

        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        ' lnkCancel_Click never reads its sender or event arguments, so passing Nothing for both
        ' is harmless.
        lnkCancel_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' By the time fp_CancelBud returns, view state holds the mode that was just cancelled. If that
    ''' mode was not an edit, for example "New Expense" or empty, the add form for whichever grid is
    ''' visible is opened again and the mode is cleared. A cancelled edit only resets the toolbar.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_CancelBud()

        If Not ViewState("BudgetMode").ToString.Contains("Edit") Then
            If GridExpense.Visible = True Then
                fp_AddExpense()
            Else
                fp_AddActivity()
            End If
            ViewState("BudgetMode") = ""

        End If

    End Sub

    ''' <summary>
    ''' Resets the toolbar to its idle state. Save and Cancel are turned off, New and Estimate
    ''' follow the AllowAddNew_Budget permission, and the add-activity and add-expense links follow
    ''' AllowUpdate_Budget.
    ''' </summary>
    Public Sub fp_CancelBud()

        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = Session("AllowAddNew_Budget")
        lnkNew.Enabled = Session("AllowAddNew_Budget")
        cmdEstimate.Enabled = Session("AllowAddNew_Budget")
        lnkCreateEst.Enabled = Session("AllowAddNew_Budget")
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")

        HideShowCombos()

        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1

        ' The add image button for the mode being cancelled is switched on again, subject to the
        ' same update permission.
        If Session("BudgetMode") = "New Expense" Then
            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
            imgaddExp.Enabled = Session("AllowUpdate_Budget")
        ElseIf Session("BudgetMode") = "New Activity" Then
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
            imgaddAct.Enabled = Session("AllowUpdate_Budget")
        End If

        ' The mode is copied to view state before the session entry is cleared. Any caller that
        ' reads Session("BudgetMode") after this call sees an empty string.
        ViewState("BudgetMode") = Session("BudgetMode")

        Session("BudgetMode") = ""

    End Sub
    ''' <summary>
    ''' Enables both add links according to the update permission. imgaddAct_Click relies on running
    ''' this first and then overriding one link.
    ''' </summary>
    Private Sub fp_EnableControls()
        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
    End Sub
    ''' <summary>
    ''' Switches the page to the service grid and refills it. An add form is reopened only when the
    ''' session still holds a "New Activity" or "New Expense" mode.
    ''' </summary>
    Private Sub pf_btnserviceClick()
        fp_EnableControls()
        GridExpense.Visible = False
        gridService.Visible = True
        fp_ShowHideControls()
        HideShowCombos()
        fp_FillServiceGrid()
        If Session("BudgetMode") = "New Activity" Then
            fp_AddActivity()
        ElseIf Session("BudgetMode") = "New Expense" Then
            fp_AddExpense()
        End If
    End Sub

    ''' <summary>
    ''' Because fp_CancelBud has already cleared the session mode, fp_AddActivity starts with no
    ''' pending mode. The panel images then mark the service tab as selected.
    ''' </summary>
    Protected Sub btnService_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnService.Click

        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()

        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"
    End Sub

    ''' <summary>
    ''' Same flow as the service tab, for expenses. It also resets the service panel's CSS class to
    ''' the inside tab style.
    ''' </summary>
    Protected Sub btnExpense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExpense.Click

        fp_CancelBud()
        fp_EnableControls()
        fp_AddExpense()

        pnlService.BackImageUrl = "../Images/skins/normalhoover.gif"
        pnlService.CssClass = "BQTabElementInside"
        pnlExpense.BackImageUrl = "../Images/skins/tabSelected.gif"

    End Sub
    ''' <summary>
    ''' Opens a new activity entry in place of the grid. Update is disabled because a new, unsaved
    ''' row has nothing to update.
    ''' </summary>
    Protected Sub lnkAddNewAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewAct.Click
        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()
        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
    End Sub
    Protected Sub lnkAddNewExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewExp.Click
        fp_CancelBud()
        fp_EnableControls()
        fp_AddExpense()

        pnlService.BackImageUrl = "../Images/skins/normalhoover.gif"
        pnlService.CssClass = "BQTabElementInside"
        pnlExpense.BackImageUrl = "../Images/skins/tabSelected.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
    End Sub
    ''' <summary>
    ''' lnkAddNewAct is disabled after fp_EnableControls has turned it on. Swapping these two lines
    ''' would leave the link enabled while its image button is in use.
    ''' </summary>
    Protected Sub imgaddAct_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddAct.Click
        fp_CancelBud()
        fp_EnableControls()
        lnkAddNewAct.Enabled = False
        fp_AddActivity()

        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
    End Sub
    Protected Sub imgaddExp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddExp.Click
        fp_CancelBud()
        fp_EnableControls()
        fp_AddExpense()

        pnlService.BackImageUrl = "../Images/skins/normalhoover.gif"
        pnlService.CssClass = "BQTabElementInside"
        pnlExpense.BackImageUrl = "../Images/skins/tabSelected.gif"
        HideControls("Hide Grid", "New")
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
    End Sub

    ''' <summary>
    ''' Employee and employee group exclude each other: typing an employee clears the group, and
    ''' picking a group clears the employee. An empty box changes nothing. On the service tab the
    ''' employee's bill and cost rates are loaded and hours reset before the activity code is
    ''' processed. On the expense tab only the expense code is processed.
    ''' </summary>
    Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmp.TextChanged

        If txtEmp.Text <> "" Then
            ddEmpGroupId.SelectedValue = ""

            Try
                If gridService.Visible = True Then
                    sSql = "Select * from Employee where EmployeeID = ?"

                    ' OleDb binds parameters by position to the ? placeholder, so the name
                    ' "@EmployeeID" only labels the value.
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim())
                    dreader = cmd.ExecuteReader

                    While dreader.Read()
                        ' Appending "" turns a DBNull column into an empty string. If several rows
                        ' match, the last row read supplies the rates.
                        txtRate.Text = dreader("EmpBillRate") & ""
                        TxtCostRate.Text = dreader("EmpCostRate") & ""
                    End While
                    txtHrs.Text = 0
                    ' The reader and command are released here and set to Nothing so the Finally
                    ' block does not release them a second time.
                    cmd.Dispose()
                    cmd = Nothing
                    dreader.Close()
                    dreader = Nothing
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If
                ' Focus moves to the code box of the tab in use: expense code if it is visible,
                ' otherwise activity code.
                If txtExp.Visible Then
                    txtExp.Focus()
                Else
                    txtact.Focus()
                End If
            Catch ex As Exception

            Finally
                ' On an error path this releases the shared command and reader, so the next lookup
                ' on this page starts without an open reader.
                If Not cmd Is Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not dreader Is Nothing Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' After the activity code is processed, its Other1 to Other3 values and the custom field types
    ''' kept in view state go to TxtOther1 to TxtOther3. Single quotes in the code are doubled so
    ''' they stay inside the SQL literal.
    ''' </summary>
    Protected Sub txtact_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtact.TextChanged

        fp_ActivityCode()
        gp_HandleInheritedCustomValuesAndTypes( _
                   "SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = '" & txtact.Text.Replace("'", "''") & "';", _
                   TxtOther1, ViewState("Other1TypeBudgetActivity"), _
                   TxtOther2, ViewState("Other2TypeBudgetActivity"), _
                   TxtOther3, ViewState("Other3TypeBudgetActivity"), _
                   "Activity Code")
        txtHrs.Focus()

    End Sub

    ''' <summary>
    ''' Expense counterpart of the activity-code handler. It reads Other1 to Other3 from the Expense
    ''' row and uses the expense field types kept in view state.
    ''' </summary>
    Protected Sub txtExp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtExp.TextChanged

        fp_ExpenseCode()


        gp_HandleInheritedCustomValuesAndTypes( _
                   "SELECT Expense.Other1,Expense.Other2,Expense.Other3 FROM Expense WHERE ExpID = '" & txtExp.Text.Replace("'", "''") & "';", _
                   TxtOther1, ViewState("Other1TypeBudgetExpense"), _
                   TxtOther2, ViewState("Other2TypeBudgetExpense"), _
                   TxtOther3, ViewState("Other3TypeBudgetExpense"), _
                   "Expense Code")

        txtUnit.Focus()

    End Sub

    ''' <summary>
    ''' An expense group selection clears any expense code, takes its description from the group
    ''' name, and sets units to 1 with cost, markup and taxes at 0. If an expense fee schedule is
    ''' also chosen, its detail rows can replace cost, markup and the three tax rates.
    ''' </summary>
    Private Sub fp_EFSExpGrp()
        If ddXGID.SelectedValue <> "" Then
            txtExp.Text = ""
            sSql = "Select * from ExpenseGroup where XGID = ?"
            Try
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@XGID", ddXGID.SelectedValue)
                dreader = cmd.ExecuteReader

                While dreader.Read()
                    txtDesc.Text = dreader("XGName") & ""
                End While

                dreader.Close()
                dreader = Nothing
                txtUnit.Text = 1
                txtCost.Text = 0
                txtMU.Text = 0
                txtTax1.Text = 0
                txtTax2.Text = 0
                txtTax3.Text = 0
                txtDone.Text = ""

                If ddEFS.SelectedValue <> "" Then
                    ' Columns are read back by position below, so this SELECT list must keep its
                    ' order.
                    sSql = "Select ExpID,ExpCost,Amount,EmployeeID,FSExpMarkup,EGID,XGID,Tax1_Rate,Tax2_Rate,Tax3_Rate from FeeScheduleDetailExp where FSExpID = '" & ddEFS.SelectedValue.Replace("'", "''") & "'"

                    ' ASP.NET session keys ignore case, so "CnGlobal" reaches the same connection
                    ' as "cnGlobal" elsewhere.
                    _dataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)

                    Dim icount As Integer
                    icount = _dataTable.Rows.Count

                    If icount > 0 Then
                        Dim iIndex As Short

                        Dim sEmpID As String
                        Dim sExpID As String
                        Dim sCost As String
                        Dim sAmount As String
                        Dim sAGID As String
                        Dim sFSExpMarkup As String
                        Dim sEGID As String
                        Dim sXGID As String
                        Dim sTax1Rate As String
                        Dim sTax2Rate As String
                        Dim sTax3Rate As String

                        ' iIndex starts at 0, its default, and is incremented before the match
                        ' test, which makes no difference because each row is read in full first.
                        While iIndex < icount


                            ' The columns are read by position, so the SELECT list order above
                            ' must not change.
                            sExpID = _dataTable.Rows(iIndex)(0).ToString.Trim
                            sCost = _dataTable.Rows(iIndex)(1).ToString
                            sAmount = _dataTable.Rows(iIndex)(2).ToString
                            sEmpID = _dataTable.Rows(iIndex)(3).ToString.Trim
                            sFSExpMarkup = _dataTable.Rows(iIndex)(4).ToString
                            sEGID = _dataTable.Rows(iIndex)(5).ToString.Trim
                            sXGID = _dataTable.Rows(iIndex)(6).ToString.Trim
                            sTax1Rate = _dataTable.Rows(iIndex)(7).ToString
                            sTax2Rate = _dataTable.Rows(iIndex)(8).ToString
                            sTax3Rate = _dataTable.Rows(iIndex)(9).ToString
                            iIndex = iIndex + 1

                            ' A row matches when its XGID equals the selected group and either its
                            ' employee equals the typed employee or its employee group equals the
                            ' selected group. Blank IDs never match. Matching rows overwrite each
                            ' other, so the last one wins. For example, with employee E7 and group
                            ' TRAVEL, a row (E7, TRAVEL, cost 25) sets txtCost to 25, and a row
                            ' with a blank employee is skipped for that branch.
                            If (sEmpID = txtEmp.Text.Trim And sEmpID <> "" And sXGID = ddXGID.SelectedValue And sXGID <> "") Or (sEGID = ddEmpGroupId.SelectedValue And sEGID <> "" And sXGID = ddXGID.SelectedValue And sXGID <> "") Then
                                txtCost.Text = sCost
                                txtMU.Text = sFSExpMarkup
                                txtTax1.Text = sTax1Rate
                                txtTax2.Text = sTax2Rate
                                txtTax3.Text = sTax3Rate
                            End If
                        End While
                    End If
                    ' Units and done are set again after the scan, so a fee schedule row never
                    ' changes them.
                    txtUnit.Text = 1
                    txtDone.Text = ""
                End If

            Catch ex As Exception
            Finally
                If Not cmd Is Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not dreader Is Nothing Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Each change of the expense group dropdown runs the group and fee schedule lookup.
    ''' </summary>
    Protected Sub ddXGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddXGID.SelectedIndexChanged
        fp_EFSExpGrp()
    End Sub

    ''' <summary>
    ''' Choosing a group clears the employee. On the service tab, rate, cost rate and hours are
    ''' zeroed before the activity code is processed. A blank selection leaves every field as it
    ''' was.
    ''' </summary>
    Protected Sub ddEmpGroupId_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmpGroupId.SelectedIndexChanged

        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            If gridService.Visible = True Then
                txtRate.Text = 0
                TxtCostRate.Text = 0
                txtHrs.Text = 0
                fp_ActivityCode()
            Else
                fp_ExpenseCode()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Activity version of the group lookup. It clears the activity code, takes the description
    ''' from AGDesc, then applies the service fee schedule rows. Unlike the expense version, no
    ''' defaults are set first, so when no row matches, rate, cost rate and hours keep their
    ''' previous values.
    ''' </summary>
    Private Sub fp_SFS_ActGrp()
        If ddAGID.SelectedValue <> "" Then
            txtact.Text = ""
            sSql = "Select * from ActivityGroup where AGID = ?"
            Try
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@AGID", ddAGID.SelectedValue)
                dreader = cmd.ExecuteReader()

                While dreader.Read()
                    txtDesc.Text = dreader("AGDesc") & ""
                End While
                dreader.Close()
                dreader = Nothing
                If ddSFS.SelectedValue <> "" Then
                    ' The column positions read below (0 to 5) depend on this SELECT list's order.
                    sSql = "Select ActivityID,FSBillRate,EmployeeID,EGID,AGID,FSCostRate from FeeScheduleDetail where FSID = '" & ddSFS.SelectedValue.Replace("'", "''") & "'"

                    _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)

                    Dim intRowCount As Integer
                    Dim sEmpId As String
                    Dim sActID As String
                    Dim sRate As String
                    Dim iIndex As Short
                    Dim sEGID As String
                    Dim sAGID As String
                    Dim sCostRate As String

                    intRowCount = _dataTable.Rows.Count

                    If intRowCount > 0 Then
                        While iIndex < intRowCount

                            sActID = _dataTable.Rows(iIndex)(0).ToString.Trim
                            sRate = _dataTable.Rows(iIndex)(1).ToString
                            sEmpId = _dataTable.Rows(iIndex)(2).ToString.Trim
                            sEGID = _dataTable.Rows(iIndex)(3).ToString.Trim
                            sAGID = _dataTable.Rows(iIndex)(4).ToString.Trim
                            sCostRate = _dataTable.Rows(iIndex)(5).ToString
                            iIndex = iIndex + 1
                            ' The matching rule is the same as for expenses, with AGID in place of
                            ' XGID. Each match resets hours to 0 and takes the rate and cost rate,
                            ' so the last matching row decides.
                            If (sEmpId = txtEmp.Text.Trim And sEmpId <> "" And sAGID = ddAGID.SelectedValue And sAGID <> "") Or (sEGID = ddEmpGroupId.SelectedValue And sEGID <> "" And sAGID = ddAGID.SelectedValue And sAGID <> "") Then
                                txtHrs.Text = 0
                                txtRate.Text = sRate
                                TxtCostRate.Text = sCostRate
                            End If
                        End While
                    End If
                End If

            Catch ex As Exception
            Finally
                If Not cmd Is Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If

                If Not dreader Is Nothing Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Each change of the activity group dropdown runs the activity group and fee schedule lookup.
    ''' </summary>
    Protected Sub ddAGID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddAGID.SelectedIndexChanged
        fp_SFS_ActGrp()
    End Sub


End Class
End Namespace
