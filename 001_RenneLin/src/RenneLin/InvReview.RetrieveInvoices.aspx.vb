' Builds the invoice-review listing. The page's filter checkboxes and list boxes become one WHERE
' fragment. A capped count query runs against that fragment, then an aggregate query collapses
' transaction lines into one row per invoice number, and those rows fill the session DataTable
' "dtIR" that is bound to gridIR. When void invoices are requested, the same SQL runs a second
' time with the archive table's name swapped in, and those rows are appended and marked void.
' Session values such as "ShowSubmitted", "ShowSubmittedInvNum" and "ShowSubmittedEmpID" are read
' once and then cleared. Any runtime error jumps to the L0 handler.
#Region " Option Statements "

Option Explicit On

#End Region

#Region " Imports Statements "

Imports System.Data.OleDb
Imports System.Web.SessionState
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO

#End Region

Namespace RenneLin
Partial Public Class InvReview
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

#Region " Web Form Designer Generated Code "

#End Region

#Region " Retrieve Records "
    ''' <summary>
    ''' Returns nothing; its results are the refilled Session("dtIR") and gridIR, plus fi_Rows, the
    ''' fs_ project-file fields, Session("IsDraftInvs") and the enabled state of lnkCalLateFee.
    ''' Passing True forces the archive pass. Passing False or nothing leaves that choice to
    ''' chkShowVoidInvoices.
    ''' </summary>
    Private Sub fp_RetrieveInvoices(Optional ByVal lb_RetriveVoid As Boolean = False)
        cmdMemorize.Visible = False
        lnkMemorize.Visible = False
        ' Every failure from here on lands in L0, which empties the listing. That includes a list
        ' entry with no "|." separator, because IndexOf returns -1 and Substring then throws.
        On Error GoTo L0
        Dim lsSQL As String = String.Empty
        Dim lsWhere As String = ""
        Dim lrsProject As OleDbCommand = Nothing
        Dim lrdProject As OleDbDataReader = Nothing
        Dim liInd As Integer = 0
        Dim liRowNo As Integer
        Session("IR_ContractType") = Nothing
        Session("IR_TransID") = Nothing

        ' The query text is built with this table name. The later archive pass does not rebuild
        ' the query through this variable; it renames tables by string replacement on the finished
        ' SQL.
        Dim ls_SelectTransTable As String = "TransactionTable"
        Dim lb_InvIsvoid As Boolean

        ' An explicit True can only be kept, never turned off by the checkbox. A False argument
        ' takes the checkbox value.
        If lb_RetriveVoid = False Then
            lb_RetriveVoid = chkShowVoidInvoices.Checked
        End If

        'SEE IF THEY ARE LOOKING FOR DISPLAYED OR NON DISPLAYED INVOICES
        If chkUnprinted.Checked = True And chkPrinted.Checked = False Then
            ' Only "unprinted" selects flag 'Y' and only "printed" selects flag 'B'. With both or
            ' neither ticked, no flag condition is added.
            lsWhere = "(" & ls_SelectTransTable & ".TransactionInvSendBillFlag = 'Y') "
        End If
        If chkUnprinted.Checked = False And chkPrinted.Checked = True Then
            lsWhere = "(" & ls_SelectTransTable & ".TransactionInvSendBillFlag = 'B') "
        End If

        'SEE IF THEY ARE LOOKING FOR SPECIFIC Project Managers
        If chkPM.Checked = True Then
            ' Each entry's ID is the text before the first "|.", wrapped in quotes with embedded
            ' quotes doubled. For example, P1|.x and O'K|.y give 'P1','O''K', followed by a
            ' trailing comma.
            Dim sArray As New System.Text.StringBuilder
            For liInd = 0 To getEmplyeeIds.Length - 1
                Dim lsID As String = Me.getEmplyeeIds(liInd).ToString
                sArray.Append("'" & lsID.Substring(0, lsID.IndexOf("|.")).Replace("'", "''") & "',")
            Next
            Dim lsIDList As String = sArray.ToString
            ' If no IDs are returned the list is empty and no manager condition is added, so a
            ' ticked box with nothing chosen does not narrow the result.
            If lsIDList.Length > 0 Then
                'there is something in string join to remove the last ,
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere = lsWhere & "(Project.EmployeeID IN ( "
                lsWhere = lsWhere & lsIDList
                ' Cutting the last character removes the trailing comma. For example,
                ' "(Project.EmployeeID IN ( 'A1','B2'," becomes "(Project.EmployeeID IN (
                ' 'A1','B2')) ".
                lsWhere = lsWhere.Substring(0, lsWhere.Length - 1) & ")) "
            End If
        End If

        'SEE IF THEY ARE LOOKING FOR SPECIFIC Projects
        If chkProj.Checked = True Then
            Dim sArray As New System.Text.StringBuilder
            For liInd = 0 To getProjectIds.Length - 1
                Dim lsID As String = Me.getProjectIds(liInd).ToString
                sArray.Append("'" & lsID.Substring(0, lsID.IndexOf("|.")).Replace("'", "''") & "',")
            Next
            Dim lsIDList As String = sArray.ToString
            ' Same pattern as the manager filter, except the list is trimmed before its length is
            ' tested.
            If lsIDList.Trim.Length > 0 Then
                'there is something in string join to remove the last ,
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere = lsWhere & "(Project.ProjectID IN ("
                lsWhere = lsWhere & lsIDList
                lsWhere = lsWhere.Substring(0, lsWhere.Length - 1) & ")) "
            End If
        End If

        'SEE IF THEY ARE LOOKING FOR SPECIFIC Project GROUPS
        If chkPG.Checked = True Then
            Dim sArray As New System.Text.StringBuilder
            For liInd = 0 To lbPG.Items.Count - 1
                If lbPG.Items(liInd).Selected = True Then
                    Dim lsID As String = lbPG.Items(liInd).Text
                    ' Group entries are split on "|. " with a trailing space, and only selected
                    ' items count. The IDs are group keys, so projects are matched through a
                    ' ProjectGroupDetail subquery rather than directly.
                    sArray.Append("'" & lsID.Substring(0, lsID.IndexOf("|. ")).Replace("'", "''") & "',")
                End If
            Next
            Dim lsIDList As String = sArray.ToString
            If lsIDList.Length > 0 Then
                'there is something in string join to remove the last ,
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere = lsWhere & " (Project.ProjectID IN (SELECT ProjectGroupDetail.ProjectID FROM ProjectGroupDetail "
                lsWhere = lsWhere & " WHERE ProjectGroupDetail.PGID "
                lsWhere = lsWhere & " IN ("
                lsWhere = lsWhere & lsIDList
                ' Three closing parentheses close the IN list, the subquery and the outer
                ' condition.
                lsWhere = lsWhere.Substring(0, lsWhere.Length - 1) & "))) "
            End If

        End If

        'SEE IF THEY ARE LOOKING FOR SPECIFIC Clients
        If chkClient.Checked = True Then
            Dim sArray As New System.Text.StringBuilder
            For liInd = 0 To getClientIds.Length - 1
                Dim lsID As String = Me.getClientIds(liInd).ToString
                sArray.Append("'" & lsID.Substring(0, lsID.IndexOf("|.")).Replace("'", "''") & "',")
            Next
            Dim lsIDList As String = sArray.ToString
            If lsIDList.Length > 0 Then
                'there is something in string join to remove the last ,
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere = lsWhere & "(Project.ClientID IN ("
                lsWhere = lsWhere & lsIDList
                lsWhere = lsWhere.Substring(0, lsWhere.Length - 1) & ")) "
            End If
        End If

        'SEE IF THEY ARE LOOKING FOR Client GROUPS
        If chkCG.Checked = True Then
            Dim sArray As New System.Text.StringBuilder
            For liInd = 0 To lbCG.Items.Count - 1

                If lbCG.Items(liInd).Selected = True Then

                    Dim lsID As String = lbCG.Items(liInd).Text

                    ' Same as project groups, but client group keys are resolved to client IDs
                    ' through ClientGroupDetail.
                    sArray.Append("'" & lsID.Substring(0, lsID.IndexOf("|. ")).Replace("'", "''") & "',")

                End If

            Next
            Dim lsIDList As String = sArray.ToString
            If lsIDList.Length > 0 Then
                'there is something in string join to remove the last ,
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere = lsWhere & " (Project.ClientID IN (SELECT ClientGroupDetail.ClientID FROM ClientGroupDetail "
                lsWhere = lsWhere & " WHERE ClientGroupDetail.CGID "
                lsWhere = lsWhere & " IN ("
                lsWhere = lsWhere & lsIDList
                lsWhere = lsWhere.Substring(0, lsWhere.Length - 1) & "))) "
            End If

        End If

        'SEE IF THEY ARE LOOKING FOR DATES
        If chkDated.Checked = True Then
            ' Both ends come from the day, month and year dropdowns. CDate below throws for a
            ' combination that is not a valid date, which sends control to L0.
            Dim lsDateFrom As String = ControlHoursChecker.gf_ConvertDateToString(Me.ddFromDay.SelectedValue, Me.ddFromMonth.SelectedValue, Me.ddFromYear.SelectedValue)
            Dim lsDateTo As String = ControlHoursChecker.gf_ConvertDateToString(Me.ddToDay.SelectedValue, Me.ddToMonth.SelectedValue, Me.ddToYear.SelectedValue)
            'get query tp search for records

            If lsWhere <> "" Then
                lsWhere = lsWhere & " AND "
            End If
            lsWhere = lsWhere & "(" & ls_SelectTransTable & ".InvoiceDate "
            ' The SQL provider takes quoted date strings; the other provider takes #-delimited
            ' dates. Adding 00:00:00 and 23:59:59 makes both whole days inclusive. For example, 1
            ' to 3 of a month covers every time from the first's midnight to the third's last
            ' second.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsWhere = lsWhere & "BETWEEN '" & ControlHoursChecker.MakeUSDATE(CDate(lsDateFrom), False)
                lsWhere = lsWhere & " 00:00:00' AND '" & ControlHoursChecker.MakeUSDATE(CDate(lsDateTo), False) & " 23:59:59') "
            Else
                lsWhere = lsWhere & "BETWEEN #" & ControlHoursChecker.MakeUSDATE(CDate(lsDateFrom), False)
                lsWhere = lsWhere & " 00:00:00# AND #" & ControlHoursChecker.MakeUSDATE(CDate(lsDateTo), False) & " 23:59:59#) "
            End If
        End If

        'SEE IF THEY ARE LOOKING FOR specific numbers
        If chkInv.Checked = True Then
            ' In submitted-invoice mode, a single invoice number comes from the session instead of
            ' the list box. It is cleared after use, so it filters one retrieval only.
            If Session("ShowSubmitted") = True Then
                If Session("ShowSubmittedInvNum") <> "" Then
                    If lsWhere <> "" Then
                        lsWhere = lsWhere & " AND "
                    End If
                    lsWhere += "(" & ls_SelectTransTable & ".TransactionInvNum = '" & CStr(Session("ShowSubmittedInvNum")).Replace("'", "''") & "') "
                    Session("ShowSubmittedInvNum") = ""
                End If
            Else
                ' Invoice numbers are used as the whole item text, with no "|." split.
                Dim sArray As New System.Text.StringBuilder
                For liInd = 0 To lbInvNo.Items.Count - 1
                    If lbInvNo.Items(liInd).Selected = True Then
                        Dim lsID As String = lbInvNo.Items(liInd).Text
                        sArray.Append("'" & lsID.Replace("'", "''") & "',")
                    End If
                Next

                Dim lsIDList As String = sArray.ToString
                If lsIDList.Length > 0 Then
                    'there is something in string join to remove the last ,
                    If lsWhere <> "" Then
                        lsWhere = lsWhere & " AND "
                    End If
                    lsWhere = lsWhere & "(" & ls_SelectTransTable & ".TransactionInvNum IN ("
                    lsWhere = lsWhere & lsIDList
                    lsWhere = lsWhere.Substring(0, lsWhere.Length - 1) & "))"
                End If

            End If
        End If

        ' Exactly one of the two draft conditions is always appended. From here on lsWhere is
        ' never empty, so each later "<> """ test takes the AND branch.
        If chkDraftInv.Checked = True Then
            lnkCalLateFee.Enabled = False
            Session("IsDraftInvs") = True
            If lsWhere <> "" Then
                lsWhere = lsWhere & " AND "
            End If
            ' Draft rows are those stored as -1. The non-draft branch also accepts Null so rows
            ' without a draft value still list.
            lsWhere = lsWhere & "(" & ls_SelectTransTable & ".IsDraft = " & -1 & " ) "
        Else
            ' Creating late-fee invoices is offered only for non-draft listings, and only when the
            ' session right allows it.
            lnkCalLateFee.Enabled = CBool(Session("AllowCreateLateFeeInvoices_IR"))
            Session("IsDraftInvs") = False
            If lsWhere <> "" Then
                lsWhere = lsWhere & " AND "
            End If
            lsWhere = lsWhere & "(" & ls_SelectTransTable & ".IsDraft = " & 0 & " OR " & ls_SelectTransTable & ".IsDraft Is Null) "
        End If

        If chkShowLateFeeInv.Checked = True Then
            If lsWhere <> "" Then
                lsWhere = lsWhere & " AND "
            End If
            ' This filter names TransactionTable directly rather than ls_SelectTransTable. The
            ' archive pass still renames it because it replaces text in the finished SQL.
            lsWhere = lsWhere & "(TransactionTable.IsLateFeeInvoice = " & -1 & " ) "
        Else
            If lsWhere <> "" Then
                lsWhere = lsWhere & " AND "
            End If
            lsWhere = lsWhere & "(TransactionTable.IsLateFeeInvoice = " & 0 & " OR TransactionTable.IsLateFeeInvoice Is Null) "

        End If

        ' In submitted mode, users other than SUPERVISOR get Session("ApprovedBy") appended as
        ' ready-made SQL text. It is not quoted or escaped here.
        If Session("ShowSubmitted") = True Then
            If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere += Session("ApprovedBy")
            End If

            If Session("ShowSubmittedEmpID").ToString.Length > 0 Then
                If lsWhere <> "" Then
                    lsWhere = lsWhere & " AND "
                End If
                lsWhere &= " (TransactionTable.SubmittedBy = '" & Session("ShowSubmittedEmpID").ToString.Replace("'", "''") & "') "
            End If
            ' Both submitted-mode values are reset, so the next call is an ordinary listing unless
            ' they are set again.
            Session("ShowSubmittedEmpID") = ""
            Session("ShowSubmitted") = False
        End If

        'BUILD SELECT QUERY
        lsSQL = "SELECT " & ls_SelectTransTable & ".TransactionInvNum "
        ' The first query only lists distinct invoice numbers to size the result. It runs on its
        ' own connection from the connection string and has no EmployeeControl join.
        lsSQL = lsSQL & "FROM Project INNER JOIN (Payment RIGHT JOIN " & ls_SelectTransTable & " ON Payment.PayID = " & ls_SelectTransTable & ".PayID) "
        lsSQL = lsSQL & "ON Project.ProjectID = " & ls_SelectTransTable & ".ProjectID "
        ' The parenthesis opened after WHERE is closed after the <>'0' test. The result reads as
        ' WHERE (filters AND (TransactionInvNum)<>'0').
        lsSQL = lsSQL & "WHERE (" & lsWhere & " "
        If lsWhere <> "" Then
            lsSQL = lsSQL & " AND "
        End If
        'If user has hide rates rights or they can only view/add their own

        If Session("AllowRUDAllEmpData_IR") = False Then
            ' Without the all-employee right, only transaction rows whose EmployeeID is the
            ' current user are counted.
            lsSQL = lsSQL & "(" & ls_SelectTransTable & ".TransactionInvNum)<>'0') AND (" & ls_SelectTransTable & ".EmployeeID ='" & Replace(CStr(Session("gs_Userid")), "'", "''") & "') "
        Else
            lsSQL = lsSQL & "(" & ls_SelectTransTable & ".TransactionInvNum)<>'0') "
        End If
        lsSQL = lsSQL & "GROUP BY " & ls_SelectTransTable & ".TransactionInvNum "
        lsSQL = lsSQL & "ORDER BY " & ls_SelectTransTable & ".TransactionInvNum DESC; "
        Dim LadpProject As OleDbDataAdapter = New OleDbDataAdapter(lsSQL, Session("gs_Connectstring").ToString)
        Dim ldsProject As DataSet = New DataSet
        ' Fill starts at record 0 and keeps at most 5001 rows in table "Temp", so fi_Rows can
        ' never exceed 5001 before the cap below.
        LadpProject.Fill(ldsProject, 0, 5001, "Temp")
        LadpProject.Dispose()
        fi_Rows = ldsProject.Tables("Temp").Rows.Count
        ' Above 2000 the count is capped and an alert is queued. For example, 3500 invoices give
        ' fi_Rows = 2000. The \n sits inside a JavaScript string literal, so it shows as a line
        ' break in the alert.
        If fi_Rows > 2000 Then
            'need to do a message box
            'saying that we are just listing the first 2000
            Dim msg As String = "There are over ten thousand invoices. Web Suite will display the\n"
            msg &= "first 2000. Please use filters to narrow down your query results."

            fi_Rows = 2000
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & msg & "'); </script>")
            'end of message box
        End If
        'BUILD SELECT QUERY

        lsSQL = "SELECT " & ls_SelectTransTable & ".TransactionInvNum, Min(" & ls_SelectTransTable & ".InvoiceDate) AS cTransactionDate, "
        ' Every selected column is wrapped in Min, Max or Sum so that grouping by invoice number
        ' yields one row per invoice. The earliest InvoiceDate becomes the invoice date, and
        ' amounts are totalled across the invoice's lines.
        lsSQL = lsSQL + "Max(" & ls_SelectTransTable & ".ApprovalStatus) AS cApprovalStatus,Max(" & ls_SelectTransTable & ".SubmittedBy) AS cSubmittedBy,Max(" & ls_SelectTransTable & ".ApprovedBy) AS cApprovedBy,  "
        lsSQL = lsSQL + "Max(" & ls_SelectTransTable & ".ProjectID) AS cProjectID, Max(Project.ProjectName) AS "
        ' Under the SQL provider, TransactionID is converted to VARCHAR(40) before Max; other
        ' providers take Max of the raw column.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            lsSQL = lsSQL + "cProjectName, Sum(" & ls_SelectTransTable & ".TransactionInvBillAmt) AS cNetAmount, Max(CONVERT(VARCHAR(40)," & ls_SelectTransTable & ".TransactionID)) AS cTransactionID, "
        Else
            lsSQL = lsSQL + "cProjectName, Sum(" & ls_SelectTransTable & ".TransactionInvBillAmt) AS cNetAmount, Max(" & ls_SelectTransTable & ".TransactionID) AS cTransactionID, "
        End If

        lsSQL = lsSQL + " Min(" & ls_SelectTransTable & ".TransactionInvSendBillFlag) AS cTransactionInvSendBillFlag, Min(" & ls_SelectTransTable & ".QBLinkID) AS cQBLinkID, "
        lsSQL = lsSQL + " Max(" & ls_SelectTransTable & ".TransactionInvBillAmt) as cMaxAmt, Max(" & ls_SelectTransTable & ".EmployeeID) as cMaxEmpID,"
        lsSQL = lsSQL + "Min(" & ls_SelectTransTable & ".TransactionJointInv) AS cTransactionJointInv,MAX(" & ls_SelectTransTable & ".LateFeeAmt) AS cTransactionLateFeeAmt, Sum(" & ls_SelectTransTable & ".TransactionPayLateFeeRecd) as cTransactionLateFeeRecd, Sum(" & ls_SelectTransTable & ".TransactionPayAmtApplied) "
        lsSQL += "AS TotPaid,  Max(Project.ProjectInvoiceType) AS cProjectInvoiceType, Max(Project.ProjectMIType) "
        lsSQL += "AS cProjectMIType, Max(Project.ProjectInvoiceFile) AS cProjectInvoiceFile, Max(Project.ProjectMIFile) "
        lsSQL += "AS cProjectMIFile, Max(Project.ProjectStatementType) AS cProjectStatementType, "
        lsSQL += "Max(Project.ProjectStatementFile) AS cProjectStatementFile, Max(Project.ProjectIRateDays) as cProjectIRateDays, "
        lsSQL += "Max(Project.ProjectIRate) as cProjectIRate, Max(Project.ProjectConType) as cProjectConType, "
        lsSQL += "Min(" & ls_SelectTransTable & ".TransactionManInv) as cTransactionManInv,  Max(Project.ProjectJointInvType) AS cProjectJointInvType, "
        lsSQL += "Max(Project.ProjectJointInvFile) AS cProjectJointInvFile, Min(Project.Email_Invoice) as cEmail_Invoice, Max(Project.ClientID) as cClientID, "
        ' cAmount is service plus expense, and cTotalTax is service tax plus expense tax. For
        ' example, 300 + 50 gives 350 and 15 + 2.5 gives 17.5.
        lsSQL += "(Sum(" & ls_SelectTransTable & ".ServiceAmt) + Sum(" & ls_SelectTransTable & ".ExpAmt)) AS cAmount, "
        lsSQL += "Sum(" & ls_SelectTransTable & ".MainServiceTaxAmt) AS cMST, Sum(" & ls_SelectTransTable & ".MainExpenseTaxAmt) AS cMET, "
        lsSQL += "(Sum(" & ls_SelectTransTable & ".MainServiceTaxAmt)+Sum(" & ls_SelectTransTable & ".MainExpenseTaxAmt)) AS cTotalTax, MAX(Project.EmployeeID) AS ProjectManager,  "
        lsSQL += "SUM(TransactionTable.RetainageAmount) AS cRetainageAmount, SUM(TransactionTable.RetainagePayAmt) AS cRetainagePayAmt, SUM(TransactionTable.FixedFee) AS cFixedFee, MAX(IsDraft) AS cIsDraft,  "
        lsSQL += "MIN(TransactionTable.IsLateFeeInvoice) AS IsLateFeeInvoice "


        'with employee control

        If Session("giIR_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' When security is on, this switch is not set, and the user is not SUPERVISOR, only
            ' projects with an EmployeeControl row of ControlType 1 for this user are returned.
            ' ControlID is matched to ProjectID.
            lsSQL += " FROM EmployeeControl  "
            lsSQL += " INNER JOIN (Project INNER JOIN (Payment RIGHT JOIN TransactionTable ON Payment.PayID = TransactionTable.PayID) "
            lsSQL += " ON Project.ProjectID = TransactionTable.ProjectID ) ON EmployeeControl.ControlID = Project.ProjectID "

            ' The user test stays outside the opened parenthesis. The filters and the <>'0' test
            ' sit inside it, just as in the branch without employee control.
            lsSQL = lsSQL + " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "'" & " AND (" & lsWhere & " "

            If lsWhere <> "" Then
                lsSQL = lsSQL + " AND "
            End If
        Else

            'BUILD SELECT QUERY

            lsSQL = lsSQL + "FROM Project INNER JOIN (Payment RIGHT JOIN " & ls_SelectTransTable & " ON Payment.PayID = " & ls_SelectTransTable & ".PayID) "
            lsSQL = lsSQL + "ON Project.ProjectID = " & ls_SelectTransTable & ".ProjectID "
            ' Same FROM and WHERE text as the count query, so both queries filter alike when
            ' employee control is skipped.
            lsSQL = lsSQL + "WHERE (" & lsWhere & " "

            If lsWhere <> "" Then

                lsSQL = lsSQL + " AND "

            End If


        End If


        'If user has hide rates rights or they can only view/add their own

        If Session("AllowRUDAllEmpData_IR") = False Then

            ' Same own-rows restriction as the count query.
            lsSQL = lsSQL + "(" & ls_SelectTransTable & ".TransactionInvNum)<>'0') AND (" & ls_SelectTransTable & ".EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "

        Else
            lsSQL = lsSQL + "(" & ls_SelectTransTable & ".TransactionInvNum)<>'0') "

        End If

        ' One output row per invoice number, in descending order of that column.
        lsSQL = lsSQL + " GROUP BY " & ls_SelectTransTable & ".TransactionInvNum "
        lsSQL = lsSQL + " ORDER BY " & ls_SelectTransTable & ".TransactionInvNum DESC; "

        ' The table's columns must already be defined in the session. It is cleared once, before
        ' the loop, so archive rows are appended after the current ones.
        dtIR = Session("dtIR")
        dtIR.Rows.Clear()
        ' The loop body runs once, or twice when the archive pass is requested.
        Do
            Dim liNumberOfRec As Integer = 0
            'OPEN TIME RECORDS TABLE
            lrsProject = New OleDbCommand(lsSQL, Session("cnGlobal"))
            lrdProject = lrsProject.ExecuteReader
            Dim ldrIR_New As DataRow
            Dim ldrIR_Old As DataRow
            'get rid of them over 2000 records.

            'limit the rowcount to 2000  otherwise will be too slow
            'loop through records
            Do While lrdProject.Read
                ' Every record read counts toward the limit, including ones skipped by the filters
                ' below. The count restarts each pass, so each pass reads at most 2000 records.
                ' liRowNo is never reset, so Row numbers continue into the archive rows.
                liNumberOfRec += 1
                If liNumberOfRec > 2000 Then
                    Exit Do
                End If

                ldrIR_New = dtIR.NewRow
                ldrIR_New.Item("Row") = liRowNo
                'Extract details for this row
                liRowNo = liRowNo + 1
                ldrIR_New.Item(0) = "-1"
                ldrIR_New.Item(1) = "0"
                ldrIR_New.Item(6) = lrdProject("cNetAmount")
                If IsDBNull(ldrIR_New.Item(6)) Then ldrIR_New.Item(6) = 0
                ldrIR_New.Item(12) = lrdProject("TotPaid")
                If IsDBNull(ldrIR_New.Item(12)) Then ldrIR_New.Item(12) = 0
                ' The balance is net billed minus total paid, with Null treated as 0. For example,
                ' 1200 billed and 800 paid leaves 400.
                ldrIR_New.Item(13) = CDbl(ldrIR_New.Item(6)) - CDbl(ldrIR_New.Item(12))
                If IsDBNull(ldrIR_New.Item(13)) Then ldrIR_New.Item(13) = 0
                ' Residues under one cent count as settled. For example, 100.004 - 100 = 0.004,
                ' which becomes 0.
                If Math.Abs(CDbl(ldrIR_New.Item(13))) < 0.01 Then ldrIR_New.Item(13) = 0
                ' With only "outstanding" ticked, rows with a zero or credit balance are skipped.
                ' With only "closed" ticked (next block), rows owing 0.01 or more are skipped, so
                ' zero and credit balances remain. With both or neither ticked, every row passes.
                If chkISO.Checked = True And chkISC.Checked = False Then
                    If ldrIR_New.Item(13) <= 0 Then
                        ' The new row was never added, so rejecting it and moving to the next
                        ' record discards it.
                        ldrIR_New.RejectChanges()
                        Continue Do
                    End If
                End If
                If chkISO.Checked = False And chkISC.Checked = True Then
                    If ldrIR_New.Item(13) >= 0.01 Then
                        ldrIR_New.RejectChanges()
                        Continue Do
                    End If
                End If
                ' A Null maximum bill amount means none of the invoice's lines carry a bill
                ' amount, so the invoice is left out.
                If IsDBNull(lrdProject("cMaxAmt")) Then
                    ldrIR_New.RejectChanges()
                    Continue Do
                Else

                    ldrIR_New.Item("Late Fee") = 0
                    ldrIR_New.Item(7) = lrdProject("cTransactionID").ToString()
                    ldrIR_New.Item(8) = lrdProject("cTransactionInvSendBillFlag") & ""
                    ldrIR_New.Item(9) = lrdProject("cTransactionJointInv") & ""
                    ldrIR_New.Item(11) = ""
                    ldrIR_New.Item(2) = lrdProject("TransactionInvNum") & ""
                    If Not IsDBNull(lrdProject("cTransactionDate")) Then ldrIR_New.Item(3) = lrdProject("cTransactionDate")
                    ldrIR_New.Item(4) = lrdProject("cProjectID") & ""
                    ldrIR_New.Item("ProjectIRateDays") = lrdProject("cProjectIRateDays") & ""
                    ldrIR_New.Item("ProjectIRate") = lrdProject("cProjectIRate") & ""
                    'Check Joint Inv first Then use Project Name
                    If CBool(lrdProject("cTransactionJointInv")) = True Then
                        ldrIR_New.Item(5) = "JOINT INV"
                    Else
                        ldrIR_New.Item(5) = lrdProject("cProjectName") & ""
                    End If

                    ldrIR_New.Item("ProjectConType") = lrdProject("cProjectConType") & ""

                    ldrIR_New.Item(15) = lrdProject("cProjectInvoiceType") & ""
                    ' Blank invoice, joint and statement types fall back to "Standard".
                    If ldrIR_New.Item(15) = "" Then ldrIR_New.Item(15) = "Standard"
                    'Invoice File name()
                    ldrIR_New.Item(16) = lrdProject("cProjectInvoiceFile") & ""
                    'Added to save file name.
                    fs_ProjectInvoiceFile = ldrIR_New.Item(16)

                    'Joint Invoice Type()
                    ldrIR_New.Item(19) = lrdProject("cProjectJointInvType") & ""
                    If ldrIR_New.Item(19) = "" Then ldrIR_New.Item(19) = "Standard"
                    'Joint Invoice File name()
                    ldrIR_New.Item(20) = lrdProject("cProjectJointInvFile") & ""
                    'Statement type
                    ldrIR_New.Item(17) = lrdProject("cProjectStatementType") & ""
                    If ldrIR_New.Item(17) = "" Then ldrIR_New.Item(17) = "Standard"
                    'Statement  File name()
                    ldrIR_New.Item(18) = lrdProject("cProjectStatementFile") & ""
                    'Manual Invoice File name()
                    fs_ProjectMIFile = lrdProject("cProjectMIFile") & ""
                    ' These page fields are overwritten for every row, so after the loop they hold
                    ' the last added invoice's files.
                    fs_JointInvFile = lrdProject("cProjectJointInvFile") & ""
                    fs_ProjectStatementFile = lrdProject("cProjectStatementFile") & ""
                    ldrIR_New.Item(22) = lrdProject("cClientID") & ""
                    'MaxEmpID
                    ldrIR_New.Item(23) = lrdProject("cMaxEmpID") & ""
                    ldrIR_New.Item("IsManualInv") = 0
                    ' For manual invoices, the manual-invoice type (or "Custom") and file replace
                    ' the ones set above. When the project has no manual-invoice file, the default
                    ' from ViewState is used.
                    If lrdProject("cTransactionManInv") = True Then
                        If (lrdProject("cProjectMIType") & "") = "" Then
                            ldrIR_New.Item(15) = "Custom"
                        Else
                            ldrIR_New.Item(15) = lrdProject("cProjectMIType")
                        End If
                        ldrIR_New.Item(16) = fs_ProjectMIFile
                        If Trim(ldrIR_New.Item(16)) = "" Then ldrIR_New.Item(16) = Me.ViewState("gs_ManualInvDef")
                        ldrIR_New.Item("IsManualInv") = -1
                    End If
                    ' The late fee shown is the outstanding fee: the largest fee minus the total
                    ' received. For example, 50 - 20 = 30. When nothing has been received, the
                    ' full fee stays and LateFeeRecd is "0".
                    If Not IsDBNull(lrdProject("cTransactionLateFeeAmt")) Then
                        ldrIR_New.Item("Late Fee") = lrdProject("cTransactionLateFeeAmt")
                    Else
                        ldrIR_New.Item("Late Fee") = "0"
                    End If
                    If Not IsDBNull(lrdProject("cTransactionLateFeeRecd")) Then
                        ldrIR_New.Item("LateFeeRecd") = lrdProject("cTransactionLateFeeRecd")
                        ldrIR_New.Item("Late Fee") = CDec(ldrIR_New.Item("Late Fee")) - lrdProject("cTransactionLateFeeRecd")
                    Else
                        ldrIR_New.Item("LateFeeRecd") = "0"
                    End If
                    'Joint Inv
                    If CBool(lrdProject("cTransactionJointInv")) = True Then
                        ' ldrIR_Old points to the same DataRow object as ldrIR_New, so the else
                        ' branch appends to the current row. The project ID is captured here,
                        ' before column 4 is overwritten with "JOINT INV" below.
                        If ldrIR_New.Item("ProjIDJoint") = "" Then
                            ldrIR_New.Item("ProjIDJoint") = ldrIR_New.Item("Project ID")
                        Else
                            ldrIR_Old = ldrIR_New
                            ldrIR_Old("ProjIDJoint") += "|" & ldrIR_New.Item("Project ID")
                        End If
                        ' set the ProjectID field to JOINT INV for Join inv processing later. ProjectID is used in destination table.
                        ldrIR_New.Item(4) = "JOINT INV"
                        'Joint Invoice File name()
                        ldrIR_New.Item(16) = fs_JointInvFile
                        ' Joint invoices use the project's joint-invoice file, or the ViewState
                        ' default when that file is blank.
                        If Trim(ldrIR_New.Item(16)) = "" Then ldrIR_New.Item(16) = Me.ViewState("gs_JointInvDef")
                        ' This is being used later in Preview Invoice code that 
                        'it is a Joint invoice and used to assign ProjID of that sub project.
                        ldrIR_New.Item(24) = ""
                    End If
                    ldrIR_New.Item(21) = lrdProject("cEmail_Invoice") & ""
                    ' The earliest line date is stored as a short-date string for display.
                    If Not IsDBNull(ldrIR_New.Item(3)) Then
                        ldrIR_New.Item(3) = Format(ldrIR_New.Item(3), "short date")
                    End If

                    ' Rows from the first pass are 0. Rows from the archive pass are -1, because
                    ' lb_InvIsvoid is set only when switching to the archive tables.
                    If lb_InvIsvoid Then
                        ldrIR_New.Item("IsVoid") = -1
                    Else
                        ldrIR_New.Item("IsVoid") = 0
                    End If

                    ldrIR_New.Item("IsDraft") = lrdProject("cIsDraft")

                    ldrIR_New.Item(29) = lrdProject("cAmount")
                    If IsDBNull(ldrIR_New.Item(29)) Then ldrIR_New.Item(29) = 0
                    ldrIR_New.Item(30) = lrdProject("cMST")
                    If IsDBNull(ldrIR_New.Item(30)) Then ldrIR_New.Item(30) = 0
                    ldrIR_New.Item(31) = lrdProject("cMET")
                    If IsDBNull(ldrIR_New.Item(31)) Then ldrIR_New.Item(31) = 0
                    ldrIR_New.Item(32) = lrdProject("cTotalTax")
                    If IsDBNull(ldrIR_New.Item(32)) Then ldrIR_New.Item(32) = 0

                    Dim DueDateChk As Date
                    ' If the invoice has no date, DueDateChk keeps the default Date value when it
                    ' is passed on.
                    If Not IsDBNull(lrdProject("cTransactionDate")) Then DueDateChk = CDate(lrdProject("cTransactionDate"))
                    If CBool(lrdProject("cTransactionJointInv")) = True Then
                        ldrIR_New.Item(33) = ff_getDueDate(True, lrdProject("cProjectID") & "", lrdProject("cClientID") & "", DueDateChk)
                    Else
                        ldrIR_New.Item(33) = ff_getDueDate(False, lrdProject("cProjectID") & "", lrdProject("cClientID") & "", DueDateChk)
                    End If

                    ' Days overdue is the positive day count from the due date to today, otherwise
                    ' 0. For example, a due date ten days ago gives 10, and a future due date
                    ' gives 0.
                    If DateDiff(DateInterval.Day, CDate(ldrIR_New.Item(33)), Today) > 0 Then
                        ldrIR_New.Item(34) = DateDiff(DateInterval.Day, CDate(ldrIR_New.Item(33)), Today)
                    Else
                        ldrIR_New.Item(34) = 0
                    End If
                    ldrIR_New.Item("ProjectManager") = lrdProject("ProjectManager")

                    ' Blank aggregates become "0" so the retainage and fixed-fee columns never
                    ' hold an empty text value.
                    ldrIR_New.Item("Retainage") = IIf(lrdProject("cRetainageAmount").ToString.Trim = "", "0", lrdProject("cRetainageAmount"))
                    ldrIR_New.Item("RetainagePaid") = IIf(lrdProject("cRetainagePayAmt").ToString.Trim = "", "0", lrdProject("cRetainagePayAmt"))
                    ldrIR_New.Item("FixedFee") = IIf(lrdProject("cFixedFee").ToString.Trim = "", "0", lrdProject("cFixedFee"))

                    ldrIR_New.Item("ApprovalStatus") = lrdProject("cApprovalStatus") & ""
                    ldrIR_New.Item("SubmittedBy") = lrdProject("cSubmittedBy") & ""
                    ldrIR_New.Item("ApprovedBy") = lrdProject("cApprovedBy") & ""

                    ldrIR_New.Item("IsLateFeeInvoice") = IIf(IsDBNull(lrdProject("IsLateFeeInvoice")), 0, lrdProject("IsLateFeeInvoice"))
                    ' Late-fee invoices always use the finance-charge report file with type
                    ' Standard. This overrides any manual or joint choice made above, and also
                    ' updates fs_ProjectInvoiceFile.
                    If ldrIR_New.Item("IsLateFeeInvoice") = -1 Then
                        ldrIR_New.Item(15) = "Standard"
                        fs_ProjectInvoiceFile = "Manual Invoices\Finance Charge Invoice.rpc"
                        ldrIR_New.Item(16) = fs_ProjectInvoiceFile
                    End If

                    'Done. Add it to table
                    dtIR.Rows.Add(ldrIR_New)
                End If

            Loop
            ' Errors during binding and the archive pass still jump to L0.
            On Error GoTo L0
            ' The reader is closed before the grid is bound and before a second pass opens another
            ' reader on the same connection.
            If Not lrdProject Is Nothing Then
                If Not lrdProject.IsClosed Then
                    lrdProject.Close()
                End If
            End If
            ' The filled table is written back so other handlers on the page read the same rows
            ' the grid shows.
            Session("dtIR") = dtIR

            'Start Bind Grid()
            gridIR.CurrentPageIndex = 0
            ' Paging and selection are reset before binding so the grid opens on its first page.
            ' Binding happens after each pass, so after the archive pass the grid shows both sets
            ' of rows.
            gridIR.SelectedIndex = -1
            ControlHoursChecker.BindGrid(gridIR, CType(Session("dtIR"), DataTable))
            gridIR.SelectedIndex = -1
            Call fp_FillInvNoGridColumn()
            fp_ApplyColorCode()
            'End Bind Grid()
            lrdProject = Nothing
            lrsProject = Nothing
            ' Replacing text in the finished SQL renames every TransactionTable occurrence,
            ' including hard-coded ones and any inside the embedded filter text. Clearing
            ' lb_RetriveVoid stops the loop after this second pass.
            If lb_RetriveVoid Then
                ls_SelectTransTable = "TransactionArchive"
                lsSQL = lsSQL.Replace("TransactionTable", "TransactionArchive")
                lsWhere = lsWhere.Replace("TransactionTable", "TransactionArchive")
                lb_RetriveVoid = False
                lb_InvIsvoid = True
            Else
                Exit Do
            End If
        Loop

        ' Keeps the normal path from falling into the handler below.
        Exit Sub
' On error the reader is closed, the grid is emptied and the user is told the listing failed.
L0:
        ' Closing the reader leaves Session("cnGlobal") usable for the next request.
        If Not lrdProject Is Nothing Then
            If Not lrdProject.IsClosed Then
                lrdProject.Close()
            End If
        End If
        lrdProject = Nothing
        lrsProject = Nothing
        Dim ldtIRErr As DataTable = CType(Session("dtIR"), DataTable)
        If Not ldtIRErr Is Nothing Then
            ' Clearing the table drops rows already added by a partial first or second pass, so no
            ' half-built listing is shown. If the session table does not exist, the grid is not
            ' rebound.
            ldtIRErr.Rows.Clear()
            gridIR.CurrentPageIndex = 0
            gridIR.SelectedIndex = -1
            ControlHoursChecker.BindGrid(gridIR, ldtIRErr)
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Retrieve Error Message", "<script language=Javascript> alert('The invoices could not be retrieved. Please try again.'); </script>")
    End Sub

#End Region

#Region " LAYOUT "

#End Region

End Class
End Namespace
