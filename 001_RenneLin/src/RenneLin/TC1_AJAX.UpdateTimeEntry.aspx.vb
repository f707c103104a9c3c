Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
    Partial Public Class TC1_AJAX
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' Validates the form, loads the stored entry by TEID, overwrites it with the form values
        ''' and saves it only when its date is after the closing date. Every rejection returns
        ''' False, and a save returns the result of UpdateTimeEntry.
        ''' </summary>
        Private Function updateTimeEntry() As Boolean
            fp_GetCustomLabelAndTypes_CustomFields()
            Dim fs_Date As String
            fs_Date = gf_ConvertDateToString(Me.ddDay2.SelectedValue, Me.ddMonth2.SelectedValue, Me.ddYear2.SelectedValue)
            ' The three text boxes are paired by position with the three session type strings. On
            ' failure, focus goes to the first box whichever field failed.
            If Not fp_ValidateActivity_CustomFields(New TextBox() {txtOther1, txtOther2, txtOther3}, New String() {Session("Other1TypeAct").ToString, Session("Other2TypeAct").ToString, Session("Other3TypeAct").ToString}) Then
                txtOther1.Focus()
                Return False
            End If

            '--- Control the future and past dates that user is allowed to record ---
            Dim fi_Date_Check As Integer = 0
            ' Gives the days from the entry date to today, so a past date is positive and a future
            ' date is negative. For example, an entry three days ago gives 3 and tomorrow gives
            ' -1. ToShortDateString drops the time of day, so only whole dates are compared.
            fi_Date_Check = DateDiff(DateInterval.Day, CDate(fs_Date), CDate(Now.ToShortDateString))

            ' fp_GetTimeCardUserSecurity sets this flag False only when security is on and slot 12
            ' is 0, so the limits below apply only to those users.
            If Session("giTEAdjustDateBeyondSystemSettings") = False Then
                ' Both limits come from fp_GetOtherSettings as raw setting strings defaulting to
                ' "365", and CInt turns them into numbers here.
                Dim oldDays As Integer = CInt(Session("DATE_ENT_OLDER"))

                Dim futureDays As Integer = CInt(Session("DATE_ENT_GREATER"))

                ' Case 0 is today, which is allowed under any limit.
                Select Case fi_Date_Check
                    Case 0
                    Case Is > 0
                        ' The limit itself is allowed. With oldDays 365, an entry 365 days old
                        ' passes and one 366 days old is rejected.
                        If fi_Date_Check > oldDays Then
                            Dim fs_Msg As String = "Your security settings restrict you from recording a time entry \n"
                            fs_Msg = fs_Msg & "that is more than " & oldDays & " days old."
                            ' The \n sits inside the JavaScript string literal, so the alert shows
                            ' a line break there.
                            Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & fs_Msg & "') </script>")
                            Return False
                            Exit Function
                        End If
                    Case Is < 0
                        ' Negating makes the future distance positive. An entry 10 days ahead
                        ' gives -10, which becomes 10 and is compared with futureDays.
                        If -fi_Date_Check > futureDays Then
                            Dim fs_Msg As String = "Your security settings restrict you from recording a time entry \n"
                            fs_Msg = fs_Msg & "that is more than " & futureDays & " days in advance."
                            Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('" & fs_Msg & "') </script>")
                            Return False
                            Exit Function
                        End If
                End Select
            End If

            '-- Control the input of negative hours 
            If Session("AllowNegTE") = False And (Convert.ToDouble(gf_ConvertUSNumToGlobalDecimal(txtaHours.Text.Trim)) < 0.0# Or Convert.ToDouble(gf_ConvertUSNumToGlobalDecimal(Me.txtTEHours.Text.Trim)) < 0.0#) Then
                ' A negative value in either hours box is rejected without any message when
                ' AllowNegTE is False.
                Return False
                Exit Function
            End If

            'If aHours or TEHours is empty replace it with the other one
            If txtaHours.Text = "" Then
                ' Together with the next check, this fills either empty box from the other, so
                ' both stay empty only when both were empty.
                txtaHours.Text = txtTEHours.Text
            End If

            If txtTEHours.Text = "" Then
                txtTEHours.Text = txtaHours.Text
            End If

            'TE Entry
            Dim CHK_Activity As String
            CHK_Activity = Me.txtActivity.Text

            ' These defaults are read from settings on every update and stored in session for the
            ' comparison below.
            Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
            Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
            Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
            Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")
            ' The page field is True only when the activity is one of the four defaults, overtime
            ' is checked and the session flag is already True. The Else branch clears only the
            ' page field and leaves the session flag as it was.
            If ((CHK_Activity = Session("gs_DefaultGENVAC") Or CHK_Activity = Session("gs_DefaultGENSICK") Or CHK_Activity = Session("gs_DefaultGENHOL") Or CHK_Activity = Session("gs_DefaultGENCOMP")) And OvertimeCheckBox.Checked = True) And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then
                Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
                IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
            Else
                IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
            End If
            Dim fo_TE As DORVEDOR_TimeEntry.TimeEntry
            ' "JET" in any case selects the Access database type, and any other provider selects
            ' SQL.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                fo_TE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
            Else
                fo_TE = New DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
            End If

            ' TEID must be set before the details are loaded. Reads that follow, such as aHours,
            ' CostRate, ActivityID and IsApproved, see the stored record, and each later
            ' assignment overwrites it.
            fo_TE.TEID = txtTEID.Text
            fo_TE.GetTimeEntryDetails("")
            fo_TE.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
            fo_TE.EvaluateApplyToBHoursOnly = fb_ApplyToBHoursOnly

            ' Captured before the form values replace aHours, so UpdateTimeEntry receives the
            ' hours as they were stored.
            Dim fd_OldaHours As Double = fo_TE.aHours
            Dim fd_OldStdCost As Double = fo_TE.aHours * fo_TE.CostRate
            ' With the same activity, a tax box replaces the stored rate only when it is not
            ' empty. With a changed activity, the rates come from the Activity row instead, and a
            ' null rate becomes 0.
            If fo_TE.ActivityID = txtActivity.Text Then
                If txtTETax1.Text <> "" Then
                    fo_TE.Tax1 = txtTETax1.Text
                End If
                If txtTETax2.Text <> "" Then
                    fo_TE.Tax2 = txtTETax2.Text
                End If
                If txtTETax3.Text <> "" Then
                    fo_TE.Tax3 = txtTETax3.Text
                End If
                ' Single quotes are doubled so that an ID containing a quote stays inside the SQL
                ' literal.
                fo_TE.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            Else
                fo_TE.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                ' The activity's existence is checked only when it changed. An unknown new ID
                ' stops the update with an alert.
                If fo_TE.ActivityTable Is Nothing OrElse fo_TE.ActivityTable.Rows.Count = 0 Then
                    Me.Page.ClientScript.RegisterStartupScript(GetType(TC1_AJAX), "Alert1Message", "<script language=Javascript>alert('The activity entered does not exist.') </script>")
                    Return False
                End If
                If Not IsDBNull(fo_TE.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                    fo_TE.Tax1 = fo_TE.ActivityTable.Rows(0).Item("Tax1_Rate")
                Else
                    fo_TE.Tax1 = 0.0#
                End If
                If Not IsDBNull(fo_TE.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                    fo_TE.Tax2 = fo_TE.ActivityTable.Rows(0).Item("Tax2_Rate")
                Else
                    fo_TE.Tax2 = 0.0#
                End If
                If Not IsDBNull(fo_TE.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                    fo_TE.Tax3 = fo_TE.ActivityTable.Rows(0).Item("Tax3_Rate")
                Else
                    fo_TE.Tax3 = 0.0#
                End If
            End If

            ' View indexes 0 and 2 hold the employee in txtEmpProj and the project in txtEmpProj2.
            ' Any other index swaps them.
            If Me.cmbViewBy.SelectedIndex = 0 Or Me.cmbViewBy.SelectedIndex = 2 Then
                fo_TE.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                fo_TE.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            Else
                fo_TE.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & txtEmpProj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
                fo_TE.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & txtEmpProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)
            End If

            If Session("gi_TEAllowDescriptionEdit") = True Then
                If Me.txtTEDescription.Text <> String.Empty Then
                    ' Descriptions longer than 100 characters are cut down, so a 130-character
                    ' text keeps its first 100.
                    If Me.txtTEDescription.Text.Length > 100 Then
                        Me.txtTEDescription.Text = Me.txtTEDescription.Text.Substring(0, 100)
                    End If
                End If
                fo_TE.Description = Me.txtTEDescription.Text
            End If

            '-- aHour is updated expecting Billable Hour field will update as well.
            fo_TE.IsOverTime = OvertimeCheckBox.Checked
            fo_TE.ExtraWork = chkXtra.Checked
            fo_TE.Billable = chkBillable.Checked

            ' Falls back to "15" when the session value is missing.
            fo_TE.SSTimeIncr = IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr"))
            If ddStartTime.Visible = True Then
                ' Both times join today's date with the dropdown text, not the entry date.
                fo_TE.StartTime = Now.ToShortDateString & " " & Me.ddStartTime.SelectedItem.Text
                fo_TE.StopTime = Now.ToShortDateString & " " & Me.ddStopTime.SelectedItem.Text

                ' The default "-1" counts as True here. When the setting is on and there are
                ' positive hours, the stop time is derived from them, so a 9:00 start with 2.5
                ' hours stops at 11:30.
                If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") Then
                    Dim tHours As Double = Convert.ToDouble(gf_ConvertUSNumToGlobalDecimal(Me.txtTEHours.Text.Trim))
                    If tHours > 0 Then
                        fo_TE.StopTime = fo_TE.StartTime.AddHours(tHours)
                    End If
                End If
            Else
                ' When the start and stop lists are hidden, both times are set to midnight.
                fo_TE.StartTime = #12:00:00 AM#
                fo_TE.StopTime = #12:00:00 AM#
            End If

            If txtTEBillRate.Text <> "" Then
                fo_TE.BillRate = txtTEBillRate.Text
            End If
            If txtTECostRate.Text <> "" Then
                fo_TE.CostRate = txtTECostRate.Text
            End If
            fo_TE.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
            ' Values are converted from US format to the current culture before assignment, and an
            ' empty box keeps the stored hours.
            If txtaHours.Text <> "" Then
                fo_TE.aHours = gf_ConvertUSNumToGlobalDecimal(txtaHours.Text)
            End If
            If txtTEHours.Text <> "" Then
                fo_TE.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
            End If
            If chkFlag1.Checked = True Then
                ' Flags are stored as -1 for checked and 0 for unchecked.
                fo_TE.Flag1 = -1
            Else
                fo_TE.Flag1 = 0
            End If
            If chkFlag2.Checked = True Then
                fo_TE.Flag2 = -1
            Else
                fo_TE.Flag2 = 0
            End If
            If chkFlag3.Checked = True Then
                fo_TE.Flag3 = -1
            Else
                fo_TE.Flag3 = 0
            End If
            ' An empty increment falls back to "0.25" before conversion.
            If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
            fo_TE.MinimumTimeIncrement = CDec(gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement")))
            ' The date string is wrapped in # characters.
            fo_TE.TEDate = "#" & fs_Date & "#"
            fo_TE.Memo = txtTEMemo.Text

            ' The approval fields change only when the checkbox differs from the stored state. The
            ' approver becomes the upper-case current user, with status 2 when approved and 0 when
            ' unapproved.
            If fo_TE.IsApproved <> chkApproved.Checked Then
                fo_TE.IsApproved = chkApproved.Checked

                fo_TE.ApprovedBy = UCase(Session("gs_UserID"))
                fo_TE.ApprovalStatus = IIf(chkApproved.Checked = False, 0, 2)
            End If

            ' The session value is compared with the string "True", not a Boolean.
            If Session("HasCustomField1") = "True" Then
                ' Label for the MISC1 Custom Field exist, so they can edit it.
                fo_TE.TEOther1 = txtTEOther1.Text
            End If
            ' The three Other fields are always overwritten from their boxes, including hidden
            ' ones.
            fo_TE.Other1 = txtOther1.Text
            fo_TE.Other2 = txtOther2.Text
            fo_TE.Other3 = txtOther3.Text

            '********************************************************************
            ' Update time entry
            '********************************************************************
            If CDate(fs_Date) > CDate(Session("gs_ClosingDate")) Then
                ' Only dates strictly after the closing date are saved, so an entry dated on the
                ' closing date itself is refused.
                Dim fb_ret As Boolean = fo_TE.UpdateTimeEntry(fd_OldaHours)

                ' On success with alerts turned off (-1), the message goes to the browser status
                ' bar. Any other message, including a success message with alerts on, appears as
                ' an alert.
                If fo_TE.ReturnMessage.Trim.ToUpper = "DATA UPDATED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>window.status='" & fo_TE.ReturnMessage & "' </script>")
                Else
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>alert('" & fo_TE.ReturnMessage & "') </script>")
                End If
                Return fb_ret
            Else
                ' This path sets no return value, so the function returns the Boolean default
                ' False.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('time Entries with date prior to the closing date cannot be updated.'); </script>")
            End If

        End Function
    End Class
End Namespace
