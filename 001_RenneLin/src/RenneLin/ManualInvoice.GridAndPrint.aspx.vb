' Handles the grid, project-selection, print and reversal events of the manual invoice page,
' passing state through Session entries (the shared cnGlobal connection, the data provider, cached
' tables) and through page-level fields. Choosing a project reloads the retainer, the grid, the
' combos and the project detail, and fs_getSelProjectDetail sets the tax and fixed-fee fields
' before totals are recalculated. Grid commands edit, insert, update and delete lines, and a
' delete must keep the DataTable and the parallel per-row lists aligned by index. Printing
' processes the invoice, marks it billed with 'B', resets the form and opens the report, while
' preview opens the report only for an invoice number already stored. SQL is built per provider:
' 'SQL' compares GUIDs as quoted '{...}' strings, and the other branch uses {guid {...}} literals.
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Moves posted expense lines that are in state 'L' and carry this session's GUID in BRID over
    ''' to 'P', clears BRID and stamps the current transaction ID. It then renumbers LineNumber for
    ''' every expense row of that transaction in CreatedOn order.
    ''' </summary>
    Private Sub fp_ExpProcessedForB()
        Dim lo_Command As New OleDb.OleDbCommand
        Dim ls_sql As String
        Try

            ' The provider chooses the dialect: 'SQL' matches BRID as a quoted string and ELPosted
            ' as -1 or 1, while any other provider uses the table alias, a guid literal and
            ' ELPosted = True.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                ls_sql = "UPDATE ExpenseLog SET ELBilled = 'P', "
                ls_sql = ls_sql & "BRID = NULL, "

                ls_sql = ls_sql & "TransactionID = '" & fg_CurrTransID.ToString & "'"
                ls_sql = ls_sql & " WHERE (((ELBilled)='L') AND "
                ' OleDb parameters are positional, so the single ? in either branch is filled by
                ' the one parameter added below, whatever its name.
                ls_sql = ls_sql & "((ProjectID) = ?) AND "
                ls_sql = ls_sql & "BRID = '{" & Session("ManInv_SessionGUID").ToString & "}' AND "
                ls_sql = ls_sql & "((ELPosted) =-1  or (ELPosted) = 1));"
            Else
                ls_sql = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'P', "
                ls_sql = ls_sql & "EL.BRID = NULL, "
                ls_sql = ls_sql & "EL.TransactionID = '" & fg_CurrTransID.ToString & "'"
                ls_sql = ls_sql & " WHERE (((EL.ELBilled)='L') AND "
                ls_sql = ls_sql & "EL.BRID = {guid {" & Session("ManInv_SessionGUID").ToString & "}} AND "
                ls_sql = ls_sql & "((EL.ProjectID) = ?) AND "
                ls_sql = ls_sql & "((EL.ELPosted)=True OR (EL.ELPosted)=1 ));"
            End If

            lo_Command.Connection = CType(Session.Item("cnGlobal"), OleDb.OleDbConnection)
            lo_Command.CommandType = CommandType.Text
            lo_Command.CommandText = ls_sql
            lo_Command.Parameters.AddWithValue("@ProjectID", Trim(txtProjectID.Text.Trim))
            lo_Command.ExecuteNonQuery()
            ' Re-reads every expense row of the transaction, not only the rows just moved, so the
            ' numbering covers the whole transaction in creation order.
            Dim sSQL As String = "SELECT * FROM ExpenseLog WHERE TransactionID = "
            sSQL = sSQL + IIf(UCase(Session.Item("gs_DataProvider")) = "SQL", "'{" & fg_CurrTransID.ToString & "}'", "{guid {" & fg_CurrTransID.ToString & "}}")
            sSQL = sSQL & " ORDER BY CreatedOn;"
            Dim lo_DataAdapter As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter(sSQL, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            ' The command builder supplies the UPDATE command that Update uses below, and it can
            ' only do so when the SELECT returns a key column of ExpenseLog.
            Dim cb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(lo_DataAdapter)
            Dim loTable As New DataTable
            lo_DataAdapter.Fill(loTable)
            ' Numbering starts at 1, so three rows created in that order get LineNumber 1, 2 and
            ' 3.
            Dim liCount As Integer = 1
            For Each row As DataRow In loTable.Rows
                row("LineNumber") = liCount
                liCount = liCount + 1
            Next
            ' Writes the renumbered rows back through the generated UPDATE command.
            lo_DataAdapter.Update(loTable)
            lo_DataAdapter.Dispose()
            loTable.Dispose()
        Catch ex As Exception
        Finally
            lo_Command.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Each action on this page has an image button and a link that call one shared routine; here
    ''' both refresh through AutoFill.
    ''' </summary>
    Protected Sub cmdRefreshTE_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdRefreshTE.Click
        AutoFill()
    End Sub

    Protected Sub lnkRefreshTE_Click(sender As Object, e As EventArgs) Handles lnkRefreshTE.Click
        AutoFill()
    End Sub

    ''' <summary>
    ''' Keeps the new sort expression in sortField and rebinds the page currently shown, then clears
    ''' any row selection.
    ''' </summary>
    Private Sub grdManaulInv_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdManualInv.SortCommand
        Try
            Me.sortField = e.SortExpression
            fp_PopulateManualInvoiceGrid(Me.grdManualInv.CurrentPageIndex, False)
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebinds from page 0, because a larger page size can leave fewer pages than the old page
    ''' index assumes.
    ''' </summary>
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub txtProjectID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        Try
            ' bFlag stays True only when neither the estimate nor the budget drop-down has text,
            ' so the totals loop further down runs only in that case.
            Dim bFlag As Boolean = True
            fp_ShowAvailableRetainer()
            fp_PopulateManualInvoiceGrid(0, False)

            If ddEstimate.Text <> "" Then
                fp_CreateInvFromEstimate(ddEstimate.Text)
                bFlag = False
            End If
            If ddBudget.Text <> "" Then
                fp_CreateInvFromBudget(ddBudget.Text)
                bFlag = False
            End If

            ' Looks the project up in the cached Session MInvdtProject table, doubling quotes so
            ' that an ID such as O'Neil is filtered as O''Neil.
            Dim drArrProj As DataRow() = CType(Session("MInvdtProject"), DataTable).Select("ProjectID = '" & Trim(txtProjectID.Text).Replace("'", "''") & "'")
            ' Reset first, so a project ID that is not in the cached table leaves the exempt flag
            ' at "0".
            txtExemptItemTax.Text = "0"
            If drArrProj.Length > 0 Then
                Call fp_GetClientInfo(Trim(CType(drArrProj(0).Item("ClientID"), String)), "")
                ' Processed counters restart at zero whenever a project is found.
                fi_CurrTEProcessed = 0
                fi_CurrExpProcessed = 0
                fi_CurrBSProcessed = 0
                fs_CurrClientID = Trim(CType(drArrProj(0).Item("ClientID"), String))
                fs_CurrCliConID = CType(drArrProj(0).Item("CliConID") & "", String) 'leave the ending concat, if convert clidconid from decimal to intger, get an error
                fp_PopulateComboitems()
                If bFlag Then
                    fp_CalcArrayTotsLoop()
                End If
                txtExemptItemTax.Text = CType(drArrProj(0).Item("NoTax"), String)
                'allow/disallow Billing of other managers projects
                If Session.Item("AllowBillOtherMgrs_BR") = False Then
                    If Session.Item("gs_UserID").ToString <> drArrProj(0).Item("EmployeeID").ToString Then
                        cmdProcess.Enabled = False
                        cmdPrint.Enabled = False
                        lnkPrint.Enabled = False
                        lnkProcess.Enabled = False
                    Else
                        fp_ImplementSecurity()
                    End If
                End If
            End If
            ' These calls run whether or not the project was found in the cached table.
            FillBillingScheduleCombo(txtProjectID.Text.Trim)
            fp_FillInvCombo()
            GetNewInvNumberMI()

            ' Runs last and recalculates totals once more with the freshly loaded tax and
            ' fixed-fee settings.
            fs_getSelProjectDetail()

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the project row into f_dsProject as "projectvalues" and copies its tax, line-tax
    ''' exclusion, expense-in-contract and fixed-fee settings into page fields, then recalculates
    ''' totals. With an empty project ID it alerts the user, focuses the box and returns without
    ''' loading anything.
    ''' </summary>
    Sub fs_getSelProjectDetail()
        Dim sSql As String
        If txtProjectID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session.Item("gs_Project_CusLabels_0") & " first.')</script>")
            txtProjectID.Focus()
            Exit Sub
        End If

        ' Fill adds rows to an existing table, so without this Clear Rows(0) below could still be
        ' the earlier project.
        If f_dsProject.Tables("projectvalues") Is Nothing = False Then
            f_dsProject.Tables("projectvalues").Clear()
        End If
        f_daProject = New OleDb.OleDbDataAdapter("SELECT * FROM project WHERE ProjectID = ?;", CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
        f_daProject.SelectCommand.Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)

        f_daProject.Fill(f_dsProject, "projectvalues")
        ' A null column leaves MST or MET holding whatever value it already had from an earlier
        ' project.
        If Not (IsDBNull(f_dsProject.Tables("projectvalues").Rows(0).Item("mainservicetax"))) Then
            MST = CType(f_dsProject.Tables("projectvalues").Rows(0).Item("mainservicetax"), Decimal)
        End If
        If Not (IsDBNull(f_dsProject.Tables("projectvalues").Rows(0).Item("mainexpensetax"))) Then
            MET = CType(f_dsProject.Tables("projectvalues").Rows(0).Item("mainexpensetax"), Decimal)
        End If
        ' Only exactly -1 sets an exclusion flag, so 0 and 1 both leave it False.
        If f_dsProject.Tables("projectvalues").Rows(0).Item("mstnoitemtax") = -1 Then
            fb_ExcludeServiceLineTaxes = True
        Else
            fb_ExcludeServiceLineTaxes = False
        End If
        If f_dsProject.Tables("projectvalues").Rows(0).Item("metnoitemtax") = -1 Then
            fb_ExcludeExpenseLineTaxes = True
        Else
            fb_ExcludeExpenseLineTaxes = False
        End If

        fb_Expensepartofcontract = CType(f_dsProject.Tables("projectvalues").Rows(0).Item("exppartofcontract"), Boolean)

        ' For Cost + Fixed Fee the percent is fixedfee / projectconamt * 100, so a 5,000 fee on a
        ' 50,000 contract gives 10. The total billed so far sums fixedfee over this project's
        ' invoiced transactions (TransactionInvNum not '0'), and the project's fixedfee is the
        ' ceiling.
        If f_dsProject.Tables("projectvalues").Rows(0).Item("projectcontype") = "Cost + Fixed Fee" Then
            fd_fixedfeepercent = CType((f_dsProject.Tables("projectvalues").Rows(0).Item("fixedfee") / f_dsProject.Tables("projectvalues").Rows(0).Item("projectconamt") * 100), Decimal)
            sSql = "SELECT "
            sSql = sSql & " Sum(TransactionTable.fixedfee) AS SumfixedfeeAmountToDate"

            sSql = sSql & " From TransactionTable "
            ' Grouping by ProjectID and filtering in HAVING leaves at most one group, so the
            ' scalar call gets one sum.
            sSql = sSql & " WHERE TransactionTable.TransactionInvNum <> '0' GROUP BY TransactionTable.ProjectID"
            sSql = sSql & " HAVING (((TransactionTable.ProjectID)= '" & txtProjectID.Text.Replace("'", "''") & "'));"
            fd_fixedfeeTillDate = CDec(gf_ExecuteQueryScalar(sSql, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "Decimal"))

            fd_Maxfixedfee = CType(f_dsProject.Tables("projectvalues").Rows(0).Item("fixedfee"), Decimal)
            fb_isfixedfee = True
        ElseIf f_dsProject.Tables("projectvalues").Rows(0).Item("projectcontype") = "Cost + Percentage" Then
            fd_fixedfeepercent = CType(f_dsProject.Tables("projectvalues").Rows(0).Item("fixedfeepercentage"), Decimal)
            fd_Maxfixedfee = 0
            fb_isfixedfee = True
        Else
            fb_isfixedfee = False
        End If
        fb_IsoldInv = False
        fp_CalcArrayTotsLoop()
    End Sub

    ''' <summary>
    ''' Toggling the filters starts a fresh invoice through fp_NewMInvoice.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_NewMInvoice()
    End Sub

    Protected Sub lnkTD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkTD.Click
        fp_TD_Click()
    End Sub

    Protected Sub cmdTD_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTD.Click
        fp_TD_Click()
    End Sub

    Protected Sub cmdExpDetails_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdExpDetails.Click
        fp_ED_Click()
    End Sub

    Protected Sub lnkExpDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkExpDetails.Click
        fp_ED_Click()
    End Sub

    ''' <summary>
    ''' PreRender runs after every postback handler, so the attributes added here reflect the final
    ''' state of the controls.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub

    ''' <summary>
    ''' Saves display settings, turns off scroll restoration and emits the LogoutNavigator script.
    ''' Only a BgtCalledFrm query value of "Estimate" passes true to it.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveDisplaySettings()
        Me.MaintainScrollPositionOnPostBack = False
        If Request.Params.Item("BgtCalledFrm") <> vbNullString Then
            If Request.Params.Item("BgtCalledFrm") = "Estimate" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles lnkClose.Click
        ' Passes Nothing for both arguments because cmdClose_Click never reads them.
        cmdClose_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' ItemIndex counts only within the current grid page, so the absolute row is ItemIndex + page
    ''' * PageSize; item 2 on page 1 with 10 rows per page is row 12. That index is removed from the
    ''' table and from each parallel list, which keeps them aligned.
    ''' </summary>
    Private Sub fp_DeleteRecord(Optional ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs = Nothing)
        Dim liRowNumber As Integer

        If e Is Nothing Then Exit Sub
        myTable = CType(Session("MInvmyTable"), DataTable)

        With myTable
            ' An empty table has nothing to delete, and no list is touched.
            If .Rows.Count = 0 Then Exit Sub
            'get dataview index for item to delete
            liRowNumber = e.Item.ItemIndex + grdManualInv.CurrentPageIndex * grdManualInv.PageSize
            'remove the row from data view
            .Rows.RemoveAt(liRowNumber)

            fs_MIDescription.RemoveAt(liRowNumber)
            fs_ItemID.RemoveAt(liRowNumber)
            fs_ItemType.RemoveAt(liRowNumber)
            InvoiceAmounts.RemoveAt(liRowNumber)
            fs_PercentComplete.RemoveAt(liRowNumber)
            InvoiceTaxRates.RemoveAt(liRowNumber)
            InvoiceTaxAmounts.RemoveAt(liRowNumber)
            InvoiceTotals.RemoveAt(liRowNumber)
            fd_MIPercentCompleteToTal.RemoveAt(liRowNumber)
            fb_ExpFlag.RemoveAt(liRowNumber)
            fb_Memo.RemoveAt(liRowNumber)
            fd_Units.RemoveAt(liRowNumber)
            fd_Rate.RemoveAt(liRowNumber)

            fi_LastRowNum = liRowNumber - 1 'the minus 1 is cuz we remove this row from the array above
            fi_RowNum = liRowNumber - 1
            ' Later rows shift down one place after the removal, so ArrayNum is rewritten 0..n-1
            ' to match the list positions again.
            For liRowNumber = 0 To .Rows.Count - 1
                .Rows(liRowNumber).Item("ArrayNum") = liRowNumber
            Next

            fp_CalcArrayTotsLoop()
            ' The table is stored back in Session, and the grid leaves edit mode and rebinds from
            ' page 0.
            Session("MInvmyTable") = myTable
            grdManualInv.EditItemIndex = -1
            fp_PopulateManualInvoiceGrid(0, False)

        End With
    End Sub

    ''' <summary>
    ''' Binds ddInvNum to manual invoices (TransactionManInv -1 or 1) that are not flagged 'B' and
    ''' are not late-fee invoices, ordered by number. The invoice number is shown and TransactionID
    ''' is the value.
    ''' </summary>
    Public Sub fp_PopulateComboitems(ByVal InvoiceOnly As Boolean)
        Try
            Dim ls_sql As String = "SELECT TransactionID,TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
            ls_sql = ls_sql & "FROM TransactionTable WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <>'B'  AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0)"
            ls_sql = ls_sql & " ORDER BY TransactionInvNum;"
            ' Clears the old source before rebinding the drop-down to the new table.
            ddInvNum.DataSource = Nothing
            ddInvNum.DataSource = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), ls_sql, 0, 0, 0, True)
            ddInvNum.DataTextField = "TransactionInvNum"
            ddInvNum.DataValueField = "TransactionID"
            ddInvNum.DataBind()
        Catch ex As Exception
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads the chosen invoice in edit mode and sets PrevInvoice. Memorize controls follow
    ''' security setting 53, and when the invoice is already scheduled a confirm shows the count,
    ''' e.g. "scheduled 2 time(s)".
    ''' </summary>
    Protected Sub ddInvNum_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddInvNum.SelectedIndexChanged
        Me.ViewState.Item("EditModeMI") = True
        fp_CreateInvFromExistingInv(ddInvNum.SelectedValue)
        Session.Item("PrevInvoice") = 1
        ' A blank selection hides both memorize controls.
        If ddInvNum.SelectedItem.Text <> "" Then
            cmdMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
            lnkMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
            Dim p_count As String = fp_CheckScheduledMemorizedInvoices(ddInvNum.SelectedValue)
            If p_count > 0 Then
                cmdMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & p_count & " time(s). Do you want to schedule it again?');")
                lnkMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & p_count & " time(s). Do you want to schedule it again?');")
            Else
                cmdMemorize.Attributes.Remove("onclick")
                lnkMemorize.Attributes.Remove("onclick")
            End If
        Else
            cmdMemorize.Visible = False
            lnkMemorize.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Reloads project detail before fp_Save so that the tax and fixed-fee fields match the current
    ''' project when the footer row is inserted.
    ''' </summary>
    Public Sub do_Insert(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.ItemCommand
        If e.CommandName = "Insert" Then
            fs_getSelProjectDetail()
            fp_Save(e)
            Me.grdManualInv.Columns(1).Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Hides the footer so no insert can start while a row is being edited, then rebinds the
    ''' current page.
    ''' </summary>
    Public Sub do_Edit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.EditCommand
        grdManualInv.ShowFooter = False
        Me.grdManualInv.EditItemIndex = e.Item.ItemIndex
        fp_PopulateManualInvoiceGrid(Me.grdManualInv.CurrentPageIndex, False)
    End Sub

    ''' <summary>
    ''' Restores the footer and the column hidden during edit, and leaves edit mode.
    ''' </summary>
    Public Sub do_Cancel(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.CancelCommand
        grdManualInv.ShowFooter = True
        Me.grdManualInv.EditItemIndex = -1
        Me.grdManualInv.Columns(1).Visible = True
        fp_PopulateManualInvoiceGrid(Me.grdManualInv.CurrentPageIndex, False)
    End Sub

    Protected Sub do_Update(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.UpdateCommand
        If e.CommandName = "Update" Then
            fp_Save(e)
            Me.grdManualInv.Columns(1).Visible = True
            grdManualInv.ShowFooter = True
        End If
    End Sub

    Protected Sub do_Delete(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles grdManualInv.DeleteCommand
        If e.CommandName = "Delete" Then
            fp_DeleteRecord(e)
            grdManualInv.ShowFooter = True
        End If
    End Sub

    ''' <summary>
    ''' Sets TransactionInvSendBillFlag to 'B' on every transaction with the number in txtInv, which
    ''' takes it off the ddInvNum list. On failure it alerts and rethrows, so the caller skips
    ''' resetting the form and opening the report.
    ''' </summary>
    Private Sub fp_MarkInvPrinted()
        Dim lo_Command As New OleDb.OleDbCommand
        Dim lsSql As String
        Try
            lo_Command.CommandType = CommandType.Text
            lo_Command.Connection = CType(Session.Item("cnGlobal"), OleDb.OleDbConnection)
            lsSql = "UPDATE TransactionTable "
            lsSql = lsSql & "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            lsSql = lsSql & " WHERE (TransactionTable.TransactionInvNum = ?);"
            lo_Command.CommandText = lsSql
            lo_Command.Parameters.AddWithValue("@TransactionInvNum", Trim(txtInv.Text))
            lo_Command.ExecuteNonQuery()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "PrintFlagError", "<script language=Javascript> alert('The invoice was saved but could not be marked as printed, so it was not printed.') </script>")
            Throw
        Finally
            lo_Command.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' "Print" processes and then marks, resets and reports. "Preview" opens the report only when
    ''' the invoice number exists. The report file comes from a custom project setting, then the
    ''' MODULE_REPORTS_MANUALINV setting, then a default name.
    ''' </summary>
    Private Sub fp_PrintManualInv(ByVal PrintPreview As String)
        Try
            If txtProjectID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('You must enter a " & Session.Item("gs_Project_CusLabels_0") & " before processing/Printing/Previewing an invoice.')</script>")
                Exit Sub
            End If
            If PrintPreview = "Print" Then
                ' When ff_process returns 0, printing stops before anything is marked or opened.
                Dim li_Processed As Integer = ff_process(True)
                If li_Processed = 0 Then Exit Sub
            End If
            Dim strINIFilePath As String = ""
            Dim strSQL As String = "SELECT ProjectMIFile FROM Project WHERE ProjectID = '" & txtProjectID.Text.Trim.Replace("'", "''") & "' AND ProjectMIType = 'Custom';"
            Dim strIniPath As String = gf_ExecuteQueryScalar(strSQL, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            If strIniPath <> "" Then
                ' Keeps only the file name: Mid is 1-based and LastIndexOf is 0-based, so +2
                ' starts right after the last backslash. "C:\R\inv.rpc" has it at index 4, so Mid
                ' from 6 gives "inv.rpc". A path with no backslash gives -1 and Mid from 1, the
                ' whole string.
                strINIFilePath = Mid(strIniPath, strIniPath.LastIndexOf("\") + 2)
            End If
            If strINIFilePath = "" Then
                strINIFilePath = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), "MODULE_REPORTS_MANUALINV", "", False, "") & "" 'set in the INI file
                If strINIFilePath = "" Then
                    strINIFilePath = "Manual Invoice.rpc"
                Else
                    strINIFilePath = Mid(strINIFilePath, strINIFilePath.LastIndexOf("\") + 2)
                End If
            End If

            'REPORT SECTION
            Session.Item("MI_ProjectInvoiceFile") = strINIFilePath
            ' The report reads its file and invoice number from these Session entries, which
            ' outlive the form reset below.
            Session.Item("MI_InvNum") = txtInv.Text.Trim()
            If PrintPreview = "Print" Then

                ' Marking runs before fp_NewMInvoice, while txtInv still holds the number its
                ' query uses.
                fp_MarkInvPrinted()
                fp_NewMInvoice()
                gp_OpenReport("Manual Invoice", Session, Me.Page, True, False)
            End If
            ' Preview only checks that the number exists in TransactionTable and does not process
            ' or mark anything.
            If PrintPreview = "Preview" Then
                strSQL = "SELECT TransactionTable.TransactionInvNum FROM TransactionTable "
                strSQL = strSQL & "WHERE (TransactionTable.TransactionInvNum = '" & Trim(txtInv.Text).Replace("'", "''") & "');"
                Dim strinvexist As String = gf_ExecuteQueryScalar(strSQL, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
                If strinvexist = "" Then
                    Dim strMessage As String = "Please Select an Existing  Invoice to Preview. "
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Alert Message", "<script language=Javascript> alert('" & strMessage & "'); </script>")
                Else
                    gp_OpenReport("Manual Invoice", Session, Me.Page, True, False)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintManualInv("Print")
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
        fp_PrintManualInv("Print")
    End Sub

    ''' <summary>
    ''' Looks up the unpaid (PAYID null) manual transaction for the number in txtInv and passes it
    ''' to ff_Reverse as not printed and manual. A non-zero result from ff_Reverse gives True, and a
    ''' zero result gives False. When no transaction matches, the function exits at once with the
    ''' Boolean default, False.
    ''' </summary>
    Private Function fp_ReverseInvoice(ByVal pInvNum As String) As Boolean
        Dim ll_errvalue As Integer = 0
        Dim ldt_IR As DataTable = CType(Session.Item("dtIR"), DataTable)
        Dim ls_sql As String
        ls_sql = "SELECT TransactionID FROM TransactionTable WHERE (TransactionInvNum = '" & txtInv.Text.Trim.Replace("'", "''") & "') "
        ls_sql = ls_sql & "AND (PAYID IS NULL) AND (TransactionManInv = -1);"
        Dim lsTransactionID As String = gf_ExecuteQueryScalar(ls_sql, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
        If lsTransactionID = "" Then Exit Function

        Dim lsCurrTransInvNum As String = txtInv.Text.Trim
        Dim lsCurrTransID As String = lsTransactionID
        Dim blnCurrTransInvPrinted As String = "0"
        ' CType of the string "-1" to Boolean yields True.
        Dim lblnCurrTransManInv As Boolean = CType("-1", Boolean) 'New true/false variable

        ll_errvalue = 0
        ll_errvalue = ff_Reverse(0, lsCurrTransInvNum, lsCurrTransID, CType(blnCurrTransInvPrinted, Boolean), lblnCurrTransManInv)
        If ll_errvalue = 0 Then
            fp_ReverseInvoice = False
        Else
            fp_ReverseInvoice = True
        End If
    End Function

End Class
End Namespace
