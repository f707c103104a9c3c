' Deletes and submits expense log entries on the simple expense sheet, and saves and restores the
' sheet's display settings. fp_Delete checks permission, the closing date and any vendor bill link
' before deleting one entry, then appends an "ID,message" pair to the deleted or the not-deleted
' accumulator string. Both submit handlers can save first and then call fp_SubmitAll, which
' gathers ELIDs from dtNew into session and either redirects to SubmitForm.aspx or sets approval
' status and approver on the matching ExpenseLog rows itself. fp_SaveDisplaySettings and
' fp_GetLastUserInfo share one " .| " delimited per-user setting, so both must keep the same field
' order. Changing the employee or project text rebuilds the session lookup tables through
' obj_GetDataTable.
Imports RenneLin

Partial Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Delete Item - fp_Delete()"
    ''' <summary>
    ''' Handles one entry per call and reports through the accumulator strings, not a return value.
    ''' Each exit adds exactly one "ID,message" pair to the deleted or not-deleted list, and pairs
    ''' are joined with commas, so a list holds 2N comma-separated parts for N entries.
    ''' </summary>
    Private Sub fp_Delete(ByVal pELID As String)
        Dim fs_ELDate As String
        Dim ls_SQL As String
        Dim ls_msg As String
        ' Doubles single quotes and strips braces, so the bare ID can be wrapped in fresh braces
        ' by either provider syntax below.
        Dim ls_ELID As String = Replace(Replace(Replace(pELID, "'", "''"), "{", ""), "}", "")

        'Can we delete it ?
        If Session("giELAllowDelete") = True Then
            ls_SQL = ""
            'Generate SQL Statement
            ls_SQL = "SELECT ELDate FROM ExpenseLog WHERE "
            ' The SQL provider takes the GUID as a quoted braced string, and every other provider
            ' takes a {guid {...}} literal.
            If Session("gs_DataProvider") = "SQL" Then
                ls_SQL = ls_SQL & "ELID = '{" & ls_ELID & "}';"
            Else
                ls_SQL = ls_SQL & "ELID = {guid {" & ls_ELID & "}};"
            End If
            fs_ELDate = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            ' A missing date becomes 01/01/1900, so whenever a closing date is set, an entry whose
            ' date can't be read is treated as falling before it and is kept.
            If fs_ELDate = "" Then fs_ELDate = "01/01/1900"
            'Check Closing Date
            If Session("gs_ClosingDate").ToString.Trim <> "" Then
                ' The comparison includes the boundary. An entry dated on the closing date itself,
                ' e.g. both 12/31, can't be deleted.
                If CDate(fs_ELDate) <= CDate(Session("gs_ClosingDate")) Then
                    '|| Cannot delete the entry, as it will update data prior to the company closing date
                    ls_msg = pELID & ",This entry can not be deleted due to company closing date."
                    'STORE INFO
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = ls_msg
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & ls_msg
                    End If
                    Exit Sub
                End If
            End If
            'Ok...
            ' An expense on a vendor bill cannot be deleted.
            Dim VendorBillID As String
            Dim str As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                str = "SELECT VendorBillID FROM ExpenseLog WHERE ELID =  '{" & ls_ELID & "}';"
            Else
                str = "SELECT VendorBillID FROM ExpenseLog WHERE ELID = {guid {" & ls_ELID & "}};"
            End If
            VendorBillID = ""
            ' Any non-empty VendorBillID blocks the delete. An empty result means no vendor bill
            ' link, and the delete goes ahead.
            VendorBillID = gf_ExecuteQueryScalar(str, Session("cnGlobal"))
            If VendorBillID <> "" Then
                ls_msg = pELID & ",This entry can not be deleted due to vendor bill."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = ls_msg
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & ls_msg
                End If
                Exit Sub
            End If
            Dim ExpenseEntry_instance As BQExpenseLog.ExpenseEntry
            ' Only "JET" selects the Access database type, and any other provider value uses the
            ' SQL type. Both reuse the session's OleDb connection.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ExpenseEntry_instance = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), BQExpenseLog.DataBaseType.MSAccess)
            Else
                ExpenseEntry_instance = New BQExpenseLog.ExpenseEntry(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), BQExpenseLog.DataBaseType.SQL)
            End If
            ' Receives the original pELID, not the quote-escaped, brace-stripped copy used in the
            ' SQL above.
            ExpenseEntry_instance.DeleteExpenseEntry(pELID)
            ls_msg = pELID & ",This entry was deleted sucessfully."
            If fs_deletedGUIDArray = "" Then
                fs_deletedGUIDArray = ls_msg
            Else
                fs_deletedGUIDArray = fs_deletedGUIDArray & "," & ls_msg
            End If
        Else
            'Not allowed to delete
            ls_msg = pELID & ",This entry can not be deleted due to security permissions."
            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = ls_msg
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray & "," & ls_msg
            End If
        End If

    End Sub
#End Region

#Region "fp_SubmitAll"
    ''' <summary>
    ''' Collects the saved ELIDs from the sheet, stores them in session for the submit flow, then
    ''' either hands off to SubmitForm.aspx or sets approval status and approver on the matching
    ''' ExpenseLog rows here, using the employee's SubmitTo setting.
    ''' </summary>
    Private Sub fp_SubmitAll()
        ' Save the IDs into the forms dataset
        Dim lADataSet As DataSet
        Dim lADataAdapter As OleDb.OleDbDataAdapter
        Dim lSQLStr As String
        Dim lADRArray() As DataRow
        Dim fs_temp As String
        Dim iCnt As Integer
        Dim iFld As Integer
        Dim CounterShow As Integer

        Me.MaintainScrollPositionOnPostBack = False
        ' Clears the previous submission first, so an early exit below leaves no stale IDs or
        ' filter flag in session.
        Session("SubmitELIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        ' Starts sized to the row count, because each row can hold up to seven IDs in columns
        ' ELID0 to ELID6. The array grows one slot at a time only once CounterShow passes that
        ' size.
        Dim lELIDs(dtNew.Rows.Count - 1) As String
        For iCnt = 0 To dtNew.Rows.Count - 1
            With dtNew.Rows(iCnt)
                For iFld = 0 To 6
                    If Not IsDBNull(.Item("ELID" & iFld)) AndAlso .Item("ELID" & iFld) <> "" Then
                        If CounterShow > dtNew.Rows.Count - 1 Then
                            ReDim Preserve lELIDs(CounterShow)
                        End If
                        lELIDs(CounterShow) = .Item("ELID" & iFld) & ""
                        CounterShow += 1
                    End If
                Next
            End With
        Next
        ' Trims or extends the array to CounterShow + 1 slots, so the last slot is always Nothing.
        ' Example: 2 rows holding 5 IDs grow to indexes 0–4, then to 6 slots with index 5 empty.
        ' This is why the loop below skips Nothing.
        ReDim Preserve lELIDs(CounterShow)

        ' No saved IDs on the sheet means the user gets an alert and nothing is submitted. The
        ' session keys stay cleared.
        If CounterShow < 1 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> alert('There are no saved expense entries on this sheet.'); </script>")
            Exit Sub
        End If

        'Save the Expense Row IDs into the DataSet
        Session.Add("SubmitELIDs", lELIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLEEL", True)

        fp_SaveDisplaySettings()
        Dim DState As String = ""

        ' Only when the submit-options dialog is turned off does the employee's SubmitTo code
        ' choose the approver type: 1 maps to CM, 2 to PM and 3 to EM. Any other value leaves
        ' DState empty and sends the user to the form.
        If Session("gi_ELShowSubmitoptionswhensubmitingExpense") = False Then
            DState = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            If DState <> "" Then
                Select Case DState
                    Case "1"
                        DState = "CM"
                    Case "2"
                        DState = "PM"
                    Case "3"
                        DState = "EM"
                    Case Else
                        DState = ""
                End Select
            End If
        End If

        If DState = "" Then
            Me.MaintainScrollPositionOnPostBack = False
            ' SubmitTo is stored for the form only when the view-by selection differs from the
            ' value held in gs_Project_CusLabels_0.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
            End If
            ' Response.Redirect ends the current response, so the approval updates below run only
            ' when DState is CM, PM or EM.
            Response.Redirect("SubmitForm.aspx")
            Me.MaintainScrollPositionOnPostBack = True
        Else
            Select Case DState
                Case "CM"
                    DState = "CM"
                Case "PM"
                    DState = "PM"
                Case "EM"
                    DState = "EM"
                Case Else
            End Select
        End If

        'Get the the Expense Log data
        lADataSet = New DataSet
        lSQLStr = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, " & _
                "ExpenseLog.ELDescription, ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, " & _
                "ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, ExpenseLog.ELBilled, ExpenseLog.ELBilled, " & _
                "ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, ExpenseLog.TransNumOld, " & _
                "ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, " & _
                "ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, " & _
                "ExpenseLog.ELTaxFlag, ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, " & _
                "ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus " & _
                "FROM ExpenseLog "
        ' The rows loaded are limited by the session's ELST_Where clause. An ELID outside that
        ' filter is not found below and is not updated.
        lSQLStr = lSQLStr + Session("ELST_Where")
        lADataAdapter = New OleDb.OleDbDataAdapter(lSQLStr, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        ' The command builder generates the UPDATE command that lADataAdapter.Update needs. It
        ' depends on the SELECT returning ELID as a key column.
        Dim lACB As New OleDb.OleDbCommandBuilder(lADataAdapter)

        lADataAdapter.Fill(lADataSet, "DataEL")
        fs_temp = "Selected entries were successfully Submitted for Approval"

        For Each ELID As String In lELIDs
            If ELID Is Nothing Then Continue For
            ' Finds the loaded row for this ID. If none matches, fs_temp switches to the skipped
            ' message.
            lADRArray = lADataSet.Tables("DataEL").Select("ELID='" & (ELID.ToString()) & "'")
            If lADRArray.Length > 0 Then
                lADRArray(0).BeginEdit()
                Dim EmpManager As String = ""
                ' CM takes the employee on the project's client and falls back to the project's
                ' employee when that is blank. PM always takes the project's employee.
                If DState = "CM" Then
                    EmpManager = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(lADRArray(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    If EmpManager.Trim = "" Then
                        EmpManager = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(lADRArray(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                End If
                If DState = "PM" Then
                    EmpManager = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(lADRArray(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                End If
                ' EM takes the current user's EmpManager. The SUPERVISOR user, or a user with no
                ' manager, falls back to the project's employee.
                If DState = "EM" Then
                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        EmpManager = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                    End If
                    If EmpManager.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                        EmpManager = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(lADRArray(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If
                End If
                ' Status transitions: a null or 0 status becomes 1 with the resolved approver, and
                ' 4 goes back to 1. A status of 1 becomes 3 when the approver changes, e.g.
                ' approver A replaced by B gives status 3 with ApprovedBy B. Other statuses keep
                ' their status and approver.
                If IsDBNull(lADRArray(0).Item("ApprovalStatus")) Then
                    lADRArray(0).Item("ApprovalStatus") = 1
                    lADRArray(0).Item("ApprovedBy") = EmpManager
                Else
                    If lADRArray(0).Item("ApprovalStatus") = 0 Then
                        lADRArray(0).Item("ApprovalStatus") = 1
                        lADRArray(0).Item("ApprovedBy") = EmpManager
                    ElseIf lADRArray(0).Item("ApprovalStatus") = 1 Then
                        If EmpManager <> lADRArray(0).Item("ApprovedBy") Then
                            lADRArray(0).Item("ApprovalStatus") = 3
                        End If
                        lADRArray(0).Item("ApprovedBy") = EmpManager
                    ElseIf lADRArray(0).Item("ApprovalStatus") = 4 Then
                        lADRArray(0).Item("ApprovalStatus") = 1
                        lADRArray(0).Item("ApprovedBy") = EmpManager
                    End If
                End If
                ' Every matched row gets a UTC timestamp, even when its status was left unchanged,
                ' so every matched row counts as modified.
                lADRArray(0).Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                lADRArray(0).EndEdit()
            Else
                fs_temp = "Some of the Entries were skipped because they were already Approved"
            End If
        Next
        If lADataSet.HasChanges(DataRowState.Modified) Then
            ' Only rows in the ModifiedCurrent state are sent to the adapter, so unmatched rows
            ' produce no UPDATE statements.
            lADataAdapter.Update(lADataSet.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If
        lADRArray = Nothing
    End Sub
#End Region

#Region "fp_SaveDisplaySettings"
    ''' <summary>
    ''' Writes eleven fields separated by " .| " in a fixed order that fp_GetLastUserInfo reads back
    ''' by index: view-by, text, month, day, year, then six flags. Any exception is swallowed, so a
    ''' failed save leaves the earlier setting in place.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim ls_UserID As String
            Dim ls_Value As String
            'Get Settings
            ls_UserID = Session("gs_UserID").ToUpper
            ls_Value = CStr(cmbViewBy.SelectedIndex)
            ls_Value = ls_Value & " .| " & txtEmpProj.Text
            ls_Value = ls_Value & " .| " & CStr(ddMonth.SelectedIndex)
            ls_Value = ls_Value & " .| " & CStr(ddDay.SelectedIndex)
            ls_Value = ls_Value & " .| " & CStr(ddYear.SelectedIndex)
            ' CInt of True is -1 in VB, so checked boxes are stored as -1 and unchecked ones as 0.
            ' CBool reads both back.
            ls_Value = ls_Value & " .| " & CStr(CInt(chkFilters.Checked))
            ls_Value = ls_Value & " .| " & CStr(CInt(chkShowMemo.Checked))
            ls_Value = ls_Value & " .| " & CStr(CInt(chkMatchByName.Checked))
            ' txtShowAmount holds 0 for units and -1 for amount, the same values
            ' fp_GetLastUserInfo sets when it restores the option buttons.
            ls_Value = ls_Value & " .| " & CStr(CInt(txtShowAmount.Value))
            ls_Value = ls_Value & " .| " & CStr(CInt(chkSELShowMore.Checked))
            ls_Value = ls_Value & " .| " & CStr(CInt(chkShowTotals.Checked))
            'SAVE Settings
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SEL_DisplaySettings", ls_Value, True, ls_UserID)

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Submit Entries"
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' A "Save" event argument saves the sheet before submitting, so fp_SubmitAll sees the
        ' ELIDs that are in dtNew after the save.
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        ' Save the IDs into the forms dataset
        fp_SubmitAll()

    End Sub
#End Region

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        ' Does the same as cmdSubmit_Click for the link version of the submit control.
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        ' Save the IDs into the forms dataset
        fp_SubmitAll()
    End Sub

#Region "Event Validation"
    ''' <summary>
    ''' Restores the sheet's controls from the saved display setting. Because of On Error Resume
    ''' Next, a field that fails to parse or a missing list item is skipped, and the remaining
    ''' fields are still applied.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()

        'Get Settings
        On Error Resume Next
        Dim ls_Settings As String
        Dim ls_SettingsParse() As String
        ls_Settings = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SEL_DisplaySettings", "0", True, UCase(Session("gs_UserID")))

        ls_SettingsParse = Split(ls_Settings, " .| ")
        ' Needs at least four fields. Otherwise the date defaults to today and the current-week
        ' override below is not checked.
        If UBound(ls_SettingsParse) > 2 Then
            ''|| Employee || Project ||
            cmbViewBy.Items(0).Text = CType(Session("gs_Employee_CusLabels_0"), String)
            cmbViewBy.Items(1).Text = CType(Session("VNDRCustonLabel"), String)
            cmbViewBy.SelectedIndex = CInt(ls_SettingsParse(0))
            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = CType(Session("gs_Employee_CusLabels_0"), String)
            Else
                lblEmpProj.Text = CType(Session("VNDRCustonLabel"), String)
            End If
            ' The saved employee or project text is restored only for users allowed to read all
            ' employee data.
            If Session("giELReadAllEmpData") = False Then
            Else
                txtEmpProj.Text = ls_SettingsParse(1)
            End If
            ddMonth.SelectedIndex = CInt(ls_SettingsParse(2))
            ddDay.SelectedIndex = CInt(ls_SettingsParse(3))
            ddYear.SelectedIndex = CInt(ls_SettingsParse(4))
            chkFilters.Checked = CBool(ls_SettingsParse(5))
            ' Each trailing field is read only when the string is long enough to contain it.
            ' chkShowTotals is set to False when its field is absent.
            If UBound(ls_SettingsParse) > 5 Then chkShowMemo.Checked = CBool(ls_SettingsParse(6))
            If UBound(ls_SettingsParse) > 6 Then chkMatchByName.Checked = CBool(ls_SettingsParse(7))
            If UBound(ls_SettingsParse) > 7 Then
                ' "0" restores the units option, and any other value restores amount, matching the
                ' 0 or -1 written by fp_SaveDisplaySettings.
                If ls_SettingsParse(8) = "0" Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = 0
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = -1
                End If
            End If
            If UBound(ls_SettingsParse) > 8 Then chkSELShowMore.Checked = CBool(ls_SettingsParse(9))
            If UBound(ls_SettingsParse) > 9 Then chkShowTotals.Checked = CBool(ls_SettingsParse(10)) Else chkShowTotals.Checked = False
        Else
            'Today
            ddMonth.SelectedIndex = Now.Month - 1
            ' List indexes are zero-based, so the 15th selects index 14 and March selects index 2.
            ddDay.SelectedIndex = Now.Day - 1
            ddYear.SelectedValue = Now.Year
            Exit Sub
        End If

        ls_Settings = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK", "0", False, "")

        ' A per-user key named <USERID>_DEFAULT_CURRENT_WEEK set to "-1" replaces the restored
        ' date with today.
        If ls_Settings = "-1" Then
            ddMonth.SelectedIndex = Now.Month - 1
            ddDay.SelectedIndex = Now.Day - 1
            ddYear.SelectedValue = Now.Year
        End If
    End Sub

    ''' <summary>
    ''' Copies the picked date into the three dropdowns by value, hides the calendar, and reloads
    ''' the sheet only if an employee or project is entered.
    ''' </summary>
    Protected Sub Calendar1_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Calendar1.SelectionChanged
        Dim selectedDate As Date = Calendar1.SelectedDate
        ddMonth.SelectedValue = Month(selectedDate)
        ddDay.SelectedValue = Day(selectedDate)
        ddYear.SelectedValue = Year(selectedDate)
        Calendar1.Style("visibility") = "hidden"

        If txtEmpProj.Text <> "" Then
            fp_Refresh()
        End If
    End Sub

    Protected Sub Calendar1_VisibleMonthChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        ' Keeps the calendar shown while the user moves between months.
        Calendar1.Style("visibility") = "visible"
    End Sub

    ''' <summary>
    ''' Rebuilds the lookup tables for the entered employee or project and saves the display
    ''' settings. A Nothing e marks a direct call from code, which skips the focus reset and the
    ''' final refresh.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpProj.TextChanged
        Session.Item("ItemID") = txtEmpProj.Text
        If Session("gs_STFocusID") = "" Or Not e Is Nothing Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        End If
        If txtEmpProj.Text = "" Then Session("gs_STFocusID") = ""
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = CType(Session("gs_UserID"), String)
        obj_GetDataTable.EmpFilter = CType(Session("gs_EmpFilter"), String)
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' The lookup size defaults to 1000 records when no session limit is set.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Session("SEL_TempProjectID_PC") IsNot Nothing Then
            ' Project control is recomputed from the temporary project ID when one is present in
            ' session, before it is applied to obj_GetDataTable.
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
        Else
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
        ' ProjectFieldNames is read by each GetDataTable call, so the name-first order here must
        ' be set before the by-name table is built. The ID-first order is restored before the
        ' plain project and expense tables are built.
        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("ELSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Expenses, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        'save setting for save value
        fp_SaveDisplaySettings()

        If txtEmpProj.Text <> "" And Not e Is Nothing Then fp_Refresh()
    End Sub

#End Region
End Class
