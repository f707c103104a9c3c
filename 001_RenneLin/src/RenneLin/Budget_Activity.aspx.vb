' Partial code-behind for the budget page. It writes the budget header back to the Budget table
' and switches the item editor between activity (service) entry and expense entry. The current
' editor mode lives in Session("BudgetMode"). The add routines clear the input fields only while
' that mode is empty, then set it, so later calls keep what the user typed. Session permission
' flags decide whether saving is enabled, and both save controls run fp_SaveActivityExpense and
' then HideControls.
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Updates the Budget row chosen in ddBudgetId from the header controls. OleDb binds ?
    ''' placeholders by position, not by name, so the AddWithValue calls below must stay in the same
    ''' order as the placeholders in sSql.
    ''' </summary>
    Private Sub fp_UpdateExistingBudget()
        Dim lIsLocked As Short
        If chkApprove.Checked = True Then
            ' -1 is VB's numeric True, so the lock flag is stored as -1 (approved) or 0.
            lIsLocked = -1
        Else
            lIsLocked = 0
        End If
        'Make current date as the last updated date
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ' The SQL provider takes the formatted date in single quotes. Other providers take it
            ' between # delimiters, the Access date-literal form.
            strLastUpdated = "'" & MakeUSDATE(DateTime.UtcNow, True) & "'"
        Else
            strLastUpdated = " #" & MakeUSDATE(DateTime.UtcNow, True) & "# "
        End If

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            sSql = "UPDATE Budget SET " & _
                    "BudgetGroupDesc=?" & _
                    ",EmployeeID =?" & _
                    ",Status=?" & _
                    ",FSID=?" & _
                    ",FSExpID=?" & _
                    ",IsLocked =" & lIsLocked & _
                    ",BudgetMiscAmt =?" & _
                    ",LastUpdated=" & strLastUpdated & _
                    " WHERE BudgetID =?"

        Else
            sSql = "UPDATE Budget SET " & _
                    "BudgetGroupDesc=?" & _
                    ",EmployeeID =?" & _
                    ",Status=?" & _
                    ",FSID=?" & _
                    ",FSExpID=?" & _
                    ",IsLocked =" & lIsLocked & _
                    ",BudgetMiscAmt =?" & _
                    ",LastUpdated=" & strLastUpdated & _
                    " WHERE BudgetID =?"
        End If

        Try
            ' Runs on the shared connection kept in Session("cnGlobal"). Nothing here opens it,
            ' and ExecuteNonQuery needs an open connection.
            cmd = New OleDbCommand(sSql, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("@BudgetGroupDesc", txtBudgetDesc.Text)
            cmd.Parameters.AddWithValue("@EmployeeID", txtCreatedby.Text.Trim())
            cmd.Parameters.AddWithValue("@Status", ddStatus.SelectedValue)
            cmd.Parameters.AddWithValue("@FSID", ddSFS.SelectedValue)
            cmd.Parameters.AddWithValue("@FSExpID", ddEFS.SelectedValue)
            ' The misc amount is converted by gf_ConvertNumToUSDecimal before binding rather than
            ' passed as raw text.
            cmd.Parameters.AddWithValue("@BudgetMiscAmt", gf_ConvertNumToUSDecimal(txtMiscAmt.Text.Trim()))
            cmd.Parameters.AddWithValue("@BudgetID", ddBudgetId.SelectedValue)
            cmd.ExecuteNonQuery()
        Catch Excep As Exception
            ' A bare Throw hands the error to the caller with its original stack trace.
            Throw
        End Try

    End Sub

    Private Sub fp_AddActivity()
        ' Fields are cleared only when no mode is active. If the page is already in a mode,
        ' entered values are kept.
        If Session("BudgetMode") = "" Then
            txtEmp.Text = ""
            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""

            txtTax1.Text = ""
            txtTax2.Text = ""
            txtTax3.Text = ""
            ddEmpGroupId.SelectedValue = ""

            txtact.Text = ""
            ddAGID.SelectedValue = ""
            txtDesc.Text = ""
            txtHrs.Text = ""
            txtRate.Text = ""
            TxtCostRate.Text = ""

            txtDone.Text = ""

            txtBudget_ItemMemo.Text = ""

        End If
        btnService.Enabled = False
        btnExpense.Enabled = True
        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
        imgaddExp.Enabled = Session("AllowUpdate_Budget")
        gridService.Visible = True
        GridExpense.Visible = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        ' The mode is set after the clearing block, so a repeat call finds it non-empty and leaves
        ' the fields alone.
        Session("BudgetMode") = "New Activity"

        HideShowCombos()

        cmdSave.Enabled = Session("AllowUpdate_Budget")
        lnkSave.Enabled = Session("AllowUpdate_Budget")

        ' When the approve box was checked and the user may not update approved budgets, saving is
        ' turned off. This must follow the lines above because it overrides them.
        If Session("chkApproveChkd") = True And Session("AllowUpdateApproved_Budget") = False Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        fp_ShowHideControls()

        fp_FillServiceGrid()

        ' Uses the custom caption from ViewState when one is stored. Otherwise it keeps the
        ' label's current text without its trailing colon. The colon is then appended.
        Lbl1Other1.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other1")), Lbl1Other1.Text.TrimEnd(":"c), ViewState("BudgetActivity_CustomLabel_Other1"))
        ' For example, label "Rate:" with nothing in ViewState is trimmed to "Rate" and becomes
        ' "Rate:" again, so repeated calls never stack colons.
        Lbl1Other1.Text &= ":"

        Lbl1Other2.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other2")), Lbl1Other2.Text.TrimEnd(":"c), ViewState("BudgetActivity_CustomLabel_Other2"))
        Lbl1Other2.Text &= ":"

        Lbl1Other3.Text = IIf(IsNothing(ViewState("BudgetActivity_CustomLabel_Other3")), Lbl1Other3.Text.TrimEnd(":"c), ViewState("BudgetActivity_CustomLabel_Other3"))
        Lbl1Other3.Text &= ":"

    End Sub
    ''' <summary>
    ''' Counterpart of fp_AddActivity for expenses: it clears the expense fields, shows GridExpense
    ''' instead of gridService and sets the mode to "New Expense".
    ''' </summary>
    Private Sub fp_AddExpense()

        If Session("BudgetMode") = "" Then
            txtEmp.Text = ""

            ddEmpGroupId.SelectedValue = ""

            txtExp.Text = ""
            txtact.Text = ""

            ddXGID.SelectedValue = ""
            txtDesc.Text = ""
            txtUnit.Text = ""
            txtCost.Text = ""

            txtMU.Text = ""

            txtTax1.Text = ""
            txtTax2.Text = ""
            txtTax3.Text = ""
            TxtOther1.Text = ""
            TxtOther2.Text = ""
            TxtOther3.Text = ""

            txtBudget_ItemMemo.Text = ""
        End If
        btnService.Enabled = True
        btnExpense.Enabled = False
        ' Turns on the add-activity links so the user can switch back to activity entry.
        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
        imgaddAct.Enabled = Session("AllowUpdate_Budget")
        gridService.Visible = False
        GridExpense.Visible = True
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        Session("BudgetMode") = "New Expense"

        HideShowCombos()

        cmdSave.Enabled = Session("AllowUpdate_Budget")
        lnkSave.Enabled = Session("AllowUpdate_Budget")
        If Session("chkApproveChkd") = True And Session("AllowUpdateApproved_Budget") = False Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        fp_ShowHideControls()

        fp_FillExpenseGrid()


    End Sub
    ''' <summary>
    ''' The image button and the link button follow the same save path.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveActivityExpense()
        HideControls("Hide Edit Panel", "Edit")
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkSave.Click
        fp_SaveActivityExpense()
        HideControls("Hide Edit Panel", "Edit")
    End Sub

End Class
End Namespace
