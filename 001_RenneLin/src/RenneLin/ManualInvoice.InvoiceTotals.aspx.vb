' Computes invoice figures for a manual invoice page, reading and writing billing tables over the
' OLE DB connection held in Session("cnGlobal"). fp_CalcInvTotals sums the billed, paid, credited
' and written-off amounts of a project's other invoiced transactions. It stores those sums and the
' latest bill and payment details in the matching row of a caller-supplied table, then writes that
' table back to TransactionTable. fp_subGetCurMF returns a currency multiplier and a
' "symbol|group|decimal" format string, with session values as the fallback. fp_TEProcessedForB
' moves a project's posted time entries from the session GUID to the current transaction and
' rescales their WUD to the page's service total; Session("gs_DataProvider") picks the GUID
' literal syntax.
Imports System.Data.OleDb


Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Totals come only from rows of the same project whose TransactionInvNum is not '0', excluding
    ''' transaction itself. They land in the rsTrans2 row whose TransactionID equals transaction,
    ''' and rsTrans2 is then saved. If that row is absent, nothing is stored, but Update still runs.
    ''' Any exception is caught and discarded, so a failure midway leaves whatever was already
    ''' written.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef transaction As System.Guid, ByRef project As String, ByRef rsTrans2 As DataTable)
        Dim guidPayID As System.Guid
        Dim guidPayID2 As System.Guid
        Dim strPayDate As String

        Dim dsGlobal As New DataSet
        Dim dadGlobal As OleDbDataAdapter = Nothing
        Dim ole_cmd As New OleDbCommand

        Dim dblBilled As Double
        Dim dblPaid As Double
        Dim dblServiceAmt As Double
        Dim dblExpAmt As Double
        Dim dblServiceTaxAmt As Double
        Dim dblMainServiceTaxAmt As Double
        Dim dblMainExpenseTaxAmt As Double
        Dim dblExpenseTaxAmt As Double
        Dim dblCredits As Double
        Dim dblWriteOffs As Double
        Dim dblOwed As Double
        Dim dblLastBillAmt As Double
        Dim strLastBillDate As String
        Dim strLastPayDate As String
        Dim dblLastPayApplied As Double
        Dim dblTotRetApplied As Double
        Dim dblHrsWorked As Double
        Dim dblHrsBilledUnbilled As Double
        Dim strLastBillInvNum As String
        Dim strCalcLastBillDate As String
        Dim strLastPayInvNum As String
        Dim strCurType As String
        Dim intCurType As Integer
        Dim lngHrs As Double
        Dim strSQLComm As String
        Dim drsView() As DataRow
        Dim dr() As DataRow

        Try

            dblBilled = 0
            dblPaid = 0
            dblServiceAmt = 0
            dblExpAmt = 0
            dblServiceTaxAmt = 0
            dblMainServiceTaxAmt = 0
            dblMainExpenseTaxAmt = 0
            dblExpenseTaxAmt = 0
            dblCredits = 0
            dblWriteOffs = 0
            dblOwed = 0
            dblHrsWorked = 0
            dblLastBillAmt = 0
            dblLastPayApplied = 0
            strCalcLastBillDate = 0
            dblTotRetApplied = 0
            dblHrsBilledUnbilled = 0
            strLastBillInvNum = 0
            strLastPayInvNum = ""


            With ole_cmd
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With
            '___________________________________________________________________________
            '
            'Open Invoice Control Recordset - and set params
            '___________________________________________________________________________

            intCurType = -1
            ' Defaults to "5", so a payment row counted before any Payment lookup has matched is
            ' added to dblPaid.
            strCurType = "5"
            strLastBillInvNum = 0
            ' 1/1/1800 is earlier than any real date, so the first bill row and the first
            ' looked-up payment always replace these starting values.
            strLastPayDate = "1/1/1800"
            strLastBillDate = "1/1/1800"
            strCalcLastBillDate = ""


            ' The whole Payment table is loaded once so that each payment row's method and date
            ' are found in memory with DataTable.Select rather than by a query per row.
            strSQLComm = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            dadGlobal = New OleDbDataAdapter(strSQLComm, CType(Session("cnGlobal"), OleDbConnection))
            dadGlobal.Fill(dsGlobal, "Payment")

            strSQLComm = "SELECT * FROM TransactionTable"
            strSQLComm = strSQLComm & " WHERE ProjectID = ? And "
            ' The transaction GUID is written into the text in braces, while the project goes
            ' through the positional "?" placeholder. OLE DB binds placeholders by order, not by
            ' the "@ProjectID" name.
            strSQLComm = strSQLComm & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"

            ole_cmd.CommandText = strSQLComm
            ole_cmd.Parameters.AddWithValue("@ProjectID", If(project, ""))
            dadGlobal.SelectCommand = ole_cmd
            dadGlobal.Fill(dsGlobal, "Trans")
            ' Clearing the parameters matters because ole_cmd is reused below for queries with no
            ' placeholders.
            ole_cmd.Parameters.Clear()

            ' loop through to determine the following calculated fields
            '       CalcAmtBilledtoDate 
            '       CalcAmtPaidtoDate 
            With dsGlobal.Tables("Trans")
                Dim strPayID As String
                Dim strTemp As String
                For idx As Integer = 0 To dsGlobal.Tables("Trans").Rows.Count - 1
                    ' A null PayID marks a bill row; any non-null PayID makes the row a payment
                    ' application.
                    If IsDBNull(.Rows(idx).Item("PayID")) Then
                        strPayID = ""
                    Else
                        guidPayID2 = .Rows(idx).Item("PayID")
                        strPayID = guidPayID2.ToString
                    End If
                    Select Case strPayID
                        Case "", "0"
                            'bill the invoice
                            strTemp = .Rows(idx).Item("TransactionInvBillAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblBilled = dblBilled + CDbl(strTemp)
                            strTemp = .Rows(idx).Item("ServiceAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblServiceAmt = dblServiceAmt + CDbl(strTemp)
                            strTemp = .Rows(idx).Item("ExpAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblExpAmt = dblExpAmt + CDbl(strTemp)
                            strTemp = .Rows(idx).Item("ServiceTaxAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblServiceTaxAmt = dblServiceTaxAmt + CDbl(strTemp)
                            strTemp = .Rows(idx).Item("MainServiceTaxAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblMainServiceTaxAmt = dblMainServiceTaxAmt + CDbl(strTemp)
                            strTemp = .Rows(idx).Item("MainExpenseTaxAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblMainExpenseTaxAmt = dblMainExpenseTaxAmt + CDbl(strTemp)
                            strTemp = .Rows(idx).Item("ExpTaxAmt") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblExpenseTaxAmt = dblExpenseTaxAmt + CDbl(strTemp)
                            ' A row becomes the latest bill when its InvoiceDate is later, or when
                            ' the date text is equal and its upper-cased invoice number sorts at
                            ' or after the current one. The comparison is textual, so "INV9" beats
                            ' "INV10".
                            If CDate(strLastBillDate) < dsGlobal.Tables("Trans").Rows(idx).Item("InvoiceDate") Or _
                                    (strLastBillDate = CStr(dsGlobal.Tables("Trans").Rows(idx).Item("InvoiceDate")) And _
                                    UCase(strLastBillInvNum) <= UCase(dsGlobal.Tables("Trans").Rows(idx).Item("TransactionInvNum"))) Then
                                strLastBillInvNum = .Rows(idx).Item("TransactionInvNum")
                                strLastBillDate = .Rows(idx).Item("InvoiceDate")
                                strTemp = CStr(.Rows(idx).Item("TransactionInvBillAmt")) & ""
                                If strTemp = "" Then
                                    strTemp = "0"
                                End If
                                dblLastBillAmt = CDbl(strTemp)
                                ' This stays empty when no bill row is found, and then
                                ' calcLastBillDate is left as it was.
                                strCalcLastBillDate = strLastBillDate
                            End If

                        Case Else
                            'payment
                            strTemp = .Rows(idx).Item("InvRetainerAmtApplied") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            dblTotRetApplied = dblTotRetApplied + CDbl(strTemp)
                            ' The Payment lookup only repeats when PayID differs from the previous
                            ' payment row, so consecutive rows of the same payment reuse
                            ' strCurType and strPayDate. If no Payment row matches, the method and
                            ' date of the previous payment stay in effect.
                            If guidPayID.Equals(.Rows(idx).Item("PayID")) = False Then
                                guidPayID = .Rows(idx).Item("PayID")
                                drsView = dsGlobal.Tables("Payment").Select("PayID = '" & guidPayID.ToString & "'")
                                If drsView.Length > 0 Then
                                    strCurType = drsView(0).Item("PayMethod") & ""
                                    If strCurType = "" Then
                                        strCurType = "5"
                                    End If
                                    strPayDate = drsView(0).Item("PayDate")
                                End If
                            End If
                            ' Because the test uses <=, a later row with the same pay date
                            ' replaces the earlier one. dblLastPayApplied holds that single row's
                            ' applied amount, not a sum per payment.
                            If CDate(strLastPayDate) <= CDate(strPayDate) Then
                                strLastPayDate = strPayDate
                                guidPayID = .Rows(idx).Item("PayID")
                                dblLastPayApplied = .Rows(idx).Item("TransactionPayAmtApplied")
                            End If
                            'the applied should always = the amount applied
                            'except in the case of credit card payment
                            strTemp = .Rows(idx).Item("TransactionPayAmtApplied") & ""
                            If strTemp = "" Then
                                strTemp = "0"
                            End If
                            ' The method code decides the bucket. Codes "1", "2", "5", "6", "7",
                            ' "8", "9" and "A" count as paid, "3" as a credit and "4" as a
                            ' write-off. Any other code is left out of all three sums, and so also
                            ' out of dblOwed.
                            Select Case strCurType
                                Case "1", "2", "5", "7", "8", "9", "A"
                                    dblPaid = dblPaid + CDbl(strTemp)
                                Case "3"
                                    dblCredits = dblCredits + CDbl(strTemp)
                                Case "4"
                                    dblWriteOffs = dblWriteOffs + CDbl(strTemp)
                                Case "6"
                                    dblPaid = dblPaid + CDbl(strTemp)
                            End Select
                    End Select
                Next idx
            End With
            '       CalcAmtOwedToDate  -  compute after AmtBilledToDate, AmtPaidToDate and AmtCredited are calculated
            dblOwed = dblBilled - (dblPaid + dblCredits + dblWriteOffs)
            '       CalcHoursWorked - from TimeEntry
            strSQLComm = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            strSQLComm = strSQLComm & "From Timeentry "
            strSQLComm = strSQLComm & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQLComm = strSQLComm & "((TimeEntry.TEBillStatus)='P'));"
            ole_cmd.CommandText = strSQLComm
            ' ExecuteScalar runs the query once for the test and again for the value.
            If Not IsDBNull(ole_cmd.ExecuteScalar) Then
                lngHrs = ole_cmd.ExecuteScalar
            End If

            dblHrsWorked = 0
            If Not IsDBNull(lngHrs) Then
                dblHrsWorked = lngHrs
            Else
                dblHrsWorked = 0
            End If

            ' This is the pending billable amount (hours × rate).
            strSQLComm = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            strSQLComm = strSQLComm & "From TimeEntry "
            strSQLComm = strSQLComm & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQLComm = strSQLComm & "((TimeEntry.TEBillStatus)='P'));"
            ole_cmd.CommandText = strSQLComm

            If Not IsDBNull(ole_cmd.ExecuteScalar) Then
                lngHrs = ole_cmd.ExecuteScalar
                dblHrsBilledUnbilled = lngHrs
            Else
                dblHrsBilledUnbilled = 0
            End If

            ' Pending expense charges for the transaction are added to the pending time amount
            ' from the previous query.
            strSQLComm = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            strSQLComm = strSQLComm & "From ExpenseLog "
            strSQLComm = strSQLComm & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString & "') AND "
            strSQLComm = strSQLComm & "((ExpenseLog.ElBilled)='P'));"
            ole_cmd.CommandText = strSQLComm

            If Not IsDBNull(ole_cmd.ExecuteScalar) Then
                lngHrs = ole_cmd.ExecuteScalar
                dblHrsBilledUnbilled = dblHrsBilledUnbilled + lngHrs
            End If

            '       update the transaction recordset
            dr = rsTrans2.Select("TransactionID = '" & transaction.ToString & "'")
            If dr.Length > 0 Then
                dr(0).BeginEdit()
                dr(0).Item("calcAmtBilledtoDate") = dblBilled
                dr(0).Item("calcAmtPaidtoDate") = dblPaid
                dr(0).Item("calcAmtCreditedtoDate") = dblCredits
                dr(0).Item("calcAmtWriteOfftoDate") = dblWriteOffs
                dr(0).Item("calcAmtOwedToDate") = dblOwed
                dr(0).Item("calcHoursWorked") = dblHrsWorked
                dr(0).Item("calcLastBillAmt") = dblLastBillAmt
                dr(0).Item("calcLastBillPayAmt") = dblLastPayApplied
                ' A last bill date is written only when some bill row was selected, so an earlier
                ' value in calcLastBillDate survives a project with no bills.
                If strCalcLastBillDate <> "" Then
                    dr(0).Item("calcLastBillDate") = CDate(strCalcLastBillDate)
                End If
                dr(0).Item("calcTotRetAmtApplied") = dblTotRetApplied
                dr(0).Item("calcLastBillInvNum") = strLastBillInvNum
                dr(0).Item("calcServiceAmtBilledtoDate") = dblServiceAmt
                dr(0).Item("calcExpAmtBilledtoDate") = dblExpAmt
                dr(0).Item("calcServiceTaxAmtBilledtoDate") = dblServiceTaxAmt
                dr(0).Item("calcMSTBilledToDate") = dblMainServiceTaxAmt
                dr(0).Item("calcMETBilledToDate") = dblMainExpenseTaxAmt
                dr(0).Item("calcExpTaxAmtBilledToDate") = dblExpenseTaxAmt
                dr(0).EndEdit()
                fb_flag = True
            End If

            '       requery the control recordset
            strSQLComm = "SELECT  TransactionTable.* FROM TransactionTable;"
            ole_cmd.CommandText = strSQLComm
            dadGlobal.SelectCommand = ole_cmd
            Dim myCommandBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(dadGlobal)
            dadGlobal.UpdateCommand = myCommandBuilder.GetUpdateCommand()
            dadGlobal.Update(rsTrans2)

            myCommandBuilder = Nothing

        Catch ex As Exception
        Finally
            ' Both adapter and dataset are disposed even when the body throws; dadGlobal has been
            ' assigned by then unless the first constructor failed.
            drsView = Nothing
            dr = Nothing
            dsGlobal.Dispose()

            dadGlobal.Dispose()

        End Try

    End Sub


    ''' <summary>
    ''' Fills both ByRef outputs on every path: sngCurMultiplier, and strCurFormat as symbol, group
    ''' separator and decimal separator joined by "|". A blank currency ID or an unknown currency
    ''' gives multiplier 1 and the session's currency settings.
    ''' </summary>
    Private Sub fp_subGetCurMF(ByVal guidCurID As String, ByRef sngCurMultiplier As Single, ByRef strCurFormat As String)
        Dim ole_cmd_CurrencyMultiplier As OleDbCommand
        Dim ole_rdr_CurrencyMultiplier As OleDbDataReader

        If Not guidCurID.ToString.Trim = "" Then
            ' The SQL provider receives the GUID as a quoted '{…}' string, while any other
            ' provider receives a bare {…} literal.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ole_cmd_CurrencyMultiplier = New OleDbCommand _
                         ("SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar " &
                          "FROM CurrencyMultiplier WHERE CurrencyID = '{" & guidCurID.ToString & "}'", Session("cnGlobal"))
                Case Else
                    ole_cmd_CurrencyMultiplier = New OleDbCommand _
                     ("SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar " &
                      "FROM CurrencyMultiplier WHERE CurrencyID = {" & guidCurID.ToString & "}", Session("cnGlobal"))
            End Select

            ole_rdr_CurrencyMultiplier = ole_cmd_CurrencyMultiplier.ExecuteReader

            If ole_rdr_CurrencyMultiplier.HasRows Then
                Dim strFormat As String = ""
                ' Each row read overwrites both outputs, so with several matching rows the last
                ' one wins.
                Do While ole_rdr_CurrencyMultiplier.Read
                    ' A null multiplier is taken as 1.
                    sngCurMultiplier = IIf(IsDBNull(ole_rdr_CurrencyMultiplier("CurrentMultiplier")), 1, ole_rdr_CurrencyMultiplier("CurrentMultiplier"))
                    ' Each blank part falls back separately, so a row with symbol "€", separator
                    ' ".", and an empty decimal gives "€|.|.".
                    strFormat = IIf(ole_rdr_CurrencyMultiplier("CurrencySymbol") & "" = "", "$", ole_rdr_CurrencyMultiplier("CurrencySymbol")) & "|"
                    strFormat = strFormat & IIf(ole_rdr_CurrencyMultiplier("SeparatorChar") & "" = "", ",", ole_rdr_CurrencyMultiplier("SeparatorChar")) & "|"
                    strFormat = strFormat & IIf(ole_rdr_CurrencyMultiplier("DecimalChar") & "" = "", ".", ole_rdr_CurrencyMultiplier("DecimalChar"))
                    strCurFormat = strFormat
                Loop
            Else
                sngCurMultiplier = 1
                strCurFormat = Session("CurrencySymbol").ToString & "|" & Session("CurrencyGroupSeparator").ToString & "|" & Session("currencyDecimalSeparator")
            End If
            ole_rdr_CurrencyMultiplier.Close()
        Else
            sngCurMultiplier = 1
            strCurFormat = Session("CurrencySymbol").ToString & "|" & Session("CurrencyGroupSeparator").ToString & "|" & Session("currencyDecimalSeparator")
        End If

    End Sub


    ''' <summary>
    ''' Moves time entries to the current transaction, then rewrites WUD so their weighted, taxed
    ''' value matches the service part of lblTotal. The status UPDATE runs first and is not undone
    ''' if a later step throws. Any exception is caught and discarded.
    ''' </summary>
    Private Sub fp_TEProcessedForB()
        'Routine checks for Previously Posted time entries that have been
        'unapplied from a BR (not yet billed) and applied to this transaction

        Dim strTempSQL As String = ""
        Dim strWUDEx As String
        Dim dblExchRate As Double
        Dim strExchHrTot As String

        Try


            strTempSQL = ""
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ' Selects entries in status 'L' that are posted (TEPosted = -1), tied to this
                    ' session's GUID through BRID and to the page's project. They become status
                    ' 'P' with BRID cleared and TransactionID set to fg_CurrTransID. Single quotes
                    ' in the project text are doubled.
                    strTempSQL = "UPDATE TimeEntry SET TEBillStatus = 'P', "
                    strTempSQL = strTempSQL & "BRID = NULL, "
                    strTempSQL = strTempSQL & " TransactionID = '" & fg_CurrTransID.ToString & "'"
                    strTempSQL = strTempSQL & " WHERE (TEBillStatus='L' AND "
                    strTempSQL = strTempSQL & " BRID = '{" & Session("ManInv_SessionGUID").ToString & "}' AND "
                    strTempSQL = strTempSQL & " ProjectID= '" & Replace(txtProjectID.Text.Trim, "'", "''") & "') AND "
                    strTempSQL = strTempSQL & " TEPosted=-1;"

                Case Else
                    strTempSQL = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'P', "
                    strTempSQL = strTempSQL & "TE.BRID = NULL, "
                    strTempSQL = strTempSQL & " TE.TransactionID = '" & fg_CurrTransID.ToString & "'"
                    strTempSQL = strTempSQL & " WHERE (TE.TEBillStatus='L' AND "
                    strTempSQL = strTempSQL & " TE.BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}} AND "
                    strTempSQL = strTempSQL & " TE.ProjectID= '" & Replace(txtProjectID.Text.Trim, "'", "''") & "') AND "
                    strTempSQL = strTempSQL & " TE.TEPosted=-1;"
            End Select

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strTempSQL)

            'calc the net exchanged hours in share currency for this transaction
            strTempSQL = "SELECT SUM(WUD * TEHours * TEBillRate * ( 1 + (TETax1 + TETax2 + TETax3 ) /100 )) AS ServiceTaxAmt FROM TimeEntry WHERE TransactionID = "
            strTempSQL = strTempSQL + IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            strTempSQL = strTempSQL & " AND TEBill<>0;"
            strExchHrTot = gf_ExecuteQueryScalar(strTempSQL, Session("cnGlobal"))

            ' The service portion is the displayed total minus expense and expense tax. A
            ' non-numeric text in any of the three makes CDbl throw, which ends the routine before
            ' WUD is touched.
            strWUDEx = CDbl(lblTotal.Text) - (CDbl(txtExpAmt.Text) + CDbl(txtExpTaxAmt.Text))

            'calc the WUFix value
            dblExchRate = 1
            ' Example: total 1150, expenses 100 and expense tax 50 leave 1000. Against a weighted
            ' sum of 800, the ratio is 1.25. A blank or zero on either side keeps the ratio at 1.
            If strExchHrTot.Trim <> "" And strExchHrTot.Trim <> "0" And Not strWUDEx.Trim = "" And Not strWUDEx.Trim = "0" Then
                dblExchRate = CDbl(strWUDEx.Trim) / CDbl(strExchHrTot.Trim)
                If dblExchRate = 0 Then dblExchRate = 1
            End If

            'fix the WUFix for unbilled brs applied to this transaction
            strTempSQL = "SELECT * FROM TimeEntry WHERE TransactionID = "
            strTempSQL = strTempSQL + IIf(UCase(Session("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            strTempSQL = strTempSQL & " ORDER BY CreatedOn;"
            Dim dadTE As OleDbDataAdapter
            dadTE = New OleDbDataAdapter(strTempSQL, CType(Session("cnGlobal"), OleDbConnection))
            Dim cb_TE As OleDbCommandBuilder = New OleDbCommandBuilder(dadTE)
            Dim dtTE As New DataTable
            dadTE.Fill(dtTE)
            Dim i As Integer = 0
            For Each Row As DataRow In dtTE.Rows
                ' Line numbers are reassigned from 1 in creation order, and each WUD is multiplied
                ' by the ratio; a null WUD is taken as 1 before scaling.
                Row("LineNumber") = i + 1
                Row("WUD") = dblExchRate * IIf(dtTE.Rows(i).Item("WUD").ToString = "", 1, CDbl(dtTE.Rows(i).Item("WUD")))
                i += 1
            Next
            ' The command builder created on dadTE supplies the UPDATE used here, which depends on
            ' TimeEntry exposing a primary key.
            dadTE.Update(dtTE)
            dadTE.Dispose()
            dtTE.Dispose()

        Catch ex As Exception

        End Try

    End Sub


End Class
End Namespace
