' Saves edits to a budget from the Budget page: it checks that a budget is selected, sets blank
' amounts to zero and builds a LastUpdated date literal that depends on the data provider. It then
' calls fp_UpdateExistingBudget and writes an event-log entry. When the session's BudgetMode says
' an activity or expense row is being edited, it checks that row and writes it back with a
' parameterised OleDb UPDATE on the session connection. Finally it reloads both grids, clears
' their selections, recomputes the total and clears BudgetMode. A failure shows a generic browser
' alert, and the cmd member is disposed in Finally.
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region "Web Form Designer Generated Code"


#End Region

    ''' <summary>
    ''' The steps run in a fixed order: the LastUpdated literal is built before any SQL uses it, the
    ''' budget header is saved before the row checks run, and the totals are computed only after the
    ''' grids are refilled.
    ''' </summary>
    Private Sub fp_UpdateBudget()
        Try
            Dim sMsg As String

            ' With no budget selected, the method shows an alert and returns before anything is
            ' written. The message uses the session's custom label for budgets.
            If ddBudgetId.SelectedValue = "" Then
                sMsg = "No " & Session("Budget_CustomLabel") & " Selected"
                ' The script is registered under the key "Alert message" for this type, so if a
                ' request registers that key twice, only the first alert is sent to the browser.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & sMsg & "');</script>")
                Exit Sub
            End If


            If txtDone.Text.Trim = "" Then
            End If

            ' A blank misc amount becomes "0" so that CDbl in the total calculation near the end
            ' gets a number.
            If txtMiscAmt.Text.Trim = "" Then
                txtMiscAmt.Text = 0
            End If

            'if gs_DataProvider = SQL data type for date functions to be inserted into sql command
            'else its access
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' SQL Server receives the date as a quoted string. Any other provider receives an
                ' Access #...# date literal. The literal is pasted into the SQL text instead of
                ' being passed as a parameter.
                strLastUpdated = "'" & ControlHoursChecker.MakeUSDATE(Date.UtcNow, True) & "'"
            Else
                strLastUpdated = " #" & ControlHoursChecker.MakeUSDATE(Date.UtcNow, True) & "# "
            End If

            ' The header update runs before any row validation, so header changes are kept even
            ' when a row check below exits early.
            fp_UpdateExistingBudget()

            Try
                ' A logging failure is swallowed, so it cannot abort the save.
                ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "Modify", ddBudgetId.SelectedValue.Trim & " ")
            Catch ex As Exception
            End Try
            Dim sErrorText As String = ""
            ' Only these two modes write a row. Any other value, including the blank value left by
            ' a previous save, skips straight to the grid refresh.
            If Session("BudgetMode") = "Edit Activity" Or Session("BudgetMode") = "Edit Expense" Then
                ' if they are editing a row (gridservice), then update db table
                '********************************************************
                'validate that they are trying to enter a record
                '********************************************************

                'validate
                If txtEmp.Text = "" And ddEmpGroupId.SelectedValue = "" Then
                    ' The check above applies to both modes: a row needs either an employee ID or
                    ' an employee group.
                    sErrorText = "You must enter a value for either " & Session("gs_Employee_CusLabels_0") & "ID or " & Session("gs_Employee_CusLabels_0") & " GroupID"
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & sErrorText & "');</script>")
                    Exit Sub
                End If
                If Session("BudgetMode") = "Edit Activity" Then
                    ' When the custom-field check fails, the method returns. The grid refresh and
                    ' the BudgetMode reset are then skipped, so the mode stays as it was.
                    If Not ControlHoursChecker.gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Me.Page, False) Then
                        Exit Sub
                    End If

                    Dim BAID As String
                    ' The row key is the first cell of the selected grid row. With no row
                    ' selected, SelectedItem is Nothing, and the resulting exception ends up in
                    ' the generic alert in the Catch block.
                    BAID = gridService.SelectedItem.Cells(0).Text

                    ' Blank tax rates are set to 0 because fp_ToUSNumber is given these texts
                    ' directly, without a default.
                    If txtTax1.Text = "" Then
                        txtTax1.Text = 0
                    End If

                    If txtTax2.Text = "" Then
                        txtTax2.Text = 0
                    End If

                    If txtTax3.Text = "" Then
                        txtTax3.Text = 0
                    End If

                    If txtact.Text.Trim = "" And ddAGID.SelectedValue = "" Then
                        sErrorText = "You must enter a value for either " & Session("Activity_CustomLabel") & "ID or " & Session("Activity_CustomLabel") & " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & sErrorText & "');</script>")
                        Exit Sub
                    End If

                    ' There are two statement variants because PercentComplete is written only
                    ' when txtDone has a value. OleDb ? placeholders are matched by position, not
                    ' by name, so @PercentComplete must be added right after the third tax rate,
                    ' as it is below.
                    If txtDone.Text.Trim = "" Then
                        sSql = "UPDATE BudgetActivity SET " & "EmployeeID=?" & _
                        ",EGID =?" & _
                        ",ActivityID=?" & _
                        ",AGID=?" & _
                        ",BADescription=?" & _
                        ",BAHours=?" & _
                        ",BARate=?" & _
                        ",BACostRate=?" & _
                        ",BATax1_Rate=?" & _
                        ",BATax2_Rate=?" & _
                        ",BATax3_Rate=?" & _
                        ",Other1=?" & _
                        ",Other2=?" & _
                        ",Other3=?" & _
                        ",BAMemo=?" & _
                        ",LastUpdated=" & strLastUpdated & _
                        " where BAID =?"

                    Else
                        sSql = "Update BudgetActivity Set " & "EmployeeID=?" & _
                        ",EGID =?" & _
                        ",ActivityID=?" & _
                        ",AGID=?" & _
                        ",BADescription=?" & _
                        ",BAHours=?" & _
                        ",BARate=?" & _
                        ",BACostRate=?" & _
                        ",BATax1_Rate=?" & _
                        ",BATax2_Rate=?" & _
                        ",BATax3_Rate=?" & _
                        ",PercentComplete=?" & _
                        ",Other1=?" & _
                        ",Other2=?" & _
                        ",Other3=?" & _
                        ",BAMemo=?" & _
                        ",LastUpdated=" & strLastUpdated & _
                        " where BAID =?"

                    End If
                    ' Session("cnGlobal") is passed as the connection, and it must already be open
                    ' for ExecuteNonQuery to succeed.
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                    cmd.Parameters.AddWithValue("@EGID", ddEmpGroupId.SelectedValue)
                    cmd.Parameters.AddWithValue("@ActivityID", txtact.Text)
                    cmd.Parameters.AddWithValue("@AGID", ddAGID.SelectedValue)
                    cmd.Parameters.AddWithValue("@BADescription", txtDesc.Text)
                    If txtDone.Text.Trim = "" Then
                        ' When there is no percent complete, blank hours default to 0. In the
                        ' other branch, hours are passed as typed, with no default.
                        cmd.Parameters.AddWithValue("@BAHours", fp_ToUSNumber(IIf(txtHrs.Text.Trim = "", 0, txtHrs.Text)))
                    Else
                        cmd.Parameters.AddWithValue("@BAHours", fp_ToUSNumber(txtHrs.Text))
                    End If
                    cmd.Parameters.AddWithValue("@BARate", fp_ToUSNumber(IIf(txtRate.Text.Trim = "", 0, txtRate.Text)))
                    cmd.Parameters.AddWithValue("@BACostRate", fp_ToUSNumber(IIf(TxtCostRate.Text.Trim = "", 0, TxtCostRate.Text)))
                    cmd.Parameters.AddWithValue("@BATax1_Rate", fp_ToUSNumber(txtTax1.Text))
                    cmd.Parameters.AddWithValue("@BATax2_Rate", fp_ToUSNumber(txtTax2.Text))
                    cmd.Parameters.AddWithValue("@BATax3_Rate", fp_ToUSNumber(txtTax3.Text))
                    If txtDone.Text.Trim <> "" Then
                        ' The guard above already ensures txtDone is not blank, so this IIf never
                        ' chooses 0.
                        cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSNumber(IIf(txtDone.Text.Trim = "", 0, txtDone.Text)))
                    End If
                    ' Single quotes are removed from the custom fields, while the memo goes
                    ' through gf_CleanString instead.
                    cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@BAMemo", ControlHoursChecker.gf_CleanString(txtBudget_ItemMemo.Text.Trim))
                    ' The key is wrapped in braces, so a cell text of abc is sent as "{abc}".
                    cmd.Parameters.AddWithValue("@BAID", "{" & BAID & "}")
                    cmd.ExecuteNonQuery()

                ElseIf Session("BudgetMode") = "Edit Expense" Then
                    If Not ControlHoursChecker.gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Me.Page, False) Then
                        Exit Sub
                    End If

                    Dim BEID As String
                    ' The expense key comes from the selected expense row and has the same
                    ' no-selection behaviour as the activity key.
                    BEID = GridExpense.SelectedItem.Cells(0).Text

                    If txtExp.Text.Trim = "" And ddXGID.SelectedValue = "" Then
                        sErrorText = "You must enter a value for either " & Session("EC_CustomLabel") & "ID or " & Session("EC_CustomLabel") & " GroupID"
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & sErrorText & "');</script>")
                        Exit Sub
                    End If

                    If txtUnit.Text = "" Then
                        txtUnit.Text = 0
                    End If

                    If txtCost.Text = "" Then
                        txtCost.Text = 0
                    End If

                    If txtMU.Text = "" Then
                        txtMU.Text = 0
                    End If

                    If txtTax1.Text = "" Then
                        txtTax1.Text = 0
                    End If

                    If txtTax2.Text = "" Then
                        txtTax2.Text = 0
                    End If

                    If txtTax3.Text = "" Then
                        txtTax3.Text = 0
                    End If

                    ' In the expense statement, PercentComplete comes after Other3. The parameter
                    ' list below adds @PercentComplete in that same position so the placeholders
                    ' stay aligned.
                    If txtDone.Text.Trim = "" Then
                        sSql = "UPDATE BudgetExpense SET " & "EmployeeID=?" & _
                        ", EGID =?" & _
                        ",ExpID=?" & _
                        ",XGID=?" & _
                        ",BEDescription=?" & _
                        ",BEUnits=?" & _
                        ",BEAmt=?" & _
                        ",BEMarkup=?" & _
                        ",BETax1_Rate=?" & _
                        ",BETax2_Rate=?" & _
                        ",BETax3_Rate=?" & _
                        ",Other1=?" & _
                        ",Other2=?" & _
                        ",Other3=?" & _
                        ",BEMemo=?" & _
                        ",LastUpdated=" & strLastUpdated & _
                         " where BEID =?"
                    Else
                        sSql = "UPDATE BudgetExpense SET " & "EmployeeID=?" & _
                        ", EGID =?" & _
                        ",ExpID=?" & _
                        ",XGID=?" & _
                        ",BEDescription=?" & _
                        ",BEUnits=?" & _
                        ",BEAmt=?" & _
                        ",BEMarkup=?" & _
                        ",BETax1_Rate=?" & _
                        ",BETax2_Rate=?" & _
                        ",BETax3_Rate=?" & _
                        ",Other1=?" & _
                        ",Other2=?" & _
                        ",Other3=?" & _
                        ", PercentComplete=?" & _
                        ",BEMemo=?" & _
                        ",LastUpdated=" & strLastUpdated & _
                         " where BEID =?"
                    End If
                    ' As with activities, parameters are added strictly in placeholder order.
                    ' Reordering any AddWithValue call here would shift values into the wrong
                    ' columns.
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text)
                    cmd.Parameters.AddWithValue("@EGID", ddEmpGroupId.SelectedValue)
                    cmd.Parameters.AddWithValue("@ExpID", txtExp.Text.Trim)
                    cmd.Parameters.AddWithValue("@XGID", ddXGID.SelectedValue)
                    cmd.Parameters.AddWithValue("@BEDescription", txtDesc.Text)
                    cmd.Parameters.AddWithValue("@BEUnits", fp_ToUSNumber(txtUnit.Text))
                    cmd.Parameters.AddWithValue("@BEAmt", fp_ToUSNumber(txtCost.Text))
                    cmd.Parameters.AddWithValue("@BEMarkup", fp_ToUSNumber(txtMU.Text))
                    cmd.Parameters.AddWithValue("@BETax1_Rate", fp_ToUSNumber(txtTax1.Text))
                    cmd.Parameters.AddWithValue("@BETax2_Rate", fp_ToUSNumber(txtTax2.Text))
                    cmd.Parameters.AddWithValue("@BETax3_Rate", fp_ToUSNumber(txtTax3.Text))
                    cmd.Parameters.AddWithValue("@Other1", TxtOther1.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other2", TxtOther2.Text.Replace("'", ""))
                    cmd.Parameters.AddWithValue("@Other3", TxtOther3.Text.Replace("'", ""))
                    If txtDone.Text.Trim <> "" Then
                        cmd.Parameters.AddWithValue("@PercentComplete", fp_ToUSNumber(txtDone.Text))
                    End If
                    cmd.Parameters.AddWithValue("@BEMemo", ControlHoursChecker.gf_CleanString(txtBudget_ItemMemo.Text.Trim))
                    cmd.Parameters.AddWithValue("@BEID", "{" & BEID & "}")
                    cmd.ExecuteNonQuery()

                End If
            End If

            ' The grids are refilled and their selections cleared so that a later click does not
            ' act on a stale selected row.
            fp_FillServiceGrid()
            gridService.SelectedIndex = -1
            fp_FillExpenseGrid()
            GridExpense.SelectedIndex = -1

            ' The total is totalLab plus the misc amount plus totalExp, using their values after
            ' the two fills. For example, 100 + "25" + 50 gives 175, formatted in the current
            ' culture's currency.
            txtTotal.Text = Format(totalLab + CDbl(txtMiscAmt.Text) + totalExp, "currency")

            ' The misc text is reformatted as currency only after the total has used its plain
            ' numeric text.
            txtMiscAmt.Text = Format(txtMiscAmt.Text, "currency")

            'reset mode so grid/form doesn't get updated twice if they click update.
            Session("BudgetMode") = ""

        Catch eEx As System.Exception
            ' Every failure ends in the same alert. BudgetMode is not cleared on this path, so the
            ' row stays in edit mode.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('The line could not be saved. Select a row and check the values entered.');</script>")
        Finally
            ' Finally also runs on each Exit Sub inside the Try block, so cmd is released on every
            ' path.
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try
    End Sub

    ''' <summary>
    ''' The value first goes through gf_ConvertNumToUSDecimal, and the result is then parsed with
    ''' the invariant culture, so the conversion does not depend on the server's regional settings.
    ''' </summary>
    Private Function fp_ToUSNumber(ByVal value As Object) As Double
        Return Convert.ToDouble(ControlHoursChecker.gf_ConvertNumToUSDecimal(value), System.Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
End Namespace
