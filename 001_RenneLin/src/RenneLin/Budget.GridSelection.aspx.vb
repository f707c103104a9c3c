' Handles row selection, paging, delete buttons, closing and update on the Budget page's expense
' and activity grids. Selecting a row stores the edit mode and row key in Session and reads the
' row through OleDb into the shared edit form. It then either deletes the row or switches to the
' edit view, depending on an action flag in ViewState; for activities, gridService_ItemCommand
' sets that flag earlier in the same postback. The handlers share the page-level sSql, cmd and
' dreader fields, which each load closes and clears in its Finally block. Closing clears the
' page's Session state before leaving the page.
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page



    Private Sub GridExpense_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridExpense.SelectedIndexChanged
        Dim lEditor As String = ""

        ' An existing row is changed through Update, not Save, so Save stays off while Cancel is
        ' offered.
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        HideShowCombos()
        fp_ShowHideControls()
        ' Records the kind of row being edited and its key; fp_KillSessionVariables removes both
        ' keys again.
        Session("BudgetMode") = "Edit Expense"
        Session("BEID") = GridExpense.SelectedItem.Cells(0).Text
        sSql = "Select * from BudgetExpense where BEID = ?"

        ' OleDb binds "?" placeholders by position, so the parameter name is only a label.
        cmd = New OleDb.OleDbCommand(sSql, Session("cnGlobal"))
        cmd.Parameters.AddWithValue("@BEID", CStr(Session("BEID")))
        Try
            ' The key matches at most one row in the usual case; if nothing matches, the loop body
            ' never runs and the form keeps its previous values.
            dreader = cmd.ExecuteReader
            While dreader.Read()
                ' Concatenating with "" turns a DBNull column into an empty string, since VB
                ' treats DBNull as "" in string concatenation.
                txtEmp.Text = dreader.Item("EmployeeID") & ""
                ' Setting SelectedValue to a value missing from the list throws, which jumps to
                ' the Catch and shows the load alert instead of the edit view.
                ddEmpGroupId.SelectedValue = dreader.Item("EGID") & ""
                txtExp.Text = dreader.Item("ExpID") & ""
                ddXGID.SelectedValue = dreader.Item("XGID") & ""
                txtDesc.Text = dreader.Item("BEDescription") & ""
                txtUnit.Text = dreader.Item("BEUnits") & ""
                txtCost.Text = dreader.Item("BEAmt") & ""

                txtMU.Text = dreader.Item("BEMarkup") & ""
                txtTax1.Text = dreader.Item("BETax1_Rate") & ""
                txtTax2.Text = dreader.Item("BETax2_Rate") & ""
                txtTax3.Text = dreader.Item("BETax3_Rate") & ""
                txtDone.Text = dreader.Item("PercentComplete") & ""

                TxtOther1.Text = dreader.Item("Other1") & ""
                TxtOther2.Text = dreader.Item("Other2") & ""
                TxtOther3.Text = dreader.Item("Other3") & ""


                Try
                    ' validate these custom fields against Data type assigned to them.It will return false if validation failed
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetExpense"), ViewState("Other2TypeBudgetExpense"), ViewState("Other3TypeBudgetExpense"), Page, True) = False Then
                    End If
                Catch ex As Exception

                End Try
                If txtDone.Text = "" Then
                Else

                End If
                Dim lMarkup As Double
                Dim lTax1 As Double
                Dim lTax2 As Double
                Dim lTax3 As Double
                If txtMU.Text <> "" Then
                    lMarkup = CDbl(txtMU.Text) / 100
                Else
                    lMarkup = 0.0
                End If
                If txtTax1.Text <> "" Then
                    lTax1 = CDbl(txtTax1.Text) / 100
                Else
                    lTax1 = 0.0
                End If
                If txtTax2.Text <> "" Then
                    lTax2 = CDbl(txtTax2.Text) / 100
                Else
                    lTax2 = 0.0
                End If
                If txtTax3.Text <> "" Then
                    lTax3 = CDbl(txtTax3.Text) / 100
                Else
                    lTax3 = 0.0
                End If
                ' The memo is passed through CRTF2Text only when it is non-empty; an empty or null
                ' memo clears the memo box.
                lEditor = dreader.Item("BEMemo") & ""
                If lEditor <> "" Then
                    lEditor = CRTF2Text(lEditor)
                End If
                txtBudget_ItemMemo.Text = lEditor
            End While
            ' CBool of a missing Session value gives False, so without the update permission the
            ' add controls stay disabled.
            imgaddExp.Enabled = CBool(Session("AllowUpdate_Budget"))
            lnkAddNewExp.Enabled = CBool(Session("AllowUpdate_Budget"))
            btnExpense.Enabled = True
            ' The same selection path serves deletion: when the stored action is "Delete", the row
            ' key set above is already in Session before lnkDelete_Click runs.
            If ViewState("ActionExpense") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)

            Else
                HideControls("Hide Grid", "Edit")
                cmdUpdate.Enabled = CBool(Session("AllowUpdate_Budget"))
                lnkUpdate.Enabled = CBool(Session("AllowUpdate_Budget"))
            End If
        Catch ex As Exception
            ' The alert is registered under a fixed key, so it appears at most once per response
            ' even if registered again.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Expense Load Message", "<script language=Javascript> alert('The selected expense row could not be loaded. Please check its values and try again.'); </script>")
        Finally
            ' Runs on success, failure and early exit alike; the reader and command are page
            ' fields, so they are reset to Nothing so no later handler sees a closed reader.
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try

    End Sub
    ''' <summary>
    ''' Calls lnkDelete_Click with Nothing for both arguments, the same way the selection handlers
    ''' call it.
    ''' </summary>
    Protected Sub gridService_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridService.DeleteCommand
        lnkDelete_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' For a single click, DataGrid raises ItemCommand before SelectedIndexChanged, so this flag is
    ''' already set when gridService_SelectedIndexChanged reads it. Any other argument leaves the
    ''' previous flag in place.
    ''' </summary>
    Protected Sub gridService_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridService.ItemCommand
        Dim commandArgument As String = e.CommandArgument.ToString()
        If commandArgument = "SelectRow" Then
            ViewState("ActionSrvc") = "Select"
        ElseIf commandArgument = "DeleteRow" Then
            ViewState("ActionSrvc") = "Delete"
        End If

    End Sub
    Protected Sub gridService_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridService.ItemDataBound
        ' Header, footer, pager and SelectedItem rows are skipped; only these three item types get
        ' their delete button adjusted.
        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.EditItem Or _
            e.Item.ItemType = ListItemType.AlternatingItem Then
            ' DataGrid renders an empty cell as "&nbsp;", so a row with no key counts as empty and
            ' gets no working delete button.
            If e.Item.Cells(0).Text.Replace("&nbsp;", "").Trim() <> "" Then
                ' If the user declines the confirm, the onclick returns false and the postback is
                ' cancelled.
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete?');")
            Else
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), System.Web.UI.WebControls.ImageButton).Enabled = False
            End If
            'Check Security
            If Not Session("DeleteRow_Budget") Then
                ' This check runs after the key check and overrides it: without the delete-row
                ' permission, rows with a key also end up disabled, with an explanatory tooltip.
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), System.Web.UI.WebControls.ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButtonSrvc"), System.Web.UI.WebControls.ImageButton).ToolTip = "Delete disabled due to security reason,please contact system administrator!!."
            End If
        End If
    End Sub
    Protected Sub gridService_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridService.PageIndexChanged
        Try
            ' The DataGrid does not rebind by itself on paging, so the new index is set first and
            ' the grid is then refilled for that page.
            gridService.CurrentPageIndex = e.NewPageIndex
            fp_FillServiceGrid()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub gridService_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridService.SelectedIndexChanged
        Dim lEditor As String = ""


        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        HideShowCombos()
        fp_ShowHideControls()
        Session("BudgetMode") = "Edit Activity"
        ' Stores the row key the same way as the expense path, but under BAID and with the "Edit
        ' Activity" mode.
        Session("BAID") = gridService.SelectedItem.Cells(0).Text
        sSql = "Select * from BudgetActivity where BAID = ? "
        cmd = New OleDb.OleDbCommand(sSql, Session("cnGlobal"))
        ' Unlike the expense lookup, the activity key is wrapped in braces before binding, so a
        ' key text k is sent as "{k}".
        cmd.Parameters.AddWithValue("@BAID", "{" & CStr(Session("BAID")) & "}")
        Try
            dreader = cmd.ExecuteReader
            While dreader.Read()
                txtEmp.Text = dreader.Item("EmployeeID") & ""
                ddEmpGroupId.SelectedValue = dreader.Item("EGID") & ""
                txtact.Text = dreader.Item("ActivityID") & ""
                ddAGID.SelectedValue = dreader.Item("AGID") & ""
                txtDesc.Text = dreader.Item("BADescription") & ""
                txtHrs.Text = dreader.Item("BAHours") & ""
                txtRate.Text = dreader.Item("BARate") & ""
                TxtCostRate.Text = dreader.Item("BACostRate") & ""
                txtDone.Text = dreader.Item("PercentComplete") & ""
                If txtDone.Text = "" Then
                Else
                End If
                lEditor = dreader.Item("BAMemo") & ""
                If lEditor <> "" Then
                    lEditor = CRTF2Text(lEditor)
                End If
                txtBudget_ItemMemo.Text = lEditor


                ' Activities load the three tax rates and custom fields but no markup, and their
                ' memo is set before the tax fields rather than after.
                txtTax1.Text = dreader.Item("BATax1_Rate") & ""
                txtTax2.Text = dreader.Item("BATax2_Rate") & ""
                txtTax3.Text = dreader.Item("BATax3_Rate") & ""
                TxtOther1.Text = dreader.Item("Other1") & ""
                TxtOther2.Text = dreader.Item("Other2") & ""
                TxtOther3.Text = dreader.Item("Other3") & ""

                Try
                    ' validate these custom fields against Data type assigned to them.It will return false if validation failed
                    If gf_ValidateCustomFields(TxtOther1, TxtOther2, TxtOther3, ViewState("Other1TypeBudgetActivity"), ViewState("Other2TypeBudgetActivity"), ViewState("Other3TypeBudgetActivity"), Page, True) = False Then
                    End If
                Catch ex As Exception

                End Try
            End While
            imgaddAct.Enabled = CBool(Session("AllowUpdate_Budget"))
            lnkAddNewAct.Enabled = CBool(Session("AllowUpdate_Budget"))

            btnService.Enabled = True
            ' Mirrors the expense path, using the "ActionSrvc" flag set in
            ' gridService_ItemCommand.
            If ViewState("ActionSrvc") = "Delete" Then
                lnkDelete_Click(Nothing, Nothing)
            Else
                HideControls("Hide Grid", "Edit")
                cmdUpdate.Enabled = CBool(Session("AllowUpdate_Budget"))
                lnkUpdate.Enabled = CBool(Session("AllowUpdate_Budget"))
            End If

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Activity Load Message", "<script language=Javascript> alert('The selected activity row could not be loaded. Please check its values and try again.'); </script>")
            ' Exit Sub inside the Catch still runs the Finally block, so the reader and command
            ' are released.
            Exit Sub
        Finally
            If Not dreader Is Nothing Then
                dreader.Close()
                dreader = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If

        End Try
    End Sub
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' A visible edit panel is closed first; the page is left only when no edit panel is
        ' showing, so leaving from an open edit takes two clicks.
        If pnlEditPanel.Style("display").ToLower = "block" Then
            HideControls("Hide Edit Panel", "Edit")
            Exit Sub
        End If
        fp_NavigateToHome()
    End Sub
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        ' Same two-step close as the image button, for the link button.
        If pnlEditPanel.Style("display").ToLower = "block" Then
            HideControls("Hide Edit Panel", "Edit")
            Exit Sub
        End If
        fp_NavigateToHome()
    End Sub
    Private Sub fp_NavigateToHome()
        ' Clears the cached table and all budget Session keys before the client script leaves the
        ' page, so the next visit starts without stale sort, SQL, key or permission values.
        _dataTable = Nothing
        fp_KillSessionVariables()
        Me.MaintainScrollPositionOnPostBack = False

        ' Request.Params searches the query string, form, cookies and server variables. When the
        ' caller is "Estimate", LogoutNavigator is called with true; otherwise it is called with
        ' no argument.
        If Not Request.Params("BgtCalledFrm") = Nothing AndAlso Request.Params("BgtCalledFrm") = "Estimate" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub
    ''' <summary>
    ''' Removes the sort and SQL state for both grids, the edit mode and keys, the permission flags
    ''' and the cached tables, so these must all be rebuilt on the next load.
    ''' </summary>
    Private Sub fp_KillSessionVariables()
        Session.Remove("fs_BudgExpOrderBy")
        Session.Remove("fs_BudgServOrderBy")
        Session.Remove("ls_BudgExpSql")
        Session.Remove("BudgetMode")
        Session.Remove("BEID")
        Session.Remove("BAID")
        Session.Remove("BudgetID")
        Session.Remove("BudgGridExp_LastSortField")
        Session.Remove("BudgGridExp_LastSortOrder")
        Session.Remove("BudgGridServ_LastSortOrder")
        Session.Remove("BudgGridServ_LastSortField")
        Session.Remove("ls_BudgServSql")
        Session.Remove("AllowToUse_Budget")
        Session.Remove("AllowToUse_Budget")
        Session.Remove("AllowUpdate_Budget")
        Session.Remove("AllowDelete_Budget")
        Session.Remove("AllowAddNew_Budget")
        Session.Remove("DeleteRow_Budget")
        Session.Remove("AllowReadUpdateDelete_Budget")
        Session.Remove("AllowPrint_Budget")
        Session.Remove("AllowUpdateApproved_Budget")
        Session.Remove("ServiceTb")
        Session.Remove("ExpenseTb")

    End Sub
    ''' <summary>
    ''' The image button and the link button both save through fp_UpdateBudget, so either one gives
    ''' the same result.
    ''' </summary>
    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateBudget()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateBudget()
    End Sub
End Class
End Namespace
