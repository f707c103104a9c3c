Imports System.Data.OleDb
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page


#Region "  Web Form Designer Generated Code  "

#End Region

    ''' <summary>
    ''' Saves a manual invoice for the project in txtProjectID. It inserts the filled line items
    ''' into ManInvDetail and one header row into TransactionTable, all sharing a new transaction
    ''' GUID. When a paid-today amount is given, it also inserts a Payment row and a second
    ''' TransactionTable row linked to that payment. It then runs the time-entry and expense
    ''' processing routines, links a billing schedule entry through fp_AssocBillSched, may mark the
    ''' project Completed, and computes totals. One OleDbCommand, cmdTmp, serves as the
    ''' SelectCommand for every adapter, so each Fill and builder must follow the CommandText it
    ''' needs. fp_AssocBillSched writes only when the page field fi_CurrBSProcessed is True, and it
    ''' clears that flag.
    ''' </summary>
    Private Sub fp_AddNewInv()
        Dim cmdPrimary As New OleDbDataAdapter
        Dim cmdPay As New OleDbDataAdapter
        Dim cmdTranTable As New OleDbDataAdapter
        Dim dstManualWork As DataSet = New DataSet
        Dim cbManual As OleDbCommandBuilder = Nothing
        Dim cbPay As OleDbCommandBuilder = Nothing
        Dim cbTranTable As OleDbCommandBuilder = Nothing
        Dim cmdTmp As OleDbCommand = New OleDbCommand
        Dim ld_Date As DateTime = Now
        ' Starts as today's date and is replaced below by the date picked in the three dropdowns;
        ' that date is used as InvoiceDate and PayDate.
        Dim TransactionDate As Date = ld_Date.ToShortDateString
        Dim li_Loop As Int16
        Dim strSQL As String
        Dim drPrimary As DataRow

        '****************************************************
        '   Code added to support international date formats
        Try
            ' Any conversion error is rethrown here, before any database write, so a bad date
            ' aborts the whole save.
            TransactionDate = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        Catch ex As Exception
            Throw
        End Try

        '   End international date code
        '****************************************************

        Try
            'Initialize dataadapters
            cbManual = New OleDbCommandBuilder(cmdPrimary)
            ' Each OleDbCommandBuilder builds the INSERT for its adapter from that adapter's
            ' SelectCommand, so each builder is created again right after its table is filled.
            cbPay = New OleDbCommandBuilder(cmdPay)
            cbTranTable = New OleDbCommandBuilder(cmdTranTable)

            Dim li_Sign1, li_Sign2 As Int16
            li_Sign1 = -1
            li_Sign2 = -1

            ' Blank money fields become a formatted zero so the CType(..., Decimal) calls below
            ' get a value; the paid-today tests at 177 and 273 compare against this same
            ' FormatCurrency("0") text.
            If mskPaidToday.Text = "" Then
                mskPaidToday.Text = FormatCurrency("0")
            End If
            If mskMisc.Text = "" Then
                mskMisc.Text = FormatCurrency("0")
            End If
            If mskDisc.Text = "" Then
                mskDisc.Text = FormatCurrency("0")
            End If
            If mskRetainer.Text = "" Then
                mskRetainer.Text = FormatCurrency("0")
            End If
            If txtRetainage.Text = "" Then
                txtRetainage.Text = FormatCurrency("0")
            End If
            If txtServiceAmt.Text = "" Then
                txtServiceAmt.Text = FormatCurrency("0")
            End If
            If txtServiceTaxAmt.Text = "" Then
                txtServiceTaxAmt.Text = FormatCurrency("0")
            End If
            If txtExpAmt.Text = "" Then
                txtExpAmt.Text = FormatCurrency("0")
            End If
            If txtExpTaxAmt.Text = "" Then
                txtExpTaxAmt.Text = FormatCurrency("0")
            End If
            If lblTotal.Text = "" Then
                lblTotal.Text = FormatCurrency("0")
            End If

            ' cmdTmp is shared: it becomes the SelectCommand of cmdTranTable here, of cmdPrimary
            ' next, and of cmdPay later, so changing CommandText changes what every adapter
            ' selects.
            With cmdTmp
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                cmdTranTable.SelectCommand = cmdTmp
            End With

            'Get Manual Invoice Detail rows
            strSQL = "SELECT * FROM ManInvDetail;"
            cmdTmp.CommandText = strSQL
            cmdPrimary.SelectCommand = cmdTmp

            If Not dstManualWork.Tables("ManInv") Is Nothing Then
                dstManualWork.Tables("ManInv").Clear()
            End If

            ' The SELECT has no WHERE, so every existing ManInvDetail row is loaded; the table
            ' gives NewRow its schema and gives the builder its columns.
            cmdPrimary.Fill(dstManualWork, "ManInv")
            cbManual = New OleDbCommandBuilder(cmdPrimary)

            fp_AddListEntry()

            Dim ln_LineCnt As Int32 = 0
            ' This one GUID ties every detail row, the header row, the billing schedule update and
            ' fp_CalcInvTotals together.
            Dim lg_tmpID As Guid = Guid.NewGuid

            'Add Manual Invoice Detail Rows
            For li_Loop = 0 To fs_MIDescription.Count - 1
                'Don't save if all fields on line are empty
                If fs_MIDescription(li_Loop).ToString.Trim = "" _
                    And fs_ItemID(li_Loop).ToString.Trim = "" _
                    And InvoiceAmounts(li_Loop).ToString.Trim = "" _
                    And fs_PercentComplete(li_Loop).ToString.Trim = "" _
                    And InvoiceTotals(li_Loop).ToString.Trim = "0" Then
                    'do nothing if fields are blank
                Else
                    ' A line is skipped only when description, item ID, amount and percent are all
                    ' blank and the total is exactly "0"; a total of "0.00" with otherwise blank
                    ' fields is still saved.
                    drPrimary = dstManualWork.Tables("ManInv").NewRow()

                    drPrimary("ManInvDetailID") = Guid.NewGuid()
                    drPrimary("TransactionID") = lg_tmpID
                    drPrimary("ManInvDetailDesc") = fs_MIDescription(li_Loop) & ""
                    drPrimary("ItemUnits") = fd_Units(li_Loop)
                    drPrimary("ItemRate") = fd_Rate(li_Loop)
                    ' An empty item ID is stored as NULL rather than as an empty string; item
                    ' type, amount and percent are simply left unset when blank.
                    If fs_ItemID(li_Loop) = "" Then
                        drPrimary("ManInvItemID") = DBNull.Value
                    Else
                        drPrimary("ManInvItemID") = fs_ItemID(li_Loop) & ""
                    End If
                    If fs_ItemType(li_Loop) <> "" Then
                        drPrimary("ManInvItemType") = fs_ItemType(li_Loop)
                    End If
                    If CType(InvoiceAmounts(li_Loop), String) <> "" Then
                        drPrimary("ManInvDetailAmt") = CType(InvoiceAmounts(li_Loop), Decimal)
                    End If
                    If CType(fs_PercentComplete(li_Loop), String) <> "" Then
                        drPrimary("PercentComplete") = CType(fs_PercentComplete(li_Loop), Decimal)
                    End If
                    drPrimary("ManInvDetailTaxPerc") = InvoiceTaxRates(li_Loop)
                    drPrimary("ManInvDetailTaxAmt") = InvoiceTaxAmounts(li_Loop)
                    drPrimary("ManInvDetailTot") = CType(InvoiceTotals(li_Loop), Decimal)
                    drPrimary("ExpFlag") = fb_ExpFlag(li_Loop)
                    drPrimary("ManInvLineNum") = ln_LineCnt
                    ln_LineCnt = ln_LineCnt + 1

                    drPrimary("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                    dstManualWork.Tables("ManInv").Rows.Add(drPrimary)
                    ' Each row is inserted as soon as it is added; rows already written become
                    ' Unchanged, so every later Update inserts only the newest row.
                    cmdPrimary.Update(dstManualWork.Tables("ManInv"))
                End If
            Next


            'Get TransactionTable rows
            strSQL = "SELECT  TransactionTable.* FROM TransactionTable"

            'Set SQL property to dataadapter
            cmdTmp.CommandText = strSQL
            ' From here cmdTmp selects TransactionTable, so the cmdTranTable Fill below reads that
            ' table and the builder recreated at 158 matches its schema.
            cmdPrimary.SelectCommand = cmdTmp

            If Not dstManualWork.Tables("TransactionTable") Is Nothing Then
                dstManualWork.Tables("TransactionTable").Clear()
            End If
            cmdTranTable.Fill(dstManualWork, "TransactionTable")
            cbTranTable = New OleDbCommandBuilder(cmdTranTable)

            'Add new row to table
            drPrimary = dstManualWork.Tables("TransactionTable").NewRow()

            'Assign values to new row
            drPrimary("TransactionID") = lg_tmpID

            ' The header gets the current moment as TransactionDate and the chosen date as
            ' InvoiceDate; the payment row at 313 reverses these.
            drPrimary("TransactionDate") = Now
            drPrimary("InvoiceDate") = TransactionDate
            drPrimary("ProjectID") = Trim(Me.txtProjectID.Text.Trim) & ""
            drPrimary("ServiceAmt") = CType(txtServiceAmt.Text, Decimal)
            drPrimary("RetainageAmount") = CType(txtRetainage.Text, Decimal)
            drPrimary("TransactionInvBillAmt") = CType(lblTotal.Text, Decimal)
            ' The project's MessageOnInvoice is copied onto the invoice; a blank result is stored
            ' as NULL.
            strSQL = "SELECT MessageOnInvoice FROM Project Where ProjectID='" & Replace(Trim(txtProjectID.Text), "'", "''") & "'"
            drPrimary("MessageOnInvoice") = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            If drPrimary("MessageOnInvoice").ToString.Trim = "" Then
                drPrimary("MessageOnInvoice") = DBNull.Value
            End If
            ' "B" is set when a paid-today amount was entered, otherwise "Y"; the same test at 273
            ' decides whether payment rows are written.
            If mskPaidToday.Text <> FormatCurrency("0") Then
                drPrimary("TransactionInvSendBillFlag") = "B"
            Else
                drPrimary("TransactionInvSendBillFlag") = "Y"
            End If
            drPrimary("InvSendStatementFlag") = "Y"
            drPrimary("TransactionInvNum") = Trim(txtInv.Text) & ""
            ' The manual-invoice header is stored with -1 here; the payment transaction row at 323
            ' gets 0.
            drPrimary("TransactionManInv") = -1
            drPrimary("TransactionManInvMiscAmt") = CType(mskMisc.Text, Decimal)
            drPrimary("TransactionManInvPaidToday") = CType(mskPaidToday.Text, Decimal)
            drPrimary("TransactionInvDiscount") = CType(mskDisc.Text, Decimal)
            drPrimary("InvRetainerAmtApplied") = CType(mskRetainer.Text, Decimal)
            drPrimary("MainServiceTaxAmt") = CType(txtMST.Text, Decimal)
            drPrimary("MainExpenseTaxAmt") = CType(txtMET.Text, Decimal)
            drPrimary("Fixedfee") = CType(txtFixedFee.Text.Trim, Decimal)
            ' The pending CRA/PRA values are copied into this header and then reset to 0, so the
            ' next save does not reuse them.
            drPrimary("CRA") = fi_CurrentCRA
            drPrimary("PRA") = fi_CurrentPRA
            fi_CurrentCRA = 0
            fi_CurrentPRA = 0
            If Trim(fs_CurrClientID) <> "" Then
                drPrimary("ClientID") = fs_CurrClientID
            End If
            If Trim(fs_CurrCliConID) <> "" Then
                drPrimary("CliConID") = fs_CurrCliConID
            End If

            drPrimary("ServiceTaxAmt") = CType(txtServiceTaxAmt.Text, Decimal)

            drPrimary("ExpAmt") = CType(txtExpAmt.Text, Decimal)
            drPrimary("ExpTaxAmt") = CType(txtExpTaxAmt.Text, Decimal)

            drPrimary("IsDraft") = 0
            drPrimary("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

            '***************************************************************
            ' Add Term and Currency fields based on Project value
            Dim selRow As DataRow() = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Replace(Me.txtProjectID.Text.Trim, "'", "''") & "'")

            ' Term and currency come from the project table cached in Session("MInvdtProject");
            ' with no project ID or no matching row, both become Guid.Empty.
            If Me.txtProjectID.Text.Trim <> "" AndAlso selRow.Length > 0 Then
                If Not IsDBNull(selRow(0).Item("TermID")) Then
                    fg_TermID = selRow(0)("TermID")
                Else
                    fg_TermID = Guid.Empty
                End If
                If Not IsDBNull(selRow(0).Item("CurrencyID")) Then
                    fg_CurID = selRow(0)("CurrencyID")
                Else
                    fg_CurID = Guid.Empty
                End If
            Else
                fg_TermID = Guid.Empty
                fg_CurID = Guid.Empty
            End If
            ' TermID is written only for a non-empty GUID; an empty one leaves the column unset.
            If fg_TermID.ToString <> "00000000-0000-0000-0000-000000000000" Then
                drPrimary("TermID") = fg_TermID
            End If

            'Currency
            Dim current_multiplier As Single
            Dim data_format As String
            ' The currency multiplier and data format are returned ByRef for the project's
            ' currency ID and stored on the header.
            fp_subGetCurMF(fg_CurID.ToString, current_multiplier, data_format)
            drPrimary("CurrentMultiplier") = current_multiplier
            drPrimary("CurrencyDataFormat") = data_format
            ' The FRMBILLREV_USEMEMO2 setting picks which memo column receives txtMemo.
            Dim lb_UseMemo2 As Boolean = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "0", False, "")
            If lb_UseMemo2 Then
                drPrimary("TransactionMemo2") = txtMemo.Text.Trim
            Else
                drPrimary("TransactionMemo") = txtMemo.Text.Trim
            End If
            ' Both memo columns are checked because the unused one is still DBNull, whose ToString
            ' is empty, so it stays NULL; a blank memo in the used column also becomes NULL.
            If drPrimary("TransactionMemo").ToString.Trim = "" Then
                drPrimary("TransactionMemo") = DBNull.Value
            End If
            If drPrimary("TransactionMemo2").ToString.Trim = "" Then
                drPrimary("TransactionMemo2") = DBNull.Value
            End If

            drPrimary("RetainageAmount") = CType(txtRetainage.Text, Decimal)

            ' The sum covers only rows already saved for the project, so this invoice's retainage
            ' is excluded: earlier retainage of 100 and 50 gives 150 whatever txtRetainage holds.
            ' An empty result is stored as 0.
            Dim sAmt As String = gf_ExecuteQueryScalar("SELECT SUM(RetainageAmount) FROM TransactionTable WHERE ProjectID='" & Replace(txtProjectID.Text.Trim, "'", "''") & "'", Session("cnGlobal"))
            drPrimary("CalcRetainageAmtToDate") = IIf(sAmt.Trim = "", 0, sAmt)

            drPrimary("TransactionJointInv") = 0

            'Add employee ID to transaction table.
            drPrimary("EmployeeID") = Session("gs_UserID").ToString()
            drPrimary("isLateFeeInvoice") = 0

            'Add new row to dataset
            dstManualWork.Tables("TransactionTable").Rows.Add(drPrimary)
            ' The header is inserted now so the payment transaction added later only needs a new
            ' row in the same DataTable.
            cmdTranTable.Update(dstManualWork.Tables("TransactionTable"))

            'save ID
            fg_CurrTransID = lg_tmpID

            ' Add an entry in Pay table for Manual Invoice Paid Today
            Dim lg_NewPayID As Guid
            ' When a paid-today amount exists, a Payment row and a matching TransactionTable row
            ' carrying its PayID are created.
            If mskPaidToday.Text <> FormatCurrency("0") Then
                'Get PAY rows
                strSQL = "SELECT Payment.* FROM Payment;"

                'Set SQL property to dataadapter
                cmdTmp.CommandText = strSQL
                cmdPay.SelectCommand = cmdTmp

                If Not dstManualWork.Tables("Pay") Is Nothing Then
                    dstManualWork.Tables("Pay").Clear()
                End If
                cmdPay.Fill(dstManualWork, "Pay")
                cbPay = New OleDbCommandBuilder(cmdPay)

                'Add new row to table
                drPrimary = dstManualWork.Tables("Pay").NewRow()

                'Assign values to new row
                drPrimary("PayID") = Guid.NewGuid()
                drPrimary("PayDate") = TransactionDate
                drPrimary("PayAmt") = CType(mskPaidToday.Text, Decimal)
                drPrimary("PayMemo") = "MANUAL INVOICE"
                drPrimary("ClientID") = fs_CurrClientID
                ' The modification date recorded on the payment is the invoice date, not today.
                drPrimary("PayLastModifiedOn") = TransactionDate
                drPrimary("PayRetainer") = 0
                drPrimary("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                drPrimary("PayMethod") = "5"

                'Add new row to dataset
                dstManualWork.Tables("Pay").Rows.Add(drPrimary)
                cmdPay.Update(dstManualWork.Tables("Pay"))

                With dstManualWork.Tables("Pay")
                    ' The new payment is the last row of the Pay table, because Fill loaded the
                    ' existing rows first and Rows.Add appends.
                    lg_NewPayID = .Rows(.Rows.Count - 1)("PayID")
                End With
                'Add in transaction row for the newly created payment.
                'Create new row in TranactionTable
                drPrimary = dstManualWork.Tables("TransactionTable").NewRow()
                'Assign values to new row
                drPrimary("TransactionID") = Guid.NewGuid
                ' The payment transaction gets the invoice number and project of this invoice so
                ' it is applied against it.
                drPrimary("TransactionDate") = TransactionDate
                drPrimary("InvoiceDate") = Now
                drPrimary("ProjectID") = Trim(txtProjectID.Text) & ""
                drPrimary("TransactionInvSendBillFlag") = "B"
                drPrimary("PayID") = lg_NewPayID
                drPrimary("TransactionPayAmtApplied") = CType(mskPaidToday.Text, Decimal)
                drPrimary("TransactionInvNum") = Trim(txtInv.Text) & ""
                drPrimary("TransactionPayLateFeeRecd") = 0
                drPrimary("ClientID") = fs_CurrClientID & ""
                drPrimary("TransactionJointInv") = 0
                drPrimary("TransactionManInv") = 0
                drPrimary("LastUpdated") = CDate(TimeZone.CurrentTimeZone.ToUniversalTime(Now))
                If lb_UseMemo2 Then
                    drPrimary("TransactionMemo2") = IIf(txtMemo.Text.Trim = "", DBNull.Value, txtMemo.Text.Trim)
                Else
                    drPrimary("TransactionMemo") = IIf(txtMemo.Text.Trim = "", DBNull.Value, txtMemo.Text.Trim)
                End If

                'Add new row to dataset
                dstManualWork.Tables("TransactionTable").Rows.Add(drPrimary)
                ' The header row is already Unchanged after the earlier Update, so this call
                ' inserts only the payment transaction.
                cmdTranTable.Update(dstManualWork.Tables("TransactionTable"))
            End If
            'Auto-bill TE and Exp invoices that are being processed on this invoice
            fp_TEProcessedForB()
            ' These run after all rows are saved, and fp_AssocBillSched gets the new transaction
            ' ID.
            fp_ExpProcessedForB()
            'Associate bill sched entry with main invoice if wants to.
            fp_AssocBillSched(lg_tmpID)
            'Check if project needs to be auto-completed
            Dim ls_projectID As String
            Dim ProjBilledAmount As String
            Dim ProjConAmount As String

            ls_projectID = Trim(txtProjectID.Text.Trim())
            ' With FRMBILLREV_AUTO_COMPLETED set to "-1", billed service, which now includes this
            ' invoice, is compared with the contract amount of a project that is not yet
            ' Completed. For example, a contract of 10000 with 10000 billed marks the project
            ' Completed and shows an alert.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, "") = "-1" Then
                ProjBilledAmount = gf_ExecuteQueryScalar("SELECT SUM(TransactionTable.ServiceAmt) FROM TransactionTable where ProjectID ='" & Replace(ls_projectID, "'", "''") & "'", Session("cnGlobal"))
                ProjConAmount = gf_ExecuteQueryScalar("SELECT ProjectConAmt FROM Project where ProjectID ='" & Replace(ls_projectID, "'", "''") & "' AND  ProjectStatus <>'Completed'", Session("cnGlobal"))
                ' An empty contract result means the project is already Completed or not found; a
                ' contract amount of zero is also skipped.
                If Not ProjBilledAmount = "" And Not ProjConAmount = "" Then
                    If Decimal.Parse(ProjConAmount, Globalization.NumberStyles.Currency) > 0 Then
                        If Decimal.Parse(ProjBilledAmount, Globalization.NumberStyles.Currency) >= Decimal.Parse(ProjConAmount, Globalization.NumberStyles.Currency) Then
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID ='" & Replace(ls_projectID, "'", "''") & "'")
                            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('One or more of your " & Session("gs_Project_CusLabels_0").ToString() & "(s) have been billed 100% of the Contract Amount.'); </script>")
                        End If
                    End If
                End If
            End If
            'run report procedure.
            fp_CalcInvTotals(lg_tmpID, ls_projectID, dstManualWork.Tables("TransactionTable"))

        Catch ex As Exception
            Throw
        Finally

            cmdTmp.Dispose()
            cbManual.Dispose()
            cmdPrimary.Dispose()
            cbPay.Dispose()
            cmdPay.Dispose()
            drPrimary = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Finds the project's oldest unbilled billing schedule entry (lowest BSDBillNum with a NULL
    ''' TransactionID). When fi_CurrBSProcessed is True, it stamps that entry with the transaction
    ''' ID and status 'P' and clears the flag. Any exception is caught and discarded, so it never
    ''' reaches fp_AddNewInv.
    ''' </summary>
    Private Sub fp_AssocBillSched(ByRef transaction As Guid)
        Dim adpBillSched As OleDbDataAdapter
        Dim cbBillSched As New OleDbCommandBuilder(adpBillSched)
        Try
            'first get the b/s: the oldest unbilled record if any.  that hasn't been billed for.
            Dim sql As String
            Dim bsdID As String
            sql = "SELECT TOP 1 BSDCounter FROM BillingScheduleDetail "
            sql = sql & "WHERE ProjectID = '" & Replace(Trim(txtProjectID.Text.Trim), "'", "''") & "' AND (TransactionID IS NULL ) "
            sql = sql & "ORDER BY BSDBillNum;"
            bsdID = gf_ExecuteQueryScalar(sql, Session("cnGlobal"))
            ' The block is entered when an unbilled entry exists or when the flag is already set.
            If bsdID <> "" Or fi_CurrBSProcessed = True Then 'there are unprocessed b/s entries
                Dim msg As String
                msg = "There are unprocessed billing schedule entries associated with this " & vbLf
                msg = msg & "project. Would you like to associate this manual invoice with your " & vbLf
                msg = msg & "billing schedule?  WARNING: The amount specified in the manual invoice " & vbLf
                msg = msg & "takes precedent over the amount entered in the Billing Schedule. " & vbLf
                msg = msg & "This could effect fixed contract projects which are associated with " & vbLf
                msg = msg & "a billing schedule." & vbLf & vbLf
                Dim intPickedNo As Int16

                ' With the flag False, intPickedNo keeps its default of 0, so the test at 401
                ' fails and nothing is written.
                If fi_CurrBSProcessed = False Then
                Else
                    ' Setting 6 makes the update at 401 run, and clearing the flag stops the next
                    ' invoice from linking automatically.
                    intPickedNo = 6
                    fi_CurrBSProcessed = False
                End If

                If intPickedNo = 6 Then
                    ' Both GUIDs are written as brace-wrapped string literals inside the SQL text.
                    sql = "UPDATE BillingScheduleDetail SET TransactionID = '{" & transaction.ToString & "}', "
                    sql = sql & "BSDStatus = 'P' WHERE BSDCounter = '{" & bsdID & "}';"
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sql)
                End If
            End If

        Catch ex As Exception

        Finally
        End Try
    End Sub


End Class
End Namespace
