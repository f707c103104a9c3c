' Builds rows for the billing review table from per-project values held in parallel arrays that
' share one index, and recalculates some of those values in place. fp_AddData can first query
' labour and expense totals for the project. It then copies every array value at that index into a
' new row of f_dtBillingReview and counts the row in fi_Rows. The fixed fee, retainage and main
' service tax routines rewrite fs_AmtNextDue and related entries, so their results reach a row
' only if they run before fp_AddData for that index. Retainage is computed from fs_AmtNextDue, so
' it includes a fixed fee only when it runs after fp_calculateFixedFee.
Imports System.Data.OleDb
Imports System.Web.UI

Namespace RenneLin
Partial Class BillingReviewPage
    Inherits System.Web.UI.Page


    Private Sub fp_AddData( _
    ByVal ai_Index As Int16, Optional ByVal pSkipRecalc As Boolean = False)

        ' Any error jumps to L_Exit, which resumes at the statement after the failing one. A
        ' failed query or column assignment leaves that value unset, and the row is still added.
        On Error GoTo L_Exit
        Dim l_Cmd As New OleDbCommand
        ' Commas become dots so the session's number format can serve as the FORMAT pattern in the
        ' non-SQL provider branch.
        Dim ls_NumberFormat As String = CStr(Session("NumberFormat")).Replace(",", ".")
        ' When pSkipRecalc is True, no queries run and both totals are stored as 0.
        If pSkipRecalc = False Then
            'total labor
            With l_Cmd
                .Connection = Session("CnGlobal")
                Select Case UCase(Session.Item("gs_DataProvider"))
                    Case "SQL"
                        ' Each time entry's WUD × hours × rate is cast to DECIMAL(14,4) and
                        ' rounded to 2 places before summing, so the total is the sum of rounded
                        ' line amounts.
                        .CommandText = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS DECIMAL(14,4))," & 2 & ")) FROM TimeEntry" & _
                            " WHERE" & _
                            " ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                    Case Else
                        .CommandText = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & ls_NumberFormat & "')) FROM TimeEntry" & _
                            " WHERE" & _
                            " ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                End Select

                ' SUM returns NULL when the project has no time entries, and that case stores 0.
                ' Otherwise the scalar is formatted to two decimals.
                If Not IsDBNull(.ExecuteScalar) Then
                    fs_TotalLabour(ai_Index) = FormatNumber(.ExecuteScalar, 2) & ""
                Else
                    fs_TotalLabour(ai_Index) = 0
                End If

                'total expense
                Select Case UCase(Session.Item("gs_DataProvider"))
                    Case "SQL"
                        ' Expense lines are cost × units, rounded to 2 places per line in the same
                        ' way as labour.
                        .CommandText = "SELECT SUM(ROUND(CAST(ELCost*ELUnits AS DECIMAL(14,4))," & 2 & ")) FROM ExpenseLog" & _
                            " WHERE" & _
                            " ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                    Case Else
                        .CommandText = "SELECT SUM(FORMAT(ELCost*ELUnits,'" & ls_NumberFormat & "')) FROM ExpenseLog" & _
                            " WHERE" & _
                            " ProjectID = '" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
                End Select

                If Not IsDBNull(.ExecuteScalar) Then
                    fs_TotalExpense(ai_Index) = FormatNumber(.ExecuteScalar, 2) & ""
                Else
                    fs_TotalExpense(ai_Index) = 0
                End If
            End With
        Else
            fs_TotalLabour(ai_Index) = 0
            fs_TotalExpense(ai_Index) = 0
        End If


        ' The new row reads the arrays at ai_Index, so values changed earlier by the recalculation
        ' routines are the ones stored.
        Dim l_rowNew As DataRow = f_dtBillingReview.NewRow
        l_rowNew("ProjectID") = fs_ProjID(ai_Index)
        ' Appends the project ID in double quotes with a trailing comma to a session string that
        ' grows across calls.
        Session("BR_TEDProjectID") += "" & Chr(34) & fs_ProjID(ai_Index) & Chr(34) & "" & ","
        l_rowNew("Description") = fs_Description(ai_Index)
        l_rowNew("ContractType") = fs_ConType(ai_Index)
        l_rowNew("ContractAmount") = ContractAmounts(ai_Index)
        l_rowNew("ProjectPONum") = fs_PONum(ai_Index)
        l_rowNew("DueDate") = fs_DueDate(ai_Index)
        ' An empty available client retainage is replaced by 0 in the array as well as in the row.
        If fs_ClientRetAvail(ai_Index) = "" Then fs_ClientRetAvail(ai_Index) = 0
        l_rowNew("ClientRetAvail") = fs_ClientRetAvail(ai_Index)
        l_rowNew("AmtBilled") = fs_AmtBilled(ai_Index)
        l_rowNew("AmtPaid") = fs_AmtPaid(ai_Index)
        l_rowNew("AmtOwed") = fs_AmtOwed(ai_Index)
        l_rowNew("Hrs") = _hours(ai_Index)
        l_rowNew("AmtBillable") = fs_AmtBillable(ai_Index)
        l_rowNew("Exp") = fs_Exp(ai_Index)
        l_rowNew("Discount") = fs_Discount(ai_Index)
        l_rowNew("Retainer") = fs_Retainer(ai_Index)
        l_rowNew("RetainageAmt") = fs_RetainageAmt(ai_Index)
        l_rowNew("RetainageTillDate") = fs_retainageTillDate(ai_Index)
        l_rowNew("MaxRetainageAmt") = fs_MaxRetainageAmt(ai_Index)
        l_rowNew("FixedFeeAmt") = fs_fixedFee(ai_Index)
        ' Rounds the amount due to two places by formatting it as currency and parsing it back, so
        ' 12.3456 is stored as "12.35".
        l_rowNew("AmtNextDue") = CStr(Double.Parse(FormatCurrency(fs_AmtNextDue(ai_Index), 2), Globalization.NumberStyles.Currency))
        ' The boolean columns below are assigned only when the Bill value is non-empty, otherwise
        ' they keep the column's default.
        If fs_Bill(ai_Index) <> "" Then
            l_rowNew("Bill") = CType(fs_Bill(ai_Index), Boolean)
        End If
        If fs_Bill(ai_Index) <> "" Then
            l_rowNew("Joint") = CType(fs_Joint(ai_Index), Boolean)
        End If
        l_rowNew("ClientID") = fs_ClientID(ai_Index)
        l_rowNew("ProjMgr") = fs_ProjMgr(ai_Index)
        l_rowNew("Row") = fs_Row(ai_Index)
        If fs_Bill(ai_Index) <> "" Then
            l_rowNew("BillSched") = CType(fs_BillSched(ai_Index), Boolean)
        End If
        l_rowNew("BSDCounter") = fs_BSDCounter(ai_Index)


        ' Checks whether the project memo should appear on the invoice. Any result other than "0"
        ' counts as yes.
        Dim ls_memo2 As String = "SELECT UseProjectMemoOnInv From Project Where ProjectID='" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
        ls_memo2 = gf_ExecuteQueryScalar(ls_memo2, Session("cnGlobal"))


        If ls_memo2 <> "0" Then
            ls_memo2 = "SELECT ProjectMemo From Project Where ProjectID='" & Replace(fs_ProjID(ai_Index), "'", "''") & "'"
            ls_memo2 = gf_ExecuteQueryScalar(ls_memo2, Session("cnGlobal"))
            ' A non-empty project memo replaces Memo2 and clears Memo in the arrays themselves, so
            ' later readers of those arrays see the change.
            If ls_memo2 <> "" Then
                fs_Memo2(ai_Index) = ls_memo2
                fs_Memo(ai_Index) = ""
            End If
        End If
        l_rowNew("Memo") = fs_Memo(ai_Index)
        l_rowNew("Memo2") = fs_Memo2(ai_Index)


        l_rowNew("RetPaid") = fs_RetPaid(ai_Index)
        l_rowNew("RetApply") = fs_RetApply(ai_Index)
        l_rowNew("RetAvail") = fs_RetAvail(ai_Index)
        l_rowNew("ExtraAmount") = fs_ExtraAmount(ai_Index)
        l_rowNew("ExtraAmountBilledToDate") = fs_ExtraAmountBilledToDate(ai_Index)
        l_rowNew("ExtraTaxAmtBilledToDate") = fs_ExtraTaxAmtBilledToDate(ai_Index)
        l_rowNew("ExtraExpAmountBilledToDate") = fs_ExtraExpAmountBilledToDate(ai_Index)
        l_rowNew("ExtraExpTaxAmtBilledToDate") = fs_ExtraExpTaxAmtBilledToDate(ai_Index)
        l_rowNew("ServiceAmt") = fs_ServiceAmt(ai_Index)
        l_rowNew("ExpAmt") = fs_ExpAmt(ai_Index)
        l_rowNew("ServiceTaxAmt") = fs_ServiceTaxAmt(ai_Index)
        l_rowNew("ExpTaxAmt") = fs_ExpTaxAmt(ai_Index)
        If fs_Bill(ai_Index) <> "" Then
            l_rowNew("ProjJointFlag") = fs_ProjJointFlag(ai_Index)
        End If
        l_rowNew("InvDate") = fs_InvDate(ai_Index)
        l_rowNew("CliConID") = _clientContractIds(ai_Index)
        l_rowNew("MainServiceTaxAmt") = fs_MainServiceTaxAmt(ai_Index)
        l_rowNew("MainExpenseTaxAmt") = fs_MainExpenseTaxAmt(ai_Index)
        l_rowNew("MST") = fs_MainServiceTax(ai_Index)
        l_rowNew("MET") = fs_MainExpenseTax(ai_Index)
        l_rowNew("PercentComplete") = fs_PercentComplete(ai_Index)
        l_rowNew("TotalLabour") = fs_TotalLabour(ai_Index)
        l_rowNew("TotalExpense") = fs_TotalExpense(ai_Index)
        l_rowNew("ServiceAmtBilledtoDate") = fs_ServiceAmtBilledtoDate(ai_Index)
        l_rowNew("ServiceTaxAmtBilledtoDate") = fs_ServiceTaxAmtBilledtoDate(ai_Index)
        l_rowNew("MSTBilledToDate") = fs_MSTBilledToDate(ai_Index)
        l_rowNew("METBilledToDate") = fs_METBilledToDate(ai_Index)
        l_rowNew("ExpTaxAmtBilledToDate") = fs_ExpTaxAmtBilledToDate(ai_Index)
        l_rowNew("ExpAmtBilledtoDate") = fs_ExpAmtBilledtoDate(ai_Index)
        ' The WUD column is filled from ServiceRatios, the same factor the labour query multiplies
        ' by.
        l_rowNew("WUD") = ServiceRatios(ai_Index)
        l_rowNew("ExtraTaxAmount") = fs_ExtraTaxAmount(ai_Index)
        l_rowNew("ExtraExpAmount") = fs_ExtraExpAmount(ai_Index)
        l_rowNew("ExtraExpTaxAmount") = fs_ExtraExpTaxAmount(ai_Index)
        f_dtBillingReview.Rows.Add(l_rowNew)
        ' fi_Rows counts the rows added through this routine.
        fi_Rows += 1
        l_rowNew = Nothing
        Exit Sub

L_Exit:
        Resume Next
        l_rowNew = Nothing

    End Sub

    ''' <summary>
    ''' Recomputes main service tax from the project's current rate, rounded to cents, and puts it
    ''' in place of the old one in AmtNextDue.
    ''' </summary>
    Friend Sub fp_CalculateFinalMST(ByVal i As Integer)


        Dim ls_strMST As String = "Select MainServiceTax from Project where ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
        ls_strMST = gf_ExecuteQueryScalar(ls_strMST, Session("CnGlobal")) & ""

        ' A project with no tax rate gives an empty string, which becomes 0.
        If ls_strMST = "" Then ls_strMST = "0"

        'get the taxes to recalculate
        Dim dblFinalMST As Double
        ' Unless service line taxes are excluded, the rate also applies to the service tax. With
        ' service 1000, service tax 50 and rate 8, this gives 84, or 80 when they are excluded.
        If fs_ExcludeServiceLineTaxes(i) = "0" Then
            dblFinalMST = (CType(fs_ServiceAmt(i), Double) + CType(fs_ServiceTaxAmt(i), Double)) * CType(ls_strMST, Decimal) / 100
        Else
            dblFinalMST = CType(fs_ServiceAmt(i), Double) * CType(ls_strMST, Decimal) / 100
        End If
        ' Rounds to cents by formatting as currency and parsing the text back.
        dblFinalMST = Double.Parse(FormatCurrency(dblFinalMST, 2), Globalization.NumberStyles.Currency)

        ' Swaps the old tax for the new one in the amount due. With due 1000, old tax 70 and new
        ' tax 84, due becomes 1014. A conversion failure leaves both values unchanged.
        Try
            fs_AmtNextDue(i) = CType(fs_AmtNextDue(i), Double) - CType(fs_MainServiceTaxAmt(i), Double) + dblFinalMST
            fs_MainServiceTaxAmt(i) = dblFinalMST
        Catch ex As Exception
        End Try

    End Sub


    Friend Sub fp_calculateFixedFee(ByVal i As Integer)


        Dim ls_SQL As String = ""
        ' The fixed fee currently included in the service and due amounts. It is subtracted below,
        ' so recalculating never charges a fee on the fee itself.
        Dim ldbl_fixedFeeNow As Double = CDbl(fs_fixedFee(i))

        ' Cost + Fixed Fee charges the project fee in proportion to the billed base against the
        ' contract amount. With base 1050, fee 200 and contract 2000, this gives 105.
        If fs_ConType(i) = "Cost + Fixed Fee" Then
            If fs_ExpensesPartOfContract(i) = "1" Then
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) + CDbl(fs_ExpAmt(i)) + CDbl(fs_ExpTaxAmt(i)) - ldbl_fixedFeeNow) * CDbl(fs_ProjectFixedFee(i))) / CDbl(ContractAmounts(i))
            Else
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) - ldbl_fixedFeeNow) * CDbl(fs_ProjectFixedFee(i))) / CDbl(ContractAmounts(i))
            End If

            ' Caps the fee at the unbilled part of the project fee. With fee 200 and 150 already
            ' billed, 105 drops to 50. Negative results become zero, written with the locale's
            ' decimal character.
            If CDbl(fs_fixedFee(i)) > (CDbl(fs_ProjectFixedFee(i)) - CDbl(fs_fixedFeeToDate(i))) Then
                fs_fixedFee(i) = (CDbl(fs_ProjectFixedFee(i)) - CDbl(fs_fixedFeeToDate(i)))
            End If
            If CDbl(fs_fixedFee(i)) < 0 Then fs_fixedFee(i) = "0" & gs_decChar & "00"

            ' Only the difference from the previous fee is added, so the due and service amounts
            ' stay consistent when this runs more than once.
            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) + CDbl(fs_fixedFee(i)) - ldbl_fixedFeeNow
            fs_ServiceAmt(i) = CDbl(fs_ServiceAmt(i)) + CDbl(fs_fixedFee(i)) - ldbl_fixedFeeNow 'to recalc total amount
        ElseIf fs_ConType(i) = "Cost + Percentage" Then
            ls_SQL = "SELECT FixedFeePercentage FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
            Dim ls_percentageFF As String = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))

            If fs_ExpensesPartOfContract(i) = "1" Then
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) + CDbl(fs_ExpAmt(i)) + CDbl(fs_ExpTaxAmt(i)) - ldbl_fixedFeeNow) * CDbl(ls_percentageFF)) / 100
            Else
                fs_fixedFee(i) = ((CDbl(fs_ServiceAmt(i)) + CDbl(fs_ServiceTaxAmt(i)) - ldbl_fixedFeeNow) * CDbl(ls_percentageFF)) / 100
            End If

            fs_AmtNextDue(i) = CDbl(fs_AmtNextDue(i)) + CDbl(fs_fixedFee(i)) - ldbl_fixedFeeNow
            fs_ServiceAmt(i) = CDbl(fs_ServiceAmt(i)) + CDbl(fs_fixedFee(i)) - ldbl_fixedFeeNow  'to recalc total amount
        End If

    End Sub
    Friend Sub fp_calculateRetainage(ByVal i As Integer)


        Dim ls_retCalc As String = ""
        ls_retCalc = "SELECT RetainagePercent FROM Project WHERE ProjectID = '" & Replace(fs_ProjID(i), "'", "''") & "'"
        Dim ls_productRet As String = gf_ExecuteQueryScalar(ls_retCalc, Session("cnGlobal"))

        ' Retainage is the project's percentage of the current amount due. With 1000 due and 5
        ' percent, this gives 50.
        fs_RetainageAmt(i) = CDbl(fs_AmtNextDue(i)) * CDbl(ls_productRet) / 100


        ' A maximum of 0 means no cap. Otherwise the result is limited to what remains: with a
        ' maximum of 500 and 480 retained so far, 50 becomes 20.
        If CDbl(fs_MaxRetainageAmt(i)) <> 0 Then
            If CDbl(fs_RetainageAmt(i)) > (CDbl(fs_MaxRetainageAmt(i)) - CDbl(fs_retainageTillDate(i))) Then
                fs_RetainageAmt(i) = (CDbl(fs_MaxRetainageAmt(i)) - CDbl(fs_retainageTillDate(i)))
            End If

        End If


        ' A negative result, for example when retainage to date already exceeds the maximum, is
        ' clamped to zero.
        If CDbl(fs_RetainageAmt(i)) < 0 Then fs_RetainageAmt(i) = "0" & gs_decChar & "00"

    End Sub

    '-----------------------------------------------------------
    ' PROCESS:      subApplyTaxCeiling
    '
    ' DESCRIPTION:  Apply current tax ceiling if any.
    '-----------------------------------------------------------
    Private Sub subApplyTaxCeiling(ByRef strMST As String, ByRef strMET As String, ByRef strBillAmt As String)
        ' A ceiling of 0 or below means none. Above the ceiling, the excess comes off the bill
        ' amount: with tax 120, ceiling 100 and bill 1000, the bill becomes 980 and the tax
        ' becomes 100.
        If decMSTCeil > 0 Then
            If Convert.ToDecimal(strMST) > decMSTCeil Then
                strBillAmt = ((Convert.ToDecimal(strBillAmt) - Convert.ToDecimal(strMST)) + decMSTCeil).ToString()
                strMST = decMSTCeil.ToString()
            End If
        End If

        ' The expense tax ceiling is applied the same way, to the bill amount already reduced by
        ' the service tax step.
        If decMETCeil > 0 Then
            If Convert.ToDecimal(strMET) > decMETCeil Then
                strBillAmt = ((Convert.ToDecimal(strBillAmt) - Convert.ToDecimal(strMET)) + decMETCeil).ToString()
                strMET = decMETCeil.ToString()
            End If
        End If
    End Sub


End Class
End Namespace
