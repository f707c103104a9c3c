Imports ControlHoursChecker
Imports System.Data.OleDb
Imports System
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves a week of time entries from the grid, moves the view to the next week, and turns a
    ''' user's time-card security settings into Session flags. fp_GetTimeCardUserSecurity sets the
    ''' giTE… flags that fp_Save and ff_AdjustDateBeyondSystemSettings later read to allow or refuse
    ''' adds, updates, memos and out-of-range dates. fp_Save compares each grid cell with the same
    ''' row and column of dtNew, the values the week was loaded with, and for each changed day adds,
    ''' updates or deletes one entry. Grid rows are matched to dtNew rows by index, so both must
    ''' hold the same rows in the same order. cmdSave_Click and cmdNext_Click both lead into
    ''' fp_Save, and every save ends with fp_Refresh.
    ''' </summary>
    Protected WithEvents cmbViewBy As DropDownList
    Protected WithEvents txtEmpProj As TextBox
    Protected WithEvents lstcmbEmp1 As System.Web.UI.WebControls.Image
    Protected WithEvents LnkEmpProjFilters As LinkButton

    'To save report time only
    Private Sub fp_Save()
        Dim lsEmployeeLabel As String = "Employee"
        Dim lsProjID As String
        Dim lsActID As String
        Dim lsTEDescription As String
        ' The custom employee label is used only in the alert below.
        If Not Session("gs_Employee_CusLabels_0") Is Nothing Then lsEmployeeLabel = CStr(Session("gs_Employee_CusLabels_0"))
        ' A user who may not work on others' entries and is not an employee manager is always
        ' saved under their own user ID, whatever the box holds.
        If Session("giTERUDNUrTEs") IsNot Nothing AndAlso Not CBool(Session("giTERUDNUrTEs")) AndAlso Not CBool(Session("gi_TEAllow_RUD_EmpMNGR")) Then
            txtEmpProj.Text = CStr(Session("gs_UserID"))
        End If
        If txtEmpProj.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>alert('Please select " & lsEmployeeLabel & " or Vendor ID from the list.');</script>")
            Exit Sub
        End If
        Dim ldBeginDate As Date = CDate(gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue))
        ' Moves the chosen date back to the start of its week. Weekday counts Sunday as 1. With
        ' FirstDayOfWeek 2 (Monday) and a Wednesday (4), liDiff is -2, which gives the Monday
        ' before. With a Sunday (1), liDiff is +1, which gives the next Monday, and the extra -7
        ' turns it into the previous Monday.
        If Microsoft.VisualBasic.Weekday(ldBeginDate, FirstDayOfWeek.Sunday) <> CInt(Session("FirstDayOfWeek")) Then
            Dim liDiff As Int16 = -1 * (Microsoft.VisualBasic.Weekday(ldBeginDate, FirstDayOfWeek.Sunday) - CInt(Session("FirstDayOfWeek")))
            Dim ltemp As Date = DateAdd(DateInterval.Day, liDiff, ldBeginDate)
            If liDiff > 0 Then ltemp = DateAdd(DateInterval.Day, -7, ltemp)
            ldBeginDate = ltemp
        End If
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""


        Dim liRow As Integer, liDay As Integer

        ' Loops over dtNew's row count but reads controls from gridTESimple at the same index.
        For liRow = 0 To dtNew.Rows.Count - 1
            lsProjID = CType(gridTESimple.Rows(liRow).FindControl("txtProjectID"), TextBox).Text
            lsActID = CType(gridTESimple.Rows(liRow).FindControl("txtActivityID"), TextBox).Text
            lsTEDescription = CType(gridTESimple.Rows(liRow).FindControl("txtTEDescription"), TextBox).Text

            ' An empty description is filled from the activity's own description so that the row
            ' can still pass the three-field check further down. Quotes are doubled for the SQL
            ' literal.
            If lsProjID <> "" And lsActID <> "" And lsTEDescription = "" Then lsTEDescription = gf_ExecuteQueryScalar("SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & lsActID.Replace("'", "''") & "';", Session("cnGlobal"))


            Dim lsFrmProjectID As String
            Dim lsFrmActivityID As String
            Dim lsFrmTEDescription As String

            ' Appending "" turns DBNull into an empty string, so the comparisons with the text
            ' boxes work for empty cells.
            lsFrmProjectID = CStr(dtNew.Rows(liRow).Item("ProjectID") & "")
            lsFrmActivityID = CStr(dtNew.Rows(liRow).Item("ActivityID") & "")
            lsFrmTEDescription = CStr(dtNew.Rows(liRow).Item("TEDescription") & "")

            For liDay = 0 To 6
                Dim lsDayDateArray As String = ""
                Dim lsFrmDayDateArray As String = ""
                Dim lsDayMemoArray As String = ""
                Dim lsFrmDayMemoArray As String = ""
                Dim lsTEID As String = ""
                Dim lsSaveErrMsg As String = ""
                Dim strDayTypeHoursValue As String = String.Empty
                Dim strDayTypeHoursFromTable As String = String.Empty

                ' Each day uses columns suffixed 0 to 6: H for hours, TEID for the existing
                ' entry's ID, and TEMemo for the memo.
                lsDayDateArray = CType(gridTESimple.Rows(liRow).FindControl("H" & CStr(liDay)), TextBox).Text
                lsFrmDayDateArray = CStr(dtNew.Rows(liRow).Item("H" & CStr(liDay)) & "")
                lsTEID = CStr(dtNew.Rows(liRow).Item("TEID" & CStr(liDay)) & "")
                Dim ldTempDate As Date = ldBeginDate.AddDays(liDay)
                ' The date is checked against the allowed range before anything else. A day
                ' outside the range is skipped, and the message goes only to the browser's status
                ' bar.
                If ff_AdjustDateBeyondSystemSettings(ldTempDate) = False Then
                    lsSaveErrMsg = "Some of your time entry(s) cannot be saved because \n"
                    lsSaveErrMsg &= "your security settings restrict you from saving an time entry(s) \n"
                    lsSaveErrMsg &= "whose entry date falls before and after the specified date range as set in Global Settings."
                    ' Every script block in this method uses the same type and key "Alert
                    ' Message". A page emits only the first block registered under a given type
                    ' and key, so later messages in the same save are dropped.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> window.status='" & lsSaveErrMsg & "' </script>")
                    Continue For
                End If
                lsFrmDayMemoArray = CStr(dtNew.Rows(liRow).Item("TEMemo" & CStr(liDay)) & "")
                lsDayMemoArray = CType(gridTESimple.Rows(liRow).FindControl("TEMemo" & CStr(liDay)), TextBox).Text
                ' The loaded bill, overtime and extra-work values are joined as "bill,OT,extra" so
                ' they can be compared as one string with the hidden field.
                strDayTypeHoursValue = CStr(dtNew.Rows(liRow).Item("TEBill" & CStr(liDay)) & "," & _
                                       dtNew.Rows(liRow).Item("TEOT" & CStr(liDay)) & "," & _
                                       dtNew.Rows(liRow).Item("TEXtraWork" & CStr(liDay)) & "")

                strDayTypeHoursFromTable = CType(gridTESimple.Rows(liRow).FindControl("hdnSTCMoreOptions" & CStr(liDay)), HiddenField).Value
                ' The hidden field is expected to hold three comma-separated parts. Blank parts
                ' become 0 so that the Integer conversions below succeed.
                Dim strDayTypeHoursTextBox() As String = CType(gridTESimple.Rows(liRow).FindControl("hdnSTCMoreOptions" & CStr(liDay)), HiddenField).Value.Split(",")
                If strDayTypeHoursTextBox(0) = "" Then
                    strDayTypeHoursTextBox(0) = 0
                End If
                If strDayTypeHoursTextBox(1) = "" Then
                    strDayTypeHoursTextBox(1) = 0
                End If
                If strDayTypeHoursTextBox(2) = "" Then
                    strDayTypeHoursTextBox(2) = 0
                End If
                Dim liBillCheck As Boolean
                ' The bill flag is True only when the memo was changed and memos are allowed. It
                ' is passed only to updateTimeEntry.
                If lsDayMemoArray <> lsFrmDayMemoArray Then
                    If CBool(Session("giTEAllowMemo")) Then
                        liBillCheck = True ' bill
                    Else
                        liBillCheck = False ' nb
                    End If
                Else
                    liBillCheck = False ' nb
                End If
                ' A day is touched only when project, activity and description are all present.
                ' Otherwise even a cleared day is not deleted.
                If lsProjID <> "" And lsActID <> "" And lsTEDescription <> "" Then
                    If (lsDayDateArray <> lsFrmDayDateArray) Or (lsFrmProjectID <> lsProjID) Or (lsFrmActivityID <> lsActID) Or (lsFrmTEDescription <> lsTEDescription) Or (lsDayMemoArray <> lsFrmDayMemoArray) Or (strDayTypeHoursValue <> strDayTypeHoursFromTable) Then
                        ' Blank hours with an existing ID delete the entry. Hours with no ID add
                        ' an entry. Hours with an ID update it. Blank hours with no ID do nothing.
                        If lsDayDateArray = "" And lsTEID <> "" Then
                            fp_Delete(lsTEID)
                        Else
                            If lsDayDateArray <> "" And lsTEID = "" Then
                                ' The add and update branches each check their own permission flag
                                ' from fp_GetTimeCardUserSecurity.
                                If Session("giTEAllowAddNew") = True Then
                                    If saveTimeEntry(ldTempDate, lsDayDateArray, lsActID, txtEmpProj.Text, lsProjID, lsTEDescription, lsSaveErrMsg, lsDayMemoArray, CType(strDayTypeHoursTextBox(0), Integer), CType(strDayTypeHoursTextBox(1), Integer), CType(strDayTypeHoursTextBox(2), Integer)) Then
                                        'Saved Successfully
                                    ElseIf lsSaveErrMsg <> "" Then
                                        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & lsSaveErrMsg & "' </script>")
                                    End If
                                Else
                                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to add new time entries.' </script>")
                                End If
                            End If
                            If lsDayDateArray <> "" And lsTEID <> "" Then
                                If Session("giTEAllowUpdate") = True Then
                                    If updateTimeEntry(ldTempDate, lsDayDateArray, lsActID, txtEmpProj.Text, lsProjID, lsTEDescription, lsTEID, lsSaveErrMsg, liBillCheck, lsDayMemoArray, CType(strDayTypeHoursTextBox(0), Integer), CType(strDayTypeHoursTextBox(1), Integer), CType(strDayTypeHoursTextBox(2), Integer)) Then
                                        'Update Successfully
                                    ElseIf lsSaveErrMsg <> "" Then
                                        Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='" & lsSaveErrMsg & "' </script>")
                                    End If
                                Else
                                    Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to update existing time entries.' </script>")
                                End If
                            End If
                        End If
                    End If
                End If
            Next liDay
        Next liRow

        ' After all rows are processed, the grid is reloaded and the buffer state is reset to "0".
        fp_Refresh()
        txtBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' Returns False when the entry date lies further in the past or future than the Session limits
    ''' allow. It always returns True when the user's setting permits dates beyond the system range.
    ''' </summary>
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pELEntrydate As String) As Boolean

        Dim lsErrMsg As String = ""
        Dim liDateDiffIntervalID As DateInterval = DateInterval.Day
        Dim ldEntryDate As Date = CDate(pELEntrydate)
        Dim ldTodayDate As Date = Now()

        ' The difference is counted in days from the entry date to today, with today's time of day
        ' removed. A positive result means a past date, 0 means today and a negative result means
        ' a future date.
        Dim liDiffValue As Integer = DateDiff(liDateDiffIntervalID, ldEntryDate, CDate(ldTodayDate.ToShortDateString), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)

        ' The limits apply only when the user's flag is False. Example: an entry 10 days old with
        ' DATE_ENT_OLDER set to 7 gives a difference of 10, which is more than 7, so the function
        ' returns False.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim liDaysOld As Integer = CInt(Session("DATE_ENT_OLDER"))
            Dim liDaysAhead As Integer = CInt(Session("DATE_ENT_GREATER"))
            Select Case liDiffValue
                Case Is > 0
                    If liDiffValue <= liDaysOld Then
                    Else
                        Dim lsTemp As String = "Your security settings restrict you from recording a expense entry \n"
                        lsTemp &= "that is more than " & CStr(liDaysOld) & " days old."
                        lsErrMsg = lsTemp
                        Return False
                    End If
                Case 0
                Case Is < 0
                    If (0 - liDiffValue) <= liDaysAhead Then
                    Else
                        Dim lsTemp As String = "Your security settings restrict you from recording a expense entry \n"
                        lsTemp &= "that is more than " & CStr(liDaysAhead) & " days in advance."
                        lsErrMsg = lsTemp
                        Return False
                    End If
            End Select
        End If

        Return True

    End Function

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub

    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        ' Browsers other than IE save directly when the posted event argument is "Save".
        If Not Request.Browser.Browser.ToString().ToUpper() = "IE" Then
            If Request(postEventArgumentID) = "Save" Then fp_Save()
        Else
            ' For IE, the first "Save" postback only refreshes and sets the Session flag. Only the
            ' following "Save" postback, with the flag set, saves and clears the flag.
            If Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
                Session("STC_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            End If
        End If
        ' The view moves to the next week whether or not a save happened.
        fp_NextWeek()
    End Sub

    Private Sub fp_NextWeek()
        Dim lsSelectedWeek As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' Adds 7 days and writes the result back to the three dropdowns. For example, 28 Feb 2023
        ' becomes day 7, month 3, year 2023.
        Dim ldNextWeek As Date = DateAdd(DateInterval.Day, 7, DateValue(lsSelectedWeek))
        ddDay.SelectedValue = Microsoft.VisualBasic.Day(ldNextWeek)
        ddMonth.SelectedValue = Microsoft.VisualBasic.Month(ldNextWeek)
        ddYear.SelectedValue = Microsoft.VisualBasic.Year(ldNextWeek)
        fp_Refresh()
    End Sub

    ''' <summary>
    ''' Every permission flag starts as True, then flags are turned off from the digits of security
    ''' setting 8, and project and activity locks are read from setting 31.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim ValidateTimeCards() As Byte
        ReDim ValidateTimeCards(23)
        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("giTE_SkipEmployeeControl") = True

        ' SUPERVISOR keeps every flag True and skips all parsing, including the project and
        ' activity locks.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub

        Dim loopCount As Int16
        ' Every slot defaults to 1 (allowed), so missing or unreadable digits grant the
        ' permission.
        For loopCount = 0 To ValidateTimeCards.Length - 1
            ValidateTimeCards(loopCount) = "1"
        Next
        Dim securitystring As String = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True)

        ' Empty fields become 1. A single Replace pass skips overlapping matches, so "|||" becomes
        ' "|1||" after one pass and "|1|1|" after two. Three passes cover up to three empty fields
        ' in a row.
        securitystring = securitystring.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' When the string starts with "|", this removes the first and last characters, for example
        ' "|1|0|1|" becomes "1|0|1".
        If Microsoft.VisualBasic.Strings.Left(securitystring, 1) = "|" Then securitystring = Mid(securitystring, 2, securitystring.Length - 2)
        Dim arrayPosition As Int16

        ' Stepping by 2 reads every other character, so each flag is expected to be a single
        ' digit. "1|0|1" gives 1, 0, 1.
        For loopCount = 0 To Len(Trim(securitystring)) - 1 Step 2
            ' The first Try resets the slot to 1, so a character that fails to convert to Byte
            ' leaves it allowed. Both Try blocks fail silently once the position passes the
            ' array's end, so extra flags are ignored.
            Try
                ValidateTimeCards(arrayPosition) = "1"
            Catch ex As Exception
            End Try
            Try
                ValidateTimeCards(arrayPosition) = securitystring.Substring(loopCount, 1)
            Catch ex As Exception
            End Try
            arrayPosition += 1
        Next
        ' The parsed digits take effect only when security is turned on. Slots 5, 8, 11 and 23 are
        ' not read.
        If Session("gb_SecurityOn") = True Then
            If ValidateTimeCards(0) = 0 Then
                Session("giAllowToUseTC") = False
            End If
            If ValidateTimeCards(1) = 0 Then
                Session("giTEAllowUpdate") = False
            End If
            If ValidateTimeCards(2) = 0 Then
                Session("giTEAllowDelete") = False
            End If
            If ValidateTimeCards(3) = 0 Then
                Session("giTEAllowAddNew") = False
            End If
            ' Without this permission, the employee box is locked to the user's own ID and the
            ' pickers are hidden. fp_Save also enforces this.
            If ValidateTimeCards(4) = 0 Then
                Session("giTERUDNUrTEs") = False
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.BackColor = Drawing.Color.AliceBlue
                lstcmbEmp1.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If
            If ValidateTimeCards(6) = 0 Then
                Session("giAllowToApproveTEs") = False
            End If
            If ValidateTimeCards(7) = 0 Then
                Session("giAllowBN_NB") = False
            End If
            If ValidateTimeCards(9) = 0 Then
                Session("giTEAccesTopEval") = False
            End If
            If ValidateTimeCards(10) = 0 Then
                Session("giTEAllowPrint") = False
            End If
            If ValidateTimeCards(12) = 0 Then
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If
            If ValidateTimeCards(13) = 0 Then
                Session("gi_TEAllowBilledEdit") = False
            End If
            If ValidateTimeCards(14) = 0 Then
                Session("giTEAllowMemo") = False
            End If
            If ValidateTimeCards(15) = 0 Then
                Session("gi_TEShowBill_CostRates") = False
            End If
            If ValidateTimeCards(16) = 0 Then
                Session("gi_TEAllowPostedEdit") = False
            End If
            If ValidateTimeCards(17) = 0 Then
                Session("gi_TEAllowDescriptionEdit") = False
            End If
            If ValidateTimeCards(18) = 0 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If
            ' When slot 18 is 1, the view selector and employee picker are re-enabled after slot 4
            ' may have disabled them. The employee text box stays locked.
            If ValidateTimeCards(18) = 1 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = True
                cmbViewBy.Enabled = True
                lstcmbEmp1.Visible = True
            End If
            If ValidateTimeCards(19) = 0 Then
                Session("gi_TEAllow_OT") = False
            End If
            If ValidateTimeCards(20) = 0 Then
                Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            End If
            If ValidateTimeCards(21) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If

            ' With fewer than 5 paid users, employee control is always skipped. Otherwise slot 22
            ' decides.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(ValidateTimeCards(22))
            End If

        End If

        ' Response.End stops the page after the message, so nothing below runs for a user without
        ' time-card access.
        If Session("giAllowToUseTC") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        '''''Check for Project and Activity Lock'''''
        Dim ValidateProjAct() As Byte
        ReDim ValidateProjAct(4)
        For loopCount = 0 To ValidateProjAct.Length - 1
            ValidateProjAct(loopCount) = "1"
        Next

        ' Setting 31 is parsed the same way into five slots, but only slots 0 and 1 are used.
        securitystring = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True)
        securitystring = securitystring.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Microsoft.VisualBasic.Strings.Left(securitystring, 1) = "|" Then securitystring = Mid(securitystring, 2, securitystring.Length - 2)
        arrayPosition = 0
        For loopCount = 0 To Len(Trim(securitystring)) - 1 Step 2
            Try
                ValidateProjAct(arrayPosition) = "1"
            Catch ex As Exception
            End Try
            Try
                ValidateProjAct(arrayPosition) = securitystring.Substring(loopCount, 1)
            Catch ex As Exception
            End Try
            arrayPosition += 1
        Next
        ' These two flags are only ever set to False here and are never given a True default.
        If ValidateProjAct(0) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If
        If ValidateProjAct(1) = 0 Then
            Session("gi_AllowActivityControl") = False
        End If
    End Sub

End Class
