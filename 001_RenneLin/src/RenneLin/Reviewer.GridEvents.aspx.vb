' Builds the ID query that scopes the reviewer page and handles the events of the reviewer grid.
' ff_GetEmpQuery reads the view-by choice and the from/to range controls, and parses the user's
' security settings into a 16-entry attribute array. It returns SQL that selects employee or
' project IDs, and it narrows projects through EmployeeControl when the user lacks all-reviewer
' rights. The grid handlers share page-level running totals and the sortField value: item binding
' adds each row into the totals that the footer later prints. The paging, sorting, refresh and
' rows-per-page handlers all clear the selection and rebuild the grid through
' fp_PopulateTEReviewerGrid.
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class Reviewer
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns SQL that selects EmployeeID for the employee and employee-group views and ProjectID
    ''' for the project views. If the selected view matches no case, the default full Employee query
    ''' is returned, and any exception yields String.Empty, so callers must cope with an empty
    ''' query.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Try
            Dim ViewBy As String = cmbViewBy.Text
            Dim tempquery As String = "SELECT EmployeeID FROM Employee"
            Dim bytSecurityAttributes() As Byte
            ' ReDim 15 gives 16 elements, indexes 0 to 15. The loop below sets every one to 1, so
            ' any attribute missing from the settings string counts as granted.
            ReDim bytSecurityAttributes(15)
            Dim i As Int16
            'Set up security array for all Attributes
            For i = 0 To bytSecurityAttributes.Length - 1
                bytSecurityAttributes(i) = CByte("1")
            Next
            Dim strSecurityAttrDB As String = ControlHoursChecker.gf_GetSecuritySettings(16, CStr(Session("gs_UserID")), _
                                                                                Session("cnGlobal"), True)
            ' Empty fields between pipes become 1. One Replace pass skips overlapping pairs, so it
            ' is repeated: "|||" becomes "|1||" after the first pass and "|1|1|" after the second.
            strSecurityAttrDB = strSecurityAttrDB.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' When the string starts with a pipe, Mid drops both the first and the last character,
            ' which assumes a pipe at each end; for example "|1|0|1|" becomes "1|0|1".
            If Left(strSecurityAttrDB, 1) = "|" Then
                strSecurityAttrDB = Mid(strSecurityAttrDB, 2, strSecurityAttrDB.Length - 2)
            End If
            Dim k As Short = 0
            ' Reads every second character, so each value must be one character with a single pipe
            ' between values. For "1|0|1", Counter takes 0, 2 and 4 and stores 1, 0 and 1 in
            ' entries 0, 1 and 2.
            For Counter As Short = 0 To CShort(Len(Trim(strSecurityAttrDB)) - 1) Step 2
                Try
                    ' The entry is set to 1 first, so if CByte cannot convert the character, the
                    ' second Try fails and the entry keeps 1. Past the 16th value, both
                    ' assignments throw on the index and are ignored.
                    bytSecurityAttributes(k) = CByte("1")
                Catch
                End Try
                Try
                    bytSecurityAttributes(k) = CByte(strSecurityAttrDB.Substring(Counter, 1))
                Catch
                End Try
                k += 1
            Next
            Dim flagAllReviwer As Boolean = True
            'Give all reviewers rights if the user has rights to access all employees
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                flagAllReviwer = True
            Else
                If bytSecurityAttributes(14) = 1 Then
                    flagAllReviwer = True
                Else
                    flagAllReviwer = False
                End If
            End If
            ' The case labels are built at run time from session custom labels, so the combo text
            ' must match them exactly, including the trailing "s" or " Groups".
            Select Case cmbViewBy.SelectedItem.Text
                Case "All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s"
                    ' If either range box is empty, the range is dropped entirely rather than
                    ' applied on one side only.
                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        tempquery = "SELECT EmployeeID  FROM Employee "
                    Else
                        ' Single quotes in the range text are doubled so the value stays inside
                        ' its SQL string literal. BETWEEN compares the IDs as text, so "10" falls
                        ' between "1" and "2".
                        tempquery = "SELECT EmployeeID " & _
                                        "FROM Employee " & _
                                        "where EmployeeID Between '" & Replace(txtFrom.Text, "'", "''") & "' AND '" & _
                                        Replace(txtTo.Text, "'", "''") & "'"
                    End If
                Case Session("gs_Employee_CusLabels_0") & "s Only"
                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        ' The two kinds of Employee row are told apart by isSub: 0 in this case
                        ' and -1 in the next.
                        tempquery = "SELECT EmployeeID " & _
                                         "FROM Employee " & _
                                         "where isSub=0"
                    Else
                        tempquery = "SELECT EmployeeID " & _
                                         " FROM Employee " & _
                                         "where EmployeeID Between '" & Replace(txtFrom.Text, "'", "''") & "' AND '" & _
                                         Replace(txtTo.Text, "'", "''") & _
                                         "' AND isSub=0"
                    End If
                Case Session("VNDRCustonLabel") & "s Only"
                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        tempquery = "SELECT EmployeeID " & _
                                     "FROM Employee " & _
                                     "where isSub=-1"
                    Else
                        tempquery = "SELECT EmployeeID   " & _
                                         "FROM Employee " & _
                                         "where EmployeeID Between '" & Replace(txtFrom.Text, "'", "''") & "' AND '" & _
                                         Replace(txtTo.Text, "'", "''") & _
                                         "' AND isSub=-1"
                    End If
                Case Session("gs_Employee_CusLabels_0") & " Groups"
                    If (cmbFrom.Text = "") Or (cmbTo.Text = "") Then
                        tempquery = "SELECT EmployeeID  FROM Employee where isSub=0"
                    Else
                        ' Only the text before " |. " in a group combo item is used as the group
                        ' ID. The LEFT JOIN can repeat an employee once per group row, hence
                        ' DISTINCT, and the EGID condition drops employees with no group row.
                        tempquery = "SELECT Distinct Employee.EmployeeID " & _
                                        "FROM Employee " & _
                                        "LEFT JOIN employeeGroupDetail ON " & _
                                        " employeeGroupDetail.EmployeeID=Employee.EmployeeID " & _
                                        " WHERE EGID between '" _
                                        & Replace(Split(cmbFrom.Text, " |. ")(0), "'", "''") _
                                        & "' AND '" _
                                        & Replace(Split(cmbTo.Text, " |. ")(0), "'", "''") _
                                        & "' AND Employee.IsSub=0"
                    End If
                Case Session("VNDRCustonLabel") & " Groups"
                    If (cmbFrom.Text = "") Or (cmbTo.Text = "") Then
                        tempquery = "SELECT EmployeeID  FROM Employee where isSub=-1"
                    Else
                        tempquery = "SELECT Distinct Employee.EmployeeID " & _
                                        "FROM Employee " & _
                                        "LEFT JOIN EmployeeGroupDetail ON " & _
                                        " EmployeeGroupDetail.EmployeeID=Employee.EmployeeID " & _
                                        " WHERE EGID between '" & Replace(Split(cmbFrom.Text, " |. ")(0), "'", "''") _
                                        & "' AND '" & Replace(Split(cmbTo.Text, " |. ")(0), "'", "''") _
                                        & "' AND Employee.IsSub<>0"
                    End If
                Case Session("gs_Project_CusLabels_0") & "s"

                    Dim blnWhereUsed As Boolean = True

                    If (txtFrom.Text = "") Or (txtTo.Text = "") Then
                        tempquery = "SELECT ProjectID "
                        tempquery = tempquery & "FROM Project "
                        ' Projects are narrowed to those linked to the user in EmployeeControl
                        ' with ControlType 1 only when three things hold: the user lacks
                        ' all-reviewer rights, security is on, and the upper-cased user ID is not
                        ' SUPERVISOR. Otherwise every project qualifies.
                        If flagAllReviwer = False And _
                                Session("gb_SecurityOn") = True _
                                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            tempquery = tempquery + _
                                "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" _
                                & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "

                            tempquery = tempquery & "ON Project.ProjectID = EC.ControlID "

                        End If
                    Else
                        tempquery = "SELECT ProjectID  "
                        tempquery = tempquery & "FROM Project "
                        If flagAllReviwer = False And _
                                Session("gb_SecurityOn") = True _
                                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            tempquery = tempquery + _
                                "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" _
                                & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "

                            tempquery = tempquery & "ON Project.ProjectID = EC.ControlID "

                        End If
                        ' The WHERE clause is appended after the optional join, so the same range
                        ' filter works whether or not the join was added.
                        tempquery = tempquery & _
                             "WHERE ProjectID BETWEEN '" & Replace(txtFrom.Text, "'", "''") _
                             & "' AND '" & Replace(txtTo.Text, "'", "''") & "' "

                    End If
                Case Session("gs_Project_CusLabels_0") & " Groups"

                    Dim blnWhereUsed As Boolean = True

                    If (cmbFrom.Text = "") Or (cmbTo.Text = "") Then
                        tempquery = "SELECT ProjectID  FROM Project "
                        If flagAllReviwer = False And _
                                Session("gb_SecurityOn") = True _
                                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            tempquery = tempquery + _
                                "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" _
                                & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "

                            tempquery = tempquery & "ON Project.ProjectID = EC.ControlID "

                        End If
                    Else
                        ' A project in several group rows would appear once per row through the
                        ' LEFT JOIN, so DISTINCT collapses them.
                        tempquery = "SELECT DISTINCT Project.ProjectID FROM Project "
                        tempquery = tempquery & _
                          "LEFT JOIN ProjectGroupDetail ON "
                        tempquery = tempquery & _
                           " ProjectGroupDetail.ProjectID=Project.ProjectID "

                        If flagAllReviwer = False And _
                                Session("gb_SecurityOn") = True _
                                    And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                            tempquery = tempquery + _
                                "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 1 AND EmployeeControl.EmployeeID = '" _
                                & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "

                            tempquery = tempquery & "ON Project.ProjectID = EC.ControlID "

                        End If

                        ' The PGID range goes last, after the optional EmployeeControl join, so
                        ' that the join stays ahead of WHERE in the SQL text.
                        tempquery = tempquery + " WHERE PGID between "
                        tempquery = tempquery & "'" & Replace(Split(cmbFrom.Text, " |. ")(0), "'", "''") _
                                    & "' AND '" & Replace(Split(cmbTo.Text, " |. ")(0), "'", "''") & "' "

                End If
            End Select

            ff_GetEmpQuery = tempquery
        Catch exptn As Exception
            ff_GetEmpQuery = String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Runs for every grid command. A Sort with argument SortApproved stores "Approved" in
    ''' ViewState, and any other command clears it. DataGrid raises ItemCommand before SortCommand
    ''' for the same click, so grdReviewer_SortCommand sees the value set here.
    ''' </summary>
    Protected Sub grdReviewer_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdReviewer.ItemCommand
        If e.CommandName = "Sort" And e.CommandArgument = "SortApproved" Then
            Me.ViewState("SortExpression") = "Approved"
        Else
            Me.ViewState("SortExpression") = Nothing
        End If
    End Sub


    ''' <summary>
    ''' Header rows get client-side select-all wiring, item rows add to the running totals and get
    ''' billed-status colouring, and the footer prints the totals.
    ''' </summary>
    Protected Sub grdReviewer_ItemDataBound(ByVal sender As Object, _
                                                ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) _
                                                Handles grdReviewer.ItemDataBound
        Dim chkBoxCheck As Boolean = True
        Select Case e.Item.ItemType
            Case ListItemType.Header

                Dim chk As CheckBox
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    chk = e.Item.FindControl("chkSelectHeader")
                    ' The header checkbox passes its own ClientID and the child checkbox ID to
                    ' selectAllChk, so one click can tick or clear chkSelected in every row. The
                    ' Approve header below does the same for chkApproved.
                    chk.Attributes.Add("onclick", "javascript:selectAllChk('" & _
                        chk.ClientID & "','chkSelected','grdReviewer',3)")
                End If
                If Not e.Item.FindControl("chkSelectHeaderApprove") Is Nothing Then
                    chk = e.Item.FindControl("chkSelectHeaderApprove")
                    chk.Attributes.Add("onclick", "javascript:selectAllChk('" & _
                        chk.ClientID & "','chkApproved','grdReviewer',3)")
                End If
            Case ListItemType.Item, ListItemType.AlternatingItem
                ' Set the memo behaviour for Time and Expense entries
                Dim LBLType As Label
                Dim LnkMemo As LinkButton
                LBLType = e.Item.FindControl("LBLType")
                LnkMemo = e.Item.FindControl("LnkMemo")
                ' Only rows labelled Time or Expense get a memo handler, and the boolean passed to
                ' SimpleTEOnFocus22 comes from the matching session setting.
                If LBLType.Text = "Time" Then
                    If CBool(Session("giTEAllowMemo")) Then
                        LnkMemo.Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true)")
                    Else
                        LnkMemo.Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false)")
                    End If
                ElseIf LBLType.Text = "Expense" Then
                    If CBool(Session("giELAllowMemo")) Then
                        LnkMemo.Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,true)")
                    Else
                        LnkMemo.Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this,false)")

                    End If
                End If

                Try

                    ' The totals are page-level fields that grow with each item row bound. The
                    ' Footer case prints them, relying on the DataGrid binding the footer after
                    ' all items. If a label is empty or not numeric, CDbl throws, which skips the
                    ' remaining sums and the billed-status formatting for that row.
                    totHrs += CDbl(CType(e.Item.FindControl("lblHrs"), Label).Text)
                    totCostRate += CDbl(CType(e.Item.FindControl("LblCostRate"), Label).Text)
                    totBillRate += CDbl(CType(e.Item.FindControl("LblBillRate"), Label).Text)
                    totCHargeAmnt += CDbl(CType(e.Item.FindControl("LblChrgAmount"), Label).Text)
                    totCostAmnt += CDbl(CType(e.Item.FindControl("LblCostAmount"), Label).Text)
                    totwud += CDbl(CType(e.Item.FindControl("Lblwud"), Label).Text)

                    With e

                        Dim bln_ChkBilled As Boolean = (CType(.Item.FindControl("chkBilled"), CheckBox)).Checked
                        ' String.Concat with "" turns missing cell text into "", and an empty
                        ' status is treated as "N". Cell 14 starts with the status code and is
                        ' overwritten with Yes or No below.
                        Dim st_BilledStatus As String = String.Concat(.Item.Cells(14).Text, "")
                        If st_BilledStatus = "" Then
                            st_BilledStatus = "N"
                        End If
                        ' Status B or P always gets the billed colour and "Yes", whatever the
                        ' checkbox says. For any other status the checkbox picks the colour:
                        ' unchecked gives the non-billable colour and checked the default colour,
                        ' and both show "No". For example, an unchecked row with status "N" shows
                        ' the non-billable colour and "No".
                        If bln_ChkBilled = False Then
                            Select Case st_BilledStatus
                                Case "B", "P"
                                    .Item.ForeColor = ControlHoursChecker.gColor_BilledGridRowTextColor
                                    .Item.Cells(14).Text = "Yes"
                                Case Else
                                    .Item.ForeColor = ControlHoursChecker.gColor_NonBillableGridRowTextColor
                                    .Item.Cells(14).Text = "No"
                            End Select
                        ElseIf bln_ChkBilled = chkBoxCheck Then
                            Select Case st_BilledStatus
                                Case "B", "P"
                                    .Item.ForeColor = ControlHoursChecker.gColor_BilledGridRowTextColor
                                    .Item.Cells(14).Text = "Yes"
                                Case Else
                                    .Item.Cells(14).Text = "No"
                                    .Item.ForeColor = ControlHoursChecker.gColor_DefaultGridRowTextColor
                            End Select
                        End If   ''bln_ChkBilled = False Then
                    End With   '' With e
                Catch ex As Exception
                End Try
            Case ListItemType.Footer
                Dim lbl As Label
                lbl = e.Item.FindControl("lblTotHrs")
                ' Hours are shown with plain CStr, while rates and amounts use the "C" currency
                ' format of the current culture.
                lbl.Text = CStr(totHrs)
                lbl = e.Item.FindControl("LblTotCostRate")
                lbl.Text = Format(totCostRate, "C")
                lbl = e.Item.FindControl("LblTotBillRate")
                lbl.Text = Format(totBillRate, "C")
                lbl = e.Item.FindControl("LblTotChrgAmount")
                lbl.Text = Format(totCHargeAmnt, "C")
                lbl = e.Item.FindControl("LblTotCostAmount")
                lbl.Text = Format(totCostAmnt, "C")

        End Select
    End Sub

#Region " grdReviewer_PageIndexChanged() "
    Private Sub grdReviewer_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdReviewer.PageIndexChanged
        'Change the CurrentPageIndex to the New Page Index and Populate the grid and select none
        Try
            ' The new page index is set before repopulating so the requested page is the one
            ' rendered. Any error is swallowed and leaves the grid as it was.
            grdReviewer.CurrentPageIndex = e.NewPageIndex
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            grdReviewer.SelectedIndex = -1
        Catch
        End Try
    End Sub
#End Region

    Private Sub grdReviewer_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdReviewer.SortCommand
        Try
            ' An Approved sort recorded by grdReviewer_ItemCommand takes priority over the clicked
            ' column's sort expression. The grid is rebuilt on its current page, not page 0.
            If Not IsNothing(Me.ViewState("SortExpression")) And Me.ViewState("SortExpression") = "Approved" Then
                sortField = Me.ViewState("SortExpression")
            Else
                sortField = e.SortExpression
            End If
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)
            grdReviewer.SelectedIndex = -1
            txtFrom.Focus()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        grdReviewer.SelectedIndex = -1
        ' Refresh rebuilds from page 0 and then saves the display settings.
        fp_PopulateTEReviewerGrid(0, True)
        fp_SaveDisplaySettings()
        txtFrom.Focus()
    End Sub

    Protected Sub ddRows_SelectedIndexChanged( _
                        ByVal sender As Object, _
                        ByVal e As System.EventArgs) _
                        Handles ddRows.SelectedIndexChanged
        ' A new rows-per-page choice rebuilds from page 0, since the old page index may not exist
        ' at the new size.
        grdReviewer.SelectedIndex = -1
        'Populate the grid
        fp_PopulateTEReviewerGrid(0, False)
    End Sub

End Class
End Namespace
