' Code-behind for the simple time-entry page that deletes single time entries, submits the sheet's
' saved entries for approval, and saves and restores the user's display settings, along with
' handlers for the calendar and the employee/vendor text box. The page state is held in Session
' values (connection, data provider, permissions, user ID, filters) and in page fields such as
' dtNew, obj_GetDataTable and the two result strings that fp_Delete appends to. The submit
' handlers may call fp_Save first and then call fp_SubmitAll. fp_SubmitAll collects IDs from
' dtNew, stores them in Session and calls fp_SaveDisplaySettings. It then either redirects to
' SubmitForm.aspx or sets approval fields directly through an OleDb adapter.
' fp_SaveDisplaySettings and fp_GetLastUserInfo share one positional, " .| "-delimited settings
' string, so both must use the same field order.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RenneLin.DORVEDOR_TimeEntry
Imports RenneLin.AJAXEngine
Imports RenneLin.BQENUMS


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Deletes one entry only when the user has delete permission, the entry is after the closing
    ''' date, and it has no vendor bill. Each outcome appends "ID,message" to fs_deletedGUIDArray or
    ''' fs_notdeletedGUIDArray. None of the message texts contain a comma, so splitting either
    ''' string on commas gives alternating IDs and messages.
    ''' </summary>
    Private Sub fp_Delete(ByVal pTEID As String)
        Dim SQLQuery As String
        Dim ls_sqlQuery As String
        Dim ls_Message As String

        If Session("giTEAllowDelete") = True Then
            SQLQuery = "SELECT TEDate FROM TimeEntry WHERE "

            ' This comparison is case-sensitive. For "SQL", the ID is wrapped in braces with
            ' quotes doubled. For any other provider, New Guid parses the ID and throws
            ' FormatException if the text is not a GUID.
            If Session("gs_DataProvider") = "SQL" Then
                SQLQuery = SQLQuery & "TEID = '{" + Replace(pTEID, "'", "''") + "}';"
            Else
                SQLQuery = SQLQuery & "TEID = {guid {" + New Guid(pTEID).ToString("D") + "}};"
            End If


            Dim ls_TEDate As String = ControlHoursChecker.gf_ExecuteQueryScalar(SQLQuery, Session("cnGlobal"))

            ' An empty result, for example when no row has this TEID, is replaced by a date in
            ' 1900. Whenever a closing date is set, that date compares as on or before it, so the
            ' entry is reported as blocked by the closing date.
            If ls_TEDate = "" Then ls_TEDate = "01/01/1900"

            ' AndAlso keeps CDate from running on a blank closing date. The test is inclusive, so
            ' an entry dated exactly on the closing date is also refused.
            If ((Session("gs_ClosingDate").ToString.Trim <> "") AndAlso (CDate(ls_TEDate) <= CDate(Session("gs_ClosingDate")))) Then
                ls_Message = pTEID + ",This entry can not be deleted due to company closing date."
                If fs_notdeletedGUIDArray = "" Then
                    fs_notdeletedGUIDArray = ls_Message
                Else
                    fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + ls_Message
                End If

            Else
                If (UCase(Session("gs_DataProvider")) = "SQL") Then
                    ls_sqlQuery = "SELECT VendorBillID FROM TimeEntry WHERE TEID =  '{" & Replace(pTEID, "'", "''") & "}';"
                Else
                    ls_sqlQuery = "SELECT VendorBillID FROM TimeEntry WHERE TEID = {guid {" & New Guid(pTEID).ToString("D") & "}};"
                End If


                Dim ls_VendorBillID As String = ""
                ls_VendorBillID = ControlHoursChecker.gf_ExecuteQueryScalar(ls_sqlQuery, Session("cnGlobal"))

                ' Any non-empty VendorBillID blocks the delete, whatever its value.
                If ls_VendorBillID <> "" Then
                    ls_Message = pTEID + ",This entry can not be deleted due to vendor bill."
                    If fs_notdeletedGUIDArray = "" Then
                        fs_notdeletedGUIDArray = ls_Message
                    Else
                        fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + ls_Message
                    End If
                Else
                    Dim fo_TimeEntry As RenneLin.DORVEDOR_TimeEntry.TimeEntry


                    ' Only the exact provider text "JET" (in any case) selects the Access database
                    ' type. Every other provider value uses the SQL type.
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        fo_TimeEntry = New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), DORVEDOR_DataBaseType.MSAccess)
                    Else
                        fo_TimeEntry = New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), DORVEDOR_DataBaseType.SQL)
                    End If


                    ' The success message is appended as soon as DeleteTimeEntry returns without
                    ' throwing. An exception here propagates out of fp_Delete, and no message is
                    ' recorded for this ID.
                    fo_TimeEntry.DeleteTimeEntry(pTEID)

                    ls_Message = pTEID + ",This entry was deleted sucessfully."
                    If fs_deletedGUIDArray = "" Then
                        fs_deletedGUIDArray = ls_Message
                    Else
                        fs_deletedGUIDArray = fs_deletedGUIDArray + "," + ls_Message
                    End If
                End If

            End If
        Else
            ' Without delete permission, no query runs at all. The ID goes straight to the
            ' not-deleted list.
            ls_Message = pTEID + ",This entry can not be deleted due to security permissions."

            If fs_notdeletedGUIDArray = "" Then
                fs_notdeletedGUIDArray = ls_Message
            Else
                fs_notdeletedGUIDArray = fs_notdeletedGUIDArray + "," + ls_Message
            End If
        End If


    End Sub

    ''******************************************************************************************************
    ''* Submit the time information that has just been approved thru the submit attribute.
    ''*
    ''*
    ''******************************************************************************************************
    Private Sub fp_SubmitAll()
        ''* Set Maintaing Scroll
        MaintainScrollPositionOnPostBack = False
        ' The previous submission's Session values are cleared first. If the sheet turns out to
        ' have no saved entries, the early exit below leaves them empty instead of stale.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing

        ''**************************************************************************************************
        ''* 1. Get array of saved time entries.
        ''**************************************************************************************************
        Dim lsa_SubmitTEIDs(dtNew.Rows.Count - 1) As String
        ' lsa_SubmitTEIDs starts with one slot per row of dtNew and grows one slot at a time when
        ' a sheet has more IDs than rows.
        Dim li_CntrRow As Integer

        Dim dr As DataRow
        Dim li_Cntr1, li_CntrTE As Integer

        For li_CntrRow = 0 To dtNew.Rows.Count - 1
            ''* Get Next Row of data
            dr = dtNew.Rows(li_CntrRow)

            ' Each row is scanned over the columns TEID0 through TEID6, seven slots in all. For
            ' example, a row with only TEID0 and TEID3 filled adds two IDs.
            li_Cntr1 = 0

            Do

                ' AndAlso makes sure the text comparison is never made against DBNull.
                If ((IsDBNull(dr.Item("TEID" & li_Cntr1)) = False) AndAlso (dr.Item("TEID" & li_Cntr1) <> "")) Then
                    ' Example: with 2 rows the array bounds are 0..1. The third ID has li_CntrTE =
                    ' 2, which exceeds 1, so the array is resized to 0..2 before the store.
                    If li_CntrTE > dtNew.Rows.Count - 1 Then ReDim Preserve lsa_SubmitTEIDs(li_CntrTE)

                    lsa_SubmitTEIDs(li_CntrTE) = dr.Item("TEID" & li_Cntr1) & ""

                    li_CntrTE = li_CntrTE + 1
                End If

                li_Cntr1 = li_Cntr1 + 1
            Loop While li_Cntr1 <= 6
        Next

        ' After the scan the upper bound is set to the ID count, which leaves one trailing Nothing
        ' element. The loop below skips it through its Nothing check.
        ReDim Preserve lsa_SubmitTEIDs(li_CntrTE)


        ''************************************************************************************************************
        ''* 2. Transfer control to Approve Batch TE Form
        ''************************************************************************************************************
        If li_CntrTE < 1 Then
            ' With no IDs, an alert is registered and the method returns. In that case display
            ' settings are not saved and no Session keys are set.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('There are no saved time entries on this sheet.'); </script>")
            Exit Sub
        End If

        ' These Session values are read back below, at the start of the update loop.
        Session.Add("SubmitTEIDs", lsa_SubmitTEIDs)
        Session.Add("SubmitFilterOn", chkFilters.Checked)
        Session.Add("SIMPLETE", True)


        ' Display settings are written before any redirect, so they persist even when control
        ' leaves for SubmitForm.aspx.
        fp_SaveDisplaySettings()
        ''***********************************************************************************************************
        ''* Set Maintaing Scroll
        MaintainScrollPositionOnPostBack = False

        '*************************************************************************************************************************************
        'Remembering Manager  of given Employee
        If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
            ' The text box value is used as an EmployeeID only when the view-by choice is not the
            ' session's project label.
            Session("SubmitTowhome") = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "';", Session("cnGlobal"))
        End If
        '**************************************************************************************************************************************

        Dim ls_SubmitTeEmployeeID As String = ""

        ' For view-by indexes 0 and 2, the text box holds the employee. For any other index the ID
        ' stays empty, so the lookup below finds no SubmitTo value and the user is sent to
        ' SubmitForm.aspx.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            ls_SubmitTeEmployeeID = txtEmpProj.Text
        End If


        Dim ls_SubmitTo As String = ""
        Dim ls_sqlQuery As String
        Dim lo_dsTE As DataSet
        Dim lo_daTE As OleDbDataAdapter
        Dim lo_cmTE As OleDbCommandBuilder
        Dim lsa_SubmitTE() As String

        ''*************************************************************************************************************************************************************************************
        ''* Look up the current merchant company employee's normal submit to setting.
        ''*************************************************************************************************************************************************************************************
        If Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False Then
            ' Skipped when the session option is true, so ls_SubmitTo stays empty and the redirect
            ' path is taken.
            ls_SubmitTo = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(ls_SubmitTeEmployeeID, "'", "''") & "';", Session("cnGlobal"))

            If ls_SubmitTo <> "" Then
                ' Stored codes "1", "2" and "3" map to CM, PM and EM. Any other code is blanked,
                ' which also leads to the redirect.
                Select Case ls_SubmitTo
                    Case "1" : ls_SubmitTo = "CM"
                    Case "2" : ls_SubmitTo = "PM"
                    Case "3" : ls_SubmitTo = "EM"
                    Case Else : ls_SubmitTo = ""
                End Select
            End If

        End If

        ' An empty target defers the choice to SubmitForm.aspx. Response.Redirect(String) ends the
        ' response, so the update code below runs only when a target was resolved here.
        If ls_SubmitTo = "" Then
            ''*********************************************************************************************************************
            ''* Reading same query from submitform.aspx to determine who the time sheet was submitted to.
            ''*********************************************************************************************************************
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") Then
                Session("SubmitTowhome") = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(ls_SubmitTeEmployeeID, "'", "''") & "';", Session("cnGlobal"))
            End If

            Response.Redirect("SubmitForm.aspx")
        Else
            Select Case ls_SubmitTo
                Case "CM" : ls_SubmitTo = "CM"
                Case "PM" : ls_SubmitTo = "PM"
                Case "EM" : ls_SubmitTo = "EM"
            End Select
        End If

        ' The array stored earlier is read back. It includes the trailing Nothing element.
        lsa_SubmitTE = Session("SubmitTEIDs")

        lo_dsTE = New DataSet
        ls_sqlQuery = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "

        ' The selection is limited by the Session WHERE clause. Submitted IDs outside it find no
        ' row and are skipped at the Length check.
        ls_sqlQuery = ls_sqlQuery + Session("TCST_Where")

        lo_daTE = New OleDbDataAdapter(ls_sqlQuery, CType(Session("cnGlobal"), OleDbConnection))
        ' The command builder derives the UPDATE command from this SELECT, which the Update call
        ' at the end uses to write changed rows.
        lo_cmTE = New OleDbCommandBuilder(lo_daTE)

        lo_dsTE.EnforceConstraints = False

        lo_daTE.Fill(lo_dsTE, "dataTE")

        Dim ls_Message As String = "Selected entries were successfully Submitted for Approval"
        Dim ls_ApprovedBy As String = ""

        Dim fa_TEID As String
        Dim fa_row() As DataRow

        For Each fa_TEID In lsa_SubmitTE
            If Not fa_TEID Is Nothing Then
                ' Quotes in the ID are doubled so the DataTable filter expression stays valid.
                ' Only the first matching row is edited.
                fa_row = lo_dsTE.Tables("dataTE").Select("TEID='" & Replace(fa_TEID.ToString, "'", "''") & "'")

                If fa_row.Length > 0 Then
                    fa_row(0).BeginEdit()
                    ls_ApprovedBy = ""

                    ' CM uses the employee on the project's client. If that is blank, it falls
                    ' back to the project's own EmployeeID.
                    If ls_SubmitTo = "CM" Then
                        ls_ApprovedBy = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & Replace(Trim(fa_row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))

                        If ls_ApprovedBy.Trim = "" Then
                            ''* Grab Project Manager
                            ls_ApprovedBy = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(fa_row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    If ls_SubmitTo = "PM" Then
                        ls_ApprovedBy = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(fa_row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                    End If

                    If ls_SubmitTo = "EM" Then
                        ' EM uses the logged-in user's EmpManager unless the user ID is
                        ' SUPERVISOR. In that case, or when no manager is set, it uses the
                        ' project's EmployeeID.
                        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            ls_ApprovedBy = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", Session("cnGlobal"))
                        End If

                        If ls_ApprovedBy.Trim = "" Or (Session("gs_UserID").ToUpper = "SUPERVISOR") Then
                            'Grab Project Manager
                            ls_ApprovedBy = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & Replace(Trim(fa_row(0)("ProjectID")), "'", "''") & "'", Session("cnGlobal"))
                        End If
                    End If

                    ' Approval transitions are: null or 0 becomes 1; 1 with a different approver
                    ' becomes 3; 4 becomes 1. Any other status keeps its value and approver.
                    ' Example: status 1, approver A, new approver B gives status 3 with approver
                    ' B. Status 1 with the same approver A is left unchanged.
                    If IsDBNull(fa_row(0)("ApprovalStatus")) Then
                        fa_row(0)("ApprovalStatus") = 1
                        fa_row(0)("ApprovedBy") = ls_ApprovedBy
                    Else

                        If fa_row(0)("ApprovalStatus") = 0 Then
                            fa_row(0)("ApprovalStatus") = 1
                            fa_row(0)("ApprovedBy") = ls_ApprovedBy
                        Else

                            If fa_row(0)("ApprovalStatus") = 1 Then
                                If ls_ApprovedBy <> fa_row(0)("ApprovedBy") Then
                                    fa_row(0)("ApprovalStatus") = 3
                                    fa_row(0)("ApprovedBy") = ls_ApprovedBy
                                End If
                            Else
                                If fa_row(0)("ApprovalStatus") = 4 Then
                                    fa_row(0)("ApprovalStatus") = 1
                                    fa_row(0)("ApprovedBy") = ls_ApprovedBy
                                End If
                            End If

                        End If

                    End If

                    ' LastUpdated is stamped in UTC on every matched row, so even rows whose
                    ' status did not change are marked modified and written.
                    fa_row(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                    fa_row(0).EndEdit()
                End If
            Else
                ls_Message = "Some of the Entries were skipped because they were already Approved"
            End If

            fa_row = Nothing

        Next

        ' Only rows in the ModifiedCurrent state are passed to Update, and only if the data set
        ' reports modifications.
        If lo_dsTE.HasChanges(DataRowState.Modified) Then
            lo_daTE.Update(lo_dsTE.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If

        MaintainScrollPositionOnPostBack = True

    End Sub

    ''' <summary>
    ''' Builds ten values in a fixed order joined by " .| " and stores them under the upper-cased
    ''' user ID. fp_GetLastUserInfo reads them back by position. Booleans are saved as CInt, so True
    ''' is written as -1. Any exception here is swallowed, so a failed save does not interrupt
    ''' submit or text-change handling.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim ls_SaveString As String
            Dim ls_ValuesToSave As String

            ls_SaveString = Session("gs_UserID").ToUpper()


            ls_ValuesToSave = cmbViewBy.SelectedIndex
            ls_ValuesToSave = ls_ValuesToSave & " .| " & txtEmpProj.Text
            ls_ValuesToSave = ls_ValuesToSave & " .| " & ddMonth.SelectedIndex
            ls_ValuesToSave = ls_ValuesToSave & " .| " & ddDay.SelectedIndex
            ls_ValuesToSave = ls_ValuesToSave & " .| " & ddYear.SelectedIndex
            ls_ValuesToSave = ls_ValuesToSave & " .| " & CInt(chkFilters.Checked)
            ls_ValuesToSave = ls_ValuesToSave & " .| " & CInt(chkShowMemo.Checked)
            ls_ValuesToSave = ls_ValuesToSave & " .| " & CInt(chkMatchByName.Checked)
            ls_ValuesToSave = ls_ValuesToSave & " .| " & CInt(chkSTCMoreOptions.Checked)
            ls_ValuesToSave = ls_ValuesToSave & " .| " & CInt(chkShowTotals.Checked)

            ControlHoursChecker.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TCST_DisplaySettings", ls_ValuesToSave, True, ls_SaveString)

        Catch ex As Exception

        End Try
    End Sub


    '***************************************************************************************
    '***************************************************************************************
    ' Click Events for both Submit button and Submit text link button
    '***************************************************************************************
    '***************************************************************************************
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        ' When the postback argument is "Save", the sheet is saved before submitting, so newly
        ' entered rows can be part of the submission.
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If

        fp_SubmitAll()
    End Sub
    ''' <summary>
    ''' This link handler performs the same save-then-submit sequence as the image button.
    ''' </summary>
    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        If Request.Item(postEventArgumentID) = "Save" Then
            fp_Save()
        End If

        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Restores the controls from the string written by fp_SaveDisplaySettings. On Error Resume
    ''' Next skips any failing assignment, such as an out-of-range index, and continues with the
    ''' next line.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        Dim LastView As String

        ' The key is the upper-cased user ID, matching the key used when saving. IIf evaluates
        ' both branches before choosing one.
        Dim ls_UserSaveString As String = CStr(IIf(UCase(Session("gs_UserID")) = Nothing, Session("gs_UserID"), UCase(Session("gs_UserID"))))
        LastView = ControlHoursChecker.gf_GetSettings(Session("cnGlobal"), "TCST_DisplaySettings", "0", True, ls_UserSaveString)

        Dim MyArr() As String
        MyArr = Split(LastView, " .| ")
        ' Settings are restored only when the saved string splits into more than three parts.
        ' Otherwise the date lists are set to today.
        If UBound(MyArr) > 2 Then
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")
            ' The saved index is applied after the item labels are set. Index 0 selects the
            ' employee label, and any other index selects the vendor label.
            cmbViewBy.SelectedIndex = MyArr(0)

            If cmbViewBy.SelectedIndex = 0 Then
                lblEmpProj.Text = Session("gs_Employee_CusLabels_0") & ":"
            Else
                lblEmpProj.Text = Session("VNDRCustonLabel") & ":"
            End If

            ' The saved text is restored only when giTERUDNUrTEs is true. Otherwise the box starts
            ' empty.
            If Session("giTERUDNUrTEs") = False Then
                txtEmpProj.Text = ""
            Else
                txtEmpProj.Text = MyArr(1)
            End If

            ddMonth.SelectedIndex = MyArr(2)
            ddDay.SelectedIndex = MyArr(3)
            ddYear.SelectedIndex = MyArr(4)

            ' Saved values are strings such as "-1" or "0", which VB converts to True and False
            ' when assigned to Checked.
            chkFilters.Checked = MyArr(5)

            ' The later fields are optional, so shorter saved strings still restore the earlier
            ' controls. chkShowTotals defaults to unchecked when its field is absent.
            If UBound(MyArr) > 5 Then
                chkShowMemo.Checked = MyArr(6)
            End If

            If UBound(MyArr) > 6 Then
                chkMatchByName.Checked = MyArr(7)
            End If

            If UBound(MyArr) > 7 Then
                chkSTCMoreOptions.Checked = MyArr(8)
            End If

            If UBound(MyArr) > 8 Then
                chkShowTotals.Checked = MyArr(9)
            Else
                chkShowTotals.Checked = False
            End If
        Else
            ' Month and day indexes are the value minus one, so index 0 corresponds to month 1 and
            ' day 1.
            ddMonth.SelectedIndex = Date.Now.Month - 1
            ddDay.SelectedIndex = Date.Now.Day - 1
            ddYear.SelectedValue = Date.Now.Year
        End If


        ' A separate per-user setting with the value "-1" overrides any restored date with today.
        ' The default "0" leaves the restored date alone.
        LastView = ControlHoursChecker.gf_GetSettings(Session("cnGlobal"), CStr(Session("gs_UserID").ToString.ToUpper & "_DEFAULT_CURRENT_WEEK"), "0", False, "")
        If LastView = "-1" Then
            ddMonth.SelectedIndex = Date.Now.Month - 1
            ddDay.SelectedIndex = Date.Now.Day - 1
            ddYear.SelectedValue = Date.Now.Year
        End If

    End Sub

    ''' <summary>
    ''' Dates with a year outside 1980–2090 are ignored, leaving the date lists and the calendar as
    ''' they were.
    ''' </summary>
    Protected Sub Calendar1_SelectionChanged(sender As Object, e As EventArgs) Handles Calendar1.SelectionChanged

        Dim ls_date As Date

        ls_date = Calendar1.SelectedDate

        ''* Check date then set into controls

        If Year(ls_date) > 2090 Or Year(ls_date) < 1980 Then
            Exit Sub
        Else
            ddMonth.SelectedValue = Month(ls_date)
            ddDay.SelectedValue = Microsoft.VisualBasic.Day(ls_date)
            ddYear.SelectedValue = Year(ls_date)

            ' The calendar is hidden after a valid pick. fp_Refresh runs only when the text box
            ' already holds a value.
            Calendar1.Style("visibility") = "hidden"

            ''Added to prevent drop down boxes from popping up for the first time thru a select item.
            If txtEmpProj.Text <> "" Then fp_Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Navigating months makes the calendar visible so the user can keep choosing.
    ''' </summary>
    Protected Sub Calendar1_VisibleMonthChanged(sender As Object, e As MonthChangedEventArgs) Handles Calendar1.VisibleMonthChanged
        Calendar1.Style("visibility") = "visible"
    End Sub

    ''' <summary>
    ''' Rebuilds the project and activity lookup tables for the current employee and stores them in
    ''' Session. It then saves display settings and refreshes the page.
    ''' </summary>
    Protected Sub txtEmpProj_TextChanged(sender As Object, e As EventArgs) Handles txtEmpProj.TextChanged
        Session("ItemID") = txtEmpProj.Text

        ' A non-Nothing e means a real TextChanged event. Focus then goes to the first grid row's
        ' project box, which is also the default when no focus ID is set. An empty text box clears
        ' the focus ID.
        If Session("gs_STFocusID") = "" Or Not e Is Nothing Then
            Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
        End If

        If txtEmpProj.Text = "" Then
            Session("gs_STFocusID") = ""
        End If

        ''******************************************************************************************************************************

        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        ' The data source needs the user, filter and security settings configured before any
        ' GetDataTable call.
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' When no session limit is set, the record limit defaults to 1000.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        ' When a temporary project ID is present, project control is recomputed for it before
        ' being applied. Otherwise the last Session value is used, or False.
        If Not Session("STC_TempProjectID_PC") Is Nothing Then Session("UseProjectCtrl") = ControlHoursChecker.gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDbConnection))

        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' ProjectFieldNames is set before each project query: ID first for this table, name first
        ' for the next one. This gives two lookup tables with reversed display text.
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")

        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"

        Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")

        Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")

        ''******************************************************************************************************************************

        fp_SaveDisplaySettings()
        ' Refresh happens only for a real event with a non-empty ID. A caller passing Nothing for
        ' e gets the tables rebuilt and settings saved without a refresh.
        If txtEmpProj.Text <> "" And Not e Is Nothing Then fp_Refresh()
    End Sub


End Class
