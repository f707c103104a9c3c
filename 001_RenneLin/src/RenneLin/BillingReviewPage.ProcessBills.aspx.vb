' Turns each billing-review grid row marked for billing into a saved invoice transaction, then
' ties that row's pending time entries, expenses and billing-schedule detail to the transaction.
' For each selected row it picks an invoice number (draft, per-project custom or shared
' auto-increment), and joint rows with the same group and client share one number. It then builds
' and saves a Transaction row, marks the time and expense records, renumbers their lines and
' computes invoice totals. Per-row results go into page-level print arrays, and used
' auto-increment numbers are collected and written back once after the loop.
Option Strict Off
Imports System.Data.OleDb
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports RenneLin

Namespace RenneLin
    Partial Public Class BillingReviewPage
        Inherits System.Web.UI.Page


#Region "Code"

#Region "Bill Processing"
        ''' <summary>
        ''' Expects the per-row arrays (fs_Bill, fs_ProjID, the amount arrays and so on) to hold
        ''' fi_Rows entries, and the session keys cnGlobal, gs_DataProvider, BR_SessionGUID and
        ''' gs_UserID to be set. Errors jump to PROC_ERR, which resumes at the statement after the
        ''' failing one, so a failing step is passed over and the loop goes on. The transaction save
        ''' is the one step that checks Err itself.
        ''' </summary>
        Private Sub fp_ProcessBills()
            Dim lsSQL As String
            Dim oCmdTmp As OleDbCommand
            Dim dsBillSched As DataSet
            Dim llBSDNextBillNumber As String
            Dim lrsBillSched As DataTable
            Dim liCounter As Short
            Dim liCounter2 As Short
            Dim lsInvNum As String
            Dim lrowTransaction As DataRow
            Dim lguidTransactionID As System.Guid
            Dim lguidNewTransID As System.Guid
            ' Collects each non-draft invoice number of a project without custom numbering used in
            ' this run. It stays Nothing when none is recorded and is handed to
            ' subUpdateLastInvNum after the loop.
            Dim lsLastUsedList() As String
            Dim liLastUsedListIndex As Integer = 0
            Dim lsSqlFmt As String
            Dim lsSQLSec As String
            Dim lsSQLUtc As String
            Dim lcnGlobal As OleDbConnection
            Dim lsProjIDSql As String

            Dim lrowProject As DataRow
            Dim lsMessage As String
            Dim lbAlertMessageShown As Boolean = False

            Dim lfExchgMult As Single
            Dim lsDataFormat As String

            On Error GoTo PROC_ERR

            fp_InitializeDataAdapter()
            fp_ReFillArrarys()

            liLastUsedListIndex = 0
            Dim isDuplicate As Boolean = False
            dsBillSched = New DataSet
            oCmdTmp = New OleDbCommand
            ' Holds the schedule bill number as text. It is read only for rows whose schedule flag
            ' is true, after that row's own detail query has set it.
            llBSDNextBillNumber = "0"
            ' One command object on the session connection runs the expense, time-entry and
            ' schedule UPDATE statements for every row.
            oCmdTmp.Connection = Session("cnGlobal")

            ' The group arrays pair a joint group ID and client ID with the invoice number issued
            ' for them. They are cleared each run, so numbers never carry over from an earlier
            ' run.
            Erase fs_GroupID
            Erase fs_GroupInv
            fi_GroupCount = 0
            Erase fs_GroupCLient


            ' ReDim to the grid's row count gives one spare slot because VB upper bounds are
            ' inclusive. Slot 0 stays empty since fi_GroupCount is incremented before each store,
            ' so n joint groups fill slots 1 to n.
            ReDim fs_GroupID(gridBR.Rows.Count)
            ReDim fs_GroupInv(gridBR.Rows.Count)
            ReDim fs_GroupCLient(gridBR.Rows.Count)

            ' The print arrays get one entry per transaction actually saved, at index
            ' fi_PrintCount, which ends equal to the number saved.
            Erase fs_PrintInvoiceNum
            Erase fs_PrintContractType
            Erase fl_PrintTransactionID
            fi_PrintCount = 0
            ReDim fs_PrintInvoiceNum(gridBR.Rows.Count)
            ReDim fs_PrintContractType(gridBR.Rows.Count)
            ReDim fl_PrintTransactionID(gridBR.Rows.Count)
            ' Becomes True as soon as any row is marked for billing, even if that row's save later
            ' fails.
            fb_validProcess = False

            ' Only rows whose fs_Bill flag is "-1" are processed; every other row is skipped
            ' entirely.
            For liCounter = 0 To fi_Rows - 1
                If fs_Bill(liCounter) = "-1" Then
                    fb_validProcess = True
                    ' Single quotes in the project ID are doubled once here, and every later
                    ' statement that filters on this project reuses the escaped value.
                    lsProjIDSql = Replace(fs_ProjID(liCounter), "'", "''")
                    lsSql = "SELECT UseCustomInvNum,InvPrefix,InvPostFix, InvNum FROM Project Where ProjectID='" & lsProjIDSql & "';"
                    lcnGlobal = Session("cnGlobal")
                    ' Fetches the project's invoice-numbering settings. UseCustomInvNum = -1
                    ' selects the project's own sequence, and InvPrefix and InvPostFix are used
                    ' near the end to strip the stored number.
                    lrowProject = ControlHoursChecker.gf_GetDataTable(lcnGlobal, lsSql, 1, 10, CInt(Session("MaximumRecords")), True).Rows(0)

                    ' A row with an empty joint flag always gets a shared "INV" auto-increment
                    ' number, whether or not the run is a draft or the project uses custom
                    ' numbers.
                    If fs_Joint(liCounter) <> "" Then
                        If fs_Joint(liCounter) Then
                            ' Searches the groups issued so far for the same group ID and client;
                            ' a match reuses that number and jumps past numbering. Example: rows 0
                            ' and 3 are both in group G1 for client C1. Row 0 stores G1/C1 in slot
                            ' 1 with a new number, and row 3 finds slot 1 and gets the same
                            ' number.
                            For liCounter2 = 0 To fi_GroupCount
                                If fs_GroupID(liCounter2) = fs_Grp(liCounter) And fs_GroupCLient(liCounter2) = fs_ClientID(liCounter) Then
                                    lsInvNum = fs_GroupInv(liCounter2)
                                    GoTo LookForMore
                                End If
                            Next liCounter2
                            ' With no match, a new group slot is opened and a fresh number is
                            ' issued. A draft run takes precedence over custom numbering.
                            fi_GroupCount = fi_GroupCount + 1
                            fs_GroupID(fi_GroupCount) = fs_Grp(liCounter)

                            If fb_DraftInvoice Then
                                lsInvNum = gf_AutoIncrement(gs_LastInvNum, "LastInvNum", False, "DRAFT")
                            Else
                                If lrowProject("UseCustomInvNum") = -1 Then
                                    lsInvNum = fp_GetNextInvNo(fs_ProjID(liCounter))
                                Else
                                    lsInvNum = gf_AutoIncrement(gs_LastInvNum, "LastInvNum", False, "INV")
                                End If
                            End If

                            ' Braces are stripped and the number is capped at 95 characters, so a
                            ' 100-character value keeps its first 95. Each numbering path repeats
                            ' the same cleanup.
                            lsInvNum = lsInvNum.Replace("{", "")
                            lsInvNum = lsInvNum.Replace("}", "")

                            If lsInvNum.Length > 95 Then
                                lsInvNum = lsInvNum.Substring(0, 95)
                            End If
                            ' The client is stored with the group, so later rows must match both.
                            ' Rows in the same group but for different clients get separate
                            ' numbers.
                            fs_GroupInv(fi_GroupCount) = lsInvNum
                            fs_GroupCLient(fi_GroupCount) = fs_ClientID(liCounter)
                        Else
                            If fb_DraftInvoice Then
                                lsInvNum = gf_AutoIncrement(gs_LastInvNum, "LastInvNum", False, "DRAFT")
                            Else
                                If lrowProject("UseCustomInvNum") = -1 Then
                                    lsInvNum = fp_GetNextInvNo(fs_ProjID(liCounter))
                                Else
                                    lsInvNum = gf_AutoIncrement(gs_LastInvNum, "LastInvNum", False, "INV")
                                End If
                            End If

                            lsInvNum = lsInvNum.Replace("{", "")
                            lsInvNum = lsInvNum.Replace("}", "")

                            If lsInvNum.Length > 95 Then
                                lsInvNum = lsInvNum.Substring(0, 95)
                            End If
                        End If
                    Else
                        lsInvNum = gf_AutoIncrement(gs_LastInvNum, "LastInvNum", False, "INV")

                        lsInvNum = lsInvNum.Replace("{", "")
                        lsInvNum = lsInvNum.Replace("}", "")

                        If lsInvNum.Length > 95 Then
                            lsInvNum = lsInvNum.Substring(0, 95)
                        End If
                    End If
' Joint rows that matched an existing group arrive here directly, skipping generation and cleanup
' because the stored number was already cleaned.
LookForMore:

                    ' Outside draft runs, a number that ff_IsDuplicateInvoice reports as existing
                    ' skips the whole row. Nothing is saved and none of its records are updated.
                    If fb_DraftInvoice = False And ff_IsDuplicateInvoice(lsInvNum) Then
                        isDuplicate = True
                    Else

                        '***********BILLING SCHEDULE**************
                        If CBool(fs_BillSched(liCounter)) Then
                            ' Reads this row's billing-schedule detail by BSDCounter, with quotes
                            ' doubled, into the shared BillSched table.
                            lsSql = "SELECT BillingScheduleDetail.* FROM BillingScheduleDetail "
                            lsSql = lsSql & " WHERE BSDCounter = '" & Replace(fs_BSDCounter(liCounter).ToString, "'", "''") & "';"
                            Dim da As New OleDbDataAdapter(lsSql, CType(Session("cnGlobal"), OleDbConnection))
                            Dim cb As New OleDbCommandBuilder(da)
                            ' The BillSched table is cleared before each fill, so it holds only
                            ' the rows read for this grid row.
                            dsBillSched.Clear()
                            da.Fill(dsBillSched, "BillSched")
                            lrsBillSched = dsBillSched.Tables("BillSched")
                            If lrsBillSched.Rows.Count = 0 Then
                                llBSDNextBillNumber = "0"
                            Else
                                ' Takes BSDBillNum from the last row returned. Concatenating with
                                ' "" turns a null into an empty string, which then falls back to
                                ' "0".
                                llBSDNextBillNumber = lrsBillSched.Rows(lrsBillSched.Rows.Count - 1).Item("BSDBillNum") & ""
                                If llBSDNextBillNumber = "" Then llBSDNextBillNumber = "0"
                            End If
                            lrsBillSched = Nothing
                        End If
                        '***********BILLING SCHEDULE**************

                        lrowTransaction = f_dsTransaction.Tables("Transaction").NewRow

                        ' The key is generated here rather than by the database, so it is known
                        ' before the save.
                        lguidNewTransID = System.Guid.NewGuid()
                        lrowTransaction.Item("TransactionID") = lguidNewTransID
                        ' TransactionDate is local time in general date format, while LastUpdated
                        ' further down is stored as UTC.
                        lrowTransaction.Item("TransactionDate") = FormatDateTime(Now(), vbGeneralDate)
                        lrowTransaction.Item("ProjectID") = fs_ProjID(liCounter)
                        lrowTransaction.Item("TransactionInvBillAmt") = CDec(fs_AmtNextDue(liCounter))
                        lrowTransaction.Item("TransactionInvSendBillFlag") = "Y"
                        lrowTransaction.Item("InvSendStatementFlag") = "Y"

                        'ADD REPORT MESSAGE
                        lsSql = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & lsProjIDSql & "';"
                        ' The project's invoice message is copied only when it is non-empty;
                        ' otherwise the column keeps its default.
                        Dim sTempMessageInvoice As String = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                        If Not (sTempMessageInvoice = "") Then
                            lrowTransaction.Item("MessageOnInvoice") = gf_ExecuteQueryScalar(lsSql, Session("cnGlobal"))
                        End If

                        ' Draft rows get IsDraft -1 and have the number wrapped in angle brackets,
                        ' so "X" is saved as "<X>". Draft numbers are not added to the used list.
                        lrowTransaction.Item("IsDraft") = 0
                        If fb_DraftInvoice Then
                            lrowTransaction.Item("IsDraft") = -1
                            lsInvNum = "<" & lsInvNum & ">"

                        ElseIf lrowProject("UseCustomInvNum") <> -1 Then
                            lrowTransaction.Item("IsDraft") = 0
                            lsInvNum = lsInvNum

                            ReDim Preserve lsLastUsedList(liLastUsedListIndex)
                            lsLastUsedList(liLastUsedListIndex) = lsInvNum
                            liLastUsedListIndex = liLastUsedListIndex + 1
                        End If
                        lrowTransaction.Item("TransactionInvNum") = lsInvNum
                        lrowTransaction.Item("calcHoursWorked") = CDbl(_hours(liCounter))
                        If fs_Memo(liCounter).Trim <> "" Then
                            lrowTransaction.Item("TransactionMemo") = fs_Memo(liCounter)
                        End If
                        If fs_Memo2(liCounter).Trim <> "" Then
                            lrowTransaction.Item("TransactionMemo2") = fs_Memo2(liCounter)
                        End If
                        ' PRA is the part of the retainer not covered by the client retainer. For
                        ' example, a retainer of 500 with 200 client-applied gives CRA 200 and PRA
                        ' 300.
                        lrowTransaction.Item("InvRetainerAmtApplied") = CDec(fs_Retainer(liCounter))
                        lrowTransaction.Item("CRA") = CDec(fs_ClientRetApplied(liCounter))
                        lrowTransaction.Item("PRA") = CDec(fs_Retainer(liCounter)) - CDec(fs_ClientRetApplied(liCounter))
                        lrowTransaction.Item("TransactionInvDiscount") = CDec(fs_Discount(liCounter))
                        ' The invoice period comes from the page's date boxes and is the same for
                        ' every row in the run, so both boxes must hold valid dates.
                        lrowTransaction.Item("TransactionInvDateFrom") = CDate(txtDateFrom.Text)
                        lrowTransaction.Item("TransactionInvDateTo") = CDate(txtDateTo.Text)
                        ' The schedule bill number is stored as a Short only for rows on a billing
                        ' schedule; other rows leave TransactionInvPPNum unset.
                        If fs_BillSched(liCounter) <> "" Then
                            If CBool(fs_BillSched(liCounter)) Then
                                lrowTransaction.Item("TransactionInvPPNum") = CShort(llBSDNextBillNumber)
                            End If
                        End If
                        ' The joint flag is stored as -1 or 0, and an empty flag counts as 0.
                        If fs_Joint(liCounter) <> "" Then
                            If CBool(fs_Joint(liCounter)) Then
                                lrowTransaction.Item("TransactionJointInv") = -1
                            Else
                                lrowTransaction.Item("TransactionJointInv") = 0
                            End If
                        Else
                            lrowTransaction.Item("TransactionJointInv") = 0
                        End If

                        lrowTransaction.Item("TransactionManInv") = False

                        lrowTransaction.Item("ExtraAmount") = CDec(fs_ExtraAmount(liCounter))

                        lrowTransaction.Item("ServiceAmt") = CDec(fs_ServiceAmt(liCounter)) 'admin service only
                        lrowTransaction.Item("ServiceTaxAmt") = CDec(fs_ServiceTaxAmt(liCounter))
                        lrowTransaction.Item("ExpAmt") = CDec(fs_ExpAmt(liCounter))
                        lrowTransaction.Item("ExpTaxAmt") = CDec(fs_ExpTaxAmt(liCounter))


                        lrowTransaction.Item("VendorServiceAmt") = Convert.ToDecimal(fs_VenServiceAmt(liCounter))
                        lrowTransaction.Item("VendorServiceTaxAmt") = Convert.ToDecimal(fs_VenServiceTaxAmt(liCounter))
                        lrowTransaction.Item("VendorExpenseAmt") = Convert.ToDecimal(fs_VenExpAmt(liCounter))
                        lrowTransaction.Item("VendorExpenseTaxAmt") = Convert.ToDecimal(fs_VenExpTaxAmt(liCounter))


                        ' An empty term ID is saved as DBNull; otherwise the text must parse as a
                        ' GUID.
                        If fs_TermID(liCounter) & "" = "" Then
                            lrowTransaction.Item("TermID") = System.DBNull.Value
                        Else
                            lrowTransaction.Item("TermID") = New System.Guid(fs_TermID(liCounter))
                        End If
                        ' The row's currency ID is passed to gp_subGetCurMF together with the
                        ' multiplier and format variables, which are then stored on the
                        ' transaction.
                        gp_subGetCurMF(fs_CurID(liCounter), lfExchgMult, lsDataFormat)
                        lrowTransaction.Item("CurrentMultiplier") = lfExchgMult
                        lrowTransaction.Item("CurrencyDataFormat") = lsDataFormat
                        lrowTransaction.Item("MainServiceTaxAmt") = CDec(fs_MainServiceTaxAmt(liCounter))
                        lrowTransaction.Item("MainExpenseTaxAmt") = CDec(fs_MainExpenseTaxAmt(liCounter))
                        lrowTransaction.Item("InvoiceDate") = CDate(fs_InvDate(liCounter))
                        lrowTransaction.Item("ClientID") = fs_ClientID(liCounter)
                        ' The contract ID is set only when the text is non-blank, leaving the
                        ' column null otherwise.
                        If Trim(_clientContractIds(liCounter)) <> "" Then
                            lrowTransaction.Item("CliConID") = _clientContractIds(liCounter)
                        End If
                        lrowTransaction.Item("PercentComplete") = CSng(fs_PercentComplete(liCounter))
                        ' Billable to date sums service, expenses and both main taxes. For
                        ' example, 1000 + 200 + 50 + 10 = 1260.
                        lrowTransaction.Item("calcAmtBillabletoDate") = (CDec(fs_AmtBillable(liCounter)) + CDec(fs_Exp(liCounter)) + _
                                                                    CDec(fs_MainServiceTaxAmt(liCounter)) + CDec(fs_MainExpenseTaxAmt(liCounter)))
                        lrowTransaction.Item("EmployeeID") = Session("gs_UserID")
                        lrowTransaction.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                        lrowTransaction.Item("calcServiceAmtBilledtoDate") = CDec(fs_ServiceAmtBilledtoDate(liCounter))
                        lrowTransaction.Item("calcExpAmtBilledtoDate") = CDec(fs_ExpAmtBilledtoDate(liCounter))
                        lrowTransaction.Item("calcExtraAmountBilledtoDate") = CDec(fs_ExtraAmountBilledToDate(liCounter))
                        lrowTransaction.Item("calcExtraTaxAmtBilledtoDate") = CDec(fs_ExtraTaxAmtBilledToDate(liCounter))
                        lrowTransaction.Item("calcExtraExpAmountBilledtoDate") = CDec(fs_ExtraExpAmountBilledToDate(liCounter))
                        lrowTransaction.Item("calcExtraExpTaxAmtBilledtoDate") = CDec(fs_ExtraExpTaxAmtBilledToDate(liCounter))
                        lrowTransaction.Item("calcServiceTaxAmtBilledtoDate") = CDec(fs_ServiceTaxAmtBilledtoDate(liCounter))
                        lrowTransaction.Item("calcMSTBilledtoDate") = CDec(fs_MSTBilledToDate(liCounter))
                        lrowTransaction.Item("calcMETBilledtoDate") = CDec(fs_METBilledToDate(liCounter))
                        lrowTransaction.Item("calcExpTaxAmtBilledToDate") = CDec(fs_ExpTaxAmtBilledToDate(liCounter))

                        ' An empty used-WUD value is saved as 0.
                        If fs_USEDWUD(liCounter) <> "" Then
                            lrowTransaction.Item("UsedWUD") = CInt(fs_USEDWUD(liCounter))
                        Else
                            lrowTransaction.Item("UsedWUD") = 0
                        End If

                        lrowTransaction.Item("RetainageAmount") = CDec(fs_RetainageAmt(liCounter))

                        lrowTransaction.Item("FixedFee") = CDec(fs_fixedFee(liCounter))

                        lrowTransaction.Item("CalcRetainageAmtToDate") = CDec(fs_retainageTillDate(liCounter))

                        lrowTransaction.Item("CalcRetainagePayAmtToDate") = CDec(fs_RetainagePayAmtToDate(liCounter))

                        lrowTransaction.Item("ExtraTaxAmount") = CDec(fs_ExtraTaxAmount(liCounter))
                        lrowTransaction.Item("ExtraExpAmount") = CDec(fs_ExtraExpAmount(liCounter))
                        lrowTransaction.Item("ExtraExpTaxAmount") = CDec(fs_ExtraExpTaxAmount(liCounter))
                        lrowTransaction.Item("calcExtraTaxAmtBilledToDate") = CDec(fs_ExtraTaxAmtBilledToDate(liCounter))
                        lrowTransaction.Item("calcExtraExpAmountBilledToDate") = CDec(fs_ExtraExpAmountBilledToDate(liCounter))
                        lrowTransaction.Item("calcExtraExpTaxAmtBilledToDate") = CDec(fs_ExtraExpTaxAmtBilledToDate(liCounter))

                        ' The row is added and saved at once so its ID can link the time entries
                        ' and expenses below. Errors are caught locally only around the adapter
                        ' Update.
                        With f_dsTransaction.Tables("Transaction")
                            .Rows.Add(lrowTransaction)
                            Err.Clear()

                            'Error handling: this prevents an error from duplicate transactions without breaking anything else.
                            On Error Resume Next
                            f_daTransaction.Update(f_dsTransaction.Tables("Transaction"))

                            ' If the save fails, the row is taken back out of the table so a later
                            ' Update does not retry it. Control then jumps to NoUpdate, so no
                            ' records, print entry or totals are produced for this row.
                            If Err.Number <> 0 Then
                                On Error GoTo PROC_ERR
                                .Rows.Remove(lrowTransaction)
                                GoTo NoUpdate
                            Else
                                On Error GoTo PROC_ERR
                            End If
                            ' The saved row is the last one in the table, so its TransactionID is
                            ' read back from there.
                            lguidTransactionID = .Rows(.Rows.Count - 1).Item("TransactionID")
                        End With

                        ' Records the saved invoice for printing; fi_PrintCount advances only
                        ' here.
                        fs_PrintInvoiceNum(fi_PrintCount) = lsInvNum
                        fs_PrintContractType(fi_PrintCount) = fs_ConType(liCounter)
                        fl_PrintTransactionID(fi_PrintCount) = lguidTransactionID
                        fi_PrintCount = fi_PrintCount + 1

                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL"
                                lsSqlFmt = "'" & fs_InvDate(liCounter) & "'"
                                lsSQLSec = "'" & FormatDateTime(Now(), vbGeneralDate) & "'"
                                lsSQLUtc = "'" & CStr(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "'"
                            Case Else
                                lsSqlFmt = "#" & fs_InvDate(liCounter) & "#"
                                lsSQLSec = "#" & FormatDateTime(Now(), vbGeneralDate) & "#"
                                lsSQLUtc = "#" & CStr(TimeZone.CurrentTimeZone.ToUniversalTime(Now())) & "#"
                        End Select


                        '************************************************************************
                        'update expense log

                        lsSQL = "UPDATE ExpenseLog SET ExpenseLog.ELBilled = 'P', "
                        ' Expenses pending for this review session are marked 'P' and linked to
                        ' the new transaction. These are rows with status 'L', a matching
                        ' BR_SessionGUID, this project, and posted -1 or 1.
                        lsSQL = lsSQL & "ExpenseLog.TransactionID = '" & lguidTransactionID.ToString & "'"
                        lsSQL = lsSQL & " WHERE ExpenseLog.ELBilled='L' AND "

                        ' Jet needs the {guid {...}} literal for the BRID comparison; other
                        ' providers compare against the braced GUID as a quoted string.
                        Select Case UCase(Session("gs_DataProvider"))
                            Case "JET"
                                lsSQL = lsSQL & " ((ExpenseLog.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                            Case Else
                                lsSQL = lsSQL & " ((ExpenseLog.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                        End Select

                        lsSQL = lsSQL & "ExpenseLog.ProjectID= '" & lsProjIDSql & "' AND (ExpenseLog.ELPosted=-1 or ExpenseLog.ELPosted = 1)"
                        With oCmdTmp
                            .CommandText = lsSQL
                            .ExecuteNonQuery()
                        End With

                        'update timeentries
                        If Convert.ToDouble(ServiceRatios(liCounter)) < 0 Then
                            ServiceRatios(liCounter) = "0"
                        End If

                        ' Pending time entries for this session and project are marked 'P', linked
                        ' to the transaction, and have WUD multiplied by the cleaned ratio.
                        lsSQL = "UPDATE TimeEntry SET TimeEntry.TEBillStatus = 'P', TimeEntry.WUD = (TimeEntry.WUD * " & gf_CleanNumber(CDbl(CDec(ServiceRatios(liCounter)))) & "), "

                        lsSQL = lsSQL & "TimeEntry.TransactionID = '" & lguidTransactionID.ToString & "'"
                        lsSQL = lsSQL & " WHERE (((TimeEntry.TEBillStatus)='L') AND "


                        Select Case UCase(Session("gs_DataProvider"))
                            Case "JET"
                                lsSQL = lsSQL & " ((TimeEntry.BRID)= {guid {" & Session("BR_SessionGUID").ToString & "}}) AND "
                            Case Else
                                lsSQL = lsSQL & " ((TimeEntry.BRID)= '{" & Session("BR_SessionGUID").ToString & "}') AND "
                        End Select

                        lsSQL = lsSQL & "((TimeEntry.ProjectID)= '" & lsProjIDSql & "') AND ((TimeEntry.TEPosted)= -1 or TimeEntry.TEPosted = 1));"


                        With oCmdTmp
                            .CommandText = lsSQL
                            .ExecuteNonQuery()
                        End With


                        Dim dtTE As New DataTable


                        'update timeentry linenumbers
                        lsSQL = "SELECT TEID,TEDate,LineNumber,CreatedOn FROM TimeEntry"

                        ' Selects the time entries just linked, ordered by date and then creation
                        ' time, so they can be renumbered.
                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL"
                                lsSQL = lsSQL & " WHERE TransactionID = '{" & lguidTransactionID.ToString & "}'"
                            Case Else
                                lsSQL = lsSQL & " WHERE TransactionID = {guid {" & lguidTransactionID.ToString & "}}"
                        End Select

                        lsSQL = lsSQL & " ORDER BY TEDate,CreatedOn;"
                        Dim oCmd As New OleDbCommand(lsSQL, Session("cnGlobal"))
                        Dim od As New OleDbDataAdapter(oCmd)
                        Dim oCb As New OleDbCommandBuilder(od)
                        od.Fill(dtTE)
                        If Not dtTE Is Nothing Then
                            Dim i As Integer
                            ' LineNumber is rewritten as 1 to n in that order, so entries dated
                            ' the 3rd, 1st and 2nd get 3, 1 and 2. The command builder writes the
                            ' changes back through od.Update.
                            For i = 0 To dtTE.Rows.Count - 1
                                dtTE.Rows(i).Item("LineNumber") = i + 1
                            Next
                        End If
                        od.Update(dtTE)
                        od.Dispose()
                        oCmd.Dispose()
                        dtTE.Dispose()

                        'update expense linenumbers
                        Dim dtEL As New DataTable
                        ' The expense lines linked to the transaction are renumbered the same way,
                        ' ordered by ELDate and then CreatedOn.
                        lsSQL = "SELECT ELID,ELDate,LineNumber,CreatedOn FROM ExpenseLog"

                        Select Case UCase(Session("gs_DataProvider"))
                            Case "SQL"
                                lsSQL = lsSQL & " WHERE TransactionID = '{" & lguidTransactionID.ToString & "}'"
                            Case Else
                                lsSQL = lsSQL & " WHERE TransactionID = {guid {" & lguidTransactionID.ToString & "}}"
                        End Select

                        lsSQL = lsSQL & " ORDER BY ELDate,CreatedOn;"
                        Dim oCmdEL As New OleDbCommand(lsSQL, Session("cnGlobal"))
                        Dim odEL As New OleDbDataAdapter(oCmdEL)
                        Dim oCbEL As New OleDbCommandBuilder(odEL)
                        odEL.Fill(dtEL)
                        If Not dtEL Is Nothing Then
                            Dim i As Integer
                            For i = 0 To dtEL.Rows.Count - 1
                                dtEL.Rows(i).Item("LineNumber") = i + 1
                            Next
                        End If
                        odEL.Update(dtEL)
                        odEL.Dispose()
                        oCmdEL.Dispose()
                        dtEL.Dispose()

                        '****************************************************************
                        'update billing schedule
                        '****************************************************************
                        If fs_BillSched(liCounter) Then
                            ' When no schedule row was read for this grid row, the detail
                            ' update is skipped.
                            If dsBillSched.Tables("BillSched").Rows.Count = 0 Then GoTo NoUpdateMyFriend

                            ' Schedule rows whose detail was found mark that detail record 'P' and
                            ' link it to the transaction.
                            lsSQL = "UPDATE BillingScheduleDetail "
                            lsSQL = lsSQL & "SET TransactionID = '{" & lguidTransactionID.ToString & "}', "
                            lsSQL = lsSQL & "BSDStatus = 'P' "
                            lsSQL = lsSQL & "WHERE BSDCounter = '{" & Replace(fs_BSDCounter(liCounter).ToString, "'", "''") & "}';"

                            oCmdTmp.CommandText = lsSQL
                            oCmdTmp.ExecuteNonQuery()
NoUpdateMyFriend:
                        End If


                        'calculate invoice totals
                        fp_CalcInvTotals(lguidTransactionID, fs_ProjID(liCounter), f_dsTransaction.Tables("Transaction"))

                        'First, check whether Bill/Rev should automatically mark
                        'projects as completed when 100%. Indicated by a System Setting
                        'within Bill/Rev called "FRMBILLREV_AUTO_COMPLETED".
                        lcnGlobal = Session("cnGlobal")
                        ' Auto-completion runs only when this setting equals "-1"; the default "0"
                        ' turns it off.
                        If ControlHoursChecker.gf_GetSettings(lcnGlobal, "FRMBILLREV_AUTO_COMPLETED", "0", False, "") = "-1" Then
                            'then, get the current project status.
                            Dim lsProjStatus As String
                            ' Projects whose status is already Completed are skipped.
                            lsProjStatus = gf_ExecuteQueryScalar("SELECT ProjectStatus FROM Project WHERE ProjectID ='" & lsProjIDSql & "';", Session("cnGlobal"))
                            'Compare its status--if it's already marked as Completed, skip it.
                            If lsProjStatus <> "Completed" Then

                                ' Only projects with a contract amount above zero are checked.
                                If CDec(ContractAmounts(liCounter) > 0) Then
                                    Dim dBalToDate As Double
                                    ' When expenses count toward the contract, expense and
                                    ' expense-tax amounts are added to the service amounts;
                                    ' otherwise only service and service tax count. For example,
                                    ' 800 billed plus 40 tax, and 150 plus 10 on this bill, gives
                                    ' 1000, which meets a 1000 contract.
                                    If fs_ExpensesPartOfContract(liCounter) = "1" Then
                                        dBalToDate = CDec(fs_ServiceAmtBilledtoDate(liCounter)) + CDec(fs_ExpAmtBilledtoDate(liCounter)) + CDec(fs_ServiceTaxAmtBilledtoDate(liCounter)) + _
                                                    CDec(fs_ExpTaxAmtBilledToDate(liCounter) + CDec(fs_ServiceAmt(liCounter)) + CDec(fs_ExpAmt(liCounter)) + CDec(fs_ServiceTaxAmt(liCounter)) + CDec(fs_ExpTaxAmt(liCounter)))
                                    Else
                                        dBalToDate = CDec(fs_ServiceAmtBilledtoDate(liCounter)) + _
                                                    CDec(fs_ServiceTaxAmtBilledtoDate(liCounter) + CDec(fs_ServiceAmt(liCounter)) + CDec(fs_ServiceTaxAmt(liCounter)))
                                    End If

                                    If dBalToDate >= CDec(ContractAmounts(liCounter)) Then
                                        ' The confirmation is sent only once per run, however many
                                        ' projects reach their contract amount.
                                        If lbAlertMessageShown = False Then

                                            lsMessage = "One or more of your " & Session("gs_Project_CusLabels_0") & "(s) have been billed 100% of the Contract Amount."

                                            lsMessage = lsMessage & "\nWould you like to change the status of such " & Session("gs_Project_CusLabels_0") & "(s) to 'Completed'?"
                                            JS.Confirm(lsMessage, "hid_f")
                                            lbAlertMessageShown = True
                                        End If

                                        ' Each qualifying project ID is appended quoted with a
                                        ' trailing comma, such as 'P1','P2', building a list kept
                                        ' in view state across postbacks.
                                        ViewState("MarkProjectsCompleted") = ViewState("MarkProjectsCompleted") & "'" & fs_ProjID(liCounter) & "'" & ","

                                    End If
                                End If
                            End If
                        End If

                        ' Custom numbers are written back only in non-draft runs, and only when
                        ' the row's skip flag is not "-1".
                        If Not fb_DraftInvoice Then 'IF DRAFT INVOICE THEN DO NOT UPDATE THE CUSTOM NUMBER

                            If lrowProject("UseCustomInvNum") = -1 And fs_SkipCustomInvoiceUpdate(liCounter) & "" <> "-1" Then

                                ' The numeric part is recovered by removing the prefix and
                                ' postfix. Prefix "A-", postfix "-Z" and invoice "A-105-Z" give
                                ' "105". Replace removes every occurrence anywhere in the text.
                                Dim sPrefix As String = lrowProject("InvPrefix") & ""
                                Dim sPostFix As String = lrowProject("InvPostFix") & ""
                                Dim sOnlyNumber As String

                                If sPrefix <> "" Then
                                    sOnlyNumber = lsInvNum.Replace(sPrefix, "")
                                Else
                                    sOnlyNumber = lsInvNum
                                End If

                                If sPostFix <> "" Then
                                    sOnlyNumber = sOnlyNumber.Replace(sPostFix, "")
                                End If

                                ' The stripped number is saved as the project's InvNum, with
                                ' quotes doubled.
                                lsSql = "UPDATE PROJECT SET InvNum = '" & Replace(sOnlyNumber, "'", "''") & "' where ProjectID ='" & lsProjIDSql & "'"
                                'Executing pro SQL
                                lcnGlobal = Session("cnGlobal")
                                ControlHoursChecker.gf_ExecuteQuery(lcnGlobal, lsSql)
                            End If

                        End If

' Failed saves and duplicate numbers both land here, and processing moves on to the next row.
NoUpdate:
                    End If

                End If

            Next

            ' The used list is written back once after all rows; it is Nothing when no number was
            ' recorded.
            If lsLastUsedList IsNot Nothing Then
                If lsLastUsedList.GetUpperBound(0) >= 0 Then

                    subUpdateLastInvNum(lsLastUsedList)
                End If
            End If

' Resume Next keeps a disposal error from surfacing.
PROC_EXIT:
            On Error Resume Next
            oCmdTmp.Dispose()
            Exit Sub

PROC_ERR:
            ' Any error in the procedure resumes at the statement after the one that failed, so
            ' processing continues with partial results rather than stopping.
            Resume Next

        End Sub

#End Region
#End Region

    End Class
End Namespace
