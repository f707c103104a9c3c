' Builds the line items of a manual invoice from an estimate by reading its activity rows and then
' its expense rows, and for each one it fills parallel per-row arrays and a DataTable kept in
' session under "MInvmyTable". A running index iRow links the two stores: it is the array position
' and also the table's ArrayNum, and fi_LastRowNum and fi_RowNum follow it as the row count. When
' a project is entered, a "Less Amount Billed" row is added from the project's earlier
' transactions. The table is then stored back in session, the grid is rebound and totals are
' recalculated. Other handlers load from an existing invoice by GUID, reveal the load panel when a
' budget is chosen, and attach client-side script to the grid's edit, footer and data rows.
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '*********************************************************************************************************
    'Variables that are used throughout the Page
    '*********************************************************************************************************

    '*********************************************************************************************************
    'ManualInvoice CODE START
    '*********************************************************************************************************

    Private Sub fp_CreateInvFromEstimate(ByVal pstrEstimateID As String)
        ' With Resume Next, a failing statement is skipped and the next one runs. If ExecuteReader
        ' fails, the reader stays Nothing and the While guard below stops the loop.
        On Error Resume Next
        ' An empty id exits before any control or the session table is touched.
        If pstrEstimateID = "" Then Exit Sub
        ' Single quotes are doubled so the id fits inside the quoted SQL literal, e.g. O'Neil
        ' becomes O''Neil; the expense and misc queries use the same variable.
        Dim sEstimateID As String = pstrEstimateID.Replace("'", "''")
        ddPrevInvoice.SelectedValue = ""                                                                       'PURPOSE: Set Previous Invoce = to nothing
        ddBudget.SelectedValue = ""                                                                            'PURPOSE: Set Budget DDL to Nothing
        Dim sCmd As New OleDbCommand                                                                           'PURPOSE: SQL Command to get Activity Info
        Dim sGetInfoSql As String = "SELECT BADescription, BAHours, BARate, PercentComplete, ActivityID " & _
                "FROM BudgetActivity WHERE BudgetID = '" & sEstimateID & "';"
        With sCmd
            .Connection = Session("cnGlobal")                                                             'Purpose: set Connection of Sql COmmand
            .CommandType = CommandType.Text                                                               'Purpose: Set Type of command
            .CommandText = sGetInfoSql                                                           'purpose: set SQL statement
        End With
        Dim SrdrActivity As OleDbDataReader
        ' This reader must be closed before the same command and connection run the expense query
        ' further down.
        SrdrActivity = sCmd.ExecuteReader()
        ' The per-row arrays are reset before any row is added, so index 0 is the first activity
        ' of this estimate.
        fp_ResetGlobalVariables(False)                                                                    'set Array Variables to Nothing
        ' The table is the same object that is written back to session at the end; clearing it
        ' drops rows from any earlier load.
        myTable = Session("MInvmyTable")
        myTable.Clear()                                                                                   'Purpose: Clear Table
        Dim iRow As Integer = 0
        While SrdrActivity IsNot Nothing AndAlso SrdrActivity.Read()
            Dim dMIAmt As Double = 0
            Dim dMITotalAmt As Double = 0
            Dim LrowColumn As DataRow = myTable.NewRow                                                        'Purpose: Set New Row into table
            ' Called once per row, before any array slot at iRow is written.
            fp_AddListEntry()                                                                                 'Insert a New List Entry
            ' Appending "" turns a DBNull description into an empty string; the same idiom is used
            ' for ids and PercentComplete.
            fs_MIDescription(iRow) = SrdrActivity("BADescription") & ""
            ' If rate or hours is null, no amount, rate, units or total is written for this row,
            ' dMIAmt stays 0, and the table row gets no Amount.
            If Not IsDBNull(SrdrActivity("BARate")) And Not IsDBNull(SrdrActivity("BAHours")) Then        'purpose: check if units and rate are null for balance
                'Testing Percent complete
                If Not (IsDBNull(SrdrActivity("PercentComplete"))) Then

                    ' Worked example: rate 100 and hours 10 give an amount of 1000; with
                    ' PercentComplete 40 the total below is 1000 × 0.40 = 400.
                    dMIAmt = SrdrActivity("BARate") * SrdrActivity("BAHours")
                    fd_Rate(iRow) = CDbl(SrdrActivity("BARate"))
                    fd_Units(iRow) = CDbl(SrdrActivity("BAHours"))
                    dMITotalAmt = ((SrdrActivity("BARate") * SrdrActivity("BAHours")) * (SrdrActivity("PercentComplete") / 100))
                    ' FormatNumber returns a string rounded to two decimals with group separators,
                    ' and assigning it back to a Double converts it again, so 1234.567 ends up as
                    ' 1234.57.
                    dMIAmt = FormatNumber(dMIAmt, , , , )
                    InvoiceAmounts(iRow) = CStr(dMIAmt)
                    fs_PercentComplete(iRow) = SrdrActivity("PercentComplete")
                    dMITotalAmt = FormatNumber(dMITotalAmt, , , , )
                    InvoiceTotals(iRow) = dMITotalAmt
                    ' For activities, the percent-complete total is the same figure as the row
                    ' total, because activities carry no tax.
                    fd_MIPercentCompleteToTal(iRow) = dMITotalAmt
                Else
                    dMIAmt = SrdrActivity("BARate") * SrdrActivity("BAHours")
                    fd_Rate(iRow) = CDbl(SrdrActivity("BARate"))
                    fd_Units(iRow) = CDbl(SrdrActivity("BAHours"))
                    ' With no percent complete, the whole amount is billed, so total equals
                    ' amount.
                    dMITotalAmt = dMIAmt
                    fs_PercentComplete(iRow) = ""
                    dMIAmt = FormatNumber(dMIAmt, , , , )
                    InvoiceAmounts(iRow) = CStr(dMIAmt)
                    dMITotalAmt = FormatNumber(dMITotalAmt, , , , )
                    InvoiceTotals(iRow) = dMITotalAmt
                    fd_MIPercentCompleteToTal(iRow) = dMITotalAmt
                End If
            End If
            ' Activity rows never carry tax, are flagged as non-expense, and use item type "1";
            ' expense rows use "0".
            InvoiceTaxRates(iRow) = 0
            InvoiceTaxAmounts(iRow) = 0
            fb_ExpFlag(iRow) = False
            fb_Memo(iRow) = ""
            fs_ItemID(iRow) = SrdrActivity("ActivityID") & ""
            fs_ItemType(iRow) = "1"

            Dim LrowDetCol As DataRow = myTable.NewRow                                                        'Purpose: Set New Row into table
            LrowDetCol("Description") = SrdrActivity("BADescription") & ""
            ' A zero amount, including a row whose rate or hours was null, leaves Amount unset in
            ' the table.
            If Not dMIAmt = 0 Then LrowDetCol("Amount") = CStr(dMIAmt)
            ' PercentComplete is copied only when the column is not null, because CDbl of an empty
            ' string would fail.
            If (SrdrActivity("PercentComplete") & "") <> "" Then LrowDetCol("PercentComplete") = CDbl(SrdrActivity("PercentComplete") & "")
            LrowDetCol("Taxpercent") = 0
            LrowDetCol("TaxAmt") = 0
            ' TotalAmt is always written for activities, even when it is 0; the expense loop
            ' writes it only for a non-zero amount.
            LrowDetCol("TotalAmt") = dMITotalAmt
            ' ArrayNum ties this table row back to its slot in the per-row arrays.
            LrowDetCol("ArrayNum") = iRow
            LrowDetCol("ExpFlag") = 0
            LrowDetCol("ItemUnits") = fd_Units(iRow)
            LrowDetCol("ItemRate") = fd_Rate(iRow)
            LrowDetCol("ManInvItemID") = SrdrActivity("ActivityID") & ""
            LrowDetCol("ManInvItemType") = "1"
            ' Both counters hold the number of rows filled so far.
            fi_LastRowNum = iRow + 1
            fi_RowNum = iRow + 1
            iRow = iRow + 1
            myTable.Rows.Add(LrowDetCol)                                                                  'Purpose: add RoW to table
        End While
        SrdrActivity.Close()                                                                                   'Purpose: Close DataReader
        SrdrActivity = Nothing                                                                                 'Purpose: Set DataReader = to NOTHING
        'Purpose: GET BUDGET EXPENCES
        sGetInfoSql = "SELECT BEDescription, BEUnits, BEMarkUp, BEAmt, BETax1_Rate, BETax2_Rate, BETax3_Rate, PercentComplete, ExpID " & _
                "FROM BudgetExpense WHERE BudgetID = '" & sEstimateID & "';"
        ' The same command and connection are reused; only the SQL text changes.
        sCmd.CommandText = sGetInfoSql
        Dim SrdrExpence As OleDbDataReader
        SrdrExpence = sCmd.ExecuteReader()
        Dim iExpRow As Integer = 0
        ' iRow carries on from the activity loop, so expense entries follow the activities in both
        ' the arrays and the table.
        While SrdrExpence IsNot Nothing AndAlso SrdrExpence.Read()
            Dim dMIAmt As Double = 0
            Dim dTaxRate As Double = 0
            Dim dTaxAmt As Double = 0
            Dim dMITotalAmt As Double = 0
            Dim dTotalActAmt As Double = 0
            Dim LrowColumn As DataRow = myTable.NewRow                                                        'Purpose: Set New Row into table
            fp_AddListEntry()                                                                                     'Insert a New List Entry
            fs_MIDescription(iRow) = SrdrExpence("BEDescription") & ""
            ' An expense needs both units and amount; otherwise the row keeps zero values and the
            ' table gets no Amount or TotalAmt.
            If Not IsDBNull(SrdrExpence("BEUnits")) And Not IsDBNull(SrdrExpence("BEAmt")) Then        'purpose: check if units and rate are null for balance

                'Testing Percent complete
                If Not (IsDBNull(SrdrExpence("PercentComplete"))) Then
                    ' Worked example: 2 units at 50 give 100, and a 10 markup raises it to 100 ×
                    ' 1.10 = 110.
                    dMIAmt = SrdrExpence("BEUnits") * SrdrExpence("BEAmt")
                    If Not (IsDBNull((SrdrExpence("BEMarkUp")))) Then                                                   'purpose: check if markup is null for amount calc
                        dMIAmt = dMIAmt * (1 + (SrdrExpence("BEMarkUp") / 100))                                                        'PURPOSE: Calculate out total amount with markup
                    End If
                    fd_Units(iRow) = SrdrExpence("BEUnits")
                    fd_Rate(iRow) = SrdrExpence("BEAmt")
                    ' The three tax rates are added as percentages, e.g. 5 and 8 give 13; a null
                    ' rate adds nothing.
                    If Not (IsDBNull((SrdrExpence("BETax1_Rate")))) Then
                        dTaxRate = SrdrExpence("BETax1_Rate")
                    End If
                    If Not (IsDBNull((SrdrExpence("BETax2_Rate")))) Then
                        dTaxRate = dTaxRate + SrdrExpence("BETax2_Rate")
                    End If
                    If Not (IsDBNull((SrdrExpence("BETax3_Rate")))) Then
                        dTaxRate = dTaxRate + SrdrExpence("BETax3_Rate")
                    End If
                    ' This full total is replaced two lines down by the percent-complete figure.
                    dTotalActAmt = dMIAmt * (1 + (dTaxRate / 100))
                    dTaxAmt = (dMIAmt * (dTaxRate / 100))
                    ' Continuing the example with tax 13 and PercentComplete 50: tax is 110 × 0.13
                    ' = 14.3, and the total is (110 + 14.3) × 0.50 = 62.15.
                    dMITotalAmt = ((dMIAmt + dTaxAmt) * (SrdrExpence("PercentComplete") / 100))
                    dTotalActAmt = dMITotalAmt
                    fs_PercentComplete(iRow) = SrdrExpence("PercentComplete") & ""
                    dMIAmt = FormatNumber(dMIAmt, , , , )
                    dTotalActAmt = FormatNumber(dTotalActAmt, , , , )
                    dTaxAmt = FormatNumber(dTaxAmt, , , , )
                    dTaxRate = FormatNumber(dTaxRate, , , , )
                    dMITotalAmt = FormatNumber(dMITotalAmt, , , , )
                    InvoiceAmounts(iRow) = CStr(dMIAmt)
                    InvoiceTotals(iRow) = CStr(dTotalActAmt)
                    ' The percent-complete total leaves out tax (110 × 0.50 = 55), and the array
                    ' tax amount is scaled the same way (14.3 × 0.50 = 7.15).
                    fd_MIPercentCompleteToTal(iRow) = dMIAmt * (SrdrExpence("PercentComplete") / 100)
                    InvoiceTaxRates(iRow) = dTaxRate
                    InvoiceTaxAmounts(iRow) = dTaxAmt * (SrdrExpence("PercentComplete") / 100)
                    fs_ItemID(iRow) = SrdrExpence("ExpID") & ""
                    fs_ItemType(iRow) = "0"
                Else
                    dMIAmt = SrdrExpence("BEUnits") * SrdrExpence("BEAmt")
                    ' This total is taken before markup is applied.
                    dMITotalAmt = dMIAmt
                    If Not (IsDBNull((SrdrExpence("BEMarkUp")))) Then                                                          'purpose: check if markup is null for amount calc
                        dMIAmt = dMIAmt * (1 + (SrdrExpence("BEMarkUp") / 100))                                                        'PURPOSE: Calculate out total amount with markup
                    End If
                    fd_Units(iRow) = SrdrExpence("BEUnits")
                    fd_Rate(iRow) = SrdrExpence("BEAmt")
                    If Not (IsDBNull((SrdrExpence("BETax1_Rate")))) Then
                        dTaxRate = SrdrExpence("BETax1_Rate")
                    End If
                    If Not (IsDBNull((SrdrExpence("BETax2_Rate")))) Then
                        dTaxRate = dTaxRate + SrdrExpence("BETax2_Rate")
                    End If
                    If Not (IsDBNull((SrdrExpence("BETax3_Rate")))) Then
                        dTaxRate = dTaxRate + SrdrExpence("BETax3_Rate")
                    End If
                    ' With no percent complete, the full marked-up amount plus tax is billed: 110
                    ' × 1.13 = 124.3.
                    dTotalActAmt = dMIAmt * (1 + (dTaxRate / 100))
                    dTaxAmt = (dMIAmt * (dTaxRate / 100))
                    fs_PercentComplete(iRow) = ""
                    dMIAmt = FormatNumber(dMIAmt, , , , )
                    dTotalActAmt = FormatNumber(dTotalActAmt, , , , )
                    dTaxAmt = FormatNumber(dTaxAmt, , , , )
                    dTaxRate = FormatNumber(dTaxRate, , , , )
                    dMITotalAmt = FormatNumber(dMITotalAmt, , , , )
                    InvoiceAmounts(iRow) = CStr(dMIAmt)
                    InvoiceTotals(iRow) = CStr(dTotalActAmt)
                    ' Without percent complete, the percent total array holds the marked-up amount
                    ' before tax.
                    fd_MIPercentCompleteToTal(iRow) = dMIAmt
                    InvoiceTaxRates(iRow) = dTaxRate
                    InvoiceTaxAmounts(iRow) = dTaxAmt
                    fs_ItemID(iRow) = SrdrExpence("ExpID") & ""
                    fs_ItemType(iRow) = "0"
                End If
            End If
            ' Expense rows are flagged True here and -1 in the table, against False and 0 for
            ' activities.
            fb_ExpFlag(iRow) = True
            fb_Memo(iRow) = ""
            Dim LrowDetCol As DataRow = myTable.NewRow                                                        'Purpose: Set New Row into table
            LrowDetCol("Description") = SrdrExpence("BEDescription") & ""
            If Not dMIAmt = 0 Then LrowDetCol("Amount") = CStr(dMIAmt)
            If (SrdrExpence("PercentComplete") & "") <> "" Then LrowDetCol("PercentComplete") = CDbl(SrdrExpence("PercentComplete") & "")
            LrowDetCol("Taxpercent") = dTaxRate
            ' The table's TaxAmt gets dTaxAmt as computed, unscaled even when percent complete
            ' applies.
            LrowDetCol("TaxAmt") = dTaxAmt
            If Not dMIAmt = 0 Then LrowDetCol("TotalAmt") = CStr(dTotalActAmt)
            LrowDetCol("ArrayNum") = iRow
            LrowDetCol("ExpFlag") = -1
            LrowDetCol("ItemUnits") = fd_Units(iRow)
            LrowDetCol("ItemRate") = fd_Rate(iRow)
            LrowDetCol("ManInvItemID") = SrdrExpence("ExpID") & ""
            LrowDetCol("ManInvItemType") = "0"
            fi_LastRowNum = iRow + 1
            fi_RowNum = iRow + 1
            iRow = iRow + 1
            myTable.Rows.Add(LrowDetCol)                                                                  'Purpose: add RoW to table
        End While
        SrdrExpence.Close()                                                                                   'Purpose: Close DataReader
        SrdrExpence = Nothing                                                                                 'Purpose: Set DataReader = to NOTHING
        'purpose: check if project has amount
        If Not txtProjectID.Text.Trim = "" Then
            Dim sProjectID As String = txtProjectID.Text.Trim.Replace("'", "''")
            ' Both sums cover the project's transactions that have no PayID and an invoice number
            ' other than '0'.
            sGetInfoSql = "SELECT SUM(TransactionInvBillAmt) FROM TransactionTable " & _
                    " WHERE ProjectID = '" & sProjectID & _
                    "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            Dim dInvBilledAmt As Double = gf_ExecuteQueryScalar(sGetInfoSql, Session("cnGlobal"))
            sGetInfoSql = "SELECT SUM(InvRetainerAmtApplied) FROM TransactionTable " & _
                "WHERE ProjectID = '" & sProjectID & _
                "' AND PayID IS NULL AND TransactionInvNum <> '0' ;"
            Dim dInvRetainerBillAmt As Double = gf_ExecuteQueryScalar(sGetInfoSql, Session("cnGlobal"))
            ' Billed and retainer amounts are combined and negated so the row reduces the invoice:
            ' 500 billed and 200 retainer give -700.
            Dim dLessInvBillTot As Double = (dInvBilledAmt + dInvRetainerBillAmt) * -1
            Dim LrowDetCol As DataRow = myTable.NewRow                                                        'Purpose: Set New Row into table
            LrowDetCol("Description") = "Less Amount Billed"
            ' The table row is created first, but the array entry is still added before anything
            ' is written at iRow.
            fp_AddListEntry()                                                                                     'Insert a New List Entry
            fs_MIDescription(iRow) = "Less Amount Billed"
            ' A non-zero value goes to the table as a plain string and to the array in currency
            ' format; zero goes to the table in currency format and to the array as "0".
            If Not dLessInvBillTot = 0 Then
                LrowDetCol("Amount") = CStr(dLessInvBillTot)
                InvoiceAmounts(iRow) = FormatCurrency(CStr(dLessInvBillTot))
            Else
                LrowDetCol("Amount") = FormatCurrency("0")
                InvoiceAmounts(iRow) = "0"
            End If
            ' Tax fields are blank strings here, not 0 as on estimate rows.
            LrowDetCol("Taxpercent") = ""
            LrowDetCol("TaxAmt") = ""
            If Not dLessInvBillTot = 0 Then
                LrowDetCol("TotalAmt") = CStr(dLessInvBillTot)
                InvoiceTotals(iRow) = FormatCurrency(CStr(dLessInvBillTot))
            Else
                LrowDetCol("TotalAmt") = FormatCurrency("0")
                InvoiceTotals(iRow) = 0
            End If
            LrowDetCol("ArrayNum") = iRow
            ' This row is marked as an expense in the table. Units, rate, item id, item type,
            ' fb_ExpFlag and fs_ItemID are not set for it.
            LrowDetCol("ExpFlag") = -1                                                           'Set Expense Flag

            fi_LastRowNum = iRow + 1
            fi_RowNum = iRow + 1
            iRow = iRow + 1
            myTable.Rows.Add(LrowDetCol)
        End If
        ' The grid is rebound from its first page only after every row, including the deduction
        ' row, has been added.
        fp_PopulateManualInvoiceGrid(0, False)                                                                 'Purpose: Populate grid with Information
        grdManualInv.SelectedIndex = -1                                                                        'PURPOSE: Set grid selected index to nothing
        ' Storing the table again keeps the rebuilt rows available on later postbacks.
        Session("MInvmyTable") = myTable                                                                       'PURPOSE: set Session = to Table
        ' The estimate's misc amount is put into the textbox before fp_CalcArrayTotsLoop runs.
        mskMisc.Text = gf_ExecuteQueryScalar("SELECT SUM(BudgetMiscAmt) FROM Budget " & _
                "WHERE BudgetID = '" & sEstimateID & "';", Session("cnGlobal"))                                'PURPOSE: Check for Misc amt and Add to Txt
        fp_CalcArrayTotsLoop()                                                                                 'Purpose: Sum up Totals and Set Labels
        fs_getSelProjectDetail()

    End Sub

    ''' <summary>
    ''' Loads line items from an earlier invoice whose id arrives as a GUID string; an empty string
    ''' exits at once.
    ''' </summary>
    Private Sub fp_CreateInvFromExistingInv(ByVal pstrTransactionID As String)
        On Error Resume Next
        If pstrTransactionID = "" Then Exit Sub
        ' A string that is not a valid GUID raises an error here. Under Resume Next, execution
        ' moves on to the load and the alert below.
        Dim lgTransID As New System.Guid(pstrTransactionID)
        fp_GetOldInv(lgTransID)                                 'Purpose: Get Old Invoice
        ' Err keeps the most recent error from either the GUID parse or the load.
        ' JavaScriptStringEncode escapes its text so it fits inside the single-quoted alert
        ' string.
        If Err.Number <> 0 Then Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(Err.Description) & "'); </script>")

    End Sub

    '*********************************************************************************************************
    'ManualInvoice CODE STOP
    '*********************************************************************************************************

    'Set Page Functions
    Protected Sub ddBudget_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddBudget.SelectedIndexChanged
        ' Builds the invoice from the chosen budget, then shows the load panel.
        fp_CreateInvFromBudget(ddBudget.SelectedValue.Trim)
        fp_SetPannelLoadFromVisible()
    End Sub

    Private Sub fp_SetPannelLoadFromVisible()
        ' The load panel is shown, and the grid, main panel and memo panel are moved down by fixed
        ' pixel offsets so they sit below it.
        pnlMainLoad.Style.Item("display") = "block"                                             'Set Control Visibility
        pnlMainLoad.Style.Item("top") = "119px"                                                 'Set Control Vertical Position (px)
        pnlMainLoad.Style.Item("left") = "3px"                                                 'Set Control Horizontal Position (px)
        dvGrdMI.Style.Item("top") = "250px"
        pnlMain.Style.Item("top") = "589px"
        pnlMemo.Style.Item("top") = "689px"
        Dim lobjHTMLImage As New System.Web.UI.HtmlControls.HtmlImage
        ' Page.FindControl searches only the page's own naming container; if nothing is found, the
        ' image is left unchanged.
        lobjHTMLImage = Page.FindControl("imgShowFRomDetail1")
        If Not lobjHTMLImage Is Nothing Then
            lobjHTMLImage.Src = "../Images/Buttons/Minus.gif"
        End If
    End Sub

    ''' <summary>
    ''' Edit and footer rows get an item lookup on key-up, amount recalculation on rate or unit
    ''' change, and numeric-only typing; data rows get a delete confirmation.
    ''' </summary>
    Protected Sub grdManualInv_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdManualInv.ItemDataBound
        If e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.Footer Then

            Dim strGridUniqueID As String = e.Item.UniqueID
            Dim UID As String = String.Empty
            UID = strGridUniqueID
            ' The UniqueID keeps "$" separators for hideListbox, while chkAmountOnChange gets the
            ' "_" form used in client ids.
            UID = UID.Replace("$", "_")

            If e.Item.ItemType = ListItemType.EditItem Then
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MIItemsTableAJAX',false)")
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Attributes.Add("autocomplete", "off")
                ' Hides the match list when the item box loses focus; this row's UniqueID is
                ' passed so the script can find it.
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','" & strGridUniqueID & "')")
                CType(e.Item.FindControl("txtEditItemID"), TextBox).Focus()
                CType(e.Item.FindControl("txtEditRate"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & UID & "','edit')")
                CType(e.Item.FindControl("txtEditUnits"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & UID & "','edit')")
                CType(e.Item.FindControl("txtEditRate"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtEditUnits"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtEditAmount"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtEditTotalAmt"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
            End If

            If e.Item.ItemType = ListItemType.Footer Then
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MIItemsTableAJAX',false)")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("autocomplete", "off")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Attributes.Add("onblur", "javascript:hideListbox('lstMatch','" & strGridUniqueID & "')")
                CType(e.Item.FindControl("txtNewItemID"), TextBox).Focus()
                ' The 'new' argument tells the shared script to work on footer fields; the edit
                ' row passes 'edit'.
                CType(e.Item.FindControl("txtNewRate"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & UID & "','new')")
                CType(e.Item.FindControl("txtNewUnits"), TextBox).Attributes.Add("OnChange", "javascript:chkAmountOnChange('" & UID & "','new')")
                CType(e.Item.FindControl("txtNewUnits"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewRate"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewAmount"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
                CType(e.Item.FindControl("txtNewTotalAmt"), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
            End If
        End If
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Returning false from confirm cancels the delete button's postback.
            CType(e.Item.Cells(0).FindControl("btnDel"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")
        End If

    End Sub

    Private Sub grdManaulInv_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdManualInv.PageIndexChanged
        Try
            ' Changing page cancels any edit in progress, then rebinds the grid at the new page.
            grdManualInv.CurrentPageIndex = e.NewPageIndex
            grdManualInv.EditItemIndex = -1
            ' Any error while rebinding is caught and ignored, so the grid may keep its previous
            ' contents.
            fp_PopulateManualInvoiceGrid(grdManualInv.CurrentPageIndex, False)
        Catch
        End Try
    End Sub

    Protected Sub grdManaulInv_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdManualInv.SelectedIndexChanged
    End Sub

End Class
End Namespace
