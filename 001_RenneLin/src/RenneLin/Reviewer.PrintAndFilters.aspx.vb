Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared


Namespace RenneLin
Partial Public Class Reviewer
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Approval action codes. The numbers are not in declaration order: UNSUBMIT is 0 and UNAPPROVE
    ''' is 5.
    ''' </summary>
    Private Enum ApprovalTypes As Integer
        SUBMIT = 1
        APPROVE = 2
        FORWARD = 3
        REJECT = 4
        UNSUBMIT = 0
        UNAPPROVE = 5
    End Enum

    ''' <summary>
    ''' Restores the reviewer's last filter state from the comma-separated "TEREV_Setting" value
    ''' saved for the upper-cased user ID. Field order is: 0 view-by index, 1 range from, 2 range
    ''' to, 3 date from, 4 date to, 5 rows per page, and 6 to 15 the ten checkbox flags. Any reader
    ''' or writer of this setting must keep that order.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        ' A failing line, such as a missing field, a text that will not convert, or a value absent
        ' from a dropdown, is skipped, and the next line still runs.
        On Error Resume Next
        Dim ls_UserID As String = UCase(Session("gs_UserID"))
        Dim ls_Config As String = ""
        ls_Config = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TEREV_Setting", "0", True, ls_UserID)
        Dim ls_Split() As String = Split(ls_Config, ",")
        ' The block needs at least three fields. For "2,A,Z", UBound is 2, so the block runs, and
        ' each read of field 3 onwards raises an index error that the resume handler steps past.
        If UBound(ls_Split) > 1 Then
            Session("TERevViewBy") = ls_Split(0)
            cmbViewBy.SelectedIndex = CType(Session("TERevViewBy"), Integer)
            Session("TERevEmpFrom") = ls_Split(1)
            txtFrom.Text = Session("TERevEmpFrom")
            Session("TERevEmpTo") = ls_Split(2)
            txtTo.Text = Session("TERevEmpTo")
            Dim dte As Date
            Session("TERevDateFrom") = ls_Split(3)
            ' The stored date text is converted with the current culture. Its day, month and year
            ' then go to three separate dropdowns as unpadded numbers.
            dte = CType(Session("TERevDateFrom"), Date)
            ddFromDay.SelectedValue = CStr(dte.Day)
            ddFromMonth.SelectedValue = CStr(dte.Month)
            ddFromYear.SelectedValue = CStr(dte.Year)
            Session("TERevDateTo") = ls_Split(4)
            dte = CType(Session("TERevDateTo"), Date)
            ddToDay.SelectedValue = CStr(dte.Day)
            ddToMonth.SelectedValue = CStr(dte.Month)
            ddToYear.SelectedValue = CStr(dte.Year)
            Session("TERevddRows") = ls_Split(5)
            ddRows.SelectedValue = Session("TERevddRows")
            ' CType from String to Boolean accepts "True", "False" or numeric text, where "0" is
            ' False and other numbers are True.
            Me.chkApprovedOnly.Checked = CType(ls_Split(6), Boolean)
            Me.chkUnApprovedOnly.Checked = CType(ls_Split(7), Boolean)
            Me.chkSubmittedOnly.Checked = CType(ls_Split(8), Boolean)
            Me.chkUnSubmittedOnly.Checked = CType(ls_Split(9), Boolean)
            Me.chkBilledOnly.Checked = CType(ls_Split(10), Boolean)
            Me.chkUnBilledOnly.Checked = CType(ls_Split(11), Boolean)
            Me.Chck_ShowBillableOnly.Checked = CType(ls_Split(12), Boolean)
            Me.Chck_ShowNonBillableOnly.Checked = CType(ls_Split(13), Boolean)
            Me.Chck_ShowTEntryOnly.Checked = CType(ls_Split(14), Boolean)
            Me.Chck_ShowExpenseEntryOnly.Checked = CType(ls_Split(15), Boolean)
        End If

    End Sub


    ''' <summary>
    ''' Display settings are saved before the client script is registered, so the filter state is
    ''' stored even though the browser then leaves the page.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub


    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Printing needs both range ends filled. The date dropdowns are not checked here.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        If (txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "") Then
            fp_PrintReport()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If


    End Sub
    ''' <summary>
    ''' The report list works as a two-step toggle. When the list is hidden, the build block is
    ''' skipped and the last lines make it visible. When it is visible, the formula is built, the
    ''' report opens and the list is hidden again. Choosing "Cancel" hides and resets it at once. A
    ''' non-empty ls_report overrides the list choice. Any exception is swallowed, so a failed print
    ''' leaves the list state as it was when the failure happened.
    ''' </summary>
    Public Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        If lstReporttypes.SelectedValue.Trim = "Cancel" Then
            lstReporttypes.Visible = False
            lstReporttypes.SelectedIndex = 0
            Exit Sub
        End If
        If ls_report = "" Then
            ls_report = lstReporttypes.SelectedValue.Trim
        End If
        Try
            ' The list position is set again on every call.
            lstReporttypes.Style.Add("left", "297px")
            lstReporttypes.Style.Add("top", "37px")
            If (lstReporttypes.Visible = True) Then
                Dim ls_SelectionFormula As String

                ' The dropdown texts are pasted unquoted into Crystal Date(year, month, day)
                ' calls, so each must hold a plain number.
                Dim ls_FromYr, ls_FromMo, ls_FromDay, ls_ToYr, ls_ToMo, ls_ToDay As String
                ls_FromYr = ddFromYear.Text.Trim
                ls_FromMo = ddFromMonth.Text.Trim
                ls_FromDay = ddFromDay.Text.Trim
                ls_ToYr = ddToYear.Text.Trim
                ls_ToMo = ddToMonth.Text.Trim
                ls_ToDay = ddToDay.Text.Trim

                ' The view-by text is compared with the custom project label plus "s" or "
                ' Groups". With the label "Project", "Projects" and "Project Groups" filter on
                ' ProjectID, and every other view filters on EmployeeID. Single quotes are doubled
                ' to keep the Crystal string literals intact.
                If cmbViewBy.Text = Session("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session("gs_Project_CusLabels_0") & " Groups" Then
                    ls_SelectionFormula = "({TimeExpense.ProjectID} >= '" & Replace(txtFrom.Text, "'", "''") & "' AND " & "{TimeExpense.ProjectID} <= '" & Replace(txtTo.Text, "'", "''") & "') " & _
                   "AND ({TimeExpense.TEDate} >= Date(" & ls_FromYr & ", " & ls_FromMo & ", " & ls_FromDay & ") AND " & _
                   "{TimeExpense.TEDate} <= Date(" & ls_ToYr & ", " & ls_ToMo & ", " & ls_ToDay & ")) "
                Else
                    ls_SelectionFormula = "({TimeExpense.EmployeeID} >= '" & Replace(txtFrom.Text, "'", "''") & "' AND " & "{TimeExpense.EmployeeID} <= '" & Replace(txtTo.Text, "'", "''") & "') " & _
                   "AND ({TimeExpense.TEDate} >= Date(" & ls_FromYr & ", " & ls_FromMo & ", " & ls_FromDay & ") AND " & _
                   "{TimeExpense.TEDate} <= Date(" & ls_ToYr & ", " & ls_ToMo & ", " & ls_ToDay & ")) "
                End If

                ' The range has equal bounds, so it acts as an exact match. The DataTbl filter is
                ' added only when exactly one of the two print rights is on; both on or both off
                ' adds nothing.
                If Session("giTEAllowPrint") = True And Session("giELAllowPrint") = False Then
                    ls_SelectionFormula = ls_SelectionFormula & "AND ({TimeExpense.DataTbl} >= 'TE' AND {TimeExpense.DataTbl} <= 'TE') "
                End If
                If Session("giTEAllowPrint") = False And Session("giELAllowPrint") = True Then
                    ls_SelectionFormula = ls_SelectionFormula & "AND ({TimeExpense.DataTbl} >= 'EL' AND {TimeExpense.DataTbl} <= 'EL') "
                End If
                ' Each checked box adds another AND. If both boxes of a pair are checked, for
                ' example billed and unbilled, the result is TEBillStatus = 'P' AND TEBillStatus =
                ' 'N', which no row meets.
                If chkBilledOnly.Checked = True Then
                    ls_SelectionFormula = ls_SelectionFormula & " AND ({TimeExpense.TEBillStatus} = 'P') "
                End If
                If chkUnBilledOnly.Checked = True Then
                    ls_SelectionFormula = ls_SelectionFormula & " AND ({TimeExpense.TEBillStatus} = 'N') "
                End If
                If chkApprovedOnly.Checked = True Then
                    ' Posted rows hold -1, the Boolean True value used by the database here.
                    ls_SelectionFormula = ls_SelectionFormula & " AND ({TimeExpense.TEPosted} = -1) "
                End If
                If chkUnApprovedOnly.Checked = True Then
                    ls_SelectionFormula = ls_SelectionFormula & " AND ({TimeExpense.TEPosted} <> -1) "
                End If
                If chkSubmittedOnly.Checked = True Then
                    ls_SelectionFormula = ls_SelectionFormula & " AND ({TimeEntry.ApprovalStatus} > 0) "
                End If
                If chkUnSubmittedOnly.Checked = True Then
                    ls_SelectionFormula = ls_SelectionFormula & " AND (IsNull({TimeExpense.ApprovalStatus}) OR ({TimeEntry.ApprovalStatus} = 0)) "
                End If
                ' Without the right to read other people's entries, the report is limited to the
                ' user's own rows. If the manager right is on, rows of employees whose EmpManager
                ' is this user are also included.
                If Session("giTERUDNUrTEs") = False Then
                    If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                        Dim cnGlobal As OleDbConnection
                        Dim dt As DataTable
                        cnGlobal = CType(Session("cnGlobal"), OleDbConnection)
                        dt = gf_GetDataTable2(cnGlobal, "SELECT EmployeeID FROM Employee WHERE EmpManager = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';")
                        ' ls_EmployeeList starts as Nothing, which VB compares equal to "". The
                        ' first row therefore starts the list without a leading comma.
                        Dim ls_EmployeeList As String
                        If Not dt Is Nothing Then
                            For i As Integer = 0 To dt.Rows.Count - 1
                                If ls_EmployeeList = "" Then
                                    ls_EmployeeList = "'" & dt.Rows(i).Item("EmployeeID") & "'"
                                Else
                                    ls_EmployeeList += ",'" & dt.Rows(i).Item("EmployeeID") & "'"
                                End If
                            Next

                        End If
                        dt = Nothing
                        ' A list like 'A','B' gives IN ['U','A','B'], where U is the user ID. A
                        ' manager with no employees falls back to an exact match on the user.
                        If ls_EmployeeList <> "" Then
                            ls_SelectionFormula += "AND ({TimeExpense.EmployeeID} IN ['" & Session("gs_UserID") & "'," & ls_EmployeeList & "]) "
                        Else
                            ls_SelectionFormula += " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                        End If

                    Else
                        ls_SelectionFormula += " AND ({TimeExpense.EmployeeID} = '" & Session("gs_UserID") & "') "
                    End If

                End If

                ' The finished formula goes into Session under ls_SelFormula before gp_OpenReport
                ' is called with that Session.
                Session("ls_SelFormula") = ls_SelectionFormula
                gp_OpenReport(ls_report, Session, Page, True, False)
            End If


            ' The same toggle runs after a print, so a visible list is hidden again and reset to
            ' its first entry.
            lstReporttypes.Visible = Not lstReporttypes.Visible
            lstReporttypes.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If (txtFrom.Text.Trim <> "" And txtTo.Text.Trim <> "") Then
            fp_PrintReport()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Reviewer), "Alert Message", "<script language=Javascript> alert('Please fill From and To fields. '); </script>")
        End If
    End Sub
    ''' <summary>
    ''' The hidden type label chooses the table. An empty memo clears the memo flag and sets the
    ''' text to NULL. Other text sets the flag to -1 and stores the text after gf_CleanString.
    ''' </summary>
    Protected Sub lnkSaveMemo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSaveMemo.Click
        Dim ls_type As String = ""
        Dim Sql As String = ""
        ls_type = LblHidden_Type.Text

        If ls_type = "Time" Then
            If txtMemo.Text.Trim = "" Then
                Sql = "UPDATE TimeEntry SET TEMemoExists = 0,TEMemo = NULL WHERE TEID ="
            Else
                Sql = "UPDATE TimeEntry  SET TEMemoExists = -1, TEMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE TEID ="
            End If
        ElseIf ls_type = "Expense" Then
            If txtMemo.Text.Trim = "" Then
                Sql = "UPDATE ExpenseLog  SET ELMemoFlag = 0, ELMemo = NULL WHERE ELID ="
            Else
                Sql = "UPDATE ExpenseLog  SET ELMemoFlag = -1, ELMemo = '" & gf_CleanString(txtMemo.Text) & "' WHERE ELID ="
            End If
        End If

        Dim lg_RecordID As Guid = Guid.Empty
        ' If the hidden ID does not parse, TryParse leaves lg_RecordID as Guid.Empty.
        Guid.TryParse(TxtBxID_Hidden.Text, lg_RecordID)
        ' The SQL provider takes the GUID as a quoted '{...}' string. Other providers get the
        ' {guid {...}} escape form.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            Sql = Sql & "'{" + lg_RecordID.ToString() + "}';"
        Else
            Sql = Sql & " {guid {" + lg_RecordID.ToString() + "}};"

        End If
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), Sql)

        ' Passing True forces a full re-read and recount, so the grid shows the saved memo while
        ' staying on the current page.
        fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, True)

    End Sub

    ''' <summary>
    ''' The link text itself holds the toggle state. Any change to either caption must be made in
    ''' both branches.
    ''' </summary>
    Protected Sub lnkShowFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkShowFilters.Click
        If lnkShowFilters.Text = "Show More Filters" Then
            PanelMoreFilters.Visible = True
            lnkShowFilters.Text = "Hide More Filters"
        Else
            PanelMoreFilters.Visible = False
            lnkShowFilters.Text = "Show More Filters"
        End If
    End Sub

    ''' <summary>
    ''' The column chooser gets two pipe-delimited lists of header texts taken by fixed column
    ''' index. Those indices must follow the grid's column layout.
    ''' </summary>
    Public Sub fp_ShowMoreGridColumns()
        Dim deleteItems As String = ""
        deleteItems = grdReviewer.Columns(15).HeaderText & "|"
        deleteItems = deleteItems & grdReviewer.Columns(16).HeaderText & "|"


        Dim ColumnsNames As String = ""
        ColumnsNames = grdReviewer.Columns(1).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(3).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(4).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(5).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(7).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(8).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(17).HeaderText & "|"
        ColumnsNames = ColumnsNames & grdReviewer.Columns(27).HeaderText & "|"

        ' Without the right to see bill and cost rates, the headers of columns 7 and 8 are
        ' appended a second time. When cost rates are hidden by the ViewState flag, only column 7
        ' is appended again.
        If Session("gi_TEShowBill_CostRates") = False Then
            ColumnsNames = ColumnsNames & grdReviewer.Columns(7).HeaderText & "|"
            ColumnsNames = ColumnsNames & grdReviewer.Columns(8).HeaderText & "|"
            gp_OpenColumnChooser(grdReviewer, Session, Page, "Reviewer", ColumnsNames, deleteItems)

        Else

            If ViewState("gi_TEHideCostRates") = True Then
                ColumnsNames = ColumnsNames & grdReviewer.Columns(7).HeaderText & "|"
                gp_OpenColumnChooser(grdReviewer, Session, Page, "Reviewer", ColumnsNames, deleteItems)
            Else
                gp_OpenColumnChooser(grdReviewer, Session, Page, "Reviewer", ColumnsNames, deleteItems)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Table rows and grid items are paired by index, which relies on the table being in grid
    ''' order. The loop stops at whichever count is smaller.
    ''' </summary>
    Public Sub fp_Bind_LinkFileImage()
        Dim rowCt As Integer = 0
        Dim ls_ID, ls_type As String
        ls_ID = ""
        ls_type = ""
        Dim ImgBtn As WebControls.Image
        Dim entType As Integer
        For rowCt = 0 To _reviewTable.Rows.Count - 1
            If grdReviewer.Items.Count = rowCt Then Exit For

            ls_type = CType(grdReviewer.Items(rowCt).FindControl("LBLType"), Label).Text.Trim()

            Select Case ls_type
                Case "Time"
                    entType = FileAttachmentEntryType.TimeEntry
                    ls_ID = _reviewTable.Rows(rowCt).Item("ID").ToString
                Case "Expense"
                    entType = FileAttachmentEntryType.ExpenseLog
                    ls_ID = _reviewTable.Rows(rowCt).Item("ID").ToString
            End Select

            ImgBtn = CType(grdReviewer.Items(rowCt).FindControl("imgBtnAddLinkFile"), WebControls.Image)
            ' Appending "" turns DBNull into "", so only the stored text "-1" counts as having
            ' linked files. Each such row runs its own count query for the tooltip.
            If _reviewTable.Rows(rowCt).Item("HasLinkedFiles") & "" = "-1" Then
                If Not ImgBtn Is Nothing Then
                    Dim objCount = gf_ExecuteQueryScalar("SELECT count(LinkedFileID) FROM LinkedFiles where LinkedRecordID='" & ls_ID & "' and EntryType=" & entType & ";", CType(Session("cnGlobal"), OleDbConnection))
                    ImgBtn.ImageUrl = "~/images/Buttons/LinkFiles.png"
                    ImgBtn.ToolTip = "Has (" & objCount & ") Linked File(s)"
                    ImgBtn.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & ls_ID & "&Type=" & entType & "','','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Nwnd.focus();")
                End If

            Else
                If Not ImgBtn Is Nothing Then
                    ImgBtn.ImageUrl = "~/images/Buttons/LinkFilesAdd.png"
                    ImgBtn.ToolTip = "Double click to attach a file"
                    Dim teId As TextBox = CType(grdReviewer.Items(rowCt).FindControl("TeEl_ID"), TextBox)
                    If Not teId Is Nothing Then
                        If teId.Text <> "00000000-0000-0000-0000-000000000000" Then
                            ImgBtn.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../FileAttach/FileAttach.aspx?ID=" & ls_ID & "&Type=" & entType & "','','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Nwnd.focus();")
                        End If
                    End If
                End If
            End If

        Next

    End Sub


    ''' <summary>
    ''' The combos are refilled, and the list popups get the new flts flag in their URLs.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFilters.CheckedChanged
        fp_FillFromToCombos()
        fp_setListAttributes()
    End Sub
    ''' <summary>
    ''' ReturnURL is cleared before the filter window opens for txtFrom.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterEmpVen.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtFrom")
    End Sub
    Protected Sub lnkFilterProj_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkFilterProj.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Page, "txtFrom")
    End Sub

    ''' <summary>
    ''' List URLs are rebuilt on every render, so they always carry the current view and filter
    ''' flag. View indices 3, 4 and 6 are the group views; they show the From and To dropdowns in
    ''' place of the text boxes and must match the cases in fp_FillFromToCombos.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        fp_setListAttributes()
        Dim lb_Groups As Boolean = (cmbViewBy.SelectedIndex = 3 Or cmbViewBy.SelectedIndex = 4 Or cmbViewBy.SelectedIndex = 6)
        txtFrom.Visible = Not lb_Groups
        txtTo.Visible = Not lb_Groups
        cmbFrom.Visible = lb_Groups
        cmbTo.Visible = lb_Groups
    End Sub
    ''' <summary>
    ''' Changing the view clears the old range, because IDs from one view have no meaning in
    ''' another.
    ''' </summary>
    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtFrom.Text = ""
        txtTo.Text = ""
        fp_SetCustumLabels()
        fp_FillFromToCombos()
        txtFrom.Focus()
    End Sub
    Protected Sub LnkBtnShowMoreCols_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnShowMoreCols.Click
        fp_ShowMoreGridColumns()
    End Sub
    ''' <summary>
    ''' Index 3 loads employee groups that are not vendor groups (IsVendorGroup 0), index 4 loads
    ''' vendor groups (-1), and index 6 loads project groups. Both combos are cleared before the
    ''' early exit, so every other view leaves them empty.
    ''' </summary>
    Private Sub fp_FillFromToCombos()
        Dim ls_sql As String = ""
        Select Case cmbViewBy.SelectedIndex
            Case 3
                ls_sql = "SELECT EGID, EGName FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup = 0 ORDER BY EGID"
            Case 4
                ls_sql = "SELECT EGID, EGName FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup = -1 ORDER BY EGID"
            Case 6
                ls_sql = "SELECT PGID, PGName FROM ProjectGroup WHERE IsInActive = 0 ORDER BY PGID"
        End Select
        cmbFrom.Items.Clear()
        cmbTo.Items.Clear()
        If ls_sql = "" Then Exit Sub
        ' A blank first entry lets no group be selected. The other entries read "ID |. Name", so
        ' ID G1 named Sales shows as "G1 |. Sales".
        cmbFrom.Items.Add("")
        cmbTo.Items.Add("")
        For Each dr As DataRow In gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql).Rows
            cmbFrom.Items.Add(dr(0) & " |. " & dr(1))
            cmbTo.Items.Add(dr(0) & " |. " & dr(1))
        Next
    End Sub
    ''' <summary>
    ''' Maps the view index to the txtBx and ReqObj query values of the list popup. Index 0, and any
    ''' index not listed, uses "2&amp;ReqObj=1".
    ''' </summary>
    Private Sub fp_setListAttributes()
        Dim ls_List As String = "2&ReqObj=1"
        Select Case cmbViewBy.SelectedIndex
            Case 1 : ls_List = "1&ReqObj=0"
            Case 2 : ls_List = "1&ReqObj=2"
            Case 3 : ls_List = "6&ReqObj=0"
            Case 4 : ls_List = "26&ReqObj=0"
            Case 5 : ls_List = "1&ReqObj=1"
            Case 6 : ls_List = "9&ReqObj=0"
        End Select
        ' chkFilters.Checked is written into the URL as "True" or "False". Both popups use the
        ' window name List_Form, so a second click reuses the open window.
        imgListFrom.Attributes("onclick") = "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & ls_List & "&reqtextbxName=txtFrom&flts=" & chkFilters.Checked & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();"
        imgListTo.Attributes("onclick") = "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & ls_List & "&reqtextbxName=txtTo&flts=" & chkFilters.Checked & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();"
    End Sub
    ''' <summary>
    ''' The date parts are converted implicitly to unpadded text, so month 3 selects "3". The
    ''' dropdown values must use the same unpadded form that fp_GetLastUserInfo also sets.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

End Class
End Namespace
