' Recalculates one billing grid row after the user edits a column, reading every amount from that
' row's text boxes and cells and writing the results back into the same row. The edited column
' name picks the recalculation. Discount and retainer edits rebuild Amt Next Due from the billable
' parts. A percent-complete edit derives Amt Next Due from the contract amount. An Amt Next Due
' edit works backwards, splitting the amount into service, tax and add-on cells. The Discount and
' Amt Next Due paths also query the database, through the session connection, for the project's
' retainage percent.
#Region "Imports"
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
#End Region

Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page

#Region "Functions"

    'Recalculates the totals for a specific row
    Protected Sub fp_UpdateRowTotals( _
        ByVal rowNumber As Integer, _
        ByVal colChanged As String)
        ' All working values are held as Strings and converted with CType or Convert on each use.
        ' Assigning a number to one of them stores its text, which the next CType parses again.
        Dim strProjectID As String
        Dim strAmtNextDue As String
        Dim strRetainer As String
        Dim strDiscount As String
        Dim strPercentComplete As String
        Dim strServiceAmt As String
        Dim strExpAmt As String
        Dim strExpTaxAmt As String
        Dim strServiceTaxAmt As String
        Dim strRetainageAmt As String
        Dim strMaxRetainageAmt As String
        Dim strRetainageTillDate As String
        Dim strFixedFeeAmt As String
        Dim strMainServiceTaxAmt As String
        Dim strMainExpenseTaxAmt As String
        Dim strTotalLabour As String
        Dim strTotalExpense As String
        Dim strAmtBillable As String
        Dim strExp As String
        Dim strMST As String
        Dim strMET As String
        Dim strContractAmount As String
        Dim strServiceAmtBilledtoDate As String
        Dim strServiceTaxAmtBilledtoDate As String
        Dim strExpAmtBilledtoDate As String
        Dim strExpTaxAmtBilledToDate As String
        Dim strExtraAmountBilledToDate As String
        Dim strExtraTaxAmtBilledToDate As String
        Dim strExtraExpAmountBilledToDate As String
        Dim strExtraExpTaxAmtBilledToDate As String
        Dim strExtraAmount As String
        Dim strExtraTaxAmount As String
        Dim strExtraExpAmount As String
        Dim strExtraExpTaxAmount As String
        Dim strRetAvail As String
        Dim strClientRetAvail As String
        Dim strClientID As String

        'Get the Values for the row
        strProjectID = gp_GetCellText(gridBR.Rows(rowNumber), "ProjectID")
        ' Amt Next Due, Retainer, Discount and Percent Complete come from editable text boxes.
        ' Every other value comes from grid cells through gp_GetCellText.
        strAmtNextDue = CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text
        strRetainer = CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text
        strDiscount = CType(gridBR.Rows(rowNumber).FindControl("txtDiscount"), TextBox).Text
        ' Only the percent text passes through gf_ConvertUSNumToGlobalDecimal before it is used as
        ' a Decimal.
        strPercentComplete = gf_ConvertUSNumToGlobalDecimal(CType(gridBR.Rows(rowNumber).FindControl("txtPercentComplete"), _
                TextBox).Text)

        ' These cell values are not defaulted below, so each must hold text that CType can turn
        ' into a Decimal when its branch uses it; otherwise the conversion throws.
        strServiceAmt = gp_GetCellText(gridBR.Rows(rowNumber), "ServiceAmt")
        strExpAmt = gp_GetCellText(gridBR.Rows(rowNumber), "ExpAmt")
        strServiceTaxAmt = gp_GetCellText(gridBR.Rows(rowNumber), "ServiceTaxAmt")
        strExpTaxAmt = gp_GetCellText(gridBR.Rows(rowNumber), "ExpTaxAmt")
        strRetainageAmt = gp_GetCellText(gridBR.Rows(rowNumber), "RetainageAmt")
        strMaxRetainageAmt = gp_GetCellText(gridBR.Rows(rowNumber), "MaxRetainageAmt")
        strRetainageTillDate = gp_GetCellText(gridBR.Rows(rowNumber), "RetainageTillDate")
        strFixedFeeAmt = gp_GetCellText(gridBR.Rows(rowNumber), "FixedFeeAmt")
        strMainServiceTaxAmt = gp_GetCellText(gridBR.Rows(rowNumber), "MainServiceTaxAmt")
        strMainExpenseTaxAmt = gp_GetCellText(gridBR.Rows(rowNumber), "MainExpenseTaxAmt")
        strTotalLabour = gp_GetCellText(gridBR.Rows(rowNumber), "TotalLabour")
        strTotalExpense = gp_GetCellText(gridBR.Rows(rowNumber), "TotalExpense")
        strAmtBillable = gp_GetCellText(gridBR.Rows(rowNumber), "AmtBillable")
        strExp = gp_GetCellText(gridBR.Rows(rowNumber), "Exp")
        strMST = gp_GetCellText(gridBR.Rows(rowNumber), "MST")
        strMET = gp_GetCellText(gridBR.Rows(rowNumber), "MET")
        strContractAmount = gp_GetCellText(gridBR.Rows(rowNumber), "ContractAmount")
        strServiceAmtBilledtoDate = gp_GetCellText(gridBR.Rows(rowNumber), "ServiceAmtBilledtoDate")
        strServiceTaxAmtBilledtoDate = gp_GetCellText(gridBR.Rows(rowNumber), "ServiceTaxAmtBilledtoDate")
        strExpAmtBilledtoDate = gp_GetCellText(gridBR.Rows(rowNumber), "ExpAmtBilledtoDate")
        strExpTaxAmtBilledToDate = gp_GetCellText(gridBR.Rows(rowNumber), "ExpTaxAmtBilledToDate")
        strExtraAmountBilledToDate = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraAmountBilledToDate")
        strExtraTaxAmtBilledToDate = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraTaxAmtBilledToDate")
        strExtraExpAmountBilledToDate = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraExpAmountBilledToDate")
        strExtraExpTaxAmtBilledToDate = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraExpTaxAmtBilledToDate")
        strExtraAmount = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraAmount")
        strExtraTaxAmount = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraTaxAmount")
        strExtraExpAmount = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraExpAmount")
        strExtraExpTaxAmount = gp_GetCellText(gridBR.Rows(rowNumber), "ExtraExpTaxAmount")
        strRetAvail = gp_GetCellText(gridBR.Rows(rowNumber), "RetAvail")
        strClientRetAvail = gp_GetCellText(gridBR.Rows(rowNumber), "ClientRetAvail")
        strClientID = gp_GetCellText(gridBR.Rows(rowNumber), "ClientID")

        ' Only these eight inputs fall back to 0 when they are not numeric, so an empty text box
        ' counts as zero rather than raising a cast error.
        If Not IsNumeric(strDiscount) Then
            strDiscount = 0
        End If
        If Not IsNumeric(strRetainer) Then
            strRetainer = 0
        End If
        If Not IsNumeric(strAmtNextDue) Then
            strAmtNextDue = 0
        End If
        If Not IsNumeric(strContractAmount) Then
            strContractAmount = 0
        End If
        If Not IsNumeric(strServiceAmtBilledtoDate) Then
            strServiceAmtBilledtoDate = 0
        End If
        If Not IsNumeric(strServiceTaxAmtBilledtoDate) Then
            strServiceTaxAmtBilledtoDate = 0
        End If
        If Not IsNumeric(strExpTaxAmtBilledToDate) Then
            strExpTaxAmtBilledToDate = 0
        End If
        If Not IsNumeric(strExpAmtBilledtoDate) Then
            strExpAmtBilledtoDate = 0
        End If

        ' The match ignores case. Any other column name leaves the row unchanged, and a Nothing
        ' argument throws on ToUpper.
        Select Case colChanged.ToUpper
            Case "DISCOUNT" 'Discount Amt
                'Then set to Remaining Available ( - Retainer)
                strAmtBillable = (CType(strServiceAmt, Decimal) + CType(strServiceTaxAmt, Decimal) + _
                    CType(strExpAmt, Decimal) + CType(strExpTaxAmt, Decimal) + CType(strMainServiceTaxAmt, Decimal) + _
                    CType(strMainExpenseTaxAmt, Decimal))

                ' Billable is the sum of service, expense, their taxes and both add-on cells. For
                ' example, a billable amount of 2,000 with a retainer of 100 and a discount of 50
                ' gives Amt Next Due 1,850.
                strAmtNextDue = CType(strAmtBillable, Decimal) - CType(strRetainer, Decimal) - CType(strDiscount, Decimal)

                'Set the Values for the Row
                CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(strAmtNextDue, 2)
                CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text = FormatCurrency(strRetainer, 2)
                CType(gridBR.Rows(rowNumber).FindControl("txtDiscount"), TextBox).Text = FormatCurrency(strDiscount, 2)

                'Get the Retainage Percent Defined For The Project
                Dim strSQL As String
                Dim strRetPercent As String

                ' Doubling any single quote keeps the project ID inside the SQL string literal.
                strSQL = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(strProjectID, "'", "''") & "'"
                strRetPercent = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                ' A project with no retainage percent, or an empty result, is treated as 0
                ' percent, so the retainage becomes 0.
                If strRetPercent = "" Then
                    strRetPercent = "0"
                End If

                ' Retainage is a percentage of Amt Next Due, capped by what remains under the
                ' maximum. For example, 1,850 at 5 percent is 92.50; with a maximum of 500 and 450
                ' already retained, it is capped at 50. A maximum of 0 means no cap.
                strRetainageAmt = ((CType(strAmtNextDue, Decimal) * CType(strRetPercent, Decimal)) / 100)
                If CType(strMaxRetainageAmt, Decimal) <> 0 Then
                    If CType(strRetainageAmt, Decimal) > (CType(strMaxRetainageAmt, Decimal) - CType(strRetainageTillDate, Decimal)) Then
                        strRetainageAmt = CType(strMaxRetainageAmt, Decimal) - CType(strRetainageTillDate, Decimal)
                    End If
                End If
                ' If more than the maximum has already been retained, the cap turns negative; this
                ' floor then stores zero, written with the gs_decChar separator.
                If CType(strRetainageAmt, Decimal) < 0 Then
                    strRetainageAmt = "0" & gs_decChar & "00"
                End If
                ' Only the retainage cell is updated here; the amounts written to the text boxes
                ' above stay as computed.
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "RetainageAmt")).Text = FormatCurrency(strRetainageAmt, 2)

            Case "RETAINER" 'Retainer Col
                'If Retainer Col > Amt Next Due, then set Retainer to Amt Next Due
                If CType(strRetainer, Decimal) > CType(strAmtNextDue, Decimal) Then
                    ' The retainer is first limited to the Amt Next Due value as it was read,
                    ' before any recomputation in this branch.
                    strRetainer = CType(strAmtNextDue, Decimal)
                End If
                CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text = FormatCurrency(strRetainer, 2)
                ' When the retainer exceeds project plus client availability, the retainer is
                ' reset to their sum after the client amount is adjusted. For example, with 300
                ' project and 200 client available, a retainer of 600 and a client retainer used
                ' of 900, strTemp is 300. That is over 200, so it becomes 0 and the retainer
                ' becomes 500.
                If CType(strRetainer, Decimal) > (CType(strRetAvail, Decimal) + CType(strClientRetAvail, Decimal)) Then 'Bill>AvaProjRet+AvailClientRetainer
                    Dim strTemp As String
                    strTemp = CType(fp_GetClientRetainerUsed(strClientID), Double) - Convert.ToDouble(CType(strRetainer, Decimal))
                    If CType(strTemp, Decimal) > CType(strClientRetAvail, Decimal) Then
                        strTemp = "0"
                    End If
                    strClientRetAvail = CType(strClientRetAvail, Decimal) - CType(strTemp, Decimal)
                    strRetainer = CType(strRetAvail, Decimal) + CType(strClientRetAvail, Decimal)
                ElseIf CType(strRetainer, Decimal) > CType(strRetAvail, Decimal) Then 'Bill>AvaProjRet
                    ' Here the retainer fits within the combined total but not within the
                    ' project's own availability alone. The same client adjustment runs, and the
                    ' retainer is reduced only when the adjusted client amount cannot cover the
                    ' excess over the project availability.
                    Dim strTemp As String
                    strTemp = CType(fp_GetClientRetainerUsed(strClientID), Double) - Convert.ToDouble(CType(strRetainer, Decimal))
                    If CType(strTemp, Decimal) > CType(strClientRetAvail, Decimal) Then
                        strTemp = "0"
                    End If
                    strClientRetAvail = CType(strClientRetAvail, Decimal) - CType(strTemp, Decimal)
                    ' The adjusted client availability is used only within this method; no cell is
                    ' updated with it.
                    If CType(strClientRetAvail, Decimal) < (CType(strRetainer, Decimal) - CType(strRetAvail, Decimal)) Then
                        strRetainer = CType(strRetAvail, Decimal) + CType(strClientRetAvail, Decimal)
                    End If
                End If

                ' Amt Next Due is rebuilt from the final retainer. This branch does not
                ' recalculate retainage.
                strAmtBillable = (CType(strServiceAmt, Decimal) + CType(strServiceTaxAmt, Decimal) + _
                    CType(strExpAmt, Decimal) + CType(strExpTaxAmt, Decimal) + CType(strMainServiceTaxAmt, Decimal) + _
                    CType(strMainExpenseTaxAmt, Decimal))

                strAmtNextDue = CType(strAmtBillable, Decimal) - CType(strRetainer, Decimal) - CType(strDiscount, Decimal)

                CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = FormatCurrency(strAmtNextDue, 2)
                CType(gridBR.Rows(rowNumber).FindControl("txtRetainer"), TextBox).Text = FormatCurrency(strRetainer, 2)
                CType(gridBR.Rows(rowNumber).FindControl("txtDiscount"), TextBox).Text = FormatCurrency(strDiscount, 2)

            Case "PERCENTCOMPLETE" 'Percent Complete Col
                Dim strBillAmt As String
                Dim strPrevBillAmt As String

                ' A contract amount of zero or less, including non-numeric text defaulted to 0,
                ' leaves the row untouched.
                If CType(strContractAmount, Double) > 0 Then
                    ' For example, 40 percent of a 10,000 contract gives a bill amount of 4,000.
                    strBillAmt = (Convert.ToDouble(CType(strPercentComplete, Decimal) / 100)) * _
                        CType(strContractAmount, Double)

                    'Sum the fixed fees already invoiced for this project
                    Dim strSQL As String
                    strSQL = "SELECT "
                    strSQL &= " Sum(TransactionTable.fixedfee) AS SumfixedfeeAmountToDate"
                    strSQL &= " From TransactionTable "
                    ' Only transactions with an invoice number other than '0' are summed into the
                    ' fixed fees already invoiced for the project.
                    strSQL &= " WHERE (TransactionTable.TransactionInvNum <> '0') AND (TransactionTable.ProjectID= '" & Replace(strProjectID, "'", "''") & "');"

                    Dim strFinalBillAmtToDate As String
                    strFinalBillAmtToDate = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                    ' An empty result, such as when no invoiced rows exist, counts as 0.
                    If strFinalBillAmtToDate = "" Then strFinalBillAmtToDate = "0"


                    ' The amount still to bill starts as the percent-based bill amount. It is
                    ' reduced by service and expense amounts and taxes billed to date, and the
                    ' fixed fees already invoiced are added back. Continuing the example, 4,000
                    ' with 2,500 of service billed gives 1,500.
                    strPrevBillAmt = CType(strBillAmt, Decimal) - CType(strServiceAmtBilledtoDate, Decimal) - CType(strServiceTaxAmtBilledtoDate, Decimal) + CType(strFinalBillAmtToDate, Decimal)
                    strPrevBillAmt = CType(strPrevBillAmt, Decimal) - CType(strExpAmtBilledtoDate, Decimal) - CType(strExpTaxAmtBilledToDate, Decimal)
                    ' Extra amounts and their taxes are added, both the current ones and those
                    ' billed to date.
                    strPrevBillAmt = CType(strPrevBillAmt, Decimal) + CType(strExtraAmount, Decimal) + CType(strExtraAmountBilledToDate, Decimal) + CType(strExtraTaxAmount, Decimal) + CType(strExtraTaxAmtBilledToDate, Decimal)
                    strPrevBillAmt = CType(strPrevBillAmt, Decimal) + CType(strExtraExpAmount, Decimal) + CType(strExtraExpAmountBilledToDate, Decimal) + CType(strExtraExpTaxAmount, Decimal) + CType(strExtraExpTaxAmtBilledToDate, Decimal)
                    ' Service tax at the MST percent is applied only to the part that is not
                    ' expense or expense tax. Continuing the example with MST 10 and no expenses,
                    ' 1,500 becomes 1,650.
                    strPrevBillAmt = CType(strPrevBillAmt, Decimal) + ((CType(strPrevBillAmt, Decimal) - CType(strExpAmt, Decimal) - CType(strExpTaxAmt, Decimal)) * (CType(strMST, Decimal) / 100))
                    strPrevBillAmt = CType(strPrevBillAmt, Decimal) + CType(strMainExpenseTaxAmt, Decimal)

                    ' With a discount of 50 and a retainer of 100, the example ends at 1,500.
                    strPrevBillAmt = CType(strPrevBillAmt, Decimal) - CType(strDiscount, Decimal) - CType(strRetainer, Decimal)

                    'Set the Next Due Amount if Prev Bill is not negative
                    If CType(strPrevBillAmt, Decimal) >= 0 Then
                        ' A negative result leaves the existing Amt Next Due text unchanged. Only
                        ' this text box is written in this branch.
                        CType(gridBR.Rows(rowNumber).FindControl("txtAmtNextDue"), TextBox).Text = _
                            FormatCurrency(strPrevBillAmt, 2)
                    End If
                End If

            Case "AMTNEXTDUE" 'Amt Next Due Col
                'Calculate Service Amount, Expense Amount and Taxes
                strAmtBillable = CType(strAmtNextDue, Decimal) + CType(strRetainer, Decimal) + CType(strDiscount, Decimal)

                Dim strOutsideProductTotal As String
                Dim strTotalAmount As String
                Dim strServiceAddOn As String
                Dim strTotalOutsideProductAddOn As String
                Dim strPercentRemain As String
                Dim strServiceTotal As String
                Dim strServiceNet As String

                strOutsideProductTotal = CType(strExpAmt, Decimal) + CType(strExpTaxAmt, Decimal)
                ' Expense plus expense tax is marked up by MET percent. For example, 200 at MET 10
                ' gives 220, so the expense add-on is 20.
                strTotalAmount = CType(strOutsideProductTotal, Decimal) + (CType(strOutsideProductTotal, Decimal) * (CType(strMET, Decimal) / 100))
                strTotalOutsideProductAddOn = CType(strTotalAmount, Double) - CType(strOutsideProductTotal, Double)

                ' The ratio is taxed service over untaxed service, both excluding the fixed fee. A
                ' difference under 0.01, including a negative one, uses 1, which also prevents
                ' division by zero.
                If Convert.ToDouble(CType(strServiceAmt, Decimal) - CType(strFixedFeeAmt, Decimal)) < 0.01 Then
                    strPercentRemain = 1
                Else
                    strPercentRemain = (Convert.ToDouble(CType(strServiceAmt, Decimal) + _
                    CType(strServiceTaxAmt, Decimal) - CType(strFixedFeeAmt, Decimal)) / Convert.ToDouble(CType(strServiceAmt, Decimal) - CType(strFixedFeeAmt, Decimal)))
                End If

                ' Whatever is left after the marked-up expenses is service. For example, 2,000
                ' billable less 220 leaves 1,780.
                strServiceTotal = CType(strAmtBillable, Decimal) - CType(strTotalAmount, Decimal)
                ' Removing MST from the service total gives the net, rounded to two places by
                ' FormatNumber. For example, 1,780 at MST 10 gives 1,618.18.
                strServiceNet = FormatNumber(CType(strServiceTotal, Decimal) / (1 + (CType(strMST, Decimal) / 100)), 2)
                ' The service add-on is the rounding-consistent remainder, 161.82 in the example.
                ' Therefore net plus add-on equals the service total exactly.
                strServiceAddOn = CType(strServiceTotal, Decimal) - CType(strServiceNet, Decimal)

                ' The expense add-on goes to MainExpenseTaxAmt, and the service add-on goes to
                ' MainServiceTaxAmt.
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "MainExpenseTaxAmt")).Text = _
                    FormatCurrency(strTotalOutsideProductAddOn, 2)
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "MainServiceTaxAmt")).Text = _
                    FormatCurrency(strServiceAddOn, 2)

                ' The ratio is computed again from the same service, service tax and fixed fee
                ' values, which have not changed since the first computation.
                If Convert.ToDouble(CType(strServiceAmt, Decimal) - CType(strFixedFeeAmt, Decimal)) < 0.01 Then
                    strPercentRemain = 1
                Else
                    strPercentRemain = ((Convert.ToDouble(CType(strServiceAmt, Decimal)) + _
                    Convert.ToDouble(CType(strServiceTaxAmt, Decimal)) - Convert.ToDouble(CType(strFixedFeeAmt, Decimal))) / Convert.ToDouble(CType(strServiceAmt, Decimal) - CType(strFixedFeeAmt, Decimal)))
                End If

                ' The service net less the fixed fee is split by the ratio, and the fixed fee is
                ' added back only after the split, so the fixed fee carries no service tax. For
                ' example, a net of 1,155 with a fixed fee of 100 and ratio 1.055 gives service
                ' 1,000 and tax 55, and ServiceAmt becomes 1,100.
                strServiceAmt = (CType(strServiceNet, Decimal) - CType(strFixedFeeAmt, Decimal)) / CType(strPercentRemain, Decimal)
                strServiceTaxAmt = (CType(strServiceNet, Decimal) - CType(strFixedFeeAmt, Decimal) - CType(strServiceAmt, Decimal))

                strServiceAmt = CType(strServiceAmt, Decimal) + CType(strFixedFeeAmt, Decimal)

                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "ServiceAmt")).Text = FormatCurrency(strServiceAmt, 2)
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "ServiceTaxAmt")).Text = FormatCurrency(strServiceTaxAmt, 2)

                'Get the Retainage Percent Defined For The Project
                Dim strSQL As String
                Dim strRetPercent As String

                strSQL = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(strProjectID, "'", "''") & "'"
                strRetPercent = gf_ExecuteQueryScalar(strSQL, CType(Session("cnGlobal"), OleDbConnection))
                If strRetPercent = "" Then
                    strRetPercent = "0"
                End If

                ' Retainage uses the edited Amt Next Due, not the recomputed billable, with the
                ' same cap and zero floor as the Discount path.
                strRetainageAmt = ((CType(strAmtNextDue, Decimal) * CType(strRetPercent, Decimal)) / 100)
                If CType(strMaxRetainageAmt, Decimal) <> 0 Then
                    If CType(strRetainageAmt, Decimal) > (CType(strMaxRetainageAmt, Decimal) - CType(strRetainageTillDate, Decimal)) Then
                        strRetainageAmt = CType(strMaxRetainageAmt, Decimal) - CType(strRetainageTillDate, Decimal)
                    End If
                End If
                If CType(strRetainageAmt, Decimal) < 0 Then
                    strRetainageAmt = "0" & gs_decChar & "00"
                End If
                ' The cells written in this branch are read back by gp_GetCellText the next time
                ' this row is recalculated.
                gridBR.Rows(rowNumber).Cells(gp_GetCellIndex(gridBR, "RetainageAmt")).Text = FormatCurrency(strRetainageAmt, 2)

        End Select
    End Sub

#End Region



End Class
End Namespace
