' Adds client-side behaviour to the budget page's controls just before it renders, and handles
' several small postbacks. Page_PreRender attaches autocomplete handlers, popup launchers and
' delete prompts, then sets which buttons are visible from their Enabled state and from the edit
' panel's CSS display value. HideControls sets that display value when switching between the grid
' view and the edit panel, so PreRender depends on it having run earlier in the request or on a
' prior one. The SFS and EFS dropdown handlers reload an employee's rates through a parameterized
' OleDb query on the connection held in Session("cnGlobal"), then rebuild the code and group
' lists. JsQueryValue encodes every page value placed inside a window.open URL.
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs after the postback event handlers, so the Enabled states they set are final when read
    ''' here. Attributes are re-added on every request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' All lookup textboxes share the one suggestion list 'lstMatch'. Turning autocomplete off
        ' stops the browser's own dropdown from covering it.
        txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtEmp.Attributes.Add("autocomplete", "off")
        txtact.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtact.Attributes.Add("autocomplete", "off")

        txtExp.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtExp.Attributes.Add("autocomplete", "off")

        txtCreatedby.Attributes.Add("onkeyup", "javascript:GetItemsBudget(this,'lstMatch',event)")
        txtCreatedby.Attributes.Add("autocomplete", "off")
        txtCreatedby.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtCreatedby')")

        ' chkShowVendors chooses the list mode sent to frmList: txtBx=2&ReqObj=1 when checked,
        ' txtBx=1&ReqObj=0 otherwise. reqtextbxName tells the popup which textbox to fill.
        If chkShowVendors.Checked = True Then
            ' Setting Hidden2 to 1 records that a lookup popup was opened. The onfocus handlers
            ' below check it to post back when the user returns to the textbox.
            lnkEmpList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmp&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
            lstEmp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtCreatedby&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            lnkEmpList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmp&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
            lstEmp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtCreatedby&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        ' The session's SkipEmployeeControl value is forwarded to the list page as it stands,
        ' while CRul=True is fixed.
        lnkactList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&CRul=True&reqtextbxName=txtact&flts=false&SkipEmployeeControl=" & Session("giBudget_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        lnkExpList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&CRul=True&reqtextbxName=txtExp&flts=false&SkipEmployeeControl=" & Session("giBudget_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")

        ' __doPostBack with the textbox id as target makes the server handle the value picked in
        ' the popup. It fires only while Hidden2 is 1.
        txtact.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtact','');")
        txtExp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtExp','');")
        txtEmp.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtEmp','');")

        txtEmp.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtEmp')")
        txtact.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtact')")
        txtExp.Attributes.Add("onblur", "javascript:hideListboxBudg('lstMatch','txtExp')")

        ' The new-budget window is prefilled with the creator and both fiscal selections. Without
        ' permission the attributes are removed, so a handler added on an earlier request, which
        ' would persist in view state, does nothing.
        If Session("AllowAddNew_Budget") = True Then
            lnkNew.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Budget/NewBudget.aspx?CreatedBy=" & JsQueryValue(txtCreatedby.Text) & "&SfsID=" & JsQueryValue(ddSFS.SelectedValue) & "&EfsID=" & JsQueryValue(ddEFS.SelectedValue) & "','AddNewBudget','status=0,top=300,left=250,toolbar=0,height=208,scrollbars=0,resizable=0,width=456');Nwnd.focus();")
            ' The button version ends with return false to cancel the button's own postback. The
            ' link uses href instead.
            cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Budget/NewBudget.aspx?CreatedBy=" & JsQueryValue(txtCreatedby.Text) & "&SfsID=" & JsQueryValue(ddSFS.SelectedValue) & "&EfsID=" & JsQueryValue(ddEFS.SelectedValue) & "','AddNewBudget','status=0,top=300,left=250,toolbar=0,height=208,scrollbars=0,resizable=0,width=456');Nwnd.focus();return false;")
        Else
            lnkNew.Attributes.Remove("href")
            cmdNew.Attributes.Remove("onclick")
        End If
        ' Only an "Active" status enables invoicing and assigning. Any other status disables all
        ' four controls.
        If ddStatus.SelectedValue.Trim = "Active" Then
            lnkInvoice.Enabled = True
            cmdInvoice.Enabled = True
            ' The assign permission is read from ViewState, so it must have been stored on an
            ' earlier request. A missing value converts to False.
            cmdAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")
            lnkAssign.Enabled = ViewState("AllowAssigntoProjects_Budget")
            lnkInvoice.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?BudgetID=" & JsQueryValue(ddBudgetId.SelectedValue.Trim) & "','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();")
            cmdInvoice.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Billing/ManualInvoice.aspx?BudgetID=" & JsQueryValue(ddBudgetId.SelectedValue.Trim) & "','CreateInvoice','status=0,top=100,left=50,toolbar=0,scrollbars=1,resizable=1,width=900');Nwnd.focus();return false;")
            cmdAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=Budget&SchdlID=" & JsQueryValue(ddBudgetId.SelectedValue.Trim) & "','Assign','status=0,top=100,left=50,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")

            ' lnkAssign gets its href only when assigning is allowed. cmdAssign's onclick is
            ' always added, but the button may be disabled.
            If cmdAssign.Enabled Then
                lnkAssign.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=Budget&SchdlID=" & JsQueryValue(ddBudgetId.SelectedValue.Trim) & "','Assign','status=0,top=100,left=50,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();")
            End If
        Else
            lnkInvoice.Enabled = False
            cmdInvoice.Enabled = False
            cmdAssign.Enabled = False
            lnkAssign.Enabled = False
        End If

        lnkbtnshowEst.Attributes.Add("href", "javascript:OpenPageFrmBudget('../Estimate/Estimate.aspx?EstCalledFrm=Budget','Estimate')")

        ' The prompt uses the session's custom label for a budget. The script refuses to delete
        ' while cmdDeleteBudget is disabled, which also guards the link. With no budgets, both
        ' handlers are removed.
        If ddBudgetId.Items.Count > 0 Then
            cmdDeleteBudget.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeleteBudget').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Budget_CustomLabel") & "?');}")
            lnkDeleteBudget.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDeleteBudget').disabled==true){return false;} else{ return confirm('Are you sure you want to delete this " & Session("Budget_CustomLabel") & "?');}")
        Else
            cmdDeleteBudget.Attributes.Remove("onclick")
            lnkDeleteBudget.Attributes.Remove("onclick")
        End If

        ' In expense modes, leaving any tax box recalculates the total on the client. Activity
        ' modes remove that handler. Any other mode leaves the handlers as they were.
        If Session("BudgetMode") = "New Expense" Or Session("BudgetMode") = "Edit Expense" Then
            txtTax1.Attributes.Add("onblur", "javascript:totalcost()")
            txtTax2.Attributes.Add("onblur", "javascript:totalcost()")
            txtTax3.Attributes.Add("onblur", "javascript:totalcost()")
        ElseIf Session("BudgetMode") = "New Activity" Or Session("BudgetMode") = "Edit Activity" Then
            txtTax1.Attributes.Remove("onblur")
            txtTax2.Attributes.Remove("onblur")
            txtTax3.Attributes.Remove("onblur")
        End If
        ' Numeric-only key filtering applies in every mode.
        txtTax1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtTax3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        ' With no budget in the dropdown there is nothing to add lines to. These Enabled values
        ' feed the visibility logic below.
        If ddBudgetId.Items.Count < 1 Then
            imgaddAct.Enabled = False
            lnkAddNewAct.Enabled = False
            imgaddExp.Enabled = False
            lnkAddNewExp.Enabled = False
            imgaddExpPnlEdit.Enabled = False
            lnkAddNewExpPnlEdit.Enabled = False
            imgaddActPnlEdit.Enabled = False
            lnkAddNewActPnlEdit.Enabled = False
        End If


        ' Visibility mirrors Enabled, so event handlers only need to enable or disable these
        ' buttons.
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = lnkSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = lnkUpdate.Enabled

        ' "block" means HideControls has opened the edit panel, so every add-new control is hidden
        ' while editing.
        If pnlEditPanel.Style("display").ToString.ToLower = "block" Then
            lnkAddNewExp.Visible = False
            imgaddExp.Visible = False
            lnkAddNewAct.Visible = False
            imgaddAct.Visible = False
            imgaddExpPnlEdit.Visible = False
            lnkAddNewExpPnlEdit.Visible = False
            imgaddActPnlEdit.Visible = False
            lnkAddNewActPnlEdit.Visible = False
        Else
            lnkAddNewExp.Visible = lnkAddNewExp.Enabled
            imgaddExp.Visible = imgaddExp.Enabled
            lnkAddNewAct.Visible = lnkAddNewAct.Enabled
            imgaddAct.Visible = imgaddAct.Enabled
            ' The PnlEdit copies follow imgaddExp's and imgaddAct's Enabled state, not their own.
            imgaddExpPnlEdit.Visible = imgaddExp.Enabled
            lnkAddNewExpPnlEdit.Visible = imgaddExp.Enabled
            imgaddActPnlEdit.Visible = imgaddAct.Enabled
            lnkAddNewActPnlEdit.Visible = imgaddAct.Enabled

            ' When add buttons are enabled, btnExpense and btnService decide which pair shows.
            ' Example: btnExpense.Enabled = True and lnkAddNewAct.Enabled = True shows only the
            ' activity pair, even if the expense pair is enabled. The btnService branch is tried
            ' only if that first test fails.
            If btnExpense.Enabled = True And lnkAddNewAct.Enabled = True Then
                lnkAddNewAct.Visible = True
                imgaddAct.Visible = True
                lnkAddNewExp.Visible = False
                imgaddExp.Visible = False
            ElseIf btnService.Enabled = True And lnkAddNewExp.Enabled Then
                lnkAddNewAct.Visible = False
                imgaddAct.Visible = False
                lnkAddNewExp.Visible = True
                imgaddExp.Visible = True
            End If
        End If


        ' Cancel is shown only when Update is hidden. In that case the totals panel is disabled
        ' until HideControls enables it again.
        If cmdUpdate.Visible = True Then
            cmdCancel.Visible = False
            lnkCancel.Visible = False
        Else
            cmdCancel.Visible = True
            lnkCancel.Visible = True

            pnlTotalSummary.Enabled = False
        End If

    End Sub

    Protected Sub ddEFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEFS.SelectedIndexChanged
        ' Runs only when an employee is entered, and clears the group selection first. The service
        ' grid being visible means the activity view: rates reload and hours reset to 0 before the
        ' activity codes are rebuilt. Otherwise expense codes are rebuilt.
        If txtEmp.Text <> "" Then
            ddEmpGroupId.SelectedValue = ""
            Try
                If gridService.Visible = True Then
                    ' OleDb binds ? parameters by position, so the name given to AddWithValue does
                    ' not matter. If several rows match, the last row's rates win. If none match,
                    ' the rate boxes keep their old values. Appending "" turns DBNull into an
                    ' empty string.
                    sSql = "Select * from Employee where EmployeeID = ?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                    dreader = cmd.ExecuteReader
                    While dreader.Read
                        txtRate.Text = dreader("EmpBillRate") & ""
                        TxtCostRate.Text = dreader("EmpCostRate") & ""
                    End While
                    txtHrs.Text = 0
                    ' cmd and dreader are class-level fields. Setting them to Nothing after
                    ' closing keeps the Finally block from closing them a second time.
                    cmd.Dispose()
                    cmd = Nothing
                    dreader.Close()
                    dreader = Nothing
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If
            Catch ex As Exception
                ' The exception is rethrown unchanged after the Finally block's cleanup.
                Throw
            Finally
                If Not cmd Is Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not dreader Is Nothing Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try
        End If

        ' A group is still selected only when no employee was entered, since the block above
        ' clears it. In that case the employee is cleared and expense codes reload.
        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            fp_ExpenseCode()
        End If

        ' Runs in every case, rebuilding expense groups for the new end fiscal selection.
        fp_EFSExpGrp()
    End Sub

    Protected Sub ddSFS_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddSFS.SelectedIndexChanged
        ' Same employee path as the EFS handler.
        If txtEmp.Text <> "" Then
            ddEmpGroupId.SelectedValue = ""
            Try
                If gridService.Visible = True Then
                    sSql = "Select * from Employee where EmployeeID = ?"
                    cmd = New OleDbCommand(sSql, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@EmployeeID", txtEmp.Text.Trim)
                    dreader = cmd.ExecuteReader
                    While dreader.Read
                        txtRate.Text = dreader("EmpBillRate") & ""
                        TxtCostRate.Text = dreader("EmpCostRate") & ""
                    End While
                    txtHrs.Text = 0
                    cmd.Dispose()
                    cmd = Nothing
                    dreader.Close()
                    dreader = Nothing
                    fp_ActivityCode()
                Else
                    fp_ExpenseCode()
                End If
            Catch ex As Exception
                Throw
            Finally
                If Not cmd Is Nothing Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not dreader Is Nothing Then
                    dreader.Close()
                    dreader = Nothing
                End If
            End Try
        End If

        ' Unlike the EFS handler, the group path here zeroes both rates and the hours and rebuilds
        ' activity codes rather than expense codes.
        If ddEmpGroupId.SelectedValue <> "" Then
            txtEmp.Text = ""
            txtRate.Text = 0
            TxtCostRate.Text = 0
            txtHrs.Text = 0
            fp_ActivityCode()
        End If

        ' Runs in every case, rebuilding activity groups for the new start fiscal selection.
        fp_SFS_ActGrp()
    End Sub

    Protected Sub chkGetRatesFromActivity_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGetRatesFromActivity.CheckedChanged
        ' Activity codes are rebuilt so the rates follow the checkbox's new state.
        fp_ActivityCode()
    End Sub

    Protected Sub ChkApprovedOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkApprovedOnly.CheckedChanged
        ' Combos are refilled first, then the selected budget's details reload from the refreshed
        ' lists.
        fp_FillCombos()
        fp_SelectBudgetDetails()
    End Sub

    Protected Sub lnkCancel0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel0.Click
        ' Toggles the memo panel. The link text swaps between the collapsed and expanded labels.
        ControlHoursChecker.gp_HandleCollapsible_Panel(lnkCancel0, Panel8, "(+) Memo", "(-) Memo")
    End Sub

    Protected Sub lnkShowCustomFields_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkShowCustomFields.Click
        ControlHoursChecker.gp_HandleCollapsible_Panel(lnkShowCustomFields, PanelCustomFields22, "(+) Custom Fields", "(-) Custom Fields")
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        ' Requires a selected budget. The item's text, not its value, is passed to FileAttach as
        ' the ID.
        If ddBudgetId.SelectedIndex <> -1 Then
            Dim sBudID As String = ddBudgetId.SelectedItem.Text
            Dim sSciptStart As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & JsQueryValue(sBudID)
            sSciptStart += "&Type=" & FileAttachmentEntryType.Budget & "'"
            If sBudID <> "" Then
                ' An empty ID registers no script. The fixed key "MyWin" means a second
                ' registration with this key in the same request is ignored.
                ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", sSciptStart & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches pMode trimmed and case-insensitively against the two labels. Any other value changes
    ''' only pnlTotalSummary.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid", Optional ByVal pAction As String = "Edit")
        Select Case pMode.Trim.ToUpper
            ' Grid view shows both grids, Panel1 and the bottom bar, hides the edit panel and its
            ' toolbar, unlocks the budget dropdown and points help at the general page.
            Case "Hide Edit Panel".Trim.ToUpper
                gridService.Style.Add("display", "block")
                gridService.Style.Add("top", "282px")
                GridExpense.Style.Add("display", "block")
                GridExpense.Style.Add("top", "282px")
                Panel1.Style.Add("display", "block")
                Panel1.Style.Add("top", "287px")
                pnlEditPanel.Style.Add("display", "none")
                pnlEditPanel.Style.Add("top", "287px")
                pnlToolBarNewEdit.Style.Add("display", "none")
                pnlBottom.Style.Add("display", "block")
                chkApprove.Visible = False
                chkShowVendors.Visible = False
                chkGetRatesFromActivity.Visible = False
                ddBudgetId.Enabled = True

                pnlMain.Style.Add("display", "block")
                pnlMain.Style.Add("top", "75px")

                lnkHelp.Attributes.Add("onclick", "javascript: DisplayHelp('/project_management/budget/budget.htm','false');return false;")
                cmdHelp.Attributes.Add("onclick", "javascript: DisplayHelp('/project_management/budget/budget.htm','false');return false;")
            Case "Hide Grid".Trim.ToUpper
                ' Help follows the session mode. Edit modes keep whatever help handler was set
                ' before.
                If (Session("BudgetMode") = "New Expense") Then
                    lnkHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/project_management/budget/budget_expense.htm','false');return false;")
                    cmdHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/project_management/budget/budget_expense.htm','false');return false;")


                ElseIf (Session("BudgetMode") = "New Activity") Then
                    lnkHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/project_management/budget/budget_service.htm','false');return false;")
                    cmdHelpPnlEdit.Attributes.Add("onclick", "javascript: DisplayHelp('/project_management/budget/budget_service.htm','false');return false;")

                End If
                ' Edit view is the reverse: the grids are hidden, the edit panel and toolbar are
                ' shown, and the budget dropdown is locked while a line is edited.
                gridService.Style.Add("display", "none")
                gridService.Style.Add("top", "285px")
                GridExpense.Style.Add("display", "none")
                GridExpense.Style.Add("top", "285px")
                Panel1.Style.Add("display", "none")
                Panel1.Style.Add("top", "287px")

                pnlMain.Style.Add("display", "block")
                pnlMain.Style.Add("top", "75px")

                pnlEditPanel.Style.Add("display", "block")
                pnlEditPanel.Style.Add("top", "287px;")
                pnlBottom.Style.Add("display", "none")
                pnlToolBarNewEdit.Style.Add("display", "block")
                pnlToolBarNewEdit.Style.Add("top", "2px;")
                chkApprove.Visible = True
                chkShowVendors.Visible = True
                chkGetRatesFromActivity.Visible = True
                ddBudgetId.Enabled = False

        End Select
        ' Runs for every mode, undoing the disable that PreRender applies when Cancel is visible.
        pnlTotalSummary.Enabled = True
    End Sub


    Protected Sub cmdNewClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewClose.Click
        ' Reuses the cancel logic with Nothing for sender and e, then returns to the grid view.
        cmdCancel_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel", "Edit")
    End Sub

    Protected Sub lnkNewClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewClose.Click
        ' Same as cmdNewClose_Click, for the link form of the close control.
        cmdCancel_Click(Nothing, Nothing)
        HideControls("Hide Edit Panel", "Edit")
    End Sub

    Protected Sub lnkAddNewActPnlEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewActPnlEdit.Click
        ' The edit-panel add controls forward to the main add handlers with Nothing arguments, so
        ' both paths run the same code.
        lnkAddNewAct_Click(Nothing, Nothing)
    End Sub

    Protected Sub imgaddActPnlEdit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddActPnlEdit.Click
        lnkAddNewAct_Click(Nothing, Nothing)
    End Sub

    Protected Sub lnkAddNewExpPnlEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAddNewExpPnlEdit.Click
        lnkAddNewExp_Click(Nothing, Nothing)
    End Sub

    Protected Sub imgaddExpPnlEdit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgaddExpPnlEdit.Click
        lnkAddNewExp_Click(Nothing, Nothing)
    End Sub

    Protected Sub lnkPrintPnlEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrintPnlEdit.Click
        ' Both print controls in the edit panel forward to lnkPrint_Click with Nothing arguments.
        lnkPrint_Click(Nothing, Nothing)
    End Sub


    Protected Sub cmdPrintPnlEdit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrintPnlEdit.Click
        lnkPrint_Click(Nothing, Nothing)
    End Sub

    Protected Sub txtCreatedby_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCreatedby.TextChanged
        ' Moves focus to the status dropdown once the creator changes.
        ddStatus.Focus()
    End Sub

    ''' <summary>
    ''' Percent-encodes first, so &amp;, = and ? in a value cannot split the query string, then
    ''' escapes the result for a single-quoted JavaScript string. Nothing becomes an empty string.
    ''' Example: "A&amp;B" becomes "A%26B".
    ''' </summary>
    Private Shared Function JsQueryValue(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(If(value, "")))
    End Function


End Class
End Namespace
