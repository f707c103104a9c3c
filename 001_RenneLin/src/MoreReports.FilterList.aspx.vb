' Builds the filter and ordering choices for the report named in lblReportName. Each display label
' is composed from custom entity labels held in Session and paired with a {Table.Field} report
' formula, then the report file is loaded and only fields whose table the report actually uses are
' offered. Date fields go into cmbField1 and cmbField2, and all other fields go into cmbField3
' through cmbField6. Group choices derived from the ID entries of cmbField3 fill cmbField7 and
' cmbField8. Custom labels must be in Session before the labels are composed, so missing ones are
' loaded first through fp_GetCustomLabel. A report that cannot be loaded, or that uses a table
' missing from the connection in Session("cnGlobal"), ends in a browser alert instead of filled
' lists.
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Can be called repeatedly. Every run rebuilds all eight lists from scratch and ends each
    ''' filled list with a blank "None" entry selected.
    ''' </summary>
    Private Sub fp_GetFilterListNET()

        ' Stored in gs_ReportDir so other code of the class sees the same folder. The report path
        ' is later formed by appending the report name to this folder directly, with no separator
        ' inserted.
        gs_ReportDir = Server.MapPath("..\Reports")
        Dim tblFilters As System.Data.DataTable = New System.Data.DataTable
        tblFilters.Columns.Add("FilterName")
        tblFilters.Columns.Add("FieldName")

        ' All eight lists are emptied first. Without this, a second call after another report is
        ' chosen would leave the previous report's fields behind or add duplicates.
        cmbField1.Items.Clear()
        cmbField2.Items.Clear()
        cmbField3.Items.Clear()
        cmbField4.Items.Clear()
        cmbField5.Items.Clear()
        cmbField6.Items.Clear()
        cmbField7.Items.Clear()
        cmbField8.Items.Clear()

        ' The label text holds the report's path relative to the Reports folder, in the same form
        ' compared further down, such as "Billing\Account Transaction.rpt".
        Dim ls_Report As String = lblReportName.Text
        cmbField1.DataSource = Nothing
        cmbField2.DataSource = Nothing
        cmbField3.DataSource = Nothing
        cmbField4.DataSource = Nothing
        cmbField5.DataSource = Nothing
        cmbField6.DataSource = Nothing

        Dim li_ReportFormulaLoop As Short
        Dim ls_ReportFormula As String
        ' Trim plus concatenation with an empty string always yields a String. A blank name
        ' reaches the empty case and leaves the method with the lists already cleared and nothing
        ' added.
        Dim ls_ReportFile As String = Trim(ls_Report) & ""

        Select Case ls_ReportFile

            Case ""
                Exit Sub
            Case Else

                Dim ls_ReportPath As String
                ls_ReportPath = gs_ReportDir & ls_ReportFile

                ' Index 0 of both arrays stays unused. Entries live at 1 through 102 here and at
                ' 103 through 121 after the arrays are widened, and the filter loop walks from 1
                ' to the final count.
                Dim li_ReportFormulaCount As Short = 102
                Dim ls_ReportLabels(li_ReportFormulaCount) As String
                Dim ls_ReportFormulas(li_ReportFormulaCount) As String

                ' Each check uses one member of a label family as a marker. When that member is
                ' missing or empty in Session, fp_GetCustomLabel is asked to load the whole
                ' family, so the labels composed below are not built from empty text.
                If Session("ELCustomLabelFlag1") = "" Then
                    fp_GetCustomLabel("ELCustomLabelFlag")
                End If

                If Session("gs_Employee_CusLabels_1") = "" Then
                    fp_GetCustomLabel("gs_Employee_CusLabels")
                End If

                If Session("gs_Project_CusLabels_1") = "" Then
                    fp_GetCustomLabel("gs_Project_CusLabels")
                End If

                If Session("Client_CustomLabel_1") = "" Then
                    fp_GetCustomLabel("Client_CustomLabel")
                End If

                ' Each index pairs a display label with the report formula it filters on. The
                ' index itself matters later: 54 to 61 and any index with a sort marker go to the
                ' date lists.
                ls_ReportLabels(1) = Session("Activity_CustomLabel") & " ID"
                ls_ReportFormulas(1) = "{Activity.ActivityID}"
                ls_ReportLabels(2) = Session("Activity_CustomLabel") & " Billable"
                ls_ReportFormulas(2) = "{Activity.ActivityBillable} "
                ls_ReportLabels(3) = Session("Activity_CustomLabel") & " Group"
                ls_ReportFormulas(3) = "{ActivityGroup.AGID}"
                ls_ReportLabels(4) = Session("Budget_CustomLabel") & " ID"
                ls_ReportFormulas(4) = "{Budget.BudgetID}"

                ls_ReportLabels(5) = Session("Client_CustomLabel") & " ID"
                ls_ReportFormulas(5) = "{Client.ClientID}"
                ls_ReportLabels(6) = Session("Client_CustomLabel") & " Zip Code"
                ls_ReportFormulas(6) = "{Client.ClientZip}"
                ls_ReportLabels(7) = Session("Client_CustomLabel") & " Group"
                ls_ReportFormulas(7) = "{ClientGroup.CGID}"

                ' For employees and projects, the "_0" member of the label family is the entity
                ' name. Members "_1" onward supply the names of the user-defined Other fields
                ' further down.
                ls_ReportLabels(8) = Session("gs_Employee_CusLabels_0") & " ID"
                ls_ReportFormulas(8) = "{Employee.EmployeeID}"
                ls_ReportLabels(9) = Session("gs_Employee_CusLabels_0") & " Department"
                ls_ReportFormulas(9) = "{Employee.EmpDepartment}"
                ls_ReportLabels(10) = Session("gs_Employee_CusLabels_0") & " Title"
                ls_ReportFormulas(10) = "{Employee.EmpTitle}"
                ls_ReportLabels(11) = Session("gs_Employee_CusLabels_0") & " Group"
                ls_ReportFormulas(11) = "{EmployeeGroup.EGID}"

                ls_ReportLabels(12) = Session("EC_CustomLabel") & " ID"
                ls_ReportFormulas(12) = "{Expense.ExpID}"
                ls_ReportLabels(13) = Session("EC_CustomLabel") & " Group"
                ls_ReportFormulas(13) = "{ExpenseGroup.XGID}"

                ls_ReportLabels(14) = Session("ELCustomLabel") & " Billable"
                ls_ReportFormulas(14) = "{ExpenseLog.ELBillable}"

                ls_ReportLabels(15) = Session("ELCustomLabel") & " Billed"
                ls_ReportFormulas(15) = "{ExpenseLog.ELBilled}"

                ls_ReportLabels(16) = Session("ELCustomLabel") & " Employee ID"
                ls_ReportFormulas(16) = "{ExpenseLog.EmployeeID}"

                ' Cross-entity labels join two session labels with a space. With labels "A" and
                ' "B", this becomes "A B ID".
                ls_ReportLabels(17) = Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"
                ls_ReportFormulas(17) = "{ExpenseLog.ExpID}"

                ls_ReportLabels(18) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
                ls_ReportFormulas(18) = "{ExpenseLog.ELFlag1}"
                ls_ReportLabels(19) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
                ls_ReportFormulas(19) = "{ExpenseLog.ELFlag2}"
                ls_ReportLabels(20) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
                ls_ReportFormulas(20) = "{ExpenseLog.ELFlag3}"

                ls_ReportLabels(21) = Session("ELCustomLabel") & " Approved"
                ls_ReportFormulas(21) = "{ExpenseLog.ELPosted}"
                ls_ReportLabels(22) = Session("ELCustomLabel") & " Project ID"
                ls_ReportFormulas(22) = "{ExpenseLog.ProjectID}"

                ls_ReportLabels(23) = "Fee Schedule ID"
                ls_ReportFormulas(23) = "{FeeSchedule.FSID}"
                ls_ReportLabels(24) = "Payment ID"
                ls_ReportFormulas(24) = "xx{Payment.PayID}xx"
                ' With the client label "Client", this text is "Payment Client ID". That is the
                ' exact text the Account Transaction report check below excludes.
                ls_ReportLabels(25) = "Payment " & Session("Client_CustomLabel") & " ID"
                ls_ReportFormulas(25) = "{Payment.ClientID}"
                ls_ReportLabels(26) = "Payment Retainer"
                ls_ReportFormulas(26) = "{Payment.PayRetainer}"

                ls_ReportLabels(27) = Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(27) = "{Project.ProjectID}"
                ls_ReportLabels(28) = "Parent " & Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(28) = "{Project.ParentProjectID}"
                ls_ReportLabels(29) = Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"
                ls_ReportFormulas(29) = "{Project.BudgetID}"
                ls_ReportLabels(30) = Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
                ls_ReportFormulas(30) = "{Project.ClientID}"

                ls_ReportLabels(31) = Session("gs_Project_CusLabels_0") & " Contract Type"
                ls_ReportFormulas(31) = "{Project.ProjectConType}"
                ls_ReportLabels(32) = Session("gs_Project_CusLabels_0") & " Fee Schedule"
                ls_ReportFormulas(32) = "{Project.FSID}"
                ls_ReportLabels(33) = Session("gs_Project_CusLabels_0") & " Manager"
                ls_ReportFormulas(33) = "{Project.EmployeeID}"
                ls_ReportLabels(34) = Session("gs_Project_CusLabels_0") & " Status"
                ls_ReportFormulas(34) = "{Project.ProjectStatus}"
                ls_ReportLabels(35) = Session("gs_Project_CusLabels_0") & " Group"
                ls_ReportFormulas(35) = "{ProjectGroup.PGID}"

                ls_ReportLabels(36) = Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " ID"
                ls_ReportFormulas(36) = "{TimeEntry.ActivityID}"
                ls_ReportLabels(37) = Session("TECustomLabel") & " Bill"
                ls_ReportFormulas(37) = "{TimeEntry.TEBill}"
                ls_ReportLabels(38) = Session("TECustomLabel") & " Bill Status"
                ls_ReportFormulas(38) = "{TimeEntry.TEBillStatus}"

                ls_ReportLabels(39) = Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID"
                ls_ReportFormulas(39) = "{TimeEntry.EmployeeID}"
                ls_ReportLabels(40) = Session("TECustomLabel") & " Extra Work"
                ls_ReportFormulas(40) = "{TimeEntry.TEXtraWork}"
                ls_ReportLabels(41) = Session("TECustomLabel") & " Approved"
                ls_ReportFormulas(41) = "{TimeEntry.TEPosted}"

                ls_ReportLabels(42) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag1")
                ls_ReportFormulas(42) = "{TimeEntry.TEFlag1}"
                ls_ReportLabels(43) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag2")
                ls_ReportFormulas(43) = "{TimeEntry.TEFlag2}"
                ls_ReportLabels(44) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag3")
                ls_ReportFormulas(44) = "{TimeEntry.TEFlag3}"

                ls_ReportLabels(45) = Session("TECustomLabel") & " OT"
                ls_ReportFormulas(45) = "{TimeEntry.TEOT}"

                ls_ReportLabels(46) = Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(46) = "{TimeEntry.ProjectID}"

                ls_ReportLabels(47) = Session("TECustomLabel") & " Approved"
                ls_ReportFormulas(47) = "{TimeEntry.TEPosted}"

                ls_ReportLabels(48) = "Transaction Inv Num"
                ls_ReportFormulas(48) = "{TransactionTable.TransactionInvNum}"

                ls_ReportLabels(49) = "Transaction Pay ID"
                ls_ReportFormulas(49) = "xx{TransactionTable.PayID}xx"

                ls_ReportLabels(50) = "Transaction " & Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(50) = "{TransactionTable.ProjectID}"

                ls_ReportLabels(51) = Session("gs_Project_CusLabels_0") & " ID (PC)"
                ls_ReportFormulas(51) = "{ProjectControl.ProjectID} "

                ls_ReportLabels(52) = "Time Expense " & Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(52) = "{TimeExpense.ProjectID} "

                ls_ReportLabels(53) = "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID"
                ls_ReportFormulas(53) = "{TimeExpense.EmployeeID}"

                ' Indices 54 through 61 hold the date fields. The range test in the loop sends
                ' exactly these to cmbField1 and cmbField2, so inserting or moving an entry here
                ' changes which list it lands in.
                ls_ReportLabels(54) = Session("gs_Employee_CusLabels_0") & " Date Hired"
                ls_ReportFormulas(54) = "{Employee.EmpDateHired}"

                ls_ReportLabels(55) = Session("ELCustomLabel") & " Date"
                ls_ReportFormulas(55) = "{ExpenseLog.ELDate}"
                ls_ReportLabels(56) = "Payment Date"
                ls_ReportFormulas(56) = "{Payment.PayDate}"

                ls_ReportLabels(57) = Session("gs_Project_CusLabels_0") & " Start Date"
                ls_ReportFormulas(57) = "{Project.ProjectStartDate}"

                ls_ReportLabels(58) = Session("TECustomLabel") & " Date"
                ls_ReportFormulas(58) = "{TimeEntry.TEDate}"
                ls_ReportLabels(59) = "Transaction Date"
                ls_ReportFormulas(59) = "{TransactionTable.TransactionDate}"
                ls_ReportLabels(60) = "Invoice Date"
                ls_ReportFormulas(60) = "{TransactionTable.InvoiceDate}"

                ls_ReportLabels(61) = "Time Expense Date"
                ls_ReportFormulas(61) = "{TimeExpense.TEDate}"

                ls_ReportLabels(62) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")
                ls_ReportFormulas(62) = "{Employee.EmpOther1}"
                ls_ReportLabels(63) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")
                ls_ReportFormulas(63) = "{Employee.EmpOther2}"
                ls_ReportLabels(64) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")
                ls_ReportFormulas(64) = "{Employee.EmpOther3}"

                ls_ReportLabels(65) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")
                ls_ReportFormulas(65) = "{Employee.EmpOther4}"
                ls_ReportLabels(66) = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
                ls_ReportFormulas(66) = "{Employee.EmpOther5}"

                ls_ReportLabels(67) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")
                ls_ReportFormulas(67) = "{Client.ClientOther1}"
                ls_ReportLabels(68) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")
                ls_ReportFormulas(68) = "{Client.ClientOther2}"
                ls_ReportLabels(69) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")
                ls_ReportFormulas(69) = "{Client.ClientOther3}"
                ls_ReportLabels(70) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")
                ls_ReportFormulas(70) = "{Client.ClientOther4}"
                ls_ReportLabels(71) = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
                ls_ReportFormulas(71) = "{Client.ClientOther5}"

                ls_ReportLabels(72) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")
                ls_ReportFormulas(72) = "{Project.ProjectOther1}"
                ls_ReportLabels(73) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")
                ls_ReportFormulas(73) = "{Project.ProjectOther2}"
                ls_ReportLabels(74) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")
                ls_ReportFormulas(74) = "{Project.ProjectOther3}"

                ls_ReportLabels(75) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")
                ls_ReportFormulas(75) = "{Project.ProjectOther4}"
                ls_ReportLabels(76) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")
                ls_ReportFormulas(76) = "{Project.ProjectOther5}"
                ls_ReportLabels(77) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")
                ls_ReportFormulas(77) = "{Project.ProjectOther6}"
                ls_ReportLabels(78) = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")
                ls_ReportFormulas(78) = "{Project.ProjectOther7}"

                ls_ReportLabels(79) = "Payment Method"
                ls_ReportFormulas(79) = "{Payment.PayMethod}"

                ls_ReportLabels(80) = "Time Expense Billable"
                ls_ReportFormulas(80) = "{TimeExpense.TEBill}"
                ls_ReportLabels(81) = "Time Expense Bill Status"
                ls_ReportFormulas(81) = "{TimeExpense.TEBillStatus}"
                ls_ReportLabels(82) = "Time Expense Approved"
                ls_ReportFormulas(82) = "{TimeExpense.TEPosted}"
                ls_ReportLabels(83) = "Time Expense Overtime"
                ls_ReportFormulas(83) = "{TimeExpense.TEOT}"
                ls_ReportLabels(84) = "Time Expense is Vendor"
                ls_ReportFormulas(84) = "{TimeExpense.IsSub}"
                ls_ReportLabels(85) = "Time Expense Extra"
                ls_ReportFormulas(85) = "{TimeExpense.TEXtraWork}"
                ls_ReportLabels(86) = "Time Expense Flag 1"
                ls_ReportFormulas(86) = "{TimeExpense.TEFlag1}"
                ls_ReportLabels(87) = "Time Expense Flag 2"
                ls_ReportFormulas(87) = "{TimeExpense.TEFlag2}"
                ls_ReportLabels(88) = "Time Expense Flag 3"
                ls_ReportFormulas(88) = "{TimeExpense.TEFlag3}"
                ls_ReportLabels(89) = "Time Expense Approval Status"
                ls_ReportFormulas(89) = "{TimeExpense.ApprovalStatus}"
                ls_ReportLabels(90) = "Time Expense Memo Exists"
                ls_ReportFormulas(90) = "{TimeExpense.TEMemoExists}"

                ls_ReportLabels(91) = "Time Expense Bill Rate"
                ls_ReportFormulas(91) = "{TimeExpense.TEBillRate}"
                ls_ReportLabels(92) = "Time Expense Cost Rate"
                ls_ReportFormulas(92) = "{TimeExpense.TECostRate}"
                ls_ReportLabels(93) = "Time Expense Reimbursable"
                ls_ReportFormulas(93) = "{ExpenseLog.Reimbursable}"

                ls_ReportLabels(94) = Session("EC_CustomLabel") & " Paid to Employee"
                ls_ReportFormulas(94) = "{ExpenseLog.ELPaid}"

                ls_ReportLabels(95) = Session("EC_CustomLabel") & " is Product"
                ls_ReportFormulas(95) = "{ExpenseLog.IsProduct}"

                ls_ReportLabels(96) = Session("Activity_CustomLabel") & " Is Inactive"
                ls_ReportFormulas(96) = "{Activity.IsInActive}"

                ls_ReportLabels(97) = Session("EC_CustomLabel") & " Billable"
                ls_ReportFormulas(97) = "{Expense.ExpBillable}"

                ls_ReportLabels(98) = Session("EC_CustomLabel") & " Is Inactive"
                ls_ReportFormulas(98) = "{Expense.IsInActive}"

                ls_ReportLabels(99) = "Time Expense Item"
                ls_ReportFormulas(99) = "{TimeExpense.ActivityID}"

                ls_ReportLabels(100) = "Fee Schedule Status"
                ls_ReportFormulas(100) = "{FeeSchedule.Status}"

                ls_ReportLabels(101) = "Expense Fee Schedule Status"
                ls_ReportFormulas(101) = "{FeeScheduleExp.Status}"

                ls_ReportLabels(102) = "Expense Fee Schedule ID"
                ls_ReportFormulas(102) = "{FeeScheduleExp.FSExpID}"

                ' ReDim Preserve keeps entries 1 to 102 and widens both arrays to 121.
                ' ls_ReportSort has the same bounds and stays Nothing everywhere except where a
                ' later line assigns it.
                ReDim Preserve ls_ReportLabels(121)
                ReDim Preserve ls_ReportFormulas(121)
                Dim ls_ReportSort(121) As String

                ' Raising the count to 121 makes the filter loop also cover the entries added
                ' below.
                li_ReportFormulaCount = 121

                ls_ReportLabels(103) = Session("Client_CustomLabel") & " Manager"
                ls_ReportFormulas(103) = "{Client.EmployeeID}"
                ls_ReportLabels(104) = Session("Client_CustomLabel") & " Status"
                ls_ReportFormulas(104) = "{Client.Status}"
                ls_ReportLabels(105) = "Journal Entry Date"
                ' Assigning True to a String element stores the text "True". Later code only tests
                ' whether the element is non-Nothing, which marks 105, 112 and 121 as date fields
                ' for cmbField1 and cmbField2 even though they lie outside 54 to 61.
                ls_ReportFormulas(105) = "{ProjectJournal.JDate}" : ls_ReportSort(105) = True

                ls_ReportLabels(106) = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(106) = "{ProjectJournal.ProjectID}"
                ls_ReportLabels(107) = Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID"
                ls_ReportFormulas(107) = "{ProjectJournal.EmployeeID}"
                ls_ReportLabels(108) = "Journal Type"
                ls_ReportFormulas(108) = "{ProjectJournal.JType}"
                ls_ReportLabels(109) = Session("gs_Employee_CusLabels_0") & " Status"
                ls_ReportFormulas(109) = "{Employee.Status}"

                ls_ReportLabels(110) = Session("VNDRCustonLabel") & " Records"
                ls_ReportFormulas(110) = "{Employee.IsSub}"

                ls_ReportLabels(111) = Session("gs_Employee_CusLabels_0") & " Manager"
                ls_ReportFormulas(111) = "{Employee.EmpManager}"
                ls_ReportLabels(112) = Session("gs_Project_CusLabels_0") & " Due Date"
                ls_ReportFormulas(112) = "{Project.DueDate}" : ls_ReportSort(112) = True
                ls_ReportLabels(113) = "Account ID"
                ls_ReportFormulas(113) = "{AccountList.AccountID}"
                ls_ReportLabels(114) = "Account Type"
                ls_ReportFormulas(114) = "{AccountList.AccountTypeID}"

                ls_ReportLabels(115) = "Account Is Inactive"
                ls_ReportFormulas(115) = "{AccountList.IsInActive}"

                ls_ReportLabels(116) = Session("PurchaseOrder_CustomLabel") & " Number"
                ls_ReportFormulas(116) = "{PurchaseOrder.PONumber}"

                ls_ReportLabels(117) = Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID"
                ls_ReportFormulas(117) = "{PurchaseOrder.VendorID}"

                ls_ReportLabels(118) = Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
                ls_ReportFormulas(118) = "{PurchaseOrder.ProjectID}"

                ls_ReportLabels(119) = Session("VNDRCustonLabel") & " Bill Number"
                ls_ReportFormulas(119) = "{VendorBill.BillNumber}"

                ls_ReportLabels(120) = Session("VNDRCustonLabel") & " ID"
                ls_ReportFormulas(120) = "{VendorBill.VendorID}"

                ls_ReportLabels(121) = Session("VNDRCustonLabel") & " Bill Date"
                ls_ReportFormulas(121) = "{VendorBill.BillDate}" : ls_ReportSort(121) = True

                ' The value 504 stays set only until Load succeeds, so the handler can tell a
                ' report file that could not be loaded (still 504) from later failures. On Error
                ' routes every run-time error from here on to that handler.
                Dim li_Error As Short = 504 'Set it to an orign value
                On Error GoTo fp_GetFilterListNET_Error

                Dim reportx As CrystalDecisions.CrystalReports.Engine.ReportDocument
                reportx = New CrystalDecisions.CrystalReports.Engine.ReportDocument

                reportx.Load(ls_ReportPath)
                ' From here, any error reaching the handler reports the current li_Error value: 99
                ' for a table mismatch, or 0 for other failures such as a schema read error.
                li_Error = 0

                ' The OLE DB "Tables" schema rows carry the table name in column 2 (TABLE_NAME),
                ' which the next loop compares against each table used by the report.
                Dim tbl As System.Data.DataTable = CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection).GetSchema("Tables")

                Dim li_currtable As Short
                ' Every table the report uses must exist in the connected database. The first
                ' report table with no matching schema row sets li_Error to 99 and jumps to the
                ' handler, so the lists stay empty.
                For li_currtable = 0 To reportx.Database.Tables.Count - 1
                    Dim li_table As Short
                    For li_row As Short = 0 To tbl.Rows.Count - 1
                        If (reportx.Database.Tables(li_currtable).Name = tbl.Rows(li_row)(2)) Then
                            li_table = 99
                            Exit For
                        End If
                    Next
                    If li_table <> 99 Then
                        li_Error = 99
                        GoTo fp_GetFilterListNET_Error
                    End If
                Next

                ' Formulas are examined one by one in index order, so each list shows its fields
                ' in array order rather than alphabetically.
                For li_ReportFormulaLoop = 1 To li_ReportFormulaCount
                    ls_ReportFormula = ls_ReportFormulas(li_ReportFormulaLoop)

                    'Check to see if the report contains the table

                    li_currtable = 0
                    Dim li_tableexists As Short = 0
                    Dim blnTableExists As Boolean = False
                    For li_currtable = 0 To reportx.Database.Tables.Count - 1
                        ' The table name is the text between the opening brace and the first dot.
                        ' For example, "{Client.ClientID}" has its dot at index 7, so Substring(1,
                        ' 6) gives "Client". A formula whose table the report lacks is skipped.
                        If reportx.Database.Tables(li_currtable).Name = ls_ReportFormula.Substring(1, ls_ReportFormula.IndexOf(".") - 1) Then
                            blnTableExists = True
                            Exit For
                        End If
                    Next

                    If Not blnTableExists Then GoTo Label_SkipAddingFilter

                    ' For this one report, the payment client ID and payment date filters are
                    ' withheld even though their table is present. The comparison is on label
                    ' text, so it only takes effect while the custom labels make the text read
                    ' exactly "Payment Client ID".
                    If ls_ReportFile = "Billing\Account Transaction.rpt" And (ls_ReportLabels(li_ReportFormulaLoop) = "Payment Client ID" Or ls_ReportLabels(li_ReportFormulaLoop) = "Payment Date") Then
                        GoTo Label_SkipAddingFilter
                    End If

                    ' And binds tighter than OrElse, so the test reads (index 54 to 61) OrElse
                    ' (sort marker set). Index 58, the time entry date, passes the first half, and
                    ' index 112, the project due date, passes the second. Index 5, the client ID,
                    ' fails both and goes to cmbField3 through cmbField6.
                    If li_ReportFormulaLoop > 53 And li_ReportFormulaLoop < 62 OrElse Not ls_ReportSort(li_ReportFormulaLoop) Is Nothing Then
                        ' One ListItem instance is shared by both lists rather than created per
                        ' list, and the same holds for the four-list branch below.
                        Dim oField1 As New System.Web.UI.WebControls.ListItem
                        oField1.Text = ls_ReportLabels(li_ReportFormulaLoop)
                        oField1.Value = ls_ReportFormula
                        cmbField1.Items.Add(oField1)
                        cmbField2.Items.Add(oField1)
                    Else
                        Dim oField3 As New System.Web.UI.WebControls.ListItem
                        oField3.Text = ls_ReportLabels(li_ReportFormulaLoop)
                        oField3.Value = ls_ReportFormula
                        cmbField3.Items.Add(oField3)
                        cmbField4.Items.Add(oField3)
                        cmbField5.Items.Add(oField3)
                        cmbField6.Items.Add(oField3)
                    End If

' Both skip jumps land here, so the loop moves on to the next formula without adding anything.
Label_SkipAddingFilter:
                Next li_ReportFormulaLoop

                ' A blank entry with value "None" is appended last and then selected in each list,
                ' so no filter field is chosen by default.
                Dim clear As New System.Web.UI.WebControls.ListItem
                clear.Text = " "
                clear.Value = "None"

                cmbField1.Items.Add(clear)
                cmbField2.Items.Add(clear)
                cmbField3.Items.Add(clear)
                cmbField4.Items.Add(clear)
                cmbField5.Items.Add(clear)
                cmbField6.Items.Add(clear)

                cmbField1.SelectedValue = "None"
                cmbField2.SelectedValue = "None"
                cmbField3.SelectedValue = "None"
                cmbField4.SelectedValue = "None"
                cmbField5.SelectedValue = "None"
                cmbField6.SelectedValue = "None"

                'makes sure there is no incurring memory/handle upon exiting the report
                reportx.Dispose()
                reportx.Close()
                reportx = Nothing

                'begin adding labels for order fields
                Dim blnProj, blnClient, blnActiv, blnExp, blnEmp, blnVB As Boolean
                ' The group choices for cmbField7 and cmbField8 are derived from the non-date
                ' fields just placed in cmbField3. They therefore only offer groups for entities
                ' whose ID field survived the table check above.
                If Not cmbField3.Items Is Nothing Then

                    For li_ReportFormulaLoop = 0 To Me.cmbField3.Items.Count - 1
                        ' ToString on a ListItem returns its Text, so this matches display labels,
                        ' not formulas. Contains also lets "Parent Project ID" or "Time Expense
                        ' Project ID" match when the project label is "Project". The flag keeps
                        ' one group entry per entity, built from the first matching item in
                        ' cmbField3's order.
                        If cmbField3.Items(li_ReportFormulaLoop).ToString.Contains(Session("gs_Project_CusLabels_0") & " ID") Then
                            If blnProj = False Then
                                Dim oField7 As New System.Web.UI.WebControls.ListItem
                                oField7.Text = Session("gs_Project_CusLabels_0") & " Group"
                                ' The value joins the group formula and the matched ID label with
                                ' a caret. For example, "{ProjectGroup.PGID}^Project ID" results
                                ' when "Project ID" is the first match.
                                oField7.Value = "{ProjectGroup.PGID}^" & cmbField3.Items(li_ReportFormulaLoop).ToString
                                cmbField7.Items.Add(oField7)
                                cmbField8.Items.Add(oField7)
                                blnProj = True
                            End If
                        End If
                        ' Clients, activities, expense items, employees and vendors follow the
                        ' same pattern, each with its own flag so a later matching item adds no
                        ' second group entry.
                        If cmbField3.Items(li_ReportFormulaLoop).ToString.Contains(Session("Client_CustomLabel") & " ID") Then
                            If blnClient = False Then
                                Dim oField7 As New System.Web.UI.WebControls.ListItem
                                oField7.Text = Session("Client_CustomLabel") & " Group"
                                oField7.Value = "{ClientGroup.CGID}^" & cmbField3.Items(li_ReportFormulaLoop).ToString
                                cmbField7.Items.Add(oField7)
                                cmbField8.Items.Add(oField7)
                                blnClient = True
                            End If
                        End If
                        If cmbField3.Items(li_ReportFormulaLoop).ToString.Contains(Session("Activity_CustomLabel") & " ID") Then
                            If blnActiv = False Then
                                Dim oField7 As New System.Web.UI.WebControls.ListItem
                                oField7.Text = Session("Activity_CustomLabel") & " Group"
                                oField7.Value = "{ActivityGroup.AGID}^" & cmbField3.Items(li_ReportFormulaLoop).ToString
                                cmbField7.Items.Add(oField7)
                                cmbField8.Items.Add(oField7)
                                blnActiv = True
                            End If
                        End If
                        If cmbField3.Items(li_ReportFormulaLoop).ToString.Contains(Session("EC_CustomLabel") & " ID") Then
                            If blnExp = False Then
                                Dim oField7 As New System.Web.UI.WebControls.ListItem
                                oField7.Text = Session("EC_CustomLabel") & " Group"
                                oField7.Value = "{ExpenseGroup.XGID}^" & cmbField3.Items(li_ReportFormulaLoop).ToString
                                cmbField7.Items.Add(oField7)
                                cmbField8.Items.Add(oField7)
                                blnExp = True
                            End If
                        End If
                        If cmbField3.Items(li_ReportFormulaLoop).ToString.Contains(Session("gs_Employee_CusLabels_0") & " ID") Then
                            If blnEmp = False Then
                                Dim oField7 As New System.Web.UI.WebControls.ListItem
                                oField7.Text = Session("gs_Employee_CusLabels_0") & " Group"
                                oField7.Value = "{EmployeeGroup.XGID}^" & cmbField3.Items(li_ReportFormulaLoop).ToString
                                cmbField7.Items.Add(oField7)
                                cmbField8.Items.Add(oField7)
                                blnEmp = True
                            End If
                        End If
                        If cmbField3.Items(li_ReportFormulaLoop).ToString.Contains(Session("VNDRCustonLabel") & " ID") Then
                            If blnVB = False Then
                                Dim oField7 As New System.Web.UI.WebControls.ListItem
                                oField7.Text = Session("VNDRCustonLabel") & " Group"
                                oField7.Value = "{EmployeeGroup.XGID}^" & cmbField3.Items(li_ReportFormulaLoop).ToString
                                cmbField7.Items.Add(oField7)
                                cmbField8.Items.Add(oField7)
                                blnVB = True
                            End If
                        End If

                    Next li_ReportFormulaLoop

                    ' The same blank "None" item used for the filter lists ends these two lists
                    ' and is selected by default.
                    cmbField7.Items.Add(clear)
                    cmbField8.Items.Add(clear)
                    cmbField7.SelectedValue = "None"
                    cmbField8.SelectedValue = "None"
                Else
                    cmbField7.DataSource = Nothing
                    cmbField8.DataSource = Nothing
                End If


                ' Leaving here keeps successful runs from falling into the error handler below.
                Exit Sub

' Reached either through On Error or through the explicit GoTo, with the message chosen by
' li_Error. A value of 504 means the report file at ls_ReportPath could not be loaded. Any other
' value is shown as an error number with a notice that the file does not suit this application.
fp_GetFilterListNET_Error:
                Dim ls_Message As String
                If li_Error = 504 Then
                    ls_Message = " BillQuick could not locate the following file" & vbLf & vbLf
                    ls_Message = ls_Message & ls_ReportPath & vbLf & vbLf
                    ls_Message = ls_Message & " Please make sure the Project or Global settings are pointing" & vbLf
                    ls_Message = ls_Message & " to the correct file." & vbLf & vbLf
                Else
                    ls_Message = "Error #:" & li_Error & " - "
                    ' Converting the text to a Char array and back through CStr yields the same
                    ' text.
                    ls_Message = ls_Message & CStr(CType("Not a BillQuick compatible Report file", Char())) & "." & "Please ask your system administrator to contact technical support immediately."
                End If
                ' JavaScriptStringEncode escapes the line feeds and any quotes in the message, so
                ' it fits inside the single-quoted script literal and the alert still shows its
                ' line breaks. The fixed type and key mean the block is registered only once per
                ' page request.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ls_Message) & "'); </script>")

        End Select


    End Sub

End Class
