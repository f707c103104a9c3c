' Handles postback events for an invoice review grid. It rebuilds multi-select filter lists from
' posted values, and rebinds the grid from the DataTable cached in Session("dtIR") when the page,
' page size or sort changes. It attaches client-side script to grid rows as they bind, and sends
' each toolbar button and its matching link to the same helper routine. After each paging,
' page-size or sort rebind, fp_FillInvNoGridColumn runs and then fp_ApplyColorCode, because
' DataBind regenerates the items they decorate. Session carries the sort state, the selected-row
' flags and the permission flags from one request to the next.
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.IO
Imports System.Web.HttpContext
Namespace RenneLin
Partial Public Class InvReview
  Inherits System.Web.UI.Page
  Implements System.Web.SessionState.IRequiresSessionState

#Region "Controls"
#End Region

#Region "Form Var's "

#End Region
#Region "fp_keepListsAlive"
  ''' <summary>
  ''' Rebuilds one list box from the values posted for it, so the list and its selection survive the
  ''' postback. For the project, PM and client lists, a checked box with typed text (not an "Items
  ''' Selected" summary) takes priority over the posted values. When neither source applies, Exit
  ''' Sub leaves the list exactly as rendered.
  ''' </summary>
  Private Sub fp_keepListsAlive(ByVal lstName As String)
    Select Case lstName
      Case "lstMatch"
        If chkProj.Checked = True And txtProj.Text.Trim <> "" And InStr(txtProj.Text.Trim, "Items Selected") < 1 Then
          ' The " |. " marker is appended so the typed text passes the marker test below; for
          ' example, "P1" becomes "P1 |. " and is added as an item.
          getProjectIds = Split(txtProj.Text.Trim & " |. ", ",")
        Else
          ' Request.Form returns the list's selected values joined with commas; Nothing means the
          ' list posted no selection.
          If Request.Form(lstName) Is Nothing = False Then getProjectIds = Split(Request.Form(lstName), ",") Else Exit Sub
        End If
        ' Items are cleared before re-adding so that items restored from view state are not
        ' duplicated.
        lstMatch.Items.Clear()
        If getProjectIds.Length > 0 Then
          For i As Integer = 0 To getProjectIds.Length - 1
            ' Only values containing the " |. " marker become items; any other posted value is
            ' dropped.
            If InStr(getProjectIds(i), " |. ") > 0 Then
              lstMatch.Items.Add(getProjectIds(i))
            End If
          Next
          ' Every rebuilt item is selected, so the whole list posts back again on the next
          ' request.
          For cnt As Integer = 0 To lstMatch.Items.Count - 1
            lstMatch.Items(cnt).Selected = True
          Next
        End If
      Case "lbPM"
        If chkPM.Checked = True And txtPM.Text.Trim <> "" And InStr(txtPM.Text.Trim, "Items Selected") < 1 Then
          getEmplyeeIds = Split(txtPM.Text.Trim & " |. ", ",")
        Else
          If Request.Form(lstName) Is Nothing = False Then getEmplyeeIds = Split(Request.Form(lstName), ",") Else Exit Sub
        End If
        lbPM.Items.Clear()
        If getEmplyeeIds.Length > 0 Then
          For i As Integer = 0 To getEmplyeeIds.Length - 1
            If InStr(getEmplyeeIds(i), " |. ") > 0 Then
              lbPM.Items.Add(getEmplyeeIds(i))
            End If
          Next
          For cnt As Integer = 0 To lbPM.Items.Count - 1
            lbPM.Items(cnt).Selected = True
          Next
        End If
      Case "lbClient"
        If chkClient.Checked = True And txtClient.Text.Trim <> "" And InStr(txtClient.Text.Trim, "Items Selected") < 1 Then
          getClientIds = Split(txtClient.Text.Trim & " |. ", ",")
        Else
          If Request.Form(lstName) Is Nothing = False Then getClientIds = Split(Request.Form(lstName), ",") Else Exit Sub
        End If
        lbClient.Items.Clear()
        If getClientIds.Length > 0 Then
          For i As Integer = 0 To getClientIds.Length - 1
            If InStr(getClientIds(i), " |. ") > 0 Then
              lbClient.Items.Add(getClientIds(i))
            End If
          Next
          For cnt As Integer = 0 To lbClient.Items.Count - 1
            lbClient.Items(cnt).Selected = True
          Next
        End If
      ' Unlike the other lists, every posted invoice number is added without the marker test, and
      ' an empty post leaves the list untouched rather than exiting early.
      Case "lbInvNo"
        If Request.Form(lstName) Is Nothing = False Then
          getInvNums = Split(Request.Form(lstName), ",")
          lbInvNo.Items.Clear()
          If getInvNums.Length > 0 Then
            For i As Integer = 0 To getInvNums.Length - 1
              lbInvNo.Items.Add(getInvNums(i))
            Next
            For cnt As Integer = 0 To lbInvNo.Items.Count - 1
              lbInvNo.Items(cnt).Selected = True
            Next
          End If
        End If
      ' This list has no typed-text override; only posted values are used.
      Case "lbPG"
        If Request.Form(lstName) Is Nothing = False Then getPGIds = Split(Request.Form(lstName), ",") Else Exit Sub
        lbPG.Items.Clear()
        If getPGIds.Length > 0 Then
          For i As Integer = 0 To getPGIds.Length - 1
            If InStr(getPGIds(i), " |. ") > 0 Then
              lbPG.Items.Add(getPGIds(i))
            End If
          Next
          For cnt As Integer = 0 To lbPG.Items.Count - 1
            lbPG.Items(cnt).Selected = True
          Next
        End If
      Case "lbCG"
        If Request.Form(lstName) Is Nothing = False Then
          getCGIds = Split(Request.Form(lstName), ",")
          lbCG.Items.Clear()
          If getCGIds.Length > 0 Then
            For i As Integer = 0 To getCGIds.Length - 1
              If InStr(getCGIds(i), " |. ") > 0 Then
                lbCG.Items.Add(getCGIds(i))
              End If
            Next
            For cnt As Integer = 0 To lbCG.Items.Count - 1
              lbCG.Items(cnt).Selected = True
            Next
          End If
        End If
    End Select
  End Sub
#End Region
#Region "Control Events"

  ''' <summary>
  ''' Each image button and link pair calls the same routine, so changing behaviour in one place
  ''' affects both controls.
  ''' </summary>
  Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdClose.Click
    fp_NavigateToHome()
  End Sub
  Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
    fp_NavigateToHome()
  End Sub
  Private Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdRefresh.Click
    fp_RetrieveInvoices(False)
  End Sub
  ''' <summary>
  ''' The grid returns to page 0 because the old page index may exceed the page count under the new
  ''' size. The selection is cleared because row indexes now point at different rows.
  ''' </summary>
  Private Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
    gridIR.CurrentPageIndex = 0
    ' SelectedValue is a string and is converted implicitly to the integer page size.
    gridIR.PageSize = ddRows.SelectedValue
    gridIR.SelectedIndex = -1
    ' Rebinds from the cached table rather than querying again, so the data shown is what the last
    ' retrieval stored.
    BindGrid(gridIR, CType(Session("dtIR"), DataTable))
    fp_FillInvNoGridColumn()
    fp_ApplyColorCode()
  End Sub
  ''' <summary>
  ''' ItemCreated also runs when items are rebuilt from view state, so these header tooltips survive
  ''' postbacks that do not rebind. The cell indexes are positional, so reordering columns moves the
  ''' tooltips.
  ''' </summary>
  Protected Sub gridIR_ItemCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemCreated
    If e.Item.ItemType = ListItemType.Header Then
      e.Item.Cells(12).ToolTip = "Main Service Tax"
      e.Item.Cells(13).ToolTip = "Main Expense Tax"
      e.Item.Cells(25).ToolTip = "Approval Status"
    End If
  End Sub
  Private Sub gridIR_PageIndexChanged(ByVal source As System.Object, _
    ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridIR.PageIndexChanged
    ' Any failure in this handler stops the remaining steps and is shown to the user.
    Try
      ' Same rebind sequence as the page-size change, but the existing page size is kept.
      gridIR.CurrentPageIndex = e.NewPageIndex
      gridIR.SelectedIndex = -1
      BindGrid(gridIR, CType(Session("dtIR"), DataTable))
      fp_FillInvNoGridColumn()
      gridIR.SelectedIndex = -1
      fp_ApplyColorCode()
    Catch ex As Exception
      Alert.Show(ex.Message.ToString())
    End Try
  End Sub
  ''' <summary>
  ''' Runs only during DataBind, once per grid item, and wires client script using each control's
  ''' rendered ClientID.
  ''' </summary>
  Private Sub gridIR_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridIR.ItemDataBound
    Dim lsTemplateFolder As String = ""
    Dim lsTemplateFile As String = ""

    Select Case e.Item.ItemType
      Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
        If e.Item.FindControl("txtInvoiceNo") Is Nothing = False Then
          ' The ClientID is passed so the page script can find this row's textbox; the width is
          ' forced inline.
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onchange", "javascript: txtIsValidInvNo('" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).ClientID & "');")
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Attributes.Add("onfocus", "javascript: txtBoxFocused('" & CType(e.Item.FindControl("txtInvoiceNo"), TextBox).ClientID & "');")
          CType(e.Item.FindControl("txtInvoiceNo"), TextBox).Style.Add("width", "72px")
        End If
        If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox) Is Nothing = False Then
          If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text <> "" Then
            ' Splits the stored template path for the popup's query string; for example,
            ' "C:\T\inv.doc" gives folder "C:\T" and file "inv.doc". Empty text leaves both values
            ' blank.
            lsTemplateFolder = Path.GetDirectoryName(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text)
            lsTemplateFile = Path.GetFileName(CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Text)
          End If

          ' Returning false on keypress blocks typing, so the textbox is filled only by the popup,
          ' which receives the textbox ClientID as pTextBox.
          CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onkeypress", "javascript:return false;")
          ' Assumes every row with the template textbox also contains cmdBrowseInvTemplate;
          ' returning false stops the image button from posting back.
          CType(e.Item.FindControl("cmdBrowseInvTemplate"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript:window.open('InvoiceTemplate.aspx?pInvoiceFolder=" & lsTemplateFolder & "&pInvoiceFile=" & lsTemplateFile & "&pTextBox=" & CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ClientID & "','InvoiceTempalte1','width=1050,status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');return false;")
        End If
      Case ListItemType.Header
        If e.Item.FindControl("chkSelectHeader") Is Nothing = False Then
          CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID & "','chkSelected','gridIR',3)")
        End If
    End Select

    ' DataItem is set only while rows are being data-bound, so header and footer items get no
    ' tooltip handlers.
    If e.Item.DataItem Is Nothing = False Then
      If CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox) Is Nothing = False Then
        CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onmouseover", "ShowToolTip('" & CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).ClientID & "', event);")
        CType(e.Item.FindControl("txtInvoiceTemplate"), TextBox).Attributes.Add("onmouseout", "HideToolTip();")
      End If
    End If
  End Sub
  Private Sub cmdReverse_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdReverse.Click
    fp_ReverseInvoice()
  End Sub
  Private Sub lnkReverse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkReverse.Click
    fp_ReverseInvoice()
  End Sub
  Private Sub cmdMarkPrinted_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdMarkPrinted.Click
    fp_MarkPrinted()
  End Sub

  Private Sub gridIR_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridIR.SelectedIndexChanged
    ' Runs first; the checks below read IsVoidInv, IR_IsManualInv and IR_TransID from Session, so
    ' they see whatever this routine has stored.
    fp_FloodSessionVariables()
    ' Reversal is only disabled here for void invoices; nothing in this handler re-enables it for
    ' a later selection.
    If Session("IsVoidInv") = True Then
      cmdReverse.Enabled = False
      lnkReverse.Enabled = False
    End If

    'Memorize
    If Session("IR_IsManualInv") = True Then
      cmdMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
      lnkMemorize.Visible = gf_GetSingleSecuritySetting(53, 1, 4)
      Dim lsRemark As String = fp_CheckScheduledMemorizedInvoices(Session("IR_TransID"))
      ' lsRemark must be numeric for CDbl. For example, "2" produces a confirm that the invoice is
      ' already scheduled 2 time(s); cancelling the confirm stops the postback.
      If CDbl(lsRemark) > 0 Then
        cmdMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & lsRemark & " time(s). Do you want to schedule it again?');")
        lnkMemorize.Attributes.Add("onclick", "javascript:return confirm('This Invoice has already been scheduled " & lsRemark & " time(s). Do you want to schedule it again?');")
      Else
        ' With no prior schedules, the confirm is removed so that a handler left from an earlier
        ' selection does not linger.
        cmdMemorize.Attributes.Remove("onclick")
        lnkMemorize.Attributes.Remove("onclick")
      End If
    Else
      cmdMemorize.Visible = False
      lnkMemorize.Visible = False
    End If
  End Sub

  Private Sub chkDraftInv_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDraftInv.CheckedChanged
    ' Any error jumps to the next statement, so a failure in a fill or retrieve call does not stop
    ' the remaining control updates.
    On Error Resume Next
    txtInvNo.Text = ""
    chkInv.Checked = False
    Session("IsDraft") = chkDraftInv.Checked

    ' Draft mode turns off and locks the printed, unprinted, ISC, ISO and late-fee options, and
    ' relabels the post action as processing drafts.
    If chkDraftInv.Checked = True Then
      chkPrinted.Checked = False
      chkPrinted.Enabled = False
      chkUnprinted.Checked = False
      chkUnprinted.Enabled = False
      chkISC.Checked = False
      chkISC.Enabled = False
      chkISO.Checked = False
      chkISO.Enabled = False

      cmdMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
      lnkMarkPrinted.Text = "Process Inv"
      lnkMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"

      chkShowLateFeeInv.Checked = False
      chkShowLateFeeInv.Enabled = False
      chkLateFee.Enabled = False
      lnkCalLateFee.Enabled = False

      ' In draft mode the combos are refilled before retrieval; in normal mode retrieval runs
      ' first and the combos are refilled afterward.
      fp_FillInvoiceCombos(True)
      fp_RetrieveInvoices(False)
    Else
      chkPrinted.Enabled = True
      chkUnprinted.Enabled = True
      chkISC.Enabled = True
      chkISO.Enabled = True
      chkShowLateFeeInv.Enabled = True

      fp_RetrieveInvoices(False)

      cmdMarkPrinted.ToolTip = "Post Selected Invoices"
      lnkMarkPrinted.Text = "Post"
      lnkMarkPrinted.ToolTip = "Post Selected Invoices"

      ' chkDraftInv is unchecked in this branch, so only chkLateFee decides; otherwise the link
      ' follows the session permission.
      If chkDraftInv.Checked Or chkLateFee.Checked Then
        lnkCalLateFee.Enabled = False
      Else
        lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
      End If

      fp_FillInvoiceCombos(False)
    End If
  End Sub

  Private Sub cmdUpdateInvNo_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdUpdateInvNo.Click
    fp_UpdateInvNo()
  End Sub

  Private Sub lnkUpdateInvNo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkUpdateInvNo.Click
    fp_UpdateInvNo()
  End Sub
  Private Sub lnkMarkPrinted_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkMarkPrinted.Click
    fp_MarkPrinted()
  End Sub

  Private Sub gridIR_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridIR.SortCommand
    Dim sLastOrderBy As String = String.Empty
    Dim dv As DataView = Nothing

    Try
      ' On the first sort the stored field is empty, so the ascending branch runs. Clicking
      ' "Balance" twice gives "Balance ASC" and then "Balance DESC".
      If Session("IR_LastSortField") = e.SortExpression.ToString Then
        ' are they trying to sort the same field? if so do a toggle
        If Session("IR_LastSortOrder") = "ASC" Then
          sLastOrderBy = e.SortExpression.ToString & " DESC"
          Session("IR_LastSortOrder") = "DESC"
        Else
          sLastOrderBy = e.SortExpression.ToString & " ASC"
          Session("IR_LastSortOrder") = "ASC"
        End If
      Else
        ' new column to sort on just set to ascending
        sLastOrderBy = e.SortExpression.ToString & " ASC"
        Session("IR_LastSortOrder") = "ASC"
      End If

      ' redo the select 
      dv = New DataView(Session("dtIR"))
      dv.Sort = sLastOrderBy

      gridIR.SelectedIndex = -1
      gridIR.DataSource = dv
      gridIR.DataBind()

      ' The field is stored only after the bind, while the direction is stored before it;
      ' exceptions are caught and shown to the user.
      Session("IR_LastSortField") = e.SortExpression.ToString
      ' Storing the field only after a successful bind means that a failed bind leaves it unset
      ' (see the Catch), so the next click starts ascending.
      fp_FillInvNoGridColumn()
      fp_ApplyColorCode()
    Catch ex As Exception
      ' Clearing the field makes the next sort on any column start ascending.
      Session("IR_LastSortField") = String.Empty
      Alert.Show(ex.Message.ToString())
    Finally
      If dv IsNot Nothing Then dv.Dispose()
    End Try
  End Sub
  Private Sub lnkProjFilter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkProjFilter.Click
    ' Each filter link records where to return, saves the display settings and leaves the page;
    ' Response.Redirect ends the current request.
    Session("ReturnURL") = "Billing/InvReview.aspx"
    fp_SaveDisplaySettings()
    Response.Redirect("../FilterPageProjectBI.aspx")
  End Sub
  Private Sub lnkClientFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClientFilters.Click
    Session("ReturnURL") = "Billing/InvReview.aspx"
    fp_SaveDisplaySettings()
    Response.Redirect("../FilterPageClient.aspx")
  End Sub
  Private Sub lnkPMFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPMFilters.Click
    Session("ReturnURL") = "Billing/InvReview.aspx"
    fp_SaveDisplaySettings()
    Response.Redirect("../FilterPageEmployee.aspx")
  End Sub
  Private Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
    fp_FloodDropDownCombos()
  End Sub

  Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles cmdPrint.Click
    Session("CalledFrom") = "Billing/InvReview.aspx"
    gp_OpenReport("IR", Session, Me.Page, True, False)
  End Sub

  Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkPrint.Click
    Session("CalledFrom") = "Billing/InvReview.aspx"
    gp_OpenReport("IR", Session, Me.Page, True, False)
  End Sub

  Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkRefresh.Click
    fp_RetrieveInvoices(False)
  End Sub

  Private Sub lnkCalLateFee_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkCalLateFee.Click
    ' A client alert is registered and the handler stops when no grid row is selected.
    If gridIR.SelectedIndex < 0 Then
      Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Select at least one row'); </script>")
      Exit Sub
    End If

    Dim ltblINV As DataTable = Session("dtIR")
    Dim lstdr() As DataRow
    ' Finds the cached row whose Row column equals the text of the selected item's first cell. If
    ' nothing matches, lstdr(0) throws, and the Catch shows the error.
    lstdr = ltblINV.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(0).Text)

    Dim lsSQL As String = ""
    Dim lsDate As String = ""
    Dim liCntr As Integer = 0
    Dim lsLateFeeTransID As String = "", lsLateFeeTempResult As String = ""
    Try
      'If the invoice is approved and AllowEditingOfApprovedInvoice_IR is disable (def value for AllowEditingOfApprovedInvoice_IR is disable)
      If Session("AllowEditingofApprovedInvoice_IR") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" And lstdr(0).Item("TransactionInvSendBill") <> "Y" Then
        Exit Sub
      End If

      lstdr(0).BeginEdit()
      ' The late-fee date comes from the three day, month and year dropdowns.
      lsDate = gf_ConvertDateToString(ddLFDay.SelectedValue, ddLFMonth.SelectedValue, ddLFYear.SelectedValue)
      ' Balances of 0.009 or less count as zero, so 0.005 is skipped; the rate days and rate must
      ' both be non-empty.
      If CDbl(lstdr(0).Item("Balance")) > 0.009 AndAlso (lstdr(0).Item("ProjectIRateDays") <> "" And lstdr(0).Item("ProjectIRate") <> "") Then
        lsLateFeeTempResult = ""
        lsLateFeeTransID = ""
        ' Joint invoices use the first project in ProjIDJoint; for example, "P1|P2" gives "P1".
        If lstdr(0).Item("Project ID") <> "JOINT INV" Then
          lsSQL = "SELECT TOP 1 TransactionID FROM TransactionTable WHERE "
          lsSQL &= "ProjectID = '" & gf_CleanString(lstdr(0).Item("Project ID")) & "' "
          ' Single quotes in the invoice number are doubled for the SQL literal, and PayID IS NULL
          ' restricts the match to transactions without a payment ID.
          lsSQL += " AND TransactionInvNum = '" & Replace(lstdr(0).Item("Inv#").ToString(), "'", "''") & "' "
          lsSQL &= "AND PayID IS NULL;"
        Else
          Dim lsProjID() As String = Split(lstdr(0).Item("ProjIDJoint"), "|")
          lsSQL = "SELECT TOP 1 TransactionID FROM TransactionTable WHERE "
          lsSQL &= "ProjectID = '" & gf_CleanString(lsProjID(0)) & "' "
          lsSQL += " AND TransactionInvNum = '" & Replace(lstdr(0).Item("Inv#").ToString(), "'", "''") & "' "
          lsSQL &= "AND PayID IS NULL;"
        End If
        lsLateFeeTransID = gf_ExecuteQueryScalar(lsSQL, Current.Session("cnGlobal"))

        ' An empty scalar means no matching transaction, so no fee is calculated.
        If lsLateFeeTransID <> "" Then
          lsLateFeeTempResult = gf_CalculateLateFee(lsLateFeeTransID, lsDate, lstdr(0).Item("ProjectIRateDays"), lstdr(0).Item("ProjectIRate"), lstdr(0).Item("Balance"))
          ' Only a numeric, positive result counts. With one selected row, liCntr ends at 0 or 1;
          ' for example, "12.50" gives 1 and the singular message.
          If IsNumeric(lsLateFeeTempResult) AndAlso lsLateFeeTempResult > 0 Then liCntr += 1
        End If
      End If

      Dim lmessage As String = ""
      If liCntr > 0 Then
        If liCntr = 1 Then
          ' The "\n" sequences are literal characters in the VB string and are passed to
          ' Alert.Show unchanged.
          lmessage = "A total of " & liCntr & " late fee invoice was generated with\n"
          lmessage &= "the invoice date of " & lsDate & ". To review this\n"
          lmessage &= "invoice, check the 'Late Fee' check box\n"
          lmessage &= "and click on the 'Refresh' button.\n"
        Else
          lmessage = "A total of " & liCntr & " late fee invoices were generated with\n"
          lmessage &= "the invoice date of " & lsDate & ". To review these\n"
          lmessage &= "invoices, check the 'Late Fee' check box\n"
          lmessage &= "and click on the 'Refresh' button.\n"
        End If
      Else
        lmessage = "Late fee invoices were not created because none of the selected invoice has\n"
        lmessage &= "earned a late fee as of " & lsDate & ".\n"
      End If


      Alert.Show(lmessage)
      lstdr(0).EndEdit()
      ' The cached table is stored back in Session so that later rebinds use this copy.
      Session("dtIR") = ltblINV
    Catch ex As Exception
      Alert.Show(ex.Message.ToString())
    End Try

  End Sub
#End Region

End Class
End Namespace
