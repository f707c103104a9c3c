#Region "Imports"
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports CrystalDecisions.Web
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
#End Region

Namespace RenneLin
    Partial Public Class Budget
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState


#Region "Dim'd Variables"
#End Region

#Region "Controls"
#End Region

        ''' <summary>
        ''' Saves one new activity or expense row for the selected budget, picked by
        ''' Session("BudgetMode"), then clears the mode, refreshes both grids and the total, and
        ''' resets the buttons. A failed check or insert shows a browser alert and leaves through
        ''' Exit Sub before the refresh, so the entered values stay on screen. When no budget is
        ''' selected, the alert is shown but the refresh still runs.
        ''' </summary>
        Private Sub fp_SaveActivityExpense()
            Dim strMsg As String

            'Check to see if either txtEmp or ddEmpGroupId contains a value
            If txtEmp.Text = "" And ddEmpGroupId.SelectedValue = "" Then
                ' A missing label in Session joins as empty text, so the message still builds,
                ' just without the label.
                strMsg = "You must enter a value for either " & Session("gs_Employee_CusLabels_0") & "ID or " & Session("gs_Employee_CusLabels_0") & " GroupID"
                ' ASP.NET emits only one script block per type and key in a request. Every alert
                ' in this method uses the same Budget type and "Alert message" key, so only the
                ' first one registered in a request appears.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & strMsg & "');</script>")
                Exit Sub
            End If

            'Update the record before moving on
            fp_UpdateExistingBudget()

            ' Both modes need a budget, because its ID is bound as the first parameter of every
            ' insert below.
            If ddBudgetId.SelectedValue <> "" Then 'Check to see if a budget is selected
                ' The current time is converted to UTC before MakeUSDATE formats it. The delimiter
                ' added next depends on the data provider.
                Dim strTempDate As String = MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
                ' An SQL provider takes the date as a quoted string. Any other provider gets #
                ' delimiters, the Access date literal form.
                If Session("gs_DataProvider").toUpper = "SQL" Then
                    strTempDate = "'" & strTempDate & "'"
                Else
                    strTempDate = "#" & strTempDate & "#"
                End If

                ' Modes are compared exactly. Any other value, including the empty string set near
                ' the end, inserts nothing but still refreshes the grids.
                If Session("BudgetMode") = "New Activity" Then
                    'Check to see if either txtact or ddAGID contains a value
                    If txtact.Text.Trim = "" And ddAGID.SelectedValue = "" Then
                        strMsg = "You must enter a value for either " & Session("Activity_CustomLabel") & "ID or " & Session("Activity_CustomLabel") & " GroupID"
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & strMsg & "');</script>")
                        Exit Sub
                    Else
                        'Check to see that any custom validated fields have content
                        If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Page, False) = False Then Exit Sub

                        ' The GUID text is wrapped in braces inside the SQL, so BAID is stored as
                        ' "{guid}".
                        Dim BAGuidString As String = Guid.NewGuid().ToString()

                        'If any of the cost rate text box has no values, fill it with a 0
                        If txtTax1.Text = "" Then
                            ' Only the three tax boxes get a 0 default here. Hours, rate and cost
                            ' rate are passed to gf_ConvertNumToUSDecimal as entered. The 0 also
                            ' stays visible in the box after the postback.
                            txtTax1.Text = 0
                        End If
                        If txtTax2.Text = "" Then
                            txtTax2.Text = 0
                        End If
                        If txtTax3.Text = "" Then
                            txtTax3.Text = 0
                        End If

                        Try
                            ' The two statements differ only in PercentComplete. With a blank done
                            ' box, that column is left out of the insert, so the database default
                            ' applies to it.
                            If txtDone.Text.Trim = "" Then
                                ' Only the six ? markers are bound as parameters. Numbers, custom
                                ' fields, the date and the memo are written into the text itself,
                                ' and quotes in the custom fields are doubled so they stay inside
                                ' their literals.
                                sSql = "INSERT INTO BudgetActivity(BAID,BudgetID,EmployeeID,EGID,ActivityID,AGID,BADescription,BAHours,BARate,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate,Other1,Other2,Other3,LastUpdated,BAMemo) " & _
                                "VALUES('{" & BAGuidString & "}',?,?,?,?,?,?," & _
                                        gf_ConvertNumToUSDecimal(txtHrs.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtRate.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(TxtCostRate.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtTax1.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtTax2.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtTax3.Text) & ",'" & _
                                        TxtOther1.Text.Replace("'", "''") & "','" & _
                                        TxtOther2.Text.Replace("'", "''") & "','" & _
                                        TxtOther3.Text.Replace("'", "''") & "'," & _
                                        strTempDate & ",'" & _
                                        IIf(txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(txtBudget_ItemMemo.Text.Trim)) & "')"
                            Else
                                ' This is the same insert with PercentComplete placed between
                                ' LastUpdated and BAMemo, taken from txtDone.
                                sSql = "INSERT INTO BudgetActivity(BAID,BudgetID,EmployeeID,EGID,ActivityID,AGID,BADescription,BAHours,BARate,BACostRate,BATax1_Rate,BATax2_Rate,BATax3_Rate,Other1,Other2,Other3,LastUpdated,PercentComplete,BAMemo) " & _
                                                "VALUES('{" & BAGuidString & "}',?,?,?,?,?,?," & _
                                                        gf_ConvertNumToUSDecimal(txtHrs.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtRate.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(TxtCostRate.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtTax1.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtTax2.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtTax3.Text) & ",'" & _
                                                        TxtOther1.Text.Replace("'", "''") & "','" & _
                                                        TxtOther2.Text.Replace("'", "''") & "','" & _
                                                        TxtOther3.Text.Replace("'", "''") & "'," & _
                                                         strTempDate & "," & _
                                                        gf_ConvertNumToUSDecimal(txtDone.Text) & ",'" & _
                                                        IIf(txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(txtBudget_ItemMemo.Text.Trim)) & "')"
                            End If

                            'Execute the insert sql statement
                            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                            ' OleDb parameters are positional and the "?" names are ignored. These
                            ' calls must stay in the order of the markers: BudgetID, EmployeeID,
                            ' EGID, ActivityID, AGID, BADescription.
                            cmd.Parameters.AddWithValue("?", ddBudgetId.SelectedValue)
                            ' A blank employee or group is bound as an empty string, not a null.
                            ' The earlier check only requires one of the two.
                            cmd.Parameters.AddWithValue("?", txtEmp.Text.Trim)
                            cmd.Parameters.AddWithValue("?", ddEmpGroupId.SelectedValue)
                            cmd.Parameters.AddWithValue("?", txtact.Text.Trim)
                            cmd.Parameters.AddWithValue("?", ddAGID.SelectedValue)
                            cmd.Parameters.AddWithValue("?", txtDesc.Text)
                            ' Any database error here jumps to the catch below, which alerts and
                            ' exits before the grids refresh.
                            cmd.ExecuteNonQuery()

                            ' The link follows the update permission set by fp_BudgetSecurity, not
                            ' the add-new permission.
                            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")

                            'Write to Event Log file
                            Try
                                ' The log text is the budget ID, activity ID and activity group
                                ' joined by spaces. For example, budget "B1", activity "ACT1" and
                                ' no group give "B1 ACT1 ". The nested Try keeps a logging failure
                                ' from reaching the outer catch and reporting the saved row as
                                ' unsaved.
                                WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "New", ddBudgetId.SelectedValue.Trim & " " & txtact.Text.Trim & " " & ddAGID.SelectedValue.Trim)
                            Catch Exp As Exception

                            End Try
                        Catch Exp As Exception
                            ' Any exception from building the statement through enabling the link
                            ' lands here. The alert does not say which step failed.
                            strMsg = "Unable to save the " & Session("Activity_CustomLabel") & ". Check the values entered."
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & strMsg & "');</script>")
                            Exit Sub
                        Finally
                            ' Runs after both the success path and the Exit Sub in the catch, so
                            ' the command is released on every path through the Try.
                            If Not cmd Is Nothing Then
                                cmd.Dispose()
                                cmd = Nothing
                            End If
                        End Try
                    End If
                ElseIf Session("BudgetMode") = "New Expense" Then
                    'Check to see if either txtExp or ddXGID contains a value
                    If txtExp.Text.Trim = "" And ddXGID.SelectedValue = "" Then
                        ' Same check as for activities, worded with the expense label.
                        strMsg = "You must enter a value for either " & Session("EC_CustomLabel") & "ID or " & Session("EC_CustomLabel") & " GroupID"
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & strMsg & "');</script>")
                        Exit Sub
                    Else
                        'Check to see that any custom validated fields have content
                        If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Page, False) = False Then Exit Sub

                        ' BEID gets the same brace-wrapped GUID form as BAID.
                        Dim BEGuidString As String = Guid.NewGuid().ToString()

                        ' Unlike the activity branch, the blank-to-0 defaults sit inside the Try,
                        ' so a failure while setting them is also reported by the alert below.
                        Try
                            'If any of the cost rate text box has no values, fill it with a 0
                            If txtUnit.Text = "" Then
                                ' For expenses, units, cost and markup also default to 0, along
                                ' with the three tax rates.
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

                            ' Same rule as for activities: a blank done box leaves PercentComplete
                            ' out of the insert.
                            If txtDone.Text.Trim = "" Then
                                sSql = "INSERT INTO BudgetExpense(BEID,BudgetID,EmployeeID,EGID,ExpID,XGID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,Other1,Other2,Other3,LastUpdated,BEMemo) " & _
                                        "VALUES('{" & BEGuidString & "}',?,?,?,?,?,?," & _
                                        gf_ConvertNumToUSDecimal(txtUnit.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtCost.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtMU.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtTax1.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtTax2.Text) & "," & _
                                        gf_ConvertNumToUSDecimal(txtTax3.Text) & ",'" & _
                                        TxtOther1.Text.Replace("'", "''") & "','" & _
                                        TxtOther2.Text.Replace("'", "''") & "','" & _
                                        TxtOther3.Text.Replace("'", "''") & "'," & _
                                        strTempDate & ",'" & _
                                        IIf(txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(txtBudget_ItemMemo.Text.Trim)) & "')"
                            Else
                                ' PercentComplete sits between LastUpdated and BEMemo, as in the
                                ' activity version.
                                sSql = "INSERT INTO BudgetExpense(BEID,BudgetID,EmployeeID,EGID,ExpID,XGID,BEDescription,BEUnits,BEAmt,BEMarkup,BETax1_Rate,BETax2_Rate,BETax3_Rate,Other1,Other2,Other3,LastUpdated,PercentComplete,BEMemo) " & _
                                        "VALUES('{" & BEGuidString & "}',?,?,?,?,?,?," & _
                                                        gf_ConvertNumToUSDecimal(txtUnit.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtCost.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtMU.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtTax1.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtTax2.Text) & "," & _
                                                        gf_ConvertNumToUSDecimal(txtTax3.Text) & ",'" & _
                                                        TxtOther1.Text.Replace("'", "''") & "','" & _
                                                        TxtOther2.Text.Replace("'", "''") & "','" & _
                                                        TxtOther3.Text.Replace("'", "''") & "'," & _
                                                        strTempDate & "," & _
                                                        gf_ConvertNumToUSDecimal(txtDone.Text) & ",'" & _
                                                        IIf(txtBudget_ItemMemo.Text.Trim = "", DBNull.Value, gf_CleanString(txtBudget_ItemMemo.Text.Trim)) & "')"
                            End If

                            'Execute the insert sql statement
                            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                            ' The order matches the markers, with ExpID and XGID in the slots that
                            ' ActivityID and AGID take for activities.
                            cmd.Parameters.AddWithValue("?", ddBudgetId.SelectedValue)
                            cmd.Parameters.AddWithValue("?", txtEmp.Text.Trim)
                            cmd.Parameters.AddWithValue("?", ddEmpGroupId.SelectedValue)
                            cmd.Parameters.AddWithValue("?", txtExp.Text.Trim)
                            cmd.Parameters.AddWithValue("?", ddXGID.SelectedValue)
                            cmd.Parameters.AddWithValue("?", txtDesc.Text)
                            cmd.ExecuteNonQuery()

                            'Write to Event Log file
                            Try
                                ' The log text is the budget ID, expense ID and expense group
                                ' joined by spaces. A logging failure is swallowed so that it does
                                ' not mark the saved row as failed.
                                WriteToEventLogFile(Session("gs_UserID").ToString, "Budget", "New", ddBudgetId.SelectedValue.Trim & " " & txtExp.Text.Trim & " " & ddXGID.SelectedValue.Trim)
                            Catch Exp As Exception

                            End Try

                            ' Here the link is set after the log write. The activity branch sets
                            ' it before.
                            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")


                        Catch Exp As Exception
                            ' The alert has the same wording as the activity failure but uses the
                            ' expense label.
                            strMsg = "Unable to save the " & Session("EC_CustomLabel") & ". Check the values entered."
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & strMsg & "');</script>")
                            Exit Sub
                        Finally
                            ' Releases the command on success and on the failure exit alike.
                            If Not cmd Is Nothing Then
                                cmd.Dispose()
                                cmd = Nothing
                            End If
                        End Try
                    End If
                End If
            Else
                ' The message uses the activity label in both modes. Unlike the other checks, this
                ' branch does not exit, so the grids below are still rebuilt.
                strMsg = "You can not add " & Session("Activity_CustomLabel") & " without " & Session("Budget_CustomLabel") & "ID"
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert message", "<script language = javascript> alert('" & strMsg & "');</script>")
            End If

            'Recalculate the total
            gridService.CurrentPageIndex = 0
            ' Paging is reset to the first page and the selection is cleared before the refill.
            ' Otherwise an old index could point past the rebuilt rows.
            gridService.SelectedIndex = -1
            ' The grid is refilled from the database, so a row inserted above shows up in it.
            fp_FillServiceGrid()
            GridExpense.CurrentPageIndex = 0
            GridExpense.SelectedIndex = -1
            ' Both grids are refilled, whichever kind of row was saved, because fp_ShowTotal sums
            ' the service grid, the misc amount and the expense grid.
            fp_FillExpenseGrid()
            'Adding up the total from the service grid, the misc amount and the expense grid
            fp_ShowTotal()

            'turn off save button
            cmdSave.Enabled = False
            ' Save is disabled because the mode is cleared below. A second save without a new
            ' add-new step would insert nothing.
            lnkSave.Enabled = False
            'Turn on add new button
            lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
            ' The add-new image buttons and links all follow Session("AllowUpdate_Budget") from
            ' fp_BudgetSecurity, so a user without update rights does not get them back here.
            imgaddAct.Enabled = Session("AllowUpdate_Budget")
            lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
            imgaddExp.Enabled = Session("AllowUpdate_Budget")
            ' Clearing the mode makes any later call with no new add-new step skip both insert
            ' branches.
            Session("BudgetMode") = ""

            '--  Start expand the grid
            If btnService.Enabled = False Then '  the current view is Service
                ' A disabled btnService marks the service view as the one showing, so the activity
                ' add method runs for it.
                fp_AddActivity()

            Else '  the current view is Expense
                ' Otherwise the expense view is showing, so the expense add method runs.
                fp_AddExpense()
            End If
            '--  End expand the grid

            HideShowCombos()
        End Sub

    End Class
End Namespace
