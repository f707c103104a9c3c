' Saves one week of expense-log entries from the simple grid and can then move the page to the
' next week. Each grid row is one project and expense pair with seven day cells. fp_Save compares
' each cell's text boxes with the values held in dtNew, then deletes, inserts or updates through
' fp_Delete, saveExpenseLog or updateExpenseLog. It first checks the date limits in
' ff_AdjustDateBeyondSystemSettings and the permission flags in Session.
' fp_GetExpenseLogUserSecurity writes those Session flags, so it has to run before fp_Save reads
' them. The Save button calls fp_Save directly; the Next button may call it before fp_NextWeek
' moves the date selectors forward seven days.
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns False when the date falls outside the session window: more than DATE_ENT_OLDER_EXP
    ''' days in the past, or more than DATE_ENT_GREATER_EXP days in the future. It returns True
    ''' without checking when giELAdjustDateBeyondSystemSettings is true. fp_Save uses the result to
    ''' skip single day cells.
    ''' </summary>
    Private Function ff_AdjustDateBeyondSystemSettings(ByVal pELEntrydate As String) As Boolean
        Dim fsErrorMessage As String = ""

        Dim fiDatePart As DateInterval = DateInterval.Day
        Dim fdtmEntryDate As DateTime = CDate(pELEntrydate)

        Dim fdtmNow As DateTime = Now
        ' Counts whole days from the entry date to today's date, with the time cut off by
        ' ToShortDateString. A positive count means the date is in the past: an entry three days
        ' ago gives 3, and tomorrow gives -1.
        Dim NumDaysSinceEntry As Integer = DateDiff(fiDatePart, fdtmEntryDate, CDate(fdtmNow.ToShortDateString))

        Dim fiNumDaysOLDER_EXP As Integer
        Dim fiNumDaysGREATER_EXP As Integer

        'CHECK ONLY IF Gloabl Setting is NOT set to Adjust   if Gloabl Setting is set to Adjust then skip this validation
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            ' The limits come from Session and are converted to Integer. A missing value becomes
            ' 0, and then only today's date passes.
            fiNumDaysOLDER_EXP = Session("DATE_ENT_OLDER_EXP")
            fiNumDaysGREATER_EXP = Session("DATE_ENT_GREATER_EXP")

            Select Case NumDaysSinceEntry
                Case 0  '---- Ok 
                ' Past dates pass up to and including the limit. With DATE_ENT_OLDER_EXP set to
                ' 30, an entry 30 days old passes and one 31 days old fails.
                Case Is > 0
                    If NumDaysSinceEntry <= fiNumDaysOLDER_EXP Then
                        '---- Ok 
                    Else
                        Dim ls_OlderMessage As String = "Your security settings restrict you from recording a expense entry \n"
                        ls_OlderMessage += "that is more than " & fiNumDaysOLDER_EXP & " days old."
                        fsErrorMessage = ls_OlderMessage
                        Return False
                    End If
                Case Is < 0
                    ' A future date is negated so it can be compared as a positive distance. An
                    ' entry five days ahead gives -5, 0 - (-5) = 5, and 5 is compared with
                    ' DATE_ENT_GREATER_EXP.
                    If 0 - NumDaysSinceEntry <= fiNumDaysGREATER_EXP Then
                        '---- Ok 
                    Else
                        Dim ls_GreaterMessage As String = "Your security settings restrict you from recording a expense entry \n"
                        ls_GreaterMessage += "that is more than " & fiNumDaysGREATER_EXP & " days in advance."
                        fsErrorMessage = ls_GreaterMessage
                        Return False
                    End If
            End Select
        End If

        Return True
    End Function

    ''' <summary>
    ''' Walks every dtNew row and each of its seven day cells, and acts only on cells whose grid
    ''' values differ from the dtNew originals. ls_TagStatus and tagging collect failures across the
    ''' whole loop. Logging and fp_Refresh run only if nothing was marked failed.
    ''' </summary>
    Private Sub fp_Save()
        Dim tagging As Boolean = False

        Dim ls_defualtlabel As String = "Employee"

        If Session("gs_Employee_CusLabels_0") IsNot Nothing Then
            ls_defualtlabel = Session("gs_Employee_CusLabels_0")
        End If

        ' An employee or project must be chosen before anything is saved. The alert uses the
        ' custom label from Session when one exists, otherwise "Employee". This early exit also
        ' skips the txtBufferState reset at the end.
        If Me.txtEmpProj.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>alert('Please select " & ls_defualtlabel & " ID from the list.');</script>")
            Exit Sub
        End If

        Dim ls_ProjectID As String = ""
        Dim ls_UDCode As String = ""

        Dim ls_TagStatus As String = "success"
        ' Moves the selected date back to the first day of its week, using VB Weekday numbering
        ' where Sunday is 1. With FirstDayOfWeek 2 and a Wednesday (4), the offset is -(4-2) = -2,
        ' which gives Monday. With a Sunday (1), the offset is +1, which is positive, so 7 days
        ' are taken off and the result is the previous Monday.
        Dim ldtmDiffDate As DateTime = gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        If Weekday(ldtmDiffDate) <> CInt(Session("FirstDayOfWeek")) Then
            Dim lsintNowtoFirstDayWeek As Int16 = -1 * (Weekday(ldtmDiffDate) - CInt(Session("FirstDayOfWeek")))
            Dim lDate As DateTime = DateAdd(DateInterval.Day, lsintNowtoFirstDayWeek, ldtmDiffDate)
            If lsintNowtoFirstDayWeek > 0 Then
                lDate = DateAdd(DateInterval.Day, -7, lDate)
            End If
            ldtmDiffDate = lDate
        End If

        ' These GUID tracking strings are cleared at the start of every save, so they only reflect
        ' this pass.
        Me.fs_InsertedGUIDArray = ""
        Me.fs_deletedGUIDArray = ""
        Me.fs_notdeletedGUIDArray = ""
        Me.fs_updatedGUIDArray = ""
        Me.fs_notupdatedGUIDArray = ""

        Dim liRow As Integer
        ' Grid rows are looked up by the same index as dtNew rows, so the two must hold the same
        ' rows in the same order.
        For liRow = 0 To Me.dtNew.Rows.Count - 1
            ls_ProjectID = CType(Me.gridELSimple.Rows(liRow).FindControl("txtProjectID"), TextBox).Text
            Dim ls_ExpID As String = CType(Me.gridELSimple.Rows(liRow).FindControl("txtExpID"), TextBox).Text
            Dim ls_ELDescription As String = CType(Me.gridELSimple.Rows(liRow).FindControl("txtELDescription"), TextBox).Text

            ' A row with a project and an expense but no description gets the description from the
            ' Expense table. Single quotes in ExpID are doubled so the value fits inside the SQL
            ' literal.
            If ls_ProjectID <> "" And ls_ExpID <> "" And ls_ELDescription = "" Then
                ls_ELDescription = gf_ExecuteQueryScalar("SELECT ExpDescription FROM Expense WHERE ExpID = '" + ls_ExpID.Replace("'", "''") + "';", Session("cnGlobal"))
            End If
            'CHECK IF VALUE in DTNEW has been changed in txtxxx
            'if value has not been changed (means value = value in dtnew same as original)    don't save

            'get original data into string variable
            ls_UDCode = dtNew.Rows(liRow).Item("ProjectID") & ""
            ' Appending "" turns DBNull originals into empty strings, so they compare correctly
            ' with the text box text.
            Dim ls_original_ExpID As String = dtNew.Rows(liRow).Item("ExpID") & ""
            Dim ls_original_ELDescription As String = dtNew.Rows(liRow).Item("ELDescription") & ""


            ' Day cell i uses the controls and columns H<i> (units), A<i> (amount), ELID<i>,
            ' ELMemo<i>, hdnELMoreOptions<i> and ELMoreOptions<i>. Its date is the week start plus
            ' i days.
            For i As Integer = 0 To 6
                Dim ls_new_Unit As String = ""
                Dim ls_original_Unit As String = ""
                Dim ls_new_Amount As String = ""
                Dim ls_original_Amount As String = ""
                Dim ls_original_memo As String = ""
                Dim ls_new_memo As String = ""
                Dim ls_original_ELID As String = ""
                Dim ls_new_HiddenELMoreOptions As String = ""
                Dim lb_ELMoreOptionsChanged As Boolean = False
                Dim tagging_ReasonMessage As String = ""


                ls_new_Unit = CType(Me.gridELSimple.Rows(liRow).FindControl("H" & i), TextBox).Text
                ls_original_Unit = dtNew.Rows(liRow).Item("H" & i) & ""

                ls_new_Amount = CType(Me.gridELSimple.Rows(liRow).FindControl("A" & i), TextBox).Text
                ls_original_Amount = dtNew.Rows(liRow).Item("A" & i) & ""


                ls_original_ELID = dtNew.Rows(liRow).Item("ELID" & i) & ""
                Dim ldtmExpdate As DateTime = ldtmDiffDate.AddDays(i)

                'GLOBAL SETTING RESTRICTIONS CHECK
                'DATE-OUTER-LIMITS

                If Not ff_AdjustDateBeyondSystemSettings(ldtmExpdate) Then
                    ' A day outside the date window skips only that cell; the other days and rows
                    ' are still processed.
                    tagging_ReasonMessage = "Some of your expense record(s) cannot be saved because \n"
                    tagging_ReasonMessage += "your security settings restrict you from saving an expense record(s) \n"
                    tagging_ReasonMessage += "whose entry date falls before and after the specified date range as set in Global Settings."

                    ' RegisterClientScriptBlock ignores a second block with the same type and key.
                    ' So among all the "Alert Message" registrations in this request, only the
                    ' first one reaches the page.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> window.status='" & tagging_ReasonMessage & "' </script>")

                    Continue For
                End If

                ls_original_memo = dtNew.Rows(liRow).Item("ELMemo" & i) & ""
                ls_new_memo = CType(Me.gridELSimple.Rows(liRow).FindControl("ELMemo" & i), TextBox).Text & ""

                ls_new_HiddenELMoreOptions = CType(Me.gridELSimple.Rows(liRow).FindControl("hdnELMoreOptions" & i), HiddenField).Value

                ' Any change to the hidden more-options value counts as an edit even when units,
                ' amount and memo are unchanged.
                If dtNew.Rows(liRow).Item("ELMoreOptions" & i).ToString() <> ls_new_HiddenELMoreOptions Then
                    lb_ELMoreOptionsChanged = True
                End If

                'for Tagging  - check if value of memo changed from original to new
                Dim AllowSave_Memo As Boolean

                ' AllowSave_Memo is True only when the memo changed and giELAllowMemo is set. It
                ' is passed to the update call only; inserts receive the memo directly.
                If ls_new_memo <> ls_original_memo Then
                    If Session("giELAllowMemo") Then
                        AllowSave_Memo = True
                    Else
                        AllowSave_Memo = False
                    End If

                Else    'memo not changed
                    AllowSave_Memo = False
                End If


                'Update only if some changes done in data   
                If ls_ProjectID <> "" And ls_ExpID <> "" And ls_ELDescription <> "" AndAlso (ls_new_Amount <> ls_original_Amount Or ls_new_Unit <> ls_original_Unit Or ls_UDCode <> ls_ProjectID Or ls_original_ExpID <> ls_ExpID Or ls_original_ELDescription <> ls_ELDescription Or (ls_new_memo <> ls_original_memo Or lb_ELMoreOptionsChanged)) Then
                    '*********************************************

                    '1   : UNITS > Without Deletion
                    If optUnits.Checked AndAlso (ls_new_Unit = "" And ls_original_ELID <> "") Then
                        ' In units mode, clearing the units of an already saved cell deletes that
                        ' record. The next branch does the same for the amount in amount mode.
                        Me.fp_Delete(ls_original_ELID)

                        '2 : AMOUNT > Without Deletion
                    ElseIf optAmount.Checked AndAlso (ls_new_Amount = "" And ls_original_ELID <> "") Then
                        Me.fp_Delete(ls_original_ELID)

                    Else
                        ' Inserts happen only for cells with no ELID, meaning they were never
                        ' saved, and with either units or amount entered.
                        If (ls_new_Unit <> "" Or ls_new_Amount <> "") And ls_original_ELID = "" Then
                            '3 : UNITS or AMOUNT > with insertion - whether it is amount mode or Unit mode calculate either amount or unit gets zero
                            '*********************************************
                            If ls_new_Amount = "" Then
                                'Check only for Expense.ExpCost - forget the SystemGlobalSetting Expense Cost based on Employee and Expense
                                ' value Against Operation and Billing Rate
                                Dim ls_expCost3 As String
                                ' When only units were entered, the amount is taken from
                                ' Expense.ExpCost, and an empty cost becomes 0.
                                ls_expCost3 = gf_ExecuteQueryScalar("SELECT ExpCost FROM Expense WHERE ExpID='" & ls_ExpID.Replace("'", "''") & "'", Session("cnGlobal"))
                                ls_new_Amount = IIf(ls_expCost3.Trim = "", 0, ls_expCost3)

                                'If unit mode and no amount and no cost found for this expense then HighLight that item with yellow color
                                If ls_expCost3 = "" OrElse ls_expCost3 <= 0 Then
                                    tagging = True
                                    CType(Me.gridELSimple.Rows(liRow).FindControl("H" & i), TextBox).BackColor = Drawing.Color.Yellow
                                    CType(Me.gridELSimple.Rows(liRow).FindControl("A" & i), TextBox).BackColor = Drawing.Color.Yellow

                                    Continue For
                                End If
                            End If


                            ' Inserts require giELAllowAddNew; without it only a status message is
                            ' registered.
                            If Session("giELAllowAddNew") = True Then
                                Dim SaveStatus As Boolean = Me.saveExpenseLog(ldtmExpdate, ls_new_Unit, ls_new_Amount, ls_ExpID, txtEmpProj.Text(), ls_ProjectID, ls_ELDescription, tagging_ReasonMessage, ls_new_memo, ls_new_HiddenELMoreOptions)


                                If SaveStatus = True Then
                                Else


                                    ' ls_TagStatus becomes "failed" only if tagging_ReasonMessage
                                    ' is non-empty after the call.
                                    If tagging_ReasonMessage <> "" Then
                                        ls_TagStatus = "failed"

                                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & tagging_ReasonMessage & "' </script>")
                                    End If

                                End If
                            Else
                                'msg for not having proper permismsion to add new entry
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & "Your security settings do not allow to add new expense entries." & "' </script>")
                            End If



                        End If

                        '4: UPDATING EXISTING RECORD IF DATA CHANGED AND - ls_original_ELID <> ""  neans changes shd be done only on SAVED entries
                        '*********************************************
                        If (ls_new_Unit <> "" Or ls_new_Amount <> "") And ls_original_ELID <> "" Then
                            ' Updates apply only to cells that already have an ELID, and only when
                            ' giELAllowUpdate is set.
                            If Session("giELAllowUpdate") = True Then
                                Try
                                    ' if this record is added by copy functionality and now this record is UNIT MODE then convert time to new amount and rate
                                    If optAmount.Checked Then
                                        If ls_new_Unit = "" Then
                                            ls_new_Unit = "1"
                                        End If
                                        ls_new_Unit = CDec(ls_new_Amount) / (CDec(ls_original_Amount) / CDec(ls_original_Unit))
                                        ls_new_Amount = CDec(ls_original_Amount) / CDec(ls_original_Unit)
                                    Else
                                        If ls_original_Amount <> "" Then
                                            ls_new_Amount = CDec(ls_original_Amount) / CDec(ls_original_Unit)
                                        End If
                                    End If
                                Catch ex As Exception

                                End Try

                                ' The cell's ELID picks the record to update; the date is
                                ' recalculated from the week start.
                                Dim UpdatedStatus As Boolean = updateExpenseLog(ldtmExpdate, ls_new_Unit, ls_new_Amount, ls_ExpID, txtEmpProj.Text(), ls_ProjectID, ls_ELDescription, ls_original_ELID, tagging_ReasonMessage, AllowSave_Memo, ls_new_memo, ls_new_HiddenELMoreOptions)
                                If UpdatedStatus = True Then
                                Else

                                    'UPDATE FAILED because of INVALID DATE -- while updating check the date is valid date 
                                    If tagging_ReasonMessage <> "" Then
                                        ls_TagStatus = "failed"
                                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & tagging_ReasonMessage & "' </script>")
                                    End If

                                End If
                            Else
                                'msg for not having proper permismsion to update existing entry
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & "Your security settings do not allow to update existing expense entries." & "' </script>")
                            End If
                        End If
                    End If

                    '*********************************************
                End If

            Next i
        Next liRow

        ' This runs once after the loop. It reports every yellow zero-cost cell together and marks
        ' the save as failed.
        If tagging = True Then
            ls_TagStatus = "failed"
            Dim tagging_ReasonMessage As String = ""
            tagging_ReasonMessage = "The highlighted item(s) in yellow color have associated costs equal to zero in Expense Code. \n"
            tagging_ReasonMessage += "Please enter the appropriate costs by switching to amount mode."
            Alert.Show(tagging_ReasonMessage)

            tagging = False

        End If



        ' The event log write and fp_Refresh happen only when no cell set ls_TagStatus to
        ' "failed".
        If ls_TagStatus = "success" Then
            ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense Log", "New", Me.txtEmpProj.Text.Trim)
            fp_Refresh()
        End If

        ' txtBufferState is set back to "0" on every path that reaches here, including failed
        ' saves.
        Me.txtBufferState.Value = "0"


    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
    End Sub

    ''' <summary>
    ''' On browsers other than IE, fp_Save runs whenever the postback argument is "Save". On IE, the
    ''' SEL_IEDoublePostBackProblem flag alternates: the first "Save" postback only refreshes and
    ''' sets the flag, and the next one saves and clears it. In every case the page then moves to
    ''' the next week.
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdNext.Click
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request.Item(postEventArgumentID) = "Save" Then
                Me.fp_Save()
            End If

        Else
            If Request.Item(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                Session("SEL_IEDoublePostBackProblem") = False
                Me.fp_Save()
            ElseIf Request.Item(postEventArgumentID) = "Save" Then
                Me.fp_Refresh()
                Session("SEL_IEDoublePostBackProblem") = True
            End If
        End If
        Me.fp_NextWeek()
    End Sub


    ''' <summary>
    ''' Adds seven days to the selected date and writes day, month and year back into the dropdowns,
    ''' then refreshes. For example, 28 December becomes 4 January, and the year selector changes
    ''' too. Each new value must exist in its dropdown.
    ''' </summary>
    Private Sub fp_NextWeek()
        Dim ldtmDiffDate As String = gf_ConvertDateToString(Me.ddDay.SelectedValue, Me.ddMonth.SelectedValue, Me.ddYear.SelectedValue)
        Dim NextWeekDate As DateTime = DateAdd(DateInterval.Day, 7, DateValue(ldtmDiffDate))
        Me.ddDay.SelectedValue = Day(NextWeekDate)
        Me.ddMonth.SelectedValue = Month(NextWeekDate)
        Me.ddYear.SelectedValue = Year(NextWeekDate)

        Me.fp_Refresh()
    End Sub

    ''' <summary>
    ''' Sets every expense-log permission flag in Session to its default, then narrows the flags
    ''' from the user's security string. Users other than SUPERVISOR get the narrowing; it only
    ''' takes effect when gb_SecurityOn is set. Users with no access are stopped here with a
    ''' message.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
        ' Holds 28 entries, indexes 0 to 27, one for each permission position.
        Dim UserMask(27) As Byte
        Session("giAllowToUseEL") = True
        Session("giELAllowUpdate") = True
        Session("giELAllowDelete") = True
        Session("giELReadAllEmpData") = True
        Session("giELAccesTopEval") = True
        Session("giELAllowPrint") = True
        Session("giELAccesBillCol") = True
        Session("giELAllowRemb") = True
        Session("giELAllowMarkPaid") = True
        Session("giELAllowPost") = True
        Session("giELAllowMemo") = True
        Session("gi_ELAllowBilledEdit") = True
        Session("gi_ELAllowPostedEdit") = True
        Session("giELAllowAddNew") = True
        Session("giELAllowAdjustDate") = False
        Session("giELPostWhenEmpIsMgr") = False
        Session("gi_ELAllowDescriptionEdit") = True
        Session("gi_ELAllow_RUD_EmpMNGR") = True
        Session("giELAdjustDateBeyondSystemSettings") = True
        Session("gi_ELShowMarkup") = True
        Session("gi_ELShowChargeAmount") = True
        Session("gi_ELShowCostAmount") = True
        Session("gi_ELShowCost") = True

        Session("gi_ELShowSubmitoptionswhensubmitingExpense") = True
        Session("giEL_SkipEmployeeControl") = True

        ' The comparison ignores case through ToUpper. SUPERVISOR keeps every default set above.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Function

        Dim Idx As Short
        Dim MaskIdx As Short
        ' Every position starts as 1, so positions the security string does not supply count as
        ' allowed.
        For Idx = 0 To UserMask.Length - 1
            UserMask(Idx) = "1"
        Next Idx

        Dim Security_String As String = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)
        ' Empty fields between pipes are filled with 1. One Replace pass skips overlapping
        ' matches, so it is repeated: "|||" becomes "|1||" after one pass and "|1|1|" after two.
        Security_String = Security_String.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")    'Case Gadget was not licensed to user 
        ' Reads every second character, which expects one-character values with single separators.
        ' "1|0|1" gives mask 1, 0, 1. Positions past 27 throw and are ignored.
        For Idx = 0 To Len(Trim(Security_String)) - 1 Step 2
            Try
                UserMask(MaskIdx) = "1"
            Catch ex As Exception
            End Try
            Try
                ' A character that cannot convert to Byte throws and is caught, so that position
                ' keeps its 1.
                UserMask(MaskIdx) = Security_String.Substring(Idx, 1)
            Catch ex As Exception
            End Try
            MaskIdx += 1
        Next

        'Retrieving User Permissions for Expense Log
        If Session("gb_SecurityOn") = True Then

            ' Most positions can only clear a flag, never set one. Positions 8, 11, 21 and 23 are
            ' not read here.
            If UserMask(0) = 0 Then Session("giAllowToUseEL") = False
            If UserMask(1) = 0 Then Session("giELAllowUpdate") = False
            If UserMask(2) = 0 Then Session("giELAllowDelete") = False
            If UserMask(3) = 0 Then Session("giELAllowAddNew") = False
            ' Position 4 set to 0 locks the employee field to the user's own ID and hides the
            ' employee picker and filters.
            If UserMask(4) = 0 Then
                Session("giELReadAllEmpData") = False
                txtEmpProj.Text = Session("gs_UserID")
                txtEmpProj.Enabled = False
                txtEmpProj.BackColor = Drawing.Color.AliceBlue

                lstcmbEmp1.Visible = False
                LnkEmpProjFilters.Visible = False
                cmbViewBy.Enabled = False
            End If

            If UserMask(5) = 0 Then Session("giELPostWhenEmpIsMgr") = False
            If UserMask(6) = 0 Then Session("giELAllowPost") = False

            If UserMask(7) = 0 Then Session("giELAccesBillCol") = False
            If UserMask(9) = 0 Then Session("giELAllowRemb") = False
            If UserMask(10) = 0 Then Session("giELAllowMarkPaid") = False
            If UserMask(12) = 0 Then Session("giELAccesTopEval") = False

            ' Position 13 sets giELAllowAdjustDate in both directions. When it is 0,
            ' giELAdjustDateBeyondSystemSettings is also cleared, which turns on the date window
            ' check in ff_AdjustDateBeyondSystemSettings.
            If UserMask(13) = 0 Then Session("giELAllowAdjustDate") = False Else Session("giELAllowAdjustDate") = True
            If UserMask(14) = 0 Then Session("gi_ELAllowBilledEdit") = False
            If UserMask(15) = 0 Then Session("gi_ELAllowPostedEdit") = False

            If UserMask(16) = 0 Then Session("giELAllowMemo") = False
            If UserMask(17) = 0 Then Session("giELAllowPrint") = False

            If UserMask(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = False
            If UserMask(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = False
            ' This runs after the position 4 block. So position 19 set to 1 shows the employee
            ' list again and re-enables view-by, even for users that block locked to themselves.
            If UserMask(19) = 1 Then
                Session("gi_ELAllow_RUD_EmpMNGR") = True
                cmbViewBy.Enabled = True
                lstcmbEmp1.Visible = True
            End If
            If UserMask(20) = 0 Then Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False

            ' Positions 24 to 27 set their show flags both ways, replacing the True defaults.
            If UserMask(24) = 1 Then Session("gi_ELShowMarkup") = True Else Session("gi_ELShowMarkup") = False
            If UserMask(25) = 1 Then Session("gi_ELShowChargeAmount") = True Else Session("gi_ELShowChargeAmount") = False
            If UserMask(26) = 1 Then Session("gi_ELShowCostAmount") = True Else Session("gi_ELShowCostAmount") = False
            If UserMask(27) = 1 Then Session("gi_ELShowCost") = True Else Session("gi_ELShowCost") = False
            If UserMask(13) = 0 Then Session("giELAdjustDateBeyondSystemSettings") = False


            ' With fewer than 5 paid users, employee control is always skipped. Otherwise position
            ' 22 decides it, and any nonzero byte means True.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giEL_SkipEmployeeControl") = True
            Else
                Session("giEL_SkipEmployeeControl") = CType(UserMask(22), Boolean)
            End If

            ' Users without expense-log access get a message, and the response ends before the
            ' page renders.
            If Session("giAllowToUseEL") = False Then
                Response.Write("<center><font face=Arial><b>You do not have proper permissions to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()
            End If
        End If
    End Function

End Class
