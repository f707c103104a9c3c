Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine 'the ReportDocument object is included in this namespace
Imports System.Configuration
Imports System.Drawing.Color
Imports System.Web.UI.WebControls


Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Returns True only after every delete and update below has run. A payment found on the
    ''' invoice returns False before anything is changed. Any runtime error jumps to L0 and also
    ''' returns False, leaving earlier statements in place. All statements share the one command
    ''' created on Session("cnGlobal").
    ''' </summary>
    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, ByVal Joint As Boolean, ByVal IsManualInv As Boolean) As Boolean
        On Error GoTo L0
        Dim ls_sql As String = String.Empty
        Dim ls_temp As String = String.Empty
        Dim ls_Where As String = String.Empty
        Dim ls_PayID As String = String.Empty
        Dim lObj_PayID As OleDbDataReader = Nothing
        Dim lObj_command As OleDbCommand = Nothing
        ff_Reverse = False
        ls_PayID = "SELECT TransactionTable.PayID FROM TRansactionTable "
        ' On SQL, PayID is converted to text before it is compared with '', so the empty-string
        ' test works on text. The other providers compare the column as stored.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ls_PayID += " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '') AND (TransactionTable.PayID Is Not Null) "
        Else
            ls_PayID += " WHERE ((TransactionTable.PayID <> '') AND (TransactionTable.PayID Is Not Null) "
        End If
        ' Doubling single quotes keeps the invoice number inside its literal; for example INV'7 is
        ' sent as INV''7.
        ls_PayID += " AND (TransactionTable.TransactionInvNum = '" & Replace(InvNum.Trim(), "'", "''") & "'));"
        lObj_command = New OleDbCommand(ls_PayID, Session("cnGlobal"))
        lObj_PayID = lObj_command.ExecuteReader()
        ' One row with a non-empty PayID is enough to block the reversal. The alert is shown and
        ' the function exits with the False set earlier.
        If lObj_PayID.Read Then
            ls_temp = "Invoice #:" & InvNum.Trim & " can not be edited because there are payments "
            ls_temp += "associated with this invoice."
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ls_temp) & "'); </script>")
            lObj_PayID.Close()
            lObj_PayID = Nothing
            lObj_command = Nothing
            Exit Function
        Else
            lObj_PayID.Close()
            lObj_PayID = Nothing
        End If
        If Joint = False Then
            ' JET needs the {guid {...}} literal. Guid.Parse puts the id into the hyphenated "D"
            ' form. A malformed id throws and lands in L0.
            If Session("gs_DataProvider") = "JET" Then
                'Dont use this for joint because see below.
                Dim ls_TransGuid As String = Guid.Parse(TransactionID.Trim()).ToString("D")
                ls_Where = " (TransactionID = {guid {" & ls_TransGuid & "}})"
                ls_temp = " WHERE (TransactionTable.TransactionID = {guid {" & ls_TransGuid & "}}) "
            Else
                ' Other providers match TransactionID as quoted text wrapped in braces.
                ls_Where = " (TransactionID = '{" & Replace(TransactionID.Trim(), "'", "''") & "}')"
                ls_temp = " WHERE (TransactionTable.TransactionID = '{" & TransactionID.Trim & "}') "
            End If
        ElseIf Joint = True Then
            'Adding when joined.
            ls_sql = "SELECT TransactionTable.TransactionID FROM TransactionTable WHERE TransactionInvNum = '" & Replace(InvNum.Trim, "'", "''") & "';"
            lObj_command.CommandText = ls_sql
            lObj_PayID = lObj_command.ExecuteReader()
            ' For a joint invoice, every transaction carrying this invoice number is ORed into one
            ' condition. Two rows a and b give "(TransactionID = '{a}') OR (TransactionID =
            ' '{b}')". With no rows, ls_Where stays empty, the statements below fail, and the
            ' function returns False through L0.
            While lObj_PayID.Read
                If ls_Where <> "" Then
                    ls_Where += " OR "
                End If
                ls_Where += "(TransactionID = '{" & lObj_PayID("TransactionID").ToString & "}')"
            End While
            lObj_PayID.Close()
            lObj_PayID = Nothing
            ls_temp = " WHERE (TransactionTable.TransactionInvNum = '" & Trim(InvNum) & "' "
            ls_temp += " AND (TransactionTable.PayID is Null))"
        End If
        ' Manual-invoice detail rows are deleted only for manual invoices. This runs before the
        ' transaction rows are removed and uses the same condition.
        If IsManualInv = True Then
            ls_sql = "DELETE FROM ManInvDetail " & " WHERE " & ls_Where & ";"
            'Execute Delete.
            lObj_command.CommandText = ls_sql
            lObj_command.ExecuteNonQuery()
        End If
        ' ls_Where already carries its own parentheses, so it can be placed straight after WHERE.
        ls_sql = "DELETE FROM TransactionTable " & " WHERE " & ls_Where & ";"
        'Execute Delete.
        lObj_command.CommandText = ls_sql
        lObj_command.ExecuteNonQuery()

        '2. Update BS.
        ls_sql = "UPDATE BillingScheduleDetail "
        ' Billing schedule lines that pointed at the removed transactions lose that link and their
        ' status.
        ls_sql += " SET TransactionID = Null, BSDStatus = Null "
        ls_sql += " WHERE (" & ls_Where & ");"

        'Execute Update
        lObj_command.CommandText = ls_sql
        lObj_command.ExecuteNonQuery()

        '3. Update ExpenseLog
        ls_sql = "UPDATE ExpenseLog "
        ' Expense log rows tied to the removed transactions go back to unbilled 'N'.
        ls_sql += " SET ELBilled = 'N', TransactionID = Null "
        ls_sql += " WHERE (" & ls_Where & ");"

        'Execute Update
        lObj_command.CommandText = ls_sql
        lObj_command.ExecuteNonQuery()

        '4. Update TimeEntry
        ls_sql = "UPDATE TimeEntry "
        ' Time entries tied to the removed transactions likewise return to bill status 'N'.
        ls_sql += " SET TEBillStatus = 'N', TransactionID = Null "
        ls_sql += " WHERE (" & ls_Where & ");"

        'Execute Update
        lObj_command.CommandText = ls_sql
        lObj_command.ExecuteNonQuery()

        ' Journal rows linked to the invoice number are relinked with a REV- prefix, so 1001
        ' becomes REV-1001.
        ls_sql = "UPDATE ProjectJournal Set LinkID='REV-" & Replace(InvNum.Trim, "'", "''") & "' WHERE LinkID='" & Replace(InvNum, "'", "''") & "'"

        'Execute Update
        lObj_command.CommandText = ls_sql
        lObj_command.ExecuteNonQuery()
        Dim ls_LastInvNum As String
        ' Braces are stripped from the stored last invoice number, and it is compared without
        ' regard to case. When the reversed invoice is that last number, gf_AutoIncrement is
        ' called on the LastInvNum counter.
        ls_LastInvNum = Replace(Replace(Session("LastInvNum").ToString, "{", ""), "}", "")
        If ls_LastInvNum.ToUpper = InvNum.ToUpper Then
            Call gf_AutoIncrement(Session("LastInvNum"), "LastInvNum", True, "INV")
        End If
        ff_Reverse = True
        lObj_command = Nothing
        Exit Function
' Resume Next lets cleanup go on even if the reader is Nothing or already closed. The function
' then returns False.
L0:
        On Error Resume Next
        If lObj_PayID.IsClosed = False Then
            lObj_PayID.Close()
        End If
        ff_Reverse = False
    End Function
    ''' <summary>
    ''' The image button and the link both run the same print preview.
    ''' </summary>
    Protected Sub cmdPreview_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPreview.Click
        fp_PrintManualInv("Preview")
    End Sub

    Protected Sub lnkPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPreview.Click
        fp_PrintManualInv("Preview")
    End Sub

    ''//   Called when the user selects a Billing Schedule
    Protected Sub ddBillingSchedule_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddBillingSchedule.SelectedIndexChanged
        ' Both a schedule and a project are required. Resetting fi_CurrBSProcessed to -1 marks no
        ' schedule as processed yet. The load panel's visibility is refreshed in every case.
        If ddBillingSchedule.Text.Trim <> "" And txtProjectID.Text.Trim <> "" Then
            fi_CurrBSProcessed = -1
            CreateInvoiceFromBS(ddBillingSchedule.Text.Trim, txtProjectID.Text.Trim)
        End If
        fp_SetPannelLoadFromVisible()
    End Sub

    ''//   Called when the user selects a Billing Schedule
    Private Sub CreateInvoiceFromBS(ByVal BSID As String, ByVal ProjectID As String)
        Dim ls_DateTE1 As String
        Dim ls_DateTE2 As String
        Dim ldec_TaxRate As Double = Nothing
        Dim FoundRows() As Data.DataRow
        Dim dblBSDAmount As Double
        Dim dblExpLogTotal As Double
        Dim siBSDInclExp As Short
        Dim siBSDInclExtra As Short
        Dim dblServiceTaxRate As Double
        Dim dblServiceTaxAmt As Double
        Dim BSDRetainerAppliedAmt As String
        Dim MyRow As DataRow
        Try
            ' Counters are reset before the grid is rebuilt for the chosen schedule.
            fi_CurrTEProcessed = 0
            fi_CurrExpProcessed = 0
            fi_CurrBSProcessed = -1
            ' The range comes from the day, month and year dropdowns. An impossible date makes
            ' CDate throw, which the Catch reports as an alert.
            ls_DateTE1 = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            ls_DateTE2 = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            ls_DateTE1 = MakeUSDATE(CDate(ls_DateTE1), False)
            ls_DateTE2 = MakeUSDATE(CDate(ls_DateTE2), False)
            ' Time entries and expenses are reprocessed for the range unless they were edited.
            ' Assigning True to these Integer fields stores -1. The flag is cleared afterwards, so
            ' the next selection reprocesses by default.
            If fb_IsTEELEdited = False Then
                Call fp_ProcessTEELforN()
                fi_CurrTEProcessed = True
                Call fp_CurrTEProcessedForL(ls_DateTE1, ls_DateTE2)
                fi_CurrExpProcessed = True
                Call fp_CurrExpProcessedForL(ls_DateTE1, ls_DateTE2)
            End If
            fb_IsTEELEdited = False
            Dim ls_SQL As String
            ' An empty MainServiceTax leaves ldec_TaxRate at 0, since Nothing for a Double is 0.
            ls_SQL = "SELECT MainServiceTax FROM Project WHERE ProjectID='" & Replace(ProjectID.Trim, "'", "''") & "'"
            Dim ls_TaxRate As String
            ls_TaxRate = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            If ls_TaxRate <> "" Then
                ldec_TaxRate = CType(ls_TaxRate, Double)
            End If

            Dim li_Counter As Integer = 0
            Call dtBS.Clear()
            dtBS = Session("MInvdtBS")
            ' Only the first matching schedule row is used. With no match, FoundRows(0) throws and
            ' the Catch shows the message.
            FoundRows = dtBS.Select("BSDBillNum='" & Replace(BSID.Trim, "'", "''") & "'")
            ' Appending "" turns DBNull into an empty string, so a null amount becomes "0".
            Dim pdBSDAmount As String = IIf(FoundRows(0).Item("BSDAmount") & "" = "", "0", FoundRows(0).Item("BSDAmount"))
            BSDRetainerAppliedAmt = IIf(FoundRows(0).Item("BSDRetainerAppliedAmt") & "" = "", "0", FoundRows(0).Item("BSDRetainerAppliedAmt"))
            If IsDBNull(FoundRows(0).Item("BSShowNotesonInv")) = False Then
                ' BSShowNotesonInv equal to -1 (True) copies the schedule notes into the memo.
                If FoundRows(0).Item("BSShowNotesonInv") = -1 Then
                    If IsDBNull(FoundRows(0).Item("BSDNotes")) = False Then
                        txtMemo.Text = FoundRows(0).Item("BSDNotes")
                    End If
                End If
            End If
            If IsDBNull(FoundRows(0).Item("BSDInclExp")) = False Then
                siBSDInclExp = FoundRows(0).Item("BSDInclExp")
            End If
            If IsDBNull(FoundRows(0).Item("BSDInclExtra")) = False Then
                siBSDInclExtra = FoundRows(0).Item("BSDInclExtra")
            End If

            dblBSDAmount = CDbl(pdBSDAmount)
            dblServiceTaxRate = 0
            dblServiceTaxAmt = 0
            dblExpLogTotal = ldec_TaxRate
            ' With a 1000 amount and an 8 percent project rate, this gives (1000 + 0) * 8 / 100 =
            ' 80.
            dblExpLogTotal = (dblBSDAmount + dblServiceTaxAmt) * dblExpLogTotal / 100
            'The Amount to be displayed in the "Add Manual Invoice" = BSDAmount + Tax
            If dblBSDAmount = 0 Then
                dblServiceTaxRate = 0
            Else
                dblServiceTaxRate = dblServiceTaxAmt / dblBSDAmount * 100
            End If
            ' FormatNumber rounds to the session's decimal count and returns text, which is
            ' converted back. With 2 decimals, 1234.567 becomes 1234.57.
            dblBSDAmount = FormatNumber(dblBSDAmount, Session("No_Decimals"), , , )
            dblServiceTaxAmt = FormatNumber(dblServiceTaxAmt, Session("No_Decimals"), , , )
            ' The session grid table is emptied, so the Services line becomes row 0.
            myTable = Session("MInvmyTable")
            myTable.Clear()


            'Create a new Data row and add it to the table
            MyRow = myTable.NewRow
            MyRow("Description") = "Services"
            ' A BSDInclExp of "0" clears the expense flag on both the grid row and fb_ExpFlag(0).
            If FoundRows(0).Item("BSDInclExp") = "0" Then
                MyRow("ExpFlag") = False
                fb_ExpFlag(0) = False
            Else
                MyRow("ExpFlag") = True
                fb_ExpFlag(0) = True
            End If
            MyRow("Amount") = dblBSDAmount
            MyRow("PercentComplete") = System.DBNull.Value
            MyRow("Taxpercent") = dblServiceTaxRate
            MyRow("TaxAmt") = dblServiceTaxAmt
            MyRow("TotalAmt") = dblBSDAmount + dblServiceTaxAmt
            MyRow("ArrayNum") = li_Counter
            MyRow("ManInvItemID") = System.DBNull.Value
            MyRow("ManInvItemType") = System.DBNull.Value

            myTable.Rows.Add(MyRow)

            ' These parallel arrays mirror the grid row at the same index, 0 for Services.
            fs_MIDescription.Item(li_Counter) = "Services"
            InvoiceAmounts.Item(li_Counter) = dblBSDAmount
            fs_PercentComplete.Item(li_Counter) = ""
            InvoiceTaxRates.Item(li_Counter) = dblServiceTaxRate
            InvoiceTaxAmounts.Item(li_Counter) = dblServiceTaxAmt
            InvoiceTotals.Item(li_Counter) = dblBSDAmount + dblServiceTaxAmt
            fd_MIPercentCompleteToTal.Item(li_Counter) = dblBSDAmount
            li_Counter = li_Counter + 1

            ' fi_RowNum now points at the next free index, 1. Time and expense rows added below
            ' continue from there.
            fi_RowNum = li_Counter
            fi_LastRowNum = fi_RowNum 'Setting Last one to the same just to keep these values updated

            'Add the time and expense entries.
            If siBSDInclExtra = 0 Then
                Call fp_PopupateGridTE(True)
            End If
            If siBSDInclExp = 0 Then
                Call fp_PopupateGridEL(True)
            End If

            ' The applied retainer is capped at the available balance. For example, 500 applied
            ' against 300 available shows 300. A non-numeric available value throws into the
            ' Catch.
            If CDbl(BSDRetainerAppliedAmt) > 0 Then
                If CDbl(BSDRetainerAppliedAmt) > CDbl(txtRetAva.Text) Then
                    mskRetainer.Text = txtRetAva.Text
                Else
                    mskRetainer.Text = BSDRetainerAppliedAmt
                End If
            Else
                mskRetainer.Text = 0
            End If
            ' Totals are recalculated only after every row is in place, and then the grid is
            ' rebound.
            fp_CalcArrayTotsLoop()
            Call fs_getSelProjectDetail()
            fp_PopulateManualInvoiceGrid(0, False)
        Catch ex As Exception
            ' The message is JavaScript-encoded, so quotes in it cannot break the alert script.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & System.Web.HttpUtility.JavaScriptStringEncode(ex.Message) & "'); </script>")
        Finally
            MyRow = Nothing
        End Try
    End Sub

    ''//   Called when the user clicks Yes to create an invoice in the conformation panel
    Protected Sub btnYes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYes.Click
        ' A project is required. The prompt uses the custom project label from the session.
        If txtProjectID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
        Else
            ' Yes passes True to ff_process. On success, fp_NewMInvoice resets the form for the
            ' next invoice.
            If ff_process(True) = True Then
                Call fp_NewMInvoice()
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Invoice was Successfully Processed.'); </script>")
            End If
        End If

        ' Controls are re-enabled and the confirmation panel hidden, whatever the outcome.
        Call DiablePageControls(True)
    End Sub

    ''//   Called when the user clicks No to create an invoice in the conformation panel
    Protected Sub btnNo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNo.Click
        If txtProjectID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session("gs_Project_CusLabels_0") & " before processing/Printing an invoice.')</script>")
        Else
            ' No passes False to ff_process. The rest matches the Yes handler.
            If ff_process(False) = True Then
                Call fp_NewMInvoice()
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('Invoice was Successfully Processed.'); </script>")
            End If
        End If

        Call DiablePageControls(True)

    End Sub

    ''//   Called when the user clicks Cancel in the conformation panel
    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Call DiablePageControls(True)
    End Sub
    ''//===========================================================================================
    ''// Enables or disables the page controls and shows the conformation panel when disabled
    ''//===========================================================================================
    Private Sub DiablePageControls(ByVal EnableDisable As Boolean)
        ' True enables the page and hides the confirmation panel. False disables it and shows the
        ' panel.
        Panel1.Enabled = EnableDisable
        pnlToolBar.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        pnlMain.Enabled = EnableDisable
        conformationPanel.Visible = Not (EnableDisable)
    End Sub
    Protected Sub lnkProjFilters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProjFilters.Click
        ' ReturnURL is cleared before the project filter window opens. The chosen project is
        ' written back to txtProjectID.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("PROJECT", Me.Page, "txtProjectID")
    End Sub

    Protected Sub cmdMemorize_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorize.Click
        'TransactionID
        'TransactionInvNum
        'TransactionInvBillAmt
        Dim strQString As String = "TransactionID=" & ddInvNum.SelectedItem.Value & "&TransactionInvNum=" & ddInvNum.SelectedItem.Text & "&TransactionInvBillAmt=" & lblTotal.Text & "&CalledFrom=MI"
        Response.Redirect("MemorizedInvoicesMain.aspx?" & strQString)
    End Sub

    Protected Sub lnkMemorize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click
        Dim strQString As String = "TransactionID=" & ddInvNum.SelectedItem.Value & "&TransactionInvNum=" & ddInvNum.SelectedItem.Text & "&TransactionInvBillAmt=" & lblTotal.Text & "&CalledFrom=MI"
        Response.Redirect("MemorizedInvoicesMain.aspx?" & strQString)
    End Sub

End Class
End Namespace
