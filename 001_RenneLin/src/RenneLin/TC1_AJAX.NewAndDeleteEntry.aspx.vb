' Handles the time-card page's events for refreshing lookup tables, deleting time entries,
' clearing the form for a new entry and applying permission flags to controls. Session state
' connects these methods. The filter handler clears five cached lookup tables, refills them and
' then calls fp_GetCurrentIDs. That method saves the previous IDs and reads new ones from the text
' boxes by taking the text before "|. ". Both delete handlers call fp_DeleteTE, which checks each
' selected grid row, deletes the ones that pass, shows one alert and refreshes the grid. fp_NewTE
' clears the form and then calls setSecurity, which can end the response.
Imports System.Web.UI
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
    ' PRIVATE OBJECTS

    Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        ' With On Error Resume Next, a failing step does not stop the handler. Execution continues
        ' with the next statement, so a failed fetch can leave its session table unset.
        On Error Resume Next
        Dim lb_FILTERSONOFF As Boolean = chkFilters.Checked

        ' The five cached tables are cleared before they are refetched. If a fetch below fails,
        ' that key stays Nothing instead of holding data built under the previous filter setting.
        Session("TcSVEmpVenTableAJAX") = Nothing
        Session("TcSVEmployeeTableAJAX") = Nothing
        Session("TcSVVendorTableAJAX") = Nothing
        Session("TcSVProjectTableAJAX") = Nothing
        Session("TcSVActivityTableAJAX") = Nothing

        ' The helper gets the selection context from session values and the filter checkbox before
        ' any of the five GetDataTable calls below.
        obj_GetDataTable.CurrentEmployeeID = Session("TCSV_CurrentEmployeeID")
        obj_GetDataTable.CurrentProjectID = Session("TCSV_CurrentProjectID")
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        ' Project display text is built as ID, then " |. ", then name. fp_GetCurrentIDs splits on
        ' the same "|. " separator to recover the ID.
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' If no session limit is stored, the helper uses 1000 records.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' In view index 1, txtEmpProj holds a project, so the project-control flag is recomputed
        ' from that project. In other views, or when the box is blank, the flag already stored in
        ' session is reused.
        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON((txtEmpProj.Text.Trim), CType(Session("cnGlobal"), OleDbConnection))
            End If
        End If

        ' If no flag has ever been stored, project control is off.
        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        ' CBool converts a missing session value (Nothing) to False, so both of these flags
        ' default to off.
        obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))

        obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTERUDNUrTEs"))

        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        ' Each table is fetched as active records for the time-card page with an empty final
        ' argument. It is stored under its own session key, which the lines above cleared.
        Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

        Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

        Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

        Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

        Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        ' Runs after the tables are rebuilt, so the current IDs in session reflect the text boxes
        ' as they stand after the postback.
        fp_GetCurrentIDs()

    End Sub

    ''' <summary>
    ''' Runs only when an entry ID is shown. fp_DeleteTE acts on the checked grid rows, and it
    ''' overwrites txtTEID with each row's ID as it goes.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If Not txtTEID.Text.Trim.Equals(String.Empty) Then
            fp_DeleteTE()
            fp_HideEditPanel(True)
        End If
    End Sub

    ''' <summary>
    ''' Image-button form of lnkDelete_Click, with the same guard and steps.
    ''' </summary>
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If Not txtTEID.Text.Trim.Equals(String.Empty) Then
            fp_DeleteTE()
            fp_HideEditPanel(True)
        End If
    End Sub

    ''' <summary>
    ''' The current IDs are copied to the Last keys before the text boxes overwrite them, so the
    ''' prior selection remains available in session.
    ''' </summary>
    Private Sub fp_GetCurrentIDs()

        'session variables which created a state
        'if EmpVen view is active then Session("TCSV_CurrentProjectID") Session("TCSV_CurrentEmployeeID") could be changed
        Session("TCSV_LastProjectID") = Session("TCSV_CurrentProjectID")
        Session("TCSV_LastEmployeeID") = Session("TCSV_CurrentEmployeeID")
        Session("TCSV_LastActivityID") = Session("TCSV_CurrentActivityID")
        Dim ls_ID As String

        ' Views 0 and 2 read txtEmpProj2 as the project and txtEmpProj as the employee. View 1
        ' swaps the two boxes and is the only view that reads the activity. Any other index leaves
        ' the IDs unchanged.
        If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
            If (txtEmpProj2 Is Nothing) = False Then
                ' A blank box leaves the session ID from the previous selection unchanged.
                If txtEmpProj2.Text <> "" Then
                    ls_ID = txtEmpProj2.Text
                    If ls_ID.IndexOf("|. ") <> -1 Then
                        ' Keeps the text before the separator, including the space before it. For
                        ' "P100 |. Bridge", IndexOf returns 5 and Substring(0, 5) gives "P100 ".
                        ' Text without the separator is taken whole as the ID.
                        Session("TCSV_CurrentProjectID") = ls_ID.Substring(0, ls_ID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentProjectID") = ls_ID
                    End If
                End If
            End If


            If (txtEmpProj Is Nothing) = False Then
                If txtEmpProj.Text <> "" Then
                    ls_ID = txtEmpProj.Text
                    If ls_ID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentEmployeeID") = ls_ID.Substring(0, ls_ID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentEmployeeID") = ls_ID
                    End If
                End If
            End If

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            If (txtEmpProj Is Nothing) = False Then
                If txtEmpProj.Text <> "" Then
                    ls_ID = txtEmpProj.Text
                    If ls_ID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentProjectID") = ls_ID.Substring(0, ls_ID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentProjectID") = ls_ID
                    End If
                End If
            End If

            If (txtEmpProj2 Is Nothing) = False Then
                If txtEmpProj2.Text <> "" Then
                    ls_ID = txtEmpProj2.Text
                    If ls_ID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentEmployeeID") = ls_ID.Substring(0, ls_ID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentEmployeeID") = ls_ID
                    End If
                End If
            End If
            ' The activity ID is parsed the same way. It is read only in view 1.
            If (txtActivity Is Nothing) = False Then
                If txtActivity.Text <> "" Then
                    ls_ID = txtActivity.Text
                    If ls_ID.IndexOf("|. ") <> -1 Then
                        Session("TCSV_CurrentActivityID") = ls_ID.Substring(0, ls_ID.IndexOf("|. "))
                    Else
                        Session("TCSV_CurrentActivityID") = ls_ID
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks in order that the project, employee and activity each exist, and returns False at the
    ''' first one with no matching row. Single quotes in each ID are doubled so the value stays
    ''' inside its SQL string literal.
    ''' </summary>
    Private Function ReqFieldVal(ByVal Proj As String, ByVal Act As String, ByVal Emp As String) As Boolean
        Dim recordCount As Object

        recordCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM PROJECT WHERE PROJECTID = '" & Replace(Proj, "'", "''") & "'", Session("CnGlobal"))
        ' A blank scalar result or a count of 0 both count as not found.
        If (recordCount = "") Or (recordCount = 0) Then
            Return False
        End If

        recordCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM EMPLOYEE WHERE EMPLOYEEID = '" & Replace(Emp, "'", "''") & "'", Session("CnGlobal"))
        If (recordCount = "") Or (recordCount = 0) Then
            Return False
        End If

        recordCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM ACTIVITY WHERE ACTIVITYID = '" & Replace(Act, "'", "''") & "'", Session("CnGlobal"))
        ' explicit parantheses required due to new code in VB2010 compiler
        If (recordCount = "") Or (recordCount = 0) Then
            Return False
        End If
        ' Reached only when all three counts are non-zero.
        Return True
    End Function

    ''' <summary>
    ''' Clears the entry fields for a new time entry. The date selectors are not touched, so the
    ''' user keeps the current day.
    ''' </summary>
    Private Sub fp_NewTE()
        'on new keep at same field and do not change the current date
        'at least keep the date here

        ImgCover.Visible = False
        txtEmpProj2.Text = String.Empty
        txtActivity.Text = String.Empty
        txtTEDescription.Text = ""

        Dim ls_SQLStr As String = ""
        If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
            txtProjectName.Text = ""
        ElseIf (txtEmpProj.Text.Trim <> "") And (txtProjectName.Text.Trim = "") Then
            ls_SQLStr = "SELECT ProjectName FROM Project WHERE ProjectID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';"
            Me.txtProjectName.Text = gf_ExecuteQueryScalar(ls_SQLStr, Session("cnGlobal"))
        End If

        txtaHours.text = ""  'fixed bug 1.75 when adding new time entry
        txtTEHours.Text = ""
        txtTECostRate.Text = ""
        txtTEBillRate.Text = ""

        'TAX1 2 3 with settings
        If Session("ShowTax1FieldforTE") = True Then
            txtTETax1.Text = "0"
            txtTETax1.Visible = True
            TimeEntryTax1Label.Visible = True
        Else
            txtTETax1.Visible = False
            TimeEntryTax1Label.Visible = False
        End If
        If Session("ShowTax2FieldforTE") = True Then
            txtTETax2.Text = "0"
            txtTETax2.Visible = True
            TimeEntryTax2Label.Visible = True
        Else
            txtTETax2.Visible = False
            TimeEntryTax2Label.Visible = False
        End If
        If Session("ShowTax3FieldforTE") = True Then
            txtTETax3.Text = "0"
            txtTETax3.Visible = True
            TimeEntryTax3Label.Visible = True
        Else
            txtTETax3.Visible = False
            TimeEntryTax3Label.Visible = False
        End If

        ' With txtTEID cleared there is no saved entry. Save, print and cancel are enabled, and
        ' update and delete are disabled, before the permissions are applied.
        chkFlag1.Checked = False
        chkFlag2.Checked = False
        chkFlag3.Checked = False
        OvertimeCheckBox.Checked = False
        chkXtra.Checked = False
        chkSubmit.Checked = False
        chkApproved.Checked = False
        txtTEMemo.Text = ""
        txtTEID.Text = ""
        cmdSave.Enabled = True
        lnkSave.Enabled = True
        chkComp.Checked = False
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdPrint.Enabled = True
        lnkPrint.Enabled = True
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdCancelAll.Enabled = True
        lnkCancelAll.Enabled = True
        ' setSecurity can re-enable update from the update permission, or end the response. That
        ' is why update is disabled again right after it.
        setSecurity()


        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        ' This session flag is compared with the string "True", unlike the Boolean checks used
        ' elsewhere.
        If Session("HasCustomField1") = "True" Then
            txtTEOther1.Text = ""
        End If

        txtOther1.Text = ""
        txtOther2.Text = ""
        txtOther3.Text = ""
        ' The VB image loses both its picture and its onclick handler and is hidden along with its
        ' label.
        imgVB.ImageUrl = ""
        imgVB.Attributes.Remove("onclick")
        lblVB.Visible = False
        imgVB.Visible = False

        ' Clears the stored Other field types, so values from the previous activity do not carry
        ' over into the new entry.
        Session("Other1TypeAct") = ""
        Session("Other2TypeAct") = ""
        Session("Other3TypeAct") = ""

        ' The memo checkboxes take their stored settings. When a setting is absent, the defaults
        ' are "-1" (checked) for invoices and "0" for journal.
        Me.chkMemoOnInvoice.Checked = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")

        Me.chkMemoOnJournal.Checked = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

        ' Rebuilds the start and stop time lists using the session time increment.
        ControlHoursChecker.PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, Session("SSTimeIncr"), True)


    End Sub



    Private Sub fp_DeleteTE()
        Dim ls_Close As String = String.Empty
        ' The skip reasons are built in advance. They are appended to the alert only if at least
        ' one checked row was skipped.
        ls_Close = "Some of the time entries were not deleted due to the following reason(s):\n\n"
        ls_Close += "1. They were linked to " & Session("VNDRCustonLabel") & " bill(s) or\n"
        ls_Close += "2. They were Billed/Approved or\n"
        ls_Close += "3. May have time entry date prior to the closing date or\n"
        ls_Close += "4. Do not have proper permission to delete."

        Dim lb_Close As Boolean = False
        ' A provider of "JET" (any case) selects the Access database type. Any other value selects
        ' SQL.
        Dim l_TimeEntry As New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), IIf(Session("gs_DataProvider").ToString.ToUpper = "JET", BQENUMS.DORVEDOR_DataBaseType.MSAccess, BQENUMS.DORVEDOR_DataBaseType.SQL))
        Dim ls_Date As String = ""
        ' This combo-box date is replaced by grid cell 3 for every checked row before it is used.
        ls_Date = gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)

        ' Cell 0 holds the selection checkbox, cell 2 the entry ID and cell 3 its date. Every
        ' failed check sets lb_Close and jumps to NextRecord, which skips deletion of that row
        ' only.
        For i As Short = 0 To gridTE.Items.Count - 1
            'CheckBox
            If CType(gridTE.Items(i).Cells(0).FindControl("chkSelected"), CheckBox).Checked = True Then
                ls_Date = gridTE.Items(i).Cells(3).Text.Trim
                txtTEID.Text = gridTE.Items(i).Cells(2).Text.Trim
                ' Loads the entry's bill status and approval flag, which the checks below use.
                l_TimeEntry.GetTimeEntryDetails(txtTEID.Text.Trim)
                'CHECK IF TIME ENTRY CAN BE DELETED
                If Session("gs_ClosingDate").ToString.Trim <> "" Then
                    ' An entry dated on or before the closing date is kept. With a closing date of
                    ' 31 March, an entry of 31 March is skipped and one of 1 April goes on. A
                    ' blank closing date skips this check.
                    If CDate(ls_Date) <= CDate(Session("gs_ClosingDate")) Then
                        lb_Close = True
                        GoTo NextRecord
                    End If
                End If

                If l_TimeEntry.BillStatus <> "" Then

                    ' Bill status "P" or "B" blocks deletion unless billed edits are allowed.
                    If l_TimeEntry.BillStatus = "P" Or l_TimeEntry.BillStatus = "B" Then
                        If Session("gi_TEAllowBilledEdit") = False Then
                            lb_Close = True
                            GoTo NextRecord
                        End If
                    End If
                End If

                ' An approved entry with any other non-empty status is blocked unless posted edits
                ' are allowed. An approved entry with a blank status passes this check.
                If l_TimeEntry.IsApproved = True Then
                    If l_TimeEntry.BillStatus <> "" Then
                        If l_TimeEntry.BillStatus <> "P" And l_TimeEntry.BillStatus <> "B" Then
                            If Session("gi_TEAllowPostedEdit") = False Then
                                lb_Close = True
                                GoTo NextRecord
                            End If
                        End If
                    End If
                End If

                '!!!!!!!!DELETE TIME ENTRY!!!!!!!
                Dim ls_VendorBillSQLStr As String = ""
                Dim l_TEID As Guid
                ' An ID that does not parse as a GUID is skipped and counted as not deleted.
                If Not Guid.TryParse(txtTEID.Text.Trim, l_TEID) Then
                    lb_Close = True
                    GoTo NextRecord
                End If
                ' For SQL the braced GUID is quoted as a string. For other providers the braces go
                ' in unquoted.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_VendorBillSQLStr = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & l_TEID.ToString("D") & "}'  "
                Else
                    ls_VendorBillSQLStr = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {" & l_TEID.ToString("D") & "}  "
                End If
                Dim ls_VendorBillID As String = gf_ExecuteQueryScalar(ls_VendorBillSQLStr, Session("cnGlobal"))

                ' Any linked vendor bill keeps the entry.
                If ls_VendorBillID <> "" Then
                    lb_Close = True
                    GoTo NextRecord
                End If

                ' The delete permission is checked per row, after the record checks above.
                If Session("giTEAllowDelete") = False Then
                    lb_Close = True
                    GoTo NextRecord
                End If

                ' Only rows that passed every check reach this call.
                l_TimeEntry.DeleteTimeEntry(txtTEID.Text())

            End If
NextRecord:
        Next
        ' One alert is shown after the loop, starting with the time entry's ReturnMessage. The
        ' "\n" sequences are JavaScript escapes inside the alert string.
        If lb_Close Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>alert('" & l_TimeEntry.ReturnMessage & "\n" & ls_Close & "') </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript>alert('" & l_TimeEntry.ReturnMessage & "') </script>")
        End If

        '!!!!!!!!!!!REFRESH DATA GRID!!!!!!!!!!!!!!
        If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
            txtProjectName.Text = String.Empty
            txtEmpProj2.Text = String.Empty
        Else
            txtEmpProj2.Text = String.Empty
        End If

        txtTEBillRate.Text = String.Empty
        txtTECostRate.Text = String.Empty
        txtTEDescription.Text = String.Empty
        txtTEMemo.Text = String.Empty
        txtTETax1.Text = String.Empty
        txtTETax2.Text = String.Empty
        txtTETax3.Text = String.Empty
        txtActivity.Text = String.Empty
        ' Reloads the grid at its current page so deleted rows disappear.
        fp_Refresh(gridTE.CurrentPageIndex)

        ' If no rows remain, the cancel-all handler resets the page, called with Nothing as its
        ' event arguments.
        If (gridTE.Items.Count = 0) Then cmdCancelAll_Click(cmdCancelAll, Nothing)
        ' Clears the grid's row selection after the refresh.
        gridTE.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Applies the session permission flags to buttons, links and fields only when security is on.
    ''' Otherwise it just enables print, submit and approval and leaves the other controls as they
    ''' are.
    ''' </summary>
    Private Sub setSecurity()
        If Session("gb_SecurityOn") = True Then

            ' Each flag below is compared with True. A match enables the related controls; any
            ' other value, including a missing one, disables them.
            If Session("MainSecurity_Find") = False Then
                Me.lnkFind.Enabled = False
                Me.cmdFind.Enabled = False
            Else
                Me.lnkFind.Enabled = True
                Me.cmdFind.Enabled = True
            End If

            If Session("giAllowToUseTC") = False Then
                ' Without time-card access, the permission message is written and the response
                ' ends, so no later code on this request runs.
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Update and submit share one permission flag.
            If Session("giTEAllowUpdate") = True Then
                Me.cmdUpdate.Enabled = True
                Me.lnkUpdate.Enabled = True
                Me.cmdSubmit.Enabled = True
                Me.lnkSubmit.Enabled = True
            Else
                Me.cmdUpdate.Enabled = False
                Me.lnkUpdate.Enabled = False
                Me.cmdSubmit.Enabled = False
                Me.lnkSubmit.Enabled = False
            End If

            If Session("giTEAllowDelete") = True Then
                Me.cmdDelete.Enabled = True
                Me.lnkDelete.Enabled = True
            Else
                Me.cmdDelete.Enabled = False
                Me.lnkDelete.Enabled = False
            End If

            ' The add-new flag controls both saving and starting a new entry.
            If Session("giTEAllowAddNew") = True Then
                Me.cmdSave.Enabled = True
                Me.lnkSave.Enabled = True
                Me.cmdNew.Enabled = True
                Me.NewLink.Enabled = True
            Else
                Me.cmdSave.Enabled = False
                Me.lnkSave.Enabled = False
                Me.cmdNew.Enabled = False
                Me.NewLink.Enabled = False
            End If

            If Session("giTERUDNUrTEs") = True Then
            End If

            If Session("giAllowBN_NB") = True Then
                Me.chkBillable.Enabled = True
            Else
                Me.chkBillable.Enabled = False
            End If

            If Session("giTEAllowPrint") = True Then
                Me.cmdPrint.Enabled = True
                Me.lnkPrint.Enabled = True
            Else
                Me.cmdPrint.Enabled = False
                Me.lnkPrint.Enabled = False
                ' When printing is denied, the print link's onclick attribute is removed so its
                ' client script no longer runs.
                Me.lnkPrint.Attributes.Remove("onclick")
            End If


            If Session("giTEAdjustDateBeyondSystemSettings") = True Then

            End If

            If Session("gi_TEAllowBilledEdit") = True Then

            End If

            If Session("giTEAllowMemo") = True Then
                'might need to move out of set -1 security on block
                Me.txtTEMemo.Enabled = True
            Else
                Me.txtTEMemo.Enabled = False
            End If

            ' The bill and cost rate boxes and their labels are shown or hidden together.
            If Session("gi_TEShowBill_CostRates") = True Then
                Me.txtTEBillRate.Visible = True
                Me.txtTECostRate.Visible = True
                Me.lblTECostRate.Visible = True
                Me.lblTEBillRate.Visible = True
            Else
                Me.txtTEBillRate.Visible = False
                Me.txtTECostRate.Visible = False
                Me.lblTECostRate.Visible = False
                Me.lblTEBillRate.Visible = False
            End If

            If Session("gi_TEAllowPostedEdit") = True Then

            End If

            If Session("gi_TEAllowDescriptionEdit") = True Then
                Me.txtTEDescription.Enabled = True
            Else
                Me.txtTEDescription.Enabled = False
            End If

            If Session("gi_TEAllow_RUD_EmpMNGR") = True Then

            End If

            If Session("gi_TEAllow_OT") = True Then
                Me.OvertimeCheckBox.Enabled = True
            Else
                Me.OvertimeCheckBox.Enabled = False
            End If

            If Session("giTEAccesTopEval") = True Then
            End If
        Else
            ' With security off, these controls are enabled unconditionally. Every other control
            ' keeps the state set before this call.
            Me.cmdPrint.Enabled = True
            Me.lnkPrint.Enabled = True
            Me.cmdSubmit.Enabled = True
            Me.lnkSubmit.Enabled = True
            Me.chkApproved.Enabled = True
        End If
    End Sub


End Class
End Namespace
