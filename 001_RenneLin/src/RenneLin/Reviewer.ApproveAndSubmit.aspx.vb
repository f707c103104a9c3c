' Handles the reviewer page's approve, refresh and submit actions over the grdReviewer rows of
' time and expense entries. Approval walks the grid and, for each row the user may act on, calls
' ff_getSelectedTEID. That function's static lists gather row IDs into one IN clause per table and
' action. The four resulting UPDATE statements run after the loop, and then the grid is reloaded.
' Submit collects the checked time and expense IDs into session arrays and redirects to
' SubmitForm.aspx. Refresh and submit both persist the filter controls through
' fp_SaveDisplaySettings, into session keys and one comma-joined per-user setting.
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Web
Imports System.Web.Mail
Imports System.Web.SessionState
Imports Jayrock.Json
Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace RenneLin

#Region "Reviewer Grid"
Partial Public Class Reviewer
	Inherits System.Web.UI.Page
	Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Controls Declarations "

#End Region

#Region "Functions"


#Region "Approving TEs and ELs "

    ''' <summary>
    ''' A checked chkApproved approves its row and an unchecked one unapproves it, so one click
    ''' applies both directions to every eligible row. Each SQL string is rebuilt on every matching
    ''' row, but ff_getSelectedTEID returns the whole accumulated list, so the last assignment holds
    ''' every ID. Any exception, including a malformed ID, lands in the Catch and shows one alert.
    ''' </summary>
    Private Sub fp_ApproveTEEL()

        Try
            Dim ls_type As String = String.Empty
            Dim ls_ApproveTimeEntrySQL As String = String.Empty
            Dim ls_ApproveExpenseEntrySQL As String = String.Empty
            Dim ls_UnapproveTimeEntrySQL As String = String.Empty
            Dim ls_UnapproveExpenseEntrySQL As String = String.Empty
            Dim li_GridCount As Integer = 0

            ' Only the items of the grid's current page are visited.
            For li_LoopCount As Integer = li_GridCount To grdReviewer.Items.Count - 1
                ' The own-entry rule reads the time-entry flag for time rows only.
                ' Cells(2) is compared without regard to case with the user ID.
                If Session("gi_TEAllowApproveOwnTime") = False And grdReviewer.Items(li_LoopCount).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper AndAlso TypeOf grdReviewer.Items(li_LoopCount).FindControl("LBLType") Is System.Web.UI.WebControls.Label AndAlso CType(grdReviewer.Items(li_LoopCount).FindControl("LBLType"), System.Web.UI.WebControls.Label).Text.Trim = "Time" Then
                    ' A skipped row adds no ID to any list, so it is neither approved nor
                    ' unapproved.
                    Continue For
                End If
                ' The checkbox is found by its ID here, while fp_SubmitAll takes the first cell's
                ' second control by position.
                Dim objCheckBox1 As CheckBox = CType(grdReviewer.Items(li_LoopCount).FindControl("chkApproved"), CheckBox)
                Dim tpe As ApprovalTypes
                If Not objCheckBox1 Is Nothing Then
                    If objCheckBox1.Checked = True Then
                        tpe = ApprovalTypes.APPROVE
                    Else
                        tpe = ApprovalTypes.UNAPPROVE
                    End If
                Else
                    ' A row without chkApproved ends the whole loop, not just that row; statements
                    ' built from earlier rows still run below.
                    Exit For
                End If

                ' If LBLType is missing, CType yields Nothing and reading Text throws, which the
                ' Catch turns into the alert.
                ls_type = CType(grdReviewer.Items(li_LoopCount).FindControl("LBLType"), System.Web.UI.WebControls.Label).Text.Trim

                Select Case ls_type
                    Case "Expense"
                        ' Expense rows pass when the user has giELAllowPost; without it only the
                        ' user's own expense rows pass, and only if gi_ELAllowApproveOwnTime is
                        ' set. A row matching neither branch contributes nothing.
                        If Session("giELAllowPost") = True Then
                            Select Case tpe
                                Case ApprovalTypes.APPROVE
                                    ' Approval sets ApprovalStatus to 2 and ELPosted to -1 and
                                    ' records the approver, with single quotes doubled so the user
                                    ' ID stays inside its SQL literal.
                                    ls_ApproveExpenseEntrySQL = "UPDATE ExpenseLog " & _
                                                                "SET ApprovalStatus=2" & _
                                                                ",ELPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' " & _
                                                                 "WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Expense", ApprovalTypes.APPROVE) & " )"

                                Case ApprovalTypes.UNAPPROVE
                                    ' Unapproval only resets rows currently at ApprovalStatus 2,
                                    ' so an unchecked row in any other state keeps its status,
                                    ' posted flag and approver.
                                    ls_UnapproveExpenseEntrySQL = "UPDATE ExpenseLog " & _
                                                      "SET ApprovalStatus=0" & _
                                                      ",ELPosted=0, Approvedby='' " & _
                                                      "WHERE ApprovalStatus=2 " & _
                                                      "and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Expense", ApprovalTypes.UNAPPROVE) & " )"

                            End Select

                        ElseIf Session("gi_ELAllowApproveOwnTime") = True And (grdReviewer.Items(li_LoopCount).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper) Then
                            Select Case tpe
                                Case ApprovalTypes.APPROVE
                                    ls_ApproveExpenseEntrySQL = "UPDATE ExpenseLog " & _
                                                                "SET ApprovalStatus=2" & _
                                                                ",ELPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' " & _
                                                                 "WHERE ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Expense", ApprovalTypes.APPROVE) & " )"

                                Case ApprovalTypes.UNAPPROVE
                                    ls_UnapproveExpenseEntrySQL = "UPDATE ExpenseLog " & _
                                                      "SET ApprovalStatus=0" & _
                                                      ",ELPosted=0, Approvedby='' " & _
                                                      "WHERE ApprovalStatus=2 " & _
                                                      "and ELID in ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Expense", ApprovalTypes.UNAPPROVE) & " )"

                            End Select

                        End If

                    Case "Time"
                        ' Time rows follow the same two-tier rule, with giAllowToApproveTEs as the
                        ' general right and gi_TEAllowApproveOwnTime for the user's own rows.
                        If Session("giAllowToApproveTEs") = True Then
                            Select Case tpe
                                Case ApprovalTypes.APPROVE
                                    ' TEPosted is set to -1 alongside ApprovalStatus 2, matching
                                    ' the expense columns.
                                    ls_ApproveTimeEntrySQL = "UPDATE TimeEntry " & _
                                                                "SET ApprovalStatus=2" & _
                                                                ",TEPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' " & _
                                                                 "WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Time", ApprovalTypes.APPROVE) & " )"
                                Case ApprovalTypes.UNAPPROVE
                                    ls_UnapproveTimeEntrySQL = "UPDATE TimeEntry " & _
                                                      "SET ApprovalStatus=0" & _
                                                      ",TEPosted=0, Approvedby='' " & _
                                                      "WHERE ApprovalStatus=2 " & _
                                                      "and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Time", ApprovalTypes.UNAPPROVE) & " )"


                            End Select


                        ElseIf Session("gi_TEAllowApproveOwnTime") = True And (grdReviewer.Items(li_LoopCount).Cells(2).Text.ToUpper = Session("gs_UserID").ToString.ToUpper) Then
                            Select Case tpe
                                Case ApprovalTypes.APPROVE
                                    ls_ApproveTimeEntrySQL = "UPDATE TimeEntry " & _
                                                                "SET ApprovalStatus=2" & _
                                                                ",TEPosted=-1, Approvedby='" & Replace(Session("gs_UserID").ToString, "'", "''") & "' " & _
                                                                 "WHERE TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Time", ApprovalTypes.APPROVE) & " )"
                                Case ApprovalTypes.UNAPPROVE

                                    ls_UnapproveTimeEntrySQL = "UPDATE TimeEntry " & _
                                                      "SET ApprovalStatus=0" & _
                                                      ",TEPosted=0, Approvedby='' " & _
                                                      "WHERE ApprovalStatus=2 " & _
                                                      "and TEID IN ( " & ff_getSelectedTEID(grdReviewer.Items(li_LoopCount).Cells(15).Text, "Time", ApprovalTypes.UNAPPROVE) & " )"

                            End Select

                        End If
                End Select
            Next
            ' LastIndexOf is zero-based while Mid counts from 1, so Mid(s, 1, n) keeps exactly the
            ' characters before the trailing comma every ID list ends with. For example "... IN (
            ' '{g1}','{g2}', )" becomes "... IN ( '{g1}','{g2}' )"; the commas in the SET part
            ' come earlier and are untouched.
            If Not String.IsNullOrEmpty(ls_ApproveTimeEntrySQL) Then
                ls_ApproveTimeEntrySQL = Mid(ls_ApproveTimeEntrySQL, 1, ls_ApproveTimeEntrySQL.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(ls_UnapproveTimeEntrySQL) Then
                ls_UnapproveTimeEntrySQL = Mid(ls_UnapproveTimeEntrySQL, 1, ls_UnapproveTimeEntrySQL.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(ls_ApproveExpenseEntrySQL) Then
                ls_ApproveExpenseEntrySQL = Mid(ls_ApproveExpenseEntrySQL, 1, ls_ApproveExpenseEntrySQL.LastIndexOf(",")) & " )"
            End If
            If Not String.IsNullOrEmpty(ls_UnapproveExpenseEntrySQL) Then
                ls_UnapproveExpenseEntrySQL = Mid(ls_UnapproveExpenseEntrySQL, 1, ls_UnapproveExpenseEntrySQL.LastIndexOf(",")) & " )"
            End If

            ' These are four separate calls. gf_ExecuteQuery returns -1 when a statement fails; the
            ' first failure stops the rest, the ones before it stay applied, and the user is
            ' alerted below.
            For Each ls_UpdateSQL As String In New String() {ls_ApproveTimeEntrySQL, ls_UnapproveTimeEntrySQL, ls_ApproveExpenseEntrySQL, ls_UnapproveExpenseEntrySQL}
                ' Empty statements are skipped, so a click with no eligible rows sends nothing to
                ' the database.
                If Not String.IsNullOrEmpty(ls_UpdateSQL) AndAlso ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_UpdateSQL) = -1 Then Throw New Exception("Update failed")
            Next

        Catch ex As Exception
            ' The grid is still reloaded after this alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Approve Error", "<script language=Javascript> alert('The approval could not be completed for all selected records.'); </script>")
        End Try
        ' Reloading sits outside the Try, so it runs after success or failure and keeps the
        ' current page index.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)

    End Sub

    ''' <summary>
    ''' Appends one ID to the list kept for its type and action and returns that whole list, with a
    ''' comma after each element. Jet gets the {guid {...}} literal and other providers a quoted
    ''' '{...}' string. For example, two non-Jet time approvals g1 then g2 return "'{g1}'," and then
    ''' "'{g1}','{g2}',". A type or action with no case returns an empty string.
    ''' </summary>
    Private Function ff_getSelectedTEID(ByVal ls_SelectedList As String, ByVal strType As String, ByVal approvalType As ApprovalTypes) As String
        ' Static locals in an instance method belong to this page object, so each list starts
        ' empty on a new page instance and grows across calls within it; each of the six type and
        ' action pairs has its own list.
        Static ActualSelectedID As String = String.Empty
        Static ActualSelectedTEID As String = String.Empty
        Static ActualSelectedELID As String = String.Empty
        Static TEIDtoReject As String = String.Empty
        Static ELIDtoReject As String = String.Empty
        Static ELIDtoUnapprove As String = String.Empty

        ' Entry IDs are GUIDs; anything else raises a FormatException here
        Dim lg_SelectedID As Guid = New Guid(ls_SelectedList)

        ' The raw cell text, not the parsed Guid, goes into the literal, so the ID keeps the form
        ' it had in the grid.
        Select Case strType
            Case "Expense"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE
                        ' The provider name is upper-cased before comparing, so any casing of Jet
                        ' selects the Jet literal.
                        If UCase(Session(("gs_DataProvider"))) = "JET" Then
                            ActualSelectedELID = ActualSelectedELID & "{guid {" & ls_SelectedList & "}}" & ","
                        Else
                            ActualSelectedELID = ActualSelectedELID & "'" & "{" & ls_SelectedList & "}" & "'" & ","
                        End If
                        Return ActualSelectedELID
                    Case ApprovalTypes.REJECT
                        If UCase(Session(("gs_DataProvider"))) = "JET" Then
                            ELIDtoReject = ELIDtoReject & "{guid {" & ls_SelectedList & "}}" & ","
                        Else
                            ELIDtoReject = ELIDtoReject & "'" & "{" & ls_SelectedList & "}" & "'" & ","
                        End If
                        Return ELIDtoReject
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session(("gs_DataProvider"))) = "JET" Then
                            ELIDtoUnapprove = ELIDtoUnapprove & "{guid {" & ls_SelectedList & "}}" & ","
                        Else
                            ELIDtoUnapprove = ELIDtoUnapprove & "'" & "{" & ls_SelectedList & "}" & "'" & ","
                        End If
                        Return ELIDtoUnapprove
                End Select
            Case "Time"
                Select Case approvalType
                    Case ApprovalTypes.APPROVE

                        If UCase(Session(("gs_DataProvider"))) = "JET" Then
                            ActualSelectedTEID = ActualSelectedTEID & "{guid {" & ls_SelectedList & "}}" & ","
                        Else
                            ActualSelectedTEID = ActualSelectedTEID & "'" & "{" & ls_SelectedList & "}" & "'" & ","
                        End If
                        Return ActualSelectedTEID
                    Case ApprovalTypes.REJECT
                        If UCase(Session(("gs_DataProvider"))) = "JET" Then
                            TEIDtoReject = TEIDtoReject & "{guid {" & ls_SelectedList & "}}" & ","
                        Else
                            TEIDtoReject = TEIDtoReject & "'" & "{" & ls_SelectedList & "}" & "'" & ","
                        End If
                        Return TEIDtoReject

                    ' Time unapprovals accumulate in ActualSelectedID rather than in a list named
                    ' for time entries.
                    Case ApprovalTypes.UNAPPROVE
                        If UCase(Session(("gs_DataProvider"))) = "JET" Then
                            ActualSelectedID = ActualSelectedID & "{guid {" & ls_SelectedList & "}}" & ","
                        Else
                            ActualSelectedID = ActualSelectedID & "'" & "{" & ls_SelectedList & "}" & "'" & ","
                        End If
                        Return ActualSelectedID
                End Select
        End Select
        Return String.Empty
    End Function

    ''' <summary>
    ''' Returns the value itself converted to Boolean. DBNull gives False, and a value that cannot
    ''' convert, such as the text abc, throws inside the Try and also gives False.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return objParam
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#End Region

#Region "Page Events"

#Region "Approve Button Click"


    ''' <summary>
    ''' The image button and the link both call fp_ApproveTEEL, so they perform the same approval.
    ''' </summary>
    Protected Sub cmdApprove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_ApproveTEEL()
    End Sub

#End Region

#Region "Approve Link Click"


    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkApprove.Click
        fp_ApproveTEEL()
    End Sub
#End Region

#Region "Refresh "

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
        ' Clearing the selection and reloading page 0 resets the view before the filters are
        ' saved.
        grdReviewer.SelectedIndex = -1
        fp_PopulateTEReviewerGrid(0, True)
        fp_SaveDisplaySettings()
        ' The handler is called with Nothing for both sender and event arguments, so it must not
        ' depend on them.
        chkFilters_CheckedChanged(Nothing, Nothing)
        txtFrom.Focus()
    End Sub

#End Region

#Region "Submtting all TEs or ELs at Once"

    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        fp_SubmitAll()
    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSubmit.Click
        fp_SubmitAll()
    End Sub

    ''' <summary>
    ''' Collects the checked rows of the current grid page into time and expense ID arrays, stores
    ''' them in the session and redirects; when nothing is checked it alerts and stays on the page.
    ''' </summary>
    Private Sub fp_SubmitAll()

        MaintainScrollPositionOnPostBack = False
        If grdReviewer.Items.Count = 0 Then
            Exit Sub
        End If

        Dim li_tCount As Integer = 0
        Dim li_ECount As Integer = 0
        Dim ls_TEIDs As String()
        Dim ls_ELIDs As String()

        ' Clearing these keys first means an earlier submit's IDs never carry over, even when this
        ' one ends in the no-selection alert.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing

        Dim objDataItem As DataGridItem

        li_tCount = 0
        li_ECount = 0
        ' Both arrays are sized for every row being checked and trimmed after the loop.
        ReDim ls_TEIDs(grdReviewer.Items.Count - 1)
        ReDim ls_ELIDs(grdReviewer.Items.Count - 1)

        For Each objDataItem In grdReviewer.Items

            ' The checkbox is read by position, so changing the first cell's template changes
            ' which control is read here.
            Dim objCheckBox1 As CheckBox = CType(objDataItem.Cells(0).Controls(1), CheckBox)
            Dim lb_Checked As Boolean = objCheckBox1.Checked
            If lb_Checked Then
                Select Case CType(objDataItem.FindControl("LBLType"), System.Web.UI.WebControls.Label).Text.Trim
                    Case "Time"
                        ls_TEIDs(li_tCount) = objDataItem.Cells(15).Text
                        li_tCount = li_tCount + 1
                    ' Any type label other than Time, not only Expense, is treated as an expense
                    ' row.
                    Case Else
                        ls_ELIDs(li_ECount) = objDataItem.Cells(15).Text
                        li_ECount = li_ECount + 1
                End Select
            End If
        Next

        ' ReDim to count minus one leaves an empty array when the count is 0. For example, three
        ' checked time rows and no expense rows give lengths 3 and 0.
        ReDim Preserve ls_TEIDs(li_tCount - 1)
        ReDim Preserve ls_ELIDs(li_ECount - 1)

        If ls_TEIDs.Length < 1 And ls_ELIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
        Else
            Session.Add("SubmitTEIDs", ls_TEIDs)
            Session.Add("SubmitELIDs", ls_ELIDs)
            Session.Add("SubmitFilterOn", True)
            Session.Add("TEReviewer", True)
            MaintainScrollPositionOnPostBack = False
            fp_SaveDisplaySettings()
            ' SubmitTowhome is looked up only when cmbViewBy's value differs from the
            ' gs_Project_CusLabels_0 session value and From and To hold the same non-empty
            ' employee ID. It is not cleared above, so otherwise any earlier value stays in the
            ' session.
            If cmbViewBy.SelectedValue <> Session("gs_Project_CusLabels_0") And txtFrom.Text.Trim = txtTo.Text.Trim And (Not (txtFrom.Text.Trim = "")) Then
                Session("SubmitTowhome") = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtFrom.Text.Trim(), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
            End If
            ' Response.Redirect with one argument ends the response, so every session key must be
            ' written before this call.
            Response.Redirect("SubmitForm.aspx?PSubmit=FrmReveiwer")
        End If
    End Sub

#End Region

#End Region

#Region "Setting Reviewer Display Settings"

    ''' <summary>
    ''' Keeps the current filters in session keys and writes them as one per-user setting. Any error
    ''' is swallowed, so a failed save gives no notice.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Session("TERevViewBy") = cmbViewBy.SelectedIndex
            Session("TERevEmpFrom") = txtFrom.Text.Trim()
            Session("TERevEmpTo") = txtTo.Text.Trim()
            Session("TERevDateFrom") = ControlHoursChecker.gf_ConvertDateToString(ddFromDay.SelectedValue.Trim(), ddFromMonth.SelectedValue.Trim(), ddFromYear.SelectedValue.Trim())
            Session("TERevDateTo") = ControlHoursChecker.gf_ConvertDateToString(ddToDay.SelectedValue.Trim(), ddToMonth.SelectedValue.Trim(), ddToYear.SelectedValue.Trim())
            Session("TERevddRows") = ddRows.SelectedValue & ""
            Dim lsUserID As String = Session("gs_UserID").ToUpper()

            ' The setting holds 16 comma-separated fields in fixed order: view index, employee
            ' from and to, the two converted dates, row count, then ten checkbox flags. CInt of a
            ' Boolean gives -1 for True and 0 for False, so
            ' "2,E1,E1,d1,d2,20,-1,0,0,0,0,0,0,0,0,0" has only Approved Only checked. Text fields
            ' are not escaped, so a comma typed into an employee box adds a field.
            Dim lsSetting As String = CInt(Session("TERevViewBy"))
            lsSetting += "," & Session("TERevEmpFrom")
            lsSetting += "," & Session("TERevEmpTo")
            lsSetting += "," & Session("TERevDateFrom")
            lsSetting += "," & Session("TERevDateTo")
            lsSetting += "," & Session("TERevddRows")
            lsSetting += "," & CInt(chkApprovedOnly.Checked)
            lsSetting += "," & CInt(chkUnApprovedOnly.Checked)
            lsSetting += "," & CInt(chkSubmittedOnly.Checked)
            lsSetting += "," & CInt(chkUnSubmittedOnly.Checked)
            lsSetting += "," & CInt(chkBilledOnly.Checked)
            lsSetting += "," & CInt(chkUnBilledOnly.Checked)
            lsSetting += "," & CInt(Chck_ShowBillableOnly.Checked)
            lsSetting += "," & CInt(Chck_ShowNonBillableOnly.Checked)
            lsSetting += "," & CInt(Chck_ShowTEntryOnly.Checked)
            lsSetting += "," & CInt(Chck_ShowExpenseEntryOnly.Checked)

            ' The setting is written under the key TEREV_Setting for the upper-cased user ID.
            ControlHoursChecker.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "TEREV_Setting", lsSetting, True, lsUserID)
        Catch ex As Exception

        End Try

    End Sub

#End Region

End Class

#End Region

End Namespace
