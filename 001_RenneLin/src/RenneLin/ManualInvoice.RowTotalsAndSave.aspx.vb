Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Variables"

#End Region

#Region "Data Grid Functions"

    ''' <summary>
    ''' Builds one invoice line from a grid item's textboxes: it works out the tax and line total,
    ''' stores every field in the per-line arrays at the line's absolute index, and then updates or
    ''' appends the matching row of the DataTable kept in session. isRowUpdate chooses between
    ''' updating an existing row and appending a new one. e supplies the grid item whose controls
    ''' are read.
    ''' </summary>
    Private Sub fp_CalcRowTot(Optional ByVal isRowUpdate As Boolean = False, Optional ByVal e As DataGridCommandEventArgs = Nothing)

        ' Any exception is caught and shown to the user as a browser alert rather than rethrown.
        ' Examples are CDbl on text that is not a number, or an array or Rows index out of range.
        ' The caller then carries on.
        Try
            Dim ls_PercentCompleteTotal As String
            Dim li_RowNum As Integer
            Dim ls_UnitAmount As String
            Dim ls_TaxPerc As String
            Dim ls_TaxTot As String
            Dim ls_RowTot As String
            ls_PercentCompleteTotal = "0"
            ' The working table is read from session under "MInvmyTable" and written back at the
            ' end of each branch, so rows persist across postbacks.
            myTable = CType(Session("MInvmyTable"), DataTable)

            If isRowUpdate Then
                If grdManualInv.EditItemIndex <> -1 Then
                    ' Converts the page-relative edit index to an absolute index. For example,
                    ' item 2 on the third page (index 2) with a page size of 10 gives 2 + 2 * 10 =
                    ' 22. That index addresses both the arrays and myTable.Rows.
                    li_RowNum = grdManualInv.EditItemIndex + (grdManualInv.CurrentPageIndex * grdManualInv.PageSize)
                End If
            Else
                ' A new line gets the current row count as its index, which is the position the
                ' row will take once it is appended below. fp_AddListEntry runs before any array
                ' slot at this index is written.
                li_RowNum = myTable.Rows.Count
                fp_AddListEntry()
            End If

            ' The index is recorded even when e is Nothing, so callers that only prepare a line
            ' still leave it set.
            fi_LastRowNum = li_RowNum

            ' Without grid item arguments, only the index and list entry are prepared, and no
            ' totals or table rows are touched.
            If e Is Nothing Then Exit Sub

            ' In edit mode the txtEdit* controls of the item are read. Otherwise the txtNew*
            ' controls are read, and that branch normalizes them first.
            If grdManualInv.EditItemIndex <> -1 Then
                ls_PercentCompleteTotal = "0"

                'calc Row total
                ls_UnitAmount = CType(e.Item.FindControl("txtEditAmount"), TextBox).Text & ""
                ' Blank amount and tax percent become "0" so the CDbl calls below do not throw.
                ' These textboxes are not normalized here; fp_Save does that before calling in.
                If ls_UnitAmount = "" Then
                    ls_UnitAmount = "0"
                End If
                ls_TaxPerc = CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text & ""
                If ls_TaxPerc = "" Then
                    ls_TaxPerc = "0"
                End If

                ' When percent complete is filled in, tax is charged only on the completed part of
                ' the amount. For example, amount 200, tax 10 and complete 50 give 0.1 * (200 *
                ' 0.5) = 10. Left blank, the same line gives 0.1 * 200 = 20.
                If Not IsDBNull(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text <> "" Then
                    'has percent complete
                    'first calc the total tax
                    ls_TaxTot = (CDbl(ls_TaxPerc) * 0.01) * ((CDbl(ls_UnitAmount)) * (CDbl(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) / 100))
                Else
                    'first calc the total tax
                    ls_TaxTot = (CDbl(ls_TaxPerc) * 0.01) * CDbl(ls_UnitAmount)
                End If

                ' total tax into array
                InvoiceTaxAmounts(li_RowNum) = CDbl(ls_TaxTot)

                'total tax in screen display
                TaxAmt.Text = CDbl(ls_TaxTot)

                ' The line total is the completed amount plus its tax, so the example gives 100 +
                ' 10 = 110, with a completed amount of 100. Without a percent, it gives 200 + 20 =
                ' 220, and the completed amount is the full 200.
                If Not IsDBNull(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text <> "" Then
                    'has percent complete
                    ls_RowTot = ((CDbl(ls_UnitAmount) * (CDbl(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) / 100)) + CDbl(ls_TaxTot))
                    ls_PercentCompleteTotal = ((CDbl(ls_UnitAmount) * (CDbl(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text) / 100)))
                Else
                    'no perc complete
                    ls_RowTot = CDbl(ls_UnitAmount) + CDbl(ls_TaxTot)
                    ls_PercentCompleteTotal = CDbl(ls_UnitAmount)
                End If

                InvoiceTotals(li_RowNum) = CDbl(ls_RowTot)
                fd_MIPercentCompleteToTal(li_RowNum) = CDbl(ls_PercentCompleteTotal)

                'set arrays
                fs_MIDescription(li_RowNum) = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text()
                ' Appending "" turns a Nothing Text into an empty string before it is stored.
                fs_ItemID(li_RowNum) = CType(e.Item.FindControl("txtEditItemID"), TextBox).Text & ""
                fd_Units(li_RowNum) = CType(e.Item.FindControl("txtEditUnits"), TextBox).Text()
                fd_Rate(li_RowNum) = CType(e.Item.FindControl("txtEditRate"), TextBox).Text()
                InvoiceAmounts(li_RowNum) = CType(e.Item.FindControl("txtEditAmount"), TextBox).Text()
                fs_PercentComplete(li_RowNum) = CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text()
                InvoiceTaxRates(li_RowNum) = CDbl(ls_TaxPerc)
                InvoiceTaxAmounts(li_RowNum) = CDbl(ls_TaxTot)
                InvoiceTotals(li_RowNum) = ls_RowTot

                ' The checkbox state becomes the line's expense flag. Later it decides
                ' ManInvItemType.
                If Not (CType(e.Item.FindControl("chkEditIsExpense"), CheckBox).Checked) Then
                    fb_ExpFlag(li_RowNum) = False
                Else
                    fb_ExpFlag(li_RowNum) = True
                End If

            Else 'this is a New entry

                'Reset the Unit and tax amount textboxes
                Dim convertToDbl As Double = 0.0

                ' Each new-line field goes through gf_ConvertUSNumToGlobalDecimal, and the result
                ' is written back into its textbox, so both the values read below and the
                ' redisplayed values are the converted ones. Amount and tax percent fall back to
                ' "0" when they cannot be parsed.
                If Not CType(e.Item.FindControl("txtNewAmount"), TextBox) Is Nothing Then
                    CType(e.Item.FindControl("txtNewAmount"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewAmount"), TextBox).Text)
                    If Not Double.TryParse(CType(e.Item.FindControl("txtNewAmount"), TextBox).Text, convertToDbl) Then
                        CType(e.Item.FindControl("txtNewAmount"), TextBox).Text = CStr(0)
                    End If
                End If

                If Not CType(e.Item.FindControl("txtNewTaxPerc"), TextBox) Is Nothing Then
                    CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text)
                    If Not Double.TryParse(CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text, convertToDbl) Then
                        CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text = CStr(0)
                    End If
                End If

                ' Percent complete, rate and units fall back to blank rather than "0". A blank
                ' percent sends the line down the full-amount path below.
                If Not CType(e.Item.FindControl("txtNewPercentComplete"), TextBox) Is Nothing Then
                    CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text)
                    If Not Double.TryParse(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text, convertToDbl) Then
                        CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text = ""
                    End If
                End If

                If Not CType(e.Item.FindControl("txtNewRate"), TextBox) Is Nothing Then
                    CType(e.Item.FindControl("txtNewRate"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewRate"), TextBox).Text)
                    If Not Double.TryParse(CType(e.Item.FindControl("txtNewRate"), TextBox).Text, convertToDbl) Then
                        CType(e.Item.FindControl("txtNewRate"), TextBox).Text = ""
                    End If
                End If

                If Not CType(e.Item.FindControl("txtNewUnits"), TextBox) Is Nothing Then
                    CType(e.Item.FindControl("txtNewUnits"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtNewUnits"), TextBox).Text)
                    If Not Double.TryParse(CType(e.Item.FindControl("txtNewUnits"), TextBox).Text, convertToDbl) Then
                        CType(e.Item.FindControl("txtNewUnits"), TextBox).Text = ""
                    End If
                End If

                ' From here the new-line calculation is the same as the edit branch, using the
                ' txtNew* controls.
                ls_PercentCompleteTotal = "0"
                'calc Row total
                ls_UnitAmount = CType(e.Item.FindControl("txtNewAmount"), TextBox).Text & ""
                If ls_UnitAmount = "" Then
                    ls_UnitAmount = "0"
                End If
                ls_TaxPerc = CType(e.Item.FindControl("txtNewTaxPerc"), TextBox).Text & ""
                If ls_TaxPerc = "" Then
                    ls_TaxPerc = "0"
                End If

                If Not IsDBNull(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                    'has percent complete
                    'first calc the total tax
                    ls_TaxTot = (CDbl(ls_TaxPerc) * 0.01) * ((CDbl(ls_UnitAmount)) * (CDbl(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) / 100))
                Else
                    'first calc the total tax
                    ls_TaxTot = (CDbl(ls_TaxPerc) * 0.01) * CDbl(ls_UnitAmount)
                End If

                ' The tax amount is stored here and stored again with the other arrays below, both
                ' times with the same value.
                InvoiceTaxAmounts(li_RowNum) = CDbl(ls_TaxTot)

                'total tax in screen display
                TaxAmt.Text = CDbl(ls_TaxTot)

                If Not IsDBNull(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) And CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text <> "" Then
                    'has percent complete
                    ls_RowTot = ((CDbl(ls_UnitAmount) * (CDbl(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) / 100)) + CDbl(ls_TaxTot))
                    ls_PercentCompleteTotal = ((CDbl(ls_UnitAmount) * (CDbl(CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text) / 100)))
                Else
                    'no perc complete
                    ls_RowTot = CDbl(ls_UnitAmount) + CDbl(ls_TaxTot)
                    ls_PercentCompleteTotal = CDbl(ls_UnitAmount)
                End If

                InvoiceTotals(li_RowNum) = CDbl(ls_RowTot)
                fd_MIPercentCompleteToTal(li_RowNum) = CDbl(ls_PercentCompleteTotal)

                'set arrays
                fs_MIDescription(li_RowNum) = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text()
                fd_Units(li_RowNum) = CType(e.Item.FindControl("txtNewUnits"), TextBox).Text()
                fd_Rate(li_RowNum) = CType(e.Item.FindControl("txtNewRate"), TextBox).Text()
                fs_ItemID(li_RowNum) = CType(e.Item.FindControl("txtNewItemID"), TextBox).Text & ""
                InvoiceAmounts(li_RowNum) = CType(e.Item.FindControl("txtNewAmount"), TextBox).Text()
                fs_PercentComplete(li_RowNum) = CType(e.Item.FindControl("txtNewPercentComplete"), TextBox).Text()
                InvoiceTaxRates(li_RowNum) = CDbl(ls_TaxPerc)
                InvoiceTaxAmounts(li_RowNum) = CDbl(ls_TaxTot)
                InvoiceTotals(li_RowNum) = ls_RowTot

                If Not (CType(e.Item.FindControl("chkNewIsExpense"), CheckBox).Checked) Then
                    fb_ExpFlag(li_RowNum) = False
                Else
                    fb_ExpFlag(li_RowNum) = True
                End If

            End If

            ' An update writes into the existing table row at li_RowNum, which therefore must
            ' already exist. An append builds a fresh row instead.
            If isRowUpdate Then
                'save data in table
                myTable.Rows(li_RowNum).Item("Description") = fs_MIDescription(li_RowNum) & ""
                myTable.Rows(li_RowNum).Item("ManInvItemID") = fs_ItemID(li_RowNum) & ""
                ' Item type is coded "0" for an expense line and "1" otherwise. It is kept in
                ' fs_ItemType as well as in the table column.
                If fb_ExpFlag(li_RowNum) = True Then
                    fs_ItemType(li_RowNum) = "0"
                Else
                    fs_ItemType(li_RowNum) = "1"
                End If
                myTable.Rows(li_RowNum).Item("ManInvItemType") = fs_ItemType(li_RowNum) & ""

                myTable.Rows(li_RowNum).Item("Amount") = InvoiceAmounts(li_RowNum)
                ' PercentComplete is written only when text is present. A blank percent leaves the
                ' row's earlier value in place.
                If fs_PercentComplete(li_RowNum) & "" <> "" Then
                    myTable.Rows(li_RowNum).Item("PercentComplete") = CDbl(fs_PercentComplete(li_RowNum) & "")
                End If
                myTable.Rows(li_RowNum).Item("Taxpercent") = InvoiceTaxRates(li_RowNum)
                myTable.Rows(li_RowNum).Item("TaxAmt") = InvoiceTaxAmounts(li_RowNum)

                ' A blank total string is stored as 0 instead of being passed to CDbl.
                If ls_RowTot.Trim() = "" Then
                    myTable.Rows(li_RowNum).Item("TotalAmt") = 0
                Else
                    myTable.Rows(li_RowNum).Item("TotalAmt") = CDbl(ls_RowTot)
                End If
                ' ArrayNum records which array slot backs this table row, which ties the two
                ' stores together.
                myTable.Rows(li_RowNum).Item("ArrayNum") = li_RowNum
                myTable.Rows(li_RowNum).Item("ExpFlag") = fb_ExpFlag(li_RowNum)
                myTable.Rows(li_RowNum).Item("ItemUnits") = fd_Units(li_RowNum)
                myTable.Rows(li_RowNum).Item("ItemRate") = fd_Rate(li_RowNum)
                Session("MInvmyTable") = myTable
            Else

                'add a New dr and set the index and description

                Dim tempDataRow As DataRow

                ' NewRow gives a detached row with the table's columns. It becomes part of the
                ' table only when Rows.Add runs, after every field is set.
                tempDataRow = myTable.NewRow()

                tempDataRow("Description") = fs_MIDescription(li_RowNum) & ""
                tempDataRow("ManInvItemID") = fs_ItemID(li_RowNum) & ""
                If fb_ExpFlag(li_RowNum) = True Then
                    fs_ItemType(li_RowNum) = "0"
                Else
                    fs_ItemType(li_RowNum) = "1"
                End If
                tempDataRow("ManInvItemType") = fs_ItemType(li_RowNum) & ""
                tempDataRow("Amount") = InvoiceAmounts(li_RowNum)
                ' For a new row, a blank percent leaves PercentComplete at the column's default
                ' value.
                If fs_PercentComplete(li_RowNum) & "" <> "" Then
                    tempDataRow("PercentComplete") = CDbl(fs_PercentComplete(li_RowNum) & "")
                End If

                tempDataRow("Taxpercent") = InvoiceTaxRates(li_RowNum)
                tempDataRow("TaxAmt") = InvoiceTaxAmounts(li_RowNum)
                tempDataRow("TotalAmt") = CDbl(ls_RowTot)
                tempDataRow("ArrayNum") = li_RowNum

                tempDataRow("ExpFlag") = fb_ExpFlag(li_RowNum)
                tempDataRow("ItemUnits") = fd_Units(li_RowNum)
                tempDataRow("ItemRate") = fd_Rate(li_RowNum)

                ' Both row-number fields point at the appended row's index once it is added.
                fi_LastRowNum = li_RowNum
                fi_RowNum = li_RowNum
                myTable.Rows.Add(tempDataRow)
                Session("MInvmyTable") = myTable
            End If

        Catch ex As Exception
            ' The script block is registered under the fixed key "RowSaveError", so a page render
            ' emits at most one such alert.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "RowSaveError", "<script language=Javascript> alert('The line could not be saved. Please check its units, rate and amount.') </script>")
        End Try

    End Sub

    ''' <summary>
    ''' Saves the line that is being edited or added. It normalizes the edit textboxes, stores the
    ''' line through fp_CalcRowTot, refreshes the totals and project detail, leaves edit mode and
    ''' rebinds the grid. e is dereferenced directly, so it must be supplied.
    ''' </summary>
    Private Sub fp_Save(Optional ByVal e As DataGridCommandEventArgs = Nothing)

        myTable = CType(Session("MInvmyTable"), DataTable)


        'Reset the Unit and tax amount textboxes
        Dim convertToDbl As Double = 0.0

        ' fp_CalcRowTot's edit branch reads these textboxes as they are, so they are converted and
        ' defaulted here first. Amount and tax percent fall back to "0". Percent complete, rate
        ' and units fall back to blank.
        If Not CType(e.Item.FindControl("txtEditAmount"), TextBox) Is Nothing Then
            CType(e.Item.FindControl("txtEditAmount"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditAmount"), TextBox).Text)

            If Not Double.TryParse(CType(e.Item.FindControl("txtEditAmount"), TextBox).Text, convertToDbl) Then
                CType(e.Item.FindControl("txtEditAmount"), TextBox).Text = CStr(0)
            End If

        End If

        If Not CType(e.Item.FindControl("txtEditTaxPerc"), TextBox) Is Nothing Then
            CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text)
            If Not Double.TryParse(CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text, convertToDbl) Then
                CType(e.Item.FindControl("txtEditTaxPerc"), TextBox).Text = CStr(0)
            End If

        End If

        If Not CType(e.Item.FindControl("txtEditPercentComplete"), TextBox) Is Nothing Then
            CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text)
            If Not Double.TryParse(CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text, convertToDbl) Then
                CType(e.Item.FindControl("txtEditPercentComplete"), TextBox).Text = ""
            End If

        End If


        If Not CType(e.Item.FindControl("txtEditRate"), TextBox) Is Nothing Then
            CType(e.Item.FindControl("txtEditRate"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditRate"), TextBox).Text)
            If Not Double.TryParse(CType(e.Item.FindControl("txtEditRate"), TextBox).Text, convertToDbl) Then
                CType(e.Item.FindControl("txtEditRate"), TextBox).Text = ""
            End If

        End If

        If Not CType(e.Item.FindControl("txtEditUnits"), TextBox) Is Nothing Then
            CType(e.Item.FindControl("txtEditUnits"), TextBox).Text = gf_ConvertUSNumToGlobalDecimal(CType(e.Item.FindControl("txtEditUnits"), TextBox).Text)
            If Not Double.TryParse(CType(e.Item.FindControl("txtEditUnits"), TextBox).Text, convertToDbl) Then
                CType(e.Item.FindControl("txtEditUnits"), TextBox).Text = ""
            End If

        End If


        ' The edit index is checked before it is reset below. fp_CalcRowTot also uses it to choose
        ' the row index and which controls to read.
        If grdManualInv.EditItemIndex <> -1 Then
            fp_CalcRowTot(True, e)
        Else
            fp_CalcRowTot(False, e)
        End If

        ' The array totals are refreshed only after the line's array slots have been filled, so
        ' they include the saved line.
        fp_CalcArrayTotsLoop()
        fs_getSelProjectDetail()

        ' Edit mode is cleared before the grid is repopulated, so the grid redraws with no row in
        ' edit mode.
        grdManualInv.EditItemIndex = -1

        fp_PopulateManualInvoiceGrid(0, False)

    End Sub

#End Region

    ''' <summary>
    ''' Starts a new manual invoice. The ViewState edit-mode flag is cleared before fp_NewMInvoice
    ''' runs, and the project ID box then gets focus for the next entry.
    ''' </summary>
    Protected Sub cmdNew_Click(sender As Object, e As ImageClickEventArgs) Handles cmdNew.Click
        ViewState("EditModeMI") = False
        fp_NewMInvoice()
        Me.txtProjectID.Focus()
    End Sub
End Class
End Namespace
