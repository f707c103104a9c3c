' Builds the expense rows of a manual invoice grid and drives the page's load, detail-page and
' process steps. AutoFill clears the session-held myTable, marks time and expense records for the
' date range, then calls fp_PopupateGridTE and fp_PopupateGridEL. These append rows to myTable and
' write matching slots in parallel per-row lists, with the shared counter fi_RowNum setting each
' row's index. fp_TD_Click and fp_ED_Click copy page state into Session before redirecting to the
' detail pages, and set fb_IsTEELEdited so the next AutoFill skips re-marking records. ff_process
' checks the invoice number, finishes record marking, adds the invoice and advances the invoice
' number.
Imports System.Data.OleDb
Imports Crystaldecisions.CrystalReports.Engine


Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region " Web Form Designer Generated Code "
#End Region
    ''' <summary>
    ''' Reads expense log entries for the project and date range that are marked 'L', posted and
    ''' tagged with this session's BRID GUID. Each entry becomes one grid row, and the same values
    ''' go into the parallel lists at that row's index. When lb_FromBS is True, only billable
    ''' entries are read and an "Expenses" header row is added before the first one. Any exception
    ''' is passed on.
    ''' </summary>
    Private Sub fp_PopupateGridEL(Optional ByVal lb_FromBS As Boolean = False)

        Dim ds As OleDbDataReader = Nothing
        Dim dsCommand As New OleDbCommand
        Dim ls_Text As String = ""
        ' With no project the method returns before touching fi_RowNum, so no rows are added.
        If txtProjectID.Text.Trim = "" Then Exit Sub
        Dim lv_row As DataRow
        Try
            Dim dtTEStart, dtTEEnd, sql As String
            Dim li_RowCount As Integer
            Dim lb_FirstRow, lb_NoTaxChecked As Boolean

            ' Both dates come from the three dropdowns and are then reformatted by MakeUSDATE
            ' before they go into the SQL text.
            dtTEStart = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            dtTEEnd = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            dtTEStart = MakeUSDATE(dtTEStart, False)
            dtTEEnd = MakeUSDATE(dtTEEnd, False)
            If chkGroupbyItem.Checked = False Then
                sql = "SELECT ELDate as pELDate,ELDescription as pELDescription, ExpID as pExpID,ELUnits as pELUnits, "
                sql = sql & "ELCost as pELCost, ELMarkup as pELMarkup, ELChgAmt as pELChgAmt, ELBillable as pELBillable, "
                sql = sql & "ELTax1 as pELTax1, ELTax2 as pELTax2, ELTax3 as pELTax3, WUD as pWUD FROM ExpenseLog "
                sql = sql & "WHERE ELBilled='L' AND ProjectID= ? AND ELPosted=-1 AND (ELDate BETWEEN "
                ' Literal syntax depends on the provider: "SQL" quotes the dates and the braced
                ' GUID in single quotes, and any other provider uses # date delimiters and the
                ' {guid {...}} literal.
                Select Case Session.Item("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        sql = sql & "'" & dtTEStart & "' AND '" & dtTEEnd & "')"
                        sql = sql & " AND BRID = '{" & Session.Item("ManInv_SessionGUID").ToString & "}'"
                    Case Else
                        sql = sql & "#" & dtTEStart & "# AND #" & dtTEEnd & "#)"
                        sql = sql & " AND BRID = {guid {" & Session.Item("ManInv_SessionGUID").ToString & "}}"
                End Select
                ' With the non-billable box unchecked, or when called with lb_FromBS, only
                ' ELBillable -1 or 1 is kept. Otherwise entries with 0 also come back and become
                ' "(No Charge)" rows.
                If chkNonBilllableItems.Checked = False Or lb_FromBS Then
                    sql &= " AND (Elbillable=-1 or ElBillable = 1) "
                End If
                sql = sql & " ORDER BY ELDate;"
            Else
                ' Grouped mode returns one row per ExpID and billable flag. pELCost is a
                ' unit-weighted average cost: 2 units at 10 plus 1 unit at 20 gives
                ' (20 + 20) / (2 + 1) = 13.33. pELMarkup and the three tax
                ' columns are weighted by cost times units; they are Null where the cost is 0.
                Dim ls_CostSum As String = If(Session.Item("gs_DataProvider").ToString.ToUpper = "SQL", "NULLIF(SUM(ELCost*ELUnits),0)", "IIF(SUM(ELCost*ELUnits)=0,Null,SUM(ELCost*ELUnits))")
                ' ls_CostSum picks the provider's own way of turning a zero cost total into Null,
                ' so the divisions below give Null instead of failing.
                sql = "SELECT MAX(ELDate) as pELDate,MAX(ELDescription) as pELDescription, ExpID as pExpID,SUM(ELUnits) as pELUnits, "
                sql = sql & "(SUM(ELCost*ELUnits)/SUM(ELUnits)) as pELCost, (SUM(ELCost*ELUnits*ELMarkup)/" & ls_CostSum & ") as pELMarkup, SUM(ELChgAmt) as pELChgAmt, "
                sql = sql & "ELBillable as pELBillable, (SUM(ELCost*ELTax1*ELUnits)/" & ls_CostSum & ") as pELTax1, (SUM(ELCost*ELTax2*ELUnits)/" & ls_CostSum & ") as pELTax2, (SUM(ELCost*ELTax3*ELUnits)/" & ls_CostSum & ") as pELTax3, AVG(WUD) as pWUD "
                sql = sql & "FROM ExpenseLog WHERE ELBilled='L' AND ProjectID= ? AND ELPosted=-1  AND (ELDate BETWEEN "
                Select Case Session.Item("gs_DataProvider").ToString.ToUpper
                    Case "SQL"
                        sql = sql & "'" & dtTEStart & "' AND '" & dtTEEnd & "') "
                        sql = sql & " AND BRID = '{" & Session.Item("ManInv_SessionGUID").ToString & "}'"
                    Case Else
                        sql = sql & "#" & dtTEStart & "# AND #" & dtTEEnd & "#) "
                        sql = sql & " AND BRID = {guid {" & Session.Item("ManInv_SessionGUID").ToString & "}}"
                End Select
                If chkNonBilllableItems.Checked = False Or lb_FromBS Then
                    sql &= " AND (Elbillable=-1 or ElBillable = 1) "
                End If
                ' Grouping on ELBillable as well as ExpID keeps no-charge and billable entries of
                ' one expense apart, so each group takes just one branch of the loop.
                sql &= "GROUP BY ExpID, ELBillable "
                sql = sql & " ORDER BY MAX(ELDate);"
            End If


            ' The single ? placeholder is bound by position, so the one added parameter fills
            ' ProjectID whatever name it is given.
            dsCommand = New OleDbCommand(sql, Session.Item("cnGlobal"))
            dsCommand.Parameters.AddWithValue("ProjectID", txtProjectID.Text.Trim)
            ds = dsCommand.ExecuteReader()
            li_RowCount = 0
            ' Numbering continues from fi_RowNum, so expense rows follow any rows already added,
            ' such as time entries.
            li_RowCount = fi_RowNum
            lb_FirstRow = True
            Dim ls_Date As String
            lb_NoTaxChecked = False
            If gf_ExecuteQueryScalar("SELECT METNoItemTax FROM Project WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "'", Session("cnGlobal")) = -1 Then
                lb_NoTaxChecked = True
            End If
            While ds.Read()
                ' DateValue drops any time part. The "date - " prefix is left-padded to 19
                ' characters so that descriptions line up.
                If chkShowDates.Checked = True Then
                    ls_Date = Microsoft.VisualBasic.DateValue(ds.Item("pELDate")) & " - "
                    ls_Date = ls_Date.PadLeft(19, " "c)
                Else
                    ls_Date = ""
                End If
                ' Runs once, on the first record. ls_Text is still empty at this point, so the
                ' header description is just "Expenses" and fs_MIDescription gets an empty string.
                ' The header uses its own index, which moves the record rows down by one.
                If lb_FirstRow And lb_FromBS Then
                    lv_row = myTable.NewRow()
                    lv_row("Description") = ls_Text & "Expenses"
                    lv_row("Amount") = 0
                    lv_row("PercentComplete") = System.DBNull.Value
                    lv_row("Taxpercent") = 0
                    lv_row("TaxAmt") = 0
                    lv_row("ArrayNum") = li_RowCount
                    lv_row("ExpFlag") = False
                    lv_row("ItemRate") = 0
                    lv_row("ItemUnits") = 0
                    lv_row("ManInvItemID") = ""
                    lv_row("ManInvItemType") = 1
                    myTable.Rows.Add(lv_row)
                    fs_MIDescription.Item(li_RowCount) = ls_Text
                    InvoiceAmounts.Item(li_RowCount) = 0
                    fs_PercentComplete.Item(li_RowCount) = ""
                    InvoiceTaxRates.Item(li_RowCount) = 0
                    InvoiceTaxAmounts.Item(li_RowCount) = 0
                    InvoiceTotals.Item(li_RowCount) = 0
                    fd_MIPercentCompleteToTal.Item(li_RowCount) = 0
                    fb_ExpFlag.Item(li_RowCount) = False
                    li_RowCount = li_RowCount + 1
                    lb_FirstRow = False
                End If
                ls_Text = ls_Date & ds.Item("pElDescription")
                ' A no-charge entry still gets a row with zero amounts and its ExpID, so the grid
                ' and the lists stay in step with the record.
                If ds.Item("pElBillable") = 0 Then
                    lv_row = myTable.NewRow()
                    lv_row("Description") = ls_Text & " (No Charge)"
                    lv_row("Amount") = 0
                    lv_row("PercentComplete") = System.DBNull.Value
                    lv_row("Taxpercent") = 0
                    lv_row("TaxAmt") = 0
                    lv_row("TotalAmt") = 0
                    lv_row("ArrayNum") = li_RowCount
                    lv_row("ExpFlag") = True
                    lv_row("ManInvItemID") = ds.Item("pExpID") & ""
                    lv_row("ManInvItemType") = "0"
                    myTable.Rows.Add(lv_row)
                    fp_AddListEntry()
                    fs_MIDescription.Item(li_RowCount) = ls_Text
                    InvoiceAmounts.Item(li_RowCount) = 0
                    fs_PercentComplete.Item(li_RowCount) = ""
                    InvoiceTaxRates.Item(li_RowCount) = 0
                    InvoiceTaxAmounts.Item(li_RowCount) = 0
                    InvoiceTotals.Item(li_RowCount) = 0
                    fd_MIPercentCompleteToTal.Item(li_RowCount) = 0
                    fb_ExpFlag.Item(li_RowCount) = True
                    fs_ItemID.Item(li_RowCount) = ds.Item("pExpID") & ""
                    fs_ItemType.Item(li_RowCount) = "0"
                Else
                    Dim ld_Amt, ld_ProjTax As Double
                    ' Amount is cost times units times WUD, then raised by the markup percent when
                    ' it is not Null. For example, cost 50, 2 units, WUD 1 and markup 10 give 100
                    ' × 1.1 = 110.
                    ld_Amt = ds.Item("pElcost") * ds.Item("pELUnits")
                    ld_Amt = ld_Amt * ds.Item("pWUD")
                    If Not IsDBNull(ds.Item("pELMarkup")) Then ld_Amt = ld_Amt * (1 + (ds.Item("pELMarkup") / 100))
                    ' In grouped mode the tax percent is derived from the stored charge amount: a
                    ' charge of 121 on an amount of 110 gives (11 / 110) × 100 = 10. Otherwise the
                    ' three tax columns are added, and a Null column is skipped because its
                    ' ToString is empty.
                    If chkGroupbyItem.Checked And ld_Amt <> 0 Then
                        ld_ProjTax = (((ds.Item("pELChgAmt") - ld_Amt) / ld_Amt) * 100)
                    Else
                        ld_ProjTax = 0
                        If ds.Item("pElTax1").ToString <> "" Then
                            ld_ProjTax = ld_ProjTax + ds.Item("pElTax1")
                        End If
                        If ds.Item("pElTax2").ToString <> "" Then
                            ld_ProjTax = ld_ProjTax + ds.Item("pElTax2")
                        End If
                        If ds.Item("pElTax3").ToString <> "" Then
                            ld_ProjTax = ld_ProjTax + ds.Item("pElTax3")
                        End If
                    End If
                    Dim ld_ITax As Double
                    ' Tax is percent × 0.01 × amount, so 10% of 110 is 11. Converting back gives
                    ' 11 / 110 × 100 = 10 again, and the percent is forced to 0 when the amount is
                    ' 0, so no division by zero happens.
                    ld_ITax = ld_ProjTax * 0.01 * ld_Amt
                    If ld_Amt = 0 Then
                        ld_ProjTax = 0
                    Else
                        ld_ProjTax = ((ld_ITax) / ld_Amt) * 100
                    End If

                    lv_row = myTable.NewRow()

                    ' FormatNumber with default arguments rounds to the regional default number of
                    ' decimals and returns text, which becomes a Double again on assignment. The
                    ' row and the lists therefore hold the rounded amount and tax.
                    ld_Amt = FormatNumber(ld_Amt, , , , )
                    ld_ITax = FormatNumber(ld_ITax, , , , )

                    lv_row("Description") = ls_Text
                    lv_row("Amount") = ld_Amt
                    lv_row("PercentComplete") = System.DBNull.Value
                    ' The displayed tax percent uses the session's No_Decimals setting instead of
                    ' the default rounding.
                    lv_row("Taxpercent") = FormatNumber(ld_ProjTax, Session("No_Decimals"), , , )
                    lv_row("TaxAmt") = ld_ITax
                    ' The row total adds the rounded amount and the rounded tax, matching
                    ' InvoiceTotals below.
                    lv_row("TotalAmt") = lv_row("Amount") + ld_ITax
                    lv_row("ArrayNum") = li_RowCount
                    lv_row("ExpFlag") = True
                    lv_row("ManInvItemID") = ds.Item("pExpID") & ""
                    lv_row("ManInvItemType") = "0"
                    myTable.Rows.Add(lv_row)
                    fp_AddListEntry()
                    ' The row is already in the table, but it is the same DataRow object, so rate
                    ' and units set now still appear in the table. In grouped mode the rate is the
                    ' weighted average cost.
                    lv_row("ItemRate") = ds.Item("pElCost")
                    fd_Rate(li_RowCount) = ds.Item("pElCost")
                    lv_row("ItemUnits") = ds.Item("pELUnits")
                    fd_Units(li_RowCount) = ds.Item("pELUnits")
                    fs_MIDescription.Item(li_RowCount) = ls_Text
                    ' fd_MIPercentCompleteToTal takes the full amount because expense rows have no
                    ' percent-complete value.
                    InvoiceAmounts.Item(li_RowCount) = ld_Amt
                    fs_PercentComplete.Item(li_RowCount) = ""
                    InvoiceTaxRates.Item(li_RowCount) = ld_ProjTax
                    InvoiceTaxAmounts.Item(li_RowCount) = ld_ITax
                    InvoiceTotals.Item(li_RowCount) = ld_Amt + ld_ITax
                    fd_MIPercentCompleteToTal.Item(li_RowCount) = ld_Amt
                    fb_ExpFlag.Item(li_RowCount) = True
                    fs_ItemID.Item(li_RowCount) = ds.Item("pExpID") & ""
                    fs_ItemType.Item(li_RowCount) = "0"
                End If
                ' Every record uses one index, in either branch, so the row's ArrayNum and the
                ' list index stay equal.
                li_RowCount = li_RowCount + 1
            End While
            ' fi_RowNum and fi_LastRowNum move forward only after the reader is fully read. Any
            ' exception is passed on to the caller.
            fi_RowNum = li_RowCount
            fi_LastRowNum = fi_RowNum
        Catch ex As Exception
            Throw
        Finally
            ' Closing the reader here frees the session's shared connection for the next command,
            ' even when an exception was rethrown.
            If Not ds Is Nothing Then ds.Close()
            If Not dsCommand Is Nothing Then dsCommand.Dispose()
            lv_row = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole grid for the current project and date range. It saves the current client
    ''' IDs around fp_ResetGlobalVariables and restores them afterwards, then marks records, fills
    ''' the grid and shows a message when nothing billable was found.
    ''' </summary>
    Private Sub AutoFill()
        Dim ls_CliID, ls_CliConID As String
        If txtProjectID.Text.Trim = "" Then Exit Sub

        ddEstimate.SelectedValue = ""
        ddBudget.SelectedValue = ""
        ' The table is taken from Session and cleared so the rebuild starts empty. It is stored
        ' back after the populate calls.
        myTable = Session.Item("MInvmyTable")
        myTable.Clear()
        ls_CliID = fs_CurrClientID
        ls_CliConID = fs_CurrCliConID
        fp_ResetGlobalVariables(True)
        fp_ShowAvailableRetainer()
        fs_CurrClientID = ls_CliID
        fs_CurrCliConID = ls_CliConID
        Try
            cmdRefresh.Enabled = False
            lnkRefresh.Enabled = False
            Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
            If (Session.Item("BR_TEDProjectID") = "") Then Exit Sub
            Dim dtTEStart, dtTEEnd, sql As String
            dtTEStart = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            dtTEEnd = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = 0
            dtTEStart = MakeUSDATE(dtTEStart, False)
            dtTEEnd = MakeUSDATE(dtTEEnd, False)
            ' After a visit to a detail page fb_IsTEELEdited is True, so the records are not
            ' marked again and edits made there are kept. Setting the processed flags to -1 tells
            ' fp_TD_Click, fp_ED_Click and ff_process that the marking has already been done.
            If Not fb_IsTEELEdited Then
                fp_ProcessTEELforN()
                fi_CurrTEProcessed = -1
                fp_CurrTEProcessedForL(dtTEStart, dtTEEnd)
                fi_CurrExpProcessed = -1
                fp_CurrExpProcessedForL(dtTEStart, dtTEEnd)
            End If
            fb_IsTEELEdited = False
            ' Order matters: time rows come first, then expense rows (no header, billable filter
            ' as per the checkbox), then manual items. Each call continues from fi_RowNum.
            fp_PopupateGridTE(False)
            fp_PopupateGridEL()
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
            Session.Item("MInvmyTable") = myTable
            Dim li_RowCount As Integer
            li_RowCount = myTable.Rows.Count - 1
            ' fi_LastRowNum, as left by the populate calls, decides whether the "no records" alert
            ' is shown.
            If fi_LastRowNum <= 0 Then
                Dim ls_Message As String
                ls_Message = ("There are no approved billable time or expense records for this " & Session.Item("gs_Project_CusLabels_0") & " for the selected date range.")
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ls_Message & "') </script>")
            End If
            fs_getSelProjectDetail()
            fp_CalcArrayTotsLoop()
            ' Journal rows still carrying the placeholder LinkID are deleted here. ff_process
            ' instead relinks them to the invoice number.
            If fb_DeleteJournalEntries Then
                sql = "DELETE FROM ProjectJournal WHERE LinkID Like 'ManInv{}'"
                gf_ExecuteQuery(Session("cnGlobal"), sql)
                fb_DeleteJournalEntries = False
            End If
            cmdRefresh.Enabled = True
            lnkRefresh.Enabled = True
            mskMisc.Focus()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "ErrMessage", "<script language=Javascript> alert('The invoice data could not be loaded completely. Please try again.') </script>")
        Finally
            cmdRefresh.Enabled = True
            lnkRefresh.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Saves the page state in Session and redirects to TEDetails.aspx. If time entries are not yet
    ''' marked (flag not -1), they are marked with an empty date range first. On Error GoTo L0 sends
    ''' any error to the end of the method without a message.
    ''' </summary>
    Private Sub fp_TD_Click()
        fb_TEDetailsClicked = True
        On Error GoTo L0
        If Trim(txtProjectID.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Please Select a " & Session.Item("gs_Project_CusLabels_0") & "  to view its Details'); </script>")
            Exit Sub
        Else
            Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
            If fi_CurrTEProcessed = -1 Then
            Else
                fp_CurrTEProcessedForL("", "")
                fi_CurrTEProcessed = -1
            End If
            If Not Session.Item("BR_TEDProjectID") Is Nothing Then
                Session("ReturnURL") = "ManualInvoice.aspx"
                Session("TEDetails_SessionGUID") = Session.Item("ManInv_SessionGUID")
                fb_IsTEELEdited = True
                Session("TEProjID") = txtProjectID.Text.Trim
                Session("TEInvNO") = txtInv.Text.Trim
                Session("TEInvNoBraces") = txtInv.Attributes("InvNoWithBraces")
                Session("TECustomInvNo") = txtInv.Attributes("CustomInvoiceNumber")
                Dim dtTEStart, dtTEEnd As String
                dtTEStart = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
                dtTEEnd = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
                Session("TEdtFrom") = dtTEStart
                Session("TEdtTo") = dtTEEnd
                Session("Clientaddress") = lblClient.Text.Trim & ""
                Session("MIClientRet") = txtClientRetainer.Text.Trim
                Session("MIProjRetAva") = txtRetAva.Text.Trim
                Session("chkNonBilllableItems") = chkNonBilllableItems.Checked
                Session("chkShowDates") = chkShowDates.Checked
                Session("TransID") = ddInvNum.SelectedValue
            End If
            ' Redirect with False does not end the response, so the rest of the page lifecycle
            ' still runs after this call.
            Response.Redirect("TEDetails.aspx", False)
        End If
L0:
    End Sub

    ''' <summary>
    ''' Same steps as fp_TD_Click, but for expense entries: it checks fi_CurrExpProcessed, stores
    ''' ExpDetails_SessionGUID and redirects to ExpDetails.aspx.
    ''' </summary>
    Private Sub fp_ED_Click()
        fb_ELDetailsClicked = True
        On Error GoTo L0
        If Trim(txtProjectID.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Please Select a " & Session.Item("gs_Project_CusLabels_0") & "  to view its Details'); </script>")
            Exit Sub
        Else
            Session("BR_TEDProjectID") = Trim(txtProjectID.Text)
            If fi_CurrExpProcessed = -1 Then
            Else
                fp_CurrExpProcessedForL("", "")
                fi_CurrExpProcessed = -1
            End If
            If Not Session.Item("BR_TEDProjectID") Is Nothing Then
                Session("ReturnURL") = "ManualInvoice.aspx"
                Session("ExpDetails_SessionGUID") = Session.Item("ManInv_SessionGUID")
                fb_IsTEELEdited = True
                Session("TEProjID") = txtProjectID.Text.Trim
                Session("TEInvNO") = txtInv.Text.Trim
                Session("TEInvNoBraces") = txtInv.Attributes("InvNoWithBraces")
                Session("TECustomInvNo") = txtInv.Attributes("CustomInvoiceNumber")
                Dim dtTEStart, dtTEEnd As String
                dtTEStart = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
                dtTEEnd = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
                Session("TEdtFrom") = dtTEStart
                Session("TEdtTo") = dtTEEnd
                Session("Clientaddress") = lblClient.Text.Trim & ""
                Session("MIClientRet") = txtClientRetainer.Text.Trim
                Session("MIProjRetAva") = txtRetAva.Text.Trim
                Session("TransID") = ddInvNum.SelectedValue
                Session("chkNonBilllableItems") = chkNonBilllableItems.Checked
                Session("chkShowDates") = chkShowDates.Checked
                Response.Redirect("ExpDetails.aspx", False)
            End If
        End If
L0:
    End Sub
    ''' <summary>
    ''' Only validates: without a project it alerts and focuses the field. With a non-empty balance
    ''' due it calls DiablePageControls(False). Any exception is discarded without a message.
    ''' </summary>
    Protected Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        Try
            If txtProjectID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session.Item("gs_Project_CusLabels_0") & " and other details before processing/Printing an invoice.')</script>")
                txtProjectID.Focus()
            Else
                If lblBalDue.Text.Trim <> "" Then
                    DiablePageControls(False)
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns False on every early exit and True once the invoice has been added. An existing
    ''' invoice number is accepted only when it matches the invoice selected in ddInvNum. That
    ''' invoice is then reversed first, and a failed reversal stops processing.
    ''' </summary>
    Private Function ff_process(ByVal ConfirmStatus As Boolean)
        ff_process = False
        If ff_DupeInv() = True Then
            Dim lb_AlertMsg As Boolean
            If ddInvNum.SelectedItem Is Nothing Then
                lb_AlertMsg = True
            Else
                If txtInv.Text.Trim <> ddInvNum.SelectedItem.Text Then
                    lb_AlertMsg = True
                End If
            End If
            If lb_AlertMsg Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script>alert('Duplicate invoice number. Please enter a different invoice number.')</script>")
                Exit Function
            End If
            If fp_ReverseInvoice(txtInv.Text.Trim) = False Then
                Exit Function
            End If
        End If
        If Trim(txtProjectID.Text) = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script>alert('You must enter a " & Session.Item("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
            txtProjectID.Focus()
            Exit Function
        End If

        ' Without confirmation both flags are set to -1, so the marking steps below are skipped.
        ' With confirmation, any set still at 0 is marked with an empty date range before the
        ' invoice is added.
        If ConfirmStatus = False Then
            fi_CurrTEProcessed = -1
            fi_CurrExpProcessed = -1
        End If

        If fi_CurrTEProcessed = 0 Then
            fp_CurrTEProcessedForL("", "")
            fi_CurrTEProcessed = -1
        End If
        If fi_CurrExpProcessed = 0 Then
            fp_CurrExpProcessedForL("", "")
            fi_CurrExpProcessed = -1
        End If
        fp_AddNewInv()
        Dim sql As String
        Dim lb_Logged As Boolean = False
        ' Placeholder journal rows are relinked to the invoice number. When any rows change, the
        ' event log entry is written here, and lb_Logged stops a second entry at the end.
        If fb_DeleteJournalEntries Then
            sql = "UPDATE ProjectJournal SET LinkID='" & txtInv.Text.Replace("'", "''") & "' WHERE LinkID='ManInv{}'"
            If gf_ExecuteQuery(Session("cnGlobal"), sql) > 0 Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Manual Invoice", "Bill", txtProjectID.Text)
                lb_Logged = True
            End If
        End If
        ff_process = True
        ' The stored invoice number moves on only when the user kept the proposed number, compared
        ' after stripping braces from InvNoWithBraces. With custom numbering the
        ' CustomInvoiceNumber attribute is written to Project.InvNum; otherwise
        ' gp_UpdateInvoiceNum handles the "INV" sequence.
        If Session.Item("CustomInvoiceNumber") = True Then
            If txtInv.Text.Trim = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim Then
                sql = "Update Project Set InvNum='" & txtInv.Attributes("CustomInvoiceNumber") & "' WHERE ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
                gf_ExecuteQuery(Session("cnGlobal"), sql)
            End If
        Else
            If txtInv.Text.Trim = txtInv.Attributes("InvNoWithBraces").Replace("{", "").Replace("}", "").Trim Then
                gp_UpdateInvoiceNum(Session, "INV", txtInv.Attributes("InvNoWithBraces"))
            End If
        End If
        ' A logging failure is ignored, so it cannot change the already set result.
        Try
            If Not lb_Logged Then
                WriteToEventLogFile(Session("gs_UserID").ToString, "Manual Invoice", "Bill", txtProjectID.Text)
            End If
        Catch ex As Exception
        End Try
    End Function

End Class
End Namespace
