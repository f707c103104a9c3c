' Handles the time-entry page's toolbar: switching the view mode, opening the filter pages,
' creating, saving, refreshing and submitting entries, and looking up a fee schedule's minimum
' hours. Most state passes between postbacks and the filter and submit pages through Session keys
' such as ViewBy, TCSV_Where, SubmitTEIDs and ReturnURL. The filter links save display settings
' and clear cached filter tables before redirecting, so the filter page starts fresh. Submitting
' either redirects to SubmitForm.aspx to choose an approver, or works out a reviewer for each
' checked entry and writes the approval fields straight back through an OleDb adapter.
Imports System
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports System.Runtime.InteropServices.Marshal
Imports System.Drawing.Color
Imports System.Net.Mail
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpServerUtility
Imports System.Data.SqlClient
Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Web Form Designer Generated Code"
#End Region

#Region "EVENT HANDLERS"
    ''' <summary>
    ''' Switches between the three view modes: index 0 is keyed by employee, 1 by project and 2 by
    ''' vendor, judging by the labels each one sets. All edit fields are cleared first so no values
    ''' from the old mode carry over.
    ''' </summary>
    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        txtEmpProj2.Text = String.Empty
        txtActivity.Text = String.Empty
        txtTEDescription.Text = String.Empty
        txtProjectName.Text = String.Empty
        txtaHours.Text = String.Empty
        txtTEHours.Text = String.Empty
        txtTECostRate.Text = String.Empty
        txtTEBillRate.Text = String.Empty
        If cmbViewBy.SelectedIndex = 0 Then
            Session("TCSV_CurrentProjectID") = ""
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            lnkLastTen.Visible = True
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            ' Project view also clears the current employee, because the second selector now lists
            ' employees and vendors instead of projects.
            Session("TCSV_CurrentProjectID") = ""
            Session("TCSV_CurrentEmployeeID") = ""
            lblEmpProj.Text = Session("gs_Project_CusLabels_0") & ":"
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
            lnkLastTen.Visible = False
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            Session("TCSV_CurrentProjectID") = ""
            lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
            Session("ViewBy") = Session("VNDRCustonLabel")
            lnkLastTen.Visible = True
        End If
        ' Flags that the drop-downs must be reloaded for the new mode before the page is
        ' refreshed.
        Session("TCSV_ReFillDDs") = True
        fp_Refresh(0)
    End Sub

    Private Sub gridTE_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridTE.SelectedIndexChanged
        FillTimeEntryDetails()
    End Sub

    ''' <summary>
    ''' In employee or vendor view the first selector filters employees, so it opens the employee
    ''' filter page; in project view it opens the project filter page. ReturnURL lets the filter
    ''' page send the user back here.
    ''' </summary>
    Private Sub LnkEmpProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            ' Clearing these cached tables makes the filter page rebuild its lists.
            Session("TcWVEmpVenTableAJAX") = Nothing
            Session("TcWVEmployeeTableAJAX") = Nothing
            Session("TcWVVendorTableAJAX") = Nothing
            Response.Redirect("../FilterPageEmployee.aspx", True)
        Else
            fp_SaveDisplaySettings()
            Session("ProjectTableAJAX") = Nothing
            Response.Redirect("../FilterPageProjectBI.aspx")

        End If
    End Sub

    ''' <summary>
    ''' The second selector is the mirror case: a project filter in employee or vendor view, and an
    ''' employee filter in project view.
    ''' </summary>
    Private Sub lnkEmpProj2Filters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkEmpProj2Filters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            fp_SaveDisplaySettings()
            Session("ProjectTableAJAX") = Nothing
            Response.Redirect("../filterpageprojectBI.aspx")
        Else
            fp_SaveDisplaySettings()
            Session("EmpVenTableAJAX") = Nothing
            Session("EmployeeTableAJAX") = Nothing
            Session("VendorTableAJAX") = Nothing
            Response.Redirect("../filterpageemployee.aspx")

        End If
    End Sub

    Private Sub lnkActivityFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkActivityFilters.Click
        Session("ReturnURL") = "TimeExpense/TC1_AJAX.aspx"
        fp_SaveDisplaySettings()
        Session("ActivityTableAJAX") = Nothing
        Response.Redirect("../filterpageactivity.aspx")
    End Sub


    Private Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    Private Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Gathers the checked grid rows and submits them for approval, either through SubmitForm.aspx
    ''' or directly when the employee's SubmitTo setting names the approver type.
    ''' </summary>
    Private Sub fp_SubmitAll()

        Me.MaintainScrollPositionOnPostBack = False

        If gridTE.Items.Count = 0 Then
            Exit Sub
        End If
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Dim li_Cnt As Integer = 0
        ' Sized for the worst case where every row is checked, then trimmed to the count actually
        ' checked.
        Dim l_str_TEIDs(gridTE.Items.Count() - 1) As String
        Dim item As DataGridItem
        For Each item In gridTE.Items
            Dim chk As CheckBox
            ' Each row keeps its selection checkbox as the second control of cell 1 and the entry
            ' ID as the text of cell 2.
            chk = CType(item.Cells(1).Controls(1), CheckBox)
            If chk.Checked = True Then
                l_str_TEIDs(li_Cnt) = item.Cells(2).Text()
                li_Cnt = li_Cnt + 1
            End If
        Next

        ' If nothing was checked, li_Cnt is 0, so this ReDim gives an empty array and the alert
        ' below runs.
        ReDim Preserve l_str_TEIDs(li_Cnt - 1)
        If l_str_TEIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('None of the time records have been selected.'); </script>")
            Exit Sub
        End If
        Session.Add("SubmitTEIDs", l_str_TEIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("AJAX", True)
        fp_SaveDisplaySettings()
        Dim l_str_ID As String = ""
        ' The employee ID comes from the first selector in employee or vendor view and from the
        ' second selector in project view.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            l_str_ID = txtEmpProj.Text
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            l_str_ID = txtEmpProj2.Text
        End If
        Dim l_str_ApproverType As String = ""
        ' When submit options are hidden, the employee's stored SubmitTo code picks the approver
        ' type: "1" becomes CM, "2" PM and "3" EM. Any other value leaves it empty.
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            l_str_ApproverType = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & l_str_ID.Replace("'", "''") & "';", Session("cnGlobal"))


            If Not l_str_ApproverType = "" Then
                Select Case l_str_ApproverType
                    Case "1"

                        l_str_ApproverType = "CM"

                    Case "2"
                        l_str_ApproverType = "PM"

                    Case "3"

                        l_str_ApproverType = "EM"
                    Case Else
                        l_str_ApproverType = ""
                End Select
            End If
        End If

        ' With no approver type, the user picks one on SubmitForm.aspx. Response.Redirect with one
        ' argument ends the response, so the direct update below does not run.
        If l_str_ApproverType = "" Then
            If Not cmbViewBy.SelectedValue = Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & l_str_ID.Replace("'", "''") & "';", Session("cnGlobal"))
            End If
            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case l_str_ApproverType
                Case "CM"

                    l_str_ApproverType = "CM"

                Case "PM"
                    l_str_ApproverType = "PM"

                Case "EM"

                    l_str_ApproverType = "EM"

            End Select
        End If



        ' Reads back the IDs stored in Session a few lines above.
        Dim l_str_SubmittedIDs() As String = Session("SubmitTEIDs")
        Dim l_rowsTE() As DataRow
        Dim l_dst_TimeEntries As New DataSet
        Dim l_str_SQL As String
        Dim l_odp_TE As OleDbDataAdapter
        Dim l_ocb_TE As OleDbCommandBuilder
        Dim TEID As String
        Dim l_str_Msg As String

        l_str_SQL = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, " & _
                          "TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, " & _
                          "TimeEntry.ApprovalStatus " & _
                          "FROM TimeEntry "

        ' Appends the page's current filter clause, so only entries inside the current view can be
        ' matched and updated.
        l_str_SQL = l_str_SQL + Session("TCSV_Where")
        l_odp_TE = New OleDbDataAdapter(l_str_SQL, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder produces the UPDATE statement that Update uses below.
        l_ocb_TE = New OleDbCommandBuilder(l_odp_TE)
        l_dst_TimeEntries.EnforceConstraints = False
        l_odp_TE.Fill(l_dst_TimeEntries, "dataTE")

        l_str_Msg = "Selected entries were successfully Submitted for Approval"

        For Each TEID In l_str_SubmittedIDs
            ' A Nothing ID switches the result message to the skipped-entries text; every other ID
            ' is looked up in the loaded rows.
            If TEID Is Nothing Then
                l_str_Msg = "Some of the Entries were skipped because they were already Approved"
            Else
                l_rowsTE = l_dst_TimeEntries.Tables("dataTE").Select("TEID='" & TEID.ToString & "'")
                If l_rowsTE.Length > 0 Then
                    l_rowsTE(0).BeginEdit()

                    Dim l_str_ReviewerID As String = ""


                    ' CM uses the client's employee on the entry's project and falls back to the
                    ' project's employee when that is blank. PM always uses the project's
                    ' employee.
                    If l_str_ApproverType = "CM" Then
                        l_str_ReviewerID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Trim(l_rowsTE(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                        If l_str_ReviewerID.Trim = "" Then
                            l_str_ReviewerID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(l_rowsTE(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                        End If

                    End If
                    If l_str_ApproverType = "PM" Then
                        l_str_ReviewerID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(l_rowsTE(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                    End If
                    ' EM uses the current user's manager. A SUPERVISOR login, or a blank manager,
                    ' falls back to the project's employee.
                    If l_str_ApproverType = "EM" Then
                        If Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            l_str_ReviewerID = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                        End If

                        If l_str_ReviewerID.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                            l_str_ReviewerID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Trim(l_rowsTE(0)("ProjectID")).Replace("'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If
                    ' Status transitions: null or 0 become 1. A 1 becomes 3 only when the reviewer
                    ' changes. A 4 becomes 1. Any other status keeps its value, but the reviewer
                    ' is then left unchanged too.
                    If IsDBNull(l_rowsTE(0)("ApprovalStatus")) Then
                        l_rowsTE(0)("ApprovalStatus") = 1
                        l_rowsTE(0)("ApprovedBy") = l_str_ReviewerID
                    ElseIf l_rowsTE(0)("ApprovalStatus") = 0 Then
                        l_rowsTE(0)("ApprovalStatus") = 1
                        l_rowsTE(0)("ApprovedBy") = l_str_ReviewerID

                    ElseIf l_rowsTE(0)("ApprovalStatus") = 1 Then
                        If Not l_str_ReviewerID = l_rowsTE(0)("ApprovedBy") Then
                            l_rowsTE(0)("ApprovalStatus") = 3
                            l_rowsTE(0)("ApprovedBy") = l_str_ReviewerID

                        End If
                    ElseIf l_rowsTE(0)("ApprovalStatus") = 4 Then
                        l_rowsTE(0)("ApprovalStatus") = 1
                        l_rowsTE(0)("ApprovedBy") = l_str_ReviewerID

                    End If

                    ' LastUpdated is stamped in UTC, taken from the server's local time, on every
                    ' matched row, even when its status did not change.
                    l_rowsTE(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    l_rowsTE(0).EndEdit()
                End If

            End If
        Next
        If l_dst_TimeEntries.HasChanges(DataRowState.Modified) = True Then
            ' Only rows modified in this pass are sent to the adapter, so unchanged rows cause no
            ' UPDATE.
            l_odp_TE.Update(l_dst_TimeEntries.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If


        l_rowsTE = Nothing

    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_cmdUpdateClick(sender)
    End Sub

    Private Sub cmdRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_CallRefresh()
    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_CallRefresh()

    End Sub

    ''' <summary>
    ''' A refresh does nothing until the first selector has a value.
    ''' </summary>
    Private Sub fp_CallRefresh()
        If txtEmpProj.Text = String.Empty Then

        Else
            fp_Refresh(0)

        End If
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_cmdUpdateClick(sender)
    End Sub
    ''' <summary>
    ''' Paging restarts at page 0 so a larger page size cannot leave the grid on a page past its
    ''' end. Columns 7 and 8 are shown or hidden to match the two hours text boxes.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridTE.CurrentPageIndex = 0
        gridTE.PageSize = CInt(ddRows.SelectedValue)
        BindGrid(gridTE, _timeEntryTable)
        If txtaHours.Visible = False Then
            gridTE.Columns(7).Visible = False
        Else
            gridTE.Columns(7).Visible = True
        End If

        If txtTEHours.Visible = False Then
            gridTE.Columns(8).Visible = False
        Else
            gridTE.Columns(8).Visible = True
        End If
        fp_Refresh(0)

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()

    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()

    End Sub


    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewLink.Click
        fp_New(sender)
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_New(sender)

    End Sub

    ''' <summary>
    ''' Starts a blank entry. The sender is kept in _RequestingControl, and fp_Save passes Nothing
    ''' when it chains into a new entry. Attach links stay hidden until the entry has been saved.
    ''' </summary>
    Private Sub fp_New(ByVal sender As Object)

        _RequestingControl = sender
        Session("NewEntry") = True
        ' Clears the attachment link and focus target left over from the previous entry.
        Session("TC1_AJAX_LinkFileGuid") = Nothing
        Session("gs_TC1FocusID") = ""

        fp_HideEditPanel(False)

        fp_NewTE()
        txtTEMemo.Enabled = True
        pnlViewBy.Enabled = True
        lstcmbEmp1.Visible = True
        lnkAttachFiles.Visible = False
        cmdAttachFiles.Visible = False

    End Sub


    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveClick()
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveClick()
    End Sub

    Private Sub fp_SaveClick()
        fp_Save()                  'call function to save
        ' In add-new mode fp_Save has already started a fresh entry after a successful save,
        ' instead of leaving this one open for update.
        If Session("RBAddNewModeTE") = True Then
            Exit Sub
        End If
        ' Puts the toolbar into update mode for the saved entry: Update and New are enabled, and
        ' Save and Delete are disabled.
        ImgCover.Visible = True
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        lnkUpdate.Enabled = True
        cmdUpdate.Enabled = True
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = True
        NewLink.Enabled = True

    End Sub
#End Region


    ''' <summary>
    ''' Checks the required fields and the activity custom fields, makes the two hours fields agree,
    ''' then calls saveTimeEntry. It returns early on any failed check or a failed save.
    ''' </summary>
    Private Sub fp_Save()
        txtBufferState.Value = "0"
        ' Activity and both selectors must be filled; otherwise Save stays enabled and the user
        ' gets an alert.
        If txtActivity.Text.Trim.Equals(String.Empty) Or txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Then
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> alert('Please enter required fields.'); </script>")
            Exit Sub
        End If


        ' A failed custom-field check moves focus to txtOther1 and stops the save.
        If Not fp_ValidateActivity_CustomFields(New TextBox() {txtOther1, txtOther2, txtOther3}, _
                          New String() {Session("Other1TypeAct").ToString, Session("Other2TypeAct").ToString, _
                                        Session("Other3TypeAct").ToString}) Then
            Call txtOther1.Focus()
            Exit Sub
        End If

        ' When one hours box is hidden, it takes the other box's value, so both hold the same
        ' hours before saving.
        If txtaHours.Visible = False Then
            txtaHours.Text = txtTEHours.Text
        End If
        If txtTEHours.Visible = False Then
            txtTEHours.Text = txtaHours.Text
        End If

        ' Reads the zero-hour setting with a default of "0". Both branches then save the same way:
        ' on success, add-new mode chains into a fresh entry, and otherwise Save is disabled and
        ' attachments are offered.
        Dim l_EnableHourZero As Boolean = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
        If l_EnableHourZero = True Then
            If saveTimeEntry() = False Then
                Exit Sub
            Else
                If Session("RBAddNewModeTE") = True Then
                    fp_New(Nothing)
                    Exit Sub
                End If
                cmdSave.Enabled = False
                lnkSave.Enabled = False

                lnkAttachFiles.Visible = True
                cmdAttachFiles.Visible = True


            End If
        Else
            If saveTimeEntry() = False Then
                Exit Sub
            Else
                If Session("RBAddNewModeTE") = True Then
                    fp_New(Nothing)
                    Exit Sub
                End If
                cmdSave.Enabled = False
                lnkSave.Enabled = False

                lnkAttachFiles.Visible = True
                cmdAttachFiles.Visible = True

            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the FSMinHours text of a fee schedule line that matches the schedule and any
    ''' non-empty employee, employee group, activity or activity group. It returns "" when the
    ''' schedule ID is empty or no line matches.
    ''' </summary>
    Public Function ff_SearchFeeSchedMinHours(ByVal pFSID As String, _
                               ByVal pEmpID As String, _
                               ByVal pEmpGroup As String, _
                               ByVal pActID As String, _
                               ByVal pActivityGroup As String) As String

        Dim li_Cur As Integer = 0
        Dim l_str_SearchSQL As String = ""
        Dim l_str_FSIDSearchString As String
        ' Appending "" turns a Nothing argument into an empty string, so the <> "" tests below
        ' treat it as not given.
        pFSID = pFSID & ""
        pEmpID = pEmpID & ""
        pEmpGroup = pEmpGroup & ""
        pActID = pActID & ""
        pActivityGroup = pActivityGroup & ""
        Dim l_str_Returned As String = ""
        Dim l_dv_FeeSchedDetail As DataView = Nothing
        If pFSID <> "" Then
            ' The UNION's first half expands employee groups into EGEmployeeID and its second half
            ' expands activity groups into AGActivityID. A line can then match an employee or
            ' activity either directly or through its group.
            l_str_SearchSQL = "SELECT FeeScheduleDetail.FSID, FeeScheduleDetail.ActivityID, FeeScheduleDetail.FSBillRate, "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.FSOTMulti, FeeScheduleDetail.EmployeeID, FeeScheduleDetail.FSDirectMulti, "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.EGID, FeeScheduleDetail.AGID, FeeScheduleDetail.FSBRMarkup, FeeScheduleDetail.FSCostRate, "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.FSMinHours, EmployeeGroupDetail.EmployeeID AS EGEmployeeID, "
            l_str_SearchSQL = l_str_SearchSQL & "NULL as AGActivityID "
            l_str_SearchSQL = l_str_SearchSQL & "FROM FeeScheduleDetail LEFT JOIN EmployeeGroupDetail ON "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.EGID = EmployeeGroupDetail.EGID "
            l_str_SearchSQL = l_str_SearchSQL & "WHERE (((FeeScheduleDetail.FSID)='" & pFSID.Replace("'", "''") & "'))"
            'lineStructure:
            'FsId,             actid, Rate, OTMult,EmpId,  DirectMult,EGId, AGId,Markup,rate,minhrs
            l_str_SearchSQL = l_str_SearchSQL & " UNION "
            l_str_SearchSQL = l_str_SearchSQL & "SELECT FeeScheduleDetail.FSID, FeeScheduleDetail.ActivityID, FeeScheduleDetail.FSBillRate, "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.FSOTMulti, FeeScheduleDetail.EmployeeID, FeeScheduleDetail.FSDirectMulti, "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.EGID, FeeScheduleDetail.AGID, FeeScheduleDetail.FSBRMarkup, FeeScheduleDetail.FSCostRate, "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.FSMinHours, NULL as EGEmployeeID, "
            l_str_SearchSQL = l_str_SearchSQL & "ActivityGroupDetail.ActivityID AS AGActivityID "
            l_str_SearchSQL = l_str_SearchSQL & "FROM FeeScheduleDetail LEFT JOIN ActivityGroupDetail ON "
            l_str_SearchSQL = l_str_SearchSQL & "FeeScheduleDetail.AGID = ActivityGroupDetail.AGID "
            l_str_SearchSQL = l_str_SearchSQL & "WHERE (((FeeScheduleDetail.FSID)='" & pFSID.Replace("'", "''") & "'));"
            ' The result is held only in this view and does not touch the page's tables.
            l_dv_FeeSchedDetail = New DataView(gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), l_str_SearchSQL))
        End If

        ' Example: FSID "A" with employee "E1" gives the filter FSID = 'A' AND ((EmployeeID =
        ' 'E1') OR (EGEmployeeID = 'E1')). The values are trimmed but not quote-escaped here.
        l_str_FSIDSearchString = "FSID = '" & Trim(pFSID) & "'"
        If pEmpID <> "" Then
            l_str_FSIDSearchString = l_str_FSIDSearchString & " AND ((EmployeeID = '" & Trim(pEmpID) & "') OR (EGEmployeeID = '" & Trim(pEmpID) & "'))"
        End If
        If pEmpGroup <> "" Then
            l_str_FSIDSearchString = l_str_FSIDSearchString & " AND EGID = '" & Trim(pEmpGroup) & "'"
        End If
        If pActID <> "" Then
            l_str_FSIDSearchString = l_str_FSIDSearchString & " AND ((ActivityID = '" & Trim(pActID) & "') OR (AGActivityID = '" & Trim(pActID) & "'))"
        End If
        If pActivityGroup <> "" Then
            l_str_FSIDSearchString = l_str_FSIDSearchString & " AND AGID = '" & Trim(pActivityGroup) & "'"
        End If
        ' No query ran because pFSID was empty, so there is nothing to filter.
        If l_dv_FeeSchedDetail Is Nothing Then
            Return ""
        End If
        l_dv_FeeSchedDetail.RowFilter = l_str_FSIDSearchString
        If l_dv_FeeSchedDetail.Count > 0 Then
            ' All rows left after filtering share one FSID, so Find on that key returns one of the
            ' matching rows. A null FSMinHours comes back as "".
            l_dv_FeeSchedDetail.Sort = "FSID"
            li_Cur = l_dv_FeeSchedDetail.Find(Trim(pFSID))

            If (li_Cur >= 0) Then
                l_str_Returned = l_dv_FeeSchedDetail(li_Cur).Item("FSMinHours") & ""
            Else
                l_str_Returned = ""
            End If
        Else
            l_str_Returned = ""
        End If
        Return l_str_Returned
    End Function

#Region " Web Form Designer Generated Controls "

#End Region

End Class
End Namespace
