' Computes a client's cost, billing, payment and retainer totals across all of its projects and
' writes them into the page's labels as currency or hour text. fp_CalcClientTotals first zeroes
' most labels, then runs a fixed sequence of queries on the session connection through one reused
' OleDbCommand: time entries, expense log, non-draft invoices, retainer payments, retainer applied
' to invoices, and a scalar sum of method-'A' payments. Each step adds into local running sums,
' and each reader is closed before the command runs the next query. The labels are filled from
' those sums and fp_CopySessionVariables is called on normal completion; an error other than a
' type mismatch before the final totals jumps to ProcError and ends the routine.
Imports System.Data.OleDb

Namespace RenneLin
Partial Class Client_Edit
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' The date bounds span 1900 to 2099, so in practice every dated record for the client counts.
    ''' Each query still carries a BETWEEN clause in the syntax of the active provider.
    ''' </summary>
    Private Sub fp_CalcClientTotals()

        ' Until the On Error Resume Next near the end, errors jump to ProcError. A type mismatch
        ' there resumes at the next statement, so one bad field skips only that single
        ' accumulation.
        On Error GoTo ProcError

        '' Set Dates For main part of statements
        Dim StartDate As String = "1/1/1900"
        ' For the SQL provider the bounds are quoted as text dates. For any other provider they
        ' are wrapped in # as Access date literals, in every Select Case below.
        Dim EndDate As String = "1/1/2099"

        '' Retainer available
        Dim RetainerAvail As Double = 0

        '' Totals
        Dim TotalLaborBilled As Double = 0

        '' Expenses
        Dim ReimbExpBillAmt As Double
        ' Both start at the VB default of zero and are only added to in the expense loop, where
        ' billable charges are split by the ELXtra flag.
        Dim NonReimbExpBillAmt As Double

        '' Files totals
        Dim MainLaborServicesAmt As Decimal
        ' Decimal sums taken from the invoice rows. Each one adds an amount column and its tax
        ' column, and null columns are skipped.
        Dim MainServices As Decimal
        Dim MainExtraExpensesAmt As Decimal
        Dim MainExpenses As Decimal

        ' Labels are zeroed first so that anything not reached because of an early error shows
        ' zero rather than an older value.
        lblRetainerAvail.Text = Format("0", "Currency")
        lblPreTaxBilled.Text = Format("0", "Currency")
        lblNetLaborCost.Text = Format("0", "Currency")
        lblExtraLaborCost.Text = Format("0", "Currency")
        lblTotLbrCostAmt.Text = Format("0", "Currency")
        lblNonReimbExpCost.Text = Format("0", "Currency")
        lblReimbExpCost.Text = Format("0", "Currency")
        lblTotExpCostAmt.Text = Format("0", "Currency")
        lblTotalCost.Text = Format("0", "Currency")
        lblNetLaborBillAmt.Text = Format("0", "Currency")
        lblExtraLaborAmt.Text = Format("0", "Currency")
        lblTotLbrBillAmt.Text = Format("0", "Currency")
        lblTotExpBillAmt.Text = Format("0", "Currency")
        lblTotAmtBillable.Text = Format("0", "Currency")
        lblNetAmtBilled.Text = Format("0", "Currency")
        lblRetainerPaid.Text = Format("0", "Currency")
        lblTotAmtPaid.Text = Format("0", "Currency")
        lblTotalAmtOwed.Text = Format("0", "Currency")
        ' Hour labels hold plain two-decimal text, not currency. They are only overwritten later
        ' when the matching sum is positive.
        lblaHours.Text = "0.00"
        lblTEHours.Text = "0.00"

        ' Invoice-side file totals, filled from TransactionTable amounts rather than from the time
        ' and expense rows.
        lblServicesBilled.Text = Format("0", "Currency")
        lblExtraServicesBilled.Text = Format("0", "Currency")
        lblTotalServicesBilled.Text = Format("0", "Currency")
        lblExpBilled.Text = Format("0", "Currency")
        lblExtraExpBilled.Text = Format("0", "Currency")
        lblTotalExpBilled.Text = Format("0", "Currency")
        lblTotalBilled.Text = Format("0", "Currency")

        ' read time entries
        Dim strSQL As String = "SELECT TimeEntry.TEXtraWork,TimeEntry.TEBillRate,"
        strSQL = strSQL + "TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3,"
        strSQL = strSQL + "TimeEntry.TEBillRate,TEHours,aHours, TECostRate, TEBill FROM TimeEntry"
        strSQL = strSQL + " INNER JOIN Project ON TimeEntry.ProjectID = Project.ProjectID"


        ' Every query matches the client this way. The textbox value is trimmed and its single
        ' quotes are doubled before it is placed inside the literal.
        strSQL = strSQL & " WHERE (Project.ClientID = '" & Trim(txtCliID.Text).Replace("'", "''") & "') "
        ' UCase makes the 'SQL' check case-insensitive. Every other provider value takes the #
        ' date syntax.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & "AND TimeEntry.TEDate BETWEEN '" & StartDate & "' AND "
                strSQL = strSQL & "'" & EndDate & "';"
            Case Else
                strSQL = strSQL & "AND TimeEntry.TEDate BETWEEN #" & StartDate & "# AND "
                strSQL = strSQL & "#" & EndDate & "#;"
        End Select

        'Create command
        Dim objCmd As New OleDbCommand(strSQL, Session("cnGlobal"))
        Dim srsTime As OleDb.OleDbDataReader

        'Execute query
        srsTime = objCmd.ExecuteReader

        'Read record from recordset
        Dim NETCOSTSUM As Double = 0
        Dim XTRACOSTSUM As Double = 0
        Dim NETBILLSUM As Double = 0
        Dim XTRABILLSUM As Double = 0
        Dim EXPNCCOSTSUM As Double = 0
        Dim EXPTCCOSTSUM As Double = 0
        Dim TotalExpCostAmt As Double = 0
        Dim TotalCost As Double = 0
        Dim EXPTCBILLSUM As Double = 0
        Dim TotalBilled As Double = 0
        Dim TotalPaidToClt As Double = 0
        Dim PaidRetainerAmt As Double = 0
        Dim SESHOURSUM As Double = 0
        Dim AHOURSUM As Double = 0


        ' TEXtraWork routes each entry to the regular bucket (0) or the extra bucket (-1, VB
        ' True); any other value lands in neither. Cost is rate times hours whether or not the
        ' entry is billable.
        Do While srsTime.Read
            If srsTime("TEXtraWork") = 0 Then
                NETCOSTSUM = NETCOSTSUM + srsTime("TECostRate") * srsTime("TEHours")
            End If

            If srsTime("TEXtraWork") = -1 Then


                XTRACOSTSUM = XTRACOSTSUM + srsTime("TECostRate") * srsTime("TEHours")

            End If

            If srsTime("TEXtraWork") = 0 Then
                ' Billed labor counts only rows with TEBill = -1 and adds the three tax
                ' percentages to the rate. Example: rate 100, 2 hours and taxes of 5, 3 and 0 give
                ' 100 × 2 × 1.08 = 216.
                If (srsTime("TEBill") = -1) Then
                    NETBILLSUM = NETBILLSUM + (srsTime("TEBillRate") * srsTime("TEHours") * (1 + ((srsTime("TETax1") + srsTime("TETax2") + srsTime("TETax3")) / 100)))
                End If
            End If

            If srsTime("TEXtraWork") = -1 Then
                If (srsTime("TEBill") = -1) Then
                    XTRABILLSUM = XTRABILLSUM + (srsTime("TEBillRate") * srsTime("TEHours") * (1 + ((srsTime("TETax1") + srsTime("TETax2") + srsTime("TETax3")) / 100)))
                End If
            End If

            ' Hours are summed without regard to the work or billable flags, and null hours are
            ' skipped.
            If Not IsDBNull(srsTime("TEHours")) Then
                SESHOURSUM = SESHOURSUM + srsTime("TEHours")
            End If

            If Not IsDBNull(srsTime("aHours")) Then
                AHOURSUM = AHOURSUM + srsTime("aHours")
            End If

        Loop

        ' The reader must be closed before the shared command can execute the next query on the
        ' same connection.
        srsTime.Close()

        ' read expense log
        strSQL = "SELECT ExpenseLog.ELBillable,ExpenseLog.ELUnits,"
        strSQL = strSQL + " ExpenseLog.ELCost,ExpenseLog.ELChgAmt,ExpenseLog.ELXtra"
        strSQL = strSQL + " FROM ExpenseLog"
        strSQL = strSQL + " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"

        strSQL = strSQL & " WHERE (Project.ClientID = '" & Trim(txtCliID.Text).Replace("'", "''") & "') "
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & "AND ExpenseLog.ELDate BETWEEN '" & StartDate & "' AND "
                strSQL = strSQL & "'" & EndDate & "';"
            Case Else
                strSQL = strSQL & "AND ExpenseLog.ELDate BETWEEN #" & StartDate & "# AND "
                strSQL = strSQL & "#" & EndDate & "#;"
        End Select

        'Change commands
        objCmd.CommandText = strSQL

        'Execute query
        srsTime = objCmd.ExecuteReader

        EXPNCCOSTSUM = 0
        EXPTCCOSTSUM = 0
        EXPTCBILLSUM = 0

        Dim sUnits As String
        Dim dUnits As Double


        ' Expense cost is ELCost times units. Concatenating "" turns a DBNull ELUnits into an
        ' empty string, so a missing unit count means one unit. Example: cost 12.50 with null
        ' units adds 12.50, and with 4 units adds 50.
        Do While srsTime.Read
            ' get sums for display
            sUnits = ""
            dUnits = 0
            ' Regular expenses (ELXtra = 0) go to EXPNCCOSTSUM. Extra expenses (-1) go to
            ' EXPTCCOSTSUM below, where a null ELCost is skipped.
            If srsTime("ELXtra") = 0 Then
                sUnits = srsTime("ELUnits") & ""
                If sUnits = "" Then
                    dUnits = 1
                Else
                    dUnits = srsTime("ELUnits")
                End If
                EXPNCCOSTSUM = EXPNCCOSTSUM + (srsTime("ELCost") * dUnits)
            End If

            sUnits = ""
            dUnits = 0
            If srsTime("ELXtra") = -1 Then
                sUnits = srsTime("ELUnits") & ""
                If sUnits = "" Then
                    dUnits = 1
                Else
                    dUnits = srsTime("ELUnits")
                End If
                ' get sums for comparing
                If Not IsDBNull(srsTime("ELCost")) Then
                    EXPTCCOSTSUM = EXPTCCOSTSUM + (srsTime("ELCost") * dUnits)
                End If

            End If

            '----add all the billable expenses
            If srsTime("ELBillable") = -1 Then
                ' Billable expenses are totalled from ELChgAmt, not from cost times units, so the
                ' billed and cost figures can differ for the same rows.
                EXPTCBILLSUM = EXPTCBILLSUM + srsTime("ELChgAmt")
            End If

            '----extra expense billable amount
            If srsTime("ELBillable") = -1 Then
                ' The same billable rows are split again by ELXtra, so ReimbExpBillAmt plus
                ' NonReimbExpBillAmt always equals EXPTCBILLSUM.
                If srsTime("ELXtra") = -1 Then
                    ReimbExpBillAmt = ReimbExpBillAmt + srsTime("ELChgAmt")
                Else
                    NonReimbExpBillAmt = NonReimbExpBillAmt + srsTime("ELChgAmt")
                End If
            End If
        Loop

        srsTime.Close()

        ' Only invoices that are neither drafts nor late-fee invoices are read, and a null flag
        ' counts as not set. The table name is bracketed for providers other than SQL.
        strSQL = "SELECT TransactionInvNum, TransactionInvBillAmt, MainServiceTaxAmt, MainExpenseTaxAmt,"
        strSQL = strSQL & "ServiceAmt, ServiceTaxAmt, ExpAmt, ExpTaxAmt, ExtraAmount, ExtraTaxAmount, ExtraExpAmount, ExtraExpTaxAmount,"
        strSQL = strSQL & " PayID, TransactionPayAmtApplied"

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & " FROM TransactionTable"
            Case Else
                strSQL = strSQL & " FROM [TransactionTable]"
        End Select
        strSQL = strSQL & " INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE ("
        strSQL = strSQL & " Project.ClientID = '" & Trim(txtCliID.Text).Replace("'", "''") & "') AND (TransactionTable.isDraft IS NULL Or TransactionTable.isDraft = 0) "
        strSQL = strSQL & "AND (TransactionTable.IsLateFeeInvoice IS NULL OR TransactionTable.IsLateFeeInvoice = 0) "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & "AND TransactionTable.InvoiceDate BETWEEN '" & StartDate & "' AND "
                strSQL = strSQL & "'" & EndDate & "';"
            Case Else
                strSQL = strSQL & "AND TransactionTable.InvoiceDate BETWEEN #" & StartDate & "# AND "
                strSQL = strSQL & "#" & EndDate & "#;"
        End Select


        'Change commands
        objCmd.CommandText = strSQL

        'Execute query
        srsTime = objCmd.ExecuteReader

        Dim sPayAmtSum As String = ""
        ' Invoice billing totals count only rows whose invoice number is neither blank nor "0".
        ' Every row, numbered or not, still feeds the Main* file totals below.
        Dim TotalBilledToClt As Double = 0
        TotalLaborBilled = 0

        Do While srsTime.Read
            Dim sInvNo As String = srsTime("TransactionInvNum") & ""
            If ((sInvNo.Trim <> "")) And (sInvNo <> "0") Then
                TotalBilledToClt = TotalBilledToClt + Convert.ToDouble(IIf(IsDBNull(srsTime("TransactionInvBillAmt")), 0, srsTime("TransactionInvBillAmt")))
                Dim dServiceTax, dExpenseTax As Double
                If IsDBNull(srsTime("TransactionInvBillAmt")) Then
                    TotalLaborBilled += 0
                Else
                    If IsDBNull(srsTime("MainServiceTaxAmt")) Then
                        dServiceTax = 0
                    Else
                        dServiceTax = srsTime("MainServiceTaxAmt")
                    End If
                    If IsDBNull(srsTime("MainExpenseTaxAmt")) Then
                        dExpenseTax = 0
                    Else
                        dExpenseTax = srsTime("MainExpenseTaxAmt")
                    End If
                    ' Pre-tax billed is the invoice total minus its main service and expense tax,
                    ' with nulls treated as zero. Example: a bill of 1,100 with service tax 80 and
                    ' expense tax 20 adds 1,000.
                    TotalLaborBilled += Convert.ToDouble(srsTime("TransactionInvBillAmt") - (dServiceTax + dExpenseTax))
                End If
            End If

            ' Unlike the billing check, this check does not trim. An invoice number made only of
            ' spaces therefore adds its applied payment but not its bill amount.
            If (sInvNo <> "") And (sInvNo <> "0") Then
                If Not IsDBNull(srsTime("TransactionPayAmtApplied")) Then
                    TotalPaidToClt += srsTime("TransactionPayAmtApplied")
                End If
            End If

            ' Extra service amounts and their tax go to MainLaborServicesAmt, and ServiceAmt with
            ' its tax goes to MainServices. The labels later show regular services as MainServices
            ' minus MainLaborServicesAmt.
            If Not IsDBNull(srsTime("ExtraAmount")) Then
                MainLaborServicesAmt = (MainLaborServicesAmt + srsTime("ExtraAmount"))
            End If
            If Not IsDBNull(srsTime("ExtraTaxAmount")) Then
                MainLaborServicesAmt = (MainLaborServicesAmt + srsTime("ExtraTaxAmount"))
            End If
            If Not IsDBNull(srsTime("ServiceAmt")) Then
                MainServices = (MainServices + srsTime("ServiceAmt"))
            End If
            If Not IsDBNull(srsTime("ServiceTaxAmt")) Then
                MainServices = (MainServices + srsTime("ServiceTaxAmt"))
            End If

            ''FOR EXTRA EXPENSE AMOUNT AND TAX
            If Not IsDBNull(srsTime("ExtraExpAmount")) Then
                MainExtraExpensesAmt = (MainExtraExpensesAmt + srsTime("ExtraExpAmount"))
            End If
            If Not IsDBNull(srsTime("ExtraExpTaxAmount")) Then
                MainExtraExpensesAmt = (MainExtraExpensesAmt + srsTime("ExtraExpTaxAmount"))
            End If


            If Not IsDBNull(srsTime("ExpAmt")) Then
                MainExpenses = (MainExpenses + srsTime("ExpAmt"))
            End If
            If Not IsDBNull(srsTime("ExpTaxAmt")) Then
                MainExpenses = (MainExpenses + srsTime("ExpTaxAmt"))
            End If


        Loop

        srsTime.Close()

        ' read payments (retainers)
        Dim dPayForCurrentRet As Double = 0
        ' Retainer payments are those with PayRetainer = -1, joined through TransactionTable. This
        ' query filters on TransactionTable.ClientID rather than on the project's client.
        strSQL = "SELECT Payment.PayAmt,  TransactionTable.ProjectID "
        strSQL = strSQL & "FROM TransactionTable INNER JOIN Payment ON TransactionTable.PayID = Payment.PayID "

        strSQL = strSQL & "WHERE (TransactionTable.ClientID = '" & txtCliID.Text.Trim.Replace("'", "''") & "') "
        strSQL = strSQL & "AND (Payment.PayRetainer=-1) "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & "AND Payment.PayDate BETWEEN '" & StartDate & "' AND "
                strSQL = strSQL & "'" & EndDate & "';"
            Case Else
                strSQL = strSQL & "AND Payment.PayDate BETWEEN #" & StartDate & "# AND "
                strSQL = strSQL & "#" & EndDate & "#;"
        End Select


        'Change commands
        objCmd.CommandText = strSQL

        'Execute query
        srsTime = objCmd.ExecuteReader
        Do While srsTime.Read
            If Not IsDBNull(srsTime("PayAmt")) Then
                PaidRetainerAmt = PaidRetainerAmt + srsTime("PayAmt")

                If Not IsDBNull(srsTime("ProjectID")) Then
                    ' Payments whose ProjectID is the literal {CLIENT RETAINER} are also tracked
                    ' separately in dPayForCurrentRet.
                    If srsTime("ProjectID") = "{CLIENT RETAINER}" Then dPayForCurrentRet = dPayForCurrentRet + srsTime("PayAmt")
                End If

            End If
        Loop

        srsTime.Close()


        ' determine amount of retainer used
        strSQL = "SELECT TransactionTable.InvRetainerAmtApplied "
        strSQL = strSQL & "From TransactionTable "
        strSQL = strSQL & "WHERE (TransactionTable.ClientID = '" & txtCliID.Text.Trim.Replace("'", "''") & "') "
        strSQL = strSQL & "AND (TransactionTable.InvRetainerAmtApplied <> 0) "


        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & "AND TransactionTable.InvoiceDate BETWEEN '" & StartDate & "' AND "
                strSQL = strSQL & "'" & EndDate & "';"
            Case Else
                strSQL = strSQL & "AND TransactionTable.InvoiceDate BETWEEN #" & StartDate & "# AND "
                strSQL = strSQL & "#" & EndDate & "#;"
        End Select


        'Execute query
        objCmd.CommandText = strSQL
        srsTime = objCmd.ExecuteReader
        Dim iRetUsed As Double = 0
        Do While srsTime.Read
            If Not IsDBNull(srsTime("InvRetainerAmtApplied")) Then
                iRetUsed = iRetUsed + srsTime("InvRetainerAmtApplied")
            End If
        Loop
        ' Available retainer is the retainer paid minus the retainer applied to invoices. Example:
        ' 2,000 paid and 750 applied leave 1,250, so PaidRetainerAmt - RetainerAvail later gives
        ' back the 750 used.
        RetainerAvail = PaidRetainerAmt - iRetUsed
        srsTime.Close()
        objCmd = Nothing

        Dim PreTaxInvUsed As Decimal = New Decimal
        PreTaxInvUsed = 0

        strSQL = "SELECT SUM(PayAmt) FROM Payment "
        strSQL = strSQL & "WHERE (PayMethod = 'A') AND (ClientID = '" & txtCliID.Text.Trim.Replace("'", "''") & "') "

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                strSQL = strSQL & "AND Payment.PayDate BETWEEN '" & StartDate & "' AND "
                strSQL = strSQL & "'" & EndDate & "';"
            Case Else
                strSQL = strSQL & "AND Payment.PayDate BETWEEN #" & StartDate & "# AND "
                strSQL = strSQL & "#" & EndDate & "#;"
        End Select

        ' Sums the method-'A' payments with a scalar query. An empty-string result is replaced by
        ' "0" before the implicit conversion to Decimal.
        sPayAmtSum = ControlHoursChecker.gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
        If sPayAmtSum = "" Then sPayAmtSum = "0"
        PreTaxInvUsed = sPayAmtSum

        ' Totals needed
        Dim LaborSessions As Double = NETCOSTSUM + XTRACOSTSUM
        TotalExpCostAmt = (EXPNCCOSTSUM + EXPTCCOSTSUM)
        TotalCost = (LaborSessions + TotalExpCostAmt)
        Dim LaborBilled As Double = (XTRABILLSUM + NETBILLSUM)
        ' TotalBilled is taxed labor billed plus billable expense charges, and it feeds
        ' lblTotAmtBillable.
        TotalBilled = (LaborBilled + EXPTCBILLSUM)

        lblNetLaborCost.Text = Format(CDec(NETCOSTSUM), "Currency")
        lblExtraLaborCost.Text = Format(CDec(XTRACOSTSUM), "Currency")
        lblTotLbrCostAmt.Text = Format(CDec(NETCOSTSUM) + CDec(XTRACOSTSUM), "Currency")


        ' lblExpCost and lblExtraExpCost are not in the zeroing list above, so they change only
        ' when this point is reached.
        lblExpCost.Text = Format(CDec(EXPNCCOSTSUM), "Currency")
        lblExtraExpCost.Text = Format(CDec(EXPTCCOSTSUM), "Currency")
        lblTotExpCostAmt.Text = Format(CDec(EXPNCCOSTSUM) + CDec(EXPTCCOSTSUM), "Currency")


        ' Total cost is rebuilt by parsing the two currency label texts back to Decimal. This
        ' relies on CDec accepting the current culture's currency format.
        lblTotalCost.Text = Format(CDec(lblTotLbrCostAmt.Text) +
        CDec(lblTotExpCostAmt.Text), "Currency")


        'Billable amounts
        lblNetLaborBillAmt.Text = Format(CDec(NETBILLSUM), "Currency")
        lblExtraLaborAmt.Text = Format(CDec(XTRABILLSUM), "Currency")
        lblTotLbrBillAmt.Text = Format(CDec(NETBILLSUM) + CDec(XTRABILLSUM), "Currency")


        ' These labels show billed charge amounts split by ELXtra, not expense costs.
        lblNonReimbExpCost.Text = Format(NonReimbExpBillAmt, "Currency")
        lblReimbExpCost.Text = Format(ReimbExpBillAmt, "Currency")
        lblTotExpBillAmt.Text = Format(CDec(EXPTCBILLSUM), "Currency")


        lblTotAmtBillable.Text = Format(CDec(TotalBilled), "Currency")


        ' From here on every error is ignored and execution moves to the next statement, so a
        ' failing line leaves its label at its earlier value.
        On Error Resume Next

        ' The retainer used (paid minus available) is added to both billed totals. Example: 750 of
        ' retainer used raises each total by 750.
        TotalBilledToClt = TotalBilledToClt + (PaidRetainerAmt - RetainerAvail)
        TotalLaborBilled = TotalLaborBilled + (PaidRetainerAmt - RetainerAvail)

        ' The hour labels keep their 0.00 text unless the matching sum is positive.
        If AHOURSUM > 0 Then lblaHours.Text = Format(CDec(AHOURSUM), "########.00")
        If SESHOURSUM > 0 Then lblTEHours.Text = Format(CDec(SESHOURSUM), "########.00")

        ' Net billed is the invoice totals plus retainer used, minus the method-'A' payments.
        lblNetAmtBilled.Text = Format(CDec(TotalBilledToClt) - PreTaxInvUsed, "Currency")
        lblTotAmtPaid.Text = Format(CDec(TotalPaidToClt), "Currency")
        lblRetainerPaid.Text = Format(CDec(PaidRetainerAmt), "Currency")

        lblRetainerAvail.Text = Format(RetainerAvail, "Currency")
        lblRetainerUsed.Text = Format(CDec(PaidRetainerAmt) - CDec(RetainerAvail), "Currency")

        lblPreTaxBilled.Text = Format(TotalLaborBilled - PreTaxInvUsed, "Currency")

        ' Amount owed is billed minus paid minus retainer used, and the retainer added into
        ' TotalBilledToClt cancels out here. Example: invoices of 5,000, 750 retainer used and
        ' 3,000 paid give 5,750 - 3,000 - 750 = 2,000.
        lblTotalAmtOwed.Text = Format((CDec(TotalBilledToClt) - CDec(TotalPaidToClt)) - (PaidRetainerAmt - RetainerAvail), "Currency")

        ''Files Totals
        lblServicesBilled.Text = Format(CDec(MainServices - MainLaborServicesAmt), "Currency")
        lblExtraServicesBilled.Text = Format(CDec(MainLaborServicesAmt), "Currency")
        lblTotalServicesBilled.Text = Format(CDec(MainServices), "Currency")

        lblExpBilled.Text = Format(CDec(MainExpenses - MainExtraExpensesAmt), "Currency")
        lblExtraExpBilled.Text = Format(CDec(MainExtraExpensesAmt), "Currency")
        lblTotalExpBilled.Text = Format(CDec(MainExpenses), "Currency")

        lblTotalBilled.Text = Format(CDec(MainServices) + CDec(MainExpenses), "Currency")

        ' This reads lblNetAmtBilled back from its text, so it must be set above this line.
        lblTotAmtBilled.Text = Format(CDec(lblNetAmtBilled.Text), "Currency")

        ' Copy fields to hidden session fields.
        Call fp_CopySessionVariables()


        ' Normal completion exits here after the session copy. The error path below exits without
        ' calling fp_CopySessionVariables.
        Exit Sub

ProcError:
        ' Error 13 is VB's type mismatch, raised for example by arithmetic on a DBNull field.
        ' Resume Next skips only the failing statement.
        If Err.Number = 13 Then
            Resume Next
        End If
        On Error Resume Next
        ' Any other error closes the reader left open, because it would otherwise block later
        ' commands on the shared session connection. Labels keep whatever was already written to
        ' them.
        If srsTime IsNot Nothing Then srsTime.Close()
        objCmd = Nothing
        Exit Sub

    End Sub

End Class

End Namespace
