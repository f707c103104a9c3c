' Handles invoice processing on the billing review page, and recalculates amounts for
' percent-complete billing. The image-button and link handlers all call fp_ProcessInvoices and
' then cmdBegin_Click; the draft variants set fb_DraftInvoice for the length of that run.
' fp_ProcessInvoices calls fp_ProcessBills and checks fb_validProcess. It can then move
' ProjectJournal links onto invoice numbers before fp_GenerateBills runs. CalcAmtPercent reads and
' rewrites one row index across the shared fs_ arrays, ContractAmounts and ServiceRatios. The
' retainer functions run scalar sums on TransactionTable through the session's OleDb connection.
#Region "Imports"
Imports Microsoft.VisualBasic
Imports System.Data.sqlClient
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Globalization
#End Region

Namespace RenneLin
    Partial Public Class BillingReviewPage
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

    #Region "Process Arrays"

    #End Region


        ''' <summary>
        ''' Works out one row's amount due for percent-complete billing and rewrites that row's
        ''' entries in the parallel arrays. Any exception is caught and ignored, and array entries
        ''' written before a failure are put back to their loaded values.
        ''' </summary>
        Private Sub CalcAmtPercent(ByVal i As Integer)
            ' The flag marks that the old-value snapshot exists, so the Catch block restores
            ' values only after they were captured and never writes back the unset locals.
            Dim blnSaved As Boolean = False
            Dim strOldAmtNextDue, strOldMainExpTax, strOldMainSvcTax, strOldSvcAmt, strOldSvcTax, strOldRatio As String
            Try

                Dim dblPercentComplete As Double
                Dim decLastBilled As Decimal
                Dim decAmtLastBilled As Decimal
                Dim decAddExp As Decimal
                dblPercentComplete = Convert.ToDouble(fs_PercentComplete(i))
                ' A zero percent leaves every array entry for this row unchanged.
                If dblPercentComplete = 0 Then Exit Sub
                ' Service billed so far, net of expenses and extra amounts; e.g. 3,000 billed, 500
                ' expenses and 0 extra give 2,500.
                decLastBilled = Decimal.Subtract(Decimal.Subtract(Convert.ToDecimal(fs_ServiceAmtBilledtoDate(i)), Convert.ToDecimal(fs_Exp(i))), Convert.ToDecimal(fs_ExtraAmount(i)))

                ' With 40% of a 10,000 contract and 2,500 already billed, this gives 1,500 still
                ' due.
                decAmtLastBilled = dblPercentComplete / 100 * Convert.ToDecimal(ContractAmounts(i)) - decLastBilled

                ' If the row is already billed at or beyond its percentage, nothing is rewritten.
                If decAmtLastBilled > 0 Then
                    strOldAmtNextDue = fs_AmtNextDue(i)
                    strOldMainExpTax = fs_MainExpenseTaxAmt(i)
                    strOldMainSvcTax = fs_MainServiceTaxAmt(i)
                    strOldSvcAmt = fs_ServiceAmt(i)
                    strOldSvcTax = fs_ServiceTaxAmt(i)
                    strOldRatio = ServiceRatios(i)
                    blnSaved = True

                    Dim decServiceAmt As Decimal
                    Dim decBIllAmt As Decimal
                    decServiceAmt = Decimal.Parse(fs_ServiceAmt(i), NumberStyles.Currency)
                    Dim decCurrentperiodexp As Decimal
                    Dim decETExp As Decimal
                    Dim decAmountbilledTax As Decimal
                    Dim decAmountbilled As Decimal
                    Dim decServiceAmount As Decimal
                    Dim decActualMST As Decimal
                    Dim decMST As Decimal
                    Dim dblWriteup As Double
                    ' Contract amounts include tax, so tax is backed out of the billed total here
                    ' instead of being added on top.
                    If blnConAmtIncTax = True Then
                        fs_AmtNextDue(i) = decAmtLastBilled.ToString
                        decAmountbilled = decAmtLastBilled + Convert.ToDecimal(fs_Retainer(i)) + Convert.ToDecimal(fs_Discount(i))


                        decCurrentperiodexp = Convert.ToDecimal(fs_ExpAmt(i)) + Convert.ToDecimal(fs_ExpTaxAmt(i))
                        ' Current-period expenses grossed up by the main expense tax rate;
                        ' decETExp keeps only the tax portion.
                        decAddExp = decCurrentperiodexp + decCurrentperiodexp * (Convert.ToDecimal(fs_MainExpenseTax(i)) / 100)
                        decETExp = Decimal.Subtract(decAddExp, decCurrentperiodexp)


                        ' When a positive ceiling is exceeded, the grossed-up expense is lowered
                        ' so that its tax portion equals the ceiling exactly.
                        If decMETCeil > 0 AndAlso decETExp > decMETCeil Then
                            decAddExp = Decimal.Add(Decimal.Subtract(decAddExp, decETExp), decMETCeil)
                            decETExp = CType(decMETCeil.ToString, Decimal)
                        End If

                        decAmountbilledTax = Decimal.Subtract(decAmountbilled, decAddExp)
                        ' Removes service tax from the remaining tax-inclusive amount; e.g. 1,100
                        ' at 10% gives 1,000 service and 100 tax.
                        decServiceAmount = Decimal.Divide(decAmountbilledTax, Decimal.Add(1D, Convert.ToDecimal(fs_MainServiceTax(i)) / 100))

                        decActualMST = Decimal.Subtract(decAmountbilledTax, decServiceAmount)
                        ' Capping the tax moves the excess into the service amount, so service
                        ' plus tax still equals decAmountbilledTax.
                        If decMSTCeil > 0 AndAlso decActualMST > decMSTCeil Then
                            decServiceAmount = Decimal.Add(decServiceAmount, Decimal.Subtract(decActualMST, decMSTCeil))
                            decActualMST = CType(decMSTCeil.ToString, Decimal)
                        End If

                        fs_MainExpenseTaxAmt(i) = FormatNumber(decETExp, 2, , , ).ToString
                        fs_MainServiceTaxAmt(i) = FormatNumber(decActualMST, 2, , , ).ToString
                        ' The ratio comes from the loaded service amount and service tax, e.g. 800
                        ' and 200 give 1.25; a near-zero service amount uses 1 and avoids division
                        ' by zero.
                        If CDbl(fs_ServiceAmt(i)) < 0.01 Then
                            dblWriteup = 1
                        Else
                            dblWriteup = CDbl((Convert.ToDecimal(fs_ServiceAmt(i)) + Convert.ToDecimal(fs_ServiceTaxAmt(i))) / Convert.ToDecimal(fs_ServiceAmt(i)))
                        End If
                        fs_ServiceAmt(i) = Convert.ToString(CDbl(decServiceAmount) / dblWriteup)
                        ' The new service tax is the remainder, so with ratio 1.25 and 1,000, the
                        ' split is 800 service and 200 tax, which keeps the loaded proportion.
                        fs_ServiceTaxAmt(i) = Convert.ToString(Decimal.Subtract(decServiceAmount, Convert.ToDecimal(fs_ServiceAmt(i))))
                    Else
                        ' Tax-exclusive contracts: both taxes are computed on top of the net
                        ' amounts and then added to the amount due.
                        decAmountbilled = decAmtLastBilled + Convert.ToDecimal(fs_Retainer(i)) + Convert.ToDecimal(fs_Discount(i))

                        decCurrentperiodexp = Convert.ToDecimal(fs_ExpAmt(i)) + Convert.ToDecimal(fs_ExpTaxAmt(i))
                        decETExp = decCurrentperiodexp + decCurrentperiodexp * (Convert.ToDecimal(fs_MainExpenseTax(i)) / 100)
                        ' In this branch decAmountbilledTax holds the expense tax, not a
                        ' tax-inclusive billed amount.
                        decAmountbilledTax = decETExp - decCurrentperiodexp
                        decServiceAmount = decAmountbilled - decCurrentperiodexp
                        decBIllAmt = decServiceAmount + decServiceAmount * (Convert.ToDecimal(fs_MainServiceTax(i)) / 100)
                        decMST = decBIllAmt - decServiceAmount

                        ' Here the ceilings only clip the tax figures; unlike the inclusive
                        ' branch, nothing is moved into the service amount.
                        If decMSTCeil > 0 AndAlso decMST > decMSTCeil Then decMST = decMSTCeil
                        If decMETCeil > 0 AndAlso decAmountbilledTax > decMETCeil Then decAmountbilledTax = decMETCeil

                        fs_MainExpenseTaxAmt(i) = FormatNumber(decAmountbilledTax, 2, , , ).ToString
                        fs_MainServiceTaxAmt(i) = FormatNumber(decMST, 2, , , ).ToString
                        ' The amount due is the percent-based amount plus both capped taxes,
                        ' rounded to two decimals.
                        fs_AmtNextDue(i) = FormatNumber(decAmtLastBilled + decAmountbilledTax + decMST, 2, , , ).ToString
                        If CDbl(fs_ServiceAmt(i)) < 0.01 Then
                            dblWriteup = 1
                        Else
                            dblWriteup = CDbl((Convert.ToDecimal(fs_ServiceAmt(i)) + Convert.ToDecimal(fs_ServiceTaxAmt(i))) / Convert.ToDecimal(fs_ServiceAmt(i)))
                        End If
                        fs_ServiceAmt(i) = Convert.ToString(CDbl(decServiceAmount) / dblWriteup)
                        fs_ServiceTaxAmt(i) = Convert.ToString(Decimal.Subtract(decServiceAmount, Convert.ToDecimal(fs_ServiceAmt(i))))
                    End If

                    ' The ratio compares the new service amount with the actual service amount; a
                    ' null actual amount leaves the old ratio in place.
                    If Not fs_ActualServiceAmt(i) Is Nothing Then
                        If Decimal.Parse(fs_ActualServiceAmt(i), NumberStyles.Currency) > 0 Then
                            ServiceRatios(i) = CDbl(Decimal.Parse(fs_ServiceAmt(i), NumberStyles.Currency) / Decimal.Parse(fs_ActualServiceAmt(i), NumberStyles.Currency)).ToString
                        Else
                            ServiceRatios(i) = "1"
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Puts back every entry the Try block may have changed, so a failure partway
                ' through never leaves the row half-recalculated.
                If blnSaved Then
                    fs_AmtNextDue(i) = strOldAmtNextDue
                    fs_MainExpenseTaxAmt(i) = strOldMainExpTax
                    fs_MainServiceTaxAmt(i) = strOldMainSvcTax
                    fs_ServiceAmt(i) = strOldSvcAmt
                    fs_ServiceTaxAmt(i) = strOldSvcTax
                    ServiceRatios(i) = strOldRatio
                End If
            Finally

            End Try
        End Sub
        Public Function gf_GetClientRetainerPaid(ByVal pClientID As String) As Decimal
            Dim strSQLString As String
            Dim strRetainer As String
            ' Sums retainer payments for the client, meaning rows with invoice number '0' under
            ' the literal '{CLIENT RETAINER}' project.
            strSQLString = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
            strSQLString = strSQLString & "FROM TransactionTable "
            strSQLString = strSQLString & "WHERE (TransactionTable.TransactionInvNum = '0') "
            ' Single quotes in the client ID are doubled so the value stays inside the SQL string
            ' literal.
            strSQLString = strSQLString & "AND (TransactionTable.ClientID = '" & Replace(pClientID, "'", "''") & "') "
            strSQLString = strSQLString & "AND (ProjectID = '{CLIENT RETAINER}');"
            strRetainer = ControlHoursChecker.gf_ExecuteQueryScalar(strSQLString, CType(Session("CnGlobal"), OleDbConnection))
            ' An empty result from the scalar query, such as when no rows match, is returned as
            ' zero; CDec parses the string with the current culture.
            If strRetainer = "" Then strRetainer = "0"
            Return CDec(strRetainer)
        End Function

        Public Function gf_GetClientRetainerApplied(ByVal pClientID As String) As Decimal
            Dim strSQLString As String
            Dim strRetainer As String
            ' Sums the CRA column over all of the client's transactions, with no invoice or
            ' project filter.
            strSQLString = "SELECT Sum(TransactionTable.CRA) "
            strSQLString = strSQLString & "AS RetAmtApplied From TransactionTable "
            strSQLString = strSQLString & "WHERE "
            strSQLString = strSQLString & " (((TransactionTable.ClientID)= '" & Replace(pClientID, "'", "''") & "'));"
            strRetainer = ControlHoursChecker.gf_ExecuteQueryScalar(strSQLString, CType(Session("CnGlobal"), OleDbConnection))
            If strRetainer = "" Then strRetainer = "0"
            Return CDec(strRetainer)
        End Function
        Protected Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
            ' Invoices are processed first, and cmdBegin_Click runs only after that.
            fp_ProcessInvoices()
            cmdBegin_Click()
        End Sub

        Protected Sub lnkProcess_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
            Call fp_ProcessInvoices()
            Call cmdBegin_Click()
        End Sub
        Protected Sub cmdProcessDraft_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcessDraft.Click
            ' Draft processing uses the same path as normal processing; only this flag differs
            ' while the two calls run.
            fb_DraftInvoice = True
            fp_ProcessInvoices()
            cmdBegin_Click()
            ' The flag is reset so that a later non-draft run is not treated as a draft.
            fb_DraftInvoice = False
        End Sub
        Protected Sub lnkProcessDraft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkProcessDraft.Click
            fb_DraftInvoice = True
            fp_ProcessInvoices()
            cmdBegin_Click()
            fb_DraftInvoice = False
        End Sub
        Private Sub fp_ProcessInvoices()
            ' An empty grid skips every step, including the journal relinking and bill generation.
            If gridBR.Rows.Count = 0 Then Exit Sub
            fp_ProcessBills()
            ' When fb_validProcess is false after fp_ProcessBills, no journal links change and no
            ' bills are generated.
            If Not fb_validProcess Then Exit Sub
            If fb_DeleteJournalEntries Then
                For iLoop As Integer = 0 To gridBR.Rows.Count - 1
                    ' Journal entries linked by the row value plus "{}" are moved onto the invoice
                    ' number shown in that row's Inv cell.
                    Dim strUpdateSQL As String = "UPDATE ProjectJournal SET LinkID='" & Replace(gridBR.Rows(iLoop).Cells("Inv").Text, "'", "''") & "' WHERE LinkID='" & Replace(gridBR.Rows(iLoop).Cells("row").Text, "'", "''") & "{}'"
                    Dim cnTemp As OleDbConnection
                    cnTemp = Session("cnGlobal")
                    If ControlHoursChecker.gf_ExecuteQuery(cnTemp, strUpdateSQL) > 0 Then

                    End If
                Next
            End If
            ' Bills are generated only after any journal relinking is complete.
            fp_GenerateBills()
        End Sub

    End Class
End Namespace
