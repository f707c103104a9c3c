' Builds the manual-invoice line grid and works out the invoice totals shown on the page. The grid
' routine reads the line table from session and pads it to five rows, clearing the matching slots
' of the per-line arrays. It then binds a sorted view of the table to grdManualInv. The totals
' routine walks those same arrays and splits line amounts and line taxes into service and expense
' buckets. From these it derives the fixed fee, the main service and expense taxes, the retainer,
' the retainage and the balance due, writing each into the page controls. Later steps read earlier
' results back from those controls, so the order of the steps is part of the calculation.
#Region "Namespaces"
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.HttpContext
Imports System.Globalization
#End Region
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
#Region "Declarations" '**** KEEP ALL DECLARATIONS HERE ****
#End Region

#Region "Grid Procedures"


    ''' <summary>
    ''' Grid rows and array slots are linked by ArrayNum, so a padded row at position n has its
    ''' array entries at index n reset here. Any exception is caught and discarded, so a failure
    ''' shows no error to the user.
    ''' </summary>
    Public Sub fp_PopulateManualInvoiceGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        '************************************************************
        'Purpose:   Loop thru the array and populate the grid.
        'Inputs:    PageNumber - The current page index.
        'Returns:   Nothing
        '************************************************************
        Try
            'Set the current page in the grid
            If PageNumber = 0 Then
                grdManualInv.CurrentPageIndex = 0
            Else
                grdManualInv.CurrentPageIndex = PageNumber
            End If

            ' The line table must already be in session under MInvmyTable. If it is missing, the
            ' Rows access fails and the Catch below skips the bind.
            myTable = Session("MInvmyTable")

            ' Pads the table to at least five rows. With 2 existing rows the loop runs for 2, 3
            ' and 4, adding three blank non-expense rows whose ArrayNum equals their array index.
            ' With 5 or more rows nothing is added.
            If myTable.Rows.Count < 5 Then
                Dim myCounter As Integer
                Dim myRow As DataRow
                For myCounter = myTable.Rows.Count To 4
                    myRow = myTable.NewRow()
                    myRow("ExpFlag") = False
                    myRow("ArrayNum") = myCounter
                    myTable.Rows.Add(myRow)
                    fp_AddListEntry()
                    ' Resets array slot myCounter to blank text, zero and no expense flag, so the
                    ' new row starts with no amount, tax or percent complete.
                    fs_MIDescription(myCounter) = ""
                    InvoiceAmounts(myCounter) = ""
                    fs_PercentComplete(myCounter) = ""
                    InvoiceTaxRates(myCounter) = 0
                    InvoiceTaxAmounts(myCounter) = 0
                    InvoiceTotals(myCounter) = 0
                    fd_MIPercentCompleteToTal(myCounter) = 0
                    fb_ExpFlag(myCounter) = False
                    fs_ItemID(myCounter) = ""
                    fs_ItemType(myCounter) = ""
                Next
            End If

            'Check for paging
            grdManualInv.PageSize = ddRows.SelectedValue

            'Bind data to the grid.
            'Bind data to the grid.
            Dim sourceView As DataView = myTable.DefaultView()

            ' With a sort field set, the direction alternates on every bind because bToggle flips
            ' each time. Starting from False, the first bind sorts ASC and the next DESC. An empty
            ' sortField leaves the view in row order.
            If sortField <> "" Then
                If bToggle Then
                    sourceView.Sort = sortField & " DESC "
                Else
                    sourceView.Sort = sortField & " ASC "
                End If
                bToggle = Not bToggle
            End If

            grdManualInv.DataSource = sourceView

            grdManualInv.DataBind()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Totals come from the per-line arrays, not from the grid, so the arrays must be current
    ''' before this is called. Results go into the page controls, and any exception stops the
    ''' remaining steps and raises a browser alert instead.
    ''' </summary>
    Private Sub fp_CalcArrayTotsLoop()
        'Purpose:   Loop thru the arrays and calculate the invoice totals.
        '************************************************************
        Try
            Dim myArrayPercentCompleteToTal As String = "0"
            ' The amount total is kept as text and re-parsed on each pass, so a non-numeric line
            ' amount throws and ends in the alert.
            Dim myArrayAmtTotal As String = "0"
            Dim myTaxTotal As Double = 0
            Dim mySubtotalTotal As Double = 0
            Dim i As Int16
            ' Service and expense buckets start at zero. Each counted line adds its
            ' percent-complete amount and its tax to exactly one of them, chosen by fb_ExpFlag.
            Dim ExpAmt, ExpTaxAmt, ServAmt, ServTaxAmt As Double


            ' The loop bound comes from fs_MIDescription, so every other array read here needs at
            ' least as many entries. Lines whose InvoiceAmounts entry is blank are skipped
            ' entirely, taxes included.
            For i = 0 To fs_MIDescription.Count - 1
                If CStr(InvoiceAmounts(i)) <> "" Then
                    '  ***  Get the Main Tot and Percent Total  ****
                    myArrayAmtTotal = CStr(CDbl(myArrayAmtTotal) + CDbl(InvoiceAmounts(i)))
                    myArrayPercentCompleteToTal = CDbl(myArrayPercentCompleteToTal) + fd_MIPercentCompleteToTal(i)
                    myTaxTotal += InvoiceTaxAmounts(i)
                    mySubtotalTotal += InvoiceTotals(i)
                    If fb_ExpFlag(i) = True Then
                        'Expense tax changes
                        ExpAmt += fd_MIPercentCompleteToTal(i)
                        ExpTaxAmt += InvoiceTaxAmounts(i)
                    Else
                        ServAmt += fd_MIPercentCompleteToTal(i)
                        ServTaxAmt += InvoiceTaxAmounts(i)
                    End If
                End If
            Next

            ' Each counted line's tax went into either ServTaxAmt or ExpTaxAmt, so this strips all
            ' line tax from the summed line totals. It is added back further down once the tax
            ' buckets are final.
            mySubtotalTotal = mySubtotalTotal - ServTaxAmt - ExpTaxAmt
            'End Expense tax changes

            If fb_IsoldInv = False Then
                'For updating the TransactionTable for FixedFee
                fd_fixedfeeamount = 0
                ' The fixed fee is a percentage of the service amount plus its tax, and also of
                ' the expense amount plus tax when expenses are part of the contract. Example:
                ' service 1,000, service tax 100 and 10 percent give 110.
                If fb_isfixedfee = True Then
                    If fb_Expensepartofcontract = True Then
                        fd_fixedfeeamount = (ServAmt + ServTaxAmt + ExpAmt + ExpTaxAmt) * fd_fixedfeepercent / 100
                    Else
                        fd_fixedfeeamount = (ServAmt + ServTaxAmt) * fd_fixedfeepercent / 100
                    End If
                    'Used to take a check of the max fixedfee
                    If fd_Maxfixedfee <> 0 Then
                        ' A nonzero maximum caps the fee at what remains under it: a maximum of
                        ' 500 with 450 already billed turns 110 into 50. A zero maximum means no
                        ' cap.
                        If fd_fixedfeeamount > (fd_Maxfixedfee - fd_fixedfeeTillDate) Then
                            fd_fixedfeeamount = fd_Maxfixedfee - fd_fixedfeeTillDate
                        End If
                    End If
                    ' The fee is folded into the service amount, so the main service tax below is
                    ' computed on it as well.
                    ServAmt = ServAmt + fd_fixedfeeamount
                    txtFixedFee.Text = CStr(fd_fixedfeeamount)
                ElseIf fb_isfixedfee = False Then
                End If

                '*** MST Tax ****
                Dim cnGlobal As OleDbConnection
                Dim strSetting As String
                cnGlobal = Session.Item("cnGlobal")

                strSetting = "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT"
                Dim ApplyDiscounttoTax As Object

                ' The setting is compared with -1 below, the value of VB True, to decide whether
                ' the discount reduces the taxable amounts. A blank setting is treated as 0,
                ' meaning no.
                ApplyDiscounttoTax = gf_GetSettings(cnGlobal, strSetting, "0", False, "")

                If ApplyDiscounttoTax = "" Then
                    ApplyDiscounttoTax = 0
                End If

                ' A blank discount becomes 0 before it is compared and subtracted in the tax
                ' formulas.
                If mskDisc.Text.Trim = "" Then mskDisc.Text = 0
                ' Outside edit mode, the project's main tax rates are reloaded and both main taxes
                ' are recomputed. A blank rate result keeps the previous MST or MET. In edit mode
                ' the existing txtMST and txtMET values stay and are only capped below.
                If ViewState("EditModeMI") <> True Then
                    Dim strRate As String
                    strRate = "SELECT MainServiceTax FROM Project WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                    strRate = gf_ExecuteQueryScalar(strRate, Session("cnGlobal"))
                    If strRate <> "" Then
                        MST = CDec(strRate)
                    End If
                    strRate = "SELECT MainExpenseTax FROM Project WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                    strRate = gf_ExecuteQueryScalar(strRate, Session("cnGlobal"))
                    If strRate <> "" Then
                        MET = CDec(strRate)
                    End If
                    ' When service line taxes are excluded the base is ServAmt alone; otherwise it
                    ' is ServAmt plus its line tax. With the discount applied it is subtracted
                    ' first, and a discount at or above the base gives zero tax. Example: base
                    ' 1,000, discount 200 and rate 5 give 40.
                    If fb_ExcludeServiceLineTaxes = True Then
                        If ApplyDiscounttoTax = -1 Then
                            If ServAmt > mskDisc.Text Then
                                txtMST.Text = ((ServAmt - mskDisc.Text) * MST) / 100
                            Else
                                txtMST.Text = 0
                            End If
                        Else
                            txtMST.Text = (ServAmt * MST) / 100
                        End If


                    Else
                        If ApplyDiscounttoTax = -1 Then
                            If ServAmt + ServTaxAmt > mskDisc.Text Then
                                txtMST.Text = ((ServAmt + ServTaxAmt - mskDisc.Text) * MST) / 100
                            Else
                                txtMST.Text = 0
                            End If
                        Else
                            txtMST.Text = ((ServAmt + ServTaxAmt) * MST) / 100
                        End If
                    End If
                    ' For the expense tax, the discount is consumed first by the service base.
                    ' Only when it exceeds that base does the remainder reduce the expense base.
                    ' Example: service 100, expense 200, discount 150 and rate 10 give (100 + 200
                    ' - 150) * 10 / 100 = 15.
                    If fb_ExcludeExpenseLineTaxes = True Then
                        If ApplyDiscounttoTax = -1 Then
                            If ServAmt > mskDisc.Text Then
                                txtMET.Text = (ExpAmt * MET) / 100
                            Else
                                txtMET.Text = ((ServAmt + ExpAmt - mskDisc.Text) * MET) / 100
                            End If
                        Else
                            txtMET.Text = (ExpAmt * MET) / 100
                        End If
                    Else
                        If ApplyDiscounttoTax = -1 Then
                            If ServAmt + ServTaxAmt > mskDisc.Text Then
                                txtMET.Text = ((ExpAmt + ExpTaxAmt) * MET) / 100
                            Else
                                txtMET.Text = ((ServAmt + ServTaxAmt + ExpAmt + ExpTaxAmt - mskDisc.Text) * MET) / 100
                            End If
                        Else
                            txtMET.Text = ((ExpAmt + ExpTaxAmt) * MET) / 100
                        End If


                    End If
                End If
                ' Nonzero MSTCEILING and METCEILING settings cap the main taxes, whether or not
                ' they were recomputed above; a blank or zero setting means no cap. If this step
                ' fails, both line-tax buckets are zeroed, so the subtotal and tax total below
                ' leave out line taxes.
                Try
                    cnGlobal = Session.Item("cnGlobal")

                    strSetting = "MSTCEILING"
                    Dim strMaxServiceTax As Object = gf_GetSettings(cnGlobal, strSetting, "0", False, "")

                    If strMaxServiceTax = "" Then
                        strMaxServiceTax = 0
                    End If

                    If strMaxServiceTax <> 0 Then
                        If Val(txtMST.Text) > strMaxServiceTax Then
                            txtMST.Text = strMaxServiceTax
                        End If
                    End If

                    cnGlobal = Session.Item("cnGlobal")

                    strSetting = "METCEILING"
                    Dim strMaxExpenseTax As Object = gf_GetSettings(cnGlobal, strSetting, "0", False, "")

                    If strMaxExpenseTax = "" Then
                        strMaxExpenseTax = 0
                    End If

                    If strMaxExpenseTax <> 0 Then
                        If Val(txtMET.Text) > strMaxExpenseTax Then
                            txtMET.Text = strMaxExpenseTax
                        End If
                    End If
                Catch
                    ServTaxAmt = 0
                    ExpTaxAmt = 0
                End Try
                'End Expense tax changes
            End If
            ' Line taxes are restored here, so the subtotal ends up as the sum of the counted line
            ' totals unless the ceiling step failed.
            myTaxTotal = ServTaxAmt + ExpTaxAmt
            mySubtotalTotal = mySubtotalTotal + myTaxTotal
            txtServiceAmt.Text = FormatCurrency(CStr(CDec(ServAmt)), -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            txtServiceTaxAmt.Text = FormatCurrency(CStr(CDec(ServTaxAmt)), -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            txtExpAmt.Text = FormatCurrency(CStr(CDec(ExpAmt)), -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            txtExpTaxAmt.Text = FormatCurrency(CStr(CDec(ExpTaxAmt)), -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            ' This label shows the percent-complete total, while mySubtotalTotal carries the line
            ' totals into the invoice total.
            lblsubtotal.Text = FormatCurrency(CDbl(myArrayPercentCompleteToTal), -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            lblTaxTot.Text = FormatCurrency(myTaxTotal, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            ' Blank fields are set to 0 before the CDbl calls below, because CDbl on an empty
            ' string throws and the outer Catch would skip the rest.
            If mskMisc.Text.Trim() = "" Then mskMisc.Text = 0
            mskMisc.Text = FormatCurrency(mskMisc.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If mskDisc.Text.Trim = "" Then mskDisc.Text = 0
            mskDisc.Text = FormatCurrency(mskDisc.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If mskRetainer.Text.Trim = "" Then mskRetainer.Text = 0
            mskRetainer.Text = FormatCurrency(mskRetainer.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If txtRetainage.Text.Trim = "" Then txtRetainage.Text = 0
            txtRetainage.Text = FormatCurrency(txtRetainage.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If mskPaidToday.Text.Trim = "" Then mskPaidToday.Text = 0
            mskPaidToday.Text = FormatCurrency(mskPaidToday.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If txtClientRetainer.Text.Trim = "" Then txtClientRetainer.Text = 0
            txtClientRetainer.Text = FormatCurrency(txtClientRetainer.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If txtRetAva.Text.Trim = "" Then txtRetAva.Text = 0
            txtRetAva.Text = FormatCurrency(txtRetAva.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)

            If mskMisc.Text.Trim = "" Then mskMisc.Text = 0
            mskMisc.Text = FormatCurrency(mskMisc.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If mskDisc.Text.Trim = "" Then mskDisc.Text = 0
            mskDisc.Text = FormatCurrency(mskDisc.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            ' The fixed-fee box can be blank when no fixed fee applies or when the old-invoice
            ' branch skipped it. Setting it to zero keeps the CDbl calls below from throwing.
            If txtFixedFee.Text.Trim = "" Then txtFixedFee.Text = 0

            'Auto Calculate Retainer & Client Retainer
            Dim cnGlobal1 As OleDbConnection
            cnGlobal1 = Me.Session.Item("cnGlobal")
            Dim FRMBILLREV_AUTOAPPLYRETAINER1 As Object
            Dim strAutoApply1 As String
            strAutoApply1 = "FRMBILLREV_AUTOAPPLYRETAINER"
            FRMBILLREV_AUTOAPPLYRETAINER1 = gf_GetSettings(cnGlobal1, strAutoApply1, "0", False, "")
            ' When this setting is on and a project is chosen, the retainer is sized
            ' automatically. Its previous text is kept in fs_GotFocusAmt before it is overwritten.
            If FRMBILLREV_AUTOAPPLYRETAINER1 = True And txtProjectID.Text.Trim() <> "" Then
                fs_GotFocusAmt = mskRetainer.Text()
                ' If client retainer plus available retainer covers the invoice amount (subtotal +
                ' misc + both main taxes + fixed fee - discount), the retainer is set to that
                ' amount, which brings the total to zero. Otherwise, outside edit mode, all
                ' available retainer is applied; for example, 300 available against 1,000 sets the
                ' retainer to 300.
                If CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text) >= mySubtotalTotal + CDbl(mskMisc.Text) + CDbl(txtMST.Text) + CDbl(txtMET.Text) + CDbl(txtFixedFee.Text) - CDbl(mskDisc.Text) Then
                    mskRetainer.Text = FormatCurrency(mySubtotalTotal + CDbl(mskMisc.Text) + CDbl(txtMST.Text) + CDbl(txtMET.Text) + CDbl(txtFixedFee.Text) - CDbl(mskDisc.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                Else
                    If ViewState("EditModeMI") <> True Then
                        mskRetainer.Text = FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                    End If
                End If
            End If

            ' The total is rounded to Session No_Decimals digits and reads the retainer back from
            ' mskRetainer, so it reflects the auto-apply step just above.
            lblTotal.Text = FormatCurrency(mySubtotalTotal + CDbl(mskMisc.Text) - CDbl(mskDisc.Text) - CDbl(mskRetainer.Text) + CDbl(txtFixedFee.Text) + CDbl(txtMET.Text) + CDbl(txtMST.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            txtMST.Text = FormatCurrency(CDbl(txtMST.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            txtMET.Text = FormatCurrency(CDbl(txtMET.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            txtFixedFee.Text = FormatCurrency(CDbl(txtFixedFee.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If ViewState("EditModeMI") <> True Then
                ' fp_RecalcAmountDue runs here with the new total, and again below after the
                ' retainage has been recomputed.
                fp_RecalcAmountDue("None")

            End If
            'End of Auto Calculate Retainer & Client Retainer
            If txtProjectID.Text.Trim() <> "" Then

                Dim myRows As DataRow()
                ' Retainage uses the project's percent and maximum from the session project table,
                ' plus the retainage already recorded in TransactionTable for that project. With
                ' no matching project row, txtRetainage keeps its current value.
                myRows = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "'")
                If myRows.Length > 0 Then
                    Dim strTotalretainer As String
                    strTotalretainer = gf_ExecuteQueryScalar("SELECT Sum(TransactionTable.RetainageAmount) FROM TransactionTable WHERE ProjectID='" & txtProjectID.Text.Trim().Replace("'", "''") & "'", Session("cnGlobal"))
                    Dim strRetainPer As String
                    Dim strMaxRetainer As String
                    strRetainPer = myRows(0)("RetainagePercent")
                    strMaxRetainer = myRows(0)("MaxRetainageAmt")
                    If strMaxRetainer.Trim = "" Then strMaxRetainer = "0"
                    If strTotalretainer.Trim = "" Then
                        strTotalretainer = "0"
                    End If
                    If strRetainPer.Trim() = "" Then
                        strRetainPer = "0"
                    End If

                    ' Retainage is a percent of the formatted invoice total: 10 percent of 5,000
                    ' is 500.
                    Dim decRetainageCalc As Decimal = Decimal.Parse(CStr(CDbl(Decimal.Parse(strRetainPer, NumberStyles.Currency) / 100) * CDbl(lblTotal.Text)), NumberStyles.Currency)
                    Dim decRetainage As Decimal
                    ' A zero maximum means no cap. A calculated amount at or below the maximum is
                    ' used as it is; otherwise the result is the maximum minus the retainage
                    ' already recorded, e.g. a maximum of 300 with 200 recorded gives 100.
                    If Decimal.Parse(strMaxRetainer, NumberStyles.Currency) = 0 Then
                        decRetainage = decRetainageCalc
                    Else
                        If decRetainageCalc <= Decimal.Parse(strMaxRetainer, NumberStyles.Currency) Then
                            decRetainage = decRetainageCalc
                        Else
                            decRetainage = CDec(strMaxRetainer) - CDec(strTotalretainer)

                        End If
                    End If

                    txtRetainage.Text = CStr(Decimal.Parse(CStr(decRetainage), NumberStyles.Currency))
                End If
            End If
            If txtRetainage.Text.Trim = "" Then txtRetainage.Text = 0
            txtRetainage.Text = FormatCurrency(txtRetainage.Text, -1, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
            If ViewState("EditModeMI") <> True Then
                fp_RecalcAmountDue("None")
            End If
            ' The balance due is the total less today's payment and the retainage, both read back
            ' from their formatted boxes.
            lblBalDue.Text = FormatCurrency(CDbl(lblTotal.Text) - CDbl(mskPaidToday.Text) - CDbl(txtRetainage.Text), Session("No_Decimals"), TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
        Catch ex As Exception
            ' Because the block is registered under one type and key, the alert is emitted at most
            ' once per page response, even if the totals fail more than once.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "TotalsError", "<script language=Javascript> alert('The invoice totals could not be calculated. Please check the amounts entered.') </script>")
        End Try
    End Sub
#End Region

End Class
End Namespace
