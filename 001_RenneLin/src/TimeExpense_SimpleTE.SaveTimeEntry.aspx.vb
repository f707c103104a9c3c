Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns an empty string when the date and hours pass, or else the message of the first rule
    ''' that fails. The day window is checked here only when giTEAdjustDateBeyondSystemSettings is
    ''' on; saveTimeEntry checks it when that flag is off.
    ''' </summary>
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal paHours As String, ByVal pTEHours As String) As String
        '^ If the entered date causes to break of the system setting for Date, give the user
        '^ a warning message and do not save the data before the date falls with in the range
        Dim ls_Message As String
        Dim li_DayDiff As Integer
        ' Days from now to the entered date: positive in the future and negative in the past, e.g.
        ' 10 days ago gives -10.
        li_DayDiff = DateDiff(DateInterval.Day, Now, CDate(pdate))
        Try
            ' The outer Try returns an empty message on any error, so a failure here lets the save
            ' go ahead.
            If CBool(Session("giTEAdjustDateBeyondSystemSettings")) = True Then
                Try
                    ' A DATE_ENT_OLDER of 0 turns the past limit off. E.g. -10 * -1 = 10 > 7
                    ' rejects an entry 10 days old.
                    If Session("DATE_ENT_OLDER") <> 0 Then
                        If li_DayDiff * -1 > CInt(Session("DATE_ENT_OLDER")) Then
                            ls_Message = "You are not allowed to record more than " & Session("DATE_ENT_OLDER") & " days past."
                            Return ls_Message
                        End If
                    End If
                Catch ex As Exception

                End Try
                ' Each check has its own Try, so a setting that cannot be converted skips only
                ' that check.
                Try
                    If Session("DATE_ENT_GREATER") <> 0 Then
                        ' E.g. an entry 5 days ahead with DATE_ENT_GREATER 3 is rejected; 0 turns
                        ' the limit off.
                        If li_DayDiff > CInt(Session("DATE_ENT_GREATER")) Then
                            ls_Message = "You are not allowed to record more than " & Session("DATE_ENT_GREATER") & " days ahead."
                            Return ls_Message
                        End If
                    End If
                Catch ex As Exception

                End Try
            End If
            Try
                ' The hours arrive as strings and VB converts them for the comparison; if a
                ' conversion fails, this check is skipped.
                If Session("AllowNegTE") = False And (paHours < 0 Or pTEHours < 0) Then
                    ls_Message = "You are not allowed to record a negative time."
                    Return ls_Message
                End If
            Catch ex As Exception

            End Try
        Catch ex As Exception
            ls_Message = ""
            Return ls_Message
        End Try
        ls_Message = ""
        Return ls_Message
    End Function

    ''' <summary>
    ''' Validates one entry and writes it through the TimeEntry business object, returning its
    ''' InsertTimeEntry result. rtnMessage is ByRef and carries the reason back; a non-empty value
    ''' passed in also stops the save.
    ''' </summary>
    Private Function saveTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByRef rtnMessage As String, ByVal pMemo As String, ByVal pBillable As Int32, ByVal pTEOT As Int32, ByVal pTEXtra As Int32) As Boolean

        Dim gbl_Date As String = pDate
        Dim lb_TimeEntryStatus As Boolean
        Session("dtTemp") = Nothing

        'This will stop anyone from writing a Zero Hour Time Entry
        Dim lbAllowZeroHourTE As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")


        ' Hours are converted to the global decimal form, and empty input counts as 0, so the
        ' zero-hour rule rejects it unless FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY is set (default "0").
        If pHours <> "" Then
            pHours = gf_ConvertUSNumToGlobalDecimal(pHours)
        Else
            pHours = "0"
        End If
        If lbAllowZeroHourTE = False And pHours = 0 Then
            rtnMessage = " Zero hour Time Entry is not allowed."
            Return False
        End If
        ''$ Don't allow if the date is less than or equal to the  Closing date
        If CDate(gbl_Date) <= Session("gs_ClosingDate") Then
            ' Entries dated on or before the session closing date are rejected.
            rtnMessage = "Time Entries with date prior to the closing date are not permitted."
            Return False
        Else
            ' Days from the entered date to today: positive in the past, the opposite sign to
            ' fp_ValidatebeforeSave; e.g. 3 days ago gives 3.
            Dim li_DayDiff As Integer = DateDiff(DateInterval.Day, CDate(gbl_Date), CDate(Now.ToShortDateString))
            ' The day window is enforced here only when the adjust flag is off; a difference of 0
            ' (today) always passes.
            If Session("giTEAdjustDateBeyondSystemSettings") = False Then
                Dim li_DateOlder, li_DateGreater As Integer
                li_DateGreater = Session("DATE_ENT_GREATER")
                li_DateOlder = Session("DATE_ENT_OLDER")
                Select Case li_DayDiff 'Check for the difference between the selected and current date and issue user warnings
                    Case 0 'Current DATE IS SUPER
                    Case Is > 0 'Entered date is before current date
                        ' E.g. 3 > DATE_ENT_OLDER of 2 rejects. This case also shows a startup
                        ' alert, where \n is a JavaScript newline inside the alert text.
                        If li_DayDiff > li_DateOlder Then
                            Dim s As String = "Your security settings restrict you from recording a time entry \n"
                            s &= "that is more than " & li_DateOlder & " days old."
                            rtnMessage = s
                            Me.Page.ClientScript.RegisterStartupScript(GetType(TimeExpense_SimpleTE), "Alert1Message", "<script language=Javascript>alert('" & s & "') </script>")
                            Return False
                        End If
                    Case Is < 0 'Entered date is after current date
                        ' E.g. 5 days ahead gives -5, and 5 > DATE_ENT_GREATER of 3 rejects; only
                        ' rtnMessage is set, with no alert.
                        If li_DayDiff * -1 > li_DateGreater Then
                            Dim s As String = "Your security settings restrict you from recording a time entry \n"
                            s &= "that is more than " & li_DateGreater & " days in advance."
                            rtnMessage = s
                            Return False
                        End If
                End Select
            End If
            ' When negative hours are not allowed, this returns False without setting a message.
            If Session("AllowNegTE") = False And (pHours < 0 Or pHours < 0) Then 'Restrict negative Time Entry
                Return False
            ElseIf rtnMessage <> "" Then
                ' Every earlier rejection has already returned, so only a message passed in by the
                ' caller reaches this point, and it stops the save.
                Return False
            Else
                Dim ls_ActivityID As String = pActivity
                ' Default activity IDs for vacation, sickness, holiday and comp time are read from
                ' settings into the session, falling back to the GEN: values shown.
                Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
                Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
                Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
                Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")

                Dim oTimeEntry As RenneLin.DORVEDOR_TimeEntry.TimeEntry
                ' The JET provider selects the Access database type; any other provider selects
                ' SQL.
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    '**************** build and populate the TimeEntry object *********************
                    oTimeEntry = New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), RenneLin.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
                Else
                    oTimeEntry = New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), RenneLin.BQENUMS.DORVEDOR_DataBaseType.SQL)
                End If

                ' display message box to user if daily OT limit is reached
                oTimeEntry.AllowOverTime = Session("gi_TEAllow_OT")

                'to get the correct rates regardless of fb_EvaluateTEBillableOnly is true or false
                oTimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

                ' Single-row activity lookup, later read for ActivityBillable.
                oTimeEntry.ActivityTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)

                If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
                    oTimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                    oTimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
                Else
                    oTimeEntry.EmployeeTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                    oTimeEntry.ProjectTable = gf_GetDataTable(Session("cnGlobal"), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)

                End If

                oTimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

                '----- added 12/10/2004 based on Employee.Use_EmpfromBudgetOnly
                'get the BudgetID for the sel Project
                Dim ls_BudgetID As String
                Dim ls_Use_EmpOnly As Short
                ' When the project has Use_EmpfromBudgetOnly set and a BudgetID, the employee must
                ' be listed directly in that budget's BudgetActivity rows or belong to an employee
                ' group listed there. This relies on the project lookup returning at least one
                ' row.
                If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "1" Then
                    ls_BudgetID = oTimeEntry.ProjectTable.Rows(0)("BudgetID") & ""
                    ls_Use_EmpOnly = oTimeEntry.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & ""

                    If ls_Use_EmpOnly = True And ls_BudgetID <> "" Then
                        Dim sqlT, ELGD as string

                        'if Use_EmpfromBudgetOnly is True, only allow if the user is listed directly in BudgetActivity
                        sqlT = "SELECT EmployeeID FROM BudgetActivity WHERE "
                        ' OleDb binds ? placeholders by position and ignores parameter names, so
                        ' the AddWithValue order must match the placeholders.
                        sqlT = sqlT & "BudgetID = ? AND "
                        sqlT = sqlT & "EmployeeID = ?;"
                        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(sqlT, Session("cnGlobal"))
                        cmd.Parameters.AddWithValue("@BudgetID", ls_BudgetID)
                        cmd.Parameters.AddWithValue("@EmployeeID", oTimeEntry.EmployeeID & "")
                        Dim dr As OleDb.OleDbDataReader = cmd.ExecuteReader

                        ' The first reader is closed before the same command runs again on the
                        ' shared connection.
                        If Not dr.Read Then 'check the EmployeeGroupDetails
                            dr.Close()
                            ELGD = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                            ELGD &= "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                            ELGD = ELGD & "((BudgetActivity.BudgetID = ?) AND (EmployeeGroupDetail.EmployeeID = ?));"
                            cmd.CommandText = ELGD
                            ' The parameters are cleared and rebound in the same order for the
                            ' group-membership query.
                            cmd.Parameters.Clear()
                            cmd.Parameters.AddWithValue("@BudgetID", ls_BudgetID)
                            cmd.Parameters.AddWithValue("@EmployeeID", oTimeEntry.EmployeeID & "")
                            dr = cmd.ExecuteReader
                            If Not dr.Read Then
                                If dr.IsClosed = False Then
                                    dr.Close()
                                End If
                                dr = Nothing
                                cmd = Nothing

                                ' The rejection text is built from the session's custom labels for
                                ' project, employee and budget.
                                rtnMessage = "You are not allowed to record time against this " & Session("gs_Project_CusLabels_0") & ". REASON: The " & Session("gs_Project_CusLabels_0") & " has a " & Session("Budget_CustomLabel") & " associated to it. Also, the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted."
                                Return False
                            End If
                            dr.Close()
                        End If
                        If dr.IsClosed = False Then
                            dr.Close()
                        End If
                        dr = Nothing
                        cmd = Nothing
                    End If
                End If
                '----- end changes 12/10/2004

                'if the user is allowed to modify the description set it to the description of the time entry.
                If Session("gi_TEAllowDescriptionEdit") = True Then
                    ' The description is applied only when editing is allowed, and it is cut to
                    ' its first 100 characters.
                    If Not pTEDescription = String.Empty Then
                        If pTEDescription.Length > 100 Then
                            pTEDescription = pTEDescription.Substring(0, 100)
                        End If
                    End If
                    oTimeEntry.Description = pTEDescription
                End If

                oTimeEntry.GeneralTimeEntry = New RenneLin.DORVEDOR_TimeEntry.GeneralTimeEntry(Session("cnGlobal"))
                oTimeEntry.GetCorrectRates = New RenneLin.DORVEDOR_TimeEntry.RatesForTimeEntry(Session("cnGlobal"))

                oTimeEntry.IsOverTime = pTEOT
                oTimeEntry.ExtraWork = pTEXtra

                If Not Session("TcSTActivityTableAJAX") Is Nothing Then
                    Dim dt As DataTable = CType(Session("TcSTActivityTableAJAX"), DataTable)

                    If Not dt Is Nothing Then
                        ' IDs in the cached activity list have the form "<ActivityID> |. ...", so
                        ' a Like on the activity prefix finds its row.
                        Dim dr As DataRow() = dt.Select("ID Like '" & Replace(oTimeEntry.ActivityID, "'", "''") & " |. %'")
                        If Not dr Is Nothing AndAlso dr.Length > 0 Then
                            Dim splitChar As Array
                            If dr(0).ItemArray.Length = 2 Then
                                ' A two-column row splits its second column, otherwise its first;
                                ' a third part of "NB" means non-billable. E.g. "ACT1 |. Design |.
                                ' NB" gives 0.
                                splitChar = Split(dr(0).Item(1), " |. ")
                            Else
                                splitChar = Split(dr(0).Item(0), " |. ")
                            End If
                            If splitChar.Length > 0 Then
                                If splitChar(2).ToString.Trim = "NB" Then
                                    oTimeEntry.Billable = 0
                                Else
                                    oTimeEntry.Billable = -1
                                End If
                            End If
                        End If
                    End If
                End If

                ' A non-zero pBillable wins, and 0 falls back to the activity's ActivityBillable.
                ' The cached value from above therefore remains only when pBillable is 0 and
                ' ActivityTable is Nothing.
                If pBillable = 0 Then
                    If oTimeEntry.ActivityTable IsNot Nothing Then
                        oTimeEntry.Billable = oTimeEntry.ActivityTable.Rows(0)("ActivityBillable")
                    End If
                Else
                    oTimeEntry.Billable = pBillable
                End If

                '----- these values will come off of a time card, but for a single TE... we will supply these values as 0 (zero)
                oTimeEntry.Tax1 = 0
                oTimeEntry.Tax2 = 0
                oTimeEntry.Tax3 = 0

                '****** set the relevant time card information into the Entry object ********
                oTimeEntry.StartTime = Now.ToShortDateString & " 8:00 AM"
                ' Start and stop are both set to 8:00 AM today; the entry's hours come from aHours
                ' and TEHours instead.
                oTimeEntry.StopTime = Now.ToShortDateString & " 8:00 AM"
                If pHours <> "" Then
                    oTimeEntry.aHours = CDbl(pHours)
                    oTimeEntry.TEHours = CDbl(pHours)
                End If
                ' An empty MinTimeIncrement setting defaults to 0.25, which is then converted like
                ' the hours.
                If Session("MinTimeIncrement") = "" Then
                    Session("MinTimeIncrement") = "0.25"

                End If
                oTimeEntry.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
                '----- set evaluations to calculate Billable Hrs only
                Dim ls_BHoursOnly As String = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", 0, False, "")
                ' A non-numeric setting is treated as 0, which turns the billable-hours-only
                ' evaluation off.
                If Not IsNumeric(ls_BHoursOnly) Then
                    ls_BHoursOnly = 0
                End If
                If CInt(ls_BHoursOnly) = 0 Then
                    oTimeEntry.EvaluateApplyToBHoursOnly = False
                Else
                    oTimeEntry.EvaluateApplyToBHoursOnly = True
                End If

                oTimeEntry.IsApproved = 0 'check to see if we are allowed to check this.
                ' The date is wrapped in # delimiters, the date-literal form used by Access SQL.
                oTimeEntry.TEDate = "#" & pDate & "#"
                oTimeEntry.ApprovalStatus = 0

                oTimeEntry.Memo = pMemo

                ' The two memo checkboxes set whether the memo shows on the journal and on the
                ' invoice.
                If Not chkMemoOnJournal.Checked Then
                    oTimeEntry.ShowMemoOnJournal = False
                Else
                    oTimeEntry.ShowMemoOnJournal = True
                End If
                If Not chkMemoOnInvoice.Checked Then
                    oTimeEntry.ShowMemoOnInvoice = False
                Else
                    oTimeEntry.ShowMemoOnInvoice = True
                End If

                ' Other1 - Other3
                oTimeEntry.Other1 = gf_ExecuteQueryScalar(" SELECT Activity.Other1 FROM Activity WHERE ActivityID = '" & Replace(ls_ActivityID, "'", "''") & "';", Session("cnGlobal"))
                ' Other1 to Other3 are copied from the activity, one scalar query each.
                oTimeEntry.Other2 = gf_ExecuteQueryScalar(" SELECT Activity.Other2 FROM Activity WHERE ActivityID = '" & Replace(ls_ActivityID, "'", "''") & "';", Session("cnGlobal"))
                oTimeEntry.Other3 = gf_ExecuteQueryScalar(" SELECT Activity.Other3 FROM Activity WHERE ActivityID = '" & Replace(ls_ActivityID, "'", "''") & "';", Session("cnGlobal"))
                ' The insert result becomes the return value, and its ReturnMessage becomes
                ' rtnMessage.
                lb_TimeEntryStatus = oTimeEntry.InsertTimeEntry
                rtnMessage = oTimeEntry.ReturnMessage
                ' Inserted GUIDs build up as a comma-separated list across saves, and fp_Refresh
                ' clears the list.
                If fs_InsertedGUIDArray = "" Then
                    fs_InsertedGUIDArray = oTimeEntry.InsertedGUIDArray
                Else : fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & oTimeEntry.InsertedGUIDArray
                End If

                ' send if success message to client
                If oTimeEntry.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                    ' When the exact success text comes back and TurnOffSaveUpdateMsgAlerts is -1,
                    ' the message goes to the status bar; otherwise it is shown in an alert. Both
                    ' branches register under the same type and key, so a second registration
                    ' within one request is ignored.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & oTimeEntry.ReturnMessage & "' </script>")
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>alert('" & oTimeEntry.ReturnMessage & "') </script>")
                End If

                Return lb_TimeEntryStatus
            End If
        End If

        Return lb_TimeEntryStatus

    End Function

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

End Class
