#Region "Imports"
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports RenneLin.ControlHoursChecker
#End Region


    Partial Public Class TimeExpense_SimpleTE
        Inherits System.Web.UI.Page

#Region "Part 4 of Page Routines"

        Private Sub fp_Refresh()

            Dim MIX As Short
            ' Starting count for autofill rows, read from the same session setting that later caps
            ' the final padding loop.
            Dim li_AutoFillRowCount As Short = CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Short)
            txtBufferState.Value = "0"
            Dim ls_EmpID As String = txtEmpProj.Text
            ' The day, month and year dropdowns are turned into a single date string, which
            ' GetDateFilter uses to pick the week.
            Dim ls_Date As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
            Dim ls_DateFilter As String
            Dim ls_EmpFilter As String
            ls_EmpFilter = ""
            ' GetDateFilter returns the WHERE fragment for the week. ls_EmpFilter starts empty,
            ' and if the call leaves text in it, that text is parsed below as the week's first
            ' date; otherwise the column headers are left unchanged.
            ls_DateFilter = GetDateFilter(ls_EmpID, ls_Date, False, ls_EmpFilter, "")
            ' An unset Color (Color.Empty) clears a Firebrick header colour that a column may have
            ' kept from an earlier week, when it held a weekend day.
            Dim constr As New System.Drawing.Color()
            Dim ldt_FirstDayOfWeek As Date
            Dim ldt_CalDate As Date
            Dim ldt_FindDate As Date
            Dim lex_D As Exception
            ' Any parse or column error is swallowed, so the headers may be left partly updated
            ' while the rest of the refresh still runs.
            Try
                If ls_EmpFilter <> "" Then
                    ldt_FirstDayOfWeek = CType(ls_EmpFilter, Date)
                    ' The day columns are grid columns 4 to 10, and MIX is the offset from the
                    ' first day of the week.
                    For MIX = 0 To 6
                        ldt_FindDate = DateAdd(DateInterval.Day, MIX, ldt_FirstDayOfWeek)
                        ' The header shows the short day name over the day of the month, e.g.
                        ' "Mon<BR>7".
                        Me.gridTESimple.Columns(MIX + 4).HeaderText = Format(ldt_FindDate, "ddd") & "<BR>" & DateAdd(DateInterval.Day, MIX, ldt_FirstDayOfWeek).Day
                        If ldt_FindDate.DayOfWeek = DayOfWeek.Saturday Or ldt_FindDate.DayOfWeek = DayOfWeek.Sunday Then
                            Me.gridTESimple.Columns(MIX + 4).HeaderStyle.ForeColor = Drawing.Color.Firebrick
                            ' The grid positions of the weekend columns are written to ViewState
                            ' only when the ShowWeekends session flag is off.
                            If CBool(Session("ShowWeekends")) = False Then
                                If ldt_FindDate.DayOfWeek = DayOfWeek.Saturday Then
                                    Me.ViewState("tempSaturday") = MIX + 4
                                Else
                                    Me.ViewState("tempSunday") = MIX + 4
                                End If
                            End If
                        Else
                            Me.gridTESimple.Columns(MIX + 4).HeaderStyle.ForeColor = constr
                        End If
                    Next
                End If
            Catch lex_D
            End Try

            Dim ls_Sql As String = ""


            ' GrpFld joins ProjectID, ActivityID and TEDescription. Ordering by it and then by
            ' date keeps each combination's entries together in date order, which the folding loop
            ' below depends on.
            ls_Sql = "SELECT ProjectID + ActivityID + TEDescription AS GrpFld, TimeEntry.TEDate, "
            ls_Sql &= "TimeEntry.ProjectID, TimeEntry.ProjectName, TimeEntry.ActivityID, TimeEntry.TEDescription, "
            ls_Sql &= "TimeEntry.TEID, TimeEntry.aHours, TimeEntry.TEBill, TimeEntry.TEBillStatus, TimeEntry.TEPosted, "
            ls_Sql &= "TimeEntry.TEMemo, TimeEntry.TEOT,TimeEntry.TEXtraWork "
            ls_Sql &= "FROM TimeEntry "
            ls_Sql = ls_Sql & "WHERE " & ls_DateFilter & " "
            ' Single quotes in the employee ID are doubled before it goes into the SQL literal;
            ' the Submitted checkbox adds an approved-but-unposted condition to this query only.
            ls_Sql = ls_Sql & "AND (EmployeeID = '" & txtEmpProj.Text.Replace("'", "''") & "') "

            'x Chk if Submitted Checkbox is checked then filter it
            If chkSubmitted.Checked = True Then ls_Sql = ls_Sql & " AND (ApprovalStatus=1 and TEPosted=0) "
            ls_Sql &= "ORDER BY ProjectID + ActivityID + TEDescription,TimeEntry.TEDate;"

            'x Set Filter for OLE Grid
            Session("TCST_Where") = "WHERE " & ls_DateFilter & " AND (EmployeeID = '" & txtEmpProj.Text.Replace("'", "''") & "') "
            ' TCST_Where, set just above, holds the same week and employee filter without the
            ' Submitted condition, and the totals queries at the end reuse it.
            Session("ItemID") = txtEmpProj.Text

            'Reload Grid with new SELECT statement
            Dim ldt As DataTable = New DataTable
            ldt.BeginLoadData()
            ' The grid is built and bound only when this call returns a table.
            ldt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Sql, 0, 1000, Session("MaximumRecords"), True)
            ldt.EndLoadData()

            ' Placeholder date; it is only compared once a row has been started, because the first
            ' entry always takes the new-row branch while ldr_noddy_eb is Nothing.
            Dim ldt_LastDateEntry As String = "01/01/1920"
            Dim ldt_LastGroupFld As String = ""
            Dim ldt_CurrentGroupFld As String = ""
            Dim ldt_CurrentDateEntry As String = ""
            Dim ldr_noddy_eb As DataRow = Nothing
            Dim DayIndex As String = ""
            ' Hours summed per day slot 0 to 6 across all grid rows, used for the column footers.
            Dim lda_Amounts(6) As Double
            Dim dtTemp As New DataTable

            Dim ldrNewRow As DataRow

            ' dtNew is a page-level table reused across refreshes, so it is emptied here to keep
            ' the previous week's rows out of the new binding.
            If dtNew IsNot Nothing Then
                If dtNew.Rows.Count > 0 Then
                    dtNew.Clear()
                End If
            End If

            Dim IX As Integer

            If ldt IsNot Nothing Then

                ' Folds the sorted entries into grid rows. Consecutive entries with the same
                ' GrpFld and a strictly later date fill more day slots of the current row;
                ' anything else closes that row and opens a new one. E.g. Design entries on Mon
                ' and Tue share one row, but a second Design entry on Tue starts another row.
                For IX = 0 To ldt.Rows.Count - 1
                    ldt_CurrentDateEntry = ldt.Rows(IX)("TEDate") & ""
                    ldt_CurrentGroupFld = ldt.Rows(IX)("GrpFld") & ""

                    If ldr_noddy_eb IsNot Nothing AndAlso Not IsDBNull(ldt.Rows(IX)("GrpFld")) AndAlso ldt_CurrentGroupFld = ldt_LastGroupFld And CDate(ldt_CurrentDateEntry) > CDate(ldt_LastDateEntry) Then

                        'Add to a yet to be confirmed existing row
                        ldr_noddy_eb("RowTotal") = CDec(ldr_noddy_eb("RowTotal")) + ldt.Rows(IX)("aHours")
                        ldt_CalDate = ldt.Rows(IX)("TEDate")
                        ' Day slot = day of week - session FirstDayOfWeek + 1, plus 7 when
                        ' negative. E.g. Wednesday (3) with FirstDayOfWeek 1 gives slot 3; Sunday
                        ' (0) with FirstDayOfWeek 2 gives -1 + 7 = 6.
                        DayIndex = CStr(ldt_CalDate.DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1)
                        If DayIndex < 0 Then
                            DayIndex = DayIndex + 7
                        End If
                        ' Each day slot has its own set of columns for hours, entry ID, billing,
                        ' billing status, posting, memo, overtime and extra work, named by adding
                        ' the slot number to the column name.
                        ldr_noddy_eb("H" & DayIndex) = ldt.Rows(IX)("aHours")
                        ldr_noddy_eb("TEID" & DayIndex) = ldt.Rows(IX)("TEID")
                        ldr_noddy_eb("TEBill" & DayIndex) = ldt.Rows(IX)("TEBill")
                        ldr_noddy_eb("TEBillStatus" & DayIndex) = ldt.Rows(IX)("TEBillStatus")
                        ldr_noddy_eb("TEPosted" & DayIndex) = ldt.Rows(IX)("TEPosted")
                        If Not IsDBNull(ldt.Rows(IX)("TEMemo")) Then
                            ' Memo text is converted from RTF to plain text for the cell; a null
                            ' memo becomes an empty string.
                            ldr_noddy_eb("TEMemo" & DayIndex) = CRTF2Text(ldt.Rows(IX)("TEMemo"))
                        Else
                            ldr_noddy_eb("TEMemo" & DayIndex) = ""
                        End If
                        ldr_noddy_eb("TEOT" & DayIndex) = ldt.Rows(IX)("TEOT")
                        ldr_noddy_eb("TEXtraWork" & DayIndex) = ldt.Rows(IX)("TEXtraWork")
                        ' This entry becomes the reference that the next entry is compared against
                        ' for date and group.
                        ldt_LastDateEntry = ldt.Rows(IX)("TEDate") & ""
                        ldt_LastGroupFld = ldt.Rows(IX)("GrpFld") & ""
                        lda_Amounts(DayIndex) += ldt.Rows(IX)("aHours")

                        ' The row being built is only added when the group changes, so the row
                        ' holding the last entry has to be added here.
                        If IX = ldt.Rows.Count - 1 Then
                            dtNew.Rows.Add(ldr_noddy_eb)
                        End If

                    Else  'The fields have changed so save row and add new row

                        ' Closes the previous combination's row before a new one is started; on
                        ' the first entry there is nothing to close.
                        If Not (ldr_noddy_eb Is Nothing) Then
                            'Add already existing row  
                            dtNew.Rows.Add(ldr_noddy_eb)
                        End If

                        'Create New Row

                        'Add the current row because if it is the last row then add it
                        ldr_noddy_eb = dtNew.NewRow
                        ldt_LastDateEntry = ldt.Rows(IX)("TEDate") & ""
                        ldt_LastGroupFld = ldt.Rows(IX)("GrpFld") & ""
                        ldr_noddy_eb("ProjectID") = ldt.Rows(IX)("ProjectID") & ""
                        ldr_noddy_eb("ProjectName") = ldt.Rows(IX)("ProjectName") & ""
                        ldr_noddy_eb("ActivityID") = ldt.Rows(IX)("ActivityID") & ""
                        ldr_noddy_eb("TEDescription") = ldt.Rows(IX)("TEDescription") & ""
                        ' RowTotal starts with this entry's hours and grows as later days of the
                        ' same combination are folded in.
                        ldr_noddy_eb("RowTotal") = ldt.Rows(IX)("aHours") & ""
                        ldt_CalDate = ldt.Rows(IX)("TEDate")
                        DayIndex = CStr(ldt_CalDate.DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1)
                        If DayIndex < 0 Then
                            DayIndex = DayIndex + 7
                        End If

                        ldr_noddy_eb("H" & DayIndex) = ldt.Rows(IX)("aHours")
                        ldr_noddy_eb("TEID" & DayIndex) = ldt.Rows(IX)("TEID")
                        ldr_noddy_eb("TEBill" & DayIndex) = ldt.Rows(IX)("TEBill")
                        ldr_noddy_eb("TEBillStatus" & DayIndex) = ldt.Rows(IX)("TEBillStatus")
                        ldr_noddy_eb("TEPosted" & DayIndex) = ldt.Rows(IX)("TEPosted")
                        If Not IsDBNull(ldt.Rows(IX)("TEMemo")) Then
                            ldr_noddy_eb("TEMemo" & DayIndex) = CRTF2Text(ldt.Rows(IX)("TEMemo"))
                        Else
                            ldr_noddy_eb("TEMemo" & DayIndex) = ""
                        End If
                        ldr_noddy_eb("TEOT" & DayIndex) = ldt.Rows(IX)("TEOT")
                        ldr_noddy_eb("TEXtraWork" & DayIndex) = ldt.Rows(IX)("TEXtraWork")
                        lda_Amounts(DayIndex) += ldt.Rows(IX)("aHours")

                        If IX = ldt.Rows.Count - 1 Then
                            dtNew.Rows.Add(ldr_noddy_eb)
                        End If
                    End If
                Next

                Dim dweektotal As Double

                For IX = 0 To 6
                    ' Day footers drop trailing zeros, e.g. 7.5 shows "7.5", 8 shows "8", 0 shows
                    ' "0".
                    Me.gridTESimple.Columns(IX + 4).FooterText = Format$(lda_Amounts(IX), "###0.##")
                    dweektotal = dweektotal + lda_Amounts(IX)
                Next

                ' Column 11 holds the week total with two decimals, e.g. 37.5 shows "37.50".
                Me.gridTESimple.Columns(11).FooterText = Format$(dweektotal, "###0.00")

                'FILL OUT THE SCREEN WITH BUFFER LINES
                Dim li_RecordCount As Integer
                ' Inside this block ldt is set, so this is the number of folded rows.
                li_RecordCount = If(ldt Is Nothing, 0, dtNew.Rows.Count)

                ' Extra rows are added only when the grid has fewer rows than the
                ' AUTOFILL_SIMPLE_ROWCOUNT setting.
                If li_RecordCount < CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Integer) Then
                    If li_RecordCount > 0 Then
                        ' With AUTOFILL_SIMPLE_TC on, the query fetches the employee's most
                        ' recently used project/activity/description combinations, newest first.
                        ' Only combinations on Active projects with activities not marked inactive
                        ' are returned, capped at the autofill row count.
                        If Session("AUTOFILL_SIMPLE_TC") = True Then

                            ls_Sql = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                            ls_Sql &= " Max(TimeEntry.ProjectName)  as MaxofProjectName, Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate "
                            ls_Sql &= " FROM (TimeEntry "
                            ls_Sql &= " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                            ls_Sql &= " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                            ls_Sql &= " WHERE TimeEntry.EmployeeID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' "
                            ls_Sql &= " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "
                            ls_Sql &= " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            ls_Sql &= " ORDER BY MAX(TimeEntry.TEDate) DESC;"

                            Session("ItemID") = txtEmpProj.Text
                            ldt.BeginLoadData()
                            ldt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Sql, 0, 1000, Session("MaximumRecords"), True)
                            ldt.EndLoadData()

                            If ldt IsNot Nothing Then
                                If ldt.Rows.Count > 0 Then

                                    For IX = 0 To ldt.Rows.Count - 1

                                        ldr_noddy_eb = dtNew.NewRow
                                        ldr_noddy_eb("ProjectID") = ldt.Rows(IX)("MaxofProjectID") & ""
                                        ldr_noddy_eb("ProjectName") = ldt.Rows(IX)("MaxofProjectName") & ""
                                        ldr_noddy_eb("ActivityID") = ldt.Rows(IX)("MaxofActivityID") & ""
                                        ldr_noddy_eb("TEDescription") = ldt.Rows(IX)("MaxofTEDescription") & ""

                                        ' Combinations whose activity or project ID fails the
                                        ' validity checks are skipped.
                                        If IsActivityIDValid(CType(ldr_noddy_eb("ActivityID"), String)) And _
                                            IsProjectIDValid(CType(ldr_noddy_eb("ProjectID"), String)) Then

                                            ' Skips any combination that already has a row this
                                            ' week, so a suggestion never duplicates a real row;
                                            ' quotes are doubled inside the Select filter.
                                            Dim dr() As DataRow = dtNew.Select("ProjectID = '" & CStr(ldr_noddy_eb("ProjectID")).Replace("'", "''") & "' AND ActivityID = '" & CStr(ldr_noddy_eb("ActivityID")).Replace("'", "''") _
                                                & "' AND TEDescription = '" & gf_CleanString(CType(ldr_noddy_eb("TEDescription"), String)) & "'")

                                            If (dr.Length = 0) Then
                                                dtNew.Rows.Add(ldr_noddy_eb)
                                                li_AutoFillRowCount = li_AutoFillRowCount - ldt.Rows.Count - 1
                                            End If
                                        End If
                                    Next


                                Else
                                    ' When no suggestions come back, blank rows are added. VB
                                    ' evaluates the For bound once, so lowering
                                    ' li_AutoFillRowCount inside the loop does not change how many
                                    ' times it runs.
                                    For IX = li_RecordCount + 1 To li_AutoFillRowCount
                                        ldrNewRow = dtNew.NewRow
                                        dtNew.Rows.Add(ldrNewRow)
                                        li_AutoFillRowCount = li_AutoFillRowCount - 1
                                    Next
                                End If
                            End If
                        Else

                            ' With AUTOFILL_SIMPLE_TC off, blank rows fill up to the setting.
                            For IX = li_RecordCount + 1 To CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Integer)
                                Dim ldr_noddy As DataRow = Nothing
                                ldr_noddy = dtNew.NewRow
                                dtNew.Rows.Add(ldr_noddy)
                            Next IX
                        End If
                    Else
                        'load empty rows
                        If Session("AUTOFILL_SIMPLE_TC") = True Then
                            'Add the last projectID, ActivityID, TEDescription from the last record in the TimeEntry table

                            ls_Sql = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription) AS GrpFld, Max(TimeEntry.ProjectID) as MaxofProjectID, "
                            ' No entries exist this week, so each recent combination that passes
                            ' the checks is added without a duplicate check, with empty hours.
                            ls_Sql &= " Max(TimeEntry.ProjectName) as MaxofProjectName, Max(TimeEntry.ActivityID)  as MaxofActivityID , Max(TimeEntry.TEDescription) as MaxofTEDescription , MAX(TimeEntry.TEDate) AS MaxOfTEDate"
                            ls_Sql &= " FROM (TimeEntry "
                            ls_Sql &= " INNER JOIN Activity ON TimeEntry.ActivityID = Activity.ActivityID) "
                            ls_Sql &= " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID "
                            ls_Sql &= " WHERE TimeEntry.EmployeeID = '" & txtEmpProj.Text.Trim.Replace("'", "''") & "' "
                            ls_Sql &= " AND (Activity.IsInActive IS NULL OR Activity.IsInActive = 0) AND (Project.ProjectStatus = 'Active') "
                            ls_Sql &= " GROUP BY TimeEntry.ProjectID + TimeEntry.ActivityID + TimeEntry.TEDescription "
                            ls_Sql &= " ORDER BY MAX(TimeEntry.TEDate) DESC;"

                            Session("ItemID") = txtEmpProj.Text
                            dtTemp.BeginLoadData()
                            dtTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Sql, 0, 1000, Session("MaximumRecords"), True)
                            dtTemp.EndLoadData()

                            ' Only combinations whose activity and project both pass the validity
                            ' checks become rows.
                            For IX = 0 To dtTemp.Rows.Count - 1

                                If IsActivityIDValid(CType(dtTemp.Rows(IX)("MaxofActivityID"), String)) And _
                                    IsProjectIDValid(CType(dtTemp.Rows(IX)("MaxofProjectID"), String)) Then

                                    ldr_noddy_eb = dtNew.NewRow
                                    ldr_noddy_eb("ProjectID") = dtTemp.Rows(IX)("MaxofProjectID") & ""
                                    ldr_noddy_eb("ProjectName") = dtTemp.Rows(IX)("MaxofProjectName") & ""
                                    ldr_noddy_eb("ActivityID") = dtTemp.Rows(IX)("MaxofActivityID") & ""
                                    ldr_noddy_eb("TEDescription") = dtTemp.Rows(IX)("MaxofTEDescription") & ""
                                    dtNew.Rows.Add(ldr_noddy_eb)
                                End If
                            Next
                        End If
                    End If

                End If

                ' Final padding to the setting. E.g. a setting of 10 with 7 rows runs IX 8 to 10
                ' and adds 3 blank rows; at or above 10 nothing is added. This also tops up when
                ' the suggestions came up short.
                For IX = dtNew.Rows.Count + 1 To CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Integer)
                    Dim ldr_noddy As DataRow = Nothing
                    ldr_noddy = dtNew.NewRow
                    dtNew.Rows.Add(ldr_noddy)
                Next
                Me.gridTESimple.DataSource = dtNew
                Me.gridTESimple.DataBind()
            End If
            ldt = Nothing

            fp_SaveDisplaySettings()

            ' These comma-separated GUID lists gather IDs across saves (saveTimeEntry appends
            ' inserted ones), so a refresh starts them empty.
            fs_InsertedGUIDArray = ""
            fs_deletedGUIDArray = ""
            fs_notdeletedGUIDArray = ""
            fs_updatedGUIDArray = ""
            fs_notupdatedGUIDArray = ""

            ' The totals labels appear only when neither the system setting nor the user setting
            ' hides them.
            If Session("DoNotShowTotalsSys") = False And Session("DoNotShowTotalsUser") = False Then

                ' TOTAL NUMBER OF HOURS IN FILTER
                Dim ls_Result As String

                ' Sums hours over the grid's week and employee filter plus gs_EmpFilter; an empty
                ' result (no rows) is treated as 0.
                ls_Result = gf_ExecuteQueryScalar("SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
                If ls_Result = "" Then ls_Result = "0"

                lblTotHrs.Visible = True
                lblTotHrs.Text = "Total Hours = " & FormatNumber(ls_Result, Session("No_Decimals"))

                ' BILLABLE PERCENTAGE IN FILTER
                ls_Sql = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & " "
                ' TEBill -1 marks billable hours and 0 non-billable, the same values that
                ' saveTimeEntry stores.
                ls_Sql &= "AND (TEBill = -1);"
                Dim ls_BillableHours As String
                ls_BillableHours = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))
                If ls_BillableHours = "" Then ls_BillableHours = "0"

                lblTotHrs.Visible = True
                lblBillablePercentage.Visible = True
                lblBillableHours.Visible = True
                lblNonBillableHours.Visible = True

                ' A zero total skips the division. Otherwise e.g. 30 billable of 40 total gives
                ' 75%.
                If ls_Result = "0" Then
                    lblBillablePercentage.Text = "Billable Percentage = 0%"
                    lblBillableHours.Text = "Billable Hours = 0"
                Else
                    lblBillablePercentage.Text = "Billable Percentage= " & FormatNumber(100 * CType(ls_BillableHours, Double) / CType(ls_Result, Double), Session("No_Decimals")) & "%"
                    lblBillableHours.Text = "Billable Hours = " & ls_BillableHours
                End If

                ' NON BILLABLE NUMBER OF HOURS IN FILTER
                ls_Sql = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCST_Where") & Session("gs_EmpFilter") & " "
                ls_Sql &= "AND (TEBill = 0);"
                ls_BillableHours = gf_ExecuteQueryScalar(ls_Sql, Session("cnGlobal"))

                ' A sum that is empty or "0" shows as 0.
                If ls_BillableHours = "0" Or ls_BillableHours = "" Then
                    lblNonBillableHours.Text = "Non Billable Hours = 0"
                Else
                    lblNonBillableHours.Text = "Non Billable Hours = " & ls_BillableHours
                End If
            Else
                lblTotHrs.Visible = False
                lblBillablePercentage.Visible = False
                lblBillableHours.Visible = False
                lblNonBillableHours.Visible = False
            End If

            ' "return false" keeps the link and the button from posting the page back after
            ' opening the attachment window.
            lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
            cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")

        End Sub
#End Region

    End Class

