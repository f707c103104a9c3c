' Loads and shows a budget for editing. Picking a budget reads its header fields, sets which edit
' controls are enabled, fills the service (activity) and expense grids and shows labour, expense,
' misc and grand totals. Each grid fill runs a count query for custom paging, caches one page in
' Session, then sums every row of the budget in a second query into totalLab or totalExp.
' fp_ShowTotal reads those two fields, so the grid fills must run before it. Per-row amounts go
' into template text boxes found by generated control IDs. The fields sSql, cmd, dreader and
' _dataTable are shared across methods and overwritten by each step.
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds the employee list as rows of EmployeeID plus a display string joining ID, last name,
    ''' first name and title, and caches the table in Session for later requests.
    ''' </summary>
    Private Sub fp_FillEmployeeCombo()

        Try

            ' The SQL provider joins text with + and uses coalesce so a null name part becomes
            ' empty. The other provider joins with & and has no null substitution.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select EmployeeID,  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  coalesce(EmpTitle,'') as ID  "
            Else
                sSql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName & "" |. "" & EmpTitle as ID  "
            End If
            ' When vendors are shown, the IsSub filter is dropped, so active subcontractor rows
            ' are listed too. Only Active employees appear in either case.
            If chkShowVendors.Checked Then
                sSql = sSql & " from Employee WHERE Status ='Active'"
            Else
                sSql = sSql & " from Employee WHERE Status ='Active'and IsSub = 0"
            End If
            ' Any exception in this method is caught and discarded, so on failure the Session
            ' entry keeps whatever table it held before.
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)
            Session("BudgetEmployeeTableAJAX") = _dataTable

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Switches the entry fields between the activity set and the expense set, keyed on whether the
    ''' service grid is visible. The tax fields are only switched on, in the expense branch. The
    ''' service branch leaves their visibility as it was.
    ''' </summary>
    Private Sub fp_ShowHideControls()
        If gridService.Visible = False Then
            lblAC.Visible = False
            txtact.Visible = False
            lnkactList.Visible = False
            lblAGID.Visible = False
            ddAGID.Visible = False
            lblHrs.Visible = False
            txtHrs.Visible = False
            lblRate.Visible = False
            txtRate.Visible = False
            lblEC.Visible = True
            txtExp.Visible = True
            lnkExpList.Visible = True
            lblXGID.Visible = True
            ddXGID.Visible = True
            lblUnit.Visible = True
            txtUnit.Visible = True
            lblCost.Visible = True
            txtCost.Visible = True
            lblMU.Visible = True
            txtMU.Visible = True
            lblTax1.Visible = True
            txtTax1.Visible = True
            lblTax2.Visible = True
            txtTax2.Visible = True
            lblTax3.Visible = True
            txtTax3.Visible = True
            lblCostRate.Visible = False
            TxtCostRate.Visible = False
        Else
            lblAC.Visible = True
            txtact.Visible = True
            lnkactList.Visible = True
            lblAGID.Visible = True
            ddAGID.Visible = True
            lblHrs.Visible = True
            txtHrs.Visible = True
            lblRate.Visible = True
            txtRate.Visible = True
            lblEC.Visible = False
            txtExp.Visible = False
            lnkExpList.Visible = False
            lblXGID.Visible = False
            ddXGID.Visible = False
            lblUnit.Visible = False
            txtUnit.Visible = False
            lblCost.Visible = False
            txtCost.Visible = False
            lblMU.Visible = False
            txtMU.Visible = False
            lblCostRate.Visible = True
            TxtCostRate.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Loads the chosen budget first, which fills both grids and the totals, and then runs the
    ''' edit-state helpers. The Service tab image is marked selected to match the service grid that
    ''' fp_SelectBudgetDetails makes visible.
    ''' </summary>
    Private Sub ddBudgetId_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddBudgetId.SelectedIndexChanged
        fp_SelectBudgetDetails()
        fp_CancelBud()
        fp_EnableControls()
        fp_AddActivity()
        pnlService.BackImageUrl = "../Images/skins/tabSelected.gif"
        pnlExpense.BackImageUrl = "../Images/skins/normalhoover.gif"
        txtCreatedby.Focus()
    End Sub

    ''' <summary>
    ''' Several fields are cleared twice. When a drop-down has items, setting SelectedValue to ""
    ''' needs an item with an empty value, or ASP.NET throws.
    ''' </summary>
    Private Sub fp_ClearControls()
        txtEmp.Text = ""
        ddEmpGroupId.SelectedValue = ""
        txtact.Text = ""
        ddAGID.SelectedValue = ""
        txtDesc.Text = ""
        txtHrs.Text = ""
        txtRate.Text = ""
        txtDone.Text = ""
        txtEmp.Text = ""
        ddEmpGroupId.SelectedValue = ""
        txtExp.Text = ""
        ddXGID.SelectedValue = ""
        txtDesc.Text = ""
        txtUnit.Text = ""
        txtCost.Text = ""
        txtMU.Text = ""
        txtTax1.Text = ""
        txtTax2.Text = ""
        txtTax3.Text = ""
        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""
        ' An index of -1 removes the row selection from both grids.
        gridService.SelectedIndex = -1
        GridExpense.SelectedIndex = -1
    End Sub


    ''' <summary>
    ''' Reads the header row of the selected budget through a positional OleDb parameter, so the
    ''' parameter name is ignored and only its order counts.
    ''' </summary>
    Private Sub fp_SelectBudgetDetails()

        sSql = "Select * from Budget where BudgetID = ?"
        cmd = New OleDb.OleDbCommand(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString)
        Try
            dreader = cmd.ExecuteReader
            ' If several rows match, the last one wins. If none match, the header fields keep
            ' their previous values.
            While dreader.Read
                txtBudgetDesc.Text = dreader("BudgetGroupDesc") & ""
                txtCreatedby.Text = dreader("EmployeeID") & ""
                ddStatus.SelectedValue = dreader("Status") & ""
                ddSFS.SelectedValue = dreader("FSID") & ""
                ddEFS.SelectedValue = dreader("FSExpID") & ""
                ' The value is turned into text and then converted to Boolean, so the column must
                ' read as True/False or as a number.
                chkApprove.Checked = dreader("IsLocked") & ""
                txtMiscAmt.Text = dreader("BudgetMiscAmt") & ""
            End While
            dreader.Close()
            dreader = Nothing
            ' A locked (approved) budget is read-only unless the session grants
            ' update-on-approved. Otherwise each button follows its own session permission.
            If chkApprove.Checked = True And Session("AllowUpdateApproved_Budget") = False Then
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                Session("chkApproveChkd") = True
                cmdDeleteBudget.Enabled = False
                lnkDeleteBudget.Enabled = False
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
                lnkAddNewAct.Enabled = False
                lnkAddNewExp.Enabled = False
                imgaddAct.Enabled = False
                imgaddExp.Enabled = False
                txtMiscAmt.Enabled = False
                chkApprove.Enabled = False
                gridService.Enabled = False
                GridExpense.Enabled = False
            Else
                Session("chkApproveChkd") = False
                cmdUpdate.Enabled = Session("AllowUpdate_Budget")
                lnkUpdate.Enabled = Session("AllowUpdate_Budget")
                cmdDeleteBudget.Enabled = Session("AllowDelete_Budget")
                lnkDeleteBudget.Enabled = Session("AllowDelete_Budget")
                cmdDelete.Enabled = Session("DeleteRow_Budget")
                lnkDelete.Enabled = Session("DeleteRow_Budget")
                lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
                lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
                imgaddAct.Enabled = Session("AllowUpdate_Budget")
                imgaddExp.Enabled = Session("AllowUpdate_Budget")
                txtMiscAmt.Enabled = True
                chkApprove.Enabled = True
                gridService.Enabled = True
                GridExpense.Enabled = True
            End If

            ' The service grid always starts visible after a load, matching the Service tab image
            ' set by the caller.
            GridExpense.Visible = False
            gridService.Visible = True

            ' Both grid fills set totalLab and totalExp, which fp_ShowTotal then adds. The misc
            ' amount is formatted only after the total is computed, and the total strips "$"
            ' before parsing it.
            fp_FillServiceGrid()
            fp_FillExpenseGrid()
            fp_ShowTotal()
            txtMiscAmt.Text = Format(txtMiscAmt.Text, "currency")
            HideShowCombos()
        Catch ex As Exception
            ' Rethrows to the caller. The Finally block still closes the reader first.
            Throw
        Finally
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Shows Total from the grids' last fill and the misc amount: labour + misc + expense.
    ''' </summary>
    Private Sub fp_ShowTotal()
        ' An empty misc amount counts as 0. Example: totalLab 100, misc "$50.00" and totalExp 25
        ' give a Total of 175 in currency format.
        If txtMiscAmt.Text = "" Then txtMiscAmt.Text = 0
        txtTotal.Text = Format(totalLab + Convert.ToDouble(txtMiscAmt.Text.Replace("$", "")) + totalExp, "currency")
    End Sub

    ''' <summary>
    ''' Fills one page of the service grid and computes the labour total over every activity row of
    ''' the budget, not just the page shown.
    ''' </summary>
    Private Sub fp_FillServiceGrid()
        Dim Tax1, Tax2, Tax3, sum, Hours, Rate As Double
        Dim TaxRate1, TaxRate2, TaxRate3, TotalAmt As Double

        Dim cmd1 As OleDb.OleDbCommand
        Dim count As Integer
        Try
            cmd1 = New OleDb.OleDbCommand("Select COUNT(*) FROM BudgetActivity where BudgetID = ?;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd1.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString)
            ' ExecuteScalar runs twice. If the count comes back null, count stays 0 and the grid
            ' pages as empty.
            If IsDBNull(cmd1.ExecuteScalar) = False Then
                count = cmd1.ExecuteScalar
            End If
            cmd1.Dispose()
            ' VirtualItemCount tells the DataGrid the full row count when it is given only one
            ' page of data.
            gridService.VirtualItemCount = count

            sSql = "Select BAID, EmployeeID, EGID, ActivityID, AGID, BADescription,BAHours,BARate,PercentComplete,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate from BudgetActivity where BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "'"
            ' The query is stored before ORDER BY is added, so the Session copy has no sort
            ' clause.
            Session("ls_BudgServSql") = sSql

            ' A stored sort string is appended as is, so it must begin with a space and a full
            ' ORDER BY clause. The default sort is newest first.
            If Session("fs_BudgServOrderBy") <> "" Then
                sSql = sSql & Session("fs_BudgServOrderBy")
            Else
                sSql = sSql & " ORDER BY LastUpdated DESC"
            End If
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, gridService.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            Session("ServiceTb") = _dataTable
            BindGrid(gridService, _dataTable)
            ' This second query has no paging, so the sum covers all activity rows of the budget.
            sSql = "Select BAHours,BARate,BATax1_Rate,BATax2_Rate,BATax3_Rate from BudgetActivity where BudgetID = ?"
            cmd = New OleDb.OleDbCommand(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString)
            dreader = cmd.ExecuteReader
            While dreader.Read
                Hours = dreader("BAHours") & ""
                Rate = dreader("BARate") & ""
                ' Null tax rates become 0. Tax1 to Tax3 are then Doubles, so the DBNull checks
                ' below always pass and each rate is recomputed for every row.
                Tax1 = IIf(IsDBNull(dreader("BATax1_Rate")), 0, dreader("BATax1_Rate") & "")
                Tax2 = IIf(IsDBNull(dreader("BATax2_Rate")), 0, dreader("BATax2_Rate") & "")
                Tax3 = IIf(IsDBNull(dreader("BATax3_Rate")), 0, dreader("BATax3_Rate") & "")
                If IsDBNull(Tax1) = False Then
                    TaxRate1 = Tax1 / 100
                End If
                If IsDBNull(Tax2) = False Then
                    TaxRate2 = Tax2 / 100
                End If
                If IsDBNull(Tax3) = False Then
                    TaxRate3 = Tax3 / 100
                End If
                ' Taxes are added together and applied to hours times rate. Example: 10 hours at
                ' 50 with taxes 5 and 8 gives 500 × 1.13 = 565.
                TotalAmt = Hours * Rate * (1 + TaxRate1 + TaxRate2 + TaxRate3)
                sum = sum + TotalAmt
            End While
            ' Kept in a field so fp_ShowTotal can add it without querying again.
            totalLab = sum
            txtLabTotal.Text = Format(sum, "currency")

            ' Writes each visible row's amount into its template cell, using the page just cached
            ' in Session("ServiceTb").
            fp_FillAmtGridColumn("Services")
        Catch ex As Exception
        Finally
            If dreader Is Nothing = False Then
                dreader.Close()
                dreader = Nothing
            End If
            If cmd Is Nothing = False Then
                cmd.Dispose()
                cmd = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Computes each visible grid row's amount from the Session-cached page and writes it into the
    ''' row's template text box. The formulas match the total loops in the fill methods. Exceptions
    ''' are caught and discarded, so a failure leaves the remaining cells unfilled.
    ''' </summary>
    Private Sub fp_FillAmtGridColumn(ByVal gridtype As String)
        Try
            Dim dtGrid As DataTable = New DataTable
            Dim Tax1, Tax2, Tax3 As Double
            Select Case gridtype
                Case "Services"
                    dtGrid = Session("ServiceTb")
                    For i As Integer = 0 To gridService.Items.Count - 1
                        ' The grid row is matched back to its cached data row by the BAID in the
                        ' first cell. If there is no match, the row is skipped and the remaining
                        ' rows are still filled.
                        Dim rows() As Data.DataRow = dtGrid.Select("BAID='" & gridService.Items(i).Cells(0).Text & "'")
                        If rows.Length = 0 Then Continue For
                        Tax1 = IIf(IsDBNull(rows(0).Item("BATax1_Rate")), 0, rows(0).Item("BATax1_Rate"))
                        Tax2 = IIf(IsDBNull(rows(0).Item("BATax2_Rate")), 0, rows(0).Item("BATax2_Rate"))
                        Tax3 = IIf(IsDBNull(rows(0).Item("BATax3_Rate")), 0, rows(0).Item("BATax3_Rate"))

                        Dim amount As Double = 0.0
                        amount = (rows(0).Item("BARate")) * (rows(0).Item("BAHours"))
                        ' Same as rate × hours × (1 + sum of tax rates / 100). Example: rate 40, 5
                        ' hours and tax 10 give 200 + 20 = 220.
                        amount += amount * (Tax1 / 100) + amount * (Tax2 / 100) + amount * (Tax3 / 100)

                        fp_SetTemplateCellValue("gridService", i, "txtAmt", amount)


                    Next
                Case "Expenses"
                    dtGrid = Session("ExpenseTb")
                    For i As Integer = 0 To GridExpense.Items.Count - 1
                        ' Expense rows are matched by the BEID in the first cell, the same way
                        ' service rows are matched by BAID.
                        Dim rows() As Data.DataRow = dtGrid.Select("BEID='" & GridExpense.Items(i).Cells(0).Text & "'")
                        If rows.Length = 0 Then Continue For
                        Tax1 = IIf(IsDBNull(rows(0).Item("BETax1_Rate")), 0, rows(0).Item("BETax1_Rate"))
                        Tax2 = IIf(IsDBNull(rows(0).Item("BETax2_Rate")), 0, rows(0).Item("BETax2_Rate"))
                        Tax3 = IIf(IsDBNull(rows(0).Item("BETax3_Rate")), 0, rows(0).Item("BETax3_Rate"))
                        Dim amount As Double = 0.0
                        amount = (rows(0).Item("BEUnits")) * (rows(0).Item("BEAmt"))
                        ' Markup applies before tax, so taxes are charged on the marked-up amount.
                        ' A null or zero markup leaves the amount unchanged.
                        If Not IsDBNull(rows(0).Item("BEMarkup")) AndAlso (rows(0).Item("BEMarkup")) <> 0 Then amount += amount * (rows(0).Item("BEMarkup") / 100)
                        ' Example: 2 units at 30 is 60, markup 10 makes 66, and tax 5 makes 69.30.
                        amount = amount + amount * (Tax1 / 100) + (amount * (Tax2 / 100) + amount * (Tax3 / 100))
                        fp_SetTemplateCellValue("GridExpense", i, "txtAmountExp", amount)
                    Next
            End Select
        Catch ex As Exception

        End Try

    End Sub

    'Set the value of a cell that has a TemplateColumn with an Input text control
    Private Sub fp_SetTemplateCellValue(ByVal gridname As String, ByVal rowID As Integer, ByVal controlName As String, ByVal value As Double)
        'Keep in mind that gridService.Items(0).Cells(3) = gridService$ctl0$ctl3,  gridService.Items(1).Cells(3) = gridService$ctl03
        Dim cb As TextBox
        ' Item control IDs are zero-padded to two digits and offset by 2 (Mono's paged DataGrid gives its table no ID). Row 0 maps to ctl02, row
        ' 7 to ctl09, and row 8 to ctl10. If the lookup finds nothing, the cell is left unchanged.
        If (rowID < 8) Then
            cb = Me.FindControl(gridname & "$ctl0" & (rowID + 2) & "$" & controlName)
        Else
            cb = Me.FindControl(gridname & "$ctl" & (rowID + 2) & "$" & controlName)
        End If

        If cb Is Nothing = False Then
            ' The number of decimal digits shown comes from the session setting No_Decimals.
            cb.Text = FormatCurrency(value, Session("No_Decimals"))
        End If
    End Sub

    ''' <summary>
    ''' Expense version of the service fill: it sets the paging count, binds one cached page, sums
    ''' all expense rows of the budget into totalExp and fills the per-row amounts.
    ''' </summary>
    Private Sub fp_FillExpenseGrid()
        Dim Tax1, Tax2, Tax3, Markup, Units, Amt As Double
        Dim TaxRate1, TaxRate2, TaxRate3, MarkupRate As Double
        Dim sumOfRows As Double = 0.0

        Try
            Dim cmd3 As OleDb.OleDbCommand = New OleDb.OleDbCommand("Select COUNT(*) FROM BudgetExpense where BudgetID = ?;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd3.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString)
            Dim count As Integer
            If IsDBNull(cmd3.ExecuteScalar) = False Then
                count = cmd3.ExecuteScalar
            End If
            cmd3.Dispose()
            GridExpense.VirtualItemCount = count

            sSql = "Select BEID, EmployeeID, EGID, ExpID, XGID, BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,PercentComplete from BudgetExpense where BudgetID ='" & ddBudgetId.SelectedValue.ToString.Replace("'", "''") & "'"
            Session("ls_BudgExpSql") = sSql

            ' The same sort rule as the service grid applies: a stored clause is appended as is,
            ' otherwise rows sort by LastUpdated descending.
            If Session("fs_BudgExpOrderBy") <> "" Then sSql = sSql & Session("fs_BudgExpOrderBy") Else sSql = sSql & " ORDER BY LastUpdated DESC"

            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, GridExpense.CurrentPageIndex, 10, Session("MaximumRecords"), False)
            Session("ExpenseTb") = _dataTable
            BindGrid(GridExpense, _dataTable)

            sSql = "Select BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate from BudgetExpense where BudgetID = ?"
            cmd = New OleDb.OleDbCommand(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue.ToString)
            dreader = cmd.ExecuteReader
            While dreader.Read
                Units = dreader("BEUnits") & ""
                Amt = dreader("BEAmt") & ""
                ' Null markup and tax values become 0, so the rates below are set on every row.
                Markup = IIf(IsDBNull(dreader("BEMarkup")), 0, dreader("BEMarkup") & "")
                Tax1 = IIf(IsDBNull(dreader("BETax1_Rate")), 0, dreader("BETax1_Rate") & "")
                Tax2 = IIf(IsDBNull(dreader("BETax2_Rate")), 0, dreader("BETax2_Rate") & "")
                Tax3 = IIf(IsDBNull(dreader("BETax3_Rate")), 0, dreader("BETax3_Rate") & "")
                If IsDBNull(Markup) = False Then
                    MarkupRate = Markup / 100
                End If
                If IsDBNull(Tax1) = False Then
                    TaxRate1 = Tax1 / 100
                End If
                If IsDBNull(Tax2) = False Then
                    TaxRate2 = Tax2 / 100
                End If
                If IsDBNull(Tax3) = False Then
                    TaxRate3 = Tax3 / 100
                End If

                ' Markup multiplies first, then the summed taxes. Example: 3 units at 20 with
                ' markup 25 and tax 6 gives 60 × 1.25 × 1.06 = 79.50.
                Amt = Units * Amt * (1 + MarkupRate) * (1 + TaxRate1 + TaxRate2 + TaxRate3)
                sumOfRows = sumOfRows + Amt
            End While

            ' Kept in a field so fp_ShowTotal can add it to the labour and misc amounts.
            totalExp = sumOfRows
            txtExpTotal.Text = Format(sumOfRows, "currency")

            fp_FillAmtGridColumn("Expenses")
        Catch ex As Exception
        Finally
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

    Private Sub fp_FillExpAmtGridColumn()

    End Sub

    Protected Sub GridExpense_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.DeleteCommand
        ' lnkDelete_Click is called with Nothing for sender and args, so it must not depend on
        ' them.
        lnkDelete_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Records the expense row action in ViewState by CommandArgument. The DataGrid raises
    ''' ItemCommand before DeleteCommand, so the action is set when the delete handler runs. Other
    ''' arguments leave the previous value in place.
    ''' </summary>
    Protected Sub GridExpense_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridExpense.ItemCommand
        Select Case e.CommandArgument.ToString
            Case "SelectRow"
                ViewState("ActionExpense") = "Select"
            Case "DeleteRow"
                ViewState("ActionExpense") = "Delete"
        End Select
    End Sub

    Protected Sub GridExpense_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridExpense.ItemDataBound
        ' Only data rows are handled. Header, footer and pager rows have no delete button.
        If (e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem) Then
            ' A first cell that is empty apart from &nbsp; marks a placeholder row, so its delete
            ' button is disabled.
            If e.Item.Cells(0).Text.Replace("&nbsp;", "").Trim() <> "" Then
                Dim deleteButton As ImageButton = e.Item.FindControl("imgDeleteButtonExpense")
                ' When a user clicks the Delete button, prompt the client for confirmation
                deleteButton.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")
            Else
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).Enabled = False
            End If

            ' The permission check runs after the placeholder check, so it disables the button in
            ' either branch. The confirm prompt stays attached but cannot fire on a disabled
            ' button.
            If Not Session("DeleteRow_Budget") Then
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButtonExpense"), ImageButton).ToolTip = "Delete disabled due to security reason, please contact system administrator!!."
            End If
        End If
    End Sub

    Protected Sub GridExpense_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridExpense.PageIndexChanged
        Try
            ' The page index must be set before the refill, because fp_FillExpenseGrid reads
            ' CurrentPageIndex to fetch the page. The refill also recomputes the expense total.
            GridExpense.CurrentPageIndex = e.NewPageIndex
            fp_FillExpenseGrid()
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
