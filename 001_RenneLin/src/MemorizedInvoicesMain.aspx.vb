Imports System.Data.OleDb
Imports System.Web.Profile
Imports System.Data.SqlClient
Imports System.Web.HttpRuntime
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports ControlHoursChecker
Imports FirstDayOfWeek = Microsoft.VisualBasic.FirstDayOfWeek

Partial Class Billing_MemorizedInvoicesMain
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired;
        ' Response.End stops the request here, so nothing below runs for such a request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The page-level memorized-invoice permission is checked before any control setup, so a
        ' user without it only ever receives the permission message.
        If Session("MainSecurity_MemorizedInvoice") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Setup runs only on the first request. Later postbacks rely on the control values and
        ' ViewState flags set here. fp_getUserSecurity must run before fp_ImplementSecurities,
        ' because the latter only reads the ViewState flags the former writes.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()
            ' The start and end date dropdowns are positioned and then defaulted to today. An edit
            ' or new entry then always has a valid date selection, even when the stored row has
            ' none.
            gp_SetDDmonthDDdayLocation(ddStartMonth, ddStartDay)
            ddStartMonth.SelectedValue = Today.Month
            ddStartDay.SelectedValue = Today.Day
            ddStartYear.SelectedValue = Today.Year
            gp_SetDDmonthDDdayLocation(ddEndMonth, ddEndDay)
            ddEndMonth.SelectedValue = Today.Month
            ddEndDay.SelectedValue = Today.Day
            ddEndYear.SelectedValue = Today.Year
            ' Column 2's header is taken from a session label, so its caption follows the
            ' configured customer label rather than fixed text.
            gridMI.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"
            ' The employee list is cached in Session here. The autocomplete script wired in
            ' Page_PreRender reads that cache by its key.
            fp_FillEmployeeID()
            ' A CalledFrom query value means another page sent the user to memorize an existing
            ' transaction, so the page opens straight into the edit panel. Without it, the page
            ' lists the stored schedules in the grid.
            If Not Request.QueryString("CalledFrom") Is Nothing Then
                fp_fillEditPanel()
            Else
                fp_FillGrid()
                fp_HideShowControls("HIDE_EDIT_PANEL")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the selected grid row into the edit panel by cell position. Any change to the grid's
    ''' column order in the markup must be matched here, in fp_UpdateSchedule and in
    ''' gridMI_DeleteCommand.
    ''' </summary>
    Protected Sub gridMI_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridMI.SelectedIndexChanged

        Dim dtTemp As Date
        Dim strTempDate As String
        txtInvoice.Text = gridMI.SelectedItem.Cells(1).Text

        txtName.Text = gridMI.SelectedItem.Cells(3).Text
        ddFrequency.SelectedValue = gridMI.SelectedItem.Cells(4).Text

        ' DataGrid renders empty cells as "&nbsp;", so both that and an empty string count as no
        ' date and fall back to today.
        If gridMI.SelectedItem.Cells(5).Text <> "" And gridMI.SelectedItem.Cells(5).Text <> "&nbsp;" Then
            dtTemp = gridMI.SelectedItem.Cells(5).Text
            ddStartMonth.SelectedValue = dtTemp.Month
            ddStartDay.SelectedValue = dtTemp.Day
            ddStartYear.SelectedValue = dtTemp.Year
        Else
            ddStartMonth.SelectedValue = Today.Month
            ddStartDay.SelectedValue = Today.Day
            ddStartYear.SelectedValue = Today.Year
        End If
        ' The inactive flag is read from the template checkbox rather than a text cell.
        ' fp_UpdateSchedule compares this same checkbox with chkInactive to detect reactivation.
        chkInactive.Checked = CType(gridMI.SelectedItem.FindControl("chkGridInactive"), CheckBox).Checked

        ' A value of "1" selects the processed-by mode. Both modes keep the employee in the same
        ' cell, so only the target textbox differs.
        If gridMI.SelectedItem.Cells(21).Text = "1" Then
            optProcessedBy.Checked = True
            txtProcessedByEmp.Text = gridMI.SelectedItem.Cells(11).Text
        Else
            optAutomaticallyProcess.Checked = True
            txtInformToEmp.Text = gridMI.SelectedItem.Cells(11).Text
        End If

        txtDescription.Text = IIf(gridMI.SelectedItem.Cells(8).Text = "&nbsp;", "", gridMI.SelectedItem.Cells(8).Text)
        ' The stored option code selects the expiry mode: 1 never expires, 2 ends on a date, and
        ' anything else is treated as a repeat count. The same codes are written by
        ' fp_SaveSchedule and fp_UpdateSchedule.
        If gridMI.SelectedItem.Cells(9).Text = "1" Then
            optNeverExpires.Checked = True
        ElseIf gridMI.SelectedItem.Cells(9).Text = "2" Then
            optEndDate.Checked = True
            If gridMI.SelectedItem.Cells(10).Text <> "" And gridMI.SelectedItem.Cells(10).Text <> "&nbsp;" Then
                ' End dates are stored as OLE Automation date numbers, since the save code writes
                ' ToOADate, so FromOADate restores the calendar date.
                dtTemp = Date.FromOADate(gridMI.SelectedItem.Cells(10).Text)
                ddEndMonth.SelectedValue = dtTemp.Month
                ddEndDay.SelectedValue = dtTemp.Day
                ddEndYear.SelectedValue = dtTemp.Year
            Else
                ddEndMonth.SelectedValue = Today.Month
                ddEndDay.SelectedValue = Today.Day
                ddEndYear.SelectedValue = Today.Year
            End If
        Else
            optRepeat.Checked = True
            ' For repeat mode the stored value is a day count from the start date, and it is
            ' converted back into a count of frequency periods. This relies on the start dropdowns
            ' already being filled from this row above. For example, monthly from 31 Jan 2021
            ' stored as 89 days lands on 30 Apr 2021, and a month DateDiff of 3 gives a repeat of
            ' 3.
            strTempDate = gridMI.SelectedItem.Cells(10).Text
            Dim dteTempDate As DateTime = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
            Select Case ddFrequency.SelectedValue.ToUpper
                Case "YEARLY"
                    strTempDate = DateDiff(DateInterval.Year, dteTempDate, dteTempDate.AddDays(CInt(strTempDate)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Case "MONTHLY"
                    strTempDate = DateDiff(DateInterval.Month, dteTempDate, dteTempDate.AddDays(CInt(strTempDate)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                Case "QUARTERLY"
                    ' Quarterly counts are recovered as months divided by three. Weekly counts are
                    ' recovered as days divided by seven, so 28 days gives 4.
                    strTempDate = DateDiff(DateInterval.Month, dteTempDate, dteTempDate.AddDays(CInt(strTempDate)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 3
                Case "WEEKLY"
                    strTempDate = DateDiff(DateInterval.Day, dteTempDate, dteTempDate.AddDays(CInt(strTempDate)), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) / 7
            End Select
            txtRepeat.Text = strTempDate
        End If

        ' The transaction option packs three choices into one number: a base of 1 for the next
        ' number or 2 for a custom number, plus 3 for releasing time and plus 6 for releasing
        ' expenses. The sets 1/4/7/10, 4/5/10/11 and 7/8/10/11 decode each choice. For example, 11
        ' = 2+3+6.
        If gridMI.SelectedItem.Cells(12).Text = "1" OrElse gridMI.SelectedItem.Cells(12).Text = "4" OrElse gridMI.SelectedItem.Cells(12).Text = "7" OrElse gridMI.SelectedItem.Cells(12).Text = "10" Then
            optNextInvoiceNo.Checked = True
        Else
            optCustomInvoiceNo.Checked = True
        End If

        If gridMI.SelectedItem.Cells(12).Text = "4" OrElse gridMI.SelectedItem.Cells(12).Text = "5" OrElse gridMI.SelectedItem.Cells(12).Text = "10" OrElse gridMI.SelectedItem.Cells(12).Text = "11" Then
            chkReleaseTime.Checked = True
        Else
            chkReleaseTime.Checked = False
        End If

        If gridMI.SelectedItem.Cells(12).Text = "7" OrElse gridMI.SelectedItem.Cells(12).Text = "8" OrElse gridMI.SelectedItem.Cells(12).Text = "10" OrElse gridMI.SelectedItem.Cells(12).Text = "11" Then
            chkReleaseExpenses.Checked = True
        Else
            chkReleaseExpenses.Checked = False
        End If

        txtPrefix.Text = gridMI.SelectedItem.Cells(13).Text

        Dim strInvoice(3) As String

        ' The stored invoice number holds the prefix, number and suffix joined by Chr(254), the
        ' same separator the save and update code write. Splitting therefore yields three parts in
        ' that order.
        strInvoice = gridMI.SelectedItem.Cells(13).Text.ToString.Split(Chr(254))
        txtPrefix.Text = strInvoice(0)
        txtLastInvoiceNo.Text = strInvoice(1)
        txtSuffix.Text = strInvoice(2)
        If gridMI.SelectedItem.Cells(14).Text <> "&nbsp;" Then
            ' The memo is stored in RTF form, so it is converted to plain text before editing.
            txtMemo.Text = CRTF2Text(gridMI.SelectedItem.Cells(14).Text)
        End If

        chkUseMemo.Checked = gridMI.SelectedItem.Cells(19).Text
        txtAmount.Text = Format(gridMI.SelectedItem.Cells(20).Text, "Currency")

        ' The edit panel is opened in update mode. The save buttons that HIDE_GRID shows are
        ' hidden again, so an existing row can only be updated, not inserted twice.
        fp_HideShowControls("HIDE_GRID")
        cmdSave.Visible = False
        lnkSave.Visible = False

    End Sub

    ''' <summary>
    ''' Runs for data rows only, so header, footer and pager items are skipped.
    ''' </summary>
    Protected Sub gridMI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMI.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or _
            e.Item.ItemType = ListItemType.EditItem Or _
            e.Item.ItemType = ListItemType.AlternatingItem Or _
            e.Item.ItemType = ListItemType.SelectedItem Then

            ' The value in column 18 chooses the row icon: "0" shows the manual invoice image, and
            ' anything else shows the retainer image.
            If e.Item.Cells(18).Text.Trim = "0" Then
                CType(e.Item.FindControl("imgType"), ImageButton).ImageUrl = "../Images/Buttons/ManualInvoice.png"
                CType(e.Item.FindControl("imgType"), ImageButton).ToolTip = "Manual Invoice"
            Else
                CType(e.Item.FindControl("imgType"), ImageButton).ImageUrl = "../Images/Buttons/Retainer.png"
                CType(e.Item.FindControl("imgType"), ImageButton).ToolTip = "Retainer Invoice"
            End If

            ' The edit and delete buttons follow the ViewState permission flags set on first load.
            ' ViewState keeps these flags across postbacks, so rows rebound by refresh or delete
            ' get the same state.
            CType(e.Item.FindControl("imgEdit"), ImageButton).Enabled = ViewState("giMemInv_AllowUpdate")
            CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Enabled = ViewState("giMemInv_AllowDelete")
        End If
    End Sub

    ''' <summary>
    ''' Deletes the schedule whose RecurringID is in the row's first cell. The GUID literal is
    ''' braced for SQL Server and wrapped in a {guid {...}} literal for other providers.
    ''' </summary>
    Protected Sub gridMI_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridMI.DeleteCommand
        Dim strSQLQuery As String = ""
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQuery = "DELETE FROM RecurringSchedules WHERE RecurringID ='{" & e.Item.Cells(0).Text.Trim & "}'"
            Else
                strSQLQuery = "DELETE FROM RecurringSchedules WHERE RecurringID ={guid {" & e.Item.Cells(0).Text.Trim & "}}"
            End If
            ' The grid is rebuilt and the message shown only when at least one row was removed.
            ' Any exception is passed to the shared handler instead of surfacing on the page.
            If gf_ExecuteQuery(Session("cnGlobal"), strSQLQuery) > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript>gf_DisplayUpdateAddMessage('Data Deleted Successfully.','MID') ; </script>")
                fp_FillGrid()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try

    End Sub

    ''' <summary>
    ''' When the page was opened from another page, closing returns there: MI goes to
    ''' ManualInvoice.aspx and IR to InvReview.aspx. Any other CalledFrom value does nothing.
    ''' Without CalledFrom, closing just switches back to the grid.
    ''' </summary>
    Protected Sub cmdEditClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEditClose.Click
        If Not Request.QueryString("CalledFrom") Is Nothing Then
            If Request.QueryString("CalledFrom") = "MI" Then
                Response.Redirect("ManualInvoice.aspx")
            ElseIf Request.QueryString("CalledFrom") = "IR" Then
                Response.Redirect("InvReview.aspx")
            End If
        Else
            fp_HideShowControls("HIDE_EDIT_PANEL")
        End If
    End Sub

    ''' <summary>
    ''' Link counterpart of cmdEditClose_Click, with the same routing rules.
    ''' </summary>
    Protected Sub lnkEditClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEditClose.Click
        If Not Request.QueryString("CalledFrom") Is Nothing Then
            If Request.QueryString("CalledFrom") = "MI" Then
                Response.Redirect("ManualInvoice.aspx")
            ElseIf Request.QueryString("CalledFrom") = "IR" Then
                Response.Redirect("InvReview.aspx")
            End If
        Else
            fp_HideShowControls("HIDE_EDIT_PANEL")
        End If
    End Sub

    ''' <summary>
    ''' Closing is done client-side by registering a script that calls LogoutNavigator.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' The image and link buttons share one save path, so validation and SQL building live only in
    ''' fp_SaveSchedule.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveSchedule()
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveSchedule()
    End Sub

    ''' <summary>
    ''' Both update controls call fp_UpdateSchedule, which needs a selected grid row.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateSchedule()
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateSchedule()
    End Sub

    ''' <summary>
    ''' Client-side handlers are wired on every request just before rendering, so they are present
    ''' whichever panel is shown.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The popup list is told by query string which textbox to fill, so each button targets its
        ' own employee box.
        lstEmp1.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtProcessedByEmp&flts=True&SkipEmployeeControl=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        lstEmp2.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtInformToEmp&flts=True&SkipEmployeeControl=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        ' Typing a "[" clears the box. Otherwise the autocomplete looks up matches in the session
        ' table named MemoInvoiceTableAjax, which fp_FillEmployeeID fills.
        txtProcessedByEmp.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MemoInvoiceTableAjax',true)")
        txtProcessedByEmp.Attributes.Add("autocomplete", "off")
        txtProcessedByEmp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProcessedByEmp')")
        txtInformToEmp.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'MemoInvoiceTableAjax',true)")
        txtInformToEmp.Attributes.Add("autocomplete", "off")
        txtInformToEmp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtInformToEmp')")
        ' The repeat count and the invoice number accept digits only on the client. The server
        ' code still converts txtRepeat.Text directly to a number.
        txtRepeat.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtName.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtMemo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtMemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtDescription.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtDescription.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        txtLastInvoiceNo.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtSuffix.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtSuffix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        txtPrefix.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtPrefix.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        ' Both invoice controls open the memorized invoice list in a popup. The image button
        ' returns false so it does not also post back.
        lnkInvoice.Attributes.Add("href", "javascript:var Nwnd= window.open('MemorizedInvoicesList.aspx','MemorizedInvoices','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Nwnd.focus();")
        cmdInvoice.Attributes.Add("onclick", "javascript:var Nwnd= window.open('MemorizedInvoicesList.aspx','MemorizedInvoices','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Nwnd.focus();return false;")
    End Sub

    ''' <summary>
    ''' The selection is cleared before rebinding so no stale selected row survives the refresh.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        gridMI.SelectedIndex = -1
        fp_FillGrid()
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        gridMI.SelectedIndex = -1
        fp_FillGrid()
    End Sub

    ''' <summary>
    ''' Builds the grid in two queries. The first loads every schedule with blank InvoiceNumber,
    ''' ProjID and InvBillAmt columns. The second left-joins each schedule's TransactionID to both
    ''' transaction sources. Those values are then copied into the first table. Schedules with no
    ''' match keep the blanks.
    ''' </summary>
    Private Sub fp_FillGrid()
        Dim strWhere As String = ""
        Dim strSQLQuery As String = ""
        Dim tmpdt As New DataTable
        Dim tmpdt1 As DataTable

        Try
            strSQLQuery = "SELECT RecurringSchedules.*, '' AS InvoiceNumber, '' AS ProjID, '' AS InvBillAmt FROM RecurringSchedules"
            ' For each value, the transaction table is preferred and the retainer history is used
            ' when the transaction column is null. SQL Server uses CASE and other providers use
            ' IIF, giving the same four columns including TID as the key.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strWhere = "(SELECT CASE WHEN(TransactionTable.TransactionInvNum IS NULL) THEN RetainerHistory.TransactionInvNum ELSE TransactionTable.TransactionInvNum END) AS InvoiceNumber, "
                strWhere = strWhere + "(SELECT CASE WHEN(TransactionTable.ProjectID IS NULL) THEN RetainerHistory.ProjectID ELSE TransactionTable.ProjectID END) AS ProjID, "
                strWhere = strWhere + "(SELECT CASE WHEN(TransactionTable.TransactionInvBillAmt IS NULL) THEN RetainerHistory.TransactionInvBillAmt ELSE TransactionTable.TransactionInvBillAmt END) AS InvBillAmt, "
                strWhere = strWhere + "(SELECT CASE WHEN(TransactionTable.TransactionID IS NULL) THEN RetainerHistory.TransactionID ELSE TransactionTable.TransactionID END) AS TID "
            Else
                strWhere = "IIF(TransactionTable.TransactionInvNum IS NULL, RetainerHistory.TransactionInvNum, TransactionTable.TransactionInvNum) AS InvoiceNumber, "
                strWhere = strWhere + "IIF(TransactionTable.ProjectID IS NULL, RetainerHistory.ProjectID, TransactionTable.ProjectID) AS ProjID, "
                strWhere = strWhere + "IIF(TransactionTable.TransactionInvBillAmt IS NULL, RetainerHistory.TransactionInvBillAmt, TransactionTable.TransactionInvBillAmt) AS InvBillAmt, "
                strWhere = strWhere + "IIF(TransactionTable.TransactionID IS NULL, RetainerHistory.TransactionID, TransactionTable.TransactionID) AS TID "
            End If
            strWhere = strWhere + "FROM (RecurringSchedules LEFT JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            strWhere = strWhere + "LEFT JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID;"
            tmpdt = gf_GetDataTable2(Session("cnGlobal"), strSQLQuery)
            ' strWhere is always non-empty at this point, so the merge step always runs.
            If strWhere.Trim <> "" Then
                tmpdt1 = gf_GetDataTable2(Session("cnGlobal"), "SELECT " & strWhere)
                For Each drFrom As DataRow In tmpdt1.Rows
                    ' Matching is by TransactionID compared as text, so every schedule row sharing
                    ' that transaction receives the same invoice number, project and amount.
                    For Each drTo As DataRow In tmpdt.Select("TransactionID='" & drFrom.Item("TID").ToString & "'")
                        drTo.Item("InvoiceNumber") = drFrom.Item("InvoiceNumber")
                        drTo.Item("ProjID") = drFrom.Item("ProjID")
                        drTo.Item("InvBillAmt") = drFrom.Item("InvBillAmt")
                    Next
                Next
            End If
            gridMI.DataSource = tmpdt
            gridMI.DataBind()
        Catch Ex As Exception
            gp_ExceptionHandler(Ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches between grid mode and edit mode by toggling panel display and which toolbar buttons
    ''' are visible. The help links are retargeted to the page for that mode. Any other mode string
    ''' changes nothing.
    ''' </summary>
    Private Sub fp_HideShowControls(ByVal pMode As String)
        If pMode = "HIDE_EDIT_PANEL" Then
            pnlEditPanel.Style.Add("display", "none")
            pnlMain.Style.Add("display", "block")
            cmdSave.Visible = False
            lnkSave.Visible = False
            cmdUpdate.Visible = False
            lnkUpdate.Visible = False
            cmdEditClose.Visible = False
            lnkEditClose.Visible = False

            cmdInvoice.Visible = True
            lnkInvoice.Visible = True
            cmdRefresh.Visible = True
            lnkRefresh.Visible = True
            cmdClose.Visible = True
            lnkClose.Visible = True
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/billing_and_payments/memorized_invoices_grid_mode.htm',false); return false;")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/memorized_invoices_grid_mode.htm',false)")
        ElseIf pMode = "HIDE_GRID" Then
            ' Edit mode also pins the edit panel 46px from the top.
            pnlEditPanel.Style.Add("display", "block")
            pnlEditPanel.Style.Add("top", "46px")
            pnlMain.Style.Add("display", "none")
            cmdSave.Visible = True
            lnkSave.Visible = True
            cmdUpdate.Visible = True
            lnkUpdate.Visible = True
            cmdEditClose.Visible = True
            lnkEditClose.Visible = True

            cmdInvoice.Visible = False
            lnkInvoice.Visible = False
            cmdRefresh.Visible = False
            lnkRefresh.Visible = False
            cmdClose.Visible = False
            lnkClose.Visible = False
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/memorized_invoice_edit_mode.htm',false);return false;")
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/memorized_invoice_edit_mode.htm',false)")
        End If
    End Sub

    ''' <summary>
    ''' Doubles single quotes so that text can sit inside a quoted SQL literal. Nothing becomes an
    ''' empty string. For example, O'Neil becomes O''Neil.
    ''' </summary>
    Private Function fp_SqlText(ByVal pValue As String) As String
        If pValue Is Nothing Then Return ""
        Return pValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Builds an UPDATE for the selected grid row from the edit panel. Each validation failure
    ''' shows an alert, focuses the field and exits before any SQL runs. Clauses are appended in
    ''' order and every one but the last ends with ", ", so the LastUpdated clause must stay last.
    ''' </summary>
    Private Sub fp_UpdateSchedule()
        Dim strSQLQuery As String = ""

        Dim dtDate As Date
        Dim strTempDate As String
        Dim dbRecurValue As Double
        Dim intTransactionOption As Integer

        strSQLQuery = "UPDATE RecurringSchedules SET "
        Try
            If txtName.Text.Trim = "" Then
                Alert.Show("Please enter memorised record name.")
                txtName.Focus()
                Exit Sub
            End If
            ' The duplicate-name check runs only when the name differs, ignoring case, from the
            ' row's current name. Renaming a record to its own name is therefore allowed.
            If txtName.Text.Trim.ToUpper <> gridMI.SelectedItem.Cells(3).Text.ToUpper Then
                If gf_ExecuteQueryScalar("SELECT Count(RecurringName) FROM RecurringSchedules WHERE RecurringName='" & fp_SqlText(txtName.Text.Trim) & "'", Session("CnGlobal")) <> "0" Then
                    Alert.Show("The Record name you entered already exists, please chose different one.")
                    txtName.Focus()
                    Exit Sub
                End If
            End If
            ' For never-expires only RecurOption is set, so RecurValue keeps whatever value is
            ' stored.
            If optNeverExpires.Checked = True Then
                strSQLQuery = strSQLQuery + "RecurOption = 1, "
            ElseIf optEndDate.Checked = True Then
                strSQLQuery = strSQLQuery + "RecurOption = 2, "
                strTempDate = gf_ConvertDateToString(ddEndDay.SelectedItem.Text, ddEndMonth.SelectedItem.Text, ddEndYear.SelectedItem.Text)
                ' The end date is stored as an OLE Automation number, which the grid selection
                ' handler reads back with FromOADate.
                strSQLQuery = strSQLQuery + "RecurValue = " & CDate(strTempDate).ToOADate & ", "
            Else
                If txtRepeat.Text = "" Then
                    Alert.Show("Please enter the number of times to generate the invoice.")
                    txtRepeat.Focus()
                    Exit Sub
                End If
                strSQLQuery = strSQLQuery + "RecurOption = 3, "
                ' The repeat count is converted into the number of days from the start date to the
                ' last occurrence. For example, quarterly ×2 from 15 Jan 2021 is AddMonths(6) to
                ' 15 Jul 2021, which is 181 days. Weekly ×3 is always 21 days.
                dbRecurValue = txtRepeat.Text
                dtDate = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
                Select Case ddFrequency.SelectedValue.ToUpper
                    Case "YEARLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddYears(1 * dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Case "MONTHLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddMonths(dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Case "QUARTERLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddMonths(3 * dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Case "WEEKLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddDays(7 * dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                End Select
                strSQLQuery = strSQLQuery + "RecurValue = " & dbRecurValue & ", "
            End If
            If optProcessedBy.Checked = True Then
                strSQLQuery = strSQLQuery + "AlertType = 1, "
                If txtProcessedByEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to whom the invoice will be shown for processing.")
                    txtProcessedByEmp.Focus()
                    Exit Sub
                End If
                strSQLQuery = strSQLQuery + "EmployeeID = '" & fp_SqlText(txtProcessedByEmp.Text.Trim) & "', "
            Else
                strSQLQuery = strSQLQuery + "AlertType = 2, "
                If txtInformToEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to who will be notified about the processing of invoice.")
                    txtInformToEmp.Focus()
                    Exit Sub
                End If
                strSQLQuery = strSQLQuery + "EmployeeID = '" & fp_SqlText(txtInformToEmp.Text.Trim) & "', "
            End If

            ' The transaction option starts at 1 for the next invoice number or 2 for a custom
            ' one. Releasing time adds 3 and releasing expenses adds 6, giving the codes the
            ' selection handler decodes. For example, next number plus time is 4.
            If optNextInvoiceNo.Checked = True Then
                intTransactionOption = 1
            Else
                intTransactionOption = 2
            End If
            If optCustomInvoiceNo.Checked = True Then
                If txtLastInvoiceNo.Text = "" Then
                    Alert.Show("You have selected to use custom invoice number, Please specify the one.")
                    txtLastInvoiceNo.Focus()
                    Exit Sub
                End If
                ' Prefix, number and suffix together are limited to 93 characters. Focus goes to
                ' the first non-empty part in the order suffix, prefix, number.
                If (txtLastInvoiceNo.Text.Length + txtPrefix.Text.Length + txtSuffix.Text.Length) > 93 Then
                    Alert.Show("The Custom Invoice Number length exceeds the maximum limit of 93 characters.")
                    If Not txtSuffix.Text = "" Then
                        txtSuffix.Focus()
                    ElseIf Not txtPrefix.Text = "" Then
                        txtPrefix.Focus()
                    Else
                        txtLastInvoiceNo.Focus()
                    End If
                    Exit Sub
                End If
            End If
            If chkReleaseTime.Checked = True Then
                intTransactionOption = intTransactionOption + 3
            End If
            If chkReleaseExpenses.Checked = True Then
                intTransactionOption = intTransactionOption + 6
            End If
            strSQLQuery = strSQLQuery + "TransactionOption = " & intTransactionOption & ", "
            strSQLQuery = strSQLQuery + "RecurringName = '" & fp_SqlText(txtName.Text.Trim) & "', "
            If txtDescription.Text <> "" Then
                strSQLQuery = strSQLQuery + "Description = '" & fp_SqlText(txtDescription.Text.Trim) & "', "
            Else
                strSQLQuery = strSQLQuery + "Description = '', "
            End If
            strSQLQuery = strSQLQuery + "Frequency = '" & fp_SqlText(ddFrequency.SelectedValue) & "', "
            ' The start date is written in US format. Jet takes #...# date delimiters, and other
            ' providers take a quoted string.
            strTempDate = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQLQuery = strSQLQuery + "StartDate = #" & MakeUSDATE(strTempDate, False) & "#, "
            Else
                strSQLQuery = strSQLQuery + "StartDate = '" & MakeUSDATE(strTempDate, False) & "', "
            End If
            ' The three invoice-number parts are joined with Chr(254) so the selection handler can
            ' split them back into prefix, number and suffix.
            strSQLQuery = strSQLQuery + "NextInvNo = '" & fp_SqlText(txtPrefix.Text) & Chr(254) & fp_SqlText(txtLastInvoiceNo.Text) & Chr(254) & fp_SqlText(txtSuffix.Text) & "', "
            strSQLQuery = strSQLQuery + "RecMemo = '" & fp_SqlText(txtMemo.Text.Trim) & "', "
            ' Reactivating a schedule, meaning the grid shows it inactive but the form unchecks
            ' inactive, may advance the counter to the days elapsed from start to today when the
            ' stored counter in column 17 is lower. For example, a start 10 days ago with counter
            ' 4 writes ProcessCounter = 10.
            If CType(gridMI.SelectedItem.FindControl("chkGridInactive"), CheckBox).Checked And Not chkInactive.Checked Then
                If gridMI.SelectedItem.Cells(17).Text < DateDiff(DateInterval.Day, gf_ConvertStringToDate(gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)), System.DateTime.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) Then
                    strSQLQuery = strSQLQuery + "ProcessCounter = " & DateDiff(DateInterval.Day, gf_ConvertStringToDate(gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)), System.DateTime.Now.Date, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) & ", "
                End If
            End If
            ' CInt of a Boolean in Visual Basic gives -1 for True and 0 for False, so these flags
            ' are stored as -1 or 0.
            strSQLQuery = strSQLQuery + "isInActive = " & CInt(chkInactive.Checked) & ", "
            strSQLQuery = strSQLQuery + "CreatedBy = '" & Session("gs_UserID") & "', "
            strSQLQuery = strSQLQuery + "UseMemoOnInvoice = " & CInt(chkUseMemo.Checked) & ", "
            ' Time Zone conversion at server side.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ' LastUpdated is written in UTC. The row is chosen by the GUID in the grid's first
                ' cell, using the same provider-specific GUID literal as the delete.
                strSQLQuery = strSQLQuery + "LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                strSQLQuery = strSQLQuery + " WHERE RecurringID= {guid {" & gridMI.SelectedItem.Cells(0).Text & "}} "
            Else
                strSQLQuery = strSQLQuery + "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                strSQLQuery = strSQLQuery + " WHERE RecurringID= '{" & gridMI.SelectedItem.Cells(0).Text & "}'"
            End If
            ' The confirmation appears only when a row was actually updated.
            If gf_ExecuteQuery(Session("cnGlobal"), strSQLQuery) > 0 Then

                Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Invoice updated successfully!'); </script>")

            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a new schedule. Column names and their values are built in two parallel strings, so
    ''' each added column must be paired with its value in the same order. Validation mirrors
    ''' fp_UpdateSchedule, except that the duplicate-name check always runs.
    ''' </summary>
    Private Sub fp_SaveSchedule()
        Dim strSQLQuery1 As String = ""
        Dim strSQLQuery2 As String = ""
        Dim intTransactionOption As Integer
        Dim dtDate As Date
        Dim strTempDate As String
        Dim dbRecurValue As Double
        Try
            If txtName.Text.Trim = "" Then
                Alert.Show("Please enter memorised record name.")
                txtName.Focus()
                Exit Sub
            End If
            If gf_ExecuteQueryScalar("SELECT Count(RecurringName) FROM RecurringSchedules WHERE RecurringName='" & fp_SqlText(txtName.Text.Trim) & "'", Session("CnGlobal")) <> "0" Then
                Alert.Show("The Record name you entered already exists, please chose different one.")
                txtName.Focus()
                Exit Sub
            End If
            ' Never-expires stores RecurValue 0. End date stores an OLE Automation number, and
            ' repeat stores days from the start date, as in the update code.
            If optNeverExpires.Checked = True Then
                strSQLQuery1 = "RecurOption, "
                strSQLQuery2 = "1, "
                strSQLQuery1 = strSQLQuery1 + "RecurValue, "
                strSQLQuery2 = strSQLQuery2 + "0, "
            ElseIf optEndDate.Checked = True Then
                strSQLQuery1 = "RecurOption, "
                strSQLQuery2 = "2, "
                strTempDate = gf_ConvertDateToString(ddEndDay.SelectedItem.Text, ddEndMonth.SelectedItem.Text, ddEndYear.SelectedItem.Text)
                strSQLQuery1 = strSQLQuery1 + "RecurValue, "
                strSQLQuery2 = strSQLQuery2 & CDate(strTempDate).ToOADate & ", "
            Else
                If txtRepeat.Text = "" Then
                    Alert.Show("Please enter the number of times to generate the invoice.")
                    txtRepeat.Focus()
                    Exit Sub
                End If
                strSQLQuery1 = "RecurOption, "
                strSQLQuery2 = "3, "
                strSQLQuery1 = strSQLQuery1 + "RecurValue, "
                dbRecurValue = txtRepeat.Text
                dtDate = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
                Select Case ddFrequency.SelectedValue.ToUpper
                    Case "YEARLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddYears(1 * dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Case "MONTHLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddMonths(dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Case "QUARTERLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddMonths(3 * dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    Case "WEEKLY"
                        dbRecurValue = DateDiff(DateInterval.Day, dtDate, dtDate.AddDays(7 * dbRecurValue), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                End Select
                strSQLQuery2 = strSQLQuery2 & dbRecurValue & ", "
            End If
            If optProcessedBy.Checked = True Then
                strSQLQuery1 = strSQLQuery1 + "AlertType,"
                strSQLQuery2 = strSQLQuery2 + "1, "
                If txtProcessedByEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to whom the invoice will be shown for processing.")
                    txtProcessedByEmp.Focus()
                    Exit Sub
                End If
                strSQLQuery1 = strSQLQuery1 + "EmployeeID, "
                strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(txtProcessedByEmp.Text.Trim) & "', "
            Else
                strSQLQuery1 = strSQLQuery1 + "AlertType, "
                strSQLQuery2 = strSQLQuery2 + "2, "
                If txtInformToEmp.Text.Trim = "" Then
                    Alert.Show("Please specify to who will be notified about the processing of invoice.")
                    txtInformToEmp.Focus()
                    Exit Sub
                End If
                strSQLQuery1 = strSQLQuery1 + "EmployeeID, "
                strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(txtInformToEmp.Text.Trim) & "', "
            End If
            ' Uses the same option code as the update path: base 1 or 2, plus 3 for time and plus
            ' 6 for expenses.
            If optNextInvoiceNo.Checked = True Then
                intTransactionOption = 1
            Else
                intTransactionOption = 2
            End If
            If optCustomInvoiceNo.Checked = True Then
                If txtLastInvoiceNo.Text = "" Then
                    Alert.Show("You have selected to use custom invoice number, Please specify the one.")
                    txtLastInvoiceNo.Focus()
                    Exit Sub
                End If
                If (txtLastInvoiceNo.Text.Length + txtPrefix.Text.Length + txtSuffix.Text.Length) > 93 Then
                    Alert.Show("The Custom Invoice Number length exceeds the maximum limit of 93 characters.")
                    If Not txtSuffix.Text = "" Then
                        txtSuffix.Focus()
                    ElseIf Not txtPrefix.Text = "" Then
                        txtPrefix.Focus()
                    Else
                        txtLastInvoiceNo.Focus()
                    End If
                    Exit Sub
                End If
            End If
            If chkReleaseTime.Checked = True Then
                intTransactionOption = intTransactionOption + 3
            End If
            If chkReleaseExpenses.Checked = True Then
                intTransactionOption = intTransactionOption + 6
            End If
            strSQLQuery1 = strSQLQuery1 + "TransactionOption, "
            strSQLQuery2 = strSQLQuery2 & intTransactionOption & ", "
            strSQLQuery1 = strSQLQuery1 + "RecurringName, "
            strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(txtName.Text.Trim) & "', "
            strSQLQuery1 = strSQLQuery1 + "Description, "
            strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(txtDescription.Text.Trim) & "', "
            strSQLQuery1 = strSQLQuery1 + "Frequency, "
            strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(ddFrequency.SelectedValue) & "', "
            strTempDate = gf_ConvertDateToString(ddStartDay.SelectedItem.Text, ddStartMonth.SelectedItem.Text, ddStartYear.SelectedItem.Text)
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQLQuery1 = strSQLQuery1 + "StartDate, "
                strSQLQuery2 = strSQLQuery2 + "#" & MakeUSDATE(strTempDate, False) & "#, "
            Else
                strSQLQuery1 = strSQLQuery1 + "StartDate, "
                strSQLQuery2 = strSQLQuery2 + "'" & MakeUSDATE(strTempDate, False) & "', "
            End If
            strSQLQuery1 = strSQLQuery1 + "NextInvNo, "
            strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(txtPrefix.Text) & Chr(254) & fp_SqlText(txtLastInvoiceNo.Text) & Chr(254) & fp_SqlText(txtSuffix.Text) & "', "
            strSQLQuery1 = strSQLQuery1 + "RecMemo, "
            strSQLQuery2 = strSQLQuery2 + "'" & fp_SqlText(txtMemo.Text.Trim) & "', "
            strSQLQuery1 = strSQLQuery1 + "isInActive, "
            strSQLQuery2 = strSQLQuery2 & CInt(chkInactive.Checked) & ", "
            strSQLQuery1 = strSQLQuery1 + "CreatedBy, "
            strSQLQuery2 = strSQLQuery2 + "'" & Session("gs_UserID") & "', "
            strSQLQuery1 = strSQLQuery1 + "UseMemoOnInvoice, "
            strSQLQuery2 = strSQLQuery2 & CInt(chkUseMemo.Checked) & ", "
            strSQLQuery1 = strSQLQuery1 + "BQTableID, "
            ' BQTableID is 0 when the page was opened from MI or IR and 1 otherwise.
            If Request.QueryString("CalledFrom") = "MI" Or Request.QueryString("CalledFrom") = "IR" Then
                strSQLQuery2 = strSQLQuery2 + "0, "
            Else
                strSQLQuery2 = strSQLQuery2 + "1, "
            End If
            ' New schedules start with ProcessCounter 0.
            strSQLQuery1 = strSQLQuery1 + "ProcessCounter, "
            strSQLQuery2 = strSQLQuery2 + "0, "
            ' A fresh GUID becomes the RecurringID. The TransactionID comes from the query string;
            ' on Jet it is parsed through New Guid, so a malformed value throws and reaches the
            ' exception handler.
            Dim strId As Guid = Guid.NewGuid
            Dim id As String = strId.ToString
            If UCase(Session("gs_DataProvider")) = "JET" Then
                strSQLQuery1 = strSQLQuery1 + "RecurringID, "
                strSQLQuery2 = strSQLQuery2 + "{guid {" & id & "}} , "
                strSQLQuery1 = strSQLQuery1 + "TransactionID, "
                strSQLQuery2 = strSQLQuery2 + "{guid {" & New Guid(Request.QueryString("TransactionID")).ToString & "}} , "
                strSQLQuery1 = strSQLQuery1 + "LastUpdated "
                strSQLQuery2 = strSQLQuery2 + "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
            Else
                strSQLQuery1 = strSQLQuery1 + "RecurringID, "
                strSQLQuery2 = strSQLQuery2 + "'{" & id & "}' , "
                strSQLQuery1 = strSQLQuery1 + "TransactionID, "
                strSQLQuery2 = strSQLQuery2 + "'{" & fp_SqlText(Request.QueryString("TransactionID")) & "}' , "
                strSQLQuery1 = strSQLQuery1 + "LastUpdated "
                strSQLQuery2 = strSQLQuery2 + "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
            End If
            ' The two lists are wrapped into one INSERT. LastUpdated is last and has no trailing
            ' comma.
            strSQLQuery1 = "INSERT INTO RecurringSchedules(" + strSQLQuery1 + ") VALUES(" + strSQLQuery2 + ");"
            gf_ExecuteQuery(Session("cnGlobal"), strSQLQuery1)
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesMain), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Invoice memorized successfully!'); </script>")
            ' Disabling save after the insert keeps a second click from inserting another copy.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads active employees as an ID column plus a display column in the form "ID |. FirstName".
    ''' A SUPERVISOR row is put first, and the table is cached in Session under the key the
    ''' autocomplete script uses. SQL Server needs coalesce so a null first name does not null the
    ''' whole label.
    ''' </summary>
    Private Sub fp_FillEmployeeID()
        Dim strSQLQuery As String
        Dim drNewRow As DataRow = Nothing
        Dim tmpdt As DataTable
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strSQLQuery = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
            Else
                strSQLQuery = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
            End If
            strSQLQuery = strSQLQuery & " FROM Employee WHERE Status = 'Active';"
            tmpdt = gf_GetDataTable(Session("CnGlobal"), strSQLQuery, 1, 10, Session("MaximumRecords"), True)
            drNewRow = tmpdt.NewRow
            drNewRow(0) = "SUPERVISOR"
            drNewRow(1) = "SUPERVISOR"
            tmpdt.Rows.InsertAt(drNewRow, 0)

            Session("MemoInvoiceTableAjax") = tmpdt
        Catch Ex As Exception
            gp_ExceptionHandler(Ex)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Opens the edit panel for a new schedule, with invoice number and amount taken from the query
    ''' string. Update is hidden because there is no grid row to update.
    ''' </summary>
    Protected Sub fp_fillEditPanel()
        fp_HideShowControls("HIDE_GRID")
        txtInvoice.Text = Request.QueryString("TransactionInvNum")
        txtAmount.Text = Request.QueryString("TransactionInvBillAmt")
        cmdUpdate.Visible = False
        lnkUpdate.Visible = False
    End Sub

    ''' <summary>
    ''' Starts with every permission granted and then reads the security string for module 53. That
    ''' string is single characters separated by "|", read into five slots. The permissions are
    ''' enforced only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim bytUserPermissions(4) As Byte
        Dim i As Int16
        Dim strGetPermissions As String
        Dim intStrLen As Integer
        Dim intStartPos As Int16

        ViewState("giMemInv_AllowRead") = True
        ViewState("giMemInv_AllowAddNew") = True
        ViewState("giMemInv_AllowUpdate") = True
        ViewState("giMemInv_AllowDelete") = True
        For i = 0 To 4
            bytUserPermissions(i) = "1"
        Next
        strGetPermissions = gf_GetSecuritySettings(53, Session("gs_UserID"), Session("cnGlobal"), True)
        ' Empty fields are filled with "1". The replace is repeated because one pass misses
        ' neighbouring empties: "|||" becomes "|1||" after one pass and "|1|1|" after two.
        strGetPermissions = strGetPermissions.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        intStartPos = 0
        intStrLen = Len(Trim(strGetPermissions))
        i = 0
        ' Every second character is read, stepping over the separators. Reads past slot 4, or
        ' characters that cannot convert to Byte, throw and are ignored by the empty Catch, so
        ' those slots keep their default of 1.
        Do While intStartPos <= intStrLen - 1
            Try
                bytUserPermissions(i) = strGetPermissions.Substring(intStartPos, 1)
            Catch
                'No need to write anything here..
            End Try
            i = i + 1
            intStartPos = intStartPos + 2    'Skip one "|"
        Loop

        'Check for Session Security... If the user is not "SUPERVISOR" we should deactivate the permissions got from the database.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            ' A 0 in slots 0 to 3 revokes read, add, update and delete respectively.
            If bytUserPermissions(0) = 0 Then
                ViewState("giMemInv_AllowRead") = False
            End If
            If bytUserPermissions(1) = 0 Then
                ViewState("giMemInv_AllowAddNew") = False
            End If
            If bytUserPermissions(2) = 0 Then
                ViewState("giMemInv_AllowUpdate") = False
            End If
            If bytUserPermissions(3) = 0 Then
                ViewState("giMemInv_AllowDelete") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Must run after fp_getUserSecurity. Without read permission the request ends here. Missing
    ''' update or add permission disables the matching buttons.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If ViewState("giMemInv_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If ViewState("giMemInv_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
        If ViewState("giMemInv_AllowAddNew") = False Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps focus in the employee box after the postback this event triggers.
    ''' </summary>
    Protected Sub txtInformToEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInformToEmp.TextChanged
        txtInformToEmp.Focus()
    End Sub

    ''' <summary>
    ''' Same focus handling for the processed-by employee box.
    ''' </summary>
    Protected Sub txtProcessedByEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProcessedByEmp.TextChanged
        txtProcessedByEmp.Focus()
    End Sub

End Class
