' Works out billable status, submits a vendor bill, and imports unbilled time and expense records
' into a bill. fp_getBillableStatus2 takes the billable flag from project controls first, then
' from the item itself, and then lets employee controls override it. The item text box handler
' uses that result to set the billable and extra-work checkboxes. Submitting reads the bill by its
' number, stores several values in session state and redirects to the shared submit form. The
' import popup lists the vendor's posted, unbilled records that are not yet on a bill, and its OK
' handlers pass the checked IDs on and re-enable the panels that the popup disabled.
#Region "  Imports  "

Imports System.Data.OleDb
Imports System.Web.UI.WebControls

#End Region
Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region " VARIABLES & ENTITIES "
    'Add any global variables for the form here

#End Region

#Region " BILLABLE ALGORITHMS "
    ''' <summary>
    ''' Returns "-1" for billable and "0" otherwise, never any other value, so callers can convert
    ''' the result straight to Boolean. tbl selects the activity (control type 2) or expense
    ''' (control type 3) tables, compared without regard to case.
    ''' </summary>
    Private Function fp_getBillableStatus2(ByVal pID As String, ByVal tbl As String, ByVal sProjectID As String) As String
        ' These flags start False and are set only when a matching control set exists, so they
        ' select which query's result counts.
        Dim bProjectControlFound As Boolean
        Dim bEmployeeControlFound As Boolean
        Dim iBillable As String
        Try
            Dim sSQL As String = ""
            ' Strips a "|." suffix that may follow the ID, for example "ACT01 |.Design" becomes
            ' "ACT01". A "|." at position 0 is not stripped, because the test needs an index
            ' greater than zero.
            If (pID.IndexOf("|.") > 0) Then
                pID = pID.Substring(0, pID.IndexOf("|.")).Trim()
            End If
            ' Single quotes are doubled because the IDs are concatenated into SQL literals.
            pID = Replace(pID, "'", "''")
            sProjectID = Replace(sProjectID, "'", "''")
            Select Case (tbl.ToUpper)
                Case ("ACTIVITY") : Dim Temp As String
                    sSQL = "SELECT Count(ProjectID) FROM ProjectControl "
                    sSQL = sSQL & "WHERE ProjectID = '" & sProjectID & "' AND "
                    sSQL &= "ControlType = 2;"
                    Temp = ControlHoursChecker.gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                    ' A count other than empty or "0" means the project restricts this item type.
                    ' In that case billable is read from the project's own control row for the
                    ' item, not from the item.
                    If Temp <> "" And Temp <> "0" Then
                        bProjectControlFound = True
                        sSQL = "SELECT ProjectControl.Billable FROM Activity INNER JOIN "
                        sSQL &= " ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        sSQL &= " WHERE (ProjectControl.ControlType=2 AND projectControl.ProjectID='" & sProjectID & "' AND Activity.ActivityID='" & pID & "');"
                    Else
                        ' With no project controls, the item's own billable column decides.
                        sSQL = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    End If
                Case ("EXPENSE") : Dim Temp As String
                    sSQL = "SELECT Count(ProjectID) FROM ProjectControl "
                    sSQL = sSQL & "WHERE ProjectID = '" & sProjectID & "' AND "
                    sSQL &= "ControlType = 3;"
                    Temp = ControlHoursChecker.gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                    If Temp <> "" And Temp <> "0" Then
                        bProjectControlFound = True
                        sSQL = "SELECT ProjectControl.Billable FROM EXPENSE INNER JOIN "
                        sSQL &= " ProjectControl ON EXPENSE.ExpID = ProjectControl.ControlID "
                        sSQL &= " WHERE (ProjectControl.ControlType=3 AND ProjectControl.ProjectID='" & sProjectID & "' AND EXPENSE.ExpID ='" & pID & "');"
                    Else
                        sSQL = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
            End Select

            ' The project has controls, but this item may not be among them. An empty result falls
            ' back to the item's own flag, so an item missing from the list is not simply treated
            ' as unbillable.
            If bProjectControlFound = True Then
                If (ControlHoursChecker.gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))) = "" Then
                    If tbl.ToUpper = "ACTIVITY" Then
                        sSQL = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    ElseIf tbl.ToUpper = "EXPENSE" Then
                        sSQL = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
                End If
            End If

            ' Normalises the result. An empty result becomes "0" and any nonzero value becomes
            ' "-1", so a stored "1" also reads as billable.
            iBillable = ControlHoursChecker.gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            If iBillable = "" Then
                iBillable = "0"
            End If
            If iBillable <> "0" Then
                iBillable = "-1"
            End If
            ' Employee controls are checked only when security is on, the skip setting is off, and
            ' the user is not SUPERVISOR. The comparison is case-insensitive because of ToUpper.
            If (Session("giVB_SkipEmployeeControl") = False) And (Session("gb_SecurityOn") = True) And (Session("gs_UserID").ToUpper <> "SUPERVISOR") Then

                Select Case (tbl.ToUpper)
                    Case ("ACTIVITY") : Dim Temp As String
                        Temp = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        Temp += "WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND "
                        Temp &= "ControlType = 2;"
                        Temp = ControlHoursChecker.gf_ExecuteQueryScalar(Temp, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                        ' As with projects, a nonzero count means this user has controls for the
                        ' item type, and the query then targets the user's control row for this
                        ' item.
                        If Temp <> "" And Temp <> "0" Then
                            bEmployeeControlFound = True
                            sSQL = "SELECT EmployeeControl.Billable FROM Activity INNER JOIN "
                            sSQL &= " EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                            sSQL += " WHERE (EmployeeControl.ControlType=2 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND Activity.ActivityID='" & pID & "');"
                        End If
                    Case ("EXPENSE") : Dim Temp As String
                        Temp = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        Temp += "WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND "
                        Temp &= "ControlType = 3;"
                        Temp = ControlHoursChecker.gf_ExecuteQueryScalar(Temp, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                        If Temp <> "" And Temp <> "0" Then
                            bEmployeeControlFound = True
                            sSQL = "SELECT EmployeeControl.Billable FROM EXPENSE INNER JOIN "
                            sSQL &= " EmployeeControl ON EXPENSE.ExpID = EmployeeControl.ControlID "
                            sSQL += " WHERE (EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND EXPENSE.ExpID ='" & pID & "');"
                        End If
                End Select
                ' An employee control row for the item overrides the project/item result. If the
                ' user has controls but none for this item, the earlier value is kept.
                If bEmployeeControlFound = True Then
                    If ControlHoursChecker.gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection)) <> "" Then
                        iBillable = ControlHoursChecker.gf_ExecuteQueryScalar(sSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                        If iBillable <> "0" Then
                            iBillable = "-1"
                        End If
                        Return iBillable
                    End If
                End If
            End If
            Return iBillable
        Catch ex As Exception
            ' A bare Throw re-raises the original exception with its stack trace intact, so query
            ' failures reach the calling event handler.
            Throw
        End Try
    End Function

#End Region

#Region " Control Events "

    ''' <summary>
    ''' When the project and item are both filled, an expense item's extra-work box is unchecked if
    ''' the project's ExpPartofContract is "-1"; otherwise it follows the expense's billable status.
    ''' A service item only has the box enabled, and its checked state is left as it was. Rates are
    ''' recalculated and focus moves to the description. The billable box is then set from the
    ''' activity or expense rules according to the service flag.
    ''' </summary>
    Protected Sub txtActivity_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtActivity.TextChanged
        ' A typed item is a service when it is an activity, as the lookup list would mark it.
        If txtActivity.Text.Trim <> "" Then chkdServiceOrExp.Checked = (fp_ExpenseOrService(txtActivity.Text.Trim) = 1)
        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            If chkdServiceOrExp.Checked Then
                chkXtra.Enabled = True                
            ElseIf chkdServiceOrExp.Checked = False Then
                chkXtra.Enabled = True
                Dim sSQLSelect As String = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & Replace(txtProj.Text, "'", "''") & "'"
                If gf_ExecuteQueryScalar(sSQLSelect, CType(Session("CnGlobal"), OleDb.OleDbConnection)) = "-1" Then
                    chkXtra.Checked = False
                Else
                    ' The "-1"/"0" string converts implicitly to Boolean, so "-1" checks the box
                    ' and "0" clears it.
                    If fp_getBillableStatus2(pID:=txtActivity.Text, tbl:="Expense", sProjectID:=txtProj.Text) Then
                        chkXtra.Checked = True
                    Else
                        chkXtra.Checked = False
                    End If
                End If
            End If

        End If
        If txtProj.Text.Trim <> "" And txtActivity.Text.Trim <> "" Then
            ' Rates are refreshed only when both project and item are known, because both feed the
            ' rate lookup.
            fp_HandleSFS_EFSRates()
            TxtDescription.Focus()
        End If
        If txtActivity.Text.Trim <> "" Then
            If chkdServiceOrExp.Checked Then
                ' The project text may be empty here. The project-control count then matches no
                ' rows, and only the item and employee rules apply.
                chkBillable.Checked = fp_getBillableStatus2(pID:=txtActivity.Text, tbl:="Activity", sProjectID:=txtProj.Text)
            Else
                chkBillable.Checked = fp_getBillableStatus2(pID:=txtActivity.Text, tbl:="Expense", sProjectID:=txtProj.Text)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does nothing unless the bill number matches a VendorBill row. The session keys set below
    ''' carry the bill context into SubmitForm.aspx alongside the query string values.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        Dim pVBApprovalStaus As String = ""
        Dim pVBApprovedBy As String = ""
        Dim pVBGuidID As String = ""
        Dim pVBSubmittedBy As String = ""
        If fp_GetVBStatus(pVBApprovalStaus, pVBApprovedBy, pVBGuidID, pVBSubmittedBy) Then
            If txtVendorID.Text.Trim <> "" Then
                ' Looks up whom the vendor, stored as an employee, submits to, so the submit form
                ' can use it.
                Session("SubmitTowhome") = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID = '" & Replace(txtVendorID.Text.Trim, "'", "''") & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            End If
            Session("CurrentVbID") = txtBillNo.Text
            Session("FROM_VB") = True
            Session("ShowtheSubmitedOneVB") = txtBillNo.Text
            Response.Redirect("../TimeExpense/SubmitForm.aspx?pVB_GuidID=" & pVBGuidID & "&pVB_ApprovalStatus=" & pVBApprovalStaus & "&pVB_ApprovedBy=" & Server.UrlEncode(pVBApprovedBy.ToString) & "&pVB_SubmittedBy=" & Server.UrlEncode(pVBSubmittedBy.ToString) & "&pVB_VendorID=" & Server.UrlEncode(txtVendorID.Text.Trim) & "&pCalledFrmVB=VB")
        End If
    End Sub
    ''' <summary>
    ''' Fills the four ByRef values from the VendorBill row whose BillNumber equals the bill number
    ''' text box. Returns True only when at least one row is read, and False when there are no rows
    ''' or the query fails. If several rows match, the last one read supplies the values.
    ''' </summary>
    Private Function fp_GetVBStatus(ByRef pVBApprovalStaus As String, ByRef pVBApprovedBy As String, ByRef pVBGuidID As String, ByRef pVBSubmittedBy As String) As Boolean
        Dim dreader As OleDb.OleDbDataReader = Nothing
        Dim myCommand As OleDb.OleDbCommand = Nothing
        Dim sSQLGetVB As String = "select ApprovalStatus,ApprovedBy,VendorBillID,SubmittedBy from VendorBill where BillNumber=?"
        myCommand = New OleDb.OleDbCommand(sSQLGetVB, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        ' OleDb binds "?" placeholders by position, so the parameter name here does not affect the
        ' binding.
        myCommand.Parameters.AddWithValue("@BillNumber", txtBillNo.Text)

        Try
            ' Execute the Query
            dreader = myCommand.ExecuteReader()
            If dreader.HasRows Then
                Do While dreader.Read()
                    ' Appending "" turns a DBNull column into an empty string before CStr, so null
                    ' columns do not throw.
                    pVBApprovalStaus = CStr(dreader("ApprovalStatus") & "")
                    pVBApprovedBy = CStr(dreader("ApprovedBy") & "")
                    pVBGuidID = dreader("VendorBillID").ToString
                    pVBSubmittedBy = CStr(dreader("SubmittedBy") & "")
                    fp_GetVBStatus = True
                Loop
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ' The reader is closed in every outcome so the shared session connection can run later
            ' commands.
            If dreader IsNot Nothing Then dreader.Close()
            dreader = Nothing
        End Try
    End Function
    Protected Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click
        ' cmdSubmit_Click does not read sender or e, so passing Nothing is enough to reuse it.
        cmdSubmit_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Splits the checked rows of gridVendorBills into time-entry IDs (service rows) and
    ''' expense-log IDs. It stores both arrays in session state and redirects to the submit form in
    ''' filtered mode.
    ''' </summary>
    Private Sub fp_SubmitAll()
        Me.MaintainScrollPositionOnPostBack = False
        Dim countTE As Integer = 0
        Dim countEL As Integer = 0

        ' An empty grid leaves the earlier session selections untouched and does nothing.
        If gridVendorBills.Items.Count = 0 Then
            Exit Sub
        End If

        ' Earlier selections are cleared first, so an early exit below leaves no stale IDs for the
        ' submit form.
        Session("SubmitTEIDs") = Nothing
        Session("SubmitFilterOn") = Nothing
        Session("SubmitELIDs") = Nothing

        ' Both arrays are sized to the grid's row count, the most that can be selected, and are
        ' trimmed after the loop.
        Dim TEIDs(gridVendorBills.Items.Count - 1) As String
        Dim ELIDs(gridVendorBills.Items.Count - 1) As String

        Dim item As DataGridItem
        For Each item In Me.gridVendorBills.Items
            Dim chk As CheckBox
            ' The selection checkbox is expected to be the second control in the second cell; the
            ' cast fails if the column layout changes.
            chk = CType(item.Cells(1).Controls(1), CheckBox)
            If chk.Checked Then
                Dim chkService As CheckBox
                chkService = CType(item.FindControl("chkService"), CheckBox)
                If chkService.Checked Then
                    ' The record ID is read from the text of the eleventh cell.
                    TEIDs(countTE) = item.Cells(10).Text
                    countTE = countTE + 1
                Else
                    ELIDs(countEL) = item.Cells(10).Text
                    countEL = countEL + 1
                End If
            End If
        Next
        ' ReDim Preserve to count - 1 trims the unused slots. For example, 3 rows with 1 service
        ' selected leave TEIDs of length 1, and a count of 0 gives an empty array of length 0.
        ReDim Preserve TEIDs(countTE - 1)
        ReDim Preserve ELIDs(countEL - 1)
        ' Both arrays empty means nothing was checked, so the user is alerted and no redirect
        ' happens.
        If TEIDs.Length < 1 And ELIDs.Length < 1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('None of the time or expense records have been selected.'); </script>")
            Exit Sub
        End If
        Session.Add("SubmitTEIDs", TEIDs)
        Session.Add("SubmitELIDs", ELIDs)
        Session.Add("SubmitFilterOn", True)
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("..\TimeExpense\SubmitForm.aspx?PSubmit=FrmVendorBill")

    End Sub

    ''' <summary>
    ''' Loads the unbilled records and shows the import popup at a fixed position. The three main
    ''' panels are disabled so only the popup can be used until it is closed or confirmed.
    ''' </summary>
    Protected Sub cmdTD_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTD.Click
        fp_fillTEGrid()
        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False

    End Sub

    Protected Sub lnkTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_fillTEGrid()
        pnlfrmTE.Visible = True
        pnlfrmTE.Style.Add("top", "150px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False

    End Sub

    ''' <summary>
    ''' Closes the popup without importing and re-enables the panels that cmdTD_Click and
    ''' lnkTD_Click disabled.
    ''' </summary>
    Protected Sub btnCloseTE_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCloseTE.Click
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    Protected Sub lnkCloseTE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCloseTE.Click
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
    End Sub

    Protected Sub btnOkTE_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnOkTE.Click
        ' Blocks the import when importing is not allowed, or when the bill's approval status is
        ' "2" and editing approved bills is not allowed. The panels are restored so the page is
        ' not left disabled.
        If Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill  , Please contact your System Administrator.'); </script>")
            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            Exit Sub
        End If
        Dim StrTEList As String = ""
        ' The import runs only when the hidden field holds "True". Otherwise the popup just closes
        ' and the add step below still runs.
        If HiddenFieldUnbilledTE.Value = "True" Then
            Try
                Dim x As Short
                For x = 0 To grdFrmTE.Items.Count - 1
                    Dim chkSel As CheckBox
                    chkSel = CType(grdFrmTE.Items(x).Cells(0).FindControl("chkSel"), CheckBox)
                    If chkSel.Checked Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            ' Each checked row's ID from the seventh cell is wrapped in braces,
                            ' with quotes added for the SQL provider. For example, IDs A and B
                            ' give '{A}','{B}' under SQL and {A},{B} otherwise.
                            StrTEList = StrTEList + "'{" + grdFrmTE.Items(x).Cells(6).Text + "}',"
                        Else
                            StrTEList = StrTEList + "{" + grdFrmTE.Items(x).Cells(6).Text + "},"
                        End If
                    End If
                Next
                ' True whenever at least one row was checked. The trailing comma is then dropped,
                ' so "{A},{B}," becomes "{A},{B}".
                If Not (StrTEList.Trim = "") Or Not (StrTEList.Length = 0) Then
                    StrTEList = StrTEList.Remove(StrTEList.Length - 1, 1)
                    fp_fillItemReceivedFrmUnbilledTE(StrTEList)
                End If
            Catch ex As Exception
                ' On failure the handler exits before the popup closes, so the user stays in the
                ' popup with the alert.
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The selected time or expense records could not be imported.'); </script>")
                Exit Sub
            End Try
        End If
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        ' After the popup closes, the add step runs and the edit panel is hidden, leaving the page
        ' ready for a new line.
        btnAdd_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' Mirrors btnOkTE_Click for the link button, including the permission check, the ID-list
    ''' format and the panel restore.
    ''' </summary>
    Protected Sub lnkOkTE_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkOkTE.Click
        If Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            pnlfrmTE.Visible = False
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            Exit Sub
        End If
        Dim StrTEList As String = ""
        If HiddenFieldUnbilledTE.Value = "True" Then
            Try
                Dim x As Short
                For x = 0 To grdFrmTE.Items.Count - 1
                    Dim chkSel As CheckBox
                    chkSel = CType(grdFrmTE.Items(x).Cells(0).FindControl("chkSel"), CheckBox)
                    If chkSel.Checked Then
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            StrTEList = StrTEList + "'{" + grdFrmTE.Items(x).Cells(6).Text + "}',"
                        Else
                            StrTEList = StrTEList + "{" + grdFrmTE.Items(x).Cells(6).Text + "},"
                        End If
                    End If
                Next
                ' Unlike the image-button path, this has no empty check. With no row checked,
                ' Remove gets -1 and throws, and the user is told that nothing was imported.
                StrTEList = StrTEList.Remove(StrTEList.Length - 1, 1)
                fp_fillItemReceivedFrmUnbilledTE(StrTEList)
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The selected time or expense records could not be imported.'); </script>")
                Exit Sub
            End Try
        End If
        pnlfrmTE.Visible = False
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        btnAdd_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' Binds the import grid to a UNION ALL of the vendor's expense-log rows (Type '0') and time
    ''' entries (Type '1'). It includes only records that are posted, have a bill status that is
    ''' null, empty or 'N', and have no VendorBillID yet. Cost and units come from ELCost/ELUnits
    ''' for expenses and from TECostRate/TEHours for time.
    ''' </summary>
    Private Sub fp_fillTEGrid()
        Try
            Dim sSql As String
            sSql = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID, ExpenseLog.ProjectID as ProjectID, "
            sSql = sSql + "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            sSql = sSql + "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            sSql = sSql + "'0' AS Type,ExpenseLog.ELXtra as Xtra "
            sSql = sSql + "FROM ExpenseLog "
            sSql = sSql + "WHERE ExpenseLog.EmployeeID ='" + Replace(txtVendorID.Text, "'", "''") + "' AND  (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            sSql = sSql + "UNION ALL "
            sSql = sSql + "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,TimeEntry.ProjectID as "
            sSql = sSql + "ProjectID, TimeEntry.TEDescription as Description,  "
            sSql = sSql + "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            sSql = sSql + "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            sSql = sSql + " '1' AS Type,TimeEntry.TEXtraWork as Xtra FROM  "
            sSql = sSql + "TimeEntry "
            sSql = sSql + "WHERE TimeEntry.EmployeeID ='" + Replace(txtVendorID.Text, "'", "''") + "' AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null"

            Dim dtTable As DataTable
            ' The row cap is taken from the session's MaximumRecords setting.
            dtTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 0, 10, Session("MaximumRecords"), True)

            grdFrmTE.DataSource = dtTable
            grdFrmTE.DataBind()

            ' The first row is selected and checked, so confirming the popup right away imports at
            ' least that record.
            If grdFrmTE.Items.Count > 0 Then
                grdFrmTE.SelectedIndex = 0
                Dim chk As CheckBox
                chk = CType(grdFrmTE.Items(0).FindControl("chkSel"), CheckBox)
                chk.Checked = True
            End If
        Catch ex As Exception
            ' On failure the grid is cleared so no rows from an earlier load stay visible, and the
            ' user is alerted.
            grdFrmTE.DataSource = Nothing
            grdFrmTE.DataBind()
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('The unbilled time and expense records could not be loaded.'); </script>")
        End Try
    End Sub



#End Region

End Class
End Namespace
