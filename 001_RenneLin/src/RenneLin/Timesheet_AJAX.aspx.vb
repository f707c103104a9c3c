Option Strict Off
Option Explicit On

Imports CrystalDecisions
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.IO
Imports System.Drawing.Color
Imports System.Web.HttpContext
Imports System.Math

Namespace RenneLin

    Partial Public Class TC1_AJAX
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

#Region "Custom Field Code"

        'Custom labels for time and expense.
        Protected Sub txtActivity_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
            Dim objOleDbDataReaderCustom As OleDbDataReader = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing
            Dim strSQL As String = String.Empty
            'Get the custom labels and types for the respective column.

            fp_GetCustomLabelAndTypes_CustomFields()
            Try
                strSQL = "SELECT Activity.Other1,Activity.Other2,Activity.Other3 FROM Activity WHERE ActivityID = ?;"
                objOleDbCommand = New OleDbCommand(strSQL, Session("cnGlobal"))
                ' OleDb binds "?" markers by position, not by name, so the parameter name is
                ' ignored and the order of AddWithValue calls must match the markers.
                objOleDbCommand.Parameters.AddWithValue("@ActivityID", txtActivity.Text)
                ' The 'Activity Code' field types are read before the reader takes the connection.
                Dim strActType1 As String = fp_GetActivityFieldType("Other1", Session("Other1TypeAct") & "")
                Dim strActType2 As String = fp_GetActivityFieldType("Other2", Session("Other2TypeAct") & "")
                Dim strActType3 As String = fp_GetActivityFieldType("Other3", Session("Other3TypeAct") & "")
                objOleDbDataReaderCustom = objOleDbCommand.ExecuteReader
                If objOleDbDataReaderCustom.HasRows Then
                    ' If several rows match, the last row read wins. If none match, the three
                    ' boxes keep whatever they held before.
                    While objOleDbDataReaderCustom.Read()

                        ' The Other*TypeAct values come from the 'Time Entry' captions. For
                        ' Numeric, Date and Currency, the activity value is copied only when the
                        ' 'Activity Code' type for the same field matches; otherwise the box is
                        ' blanked. A type outside these cases leaves the box unchanged.
                        Select Case Session("Other1TypeAct")
                            Case "String", ""
                                ' Concatenating with "" turns a DBNull column into an empty string
                                ' instead of failing the assignment.
                                txtOther1.Text = objOleDbDataReaderCustom("Other1") & ""
                            Case "Numeric"
                                txtOther1.Text = IIf((strActType1 = "Numeric"), objOleDbDataReaderCustom("Other1") & "", "")
                            Case "Date"
                                txtOther1.Text = IIf((strActType1 = "Date"), objOleDbDataReaderCustom("Other1") & "", "")
                            Case "Currency"
                                txtOther1.Text = IIf((strActType1 = "Currency"), objOleDbDataReaderCustom("Other1") & "", "")
                        End Select
                        Select Case Session("Other2TypeAct")
                            Case "String", ""
                                txtOther2.Text = objOleDbDataReaderCustom("Other2") & ""
                            Case "Numeric"
                                txtOther2.Text = IIf((strActType2 = "Numeric"), objOleDbDataReaderCustom("Other2") & "", "")
                            Case "Date"
                                txtOther2.Text = IIf((strActType2 = "Date"), objOleDbDataReaderCustom("Other2") & "", "")
                            Case "Currency"
                                txtOther2.Text = IIf((strActType2 = "Currency"), objOleDbDataReaderCustom("Other2") & "", "")
                        End Select

                        Select Case Session("Other3TypeAct")
                            Case "String", ""
                                txtOther3.Text = objOleDbDataReaderCustom("Other3") & ""
                            Case "Numeric"
                                txtOther3.Text = IIf((strActType3 = "Numeric"), objOleDbDataReaderCustom("Other3") & "", "")
                            Case "Date"
                                txtOther3.Text = IIf((strActType3 = "Date"), objOleDbDataReaderCustom("Other3") & "", "")
                            Case "Currency"
                                txtOther3.Text = IIf((strActType3 = "Currency"), objOleDbDataReaderCustom("Other3") & "", "")
                        End Select

                    End While
                End If
                Session("gs_TC1FocusID") = "txtTEDescription"

                'White the data reader is open the connection of the command 
                'object is to the data reader so we cannot excecute any data 
                'command until the reader is closed
                objOleDbDataReaderCustom.Close()
                objOleDbDataReaderCustom = Nothing
            Catch ex As Exception

            Finally
                If (Not (objOleDbDataReaderCustom Is Nothing)) Then
                    objOleDbDataReaderCustom.Close()
                    objOleDbDataReaderCustom = Nothing
                End If
                objOleDbCommand = Nothing
                strSQL = Nothing
            End Try
        End Sub

        'Returns the 'Activity Code' type of a custom field when the time entry type needs it.
        Private Function fp_GetActivityFieldType(ByVal strFieldName As String, ByVal strTypeAct As String) As String
            If strTypeAct = "Numeric" Or strTypeAct = "Date" Or strTypeAct = "Currency" Then
                Return gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Activity Code' and cFieldName='" & strFieldName & "'", Session("cnGlobal")).ToString()
            End If
            Return ""
        End Function

        'This function validates the values entered in the custom field columns and checks
        'whether the values entered matches with the data type.
        Private Function fp_ValidateActivity_CustomFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
            ' othertype must have at least as many elements as txtOther, because the same index
            ' reads both arrays.
            Dim i As Short
            Dim str As String

            Try
                'Validate the input for the text boxes
                For i = 0 To txtOther.Length - 1 Step 1
                    If txtOther(i).Text.Trim() <> "" Then
                        'Make the string uppercase.
                        str = othertype(i).ToUpper()
                        If str = "NUMERIC" Then
                            If IsNumeric(txtOther(i).Text.Trim()) = False Then
                                txtOther(i).Text = ""
                                ' When several boxes are invalid, each overwrites the focus
                                ' target, so the last invalid box gets focus.
                                Session("gs_TC1FocusID") = txtOther(i).ClientID
                            End If
                        ElseIf str = "DATE" Then
                            If IsDate(txtOther(i).Text.Trim()) = False Then
                                txtOther(i).Text = ""
                                Session("gs_TC1FocusID") = txtOther(i).ClientID
                            End If
                        ElseIf str = "CURRENCY" Then
                            Try
                                'Change the string data to amount.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim(), Globalization.NumberStyles.Currency))
                                'Now change to string and add the currency sign.
                                txtOther(i).Text = Format(txtOther(i).Text.Trim(), "Currency")
                            Catch ex As Exception
                                txtOther(i).Text = ""
                                Session("gs_TC1FocusID") = txtOther(i).ClientID
                            End Try
                        End If
                    End If
                Next
                ' This returns True even when values were blanked. It returns the default False
                ' only if an exception leaves the loop, for example when a type element is
                ' Nothing.
                fp_ValidateActivity_CustomFields = True 'Return true in case there is no error.
            Catch ex As Exception

            End Try
        End Function

        'Fetches the custom label (caption) and the type of each custom field and stores
        'them in the session. If a field is of Numeric type, the input entered by the user
        'is checked against the data type and the user is informed about the type of value
        'expected to be entered. The same check is needed while inserting the data
        'to the Database.
        'This handles the custom labels for the Activity Code table in case of Time Sheet.
        Private Sub fp_GetCustomLabelAndTypes_CustomFields()
            Dim objOleDbDataReader As OleDbDataReader = Nothing
            Dim objOleDbCommand As OleDbCommand = Nothing
            Dim strSQL As String = String.Empty
            Dim strFieldName As String = String.Empty

            'Retreive the types of the labels(Other1,Other2,Other3)
            'Initialize the variables with empty.
            Session("Other1TypeAct") = ""
            Session("Other2TypeAct") = ""
            Session("Other3TypeAct") = ""
            'Set the dynamic grid headers for Project, Task and Activity ID

            gridTE.Columns(4).HeaderText = IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID")
            gridTE.Columns(6).HeaderText = Session("Activity_CustomLabel")
            gridTE.Columns(10).HeaderText = Session("gs_Project_CusLabels_0") & " Name"

            strSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Time Entry'"
            objOleDbCommand = New OleDbCommand(strSQL, Session("cnGlobal"))
            Try
                objOleDbDataReader = objOleDbCommand.ExecuteReader()

                While objOleDbDataReader.Read()
                    strFieldName = objOleDbDataReader("cFieldName")
                    ' Field names are uppercased so they match regardless of the case stored in
                    ' CustomLabel.
                    strFieldName = strFieldName.ToUpper()

                    If strFieldName = "OTHER1" Then
                        'Store the caption
                        If IsDBNull(objOleDbDataReader("cFieldCaption")) = False Then
                            Session("Act_CustomLabel_Other1") = objOleDbDataReader("cFieldCaption")
                        End If
                        'Use the default name when no caption is set.
                        If objOleDbDataReader("cFieldCaption").ToString() <> "" Then
                            lblOther1.Text = objOleDbDataReader("cFieldCaption") & ":"
                        Else
                            lblOther1.Text = "Other1" & ":"
                        End If
                        ' Concatenating with "" maps a DBNull type to an empty string, which the
                        ' activity fill handles as String.
                        Session("Other1TypeAct") = objOleDbDataReader("cFieldType") & ""

                    ElseIf strFieldName = "OTHER2" Then
                        'Store the caption
                        If IsDBNull(objOleDbDataReader("cFieldCaption")) = False Then
                            Session("Act_CustomLabel_Other2") = objOleDbDataReader("cFieldCaption")
                        End If

                        'Use the default name when no caption is set.
                        If objOleDbDataReader("cFieldCaption").ToString() <> "" Then
                            lblOther2.Text = objOleDbDataReader("cFieldCaption") & ":"
                        Else
                            lblOther2.Text = "Other2" & ":"
                        End If
                        Session("Other2TypeAct") = objOleDbDataReader("cFieldType") & ""

                    ElseIf strFieldName = "OTHER3" Then
                        'Store the caption
                        If IsDBNull(objOleDbDataReader("cFieldCaption")) = False Then
                            Session("Act_CustomLabel_Other3") = objOleDbDataReader("cFieldCaption")
                        End If

                        'Use the default name when no caption is set.
                        If objOleDbDataReader("cFieldCaption").ToString() <> "" Then
                            lblOther3.Text = objOleDbDataReader("cFieldCaption") & ":"
                        Else
                            lblOther3.Text = "Other3" & ":"
                        End If
                        Session("Other3TypeAct") = objOleDbDataReader("cFieldType") & ""
                    End If
                End While

            Catch ex As Exception

            Finally
                If Not objOleDbDataReader Is Nothing Then
                    objOleDbDataReader.Close()
                End If
                objOleDbDataReader = Nothing
                ' The command is created before the Try, so it always exists here.
                objOleDbCommand.Dispose()
                objOleDbCommand = Nothing
                strSQL = Nothing
            End Try
        End Sub

#End Region


        '''''''''''''''''''''''' Start of the code : File Attachment ''''''''''''''''''''''''''''

#Region "Handles the File attach event when clicked"

        Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
            fp_AttachFiles()
        End Sub


        Protected Sub cmdAttachFiles_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAttachFiles.Click
            fp_AttachFiles()
        End Sub


#End Region

#Region "Attach Files"
        Private Sub fp_AttachFiles()
            Dim gui_TEID As String
            Dim url As String = ""

            'Get the linkid for which the files will be attached
            'Cannot pass 0 as the Link ID.

            Session("gs_TC1FocusID") = "DoNotFocus"
            ' An unsaved entry has no ID, so the session link GUID is used in its place.
            gui_TEID = txtTEID.Text
            'Make sure that the record is saved before attaching the files
            If gui_TEID = "" Then
                If Not Session("TC1_AJAX_LinkFileGuid") Is Nothing Then
                    gui_TEID = Session("TC1_AJAX_LinkFileGuid")
                End If
            End If

            ' The ID is URI-escaped first and then JavaScript-escaped, because it sits inside a
            ' single-quoted script string that is also a query value. The script opened here is
            ' closed in the block registered below.
            url = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" + System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(gui_TEID))


            url = url & "&Type=" & FileAttachmentEntryType.TimeEntry & "'"

            'If the record is not present in the SQL tables the do not open the window.
            'This check is added because the prev folder was populated with TimeEntryID instead of GUID.
            If gui_TEID <> "" Then
                ' The script is registered under type TC1_AJAX and key "MyWin", so at most one
                ' such block is emitted per response.
                ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "MyWin", url & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End Sub
#End Region

        '''''''''''''''''''''''' End of the code : File Attachment ''''''''''''''''''''''''''

        Private Function fp_ApplyApprovalFilters() As String

            Dim strApprovalFilter As String
            Dim strdd As String
            strApprovalFilter = "" 'Initialize the variable.

            strdd = ddApplyFilters.SelectedValue.ToUpper()

            Select Case strdd

                Case "SUBMITTED"
                    'TEPosted provides info regarding whether TE has been approved. Once approved, the TEPosted will be updated to -1 and the entries will be treated as historic data entries.
                    strApprovalFilter = " AND ((TimeEntry.ApprovalStatus=1 OR TimeEntry.ApprovalStatus = 3)  AND TimeEntry.TEPosted=0) "
                Case "UN-SUBMITTED"
                    strApprovalFilter = " AND (TimeEntry.ApprovalStatus IS NULL OR TimeEntry.ApprovalStatus = 0) AND (TimeEntry.TEPosted = 0) "
                Case "APPROVED"
                    strApprovalFilter = " AND (TimeEntry.TEPosted = -1) "

                Case "UN-APPROVED"
                    ' TEPosted <> -1 covers submitted, un-submitted and rejected entries together.
                    ' Rows where TEPosted is NULL match no case except the empty filter.
                    strApprovalFilter = " AND (TimeEntry.TEPosted <> -1) "
                Case "REJECTED"
                    strApprovalFilter = " AND (TimeEntry.ApprovalStatus = 4) AND (TimeEntry.TEPosted = 0) "
                Case Else
                    strApprovalFilter = ""
            End Select

            ' Each fragment starts with " AND ", so the caller must append it to a WHERE clause
            ' that already has a condition. An unknown selection returns an empty string, which
            ' means no filter.
            Return (strApprovalFilter)
        End Function

        ''' <summary>
        ''' True shows the list view and False shows the edit view. Each button's Visible and
        ''' Enabled settings are switched as a pair.
        ''' </summary>
        Private Sub fp_HideEditPanel(ByVal bln_HideEditPanel As Boolean)

            If bln_HideEditPanel = True Then

                pnlEdit.Style.Add("display", "none")
                pnlSelection.Style.Add("display", "block")
                gridTE.Style.Add("display", "block")
                gridTE.Style.Add("top", "170px")
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False

                cmdSave.Visible = False
                lnkSave.Visible = False
                cmdUpdate.Visible = False
                lnkUpdate.Visible = False
                cmdCancelAll.Visible = False
                lnkCancelAll.Visible = False
                cmdAttachFiles.Visible = False
                lnkAttachFiles.Visible = False
                cmdClose.Visible = True
                lnkClose.Visible = True
                cmdFind.Visible = True
                lnkFind.Visible = True
                cmdDelete.Visible = False
                lnkDelete.Visible = False
                cmdSubmit.Visible = True
                lnkSubmit.Visible = True

                lblRows.Style.Add("display", "block")
                ddRows.Style.Add("display", "block")
                pnlViewBy.Enabled = True
                lstcmbEmp1.Visible = True

                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/time_entry_sheet_view_(view_mode).htm','false')")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/time_entry_sheet_view_(view_mode).htm','false');return false;")

                cmdNext.Enabled = False
                lnkNext.Enabled = False
                cmdPrevious.Enabled = False
                lnkPrevious.Enabled = False
                cmdNext.Visible = False
                lnkNext.Visible = False
                cmdPrevious.Visible = False
                lnkPrevious.Visible = False

                'Totals
                pnlTotal.Style.Item("visibility") = "visible"
                'Remember the user selection for displaying totals on sheet view
                If (chkShowTotals.Checked = True) Then
                    pnlTotal.Style.Item("display") = "block"
                End If
            Else
                pnlEdit.Style.Add("display", "block")
                pnlEdit.Style.Add("top", "110px")
                pnlSelection.Style.Add("display", "none")

                gridTE.Style.Add("display", "none")
                gridTE.Style.Add("top", "640px")

                'Totals
                pnlTotal.Style.Item("visibility") = "hidden"
                pnlTotal.Style.Item("display") = "none"

                cmdSave.Visible = True
                lnkSave.Visible = True
                ' Update stays visible in the edit view, but whether it can be clicked comes from
                ' the session setting.
                cmdUpdate.Enabled = Session("giTEAllowUpdate")
                lnkUpdate.Enabled = Session("giTEAllowUpdate")
                cmdUpdate.Visible = True
                lnkUpdate.Visible = True
                cmdCancelAll.Visible = True
                lnkCancelAll.Visible = True
                cmdAttachFiles.Visible = True
                lnkAttachFiles.Visible = True

                cmdClose.Visible = False
                lnkClose.Visible = False
                cmdFind.Visible = False
                lnkFind.Visible = False
                cmdDelete.Visible = True
                lnkDelete.Visible = True
                cmdSubmit.Visible = False
                lnkSubmit.Visible = False

                lblRows.Style.Add("display", "none")
                ddRows.Style.Add("display", "none")
                pnlViewBy.Enabled = False
                lstcmbEmp1.Visible = False

                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/sheet_view_(edit_new_mode).htm','false')")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/sheet_view_(edit_new_mode).htm','false');return false;")

                'When TE detail and TE is clicked on the Edit panel then the edit panel stays and hence use of next 
                'and previous buttons is enabled
                cmdNext.Visible = True
                lnkNext.Visible = True
                cmdPrevious.Visible = True
                lnkPrevious.Visible = True
                cmdNext.Enabled = True
                lnkNext.Enabled = True
                cmdPrevious.Enabled = True
                lnkPrevious.Enabled = True

                'Change position of start time to hours on Admin view
                If ddStopTime.Visible = True And (ddStartTime.Style("top") > txtaHours.Style("top")) Then

                    ' These four assignments chain, so each one reads a top that the line before
                    ' may have already moved. With start 200px, hours 100px and stop 150px, the
                    ' result is start 100px, hours and TEHours 150px, and stop 100px. Reordering
                    ' them gives a different layout, and the label block below follows the same
                    ' pattern.
                    ddStartTime.Style("top") = txtaHours.Style("top")
                    txtaHours.Style("top") = ddStopTime.Style("top")
                    txtTEHours.Style("top") = txtaHours.Style("top")
                    ddStopTime.Style("top") = ddStartTime.Style("top")

                    Label1.Style("top") = lblaHours.Style("top")
                    lblaHours.Style("top") = Label2.Style("top")
                    lblTEHours.Style("top") = lblaHours.Style("top")
                    Label2.Style("top") = Label1.Style("top")
                End If


                Dim strEmp As String = ""
                ' View-by indexes 0 and 2 take the employee from the text box; other views take it
                ' from grid cell 5. With no selected row it stays empty.
                If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                    strEmp = txtEmpProj.Text
                Else
                    If Not gridTE.SelectedItem Is Nothing Then
                        strEmp = gridTE.SelectedItem.Cells(5).Text
                    End If
                End If

                If Session("giAllowToApproveTEs") = True Then
                    chkApproved.Enabled = True
                Else
                    chkApproved.Enabled = False
                End If

                'if you are looking at your own time and the settings do not let you approve your own time 
                If (strEmp.ToUpper() = Session("gs_UserID").ToString().ToUpper()) And (Session("gi_TEAllowApproveOwnTime") = False) Then
                    chkApproved.Enabled = False
                End If
                'Calling the function with current project id to fetch the ProjectControl flag. If this is disabled then Units or Amount columns will be shown with no($) on the Time entry screen 
                If cmbViewBy.SelectedIndex <> 1 Then
                    If Not gridTE.SelectedItem Is Nothing Then
                        Session("UseProjectCtrl") = gf_IsProjectControlON(gridTE.SelectedItem.Cells(4).Text, CType(Session("cnGlobal"), OleDbConnection))
                    End If
                End If

                'Save selected index to return to the same row
                ' after clicking cancel button.
                If Not gridTE.SelectedItem Is Nothing Then
                    ' This index is saved so that Cancel can return to the same row.
                    ViewState("ReturnGridSelectedIndex") = gridTE.SelectedIndex
                End If


                'Set this flag that will make the sql fxns show the flag 
                If Not Session("UseProjectCtrl") Is Nothing Then
                    obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
                Else
                    ' If the project-control flag was never set in the session, it is treated as
                    ' off.
                    obj_GetDataTable.ProjectControl = False
                End If
                'in module p_GetTEDataTable there is IF TRUE for showing these two fields for the user 
            End If

        End Sub

        ' Generic sub to rebind a datagrid if there is no change in the datagrid source
        Private Sub BindGrid(ByRef grid As DataGrid, ByRef pTable As DataTable)
            grid.DataSource = Nothing
            grid.DataSource = pTable
            'Step back a page when the current page has no more rows, because the pagesize option was not working properly
            If grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
                grid.CurrentPageIndex = grid.CurrentPageIndex - 1
            End If
            'Bind also when the datatable has no rows, so the grid is cleared
            If pTable.Rows.Count = 0 Then
                grid.CurrentPageIndex = 0
                grid.SelectedIndex = -1
            End If
            grid.DataBind()
        End Sub

        Protected Sub lnkNext_Click(sender As Object, e As System.EventArgs) Handles lnkNext.Click
            fp_MoveNext()
        End Sub

        Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
            fp_MovePrevious()
        End Sub

        Protected Sub cmdNext_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
            fp_MoveNext()
        End Sub

        Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
            fp_MovePrevious()
        End Sub

        Private Sub fp_MovePrevious()
            Dim iCount As Integer
            cmdNext.Enabled = True
            lnkNext.Enabled = True

            ' Items counts only the current page, so Next and Previous never cross page
            ' boundaries.
            iCount = gridTE.Items.Count
            'Check to see if there is no record then don't process it.
            If iCount > 0 And gridTE.SelectedIndex > 0 Then
                ' The checkbox of the row being left is cleared before the selection moves.
                Dim checkboxSelected As CheckBox = gridTE.SelectedItem.Cells(0).FindControl("chkSelected")
                checkboxSelected.Checked = False
                gridTE.SelectedIndex = gridTE.SelectedIndex - 1
                FillTimeEntryDetails()
            Else
                ' At the first row, with no selection, or on an empty page, only Previous is
                ' disabled.
                cmdPrevious.Enabled = False
                lnkPrevious.Enabled = False
            End If
        End Sub

        Private Sub fp_MoveNext()
            Dim iCount As Integer

            cmdPrevious.Enabled = True
            lnkPrevious.Enabled = True
            iCount = gridTE.Items.Count
            'Check to see if there is no record then don't process it.
            If iCount > 0 And gridTE.SelectedIndex < iCount - 1 Then
                ' With no selection, the first Next lands on row 0 and clears that row's checkbox
                ' instead of skipping ahead to row 1.
                If gridTE.SelectedIndex = -1 Then
                    gridTE.SelectedIndex = 0
                    Dim checkboxSelected As CheckBox = gridTE.SelectedItem.Cells(0).FindControl("chkSelected")
                    checkboxSelected.Checked = False
                Else
                    Dim checkboxSelected As CheckBox = gridTE.SelectedItem.Cells(0).FindControl("chkSelected")
                    checkboxSelected.Checked = False
                    gridTE.SelectedIndex = gridTE.SelectedIndex + 1
                End If
                FillTimeEntryDetails()
            Else
                ' At the last row of the page, or on an empty page, only Next is disabled.
                cmdNext.Enabled = False
                lnkNext.Enabled = False
            End If
        End Sub

    End Class
End Namespace
