Imports System.Web
Imports Jayrock.Json
Imports System.Web.HttpContext
Imports RenneLin.DORVEDOR_TimeEntry

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region " - Save Time Entry"
    ''' <summary>
    ''' Returns False, with a browser alert registered, when the date, sign or budget checks fail.
    ''' Otherwise it copies the form into a TimeEntry and returns the result of its InsertTimeEntry.
    ''' The budget rejection leaves through Exit Function without a Return, so it also yields False,
    ''' the default Boolean value. fp_Save uses the result to decide whether to start a new entry or
    ''' to show the attach buttons.
    ''' </summary>
    Private Function saveTimeEntry() As Boolean
        Dim blnSaveTimeEntry As Boolean
        Dim tmpDate As String
        ' The day, month and year dropdowns are joined into one date string, which the checks
        ' below and TEDate convert again with CDate.
        tmpDate = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)
        ' An entry dated on the closing date itself is also rejected, because the test uses <= and
        ' not <.
        If CDate(tmpDate) <= Session("gs_ClosingDate") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date are not permitted.'); </script>")
            Return False
        Else
            '-- Check the date they are entering maybe for past his authority
            Dim tmpNum As Integer
            Dim intAllowedDays As Integer
            Dim intAllowedDays2 As Integer
            ' The value is the number of days from the entry date to today, so past dates are
            ' positive and future dates negative. For example, an entry three days ago gives 3,
            ' and one two days ahead gives -2.
            tmpNum = DateDiff(DateInterval.Day, CDate(tmpDate), CDate(Now.ToShortDateString()))
            ' The age limits apply only when the session flag is False. A user with the flag set
            ' skips both limits and goes straight to the hours checks.
            If Session("giTEAdjustDateBeyondSystemSettings") = False Then
                intAllowedDays = Session("DATE_ENT_OLDER")
                intAllowedDays2 = Session("DATE_ENT_GREATER")
                Select Case tmpNum
                    Case Is = 0
                        ' continue on - date entered today
                    Case Is > 0
                        ' The limit is inclusive. With DATE_ENT_OLDER at 30, an entry 30 days old
                        ' is allowed and one 31 days old is rejected.
                        If tmpNum > intAllowedDays Then
                            '------------ This entry cannot be saved
                            Dim LWarningMsg As String
                            LWarningMsg = "Your security settings restrict you from recording a time entry \n"
                            LWarningMsg = LWarningMsg & "that is more than " & intAllowedDays & " days old."
                            ' Inside the JavaScript string literal the \n in the message becomes a
                            ' line break in the alert.
                            Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & LWarningMsg & "') </script>")
                            Return False
                        End If

                    ' Negating tmpNum gives the number of days ahead. With DATE_ENT_GREATER at 7,
                    ' an entry 8 days ahead is rejected and one 7 days ahead passes.
                    Case Is < 0
                        '-- date is want in the future
                        If (0 - tmpNum) > intAllowedDays2 Then
                            '------------ This entry cannot be saved
                            Dim LWarningMsg As String
                            LWarningMsg = "Your security settings restrict you from recording a time entry \n"
                            LWarningMsg = LWarningMsg & "that is more than " & intAllowedDays2 & " days in advance."
                            Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & LWarningMsg & "') </script>")
                            Return False
                        End If

                End Select
            End If


            ' Blank hours become 0, so the CDbl conversions in the negative-time check below do
            ' not fail on an empty string.
            If txtaHours.Text.Trim = "" Then
                txtaHours.Text = 0
            End If
            If txtTEHours.Text.Trim = "" Then
                txtTEHours.Text = 0
            End If

            ' For the FINLAND culture setting, dots are turned into commas so that a typed 1.5
            ' reads as 1,5. This makes the hours parse where the comma is the decimal separator.
            If Not HttpContext.Current.Session("cultureSetting") Is Nothing AndAlso HttpContext.Current.Session("cultureSetting").ToString.ToUpper = "FINLAND" Then
                Me.txtTEHours.Text = Me.txtTEHours.Text.Replace(".", ",")
                Me.txtaHours.Text = Me.txtaHours.Text.Replace(".", ",")
            End If

            '--------------------- Monitor for negative Time on activity table
            If Session("AllowNegTE") = False And (CDbl(txtaHours.Text.Trim) < 0 Or CDbl(txtTEHours.Text.Trim) < 0) Then
                ' The entry is refused if either hours box is negative, unless the session allows
                ' negative time.
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Negative Time Entry is not allowed.'); </script>")
                Return False
            End If

            '---------------------------------------------------------------------------
            If txtaHours.Text = "" Then
                txtaHours.Text = txtTEHours.Text
            End If
            If txtTEHours.Text = "" Then
                txtTEHours.Text = txtaHours.Text
            End If
            '------------------------------------------------------------------

            ' GET VAC, SICK, HOL, COMP activity codes
            Dim tempActivity As String = txtActivity.Text
            ' The four leave-type activity codes are read from settings on every save, with
            ' defaults GEN:VAC, GEN:SICK, GEN:HOL and GEN:COMP, and are cached in the session.
            Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
            Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
            Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
            Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")


            ' The overtime-rate exemption is passed on only when three things hold: the activity
            ' is one of the four leave codes, the overtime box is checked, and the session flag is
            ' already True. Every other case sets the page field to False.
            If ((tempActivity = Session("gs_DefaultGENVAC") Or _
                 tempActivity = Session("gs_DefaultGENSICK") Or _
                 tempActivity = Session("gs_DefaultGENHOL") Or _
                 tempActivity = Session("gs_DefaultGENCOMP")) And OvertimeCheckBox.Checked = True And _
                    Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True) Then
                Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
                IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
            Else
                IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
            End If


            Dim myTE As DORVEDOR_TimeEntry.TimeEntry

            ' The provider string JET selects the Access database type, and any other value
            ' selects SQL. Both use the same session connection.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                myTE = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
            Else
                myTE = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
            End If

            myTE.AllowOverTime = CBool(Session("gi_TEAllow_OT"))

            myTE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
            myTE.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly

            ' Doubling single quotes keeps an ID that contains an apostrophe inside the SQL string
            ' literal.
            myTE.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            ' In views 0 and 2 the first box holds the employee or vendor ID and the second box
            ' holds the project. View 1 swaps the two boxes.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                myTE.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                myTE.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "Select * FROM Project WHERE ProjectID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            Else
                myTE.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                myTE.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "Select * FROM Project WHERE ProjectID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            End If
            myTE.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

            '----------------------------------------- Budget Restricts Rate Settings ------------------------
            Dim strBudgetID As String
            Dim lngProjectUseOnly As Int16
            ' lngProjectUseOnly stays 0 when the project row is missing or its flag is null, so
            ' the budget restriction is then skipped.
            If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "2" Then
                If Not myTE.ProjectTable Is Nothing AndAlso myTE.ProjectTable.Rows.Count > 0 Then
                    strBudgetID = myTE.ProjectTable.Rows(0).Item("BudgetID") & ""   'NOTE: BudgetID for time entry is based on the project being recorded against
                    If Not IsDBNull(myTE.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly")) Then lngProjectUseOnly = myTE.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & ""
                End If
                ' The restriction applies only when the project's Use_EmpfromBudgetOnly is -1, the
                ' Boolean True of Access and VB, and the project has a BudgetID.
                If lngProjectUseOnly = -1 And strBudgetID <> "" Then
                    Dim strSQL As String
                    strSQL = "SELECT EmployeeID FROM BudgetActivity WHERE "
                    strSQL = strSQL + "BudgetID = ? AND "
                    strSQL = strSQL + "EmployeeID = ?;"

                    ' OleDb binds ? placeholders by position and not by name. The AddWithValue
                    ' calls must therefore follow the order BudgetID, then EmployeeID.
                    Dim dbCmd As New OleDb.OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    dbCmd.Parameters.AddWithValue("@BudgetID", strBudgetID)
                    dbCmd.Parameters.AddWithValue("@EmployeeID", myTE.EmployeeID & "")
                    Dim dbReader As OleDb.OleDbDataReader = dbCmd.ExecuteReader
                    ' The employee passes if listed directly on the budget. If not, the second
                    ' query checks membership through an employee group linked to the budget.
                    If Not dbReader.Read Then
                        dbReader.Close()
                        '              - EmployeeGroupDetail>BudgetActivity>Budget
                        strSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                        strSQL = strSQL + "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                        strSQL = strSQL + "((BudgetActivity.BudgetID = ?) AND (EmployeeGroupDetail.EmployeeID = ?));"
                        ' The same command object is reused. Its parameters are cleared and added
                        ' again in the same positional order for the new text.
                        dbCmd.CommandText = strSQL  'NOTE: New SQL replacing only the sql command
                        dbCmd.Parameters.Clear()
                        dbCmd.Parameters.AddWithValue("@BudgetID", strBudgetID)
                        dbCmd.Parameters.AddWithValue("@EmployeeID", myTE.EmployeeID & "")
                        dbReader = dbCmd.ExecuteReader()
                        ' Failing both lookups blocks the save, and the alert is built from the
                        ' session's custom labels.
                        If Not dbReader.Read Then
                            If Not dbReader.IsClosed() Then dbReader.Close()
                            dbReader = Nothing
                            dbCmd = Nothing
                            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "BudgetMessage", "<script language=Javascript>alert('You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted." & "') </script>")
                            Exit Function
                        End If
                        dbReader.Close()
                    End If
                    ' Both success paths reach here, so the reader is closed whichever query found
                    ' the employee.
                    If Not dbReader.IsClosed() Then dbReader.Close()
                    dbReader = Nothing
                    dbCmd = Nothing

                End If
            End If

            ' The description is copied only when editing is allowed, and it is cut to its first
            ' 100 characters.
            If Session("gi_TEAllowDescriptionEdit") = True Then
                If txtTEDescription.Text <> String.Empty Then
                    If txtTEDescription.Text.Length > 100 Then txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
                myTE.Description = txtTEDescription.Text
            End If
            ' The helpers for general entries and rate lookup share the session connection with
            ' the time entry.
            myTE.GeneralTimeEntry = New DORVEDOR_TimeEntry.GeneralTimeEntry(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))
            myTE.GetCorrectRates = New DORVEDOR_TimeEntry.RatesForTimeEntry(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            myTE.IsOverTime = OvertimeCheckBox.Checked
            ' CInt of a Boolean gives -1 for True and 0 for False. The same holds for Billable and
            ' IsApproved below.
            myTE.ExtraWork = CInt(chkXtra.Checked)

            ' A disabled billable box means the activity's ActivityBillable value is used instead
            ' of the user's choice. This reads Rows(0), so it expects the activity lookup to have
            ' returned a row.
            If chkBillable.Enabled = False Then
                ' USER IS NOT PERMITTED TO CHANGE BILLABLE STATUS SO LOOK IT UP IN THE ACTIVITY TABLE
                If Not myTE.ActivityTable Is Nothing Then
                    myTE.Billable = CInt(myTE.ActivityTable.Rows(0).Item("ActivityBillable"))
                End If
            Else
                myTE.Billable = CInt(chkBillable.Checked)
            End If

            ' Blank tax boxes leave the TimeEntry's own tax values untouched.
            If txtTETax1.Text <> "" Then myTE.Tax1 = txtTETax1.Text
            If txtTETax2.Text <> "" Then myTE.Tax2 = txtTETax2.Text
            If txtTETax3.Text <> "" Then myTE.Tax3 = txtTETax3.Text
            ' Without a session value the increment falls back to "15".
            myTE.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))

            ' Start and stop use today's date with the chosen times, not the entry date.
            If ddStartTime.Visible = True Then
                myTE.StartTime = Now.ToShortDateString() & " " & ddStartTime.SelectedItem.Text
                myTE.StopTime = Now.ToShortDateString() & " " & ddStopTime.SelectedItem.Text

                '------- IF used to have both Hrs & StarStop then enter badly massage new Stop based on hours -----
                ' time entry table needs "Total Hrs" to equal Stop - Start Time!!!!!
                ' the usual error is 1/100000000 of an Hr (or a few seconds) which 8 digits process in .net shows.
                If gf_GetSettings(CType(Session("cnGlobal"), Data.OleDb.OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") Then
                    'char with full hrs and plan minutes 5:30 = 5.5 not 5.5 is not 5 hrs 3 minutes
                    Dim tmpHrs As Double
                    ' Stop is recomputed from start plus hours so that stop minus start matches
                    ' the hours exactly. For example, start 09:00 with 5.5 hours gives stop 14:30.
                    ' The setting defaults to "-1", so this runs when the setting is absent.
                    tmpHrs = CDbl(txtTEHours.Text.Trim)
                    If tmpHrs > 0 Then
                        myTE.StopTime = myTE.StartTime.AddHours(tmpHrs)
                    End If
                End If
                '----------------------------------------------------------------------------------------------------
            Else
                ' With the time dropdowns hidden, no start or stop time is stored.
                myTE.StartTime = Nothing
                myTE.StopTime = Nothing
            End If

            ' IF BILLRATE IS NULL THEN CALCULAT ONE USING ONEHERS RATE OFFSET PERCENTAGE
            ' IN THE TE MAIN EVALUATESITON FUNCTION
            If txtTEBillRate.Text <> "" Then myTE.BillRate = txtTEBillRate.Text

            ' A blank cost rate is not assigned, leaving the TimeEntry's own value.
            If txtTECostRate.Text <> "" Then myTE.CostRate = txtTECostRate.Text

            ' Whichever hours box is blank takes the other box's value.
            If txtaHours.Text <> "" Then
                myTE.aHours = txtaHours.Text
            Else
                myTE.aHours = txtTEHours.Text
            End If

            If txtTEHours.Text <> "" Then
                myTE.TEHours = txtTEHours.Text
            Else
                myTE.TEHours = txtaHours.Text
            End If


            ' The flags follow the same -1 and 0 encoding as the other Boolean fields.
            If chkFlag1.Checked = True Then
                myTE.Flag1 = -1
            Else
                myTE.Flag1 = 0
            End If
            If chkFlag2.Checked = True Then
                myTE.Flag2 = -1
            Else
                myTE.Flag2 = 0
            End If
            If chkFlag3.Checked = True Then
                myTE.Flag3 = -1
            Else
                myTE.Flag3 = 0
            End If
            ' An empty session value defaults to "0.25". It is passed through
            ' gf_ConvertUSNumToGlobalDecimal before being converted to a number.
            If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
            myTE.MinimumTimeIncrement = Convert.ToDouble(CDec(gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement")))))

            myTE.IsApproved = CInt(chkApproved.Checked)
            ' ApprovedBy is the current user ID in upper case.
            myTE.ApprovedBy = UCase(Session("gs_UserID"))

            myTE.TEDate = CDate("#" & tmpDate & "#")
            myTE.Memo = txtTEMemo.Text
            If chkMemoOnJournal.Checked = False Then
                myTE.ShowMemoOnJournal = False
            Else
                myTE.ShowMemoOnJournal = True
            End If
            If chkMemoOnInvoice.Checked = False Then
                myTE.ShowMemoOnInvoice = False
            Else
                myTE.ShowMemoOnInvoice = True
            End If
            ' A checked submit box stores status 1. Otherwise the status is 0, which fp_SubmitAll
            ' later moves to 1.
            If chkSubmit.Checked = True Then
                myTE.ApprovalStatus = 1
            Else
                myTE.ApprovalStatus = 0
            End If

            ' The custom field is copied only when the session holds the string "True".
            If Session("HasCustomField1") = "True" Then myTE.TEOther1 = txtTEOther1.Text
            myTE.Other1 = txtOther1.Text
            myTE.Other2 = txtOther2.Text
            myTE.Other3 = txtOther3.Text
            '---------------------------------------------------------
            ' --- Update or Insert Time Entry
            blnSaveTimeEntry = myTE.InsertTimeEntry()
            ' The success text is compared after trimming and upper-casing. Only that message,
            ' with TurnOffSaveUpdateMsgAlerts at -1, goes to the status bar; every other message
            ' raises an alert.
            If myTE.ReturnMessage.Trim().ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = (-1) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>window.status='" & myTE.ReturnMessage & "' </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>alert('" & myTE.ReturnMessage & "') </script>")
            End If
            ' This is the raw InsertTimeEntry result, whatever message was shown above.
            Return blnSaveTimeEntry
        End If
    End Function
#End Region
End Class
End Namespace
