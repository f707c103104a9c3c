Option Strict Off
Option Explicit On
Imports System.Globalization
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Expects strFilter to be a complete SQL condition, because it is appended straight after a
    ''' trailing AND in the project query. Each qualifying project gets one slot in every fs_
    ''' parallel array. The slot index is the current row count of f_dtBillingReview. The slot is
    ''' filled from the Project row and from transaction totals, and is then handed to fp_AddData.
    ''' </summary>
    Private Sub fp_AddRecurringProjects(ByVal strFilter As String)
        '-----------------------------------------------------------------------------------------------------
        ' Summary: Add any of the Recurring Projects that were selected via the Dialog Window to the
        '           Billing Review data table.
        '           No filtering on Start or Due Dates takes place in this procedure.
        '-----------------------------------------------------------------------------------------------------
        Dim lrow As System.Data.DataRow
        Dim lrowNew As DataRow
        Dim tempDataAdapter As OleDb.OleDbDataAdapter
        Dim Cnt As Integer
        ' DaysSinceLastInv, MonthsSinceLastInv and YearsSinceLastInv are only set when a last
        ' invoice date exists. They are declared outside the loop, so they are not reset between
        ' projects.
        Dim itemp, DaysSinceLastInv, MonthsSinceLastInv As Short
        Dim iRecurrRow As Integer
        Dim linecnt, icounter As Short
        Dim Temp_Command As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim tempDataSet As DataSet = New DataSet
        Dim Rule_DataReader As OleDb.OleDbDataReader
        ' Set when a project has not yet reached its next billing period. It is checked at
        ' NextProject together with iSelectionType to decide whether the project is added anyway.
        Dim bSkipThisOne As Boolean = False
        Dim sRecurrFreq As String = ""
        Dim YearsSinceLastInv As Short
        Dim sProjID As String = ""
        Dim sProjName As String = ""
        Dim sBillSelect As String = ""
        Dim sProjConType As String = ""
        ' Holds the project's SelectionFlag. At NextProject, a value of -1 lets a project that
        ' failed the period test be added regardless.
        Dim iSelectionType As Integer = Nothing

        ' Any exception in this outer block is swallowed by the empty Catch. Rows already added
        ' stay in place, the remaining projects are not processed, and the grouping pass at the
        ' end does not run.
        Try
            Dim startBillNum As String = String.Concat(txtIDFrom.Text, "")
            Dim endBillNum As String = String.Concat(txtIDTo.Text, "")
            Dim startClientId As String = String.Concat(txtIDFrom.Text, "")
            Dim endClientId As String = String.Concat(txtIDTo.Text, "")
            Dim startPrjMgr As String = String.Concat(txtIDFrom.Text, "")
            Dim endPrjMgr As String = String.Concat(txtIDTo.Text, "")

            '  -- Query for Projects with Recurring Billing Types is simpler
            '  -- than for Development and complex Recurring Projects since the
            '  -- system contains no entry for Initial right after Development
            '  -- projects are billed in full. Therefore assume all recurring 
            '  -- projects are ready to be reviewed in Billing Review.

            With Temp_Command
                ' The session connection is shared by every per-project query below. A reader
                ' opened on it must be closed before the command runs its next statement.
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
            End With
            Dim strProjectQuery As String = "SELECT Project.* "
            strProjectQuery += "FROM Project "
            ' Employee control restriction: it applies when security is on, the user is not
            ' SUPERVISOR and fb_SkipEmployeeControl is false. The inner join then keeps only
            ' projects listed for this user in EmployeeControl with ControlType 1. Single quotes
            ' in the user ID are doubled so they stay inside the string literal.
            If Not fb_SkipEmployeeControl And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strProjectQuery += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') EC "
                strProjectQuery += "ON Project.ProjectID = EC.ControlID "
            End If
            ' A project qualifies when it is Active and is either one of the three recurring
            ' contract types, flagged with SelectionFlag -1, or marked AlwaysInBR. The clause ends
            ' in AND, so strFilter must supply the remaining condition.
            strProjectQuery += "WHERE  (ProjectConType = 'Recurring' OR ProjectConType = 'Recurring With Cap' OR ProjectConType = 'Recurring + Expense'  OR SelectionFlag = -1 OR AlwaysInBR <> 0) AND (ProjectStatus = 'Active') AND "
            strProjectQuery += strFilter

            ' The adapter is created with the project query. It is reused further down for the
            ' last-invoice-date lookup by swapping its SelectCommand text and parameters.
            tempDataAdapter = New OleDb.OleDbDataAdapter(strProjectQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' tempDataSet is created fresh for this call, so "Temp" does not exist yet on the
            ' first fill. The Clear only matters if the table were already present.
            If tempDataSet.Tables("Temp") IsNot Nothing Then
                tempDataSet.Tables("Temp").Clear()
            End If
            tempDataAdapter.Fill(tempDataSet, "Temp")

            ' Cnt walks the Temp rows. Cnt still indexes the Temp table later, in the AlwaysInBR
            ' test, after lrow has been reassigned to a Reccurring row.
            For Cnt = 0 To tempDataSet.Tables("Temp").Rows.Count - 1
                lrow = tempDataSet.Tables("Temp").Rows(Cnt)
                sProjID = lrow("ProjectID") & ""
                'Check to see if we have already added the project from the Billing Undefined Procedure.
                If Array.IndexOf(fs_ProjID, sProjID) >= 0 Then
                    GoTo NextProject
                Else
                    ' The new slot index equals the number of rows already in f_dtBillingReview.
                    ' Array slot N therefore corresponds to table row N, provided each earlier
                    ' project added exactly one row. Because itemp is a Short, the index can reach
                    ' at most 32767.
                    itemp = f_dtBillingReview.Rows.Count

                    ' ReDim Preserve grows each array to itemp + 1 elements and keeps the values
                    ' of earlier slots. The arrays must be grown before the slot at itemp is
                    ' written.
                    ReDim Preserve fs_Grp(itemp)
                    ReDim Preserve fs_ProjID(itemp)
                    ReDim Preserve fs_Description(itemp)
                    ReDim Preserve fs_ConType(itemp)
                    ReDim Preserve ContractAmounts(itemp)
                    ReDim Preserve fs_InvNum(itemp)
                    ReDim Preserve fs_DueDate(itemp)
                    ReDim Preserve fs_VenServiceAmt(itemp)
                    ReDim Preserve fs_VenServiceTaxAmt(itemp)
                    ReDim Preserve fs_VenExpAmt(itemp)
                    ReDim Preserve fs_VenExpTaxAmt(itemp)
                    ReDim Preserve fs_HasRules(itemp)
                    ReDim Preserve ServiceRatios(itemp)
                    ReDim Preserve fs_ActualServiceAmt(itemp)
                    ReDim Preserve fs_Memo2(itemp)
                    ReDim Preserve fs_PONum(itemp)
                    ReDim Preserve fs_TermID(itemp)
                    ReDim Preserve fs_CurID(itemp)
                    ReDim Preserve fs_AmtBilled(itemp)
                    ReDim Preserve fs_AmtPaid(itemp)
                    ReDim Preserve fs_AmtOwed(itemp)
                    ReDim Preserve _hours(itemp)
                    ReDim Preserve fs_AmtBillable(itemp)
                    ReDim Preserve fs_Exp(itemp)
                    ReDim Preserve fs_Retainer(itemp)
                    ReDim Preserve fs_Discount(itemp)
                    ReDim Preserve fs_AmtNextDue(itemp)
                    ReDim Preserve fs_Bill(itemp)
                    ReDim Preserve fs_Joint(itemp)
                    ReDim Preserve fs_ClientID(itemp)
                    ReDim Preserve fs_ProjMgr(itemp)
                    ReDim Preserve fs_Row(itemp)
                    ReDim Preserve fs_BillSched(itemp)
                    ReDim Preserve fs_BSDCounter(itemp)
                    ReDim Preserve fs_Memo(itemp)
                    ReDim Preserve fs_RetPaid(itemp)
                    ReDim Preserve fs_RetApply(itemp)
                    ReDim Preserve fs_RetAvail(itemp)
                    ReDim Preserve fs_ClientRetAvail(itemp)
                    ReDim Preserve fs_ExtraAmount(itemp)
                    ReDim Preserve fs_ExtraAmountBilledToDate(itemp)
                    ReDim Preserve fs_ServiceAmt(itemp)
                    ReDim Preserve fs_ExpAmt(itemp)
                    ReDim Preserve fs_ServiceTaxAmt(itemp)
                    ReDim Preserve fs_ExpTaxAmt(itemp)
                    ReDim Preserve fs_ProjJointFlag(itemp)
                    ReDim Preserve fs_InvDate(itemp)
                    ReDim Preserve _clientContractIds(itemp)
                    ReDim Preserve fs_MainServiceTax(itemp)
                    ReDim Preserve fs_MainExpenseTax(itemp)
                    ReDim Preserve fs_MainServiceTaxAmt(itemp)
                    ReDim Preserve fs_MainExpenseTaxAmt(itemp)
                    ReDim Preserve fs_PercentComplete(itemp)
                    ReDim Preserve fs_RetainageAmt(itemp)
                    ReDim Preserve fs_retainageTillDate(itemp)
                    ReDim Preserve fs_MaxRetainageAmt(itemp)
                    ReDim Preserve fs_fixedFee(itemp)
                    ReDim Preserve fs_fixedFeeToDate(itemp)
                    ReDim Preserve fs_ProjectFixedFee(itemp)
                    ReDim Preserve fs_ExcludeServiceLineTaxes(itemp)
                    ReDim Preserve fs_ExcludeExpenseLineTaxes(itemp)
                    ReDim Preserve fs_ExpensesPartOfContract(itemp)
                    ReDim Preserve fs_SkipCustomInvoiceUpdate(itemp)
                    ReDim Preserve fs_RetainagePayAmtToDate(itemp)
                    ReDim Preserve fs_ExtraTaxAmount(itemp)
                    ReDim Preserve fs_ExtraExpAmount(itemp)
                    ReDim Preserve fs_ExtraExpTaxAmount(itemp)
                    ReDim Preserve fs_ExtraTaxAmtBilledToDate(itemp)
                    ReDim Preserve fs_ExtraExpAmountBilledToDate(itemp)
                    ReDim Preserve fs_ExtraExpTaxAmtBilledToDate(itemp)

                    ' Amount fields default to the string "0" rather than blank, because later
                    ' Decimal.Subtract, Decimal.Add and CDec calls convert these strings
                    ' implicitly. An empty string would fail that conversion.
                    fs_Grp(itemp) = ""
                    fs_ProjID(itemp) = ""
                    fs_Description(itemp) = ""
                    fs_ConType(itemp) = ""
                    ContractAmounts(itemp) = ""
                    ' A null DueDate leaves the due date blank. Otherwise the date is formatted
                    ' with the culture's short date pattern.
                    If IsDBNull(lrow("DueDate")) Then
                        fs_DueDate(itemp) = ""
                    Else
                        fs_DueDate(itemp) = Format(lrow("DueDate"), "Short Date")
                    End If
                    fs_VenServiceAmt(itemp) = "0"
                    fs_VenServiceTaxAmt(itemp) = "0"
                    fs_VenExpAmt(itemp) = "0"
                    fs_VenExpTaxAmt(itemp) = "0"
                    ' HasRules starts at "-1" for every project. The billing schedule block sets
                    ' it to "-1" again when rules are found, so the value is the same either way.
                    fs_HasRules(itemp) = "-1"
                    ServiceRatios(itemp) = "1"
                    fs_ActualServiceAmt(itemp) = "0"
                    fs_Memo2(itemp) = ""
                    fs_PONum(itemp) = ""
                    fs_TermID(itemp) = ""
                    fs_CurID(itemp) = ""
                    fs_AmtBilled(itemp) = "0"
                    fs_AmtPaid(itemp) = "0"
                    fs_AmtOwed(itemp) = "0"
                    _hours(itemp) = ""
                    fs_AmtBillable(itemp) = ""
                    fs_Exp(itemp) = ""
                    fs_Discount(itemp) = "0"
                    fs_Retainer(itemp) = "0"
                    fs_AmtNextDue(itemp) = ""
                    fs_Bill(itemp) = "0"
                    fs_Joint(itemp) = ""
                    fs_ClientID(itemp) = ""
                    fs_ProjMgr(itemp) = ""
                    fs_Row(itemp) = ""
                    fs_BillSched(itemp) = "0"
                    fs_BSDCounter(itemp) = Nothing
                    fs_Memo(itemp) = ""
                    fs_RetPaid(itemp) = "0"
                    fs_RetApply(itemp) = "0"
                    fs_RetAvail(itemp) = "0"
                    fs_ClientRetAvail(itemp) = "0"
                    fs_ExtraAmount(itemp) = "0"
                    fs_ExtraAmountBilledToDate(itemp) = "0"
                    fs_ServiceAmt(itemp) = "0"
                    fs_ExpAmt(itemp) = "0"
                    fs_ServiceTaxAmt(itemp) = "0"
                    fs_ExpTaxAmt(itemp) = "0"
                    fs_ProjJointFlag(itemp) = False
                    ' The invoice date defaults to today in short date format.
                    fs_InvDate(itemp) = FormatDateTime(Now, DateFormat.ShortDate)
                    _clientContractIds(itemp) = ""
                    fs_RetainageAmt(itemp) = "0"
                    fs_retainageTillDate(itemp) = "0"
                    fs_MaxRetainageAmt(itemp) = "0"
                    fs_fixedFee(itemp) = "0"
                    fs_fixedFeeToDate(itemp) = "0"
                    fs_ProjectFixedFee(itemp) = "0"
                    fs_ExcludeServiceLineTaxes(itemp) = "0"
                    fs_ExcludeExpenseLineTaxes(itemp) = "0"
                    fs_ExpensesPartOfContract(itemp) = "0"
                    fs_SkipCustomInvoiceUpdate(itemp) = "0"
                    fs_RetainagePayAmtToDate(itemp) = "0"
                    fs_ExtraTaxAmount(itemp) = "0"
                    fs_ExtraExpAmount(itemp) = "0"
                    fs_ExtraExpTaxAmount(itemp) = "0"
                    fs_ExtraTaxAmtBilledToDate(itemp) = "0"
                    fs_ExtraExpAmountBilledToDate(itemp) = "0"
                    fs_ExtraExpTaxAmtBilledToDate(itemp) = "0"

                    '  -- Determine if Bill/Retainer or Commission for Bill is 
                    '  -- anchored with empty string
                    '  -- Retrieve Scheduling setup for project

                    sRecurrFreq = lrow("ProjectBillSchedFreq") & ""
                    ' A project with no billing schedule frequency is treated as Monthly in the
                    ' period test below.
                    If sRecurrFreq = "" Then
                        sRecurrFreq = "Monthly"
                    End If

                    ' SelectionFlag is converted through a string to an Integer, so a stored -1
                    ' becomes -1. A null flag counts as 0, meaning the project was not selected.
                    If Not IsDBNull(lrow("SelectionFlag")) Then
                        iSelectionType = lrow("SelectionFlag") & ""
                    Else
                        iSelectionType = 0
                    End If
                    'to distinguish selected records due to a selectionflag versus "Always keep project in billing review"
                    fs_ProjID(itemp) = sProjID
                    ' The joint invoice flag decides later whether this row keeps its client group
                    ' number or has it cleared.
                    fs_ProjJointFlag(itemp) = lrow("Joint_Invoice")
                    fs_Description(itemp) = lrow("ProjectName") & ""
                    fs_ConType(itemp) = lrow("ProjectConType") & ""
                    fs_PONum(itemp) = lrow("ProjectPONum") & ""
                    If Not IsDBNull(lrow("TermID")) Then
                        fs_TermID(itemp) = Convert.ToString(lrow("TermID"))
                    End If
                    If Not IsDBNull(lrow("CurrencyID")) Then
                        fs_CurID(itemp) = Convert.ToString(lrow("CurrencyID"))
                    End If
                    fs_PercentComplete(itemp) = lrow("PercentComplete") & ""
                    If fs_PercentComplete(itemp) = "" Then fs_PercentComplete(itemp) = "0"
                    ' ContractAmounts keeps "" when ProjectConAmt is null. The Recurring With Cap
                    ' check later converts this value to Decimal.
                    If Not IsDBNull(lrow("ProjectConAmt")) Then ContractAmounts(itemp) = CDbl(lrow("ProjectConAmt") & "")

                    fs_MainServiceTax(itemp) = lrow("MainServiceTax") & ""
                    If fs_MainServiceTax(itemp) = "" Then
                        fs_MainServiceTax(itemp) = "0"
                    End If
                    fs_MainExpenseTax(itemp) = lrow("MainExpenseTax") & ""
                    If fs_MainExpenseTax(itemp) = "" Then
                        fs_MainExpenseTax(itemp) = "0"
                    End If

                    ' Hours, billable amount and expenses are reset to "0" for these rows,
                    ' replacing the "" defaults set above.
                    _hours(itemp) = "0"
                    fs_AmtBillable(itemp) = "0"
                    fs_Exp(itemp) = "0"
                    ' The amount due starts as one period's recurring amount. The frequency test
                    ' below may multiply it by the number of elapsed periods.
                    If Not IsDBNull(lrow("ProjectBillSchedRecurrAmt")) Then
                        fs_AmtNextDue(itemp) = CDbl(lrow("ProjectBillSchedRecurrAmt") & "")
                        If fs_AmtNextDue(itemp) = "" Then fs_AmtNextDue(itemp) = "0"
                    Else
                        fs_AmtNextDue(itemp) = "0"
                    End If
                    fs_ClientID(itemp) = lrow("ClientID") & ""
                    _clientContractIds(itemp) = lrow("CliConID") & ""
                    fs_ProjMgr(itemp) = lrow("EmployeeID") & ""
                    fs_Row(itemp) = itemp

                    ' A null or blank FixedFee becomes "0" so later numeric use of the string does
                    ' not fail.
                    fs_ProjectFixedFee(itemp) = lrow("FixedFee") & ""
                    If fs_ProjectFixedFee(itemp) = "" Then fs_ProjectFixedFee(itemp) = "0"

                    '*****  -- Let's also see if this project has received any billings to date.
                    '*****  -- COPY OF QUERY IN MAIN INVOICING MODULE.
                    ' Query should exclude late fee invoice amounts.
                    sBillSelect = "SELECT TransactionTable.ProjectID, Sum(TransactionTable.TransactionInvBillAmt)"
                    ' The aggregate counts only invoiced transactions (TransactionInvNum other
                    ' than '0') and excludes late fee invoices. It groups by project and keeps
                    ' this project's group via HAVING, so it returns at most one row.
                    sBillSelect += " AS SumOfTransactionInvBillAmt, Sum(TransactionPayAmtApplied) AS AmtPaid, "
                    sBillSelect += " SUM(TransactionTable.ServiceAmt) AS ServiceAmtBilledtoDate, "
                    sBillSelect += " SUM(TransactionTable.ServiceTaxAmt) AS ServiceTaxAmtBilledtoDate, "
                    sBillSelect += " SUM(TransactionTable.MainServiceTaxAmt) AS MSTBilledToDate, "
                    sBillSelect += " SUM(TransactionTable.MainExpenseTaxAmt) AS METBilledToDate, "
                    sBillSelect += " SUM(TransactionTable.ExpTaxAmt) AS ExpTaxAmtBilledToDate, "
                    sBillSelect += " Sum(TransactionTable.PRA) AS SumOfInvRetainerAmtApplied,"
                    sBillSelect += " Sum(TransactionTable.ExtraAmount) AS ExtraAmountBilledToDate,"
                    sBillSelect += " Sum(TransactionTable.RetainageAmount) AS SumRetainageAmountToDate,"
                    sBillSelect += " Sum(TransactionTable.ExtraTaxAmount) AS ExtraTaxAmtBilledToDate,"
                    sBillSelect += " Sum(TransactionTable.ExtraExpAmount) AS ExtraExpAmountBilledToDate,"
                    sBillSelect += " Sum(TransactionTable.ExtraExpTaxAmount) AS ExtraExpTaxAmtBilledToDate,"
                    sBillSelect += " Sum (TransactionTable.ExpAmt) As ExpAmtBilledToDate "
                    sBillSelect += " From TransactionTable "
                    sBillSelect += " WHERE TransactionTable.TransactionInvNum <> '0' "
                    sBillSelect += " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0)"
                    sBillSelect += " GROUP BY TransactionTable.ProjectID"
                    sBillSelect += " HAVING (((TransactionTable.ProjectID)= ?));"
                    With Temp_Command
                        .CommandText = sBillSelect
                        .Parameters.Clear()
                        ' OleDb binds "?" placeholders by position, not by name. The "@ProjectID"
                        ' name is ignored, and the single parameter must stay the only one added.
                        .Parameters.AddWithValue("@ProjectID", sProjID)
                    End With

                    ' When the project has no invoiced transactions, no row is read and every
                    ' billed-to-date field keeps the default set above.
                    Rule_DataReader = Temp_Command.ExecuteReader()
                    While Rule_DataReader.Read()
                        If Not IsDBNull(Rule_DataReader("SumOfTransactionInvBillAmt")) Then
                            fs_AmtBilled(itemp) = String.Concat(Rule_DataReader("sumoftransactionInvBillAmt"), "")
                        End If

                        If Not IsDBNull(Rule_DataReader("ServiceAmtBilledtoDate")) Then
                            fs_ServiceAmtBilledtoDate(itemp) = String.Concat(Rule_DataReader("ServiceAmtBilledtoDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("ServiceTaxAmtBilledtoDate")) Then
                            fs_ServiceTaxAmtBilledtoDate(itemp) = String.Concat(Rule_DataReader("ServiceTaxAmtBilledtoDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("ExpTaxAmtBilledToDate")) Then
                            fs_ExpTaxAmtBilledToDate(itemp) = String.Concat(Rule_DataReader("ExpTaxAmtBilledToDate"), "")
                        End If
                        ' A null tax total would leave this entry empty, so it is forced to "0"
                        ' for later arithmetic.
                        If fs_ExpTaxAmtBilledToDate(itemp) = "" Then fs_ExpTaxAmtBilledToDate(itemp) = "0"
                        If Not IsDBNull(Rule_DataReader("ExtraAmountBilledToDate")) Then
                            fs_ExtraAmountBilledToDate(itemp) = String.Concat(Rule_DataReader("ExtraAmountBilledToDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("ExtraTaxAmtBilledToDate")) Then
                            fs_ExtraTaxAmtBilledToDate(itemp) = String.Concat(Rule_DataReader("ExtraTaxAmtBilledToDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("ExtraExpAmountBilledToDate")) Then
                            fs_ExtraExpAmountBilledToDate(itemp) = String.Concat(Rule_DataReader("ExtraExpAmountBilledToDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("ExtraExpTaxAmtBilledToDate")) Then
                            fs_ExtraExpTaxAmtBilledToDate(itemp) = String.Concat(Rule_DataReader("ExtraExpTaxAmtBilledToDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("MSTBilledToDate")) Then
                            fs_MSTBilledToDate(itemp) = String.Concat(Rule_DataReader("MSTBilledToDate"), "")
                        End If
                        If Not IsDBNull(Rule_DataReader("METBilledToDate")) Then
                            fs_METBilledToDate(itemp) = String.Concat(Rule_DataReader("METBilledToDate"), "")
                        End If

                        '  -- Retrieve the amount paid by client for this project up to now
                        If Not IsDBNull(Rule_DataReader("AmtPaid")) Then
                            fs_AmtPaid(itemp) = Rule_DataReader("AmtPaid") & ""
                        End If

                        '  -- Retrieve the amount of last paid retainer portion that has been
                        '  -- applied to the billed trans so far for this project.
                        If Not IsDBNull(Rule_DataReader("sumofInvRetainerAmtApplied")) Then
                            fs_RetApply(itemp) = Rule_DataReader("sumofInvRetainerAmtApplied") & ""
                        End If

                        '  -- Get user determined previous retainage - % or amt - applied 
                        '  -- or paid to them
                        If Not IsDBNull(Rule_DataReader("SumRetainageAmountToDate")) Then
                            fs_retainageTillDate(itemp) = Rule_DataReader("SumRetainageAmountToDate") & ""
                        Else
                            fs_retainageTillDate(itemp) = "0"
                        End If

                        If Not IsDBNull(Rule_DataReader("ExpAmtBilledToDate")) Then
                            fs_ExpAmtBilledtoDate(itemp) = String.Concat(Rule_DataReader("ExpAmtBilledToDate"), "")
                        End If
                        If fs_ExpAmtBilledtoDate(itemp) = "" Then fs_ExpAmtBilledtoDate(itemp) = "0"
                        ' The amount owed is billed minus paid, using implicit string-to-Decimal
                        ' conversion. For example, billed "1500" and paid "1000" give 500.
                        fs_AmtOwed(itemp) = Decimal.Subtract(fs_AmtBilled(itemp), fs_AmtPaid(itemp))
                    End While
                    ' The reader must be closed before Temp_Command runs the retainer query on the
                    ' same connection.
                    Rule_DataReader.Close()

                    '  -- Let's also see to determine if there are any substantial 
                    '  -- retainer payments received from the client
                    sBillSelect = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid From TransactionTable "
                    sBillSelect += " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
                    sBillSelect += " HAVING (((TransactionTable.ProjectID)= ?));"
                    With Temp_Command
                        .CommandText = sBillSelect
                        .Parameters.Clear()
                        .Parameters.AddWithValue("@ProjectID", sProjID)
                    End With

                    Rule_DataReader = Temp_Command.ExecuteReader()
                    ' Set to "0" before reading so that a project with no such transactions still
                    ' has a numeric value.
                    fs_RetPaid(itemp) = "0"
                    While Rule_DataReader.Read()
                        fs_RetPaid(itemp) = Rule_DataReader("RetPaid") & ""
                    End While
                    Rule_DataReader.Close()
                    If fs_RetPaid(itemp) = "" Then fs_RetPaid(itemp) = "0"
                    ' The retainer still available on this project is paid minus applied. For
                    ' example, 2000 paid and 1200 already applied leaves 800.
                    fs_RetAvail(itemp) = Decimal.Subtract(fs_RetPaid(itemp), fs_RetApply(itemp))
                    ' The client-level retainer balance is paid minus applied across the client.
                    ' It is fetched by the two gf_ helpers using the client ID, and it is added to
                    ' the project balance in the schedule rules below.
                    fs_ClientRetAvail(itemp) = Decimal.Subtract(gf_GetClientRetainerPaid((fs_ClientID(itemp))), gf_GetClientRetainerApplied((fs_ClientID(itemp)))).ToString()
                    '  -- Get the last billing date for Recurring project only now.
                    sBillSelect = "SELECT Max(TransactionTable.InvoiceDate) AS TDate, TransactionTable.ProjectID"
                    sBillSelect += " From TransactionTable Where ((((TransactionTable.TransactionInvBillAmt) > 0))"
                    sBillSelect += " OR (TransactionTable.InvRetainerAmtApplied > 0))"
                    sBillSelect += " AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "
                    sBillSelect += " GROUP BY TransactionTable.ProjectID HAVING (((TransactionTable.ProjectID)=?));"
                    ' The Reccurring table persists across loop iterations. Clearing it first
                    ' ensures the following fill holds only the current project's row.
                    If tempDataSet.Tables("Reccurring") IsNot Nothing Then
                        tempDataSet.Tables("Reccurring").Clear()
                    End If
                    ' The adapter's SelectCommand is retargeted to the last-date query. The
                    ' positional "?" parameter again receives the project ID.
                    With tempDataAdapter
                        .SelectCommand.CommandText = sBillSelect
                        .SelectCommand.Parameters.Clear()
                        .SelectCommand.Parameters.AddWithValue("@ProjectID", sProjID)
                        .Fill(tempDataSet, "Reccurring")
                    End With

                    ' The period test applies only when AlwaysInBR is 0. Projects kept permanently
                    ' in billing review skip it and keep a single period's amount. The comparison
                    ' with "0" relies on implicit conversion.
                    If tempDataSet.Tables("Temp").Rows(Cnt).Item("AlwaysInBR") = "0" Then
                        ' When the project has never been invoiced, Reccurring has no rows and the
                        ' loop does not run. The project then passes with one period's amount.
                        For iRecurrRow = 0 To tempDataSet.Tables("Reccurring").Rows.Count - 1
                            lrow = tempDataSet.Tables("Reccurring").Rows(iRecurrRow)
                            If Not IsDBNull(lrow("TDate")) Then
                                ' DateDiff with Month and Year counts calendar boundaries crossed,
                                ' not full elapsed units. A last invoice on Jan 31 and today Feb 1
                                ' gives 1 month but only 1 day.
                                DaysSinceLastInv = DateDiff(DateInterval.Day, lrow("TDate"), Now)
                                MonthsSinceLastInv = DateDiff(DateInterval.Month, lrow("TDate"), Now)
                                YearsSinceLastInv = DateDiff(DateInterval.Year, lrow("TDate"), Now)
                            End If
                            ' Each frequency works the same way. The project is skipped when fewer
                            ' than one period has passed. When at least two periods have passed,
                            ' the amount is multiplied by the whole number of periods. Anything in
                            ' between keeps a single period's amount.
                            Select Case sRecurrFreq
                                Case "Weekly"
                                    ' Weekly: with 20 days elapsed, Int(20/7) = 2, so the amount
                                    ' doubles. With 10 days, and also with exactly 14 days, one
                                    ' week's amount is kept because the test is strictly greater
                                    ' than 14.
                                    If DaysSinceLastInv < 7 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf DaysSinceLastInv > 14 Then
                                        '  Must have multiple weeks between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = Int(DaysSinceLastInv / 7) * CDec(fs_AmtNextDue(itemp))
                                    End If
                                ' Biweekly: fewer than 14 days skips the project. With 45 days,
                                ' Int(45/14) = 3 periods are billed. With 14 to 28 days, one
                                ' period is billed.
                                Case "Biweekly"
                                    If DaysSinceLastInv < 14 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf DaysSinceLastInv > 28 Then
                                        '  Must have multiple biweeklies between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = Int(DaysSinceLastInv / 14) * CDec(fs_AmtNextDue(itemp))
                                    End If
                                ' Semimonthly gates on days but multiplies by months times two.
                                ' For 20 days that cross one month boundary, MonthsSinceLastInv =
                                ' 1 and the amount doubles.
                                Case "Semimonthly"
                                    If DaysSinceLastInv < 15 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf MonthsSinceLastInv >= 1 Then
                                        '  Must have multiple semi-monthlies between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = decimal.Multiply(Int(MonthsSinceLastInv * 2), fs_AmtNextDue(itemp))
                                    End If
                                ' Monthly: with 3 months since the last invoice the amount is
                                ' tripled. With exactly 1 month it stays as is.
                                Case "Monthly"
                                    If MonthsSinceLastInv < 1 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf MonthsSinceLastInv >= 2 Then
                                        '  Must have multiple months between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = decimal.Multiply(Int(MonthsSinceLastInv), fs_AmtNextDue(itemp))
                                    End If
                                ' Bimonthly: 5 months gives Int(5/2) = 2 periods. From 2 to 3
                                ' months one period is billed.
                                Case "Bimonthly"
                                    If MonthsSinceLastInv < 2 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf MonthsSinceLastInv >= 4 Then
                                        '  Must have multiple bimonthlies between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = (Int(MonthsSinceLastInv / 2) * CDec(fs_AmtNextDue(itemp)))
                                    End If
                                ' Quarterly: 7 months gives Int(7/3) = 2 quarters. From 3 to 5
                                ' months one quarter is billed.
                                Case "Quarterly"
                                    If MonthsSinceLastInv < 3 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf MonthsSinceLastInv >= 6 Then
                                        '  Must have multiple Quarter-months between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = Int(MonthsSinceLastInv / 3) * CDec(fs_AmtNextDue(itemp))
                                    End If
                                ' Semi-annual: 13 months gives Int(13/6) = 2 periods. From 6 to 11
                                ' months one period is billed.
                                Case "Semi-Annually"
                                    If MonthsSinceLastInv < 6 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf MonthsSinceLastInv >= 12 Then
                                        '  Must have multiple Semi-Annualy's between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = Int(MonthsSinceLastInv / 6) * CDec(fs_AmtNextDue(itemp))
                                    End If
                                ' Annual: 30 months gives Int(30/12) = 2 years. From 12 to 23
                                ' months one year is billed.
                                Case "Annually"
                                    If MonthsSinceLastInv < 12 Then
                                        bSkipThisOne = True
                                        GoTo NextProject
                                    ElseIf MonthsSinceLastInv >= 24 Then
                                        '  Must have multiple annuals between last Invoice date and start date of this filter
                                        fs_AmtNextDue(itemp) = Int(MonthsSinceLastInv / 12) * CDec(fs_AmtNextDue(itemp))
                                    End If
                                ' A frequency string not matched above always skips the project,
                                ' unless it was selected with SelectionFlag -1.
                                Case Else
                                    bSkipThisOne = True
                                    GoTo NextProject
                            End Select
                        Next
                    End If

                    '  -- If  Rules Exist then Get Rules for the Project in BillSchDetail into the array fs_HasRules
                    '  -- and set to True If If They Exist
                    Try
                        ' Billing schedule rules are read only for non-recurring contract types,
                        ' which qualify through SelectionFlag or AlwaysInBR. If this lookup fails,
                        ' the empty inner Catch keeps the recurring defaults and processing
                        ' continues with the tax step.
                        If fs_ConType(itemp) <> "Recurring" And fs_ConType(itemp) <> "Recurring With Cap" And fs_ConType(itemp) <> "Recurring + Expense" Then
                            'See if there are miltiple Billing Rules.

                            sBillSelect = "SELECT BSDCounter, BSDAmount, BSDInclExp, BSDRetainerAppliedAmt,BSShowNotesonInv, BSDNotes, calc_BSDNetBill "
                            ' Only schedule lines not yet tied to a transaction are read, ordered
                            ' by bill number. Only the first row, the next unbilled installment,
                            ' is used.
                            sBillSelect += "FROM BillingScheduleDetail "
                            sBillSelect += "WHERE (ProjectID = '" & Replace(fs_ProjID(itemp), "'", "''") & "') "
                            sBillSelect += "AND (TransactionID IS NULL) "
                            sBillSelect += "ORDER BY BSDBillNum;"

                            Dim tempBillSchedDatatable As DataTable = New DataTable
                            Dim conTemp As OleDb.OleDbConnection = Session("cnGlobal")
                            tempBillSchedDatatable = gf_GetDataTable(conTemp, sBillSelect, 1, 10, Session("MaximumRecords"), True)
                            If tempBillSchedDatatable IsNot Nothing Then
                                If tempBillSchedDatatable.Rows.Count > 0 Then
                                    fs_HasRules(itemp) = "-1"
                                    fs_BillSched(itemp) = True
                                    Dim decRetainerApplied As Decimal
                                    Dim decBSDAmt As Decimal
                                    ' A blank retainer amount or net bill in the schedule row is
                                    ' read as 0 before conversion to Decimal.
                                    decRetainerApplied = Convert.ToDecimal(IIf(tempBillSchedDatatable.Rows(0).Item("BSDRetainerAppliedAmt") & "" = "", "0", tempBillSchedDatatable.Rows(0).Item("BSDRetainerAppliedAmt") & ""))
                                    decBSDAmt = Convert.ToDecimal(IIf(tempBillSchedDatatable.Rows(0).Item("calc_BSDNetBill") & "" = "", "0", tempBillSchedDatatable.Rows(0).Item("calc_BSDNetBill") & ""))
                                    ' The scheduled retainer is capped at project plus client
                                    ' retainer available, and any shortfall moves into the amount
                                    ' due. Example: retainer 500, net bill 1000, available 200 +
                                    ' 100. This gives retainer 300 and amount due 1000 + 200 =
                                    ' 1200.
                                    If decRetainerApplied > (Convert.ToDecimal(fs_RetAvail(itemp)) + Convert.ToDecimal(fs_ClientRetAvail(itemp))) Then
                                        fs_Retainer(itemp) = (Convert.ToDecimal(fs_RetAvail(itemp)) + Convert.ToDecimal(fs_ClientRetAvail(itemp))).ToString()
                                        fs_AmtNextDue(itemp) = (decBSDAmt + (decRetainerApplied - Convert.ToDecimal(fs_Retainer(itemp)))).ToString()
                                    Else
                                        fs_Retainer(itemp) = decRetainerApplied.ToString()
                                        fs_AmtNextDue(itemp) = decBSDAmt.ToString()
                                    End If
                                    ' The counter of the schedule line used is kept so the row can
                                    ' be traced back to that installment.
                                    fs_BSDCounter(itemp) = tempBillSchedDatatable.Rows(0).Item("BSDCounter")
                                    If Not IsDBNull(tempBillSchedDatatable.Rows(0).Item("BSShowNotesonInv")) Then
                                        ' The schedule notes become the memo only when
                                        ' BSShowNotesonInv is -1. A null value or any other value
                                        ' leaves the memo blank.
                                        If tempBillSchedDatatable.Rows(0).Item("BSShowNotesonInv") = -1 Then
                                            fs_Memo(itemp) = tempBillSchedDatatable.Rows(0).Item("BSDNotes") & ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception
                    End Try

NewAmountDue:
                    ' The flag is cleared here so a selected project that jumped back from
                    ' NextProject does not loop again. A project arriving by that jump has also
                    ' bypassed the schedule rule lookup above.
                    bSkipThisOne = False
                    'Recurring With Cap Only
                    If fs_ConType(itemp) = "Recurring With Cap" Then
                        ' The cap limits billing to the remaining contract amount. Example:
                        ' contract 10000, billed 9500 and due 1000 exceed the contract, so the
                        ' amount due becomes 10000 - 9500 = 500.
                        If Convert.ToDecimal(fs_AmtNextDue(itemp)) + Convert.ToDecimal(fs_AmtBilled(itemp)) > Convert.ToDecimal(ContractAmounts(itemp)) Then
                            fs_AmtNextDue(itemp) = Decimal.Subtract(ContractAmounts(itemp), fs_AmtBilled(itemp))
                        End If
                    End If
                    '  -- Auto Default the Service Amount for Recurring Project to the Billing guideline amount
                    fs_ServiceAmt(itemp) = fs_AmtNextDue(itemp)

                    ' The service and expense tax amounts are still "0" here. The service base
                    ' therefore equals the service amount and the expense base is zero. Main tax
                    ' rates are percentages, so a rate of 8 on 1000 gives 80.
                    Dim decTaxableServiceAmount As Decimal = decimal.Add(fs_ServiceAmt(itemp), fs_ServiceTaxAmt(itemp))
                    Dim decTaxableExpenseAmount As Decimal = decimal.Add(fs_ExpAmt(itemp), fs_ExpTaxAmt(itemp))
                    Dim strMainServiceTaxAmount As String = CDec(CDbl(fs_MainServiceTax(itemp)) / 100 * decTaxableServiceAmount)
                    Dim strMainExpenseTaxAmount As String = CDec(CDbl(fs_MainExpenseTax(itemp)) / 100 * decTaxableExpenseAmount)

                    ' Computed main tax amounts under one cent in magnitude are set to zero.
                    If Math.Abs(CDbl(strMainServiceTaxAmount)) < 0.01 Then strMainServiceTaxAmount = "0"
                    If Math.Abs(CDbl(strMainExpenseTaxAmount)) < 0.01 Then strMainExpenseTaxAmount = "0"

                    ' Formatting as currency with 2 decimals and parsing back with
                    ' NumberStyles.Currency rounds each tax amount to cents in the current
                    ' culture.
                    strMainServiceTaxAmount = Double.Parse(FormatCurrency(strMainServiceTaxAmount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), NumberStyles.Currency)
                    strMainExpenseTaxAmount = Double.Parse(FormatCurrency(strMainExpenseTaxAmount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), NumberStyles.Currency)

                    ' The amount due becomes gross of main taxes. For example, 1000 service plus
                    ' 80 service tax plus 0 expense tax gives 1080.
                    fs_AmtNextDue(itemp) = decimal.Add(fs_AmtNextDue(itemp), strMainServiceTaxAmount)
                    fs_AmtNextDue(itemp) = decimal.Add(fs_AmtNextDue(itemp), strMainExpenseTaxAmount)

                    fs_MainServiceTaxAmt(itemp) = Double.Parse(FormatCurrency(strMainServiceTaxAmount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), NumberStyles.Currency)
                    fs_MainExpenseTaxAmt(itemp) = Double.Parse(FormatCurrency(strMainExpenseTaxAmount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault), NumberStyles.Currency)

                    ' Single quotes in the project ID are doubled before it is embedded in the
                    ' MaxRetainageAmt lookup.
                    sBillSelect = "SELECT MaxRetainageAmt FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(itemp), "'", "''") & "'"
                    fs_MaxRetainageAmt(itemp) = gf_ExecuteQueryScalar(sBillSelect, Session("cnGlobal"))

                    'Calc retainage only if we are doing a development.
                    fp_calculateRetainage(itemp)

                    'Code to handle ceiling on amounts
                    Call subApplyTaxCeiling(fs_MainServiceTaxAmt(itemp), fs_MainExpenseTaxAmt(itemp), fs_AmtNextDue(itemp))

                    ' The next project takes its index from f_dtBillingReview.Rows.Count. Array
                    ' slots and table rows therefore stay aligned only when this call adds exactly
                    ' one row.
                    fp_AddData(itemp, True)
                End If

NextProject:
                '  --Skip Project and wait until the project meets at least
                '  --one billing period Before considering again
                '  --Bring next project if any Or go out of recordset
                If iSelectionType = -1 And bSkipThisOne = True Then
                    bSkipThisOne = False
                    GoTo NewAmountDue
                End If
            Next Cnt

            '  Now Group projects together 
            Dim Cntr As Short = 1

            '  Both Indexes are zero based whereas the fi_Rows variable is not.
            If fi_Rows > 1 Then
                ' Group numbers are assigned per client in order of first appearance. For clients
                ' A, B, A the rows get groups 1, 2 and 1. Only rows whose group is still blank
                ' start a new number.
                For linecnt = 0 To fi_Rows - 1
                    If fs_Grp(linecnt) = "" Then
                        fs_Grp(linecnt) = Cntr
                        ' Every later row with the same client ID receives the current group
                        ' number, so it is not numbered again when the outer loop reaches it.
                        For icounter = linecnt + 1 To fi_Rows - 1
                            If fs_ClientID(icounter) = fs_ClientID(linecnt) Then
                                fs_Grp(icounter) = Cntr
                            End If
                        Next icounter
                        Cntr = Cntr + 1
                    End If
                Next linecnt

                '  Take all non joint projects back out of grouping
                For linecnt = 0 To fi_Rows - 1
                    ' Rows without a joint invoice flag lose their group number. Joint rows have
                    ' their number written to column "G" of the table row at the same index.
                    If fs_ProjJointFlag(linecnt) = False Then
                        fs_Grp(linecnt) = ""
                    Else
                        ' BeginEdit and EndEdit wrap the change so that column G is committed as
                        ' one edit of that row.
                        f_dtBillingReview.Rows(linecnt).BeginEdit()
                        f_dtBillingReview.Rows(linecnt).Item("G") = fs_Grp(linecnt)
                        f_dtBillingReview.Rows(linecnt).EndEdit()
                    End If
                Next linecnt
            End If
        Catch ex As Exception
        Finally
            ' The dataset, adapter and command are disposed. The session connection they used is
            ' not closed here and remains available for later calls.
            tempDataSet.Dispose()
            If tempDataAdapter IsNot Nothing Then
                tempDataAdapter.Dispose()
            End If
            Temp_Command.Dispose()
            bSkipThisOne = False
        End Try
    End Sub

End Class
End Namespace
