Imports System.Data.OleDb
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Returns True when txtInv's trimmed number already exists in TransactionTable, and False when
    ''' no row matches. lb_RetVal is set True before the query, so any exception inside the Try
    ''' returns True and the number is treated as a duplicate. ff_process depends on this result.
    ''' </summary>
    Private Function ff_DupeInv() As Boolean
        
        Dim cmd As New OleDbCommand
        Dim lb_RetVal As Boolean = False

        Try
            lb_RetVal = True
            cmd.Connection = Session("cnGlobal")
            cmd.CommandType = CommandType.Text
            ' A blank invoice number leads to a GetNewInvNumberMI call before the lookup runs.
            If Trim(txtInv.Text) & "" = "" Then
                GetNewInvNumberMI()
            End If
            
            Dim ls_SQL As String = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
            ls_SQL = ls_SQL & "WHERE TransactionTable.TransactionInvNum = ?;"
            cmd.CommandText = ls_SQL
            cmd.Parameters.AddWithValue("@TransactionInvNum", Trim(txtInv.Text))
            ' When no row matches, ExecuteScalar returns Nothing. Appending "" turns that into an
            ' empty string, which becomes the False result below.
            Dim ls_InvoiceNumber As String = cmd.ExecuteScalar & ""
            If ls_InvoiceNumber <> "" Then
                If txtInv.Text.Trim = "" Then
                    ' "\n" is not a newline in Visual Basic. It stays a literal backslash-n, and
                    ' the JavaScript alert string reads it as a line break.
                    Dim ls_Message As String = "You have entered a duplicate invoice number.\n"
                    ls_Message = ls_Message & "Please select a different invoice number. You can\n"
                    ls_Message = ls_Message & "leave the invoice number blank and Web Suite will\n"
                    ls_Message = ls_Message & "pick one for you automatically.\n\n"
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ls_Message & "'); </script>")
                    lb_RetVal = True
                Else
                    lb_RetVal = True
                End If
            Else
                lb_RetVal = False
            End If
            cmd.Dispose()
        Catch ex As Exception
        Finally
            ff_DupeInv = lb_RetVal
            cmd.Dispose()
        End Try
    End Function
    Protected Sub lnkProcess_Click(sender As Object, e As EventArgs) Handles lnkProcess.Click
        ' The click is forwarded with Nothing for both arguments. cmdProcess_Click never reads its
        ' sender or event arguments.
        cmdProcess_Click(Nothing, Nothing)
    End Sub

    Private Sub fp_RecalcAmountDue(ByVal pControlName As String)
        ' A conversion that fails, such as CDbl or CDec on bad text, does not abort the method.
        ' Execution continues with the next statement.
        On Error Resume Next
        mskMisc.Text = gf_ConvertUSNumToGlobalDecimal(mskMisc.Text)
        mskDisc.Text = gf_ConvertUSNumToGlobalDecimal(mskDisc.Text)
        mskRetainer.Text = gf_ConvertUSNumToGlobalDecimal(mskRetainer.Text)
        txtRetainage.Text = gf_ConvertUSNumToGlobalDecimal(txtRetainage.Text)
        mskPaidToday.Text = gf_ConvertUSNumToGlobalDecimal(mskPaidToday.Text)

        ' Each entry field that is not numeric after conversion becomes 0. This lets the CDbl and
        ' CDec calls below read every field.
        If Not IsNumeric(mskMisc.Text) Then
            mskMisc.Text = "0"
        End If
        If Not IsNumeric(mskDisc.Text) Then
            mskDisc.Text = "0"
        End If
        If Not IsNumeric(mskRetainer.Text) Then
            mskRetainer.Text = "0"
        End If
        If Not IsNumeric(txtRetainage.Text) Then
            txtRetainage.Text = "0"
        End If
        If Not IsNumeric(mskPaidToday.Text) Then
            mskPaidToday.Text = "0"
        End If

        mskMisc.Text = FormatCurrency(mskMisc.Text)
        mskDisc.Text = FormatCurrency(mskDisc.Text)
        mskRetainer.Text = FormatCurrency(mskRetainer.Text)
        txtRetainage.Text = FormatCurrency(txtRetainage.Text)
        mskPaidToday.Text = FormatCurrency(mskPaidToday.Text)


        If txtClientRetainer.Text.Trim = "" Then
            txtClientRetainer.Text = FormatCurrency("0")
        End If

        If txtRetAva.Text.Trim = "" Then
            txtRetAva.Text = FormatCurrency("0")
        End If

        Dim ls_Message As String
        ' The retainer applied is capped at the client retainer plus the project's available
        ' retainer. For example, client 100 and available 50 with an entry of 200 shows the alert
        ' and rewrites the field to 150.
        If CDbl(mskRetainer.Text) > CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text) Then
            ls_Message = "The retainer amount available for this project is:" & FormatCurrency(CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text))
            ls_Message = ls_Message & "\nYou are trying to apply a retainer amount of:" & FormatCurrency(CDbl(mskRetainer.Text))
            ls_Message = ls_Message & "\nThis amount is greater than the available retaineramount."
            ls_Message = ls_Message & "\nWeb Suite will adjust your entry to match the available retainer amount."
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & ls_Message & "') </script>")
            mskRetainer.Text = CDbl(txtClientRetainer.Text) + CDbl(txtRetAva.Text)
            mskRetainer.Text = Format(mskRetainer.Text, "Currency")
        End If

        ' The retainer is split between fi_CurrentPRA and fi_CurrentCRA, drawing on the
        ' project-available amount first. With RetAva 50 and a retainer of 120, PRA is 50 and CRA
        ' is 70. With a retainer of 30, PRA is 30 and CRA is 0.
        If CDbl(mskRetainer.Text) > CDbl(txtRetAva.Text) Then
            fi_CurrentPRA = CDbl(txtRetAva.Text)
            fi_CurrentCRA = CDbl(mskRetainer.Text) - fi_CurrentPRA
        Else
            fi_CurrentPRA = CDbl(mskRetainer.Text)
            fi_CurrentCRA = 0.0#
        End If

        Dim ll_SubTotal As Decimal
        If lblsubtotal.Text <> "" Then
            ll_SubTotal = CDec(lblsubtotal.Text)
        Else
            ll_SubTotal = 0.0
        End If

        Dim ll_LaborTax As Decimal
        If lblTax.Text <> "" Then
            ll_LaborTax = CDec(lblTaxTot.Text)
        Else
            ll_LaborTax = 0.0
        End If

        Dim ll_Misc As Decimal
        If mskMisc.Text <> "" Then
            ll_Misc = CDec(mskMisc.Text)
        Else
            ll_Misc = 0.0
        End If

        Dim ll_Disc As Decimal
        If mskDisc.Text <> "" Then
            ll_Disc = CDec(mskDisc.Text)
        Else
            ll_Disc = 0.0
        End If

        Dim ll_Retainer As Decimal
        If mskRetainer.Text <> "" Then
            ll_Retainer = CDec(mskRetainer.Text)
        Else
            ll_Retainer = 0.0
        End If

        Dim ll_Retainage As Decimal
        If txtRetainage.Text <> "" Then
            ll_Retainage = CDec(txtRetainage.Text)
        Else
            ll_Retainage = 0.0
        End If

        Dim ll_PaidToday As Decimal
        If mskPaidToday.Text <> "" Then
            ll_PaidToday = CDec(mskPaidToday.Text)
        Else
            ll_PaidToday = 0.0
        End If

        'Adding all the values togather
        Dim ll_Total As Decimal
        ' txtFixedFee, txtMET and txtMST are plain text, converted implicitly as they are added.
        ' For example, subtotal 1000, tax 50, misc 20, discount 30, retainer 100 and zero for the
        ' three text fields give a total of 940.
        ll_Total = ll_SubTotal + ll_LaborTax + ll_Misc - ll_Disc - ll_Retainer + txtFixedFee.Text + txtMET.Text + txtMST.Text

        Dim ll_Balance As Decimal
        ll_Balance = ll_Total - (ll_PaidToday)


        'Setting Total and Amount due
        lblTotal.Text = Format(ll_Total, "currency")
        ' Retainage is taken from the balance due but not from the total. With total 940, paid
        ' today 200 and retainage 40, the total shows 940 and the balance due shows 700.
        lblBalDue.Text = Format(ll_Balance - ll_Retainage, "currency")
        ' Only the field named by pControlName is reformatted here, and a blank value becomes 0
        ' before currency formatting. Any other name leaves all five fields as they were formatted
        ' above.
        Select Case pControlName
            Case "calTotalAmt_Misc"
                If mskMisc.Text.Trim = "" Then
                    mskMisc.Text = 0
                End If
                mskMisc.Text = FormatCurrency(mskMisc.Text)
            Case "calTotalAmt_Disc"
                If mskDisc.Text.Trim = "" Then
                    mskDisc.Text = 0
                End If
                mskDisc.Text = FormatCurrency(mskDisc.Text)
            Case "calTotalAmt_Retainer"
                If mskRetainer.Text.Trim = "" Then
                    mskRetainer.Text = 0
                End If
                mskRetainer.Text = FormatCurrency(mskRetainer.Text)
            Case "calTotalAmt_PaidToday"
                If mskPaidToday.Text.Trim = "" Then
                    mskPaidToday.Text = 0
                End If
                mskPaidToday.Text = FormatCurrency(mskPaidToday.Text)
            Case "calTotalAmt_Retainage"
                If txtRetainage.Text.Trim = "" Then
                    txtRetainage.Text = 0
                End If
                txtRetainage.Text = FormatCurrency(txtRetainage.Text)
        End Select
    End Sub

End Class
End Namespace
