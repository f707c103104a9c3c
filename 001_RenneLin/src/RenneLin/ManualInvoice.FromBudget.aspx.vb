' Builds the lines of a manual invoice from a budget. It reads the budget's activity rows, then
' its expense rows, and fills two things at once: a set of per-row arrays (descriptions, units,
' rates, amounts, tax rates, tax amounts, totals, item ids and types) and the session DataTable
' behind the grid. One running index i keeps the arrays and the table's ArrayNum column in step.
' Expense rows also get a markup, their summed item taxes and the project's additional expense
' tax, whose base depends on an exclude-tax flag set on the project or its client. When a project
' id is entered, a final "Less Amount Billed" row subtracts earlier billing, and then the grid,
' the misc amount and the totals are refreshed.
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System
Imports System.Collections
Imports System.Convert
Imports System.Data
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RenneLin.ControlHoursChecker
Imports RenneLin.mdlGlobals
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "   Budget Fixed Procedures --------------------------------------------------"
#Region "       Parse Processing"
    ' Create Manual Invoice From Budget
    '------------------------------------------------------------------------
    Private Sub fp_CreateInvFromBudget(ByVal pstrBudgetID As String)
        ' Any statement that raises an error is skipped and execution carries on, so a failed
        ' conversion leaves its variable at its earlier value (for example, 0 for cyAddExpTax)
        ' instead of stopping the build.
        On Error Resume Next
        ' An empty budget id returns before any array, table or dropdown is touched, so the
        ' current invoice lines stay as they are.
        If pstrBudgetID = "" Then
            Exit Sub
        End If
        Dim strSQLCommand As String

        Dim bl_ExcludeTax As Boolean
        bl_ExcludeTax = False

        ' This is the project's additional expense tax percentage. It is added to every expense
        ' row on top of that row's own item taxes.
        strSQLCommand = "SELECT MainExpenseTax FROM Project WHERE ProjectID='" & Replace(txtProjectID.Text.Trim(), "'", "''") & "';"
        Dim cyAddExpTax As Double
        cyAddExpTax = CDbl(gf_ExecuteQueryScalar(strSQLCommand, Session("cnGlobal")))

        ' The flag is true when the project's METNoItemTax is "-1". Otherwise the project's client
        ' decides. When the flag is true, the additional tax is figured on the pre-tax amount
        ' only, and when it is false, on the amount plus item tax.
        If gf_ExecuteQueryScalar("SELECT MAX(METNoItemTax) FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim(), "'", "''") & "'", Session("cnGlobal")) = "-1" Then
            bl_ExcludeTax = True
        Else

            If gf_ExecuteQueryScalar("SELECT MAX(METNoItemTax) FROM Client WHERE ClientID IN (SELECT ClientID FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim(), "'", "''") & "')", Session("cnGlobal")) = "-1" Then
                bl_ExcludeTax = True
            Else
                bl_ExcludeTax = False
            End If

        End If

        'Reset Prev Inv and Estimate Dropdowns
        ddPrevInvoice.SelectedValue = ""
        ddEstimate.SelectedValue = ""

        ' The one command serves both readers. Its BudgetID parameter stays attached, so the
        ' expense query further down only swaps CommandText and binds the same value to its ?.
        Dim adoCmdX As New OleDbCommand

        strSQLCommand = "SELECT BADescription, BAHours, BARate , PercentComplete, ActivityID,BATax1_Rate,BATax2_Rate,BATax3_Rate"
        strSQLCommand = strSQLCommand & " FROM BudgetActivity WHERE BudgetID = ?;"

        With adoCmdX
            .Connection = Session("cnGlobal")
            .CommandType = CommandType.Text
            .CommandText = strSQLCommand
            .Parameters.AddWithValue("@BudgetID", pstrBudgetID)
        End With
        Dim odrX As OleDbDataReader
        odrX = adoCmdX.ExecuteReader()

        fp_ResetGlobalVariables(False)

        ' The working table is kept in session under "MInvmyTable". It is cleared, rebuilt here
        ' and written back at the end, so later postbacks see the budget lines.
        myTable = CType(Session("MInvmyTable"), DataTable)
        myTable.Clear()

        ' i is shared by activity rows, expense rows and the closing row. It ends equal to the row
        ' count, which is also the final value of fi_RowNum and fi_LastRowNum.
        Dim i As Integer = 0
        Dim douAmount As Double = 0
        Dim douAmountTot As Double = 0
        Do While odrX IsNot Nothing AndAlso odrX.Read
            douAmount = 0
            douAmountTot = 0
            Dim blankRow As DataRow
            blankRow = myTable.NewRow()
            ' This is called once per row, before that row's array slots at index i are written.
            fp_AddListEntry()

            fs_MIDescription(i) = odrX.Item("BADescription") & ""
            ' Amounts are only computed when both rate and hours are present. Otherwise douAmount
            ' stays 0, so Amount and TotalAmt are left unset for that row.
            If Not IsDBNull(odrX.Item("BARate")) And Not IsDBNull(odrX.Item("BAHours")) Then
                If Not IsDBNull(odrX.Item("PercentComplete")) Then

                    ' For example, rate 80, hours 10 and 50 percent complete give an amount of 800
                    ' and a total of 400.
                    douAmount = CDbl(odrX.Item("BARate")) * CDbl(odrX.Item("BAHours"))
                    'TOTAL
                    douAmountTot = CDbl(odrX.Item("BARate")) * CDbl(odrX.Item("BAHours")) * (CDbl(odrX.Item("PercentComplete")) / 100)
                    fd_Rate(i) = CDbl(odrX.Item("BARate"))
                    fd_Units(i) = CDbl(odrX.Item("BAHours"))
                    ' FormatNumber with -1 uses the regional default number of decimals, and the
                    ' string is converted back to Double, so the stored value is rounded to that
                    ' precision.
                    douAmount = FormatNumber(douAmount, -1)
                    InvoiceAmounts(i) = CStr(douAmount)
                    fs_PercentComplete(i) = odrX.Item("PercentComplete")
                    douAmountTot = FormatNumber(douAmountTot, -1)
                    InvoiceTotals(i) = douAmountTot
                    fd_MIPercentCompleteToTal(i) = douAmountTot

                Else
                    douAmount = CDbl(odrX.Item("BARate")) * CDbl(odrX.Item("BAHours"))
                    fd_Rate(i) = CDbl(odrX.Item("BARate"))
                    fd_Units(i) = CDbl(odrX.Item("BAHours"))
                    ' With no percent complete, the whole amount is billed, so the total starts
                    ' equal to the amount.
                    douAmountTot = douAmount
                    fs_PercentComplete(i) = ""
                    douAmount = FormatNumber(douAmount, -1)
                    InvoiceAmounts(i) = CStr(douAmount)
                    douAmountTot = FormatNumber(douAmountTot, -1)
                    InvoiceTotals(i) = douAmountTot
                    fd_MIPercentCompleteToTal(i) = douAmountTot
                End If

            End If

            InvoiceTaxRates(i) = 0
            InvoiceTaxAmounts(i) = 0
            fb_ExpFlag(i) = False
            fb_Memo(i) = ""
            fs_ItemID(i) = odrX.Item("ActivityID") & ""
            fs_ItemType(i) = "1"
            Dim row3 As DataRow = myTable.NewRow
            row3("Description") = odrX.Item("BADescription") & ""
            If douAmount <> 0 Then
                row3("Amount") = CStr(douAmount)
            End If
            If odrX.Item("PercentComplete") & "" <> "" Then
                row3("PercentComplete") = (CDbl(odrX.Item("PercentComplete") & ""))
            End If
            ' The three activity tax rates are summed, and a null rate adds nothing; for example,
            ' 5, 7 and null give 12.
            Dim TaxRate As Double = 0
            If Not IsDBNull(odrX.Item("BATax1_Rate")) Then TaxRate = TaxRate + CDbl(odrX.Item("BATax1_Rate"))
            If Not IsDBNull(odrX.Item("BATax2_Rate")) Then TaxRate = TaxRate + CDbl(odrX.Item("BATax2_Rate"))
            If Not IsDBNull(odrX.Item("BATax3_Rate")) Then TaxRate = TaxRate + CDbl(odrX.Item("BATax3_Rate"))
            InvoiceTaxRates(i) = TaxRate
            row3("Taxpercent") = TaxRate

            ' Tax is taken on the percent-complete total, and that total is grossed up only when
            ' douAmount is nonzero. For example, a total of 400 at a rate of 12 gives tax 48 and a
            ' new total of 448.
            InvoiceTaxAmounts(i) = douAmountTot * (TaxRate / 100)
            If douAmount <> 0 Then
                douAmountTot = douAmountTot * (1 + (TaxRate / 100))
                row3("TotalAmt") = CStr(douAmountTot)
                InvoiceTotals(i) = douAmountTot
            End If

            row3("ArrayNum") = i
            row3("ExpFlag") = 0

            row3("ItemUnits") = CDbl(odrX.Item("BAHours"))
            row3("ItemRate") = CDbl(odrX.Item("BARate"))

            row3("ManInvItemID") = odrX.Item("ActivityID") & ""
            row3("ManInvItemType") = "1"
            ' Both counters point one past the row just built, so after the loop they equal the
            ' number of rows added.
            fi_LastRowNum = i + 1
            fi_RowNum = i + 1
            i = i + 1

            myTable.Rows.Add(row3)

        Loop
        ' The activity reader is closed before the next ExecuteReader runs on the same command and
        ' connection.
        odrX.Close()
        odrX = Nothing

        strSQLCommand = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID "
        strSQLCommand = strSQLCommand & "FROM BudgetExpense WHERE BudgetID = ?;"

        adoCmdX.CommandText = strSQLCommand

        Dim odrX2 As OleDbDataReader
        odrX2 = adoCmdX.ExecuteReader()


        Dim j As Integer = 0
        Dim douTaxRate As Double
        Dim douTaxAmount As Double
        Dim douAmountWTax As Double

        ' Every working value is reset at the top of each pass, so a row with null units or amount
        ' gets zero tax rate and tax amount rather than the previous row's values.
        Do While odrX2 IsNot Nothing AndAlso odrX2.Read
            douAmount = 0
            douTaxRate = 0
            douTaxAmount = 0
            douAmountWTax = 0
            douAmountTot = 0

            Dim blankRow2 As DataRow
            blankRow2 = myTable.NewRow()
            fp_AddListEntry()

            fs_MIDescription(i) = odrX2.Item("BEDescription") & ""
            If Not IsDBNull(odrX2.Item("BEUnits")) And Not IsDBNull(odrX2.Item("BEAmt")) Then
                If Not IsDBNull(odrX2.Item("PercentComplete")) Then
                    ' The pre-tax total worked out here is replaced further down by one that
                    ' includes markup and all taxes.
                    douAmount = CDbl(odrX2.Item("BEUnits")) * CDbl(odrX2.Item("BEAmt"))
                    douAmountTot = CDbl(odrX2.Item("BEUnits")) * CDbl(odrX2.Item("BEAmt")) * (CDbl(odrX2.Item("PercentComplete")) / 100)

                    If Not IsDBNull(odrX2.Item("BEMarkUp")) Then
                        ' Markup raises the amount by its percentage; for example, 100 with markup
                        ' 20 becomes 120.
                        douAmount = douAmount * (1 + (odrX2.Item("BEMarkUp") / 100))
                    End If

                    fd_Units(i) = odrX2.Item("BEUnits")
                    fd_Rate(i) = odrX2.Item("BEAmt")

                    ' The first tax rate is assigned rather than added, which is fine because
                    ' douTaxRate was reset to 0 for this row.
                    If Not IsDBNull(odrX2.Item("BETax1_Rate")) Then
                        douTaxRate = CDbl(odrX2.Item("BETax1_Rate"))
                    End If
                    If Not IsDBNull(odrX2.Item("BETax2_Rate")) Then
                        douTaxRate = douTaxRate + odrX2.Item("BETax2_Rate")
                    End If
                    If Not IsDBNull(odrX2.Item("BETax3_Rate")) Then
                        douTaxRate = douTaxRate + odrX2.Item("BETax3_Rate")
                    End If

                    douAmountWTax = douAmount * (1 + (douTaxRate / 100))
                    douTaxAmount = douAmount * (douTaxRate / 100)

                    fs_PercentComplete(i) = odrX2.Item("PercentComplete") & ""

                    'Apply Add Exp Tax
                    Dim douTempTax As Double
                    ' The additional tax uses the same project percentage for every expense row,
                    ' and only its base changes with bl_ExcludeTax.
                    douTempTax = cyAddExpTax
                    If bl_ExcludeTax Then
                        douTempTax = douAmount * douTempTax / 100
                    Else
                        douTempTax = (douAmount + douTaxAmount) * douTempTax / 100
                    End If
                    douTaxAmount = douTaxAmount + douTempTax
                    ' The item and additional taxes are folded back into one effective rate. With
                    ' douAmount 100, item rate 10 and additional tax 5: if excluded, the tax is 10
                    ' + 5 = 15 and the rate is 15. Otherwise the tax is 10 + 110 * 5% = 15.5 and
                    ' the rate is 15.5. A zero douAmount leaves the summed item rate in place.
                    If douAmount <> 0 Then douTaxRate = douTaxAmount / douAmount * 100
                    ' The percent-complete total includes all taxes; for example, an amount of 120
                    ' with 18 in tax at 50 percent gives 69.
                    douAmountTot = (douAmount + douTaxAmount) * (CDbl(odrX2.Item("PercentComplete")) / 100)
                    'End of Apply Add Exp Tax

                    douAmountWTax = douAmountTot

                    douAmount = FormatNumber(douAmount, -1)
                    douAmountWTax = FormatNumber(douAmountWTax, -1)
                    douTaxAmount = FormatNumber(douTaxAmount, -1)
                    douTaxRate = FormatNumber(douTaxRate, -1)
                    douAmountTot = FormatNumber(douAmountTot, -1)

                    InvoiceAmounts(i) = CStr(douAmount)
                    InvoiceTotals(i) = CStr(douAmountWTax)
                    InvoiceTaxRates(i) = douTaxRate
                    ' The array slots keep the full amount, but the percent-complete total and the
                    ' tax amount are scaled. For example, 120 with 18 tax at 50 percent stores 60
                    ' and 9.
                    fd_MIPercentCompleteToTal(i) = douAmount * (CDbl(odrX2.Item("PercentComplete")) / 100)
                    InvoiceTaxAmounts(i) = douTaxAmount * (CDbl(odrX2.Item("PercentComplete")) / 100)
                    fs_ItemID(i) = odrX2.Item("ExpID") & ""
                    fs_ItemType(i) = "0"
                Else
                    ' Without a percent complete, the whole marked-up amount is billed, and the
                    ' taxes go through the same additional-tax folding as above without scaling.
                    fs_PercentComplete(i) = ""
                    douAmount = CDbl(odrX2.Item("BEUnits")) * CDbl(odrX2.Item("BEAmt"))

                    If Not IsDBNull(odrX2.Item("BEMarkUp")) Then
                        douAmount = douAmount * (1 + (odrX2.Item("BEMarkUp") / 100))
                    End If

                    fd_Units(i) = odrX2.Item("BEUnits")
                    fd_Rate(i) = odrX2.Item("BEAmt")
                    douAmountTot = douAmount
                    If Not IsDBNull(odrX2.Item("BETax1_Rate")) Then
                        douTaxRate = CDbl(odrX2.Item("BETax1_Rate"))
                    End If
                    If Not IsDBNull(odrX2.Item("BETax2_Rate")) Then
                        douTaxRate = douTaxRate + odrX2.Item("BETax2_Rate")
                    End If
                    If Not IsDBNull(odrX2.Item("BETax3_Rate")) Then
                        douTaxRate = douTaxRate + odrX2.Item("BETax3_Rate")
                    End If

                    douAmountWTax = douAmount * (1 + (douTaxRate / 100))
                    douTaxAmount = douAmount * (douTaxRate / 100)

                    'Apply Add Exp Tax
                    Dim douTempTax As Double
                    douTempTax = cyAddExpTax
                    If bl_ExcludeTax Then
                        douTempTax = douAmount * douTempTax / 100
                    Else
                        douTempTax = (douAmount + douTaxAmount) * douTempTax / 100
                    End If

                    douTaxAmount = douTaxAmount + douTempTax
                    If douAmount <> 0 Then douTaxRate = douTaxAmount / douAmount * 100
                    ' The total with tax is the amount plus the combined item and additional tax.
                    douAmountWTax = douAmount + douTaxAmount
                    'End of Apply Add Exp Tax

                    douAmount = FormatNumber(douAmount, -1)
                    douAmountWTax = FormatNumber(douAmountWTax, -1)
                    douTaxAmount = FormatNumber(douTaxAmount, -1)
                    douTaxRate = FormatNumber(douTaxRate, -1)
                    douAmountTot = FormatNumber(douAmountTot, -1)

                    InvoiceAmounts(i) = CStr(douAmount)
                    InvoiceTotals(i) = CStr(douAmountWTax)
                    InvoiceTaxRates(i) = douTaxRate
                    InvoiceTaxAmounts(i) = douTaxAmount
                    fd_MIPercentCompleteToTal(i) = douAmountTot
                    fs_ItemID(i) = odrX2.Item("ExpID") & ""
                    fs_ItemType(i) = "0"
                End If

            End If
            ' The id, type and flags are set again after the branches, so expense rows with null
            ' units or amount still carry their ExpID, type "0" and the expense flag.
            fs_ItemID(i) = odrX2.Item("ExpID") & ""
            fs_ItemType(i) = "0"
            fb_ExpFlag(i) = True
            fb_Memo(i) = ""
            Dim row4 As DataRow = myTable.NewRow
            row4("Description") = odrX2.Item("BEDescription") & ""
            If douAmount <> 0 Then
                row4("Amount") = CStr(douAmount)
            End If
            If odrX2.Item("PercentComplete") & "" <> "" Then
                row4("PercentComplete") = (CDbl(odrX2.Item("PercentComplete") & ""))
            End If

            ' The stored tax rate is the effective rate folded back from all taxes, not just the
            ' summed item rates.
            row4("Taxpercent") = douTaxRate
            row4("TaxAmt") = douTaxAmount
            If douAmount <> 0 Then
                row4("TotalAmt") = CStr(douAmountWTax)
            End If
            row4("ArrayNum") = i
            ' ExpFlag is -1 on expense rows and 0 on activity rows, which matches fb_ExpFlag True
            ' and False.
            row4("ExpFlag") = -1

            row4("ItemUnits") = (fd_Units(i))
            row4("ItemRate") = (fd_Rate(i))
            row4("ManInvItemID") = odrX2.Item("ExpID") & ""
            row4("ManInvItemType") = "0"
            fi_LastRowNum = i + 1
            fi_RowNum = i + 1
            i = i + 1

            myTable.Rows.Add(row4)

        Loop
        odrX2.Close()
        odrX2 = Nothing
        ' The closing row is only added when a project id is entered. It covers unpaid, numbered
        ' invoice transactions for the project, and the billed-amount sum also leaves out late-fee
        ' invoices.
        If txtProjectID.Text.Trim() <> "" Then
            strSQLCommand = "SELECT SUM(TransactionInvBillAmt) FROM TransactionTable WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim(), "'", "''") & "' AND PayID IS NULL AND TransactionInvNum <> '0' AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0);"
            Dim douPrevTotBill As Double = CDbl(gf_ExecuteQueryScalar(strSQLCommand, Session("cnGlobal")))

            strSQLCommand = "SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim(), "'", "''") & "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            Dim douPrevTotUsed As Double = CDbl(gf_ExecuteQueryScalar(strSQLCommand, Session("cnGlobal")))

            Dim douAmtUsedBilled As Double
            ' The billed and retainer-applied sums are added and negated so the row reduces the
            ' invoice; for example, 500 billed and 100 retainer give -600.
            douAmtUsedBilled = (douPrevTotBill + douPrevTotUsed) * -1

            Dim LastRow As DataRow = myTable.NewRow
            LastRow("Description") = "Less Amount Billed"
            fp_AddListEntry()
            fs_MIDescription(i) = "Less Amount Billed"
            If douAmtUsedBilled <> 0 Then
                LastRow("Amount") = CStr(douAmtUsedBilled)
                ' The table gets the plain number as text, while the arrays get a
                ' currency-formatted string. In the zero case, the table gets a formatted zero and
                ' the arrays get "0" or 0.
                InvoiceAmounts(i) = FormatCurrency(CStr(douAmtUsedBilled), -1)
                fd_MIPercentCompleteToTal(i) = InvoiceAmounts(i)
            Else
                LastRow("Amount") = FormatCurrency("0", -1)
                InvoiceAmounts(i) = ("0")
                fd_MIPercentCompleteToTal(i) = InvoiceAmounts(i)
            End If


            LastRow("Taxpercent") = ""
            LastRow("TaxAmt") = ""
            If douAmtUsedBilled <> 0 Then
                LastRow("TotalAmt") = CStr(douAmtUsedBilled)
                InvoiceTotals(i) = FormatCurrency(CStr(douAmtUsedBilled), -1)
            Else
                LastRow("TotalAmt") = FormatCurrency("0", -1)
                InvoiceTotals(i) = 0
            End If

            ' This row sets no item id, type, units or rate, and it is flagged -1 like the expense
            ' rows.
            LastRow("ArrayNum") = i
            LastRow("ExpFlag") = -1
            fi_LastRowNum = i + 1
            fi_RowNum = i + 1
            i = i + 1

            myTable.Rows.Add(LastRow)

        End If

        ' The grid is rebuilt from the filled table, and the selection is cleared so no old row
        ' stays highlighted.
        fp_PopulateManualInvoiceGrid(0, False)

        grdManualInv.SelectedIndex = -1

        ' The rebuilt table is written back to session so later postbacks work from these lines.
        Session("MInvmyTable") = myTable

        'Get the Misc Amount
        mskMisc.Text = gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget WHERE BudgetID = '" & Replace(pstrBudgetID, "'", "''") & "';", Session("cnGlobal"))

        '***Add/Reduce Misc Amt
        fp_CalcArrayTotsLoop()

        ' Project details are refreshed last, after the lines and totals are in place.
        fs_getSelProjectDetail()
    End Sub
#End Region
#End Region
End Class
End Namespace
