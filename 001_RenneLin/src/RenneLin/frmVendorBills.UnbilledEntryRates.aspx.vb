' Links selected unbilled time entries and expense-log rows to the vendor bill whose number is in
' txtBillNo, and fills rate, amount and billable defaults on the entry form.
' fp_fillItemReceivedFrmUnbilledTE checks a comma-separated GUID list with fp_IsGuidList and reads
' both tables in one UNION ALL query. It then calls fp_AddinVendorBillTable, writes the bill's
' VendorBillID onto each row and refreshes the grid. For rates, fp_HandleSFS_EFSRates calls
' fp_getRatesfromSFS for services or fp_getRatesfromEFS for expenses; each tries the project's
' active fee schedule first and then the Activity or Expense table. Shared state lives in Session
' (connection "cnGlobal", "gs_DataProvider", "giVB_AllowUpdate") and in the page's controls.
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

#Region "Protected Controls"

#End Region
#Region " Start - Unbilled Time Entries & Expenses "

#Region "Select TimeEntry"

    ''' <summary>
    ''' GuIDsSelected is pasted unchanged into both IN (...) lists, so it must be a comma list of
    ''' GUIDs, bare or in single quotes. The method ends by showing the bill's lines through
    ''' fp_fillGrid.
    ''' </summary>
    Private Sub fp_fillItemReceivedFrmUnbilledTE(ByVal GuIDsSelected As String)
        Try
            Dim sSQL As String = ""
            Dim VendorBillID As String = ""

            ' An empty list, or one with any entry that is not a GUID, ends the method quietly
            ' with nothing queried or updated.
            If GuIDsSelected = "" Then Exit Sub
            If Not fp_IsGuidList(GuIDsSelected) Then Exit Sub
            ' Both SELECTs return the same columns in the same order so UNION ALL can stack them.
            ' IsService and Type are '0' for expense rows and '1' for time entries. Units is
            ' ELUnits or TEHours, and Cost is ELCost or TECostRate.
            sSQL = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            sSQL = sSQL & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            sSQL = sSQL & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            sSQL = sSQL & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELXtra AS Xtra, ApprovedBy, ApprovalStatus, ELPosted as Approved,EmployeeID  "
            sSQL = sSQL & "FROM ExpenseLog "
            sSQL = sSQL & "WHERE ExpenseLog.ELID  in (" & GuIDsSelected & ")"
            sSQL += "UNION ALL "
            sSQL += "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            sSQL += "ProjectID, TimeEntry.TEDescription as Description,  "
            sSQL += "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            sSQL += "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            sSQL += "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEXtraWork AS Xtra, ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID FROM  "
            sSQL += "TimeEntry "
            sSQL = sSQL & "WHERE TimeEntry.TEID  in (" & GuIDsSelected & ");"

            Dim dt As DataTable = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 1, 10, Session("MaximumRecords"), True)

            ' The DataTable evaluates this expression column per row, so Amount needs no SQL. For
            ' example, 2.5 hours at a cost rate of 40 gives 100.
            Dim sAmount As String = "Units*Cost"
            Dim dc As DataColumn = New DataColumn("Amount", _
            System.Type.GetType("System.Double"), sAmount)
            dt.Columns.Add(dc)
            ' This must run before any row is stamped. If it leaves blnIsClosed set, the method
            ' returns before any update and before the grid refresh.
            fp_AddinVendorBillTable()
            If blnIsClosed Then
                Exit Sub
            End If
            ' The bill number has its single quotes doubled before it is embedded in the query.
            VendorBillID = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
            Dim indx As Integer
            For indx = 0 To dt.Rows.Count - 1
                ' IsService comes back as the text '0' or '1'. Assigning it to an Integer lets the
                ' branches below compare numbers.
                Dim i As Integer = dt.Rows(indx).Item("IsService")
                dt.Rows(indx).Item("IsService") = i
                If i = 0 Then
                    ' For the JET provider, both GUIDs are written as braced literals such as
                    ' '{…}'. Other providers get the bare GUID text.
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSQL = "UPDATE ExpenseLog SET "
                        sSQL += "VendorBillID = '{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                        sSQL += " WHERE ELID ='{" & dt.Rows(indx).Item("gID").ToString & "}';"
                    Else
                        sSQL = "UPDATE ExpenseLog SET "
                        sSQL += "VendorBillID = '" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "' "
                        sSQL += " WHERE ELID ='" & dt.Rows(indx).Item("gID").ToString & "';"
                    End If
                    Try
                        ' Exit Sub leaves the whole method, not just this row. When updates are
                        ' not allowed, no later row is stamped and the grid is not refreshed.
                        If Session("giVB_AllowUpdate") = False Then Exit Sub
                        ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                    Catch ex As Exception
                        Exit Try
                    End Try
                ElseIf i = 1 Then
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        sSQL = "UPDATE TimeEntry SET "
                        sSQL += "VendorBillID = '{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                        sSQL += " WHERE TEID ='{" & dt.Rows(indx).Item("gID").ToString & "}';"
                    Else
                        sSQL = "UPDATE TimeEntry SET "
                        sSQL += "VendorBillID = '" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "' "
                        sSQL += " WHERE TEID ='" & dt.Rows(indx).Item("gID").ToString & "';"
                    End If
                    Try
                        If Session("giVB_AllowUpdate") = False Then Exit Sub
                        ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                    Catch ex As Exception
                        Exit Try
                    End Try
                End If
            Next
            ' The bill ID is read again by number and passed to fp_fillGrid, so the grid includes
            ' the rows just linked.
            VendorBillID = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
            fp_fillGrid(VendorBillID, 0)
        Catch ex As Exception
            ' Throw with no argument rethrows the original exception and keeps its stack trace.
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Splits on commas, trims each piece and strips one pair of surrounding single quotes before
    ''' Guid.TryParse. One bad piece returns False. An empty string also returns False, because
    ''' Split yields a single empty item that does not parse. A list ending in a comma fails the
    ''' same way.
    ''' </summary>
    Private Function fp_IsGuidList(ByVal sList As String) As Boolean
        For Each sItem As String In sList.Split(","c)
            Dim sID As String = sItem.Trim()
            If sID.Length >= 2 AndAlso sID.StartsWith("'") AndAlso sID.EndsWith("'") Then
                sID = sID.Substring(1, sID.Length - 2)
            End If
            Dim gID As Guid
            If Not Guid.TryParse(sID, gID) Then Return False
        Next
        Return True
    End Function


    ''' <summary>
    ''' Stamps each row of dt with the VendorBillID of the bill in txtBillNo. fp_ExpenseOrService on
    ''' ItemID decides the table: 0 means ExpenseLog and 1 means TimeEntry; any other value skips
    ''' the row. This method does not check giVB_AllowUpdate and does not refresh the grid. dt is
    ''' only read.
    ''' </summary>
    Private Sub fp_SaveAndAppendToGridUnbilledTEndEX(ByRef dt As DataTable)
        Dim sSQL As String = ""
        Dim VendorBillID As String = ""

        Dim indx As Integer
        For indx = 0 To dt.Rows.Count - 1
            Dim Exp_Svc As Integer = fp_ExpenseOrService(dt.Rows(indx).Item("ItemID").ToString)
            If Exp_Svc = 0 Then

                ' In this method, both provider branches put braces around the bill ID. The
                ' non-JET branch compares the row ID as a braced value with no quotes.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = "UPDATE ExpenseLog SET "
                    sSQL += "VendorBillID = '{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL += " WHERE ELID ='{" & dt.Rows(indx).Item("gID").ToString & "}';"
                Else
                    sSQL = "UPDATE ExpenseLog SET "
                    sSQL += "VendorBillID = '{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL += " WHERE ELID ={" & dt.Rows(indx).Item("gID").ToString & "};"
                End If

                ' As in the other stamping loop, a failed update is swallowed and the next row is
                ' tried.
                Try
                    ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                Catch ex As Exception
                    Exit Try
                End Try
            ElseIf Exp_Svc = 1 Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    sSQL = "UPDATE TimeEntry SET "
                    sSQL += "VendorBillID = '{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL += " WHERE TEID ='{" & dt.Rows(indx).Item("gID").ToString & "}';"
                Else
                    sSQL = "UPDATE TimeEntry SET "
                    sSQL += "VendorBillID = '{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}' "
                    sSQL += " WHERE TEID ={" & dt.Rows(indx).Item("gID").ToString & "};"
                End If

                Try
                    ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSQL)
                Catch ex As Exception
                    Exit Try
                End Try
            End If
        Next
    End Sub


#End Region
    ''' <summary>
    ''' Gets service rates for a project, employee and activity. It returns True when the project's
    ''' fee schedule supplies them. Otherwise it reads AC_BillRate and AC_CostRate from Activity and
    ''' returns False. If an exception is caught, the result is the default False, and billRate and
    ''' CostRate may be partly set or left as the caller passed them.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double) As Boolean
        Dim qSFS As String

        Dim selectCommand As OleDbCommand
        Dim rateReader As OleDbDataReader

        Try
            ' The join yields the project's FSID only when its fee schedule's status is not
            ' 'InActive'.
            qSFS = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            qSFS = qSFS & " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            qSFS = qSFS & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "

            Dim iFSSID As Object = ControlHoursChecker.gf_ExecuteQueryScalar(qSFS, Session("cnGlobal"))

            If iFSSID <> "" Then
                ' A detail row matches when its activity equals ActivityId directly or through its
                ' activity group, and its employee matches directly or through its employee group.
                ' Only FSBillRate and FSCostRate are read from the result.
                qSFS = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                qSFS = qSFS & "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,"
                qSFS = qSFS & "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                qSFS = qSFS & "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                qSFS = qSFS & "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                qSFS = qSFS & " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                qSFS = qSFS & "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                qSFS = qSFS & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                qSFS = qSFS & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                qSFS = qSFS & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                qSFS = qSFS & " WHERE ((FSID = '" & iFSSID.ToString & "') "
                qSFS = qSFS & " AND ((fsd.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "' OR "
                qSFS = qSFS & "ActivityGroupDetail.ActivityID = '" & Replace(Trim(ActivityId), "'", "''") & "') AND "
                qSFS = qSFS & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                qSFS = qSFS & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "')));"

                selectCommand = New OleDbCommand(qSFS, Session("cnGlobal"))
                rateReader = selectCommand.ExecuteReader()

                ' The Return inside the loop means only the first matching row counts. The Finally
                ' block still closes the reader.
                While rateReader.Read()
                    billRate = rateReader.Item("FSBillRate")
                    CostRate = rateReader.Item("FSCostRate")
                    Return True
                End While
                ' The reader has to be closed before the fallback command runs on the same
                ' connection, because ADO.NET allows only one open reader per connection.
                rateReader.Close()
            End If
            qSFS = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & Replace(ActivityId, "'", "''") & "'"
            selectCommand = New OleDbCommand(qSFS, Session("cnGlobal"))
            rateReader = selectCommand.ExecuteReader()
            ' Every Activity row overwrites the rates, so the last row wins. If no row matches,
            ' the ByRef values keep whatever the caller passed in.
            While rateReader.Read()
                billRate = rateReader.Item("AC_BillRate")
                CostRate = rateReader.Item("AC_CostRate")

            End While
            ' False is returned even when the Activity table supplied rates, so False means "not
            ' from the fee schedule", not "no rates found".
            Return False
        Catch ex As Exception

        Finally
            ' rateReader is Nothing here only if an exception came before the first ExecuteReader.
            If rateReader IsNot Nothing Then rateReader.Close()
        End Try
    End Function

    ''' <summary>
    ''' Expense counterpart of fp_getRatesfromSFS. From a matching FeeScheduleDetailExp row it takes
    ''' Amount as billRate, ExpCost as CostRate, FSExpMarkup, the three tax rates and Reimbursable,
    ''' then returns True. Otherwise it falls back to the Expense table and returns False.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ExpenseId As String, _
                                        ByRef billRate As Double, ByRef CostRate As Double, ByRef MU As Double, _
                                        ByRef TAx1 As Double, ByRef tax2 As Double, ByRef tax3 As Double, ByRef Reimbur As Integer) As Boolean
        Dim qSFS As String

        Dim selectCommand As OleDbCommand
        Dim rateReader As OleDbDataReader

        Try
            ' Only a project whose expense fee schedule has a status other than 'inactive' yields
            ' an FSExpID.
            qSFS = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            qSFS = qSFS & " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'inactive' "
            qSFS = qSFS & " and Project.ProjectID='" & Replace(sProjectID, "'", "''") & "') "
            Dim iFSSID As Object = ControlHoursChecker.gf_ExecuteQueryScalar(qSFS, Session("cnGlobal"))

            If iFSSID <> "" Then
                qSFS = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                qSFS = qSFS & "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                qSFS = qSFS & "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                qSFS = qSFS & " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                qSFS = qSFS & "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                qSFS = qSFS & "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                qSFS = qSFS & "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                qSFS = qSFS & "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                ' Matching follows the service lookup: expense directly or through its expense
                ' group, and employee directly or through its employee group.
                qSFS = qSFS & " WHERE ((FSExpID = '" & iFSSID.ToString & "') "
                qSFS = qSFS & " AND ((fsd.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "' OR "
                qSFS = qSFS & "ExpenseGroupDetail.ExpID = '" & Replace(Trim(ExpenseId), "'", "''") & "') AND "
                qSFS = qSFS & "(fsd.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "' OR "
                qSFS = qSFS & "EmployeeGroupDetail.EmployeeID = '" & Replace(Trim(sEmployeeID), "'", "''") & "')));"

                selectCommand = New OleDbCommand(qSFS, Session("cnGlobal"))
                rateReader = selectCommand.ExecuteReader()

                While rateReader.Read()
                    billRate = rateReader.Item("Amount")
                    CostRate = rateReader.Item("ExpCost")
                    MU = rateReader.Item("FSExpMarkup")
                    ' A null tax rate becomes 0 before it is stored in the Double. IIf evaluates
                    ' both arms, which is harmless here because reading a DBNull item does not
                    ' throw.
                    TAx1 = IIf(IsDBNull(rateReader.Item("Tax1_Rate")), 0, rateReader.Item("Tax1_Rate"))
                    tax2 = IIf(IsDBNull(rateReader.Item("Tax2_Rate")), 0, rateReader.Item("Tax2_Rate"))
                    tax3 = IIf(IsDBNull(rateReader.Item("Tax3_Rate")), 0, rateReader.Item("Tax3_Rate"))
                    Reimbur = rateReader.Item("Reimbursable")
                    Return True
                End While
                rateReader.Close()
            End If
            ' The fallback sets CostRate, MU and the taxes. It leaves billRate and Reimbur as they
            ' were, which is the caller's value or the one from an earlier read.
            qSFS = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & Replace(ExpenseId, "'", "''") & "'"
            selectCommand = New OleDbCommand(qSFS, Session("cnGlobal"))
            rateReader = selectCommand.ExecuteReader()
            While rateReader.Read()
                CostRate = rateReader.Item("ExpCost")
                MU = rateReader.Item("ExpMarkup")
                TAx1 = IIf(IsDBNull(rateReader.Item("Tax1_Rate")), 0, rateReader.Item("Tax1_Rate"))
                tax2 = IIf(IsDBNull(rateReader.Item("Tax2_Rate")), 0, rateReader.Item("Tax2_Rate"))
                tax3 = IIf(IsDBNull(rateReader.Item("Tax3_Rate")), 0, rateReader.Item("Tax3_Rate"))
            End While

            Return False
        Catch ex As Exception

        Finally
            If rateReader IsNot Nothing Then rateReader.Close()
        End Try
    End Function
#End Region
    ''' <summary>
    ''' When the link's text is anything other than "View Previous Bills", the trimmed current bill
    ''' number goes to the report through Session("BillNumber"). Otherwise an empty bill number is
    ''' passed. gp_OpenReport then opens the "VendorBills" report.
    ''' </summary>
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If LnkBtnViewVB.Text <> "View Previous Bills" Then
            Session("BillNumber") = txtBillNo.Text.Trim
        Else
            Session("BillNumber") = ""
        End If

        ControlHoursChecker.gp_OpenReport("VendorBills", Session, Me.Page, True, False)
    End Sub
    ''' <summary>
    ''' Reacts only when both project and activity are filled in. Services just enable chkXtra. For
    ''' expenses, chkXtra is also enabled and then checked or cleared from the project's
    ''' ExpPartofContract and the expense's billable status. After that, the rates are refreshed and
    ''' chkBillable is set from fp_getBillableStatus2.
    ''' </summary>
    Protected Sub txtProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProj.TextChanged
        If Not txtProj.Text.Trim() = "" And Not txtActivity.Text.Trim() = "" Then
            If chkdServiceOrExp.Checked Then
                chkXtra.Enabled = True
            ElseIf Not chkdServiceOrExp.Checked Then
                chkXtra.Enabled = True
                Dim sSQLS As String = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID= '" & Replace(txtProj.Text, "'", "''") & "'"
                Dim POrC As String = ControlHoursChecker.gf_ExecuteQueryScalar(sSQLS, Session("CnGlobal"))
                ' The value "-1" clears chkXtra without consulting billable status. Any other
                ' value defers to fp_getBillableStatus2 with kind "Expense".
                If POrC = "-1" Then
                    chkXtra.Checked = False
                Else
                    If (fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)) Then
                        chkXtra.Checked = True
                    Else
                        chkXtra.Checked = False
                    End If
                End If
            End If

        End If

        ' Rates are refreshed before the billable flag is set. Focus moves to the activity box
        ' whenever a project is present.
        If Not txtActivity.Text.Trim() = "" And Not txtProj.Text.Trim() = "" Then
            fp_HandleSFS_EFSRates()
            txtActivity.Focus()
        ElseIf txtProj.Text.Trim() <> "" Then
            txtActivity.Focus()
        End If


        If Not txtActivity.Text.Trim() = "" And Not txtProj.Text.Trim() = "" Then
            If chkdServiceOrExp.Checked Then
                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Activity", txtProj.Text)
            Else

                chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)

            End If
        End If

    End Sub
    ''' <summary>
    ''' Fills txtrate with the cost rate for the current project and activity, then recomputes
    ''' txtAmount. txtVendorID supplies the employee ID used for fee-schedule matching. txtrate
    ''' takes the cost rate whether the fee schedule or the fallback table provided it.
    ''' </summary>
    Private Sub fp_HandleSFS_EFSRates()
        Dim isSFS As Boolean = False
        Dim isEFS As Boolean = False
        Dim sPrID As String = ""
        ' Project text of the form "P100 |. Main St" is cut to "P100". A separator at index 0 is
        ' not cut because the test is > 0.
        If txtProj.Text.IndexOf(" |. ") > 0 Then
            sPrID = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
        Else
            sPrID = txtProj.Text
        End If
        Dim billRate As Double, costRate As Double, markup As Double, tax1 As Double, tax2 As Double, tax3 As Double
        Dim reimbursable As Integer
        If sPrID.Length > 0 And sPrID <> "" Then
            If chkdServiceOrExp.Checked Then
                isSFS = fp_getRatesfromSFS(sPrID, txtVendorID.Text, txtActivity.Text, billRate, costRate)
                If isSFS Then
                    txtrate.Text = costRate
                Else
                    txtrate.Text = costRate
                End If
            Else

                isEFS = fp_getRatesfromEFS(sPrID, txtVendorID.Text, txtActivity.Text, billRate, costRate, markup, tax1, tax2, tax3, reimbursable)
                If isEFS Then
                    txtrate.Text = costRate
                Else
                    txtrate.Text = costRate
                End If
            End If
        End If
        ' This runs even when no project is set. Val reads the leading number and gives 0 for text
        ' that is not numeric, so units "3" and rate "45.5" give 136.5, while an empty rate gives
        ' 0.
        txtAmount.Text = Val((txtUnits.Text)) * Val((txtrate.Text))
    End Sub
    ''' <summary>
    ''' Changing the filter rebuilds the list first, then the activity and expense items.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_FillList()
        fp_FillActExpItems()
    End Sub


    ''' <summary>
    ''' Places and shows the entry panel and hides the message and unbilled panels. Panel1, the
    ''' detail panel and the bottom panel are disabled so only the entry form can be used.
    ''' cmdTD_Click is then called with Nothing for both arguments, so that handler must not use
    ''' sender or e.
    ''' </summary>
    Protected Sub BtnOkPnlMsgOnbilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOkPnlMsgOnbilled.Click
        pnlfrmTE.Style.Add("top", "130px")
        pnlfrmTE.Style.Add("left", "245px")
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        pnlfrmTE.Visible = True
        Panel1.Enabled = False
        PanelAdEditSFSdetail.Enabled = False
        pnlBottom.Enabled = False
        cmdTD_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Turns the three panels disabled by the OK path back on and hides the message and unbilled
    ''' panels. It sets hdnCancel2 to 1 and hdnCancel to 0, then puts focus back on the vendor ID
    ''' box.
    ''' </summary>
    Protected Sub BtnCancelPnlMsgOnbilled_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnCancelPnlMsgOnbilled.Click
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        pnlBottom.Enabled = True
        Panel3.Visible = False
        PnlUnbilledTes.Visible = False
        Me.hdnCancel2.Value = 1
        Me.hdnCancel.Value = 0
        txtVendorID.Focus()
    End Sub


End Class
End Namespace
