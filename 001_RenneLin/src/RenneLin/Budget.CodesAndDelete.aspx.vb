' Looks up activity and expense codes to fill a budget line's fields, and handles deleting budget
' lines, deleting whole budgets, converting to an estimate and printing. Code lookups take values
' in layers: first the employee, then the activity or expense master row, then any matching row of
' the selected fee schedule, with each later source able to overwrite the earlier one. The methods
' share the page-level sSql, cmd, dreader and _dataTable fields and the Session("cnGlobal")
' connection, so each method disposes cmd and closes dreader in Finally. Session("BudgetMode")
' decides which grid's selected row a delete removes, and the delete handlers clear it only after
' the delete has read it.
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns at once when the activity box is blank. Otherwise, when an employee code is entered,
    ''' it loads employee rates; then the activity's own non-zero rates if chkGetRatesFromActivity
    ''' is checked; then a matching fee schedule row. If a schedule is chosen, no row matched and
    ''' the checkbox is clear, the employee rates are loaded again. Any exception is swallowed, so
    ''' fields set before it keep their new values.
    ''' </summary>
    Private Sub fp_ActivityCode()
        Dim bEmployeeFeeExists, bLabFeeExists, bEmpFeeExists As Boolean
        ' Both stay 0 unless the activity row has non-null rates, and a 0 never overwrites a rate
        ' already on screen.
        Dim dblRate, dblCost As Double
        bEmployeeFeeExists = False
        bLabFeeExists = False
        bEmpFeeExists = False
        Try
            If txtact.Text.Trim <> "" Then
                ' A typed activity code clears any activity group selection before the lookup.
                ddAGID.SelectedValue = ""
                If txtEmp.Text <> "" Then 'added for getRatesFromFeeschdule
                    ' Clearing the employee group here means the EGID-only branch of the schedule
                    ' match further down cannot match when an employee code was typed.
                    ddEmpGroupId.SelectedValue = ""

                    ' An error while reading the employee is swallowed here so the activity lookup
                    ' below still runs.
                    Try
                        sSql = "Select * from Employee where EmployeeID = ?"
                        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                        dreader = cmd.ExecuteReader()
                        While dreader.Read()
                            ' If several rows came back, the last one read wins; appending ""
                            ' turns a database null into an empty string.
                            txtRate.Text = dreader("EmpBillRate") & ""
                            TxtCostRate.Text = dreader("EmpCostRate") & ""
                        End While
                        ' Hours reset to 0 whenever employee rates are loaded; the activity or the
                        ' schedule may set them again below.
                        txtHrs.Text = 0

                        cmd.Dispose()
                        dreader.Close()
                        ' Setting the shared fields to Nothing stops this Finally and the outer
                        ' one from closing them a second time.
                        cmd = Nothing
                        dreader = Nothing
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
                sSql = "Select * from Activity where ActivityID = ?"
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@ActivityID", txtact.Text.Trim)
                dreader = cmd.ExecuteReader()
                While dreader.Read()
                    txtDesc.Text = dreader("ActivityDescription") & ""

                    ' Hours and rates come from the activity only when the checkbox is ticked;
                    ' description, taxes and memo are taken whenever the activity row is found.
                    If chkGetRatesFromActivity.Checked = True Then
                        txtHrs.Text = dreader("AC_MinHours") & ""
                        ' A null rate leaves the variable at 0, which the checks below treat as
                        ' keeping the current rate.
                        If Not IsDBNull(dreader("AC_BillRate")) Then dblRate = dreader("AC_BillRate")
                        If Not IsDBNull(dreader("AC_CostRate")) Then dblCost = dreader("AC_CostRate")
                    End If

                    txtTax1.Text = dreader("Tax1_Rate") & ""
                    txtTax2.Text = dreader("Tax2_Rate") & ""
                    txtTax3.Text = dreader("Tax3_Rate") & ""
                    txtBudget_ItemMemo.Text = ControlHoursChecker.CRTF2Text(dreader("AC_Memo") & "")
                End While
                cmd.Dispose()
                dreader.Close()

                cmd = Nothing
                dreader = Nothing

                ' Example: employee bill rate 50 was loaded above and the activity's AC_BillRate
                ' is 0 or null, so dblRate is 0 and txtRate keeps 50; an activity rate of 65 would
                ' replace it.
                If Not IsDBNull(dblRate) Then
                    If dblRate <> 0 Then
                        txtRate.Text = dblRate
                    End If
                End If

                If Not IsDBNull(dblCost) Then
                    If dblCost <> 0 Then
                        TxtCostRate.Text = dblCost
                    End If
                End If

                'if a fee schedule is selected, take the rates from its details
                If ddSFS.SelectedValue <> "" Then
                    ' Single quotes are doubled so the schedule id stays inside the SQL string
                    ' literal.
                    sSql = "Select ActivityID,FSBillRate,EmployeeID,EGID,AGID,FSMinHours,FSCostRate from FeeScheduleDetail where FSID = '" & ddSFS.SelectedValue.Replace("'", "''") & "'"
                    _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)
                    Dim rowcount As Integer
                    rowcount = _dataTable.Rows.Count
                    Dim sActID, sRate, sEmpID, sAGID, sEGID, sXGID, sMinHrs, sCostRate As String
                    sActID = ""
                    sEmpID = ""
                    sAGID = ""
                    sEGID = ""
                    sXGID = ""
                    sMinHrs = ""
                    sCostRate = ""
                    Dim iRowCount As Int16
                    If rowcount > 0 Then
                        iRowCount = 0
                        ' Every detail row of the schedule is tested. When several rows match, the
                        ' last matching row in the returned order sets the fields, and the query
                        ' has no ORDER BY.
                        While iRowCount < rowcount
                            sActID = _dataTable.Rows(iRowCount)(0).ToString.Trim

                            sRate = _dataTable.Rows(iRowCount)(1).ToString
                            sEmpID = _dataTable.Rows(iRowCount)(2).ToString.Trim
                            sEGID = _dataTable.Rows(iRowCount)(3).ToString.Trim
                            sAGID = _dataTable.Rows(iRowCount)(4).ToString.Trim
                            sMinHrs = _dataTable.Rows(iRowCount)(5).ToString
                            sCostRate = _dataTable.Rows(iRowCount)(6).ToString
                            iRowCount = iRowCount + 1


                            ' A row with no employee applies by group: it fits when the entered
                            ' employee belongs to the row's EGID. A row with an employee fits only
                            ' that exact code. Only the flag for the row's own kind is updated,
                            ' and the IIf below reads only that flag.
                            If sEmpID = "" Then
                                If gf_ExecuteQueryScalar("Select count(*) from EmployeeGroupDetail where EGID= '" & sEGID.Replace("'", "''") & "' and EmployeeID='" & txtEmp.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal")) > 0 Then
                                    bLabFeeExists = True
                                Else
                                    bLabFeeExists = False
                                End If
                            ElseIf sEmpID = txtEmp.Text.Trim Then
                                bEmpFeeExists = True
                            Else
                                bEmpFeeExists = False
                            End If

                            ' A row applies when its employee side fits and its activity either
                            ' equals the code or contains it through the row's AGID, or when its
                            ' EGID equals the chosen employee group and its activity equals the
                            ' code. VB's And and Or evaluate both operands, so the activity group
                            ' count query runs for every row.
                            If (IIf((sEmpID = "") = True, bLabFeeExists, bEmpFeeExists) And (sActID = txtact.Text.Trim Or gf_ExecuteQueryScalar("Select count(*) from ActivityGroupDetail where AGID= '" & sAGID.Replace("'", "''") & "' and ActivityID='" & txtact.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal")) > 0)) Or (sEGID = ddEmpGroupId.SelectedValue And (Not sEGID = "") And sActID = txtact.Text.Trim) Then
                                bEmployeeFeeExists = True
                                ' A blank FSMinHours gives 0 hours. Rate and cost are copied as
                                ' text, so a null in the row blanks the field.
                                If sMinHrs = "" Then
                                    txtHrs.Text = 0
                                Else
                                    txtHrs.Text = sMinHrs
                                End If
                                txtRate.Text = sRate
                                TxtCostRate.Text = sCostRate
                            End If

                        End While
                    End If

                    ' This fallback applies when no schedule row matched: employee rates come back
                    ' and hours go to 0, unless rates are taken from the activity. This reader
                    ' stays open until the Finally below closes it.
                    If bEmployeeFeeExists = False And chkGetRatesFromActivity.Checked = False Then
                        sSql = "Select * from Employee where EmployeeID = ?"
                        cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                        dreader = cmd.ExecuteReader()
                        While dreader.Read()
                            txtRate.Text = dreader("EmpBillRate") & ""
                            TxtCostRate.Text = dreader("EmpCostRate") & ""
                        End While
                        txtHrs.Text = 0
                    End If
                End If
            End If

        Catch ex As Exception
        Finally
            ' Closes whatever reader or command is still open from the branch that ran, including
            ' after a swallowed exception.
            If Not dreader Is Nothing Then
                dreader.Close()

                dreader = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()

                cmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns at once when the expense box is blank. Otherwise it fills the line from the Expense
    ''' row for the entered code, then lets a matching row of the chosen expense fee schedule
    ''' replace cost, markup and taxes, and finally sets units to 1 and works out a total. Any
    ''' exception is swallowed, so fields set before it keep their values.
    ''' </summary>
    Private Sub fp_ExpenseCode()
        Dim bEmpExpFeeExists, bLabExpFeeExists As Boolean
        bEmpExpFeeExists = False
        bLabExpFeeExists = False
        If Not txtExp.Text.Trim = "" Then
            ' A typed expense code clears any expense group selection.
            ddXGID.SelectedValue = ""
            Try
                sSql = "Select * from Expense where ExpID = ?"
                cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim)
                dreader = cmd.ExecuteReader()
                While dreader.Read()
                    txtDesc.Text = dreader("ExpDescription") & ""
                    txtCost.Text = dreader("ExpCost") & ""
                    txtMU.Text = dreader("ExpMarkup") & ""
                    txtTax1.Text = dreader("Tax1_Rate") & ""
                    txtTax2.Text = dreader("Tax2_Rate") & ""
                    txtTax3.Text = dreader("Tax3_Rate") & ""
                    txtBudget_ItemMemo.Text = ControlHoursChecker.CRTF2Text(dreader("Exp_Memo") & "")
                End While
                dreader.Close()
                dreader = Nothing

                If Not ddEFS.SelectedValue = "" Then
                    ' Rows come sorted by ExpID descending, and a later match overwrites an
                    ' earlier one, so among several matching rows the last in that order wins.
                    sSql = "Select ExpID,ExpCost,Amount,EmployeeID,FSExpMarkup,EGID,XGID,Tax1_Rate,Tax2_Rate,Tax3_Rate from FeeScheduleDetailExp where FSExpID = '" & ddEFS.SelectedValue.Replace("'", "''") & "' order by ExpID desc"
                    _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)
                    Dim expID, ExpCost, Amount, EmpID, ExpMarkup, EGID, XGid, tax1, tax2, tax3 As String

                    Dim rowcount As Integer
                    rowcount = _dataTable.Rows.Count
                    If rowcount > 0 Then
                        Dim iRowCount As Int16
                        iRowCount = 0
                        While iRowCount < rowcount
                            expID = _dataTable.Rows(iRowCount)(0).ToString.Trim
                            ' The schedule's ExpCost becomes the line cost.
                            ExpCost = _dataTable.Rows(iRowCount)(1).ToString
                            Amount = _dataTable.Rows(iRowCount)(2).ToString
                            EmpID = _dataTable.Rows(iRowCount)(3).ToString.Trim
                            ExpMarkup = _dataTable.Rows(iRowCount)(4).ToString
                            EGID = _dataTable.Rows(iRowCount)(5).ToString.Trim
                            XGid = _dataTable.Rows(iRowCount)(6).ToString.Trim
                            tax1 = _dataTable.Rows(iRowCount)(7).ToString
                            tax2 = _dataTable.Rows(iRowCount)(8).ToString
                            tax3 = _dataTable.Rows(iRowCount)(9).ToString
                            iRowCount = iRowCount + 1


                            ' The matching works as it does for activities: a row with no employee
                            ' applies through the entered employee's membership in its EGID, and a
                            ' row with an employee applies only to that employee.
                            If EmpID = "" Then
                                If gf_ExecuteQueryScalar("Select count(*) from EmployeeGroupDetail where EGID= '" & EGID.Replace("'", "''") & "' and EmployeeID='" & txtEmp.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal")) > 0 Then
                                    bLabExpFeeExists = True
                                Else
                                    bLabExpFeeExists = False
                                End If
                            ElseIf EmpID = txtEmp.Text.Trim Then
                                bEmpExpFeeExists = True
                            Else
                                bEmpExpFeeExists = False
                            End If


                            ' A row applies when its employee side fits and its ExpID equals the
                            ' code or the code is in its XGID group, or when its EGID equals the
                            ' chosen employee group and its ExpID equals the code. A match sets
                            ' cost, markup and all three taxes together, so a blank value in the
                            ' row blanks that field.
                            If (IIf((EmpID = "") = True, bLabExpFeeExists, bEmpExpFeeExists) And (expID = txtExp.Text.Trim Or gf_ExecuteQueryScalar("Select count(*) from ExpenseGroupDetail where XGID= '" & XGid.Replace("'", "''") & "' and ExpID='" & txtExp.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal")) > 0)) Or (EGID = ddEmpGroupId.SelectedValue And (Not EGID = "") And expID = txtExp.Text.Trim) Then
                                txtCost.Text = ExpCost
                                txtMU.Text = ExpMarkup
                                txtTax1.Text = tax1
                                txtTax2.Text = tax2
                                txtTax3.Text = tax3
                            End If
                        End While

                    End If
                End If
                ' Units are fixed at 1 and the done field is cleared for a fresh line.
                txtUnit.Text = 1
                txtDone.Text = ""

                ' A blank cost becomes 0 so the total below can be computed.
                If txtCost.Text = "" Then
                    txtCost.Text = 0
                End If
                Dim dblMarkup, dblTax, dblTotal As Double
                If txtMU.Text <> "" Then
                    ' The percent text is turned into a fraction through VB's implicit
                    ' string-to-number conversion; non-numeric text throws, and the Catch swallows
                    ' it.
                    dblMarkup = txtMU.Text / 100
                Else
                    dblMarkup = 0
                End If

                Dim dblTax1, dblTax2, dblTax3 As Double
                If txtTax1.Text <> "" Then
                    dblTax1 = txtTax1.Text / 100
                Else
                    dblTax1 = 0
                End If
                If txtTax2.Text <> "" Then
                    dblTax2 = txtTax2.Text / 100
                Else
                    dblTax2 = 0
                End If
                If txtTax3.Text <> "" Then
                    dblTax3 = txtTax3.Text / 100
                Else
                    dblTax3 = 0
                End If
                ' Taxes are added together, not compounded, and applied after markup. Example: 1
                ' unit, cost 100, markup 20 and taxes 5, 8 and 0 give 100 × 1.20 × 1.13 = 135.6.
                dblTotal = (Convert.ToDouble(txtUnit.Text) * Convert.ToDouble(txtCost.Text)) * (1 + dblMarkup) * (1 + dblTax1 + dblTax2 + dblTax3)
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
    ''' Deletes the selected line, then clears BudgetMode and opens a fresh entry form for whichever
    ''' grid is showing. The mode is cleared only after the delete, because the delete reads it to
    ''' choose the table.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeleteActivityExpense()
        Session("BudgetMode") = ""

        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If

    End Sub

    ''' <summary>
    ''' Runs the same steps as cmdDelete_Click, for the link form of the button.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeleteActivityExpense()
        Session("BudgetMode") = ""

        If GridExpense.Visible = True Then
            fp_AddExpense()
        Else
            fp_AddActivity()
        End If
    End Sub


    ''' <summary>
    ''' Session BudgetMode chooses the target: 'Edit Expense' removes a BudgetExpense row, 'Edit
    ''' Activity' removes a BudgetActivity row, and any other mode only shows an alert. The key is
    ''' the first cell of the selected grid row, passed with braces around it. After a delete, the
    ''' grid is reset to page 1 with no selection, both grids are refilled, and totals and combos
    ''' are refreshed.
    ''' </summary>
    Private Sub fp_DeleteActivityExpense()
        Dim BEID As String
        Try

            If Session("BudgetMode") = "Edit Expense" Then

                If Not GridExpense.SelectedItem.Cells(0).Text = "" Then
                    BEID = GridExpense.SelectedItem.Cells(0).Text
                    sSql = "Delete from BudgetExpense where BEID = ?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@BEID", "{" + BEID.ToString + "}")
                    cmd.ExecuteNonQuery()

                    'Begin Eventlogging
                    Try
                        ' A failure while writing the event log is ignored, so the grids still
                        ' refresh.
                        ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "Delete", ddBudgetId.SelectedValue.Trim & " " & txtExp.Text.Trim & " " & ddXGID.SelectedValue.Trim)
                    Catch ex As Exception

                    End Try
                    'End Eventlogging
                    GridExpense.CurrentPageIndex = 0
                    GridExpense.SelectedIndex = -1
                    fp_FillExpenseGrid()
                    fp_FillServiceGrid()
                    fp_ShowTotal()
                    HideShowCombos()
                End If

            ElseIf Session("BudgetMode") = "Edit Activity" Then
                If Not gridService.SelectedItem.Cells(0).Text = "" Then

                    ' In this branch BEID holds the activity row's BAID.
                    BEID = gridService.SelectedItem.Cells(0).Text
                    sSql = "Delete from BudgetActivity where BAID  = ?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@BAID", "{" + BEID.ToString + "}")
                    cmd.ExecuteNonQuery()

                    'Begin Eventlogging
                    Try
                        ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "Delete", ddBudgetId.SelectedValue.Trim & " " & txtact.Text.Trim & " " & ddAGID.SelectedValue.Trim)
                    Catch ex As Exception

                    End Try
                    'End Eventlogging

                    gridService.CurrentPageIndex = 0
                    gridService.SelectedIndex = -1
                    fp_FillServiceGrid()
                    fp_FillExpenseGrid()
                    fp_ShowTotal()
                    HideShowCombos()
                End If
            Else

                ' Reached for any mode other than the two edit modes, including a blank mode after
                ' a previous delete.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> alert('Please Select a Row to Delete.'); </script>")
            End If
        Catch Ex As Exception
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()

                cmd = Nothing
            End If
            BEID = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Deletes only when the budget dropdown has an item selected.
    ''' </summary>
    Private Sub cmdDeleteBudget_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeleteBudget.Click
        If ddBudgetId.SelectedIndex <> -1 Then
            fp_DeleteBudget()
        End If
    End Sub

    Private Sub lnkDeleteBudget_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDeleteBudget.Click

        If ddBudgetId.SelectedIndex <> -1 Then
            fp_DeleteBudget()
        End If
    End Sub

    ''' <summary>
    ''' Removes the selected budget and its activity and expense lines, refreshing each grid after
    ''' its delete, then detaches projects and checks for linked files. The id and the item text are
    ''' read before fp_FillCombos rebinds the dropdown, and every step after that uses these saved
    ''' values.
    ''' </summary>
    Private Sub fp_DeleteBudget()
        Dim budgId As String
        budgId = ddBudgetId.SelectedValue

        ' The item text is kept in ViewState for the linked-file count at the end.
        Me.ViewState("budgIdSelItem") = ddBudgetId.SelectedItem.Text.Trim

        Try
            sSql = "Delete from budget where BudgetID = ?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", budgId)
            cmd.ExecuteNonQuery()
            fp_FillCombos()
            'Begin Eventlogging
            Try

                ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "Delete", budgId + " ")
            Catch ex As Exception

            End Try
            'End Eventlogging
            sSql = "Delete from BudgetActivity where BudgetID = ?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", budgId)
            cmd.ExecuteNonQuery()

            gridService.CurrentPageIndex = 0
            gridService.SelectedIndex = -1
            fp_FillServiceGrid()

            sSql = "Delete from BudgetExpense where BudgetID = ?"
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetID", budgId)
            cmd.ExecuteNonQuery()

            GridExpense.CurrentPageIndex = 0
            GridExpense.SelectedIndex = -1
            fp_FillExpenseGrid()
            fp_SelectBudgetDetails()
            ' When a budget is deleted, the projects using it are left with no budget.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "Update Project set BudgetID=NULL WHERE BudgetID='" & budgId.Replace("'", "''") & "'")
            ' iFileCount starts at 0, so the message below appears only if the count call raises
            ' it above 0.
            Dim iFileCount As Integer = 0

            'check the file linking n throw msg
            ControlHoursChecker.gf_GetLinkFilesCount(FileAttachmentEntryType.Budget, Me.ViewState("budgIdSelItem"), iFileCount)

            ' The user sees the link-removal message only when at least one file is linked to the
            ' deleted budget.
            If iFileCount > 0 Then

                JS.Confirm("There are one or more files linked." + "\n" + "The links to the file(s) will be removed. ", "hid_f")

            End If

        Catch Ex As Exception
        Finally
            If Not cmd Is Nothing Then
                cmd.Dispose()

                cmd = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens the budget-to-estimate page in a popup for the selected budget, or shows an alert when
    ''' no budget is selected. The id is percent-escaped for the query string first and then escaped
    ''' for the single-quoted script literal.
    ''' </summary>
    Private Sub cmdEstimate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEstimate.Click
        If Not ddBudgetId.SelectedValue = "" Then
            ' Every script block here is registered under type Budget with the key 'Alert
            ' Message', and ClientScript emits only the first block registered with a given type
            ' and key in a request.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript>var Nwnd= window.open('../Budget/ConvertBudgettoEstimate.aspx?Budgetid=" & System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(ddBudgetId.SelectedValue)) & "','CreateNewEstimateFromBudget','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0, width=400');Nwnd.focus(); </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript>alert('No budget to convert'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Link form of cmdEstimate_Click, with the same script.
    ''' </summary>
    Private Sub lnkCreateEst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCreateEst.Click
        If Not ddBudgetId.SelectedValue = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> var Nwnd=window.open('../Budget/ConvertBudgettoEstimate.aspx?Budgetid=" & System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(ddBudgetId.SelectedValue)) & "','CreateNewEstimateFromBudget','status=0,top=300,left=250,toolbar=0,height=230,scrollbars=0,resizable=0, width=400');Nwnd.focus();</script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript>alert('No budget to convert'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the employee list after the vendor checkbox changes, then reloads the budget
    ''' details and the combo visibility. If a new activity or expense was being entered, the
    ''' matching entry form is reopened.
    ''' </summary>
    Private Sub chkShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowVendors.CheckedChanged

        fp_FillEmpCombo()
        fp_FillEmpCombo()
        fp_SelectBudgetDetails()
        HideShowCombos()
        If Session("BudgetMode") = "New Activity" Then
            fp_AddActivity()
        ElseIf Session("BudgetMode") = "New Expense" Then
            fp_AddExpense()
        End If
    End Sub

    ''' <summary>
    ''' Both print controls open the same 'Budget Details' report with the same arguments.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Budget Details", Session, Me.Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Budget Details", Session, Me.Page, True, False)
    End Sub
End Class
End Namespace
