' Lists the recurring invoice schedules that are due for the signed-in employee and turns the
' chosen ones into new invoices. fp_fillGrid queries RecurringSchedules and expands each schedule
' into one grid row per missed occurrence. It binds those rows sorted by schedule and date.
' fp_StartInvoiceProcessing checks the selection; fp_ProcessInvoices then walks the grid rows,
' creates a copied manual invoice (fp_AddNewInvoice) or a retainer entry
' (fp_SaveToRetainerHistory), advances the schedule's ProcessCounter and reloads the grid.
' fp_AddNewInvoice fills the page-level adapter and dataset that fp_CalcInvTotals later edits and
' saves through, so those two must run in that order within one request.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Partial Public Class Billing_MemorizedInvoicesList
    Inherits System.Web.UI.Page

#Region " Global Declarations "

    ''' <summary>
    ''' Assigned from the session in fp_ProcessInvoices; every helper below that uses fcn_Connection
    ''' depends on that assignment having run earlier in the same request.
    ''' </summary>
    Dim fcn_Connection As OleDb.OleDbConnection
    ''' <summary>
    ''' Created once per fp_AddNewInvoice call around the source-invoice select; fp_CalcInvTotals
    ''' reuses it to save the calc columns of the newly copied row.
    ''' </summary>
    Dim fda_TransactionTable As OleDb.OleDbDataAdapter
    ''' <summary>
    ''' Filled by fda_TransactionTable; its TransactionTable table receives the copied rows and is
    ''' the table fp_CalcInvTotals edits, so it must not be replaced between those two calls.
    ''' </summary>
    Dim fds_TransactionTable As System.Data.DataSet

#End Region

#Region " Page Load "

    ''' <summary>
    ''' Rejects a request whose session ID marker does not match. On the first, non-postback load it
    ''' hides processing for users without rights, fills the grid and immediately runs
    ''' fp_ProcessInvoices, so rows flagged for automatic processing are invoiced without any click.
    ''' Postbacks skip all of this and leave the work to the button handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here

        'Check for valid Session
        If Session.Item("ID") <> Session.SessionID Then
            ' Only the shared expiry message reaches the client; Response.End stops the request
            ' here, so the grid is never built for a mismatched session.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            ' When security is on and the user is not SUPERVISOR, any one of the three security
            ' settings being False hides both process controls. VB's And/Or do not short-circuit,
            ' so every operand, including all three setting lookups, is evaluated even when
            ' security is off.
            If Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" And _
                (gf_GetSingleSecuritySetting(0, 4, 54) = False Or gf_GetSingleSecuritySetting(4, 0, 13) = False Or gf_GetSingleSecuritySetting(4, 2, 13) = False) Then
                'Process button disabled
                Me.lnkProcess.Visible = False
                Me.cmdProcess.Visible = False
            End If

            ' Column 3 carries the project ID, the value fp_ProcessInvoices passes to
            ' fp_GetNewInvoiceNumber. Its header becomes the session value gs_Project_CusLabels_0
            ' followed by " ID:".
            gridMI.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"

            'Load grid.
            fp_fillGrid()

            ' Runs right after the first bind, so on this load the rows that qualify are those
            ' whose hidden cell 10 reads "2" or whose checkbox is already checked. If any row is
            ' processed, fp_ProcessInvoices rebinds the grid itself.
            fp_ProcessInvoices()
        End If

    End Sub

    ''' <summary>
    ''' Picks the type icon for each data row from hidden cell 9. "0" shows the manual-invoice image
    ''' and any other value shows the retainer image, in line with the "0"/"1" split used in
    ''' fp_ProcessInvoices.
    ''' </summary>
    Protected Sub gridMI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridMI.ItemDataBound
        ' Header, footer and separator rows have no imgType control, so only the data item types
        ' are handled here.
        If e.Item.ItemType = ListItemType.Item Or
            e.Item.ItemType = ListItemType.EditItem Or
            e.Item.ItemType = ListItemType.AlternatingItem Then

            If e.Item.Cells(9).Text.Trim = "0" Then
                DirectCast(e.Item.FindControl("imgType"), ImageButton).ImageUrl = "../Images/Buttons/ManualInvoice.png"
                DirectCast(e.Item.FindControl("imgType"), ImageButton).ToolTip = "Manual Invoice"
            Else
                DirectCast(e.Item.FindControl("imgType"), ImageButton).ImageUrl = "../Images/Buttons/Retainer.png"
                DirectCast(e.Item.FindControl("imgType"), ImageButton).ToolTip = "Retainer Invoice"
            End If

        End If
    End Sub

#End Region

#Region " Declare Variables "

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below can bind to them; each name has to
    ''' match a control ID in the page markup.
    ''' </summary>
    Protected WithEvents cmdHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdProcess As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkProcess As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel

    Protected WithEvents gridMI As System.Web.UI.WebControls.DataGrid

    Protected WithEvents lblConfirm As System.Web.UI.WebControls.Label
    Protected WithEvents btnYesConfirm As System.Web.UI.WebControls.Button
    Protected WithEvents btnNoConfirm As System.Web.UI.WebControls.Button
    Protected WithEvents PnlConfirmPanel As System.Web.UI.WebControls.Panel

    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm
#End Region

#Region " Button Events "

    ''' <summary>
    ''' Both process controls go through fp_StartInvoiceProcessing, which may ask for confirmation
    ''' before anything is invoiced.
    ''' </summary>
    Protected Sub lnkProcess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkProcess.Click
        fp_StartInvoiceProcessing()
    End Sub

    Protected Sub cmdProcess_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdProcess.Click
        fp_StartInvoiceProcessing()
    End Sub

    ''' <summary>
    ''' Close only emits a client-side LogoutNavigator(true) call and leaves server state unchanged.
    ''' Both close handlers register under the same type and key, so a response carries at most one
    ''' copy of the script.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesList), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesList), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    ''' <summary>
    ''' Confirmation accepted: hides the panel and re-enables the toolbar and grid that
    ''' fp_StartInvoiceProcessing disabled, then processes the rows as they are currently checked.
    ''' </summary>
    Protected Sub btnYesConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnYesConfirm.Click
        PnlConfirmPanel.Visible = False
        pnlTB.Enabled = True
        gridMI.Enabled = True
        fp_ProcessInvoices()
    End Sub

    ''' <summary>
    ''' Confirmation declined: only the controls are restored and no row is processed.
    ''' </summary>
    Protected Sub btnNoConfirm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNoConfirm.Click
        PnlConfirmPanel.Visible = False
        pnlTB.Enabled = True
        gridMI.Enabled = True
    End Sub
#End Region

#Region " Fill Grid "
    ''' <summary>
    ''' Builds the due-schedule query for the active provider, then expands each schedule into one
    ''' row per occurrence already due, sorts the rows and binds the grid.
    ''' </summary>
    Protected Sub fp_fillGrid()
        Dim ls_SQL As String = ""
        Dim lds_Outstanding As DataTable = Nothing

        Try
            '=== 2023-07-07 - added ProcessCounter to correct displayed/input value in frmRecurringSchedules
            ls_SQL = "SELECT RecurringSchedules.*, (RecurringSchedules.Startdate + RecurringSchedules.ProcessCounter) AS ScheduledDate, "
            ' The SQL provider needs CASE and other providers use IIF. Both forms take the invoice
            ' number and project from TransactionTable when the schedule's transaction is there,
            ' and from RetainerHistory when it is not. The two LEFT JOINs keep schedules found in
            ' only one of those tables.
            If Session.Item("gs_DataProvider").ToUpper = "SQL" Then
                ls_SQL += "(SELECT CASE WHEN(TransactionTable.TransactionInvNum IS NULL) THEN RetainerHistory.TransactionInvNum ELSE TransactionTable.TransactionInvNum END) AS InvoiceNumber, "
                ls_SQL += "(SELECT CASE WHEN(TransactionTable.ProjectID IS NULL) THEN RetainerHistory.ProjectID ELSE TransactionTable.ProjectID END) AS ProjID "
            Else
                ls_SQL += "IIF(TransactionTable.TransactionInvNum IS NULL, RetainerHistory.TransactionInvNum, TransactionTable.TransactionInvNum) AS InvoiceNumber, "
                ls_SQL += "IIF(TransactionTable.ProjectID IS NULL, RetainerHistory.ProjectID, TransactionTable.ProjectID) AS ProjID "
            End If
            ' ForProcess starts at 0 on every row. FrequencyCounter starts one past
            ' ProcessCounter, and the expansion loop later overwrites it with ProcessCounter plus
            ' the schedule's frequency in days.
            ls_SQL += ", 0 AS ForProcess, (RecurringSchedules.ProcessCounter + 1) AS FrequencyCounter FROM (RecurringSchedules LEFT JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "

            '===== 2023-09-01 - RecurringSchedules.EmployeeID
            ls_SQL += "LEFT JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID WHERE ProcessCounter >= 0 AND isInActive=0 AND RecurringSchedules.EmployeeID=? "
            '=== 2023-07-10 - counter was (Startdate + ProcessCounter) which was processing already processed.
            '=== 2023-12-18 - added ProcessCounter condition to counter in ls_SQL
            ls_SQL += "AND (RecurringSchedules.Startdate + RecurringSchedules.ProcessCounter)<= " + If(Session.Item("gs_DataProvider").ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") + " AND "
            ' The date filter above keeps only schedules whose next occurrence, StartDate plus
            ' ProcessCounter days, is on or before today. This block adds the end rule for each
            ' RecurOption: 1 has no limit, 2 compares the next occurrence date against RecurValue,
            ' and 3 requires ProcessCounter to be below RecurValue.
            If Session.Item("gs_DataProvider").ToUpper = "SQL" Then
                '=== 2023-07-07 - frequency to take precedence if reached Recurvalue anytime during year.FrmReccurring InputValidation
                ls_SQL += "(1=CASE WHEN(RecurOption = 1) THEN 1 "
                ls_SQL += "ELSE CASE WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) THEN 1 "
                ls_SQL += "ELSE CASE WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 "
                ls_SQL += "ELSE 0 END END END);"
            Else
                ls_SQL += "(1=IIF(RecurOption=1, 1,"
                ls_SQL += "IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, "
                ls_SQL += "IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));"
            End If
            '===

            lds_Outstanding = fp_GetDataTableParams(CType(Session.Item("CnGlobal"), OleDbConnection), ls_SQL, Session.Item("gs_UserID") & "")

            ' The query's only ? is RecurringSchedules.EmployeeID, bound to the session user ID.
            ' GetChanges(Unchanged) returns a separate copy of the freshly filled rows, so the
            ' loop can add occurrence rows to lds_Outstanding without disturbing what it is
            ' enumerating. The Count guard matters because GetChanges returns Nothing when there
            ' are no rows.
            If lds_Outstanding.Rows.Count > 0 Then
                'Add rows less than the schedule date
                For Each ldr_Post As DataRow In lds_Outstanding.GetChanges(DataRowState.Unchanged).Rows
                    Dim li_ProcessCounter As Integer = ldr_Post("ProcessCounter")
                    ' Counts the day boundaries from the day before StartDate up to now, which
                    ' includes the start day itself; a StartDate 19 days before today gives 20.
                    Dim li_DayDiff As Integer = DateDiff(DateInterval.Day, CType(ldr_Post("StartDate"), Date).AddDays(-1), Now)

                    Dim ls_Frequency As String = ldr_Post("Frequency").ToString()
                    ' The frequency is measured from the row's current scheduled date, so monthly
                    ' and longer steps follow real month lengths.
                    Dim li_CalandarFrequency As Short = fp_GetFrequency(ls_Frequency, ldr_Post("ScheduledDate"))
                    Dim ldr_Posts As DataRow() = lds_Outstanding.Select("RecurringID='" + ldr_Post("RecurringID").ToString() + "'")
                    If ldr_Posts IsNot Nothing AndAlso ldr_Posts.Length > 0 Then
                        ' ldr_Post belongs to the GetChanges copy, so the value is written through
                        ' Select to the matching row in lds_Outstanding. Because FrequencyCounter
                        ' is ProcessCounter + 1, the expression reduces to ProcessCounter plus the
                        ' frequency; for example, counter 0 with a weekly schedule gives ((1 - 1)
                        ' / 7 + 1) * 7 = 7.
                        ldr_Posts(0)("FrequencyCounter") = ((ldr_Post("FrequencyCounter") - 1) / li_CalandarFrequency + 1) * li_CalandarFrequency
                    End If

                    Try
                        ' For RecurOption 2, RecurValue is read as an OLE Automation date. A row
                        ' already at or past it adds no further rows; otherwise li_DayDiff becomes
                        ' the inclusive day count from the scheduled date to that end date.
                        ' RecurOption 3 never expands past the single queried row. If reading
                        ' these values throws, the empty Catch keeps the today-based count.
                        If ldr_Post("RecurOption") = 2 Then
                            Dim ldtm_RecurValue As DateTime = DateTime.FromOADate(ldr_Post("RecurValue"))
                            If ldr_Post("ScheduledDate") >= ldtm_RecurValue Then
                                Continue For
                            End If
                            li_DayDiff = (DateDiff(DateInterval.Day, (CType(ldr_Post("ScheduledDate"), Date)).AddDays(-1), ldtm_RecurValue) + 1)
                        ElseIf ldr_Post("RecurOption") = 3 Then
                            Continue For
                        End If
                    Catch ex As Exception

                    End Try

                    '=== To show rows greater than the calculated shcedule date
                    If li_DayDiff > li_ProcessCounter Then
                        ' Expansion happens only when more days have passed than the counter
                        ' already covers. li_DayDiff becomes the uncovered span and
                        ' li_ProcessCounter moves to the next occurrence's offset. Example:
                        ' weekly, counter 0, DayDiff 20 gives a span of 20 and an offset of 7, and
                        ' the loop runs for i = 0, 7 and 14.
                        li_DayDiff -= li_ProcessCounter
                        li_ProcessCounter += li_CalandarFrequency

                        ' VB evaluates Step once at loop entry, so reassigning
                        ' li_CalandarFrequency inside the loop changes only how far each new date
                        ' advances, not the number of passes. Continuing the example: the first
                        ' pass adds the StartDate+7 row (FrequencyCounter 14), the second adds
                        ' StartDate+14 (21), and the third builds StartDate+21, which lies in the
                        ' future and is dropped.
                        For i As Integer = 0 To (li_DayDiff - 2) Step li_CalandarFrequency
                            'Add row 'recurringSchedules' based on Frequency
                            Dim ldr_AddNew As DataRow = lds_Outstanding.NewRow()
                            ' The ItemArray copy carries every column of the schedule row,
                            ' RecurringID included, so the sort keeps the new row with its parent
                            ' and processing updates the same schedule.
                            ldr_AddNew.ItemArray = ldr_Post.ItemArray
                            ldr_AddNew("ScheduledDate") = (CType(ldr_AddNew("StartDate"), Date)).AddDays(li_ProcessCounter)
                            li_CalandarFrequency = CType(fp_GetFrequency(ldr_Post("Frequency").ToString(), ldr_AddNew("ScheduledDate")), Short)
                            li_ProcessCounter += li_CalandarFrequency
                            ' FrequencyCounter holds the day offset of the occurrence that follows
                            ' this row.
                            ldr_AddNew("FrequencyCounter") = li_ProcessCounter
                            ' Rows dated after now are built but never added, so the grid lists
                            ' only occurrences that are already due.
                            If ldr_AddNew("ScheduledDate") <= DateTime.Now() Then
                                lds_Outstanding.Rows.Add(ldr_AddNew)
                            End If
                        Next
                    End If

                Next
            End If
            ' AcceptChanges also marks the added rows Unchanged. A DataGrid bound to a DataTable
            ' shows its DefaultView, so this sort orders the grid by schedule and then date;
            ' fp_StartInvoiceProcessing depends on rows of one schedule being adjacent and in
            ' ascending date order.
            lds_Outstanding.AcceptChanges()
            lds_Outstanding.DefaultView.Sort = "RecurringID, ScheduledDate"
            gridMI.DataSource = lds_Outstanding
            gridMI.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns a frequency name into a day count measured from the given date. WEEKLY is 7. MONTHLY
    ''' counts the days to the same day next month, so it ranges from 28 to 31, and a start on the
    ''' 31st before a 28-day month is clamped to that month's last day, giving 28. QUARTERLY over
    ''' months of 31, 28 and 31 days gives 90, and YEARLY gives 365 or 366. Any other name,
    ''' including empty, falls back to 1.
    ''' </summary>
    Private Function fp_GetFrequency(pFrequency As String, pScheduledDate As Date) As Integer
        Dim li_Frequency As Short = 1

        Select Case pFrequency.ToUpper
            Case "WEEKLY"
                li_Frequency = 7
            Case "MONTHLY"
                li_Frequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(1))
            Case "QUARTERLY"
                li_Frequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(3))
            Case "YEARLY"
                li_Frequency = DateDiff(DateInterval.Day, pScheduledDate, pScheduledDate.AddMonths(12))
        End Select

        Return li_Frequency
    End Function
#End Region

#Region " Process Recurring Invoices "
    ''' <summary>
    ''' For each grid row that is checked or flagged "2" in cell 10, creates the invoice, moves the
    ''' schedule's ProcessCounter forward and collects summary text for the flagged rows. Afterwards
    ''' it shows the processed count, stores the summary as a message to the current user and
    ''' rebinds the grid if anything was processed.
    ''' </summary>
    Private Sub fp_ProcessInvoices()
        Dim ls_msg As String = ""
        Dim li_MemorizedCounter As Integer = 0
        Dim lb_Refresh As Boolean = False
        Dim li_ProcessedCount As Integer = 0

        ' The helpers called below all read fcn_Connection, so this assignment has to come before
        ' them; both callers of this method reach those helpers only through here.
        fcn_Connection = Session.Item("cnGlobal")

        ' li_MemorizedCounter advances on both the processed and the skipped path, so in normal
        ' flow it points at the same row as i.
        For i As Integer = 0 To gridMI.Items.Count - 1
            Try
                ' A row qualifies when its chkB box is checked or its hidden cell 10 is "2";
                ' OrElse skips the cell test once the box is checked.
                If DirectCast(gridMI.Items(li_MemorizedCounter).FindControl("chkB"), CheckBox).Checked = True _
                        OrElse gridMI.Items(li_MemorizedCounter).Cells(10).Text = "2" Then
                    Dim lsi_Row As DataGridItem = gridMI.Items(li_MemorizedCounter)
                    Dim ls_TransactionInvNum As String = ""
                    Dim ldec_AmtDue As Decimal = New Decimal '=== 2021-12-12 - replaced global variable - mb_AmtDue
                    ' Cell 9 chooses the path: "0" copies an existing transaction as a new manual
                    ' invoice and "1" adds a retainer history entry. Any other value creates
                    ' nothing, but the schedule update below still runs.
                    If lsi_Row.Cells(9).Text = "0" Then 'Instant Bill
                        Dim lb_TimeEntry As Boolean = False
                        Dim lb_Expense As Boolean = False
                        ' Cell 11 decides which unbilled items the copy picks up: "10" or "11"
                        ' attach time and expenses, "4" or "5" time only, "7" or "8" expenses
                        ' only, and any other value neither. The flags take effect only inside
                        ' fp_AddNewInvoice's manual-detail block.
                        If lsi_Row.Cells(11).Text = "10" OrElse lsi_Row.Cells(11).Text = "11" Then
                            lb_TimeEntry = True
                            lb_Expense = True
                        ElseIf lsi_Row.Cells(11).Text = "4" OrElse lsi_Row.Cells(11).Text = "5" Then
                            lb_TimeEntry = True
                        ElseIf lsi_Row.Cells(11).Text = "7" OrElse lsi_Row.Cells(11).Text = "8" Then
                            lb_Expense = True
                        End If
                        ' The number is built from the project in cell 3, the option in cell 11
                        ' and the Chr(254)-separated custom number in cell 12, and the separators
                        ' are removed before the copied rows store it. Cells 2, 7, 14 and 13
                        ' supply the source invoice number, the invoice date, the memo flag and
                        ' the memo text.
                        ls_TransactionInvNum = fp_GetNewInvoiceNumber(lsi_Row.Cells(3).Text, lsi_Row.Cells(11).Text, lsi_Row.Cells(12).Text)
                        ldec_AmtDue = fp_AddNewInvoice(lsi_Row.Cells(2).Text, ls_TransactionInvNum.Replace(Chr(254).ToString(), ""), CDate(lsi_Row.Cells(7).Text), lb_TimeEntry, lb_Expense, lsi_Row.Cells(14).Text, lsi_Row.Cells(13).Text)
                    ElseIf lsi_Row.Cells(9).Text = "1" Then 'Retainer
                        ' Retainer rows take their numbers from settings instead of the project,
                        ' with the same separator stripping.
                        ls_TransactionInvNum = fp_GetRetainerInvoiceNumber(lsi_Row.Cells(11).Text, lsi_Row.Cells(12).Text)
                        ldec_AmtDue = fp_SaveToRetainerHistory(lsi_Row.Cells(2).Text, ls_TransactionInvNum.Replace(Chr(254), ""), CDate(lsi_Row.Cells(7).Text), lsi_Row.Cells(14).Text, lsi_Row.Cells(13).Text)
                    End If

                    '=== 2023-09-26 - check to store NextInvNum
                    Dim li_ProcessCounter As Integer = lsi_Row.Cells(15).Text
                    Dim ls_SQL As String = ""
                    ' Cell 0 holds the RecurringID; passing it through Guid normalises the text
                    ' before it goes into the WHERE clause.
                    Dim ls_RecurringID As String = New Guid(lsi_Row.Cells(0).Text).ToString()
                    ' The new counter value comes from cell 15. When cell 11 is "2", the custom
                    ' number, still carrying its separators, is saved to NextInvNo through the
                    ' statement's single ? parameter.
                    ls_SQL = "UPDATE RecurringSchedules SET ProcessCounter =  " & li_ProcessCounter
                    If lsi_Row.Cells(11).Text = "2" Then
                        ls_SQL += ", NextInvNo = ?"
                    End If

                    '=== 2023-08-31 - WHERE Recurring Statement was not valid
                    If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                        ' Jet needs the {guid {...}} literal, while other providers take the Guid
                        ' as a quoted, braced string.
                        ls_SQL += " WHERE RecurringID= {guid {" & ls_RecurringID & "}} "
                    Else
                        ls_SQL += " WHERE RecurringID= '{" & ls_RecurringID & "}'"
                    End If
                    ' The guard updates only when the stored counter is not already higher, so
                    ' processing a schedule's earlier row after a later one leaves the counter at
                    ' the later value.
                    ls_SQL += " AND ProcessCounter <=" & CStr(li_ProcessCounter) & ";"
                    If lsi_Row.Cells(11).Text = "2" Then
                        fp_ExecuteScalarParams(fcn_Connection, ls_SQL, ls_TransactionInvNum)
                    Else
                        fp_ExecuteScalarParams(fcn_Connection, ls_SQL)
                    End If

                    ' Summary text is collected only for automatically flagged rows, with one
                    ' "Record Name" header per distinct cell 4 value; checked rows are counted but
                    ' not described.
                    If lsi_Row.Cells(10).Text = "2" Then
                        If Not ls_msg.Contains("Record Name: " & lsi_Row.Cells(4).Text.ToString()) Then
                            ls_msg += ControlChars.NewLine + ControlChars.NewLine + "Record Name: " + lsi_Row.Cells(4).Text.ToString() + ControlChars.NewLine + "=============================================" + ControlChars.NewLine + ControlChars.NewLine
                        End If
                        ls_msg += "Invoice Type: " + If(lsi_Row.Cells(9).Text = "0", "Manual Invoice", "Retainer Invoice") + ControlChars.NewLine
                        ls_msg += "Invoice Number: " + ls_TransactionInvNum.Replace(Chr(254).ToString(), "") + ControlChars.NewLine
                        ls_msg += "Amount: " + Format(ldec_AmtDue.ToString(), "Currency") + ControlChars.NewLine + ControlChars.NewLine
                    End If

                    ' One reload after the loop rebuilds the grid from the advanced counters, so
                    ' processed occurrences drop out of the list.
                    lb_Refresh = True
                    li_MemorizedCounter += 1
                    li_ProcessedCount += 1
                    lsi_Row = Nothing
                Else
                    li_MemorizedCounter += 1
                End If
            Catch ex As Exception
            End Try
        Next

        ' The count covers every processed row, whether it was checked or flagged.
        If li_ProcessedCount > 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_MemorizedInvoicesList), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" + li_ProcessedCount.ToString() + " invoice(s) processed','MID'); </script>")
        End If

        ' All summaries go into a single MessageTable row from and to the current user. The Guid
        ' and the UTC timestamps are embedded in provider-specific literal syntax, and the two
        ' user IDs and the text fill the three ? parameters in that order.
        If ls_msg.Trim() <> "" Then
            ls_msg = "Following memorized invoice(s) were successfully processed." + ls_msg

            Dim ls_sql1 As String = ""
            ls_sql1 = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
            ls_sql1 += " VALUES("
            If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                ls_sql1 += " {guid {" & Guid.NewGuid.ToString() & "}}, "
                ls_sql1 += "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
                ls_sql1 += "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                ls_sql1 += " '{" & Guid.NewGuid.ToString() & "}', "
                ls_sql1 += "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
                ls_sql1 += "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
            End If
            ls_sql1 += "?, "
            ls_sql1 += "?, "
            ls_sql1 += "6, "
            ls_sql1 += "0, "
            ls_sql1 += "?)"
            fp_ExecuteScalarParams(fcn_Connection, ls_sql1, Session.Item("gs_UserID") & "", Session.Item("gs_UserID") & "", ls_msg)
        End If

        ' Nothing is reloaded when no row qualified.
        If lb_Refresh = True Then
            'Reload grid
            fp_fillGrid()
        End If
    End Sub

    ''' <summary>
    ''' Returns "" for a blank project. With option "2", or a project whose UseCustomInvNum is -1
    ''' (VB's True), it raises the numeric part until TransactionTable has no such number: prefix
    ''' "A-" with InvNum "100" tries "A-101", then "A-102" if that exists. Custom-option results
    ''' keep Chr(254) between prefix, number and suffix for the caller to strip; project-based
    ''' results are saved back to Project.InvNum. Otherwise gf_AutoIncrement supplies the number,
    ''' which is cut to 95 characters and has its braces removed.
    ''' </summary>
    Private Function fp_GetNewInvoiceNumber(pProjectID As String, pTransactionOption As String, pCustomInvoiceNumber As String) As String
        Dim ls_NewNumber As String = ""
        pProjectID = pProjectID.Trim()

        If pProjectID <> "" Then
            Dim ls_SQL As String = "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID = ?;"
            Dim rdr_Invoice As DataRow = fp_GetDataTableParams(fcn_Connection, ls_SQL, pProjectID).Rows(0)

            Dim ls_InvPrefix As String = ""
            Dim ls_InvPostfix As String = ""
            Dim ls_InvNum As String = ""

            If pTransactionOption = "2" Then
                ' The custom value must hold prefix, number and suffix separated by Chr(254); with
                ' fewer parts the indexing throws.
                Dim ls_TmpArray() As String = pCustomInvoiceNumber.Split(Chr(254))
                ls_InvPrefix = ls_TmpArray(0)
                ls_InvNum = ls_TmpArray(1)
                ls_InvPostfix = ls_TmpArray(2)
            ElseIf rdr_Invoice("UseCustomInvNum") = -1 Then
                ls_InvPrefix = rdr_Invoice("InvPrefix").ToString()
                ls_InvNum = rdr_Invoice("InvNum").ToString()
                ls_InvPostfix = rdr_Invoice("InvPostfix").ToString()
            End If

            If pTransactionOption = "2" OrElse rdr_Invoice("UseCustomInvNum") = -1 Then
                'Increase invoice number
                'Keep increasing until a number is not found in table
                Dim li_NewInvNum As Int64

                Do
                    ' ls_InvNum must be numeric for ToInt64. The loop ends only when the lookup
                    ' returns "", which fp_ExecuteScalarParams yields when no row matches.
                    li_NewInvNum = System.Convert.ToInt64(ls_InvNum) + 1
                    ls_InvNum = li_NewInvNum.ToString()
                    ls_NewNumber = ls_InvPrefix + ls_InvNum + ls_InvPostfix
                    ls_NewNumber = fp_ExecuteScalarParams(CType(Session.Item("cnGlobal"), OleDbConnection), "SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum =?;", ls_NewNumber)

                    If ls_NewNumber = "" Then
                        Exit Do
                    End If
                Loop

                ' The lookup left ls_NewNumber as "", so it is rebuilt here from the parts of the
                ' last candidate tried.
                ls_NewNumber = ls_InvPrefix + ls_InvNum + ls_InvPostfix

                ' Only project-based numbering moves the stored counter forward; custom numbers
                ' leave Project.InvNum untouched.
                If CDbl(pTransactionOption) = 2 Then
                    ls_NewNumber = ls_InvPrefix + Chr(254) + ls_InvNum + Chr(254) + ls_InvPostfix
                Else
                    fp_ExecuteScalarParams(fcn_Connection, "UPDATE Project SET InvNum=? WHERE ProjectID=?;", ls_InvNum, pProjectID)
                End If
            Else
                ls_NewNumber = gf_AutoIncrement(gs_LastInvNum, "LastInvNum", False, "INV")

                If ls_NewNumber.Trim() <> "" AndAlso ls_NewNumber.Length > 95 Then
                    ls_NewNumber = ls_NewNumber.Substring(0, 95)
                End If

                ls_NewNumber = ls_NewNumber.Replace("{", "").Replace("}", "")
            End If
        End If

        Return ls_NewNumber
    End Function

    ''' <summary>
    ''' Copies every unpaid TransactionTable row that carries the source invoice number into a new
    ''' row under the new number. For each copy it recalculates the project-driven fields, saves it,
    ''' may mark the project completed, fills its calc totals, and copies manual detail lines
    ''' together with the time and expense links. Returns the bill amount of the last copied row, or
    ''' 0 when nothing matched or the first row fails.
    ''' </summary>
    Private Function fp_AddNewInvoice(pBasedOnInvoiceNumber As String, pTransactionInvNum As String, pInvoiceDate As Date, Optional ByVal pAssociateTE As Boolean = False, Optional ByVal pAssociateEL As Boolean = False, Optional ByVal pUseMemoOnInvoice As Boolean = False, Optional ByVal pInvocieMemo As String = "") As Decimal
        Dim ldec_AmtDue As Decimal = New Decimal

        Dim ls_SQL As String
        Try
            '=== Copy Transaction
            ls_SQL = "SELECT * FROM TransactionTable "
            ls_SQL += "WHERE TransactionInvNum = ? AND PayID IS NULL;"
            ' The ? takes the source invoice number. PayID IS NULL leaves out the rows that
            ' fp_CalcInvTotals treats as payments.
            Dim lcmd_SelectTrans As New OleDbCommand(ls_SQL, fcn_Connection)
            lcmd_SelectTrans.Parameters.AddWithValue("?", pBasedOnInvoiceNumber)
            fda_TransactionTable = New OleDbDataAdapter(lcmd_SelectTrans)
            fds_TransactionTable = New DataSet()
            ' The command builder derives insert and update commands from this select; the update
            ' command is fetched and rebound explicitly. Adapter and dataset live in fields
            ' because fp_CalcInvTotals later saves through them.
            Dim lcmdb_builder As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(fda_TransactionTable)

            Dim lcmd_UpdateTrans As OleDbCommand = lcmdb_builder.GetUpdateCommand()
            lcmd_UpdateTrans.Connection = fcn_Connection
            fda_TransactionTable.UpdateCommand = lcmd_UpdateTrans

            fda_TransactionTable.Fill(fds_TransactionTable, "TransactionTable")
            Dim lr_NewRow As DataRow

            Dim lr_row As DataRow
            ' li_Last is fixed before the loop, so rows appended to the same table are never
            ' copied themselves.
            Dim li_Last As Integer = fds_TransactionTable.Tables("TransactionTable").Rows.Count - 1
            For li_index As Integer = 0 To li_Last
                lr_NewRow = fds_TransactionTable.Tables("TransactionTable").NewRow

                ' The copy gets a fresh ID, dates, number and flags. The paid, retainage and
                ' extra-tax accumulators further down start at zero, so the copy does not inherit
                ' the source's payment state.
                lr_NewRow("TransactionID") = Guid.NewGuid()
                lr_NewRow("TransactionDate") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                lr_NewRow("InvoiceDate") = pInvoiceDate
                lr_NewRow("TransactionInvNum") = pTransactionInvNum
                lr_NewRow("TransactionInvSendBillFlag") = "Y"
                lr_NewRow("InvSendStatementFlag") = "Y"
                lr_NewRow("isLateFeeInvoice") = 0
                lr_NewRow("LastUpdated") = Date.UtcNow
                lr_NewRow("EmployeeID") = Session.Item("gs_UserID")
                lr_NewRow("HasLinkedFiles") = 0
                lr_NewRow("ApprovalStatus") = 0
                ' The joint flag is -1 whenever there is more than one source row. Added rows only
                ' raise Rows.Count, so a single source row is the only case that gives 0.
                lr_NewRow("TransactionJointInv") = IIf(fds_TransactionTable.Tables(0).Rows.Count = 1, 0, -1)

                lr_row = fds_TransactionTable.Tables(0).Rows(li_index)
                lr_NewRow("ProjectID") = lr_row("ProjectID").ToString()
                lr_NewRow("TransactionInvBillAmt") = lr_row("TransactionInvBillAmt")
                Try
                    ' Retainer already applied to the source is added back, so the copy bills the
                    ' gross amount; 800 billed with 200 applied becomes 1000. Blank or non-numeric
                    ' values leave the copied amount as it is.
                    If lr_row("InvRetainerAmtApplied").ToString() <> "" AndAlso lr_NewRow("TransactionInvBillAmt").ToString() <> "" Then
                        lr_NewRow("TransactionInvBillAmt") = CDec(lr_NewRow("TransactionInvBillAmt")) + CDec(lr_row("InvRetainerAmtApplied"))
                    End If
                Catch ex As Exception
                End Try

                lr_NewRow("TransactionManInv") = lr_row("TransactionManInv")
                lr_NewRow("TransactionManInvMiscAmt") = lr_row("TransactionManInvMiscAmt")
                lr_NewRow("TransactionInvDiscount") = lr_row("TransactionInvDiscount")
                lr_NewRow("MainServiceTaxAmt") = lr_row("MainServiceTaxAmt")
                lr_NewRow("MainExpenseTaxAmt") = lr_row("MainExpenseTaxAmt")
                lr_NewRow("Fixedfee") = lr_row("Fixedfee")
                lr_NewRow("ClientID") = lr_row("ClientID")
                lr_NewRow("ServiceAmt") = lr_row("ServiceAmt")
                lr_NewRow("ServiceTaxAmt") = lr_row("ServiceTaxAmt")
                lr_NewRow("ExpAmt") = lr_row("ExpAmt")
                lr_NewRow("ExpTaxAmt") = lr_row("ExpTaxAmt")
                lr_NewRow("IsDraft") = lr_row("IsDraft")
                lr_NewRow("CurrentMultiplier") = lr_row("CurrentMultiplier")
                lr_NewRow("CurrencyDataFormat") = lr_row("CurrencyDataFormat")
                lr_NewRow("UsedWUD") = 0
                lr_NewRow("RetainageAmount") = 0
                lr_NewRow("InvRetainerAmtApplied") = 0
                lr_NewRow("TransactionManInvPaidToday") = 0
                lr_NewRow("CRA") = 0
                lr_NewRow("PRA") = 0
                lr_NewRow("RetainagePayAmt") = 0
                lr_NewRow("ExtraTaxAmount") = 0
                lr_NewRow("calcExtraTaxAmtBilledToDate") = 0
                lr_NewRow("ExtraExpAmount") = 0
                lr_NewRow("calcExtraExpAmountBilledToDate") = 0
                lr_NewRow("ExtraExpTaxAmount") = 0
                lr_NewRow("calcExtraExpTaxAmtBilledToDate") = 0

                ' When the memo flag is set, the cleaned memo from the schedule replaces the
                ' source memo.
                If pUseMemoOnInvoice Then
                    lr_NewRow("TransactionMemo") = gf_CleanString(pInvocieMemo)
                Else
                    lr_NewRow("TransactionMemo") = lr_row("TransactionMemo")
                End If

                ls_SQL = "SELECT MessageOnInvoice, ProjectConType, FixedFee, MSTNoItemTax, MainServiceTax, TermID, CurrencyID, ProjectStatus, ProjectConAmt "
                ls_SQL = ls_SQL + "FROM Project WHERE ProjectID=?;"
                Dim ldt_Project As DataTable = fp_GetDataTableParams(fcn_Connection, ls_SQL, lr_row("ProjectID").ToString())
                If Not ldt_Project Is Nothing AndAlso ldt_Project.Rows.Count > 0 Then
                    lr_NewRow("MessageOnInvoice") = ldt_Project.Rows(0)("MessageOnInvoice").ToString()

                    ' For "Cost + Fixed Fee" projects the fixed fee is capped at what is still
                    ' unbilled. Example: total fee 1000, billed 900, this invoice 200 gives 1100 >
                    ' 1000, so the copy bills 100 and service becomes 500 - 200 + 100 = 400. With
                    ' a 10% MainServiceTax, no item tax and no pre-tax discount setting, the tax
                    ' is 40 and the bill 440.
                    If ldt_Project.Rows(0)("ProjectConType").ToString() = "Cost + Fixed Fee" Then
                        'Validate 'Fixed Fee' amount
                        ls_SQL = "SELECT Sum(TransactionTable.FixedFee) AS SumfixedfeeAmountToDate From TransactionTable "
                        ls_SQL = ls_SQL + "WHERE TransactionTable.TransactionInvNum <> '0' "
                        ls_SQL = ls_SQL + "GROUP BY TransactionTable.ProjectID "
                        ls_SQL = ls_SQL + "HAVING TransactionTable.ProjectID= ?;"
                        ' The billed-so-far sum covers the project's saved rows whose number is
                        ' not '0', and it is taken before this copy is inserted; "" from the
                        ' scalar helper counts as 0.
                        Dim ls_Fixedfee_Billed As String = fp_ExecuteScalarParams(fcn_Connection, ls_SQL, lr_row("ProjectID").ToString())
                        If ls_Fixedfee_Billed.ToString().Trim() = "" Then
                            ls_Fixedfee_Billed = "0"
                        End If
                        Dim ls_Fixedfee_Total As String = ldt_Project.Rows(0)("FixedFee").ToString()
                        If ls_Fixedfee_Total.ToString().Trim() = "" Then
                            ls_Fixedfee_Total = "0"
                        End If
                        Dim ls_Fixedfee_CurrentInv As String = lr_row("Fixedfee")
                        If ls_Fixedfee_CurrentInv.ToString().Trim() = "" Then
                            ls_Fixedfee_CurrentInv = "0"
                        End If
                        If CDbl(ls_Fixedfee_Billed) + CDbl(ls_Fixedfee_CurrentInv) > CDbl(ls_Fixedfee_Total) Then
                            Dim ldb_CanBillAmt As Double = CDbl(ls_Fixedfee_Total) - CDbl(ls_Fixedfee_Billed)
                            Dim ldb_NewAmount As Double = CDbl(lr_row("ServiceAmt") - lr_row("FixedFee") + ldb_CanBillAmt)
                            Dim ldb_NewGSTTax As Double = 0
                            lr_NewRow("Fixedfee") = ldb_CanBillAmt
                            lr_NewRow("ServiceAmt") = ldb_NewAmount

                            'Check tax field
                            If ldt_Project.Rows(0)("MSTNoItemTax") <> -1 Then
                                ldb_NewGSTTax = lr_row("ServiceTaxAmt")
                            End If

                            'Calculate GST
                            Dim ls_ApplyDiscountToTaxable_AMT As String = gf_GetSettings(fcn_Connection, "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, "")
                            ' With the pre-tax discount setting on (any value but "" or "0"), the
                            ' discount is taken off before tax, and a discount at or above the
                            ' base sets the tax to 0.
                            If Not (ls_ApplyDiscountToTaxable_AMT = "" Or ls_ApplyDiscountToTaxable_AMT = "0") Then
                                If ldb_NewAmount + ldb_NewGSTTax > lr_row("TransactionInvDiscount") Then
                                    lr_NewRow("MainServiceTaxAmt") = ((ldb_NewAmount + ldb_NewGSTTax - lr_row("TransactionInvDiscount")) * ldt_Project.Rows(0)("MainServiceTax")) / 100
                                Else
                                    lr_NewRow("MainServiceTaxAmt") = 0
                                End If
                            Else
                                lr_NewRow("MainServiceTaxAmt") = ((ldb_NewAmount + ldb_NewGSTTax) * ldt_Project.Rows(0)("MainServiceTax")) / 100
                            End If

                            lr_NewRow("TransactionInvBillAmt") = (-1) * (lr_row("ServiceAmt") + lr_row("MainServiceTaxAmt"))
                            lr_NewRow("TransactionInvBillAmt") = ldb_NewAmount + lr_NewRow("MainServiceTaxAmt")
                        End If
                    End If

                    ' A project term replaces the copied term only when the project has one.
                    If ldt_Project.Rows(0)("TermID").ToString().Trim() <> "" Then
                        lr_NewRow("TermID") = New Guid(ldt_Project.Rows(0)("TermID").ToString())
                    End If

                    ' The currency multiplier and format are looked up through gp_subGetCurMF for
                    ' the project's currency and replace the values copied from the source.
                    If ldt_Project.Rows(0)("CurrencyID").ToString().Trim() <> "" Then
                        Dim lg_ID As Guid = New Guid(ldt_Project.Rows(0)("CurrencyID").ToString())
                        Dim ls_CurrentMultiplier As Single
                        Dim ls_CurrencyDataFormat As String
                        gp_subGetCurMF(lg_ID.ToString(), ls_CurrentMultiplier, ls_CurrencyDataFormat)

                        lr_NewRow("CurrentMultiplier") = ls_CurrentMultiplier
                        lr_NewRow("CurrencyDataFormat") = ls_CurrencyDataFormat
                    End If
                End If

                ' Update runs once per copied row, so each new row is in the database before the
                ' totals below are summed. On success the adapter accepts the row, which leaves
                ' only later edits pending.
                fds_TransactionTable.Tables("TransactionTable").Rows.Add(lr_NewRow)
                fda_TransactionTable.Update(fds_TransactionTable.Tables("TransactionTable"))

                'Auto-complete project check
                If gf_GetSettings(fcn_Connection, "FRMBILLREV_AUTO_COMPLETED", "0", False, "") = "1" Then
                    ls_SQL = "SELECT SUM(TransactionTable.ServiceAmt), SUM(TransactionTable.ServiceTaxAmt) FROM TransactionTable WHERE ProjectID =?;"
                    Dim ldt_Transactions As DataTable = fp_GetDataTableParams(fcn_Connection, ls_SQL, lr_row("ProjectID").ToString())
                    Dim ls_AmtBilledTodateALL As String = ""
                    Dim ls_AmtBilledTodateTAX As String = ""
                    Dim ls_ProjectConAmt As String = ""
                    If Not ldt_Transactions Is Nothing AndAlso ldt_Transactions.Rows.Count > 0 Then
                        ls_AmtBilledTodateALL = ldt_Transactions.Rows(0)(0).ToString().Trim()
                        ls_AmtBilledTodateTAX = ldt_Transactions.Rows(0)(1).ToString().Trim()
                    End If
                    ldt_Transactions.Dispose()

                    'Get project amount
                    If Not ldt_Project Is Nothing AndAlso ldt_Project.Rows.Count > 0 AndAlso ldt_Project.Rows(0)("ProjectStatus").ToString() <> "Completed" Then
                        ls_ProjectConAmt = ldt_Project.Rows(0)("ProjectConAmt")
                    End If

                    If ls_ProjectConAmt.ToString().Trim() = "" Then
                        ls_ProjectConAmt = "0"
                    End If

                    If ls_AmtBilledTodateALL = "" Then
                        ls_AmtBilledTodateALL = "0"
                    End If

                    If ls_AmtBilledTodateTAX = "" Then
                        ls_AmtBilledTodateTAX = "0"
                    End If

                    If CDbl(ls_ProjectConAmt) > 0 AndAlso CDbl(ls_AmtBilledTodateALL) + CDbl(ls_AmtBilledTodateTAX) >= CDbl(ls_ProjectConAmt) Then
                        Dim ls_StatusMessage As String = "One or More of your projects has been billed 100%." & vbLf
                        ls_StatusMessage += "Would you like to change the Status of those Project to 'Completed'?"

                        fp_ExecuteScalarParams(fcn_Connection, "UPDATE Project SET ProjectStatus ='Completed' WHERE ProjectID =?;", lr_row("ProjectID").ToString())
                        WriteToEventLogFile(Session.Item("gs_UserID").ToString(), "Memorized Invoices", "Modify", lr_row("ProjectID").ToString())
                    End If
                End If

                ' The new row is already saved and still sits in fds_TransactionTable;
                ' fp_CalcInvTotals edits it there and saves through fda_TransactionTable, and only
                ' 0 is passed as the paid-today amount.
                fp_CalcInvTotals(lr_NewRow("TransactionID"), lr_row("ProjectID"), fds_TransactionTable.Tables(0), 0D)

                'post manual if any
                If lr_row("TransactionManInv") <> 0 Then

                    ' Detail lines are copied only when the source row's TransactionManInv is
                    ' non-zero. The time and expense attachment sits inside this same block, so it
                    ' runs only for such rows, whatever the flags say.
                    If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                        ls_SQL = "SELECT * FROM ManInvDetail WHERE TransactionID = '{" + lr_row("TransactionID").ToString() + "}' ;"
                    Else
                        ls_SQL = "SELECT * FROM ManInvDetail WHERE TransactionID = {guid {" + lr_row("TransactionID").ToString() + "}} ;"
                    End If
                    Dim ldapt_ManInvDetail As OleDbDataAdapter
                    Dim ldst_ManInvDetail As DataSet
                    Dim lcmdb_ManInvDetail As OleDbCommandBuilder

                    ' The builder on this adapter supplies the insert command used for the copied
                    ' detail lines.
                    ldapt_ManInvDetail = New OleDbDataAdapter(ls_SQL, fcn_Connection)
                    ldst_ManInvDetail = New DataSet()
                    lcmdb_ManInvDetail = New OleDbCommandBuilder(ldapt_ManInvDetail)

                    ldapt_ManInvDetail.Fill(ldst_ManInvDetail, "ManInvDetail")
                    Dim lr_NewManInvDetailRow As DataRow
                    Dim lr_rowManInvDetail As DataRow

                    ' The count is fixed first so copied lines are not copied again; each copy
                    ' gets a new ID and points at the new transaction.
                    Dim li_Last1 As Integer = ldst_ManInvDetail.Tables(0).Rows.Count - 1
                    For li_index1 As Integer = 0 To li_Last1

                        lr_NewManInvDetailRow = ldst_ManInvDetail.Tables("ManInvDetail").NewRow

                        lr_NewManInvDetailRow("ManInvDetailID") = Guid.NewGuid()
                        lr_NewManInvDetailRow("TransactionID") = lr_NewRow("TransactionID")
                        lr_NewManInvDetailRow("LastUpdated") = Date.UtcNow

                        lr_rowManInvDetail = ldst_ManInvDetail.Tables("ManInvDetail").Rows(li_index1)
                        lr_NewManInvDetailRow("ManInvDetailDesc") = lr_rowManInvDetail("ManInvDetailDesc")
                        lr_NewManInvDetailRow("ManInvDetailAmt") = lr_rowManInvDetail("ManInvDetailAmt")
                        lr_NewManInvDetailRow("ManInvDetailTaxPerc") = lr_rowManInvDetail("ManInvDetailTaxPerc")
                        lr_NewManInvDetailRow("ManInvDetailTaxAmt") = lr_rowManInvDetail("ManInvDetailTaxAmt")
                        lr_NewManInvDetailRow("ManInvDetailTot") = lr_rowManInvDetail("ManInvDetailTot")
                        lr_NewManInvDetailRow("ExpFlag") = lr_rowManInvDetail("ExpFlag")
                        lr_NewManInvDetailRow("ManInvLineNum") = lr_rowManInvDetail("ManInvLineNum")
                        lr_NewManInvDetailRow("PercentComplete") = lr_rowManInvDetail("PercentComplete")
                        lr_NewManInvDetailRow("ManInvItemID") = lr_rowManInvDetail("ManInvItemID")
                        lr_NewManInvDetailRow("ManInvItemType") = lr_rowManInvDetail("ManInvItemType")
                        lr_NewManInvDetailRow("ItemUnits") = lr_rowManInvDetail("ItemUnits")
                        lr_NewManInvDetailRow("ItemRate") = lr_rowManInvDetail("ItemRate")


                        lr_rowManInvDetail = Nothing
                        ldst_ManInvDetail.Tables("ManInvDetail").Rows.Add(lr_NewManInvDetailRow)

                    Next
                    ldapt_ManInvDetail.Update(ldst_ManInvDetail.Tables("ManInvDetail"))

                    '1) Process Time ------------------------------------------------------------------------------------------
                    If pAssociateTE Then
                        ' The amount passed is the bill total less expenses and expense tax, the
                        ' part the attached time entries are scaled to cover.
                        fp_TEProcessedForB(lr_row("ProjectID"), lr_NewRow("TransactionID"), lr_NewRow("TransactionInvBillAmt") - (lr_NewRow("ExpAmt") + lr_NewRow("ExptaxAmt")))
                    End If

                    'Process Expense ################################################################################################
                    If pAssociateEL Then

                        fp_ExpProcessedForB(lr_row("ProjectID"), lr_NewRow("TransactionID"))

                    End If

                End If

                ' Overwritten on each pass, so with several source rows only the last row's amount
                ' is returned.
                ldec_AmtDue = lr_NewRow("TransactionInvBillAmt")
                lr_row = Nothing
            Next

            ' Logged once per call that finishes without an exception, even when no row matched.
            WriteToEventLogFile(Session.Item("gs_UserID").ToString(), "Memorized Invoices", "Bill", pTransactionInvNum + ": Manual Invoice")
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
        End Try

        Return ldec_AmtDue
    End Function

    ''' <summary>
    ''' Recomputes a project's running totals from its other numbered TransactionTable rows. It
    ''' writes them into the calc columns of the given transaction's row in rsTrans2 and saves
    ''' through the shared adapter. Rows without a payment add to the billed, service, expense, tax
    ''' and retainage sums and decide the last bill; payment rows add to paid, credited or written
    ''' off according to Payment.PayMethod. Owed is billed minus paid, credited and written off,
    ''' e.g. 1000 - (600 + 50 + 0) = 350.
    ''' </summary>
    Private Sub fp_CalcInvTotals(ByRef transaction As Guid, ByRef project As String, ByRef rsTrans2 As DataTable, ByVal pPaidToday As Decimal)
        Dim lapt_SQL As OleDbDataAdapter

        Dim lds_CalcInvTotalsSQL As DataSet = New DataSet()
        Dim lcmd_CalcInvTotalsSQL As New OleDbCommand

        Dim ld_AmtBilledToDate As Double
        Dim ld_AmtPaidToDate As Double
        Dim ld_AmtServiceBilledToDate As Double
        Dim ld_AmtExpBilledToDate As Double
        Dim ld_AmtServiceTaxBilledToDate As Double
        Dim ld_TotMST As Double '' MST BILLED TO DATE
        Dim ld_AmtMET_BilledToDate As Double
        Dim ld_ExpTaxTot As Double
        Dim ld_AmtCreditedToDate As Double
        Dim ld_AmtWriteOffToDate As Double
        Dim ld_AmtOwedToDate As Double
        Dim ld_HoursWorked As Double
        Dim ld_LastBillAmt As Double
        Dim ld_LastBillPayAmt As Double
        Dim ls_LastBillDate As String
        Dim ld_TotRetAmtApplied As Double
        Dim ld_AmtAwaitingBilled As Double
        Dim ls_LastBillInvNum As String
        Dim ld_TotRetAmt As Double
        Dim ld_RetPayToDate As Double

        Dim li_Cnt As Integer

        Dim ls_PayId As String
        Dim lg_PayId As Guid
        Dim ls_SQLStmt As String

        Dim ld_QueryResult As Double

        Dim ls_PayMeth As String

        Dim ldtm_InvoiceDate As String

        Dim ldtm_PayDate As String
        Dim ldtm_PayDateMAX As String

        Dim ldr_Payment As DataRow()
        Dim rsTrans2Row As DataRow()

        Try
            '-----INITIALIZE VARIABLES
            ld_AmtBilledToDate = 0
            ld_AmtPaidToDate = 0
            ld_AmtServiceBilledToDate = 0
            ld_AmtExpBilledToDate = 0
            ld_AmtServiceTaxBilledToDate = 0
            ld_TotMST = 0
            ld_AmtMET_BilledToDate = 0
            ld_ExpTaxTot = 0
            ld_AmtCreditedToDate = 0
            ld_AmtWriteOffToDate = 0
            ld_AmtOwedToDate = 0
            ld_HoursWorked = 0
            ld_LastBillAmt = 0
            ld_LastBillPayAmt = 0
            ls_LastBillDate = CStr(0)
            ld_TotRetAmtApplied = 0
            ld_AmtAwaitingBilled = 0
            ls_LastBillInvNum = CStr(0)
            ld_TotRetAmt = 0
            ld_RetPayToDate = 0

            gp_cnGlobal(True)
            With lcmd_CalcInvTotalsSQL
                .CommandType = CommandType.Text
                .Connection = fcn_Connection
                .CommandTimeout = 90
            End With

            ' ls_PayMeth starts as "5", and the date markers start at 1/1/1800 so that any real
            ' date compares later.
            li_Cnt = -1
            ls_PayMeth = "5"
            ls_LastBillInvNum = CStr(0)

            ldtm_PayDateMAX = "1/1/1800"
            ldtm_InvoiceDate = "1/1/1800"
            ls_LastBillDate = ""

            'Get Payment Table Info
            ls_SQLStmt = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            lapt_SQL = New OleDbDataAdapter(ls_SQLStmt, fcn_Connection)
            lapt_SQL.Fill(lds_CalcInvTotalsSQL, "Payment")

            ' The given transaction and rows numbered '0' are left out, so the totals reflect the
            ' project's other rows. The transaction ID is inlined as a braced string and the
            ' project is the single ? parameter.
            ls_SQLStmt = "SELECT * FROM TransactionTable"
            ls_SQLStmt = ls_SQLStmt + " WHERE ProjectID = ? And "
            ls_SQLStmt = ls_SQLStmt + "(TransactionID <> '{" + transaction.ToString() + "}') And TransactionInvNum <> '0';"

            lcmd_CalcInvTotalsSQL.CommandText = ls_SQLStmt
            lcmd_CalcInvTotalsSQL.Parameters.AddWithValue("?", project)
            lapt_SQL.SelectCommand = lcmd_CalcInvTotalsSQL
            lapt_SQL.Fill(lds_CalcInvTotalsSQL, "Trans")
            lcmd_CalcInvTotalsSQL.Parameters.Clear()

            Dim rsTrans As DataTable = lds_CalcInvTotalsSQL.Tables("Trans")
            Dim li_Last As Integer = lds_CalcInvTotalsSQL.Tables("Trans").Rows.Count - 1
            For li_index As Integer = 0 To li_Last
                If IsDBNull(rsTrans.Rows(li_index)("PayID")) Then
                    ls_PayId = ""
                Else
                    ls_PayId = CType(rsTrans.Rows(li_index)("PayID"), Guid).ToString()
                End If
                ' A missing PayID, or one equal to "0", counts the row as billed; every other row
                ' counts as a payment. Blank amounts count as 0 throughout.
                Select Case ls_PayId
                    Case "", "0"
                        'Get all the billed totals
                        ls_SQLStmt = rsTrans.Rows(li_index)("TransactionInvBillAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_AmtBilledToDate += CDbl(ls_SQLStmt)

                        'SERVICE Amount
                        ls_SQLStmt = rsTrans.Rows(li_index)("ServiceAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_AmtServiceBilledToDate += CDbl(ls_SQLStmt)

                        'EXPENSE Amount
                        ls_SQLStmt = rsTrans.Rows(li_index)("ExpAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_AmtExpBilledToDate += CDbl(ls_SQLStmt)

                        'SERVICE TAX Amount 
                        ls_SQLStmt = rsTrans.Rows(li_index)("ServiceTaxAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_AmtServiceTaxBilledToDate += CDbl(ls_SQLStmt)

                        ' MST BILLED TO DATE
                        ls_SQLStmt = rsTrans.Rows(li_index)("MainServiceTaxAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_TotMST += CDbl(ls_SQLStmt)

                        ' MET BILLED TO DATE
                        ls_SQLStmt = rsTrans.Rows(li_index)("MainExpenseTaxAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_AmtMET_BilledToDate += CDbl(ls_SQLStmt)

                        ' EXPENSE TAX BILLED TO DATE
                        ls_SQLStmt = rsTrans.Rows(li_index)("ExpTaxAmt") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_ExpTaxTot += CDbl(ls_SQLStmt)

                        'REMAINDER OF INVOICE AMOUNS
                        If CDate(ldtm_InvoiceDate) < lds_CalcInvTotalsSQL.Tables("Trans").Rows(li_index)("InvoiceDate") Or (ldtm_InvoiceDate = CStr(lds_CalcInvTotalsSQL.Tables("Trans").Rows(li_index)("InvoiceDate")) And UCase(ls_LastBillInvNum) <= UCase(lds_CalcInvTotalsSQL.Tables("Trans").Rows(li_index)("TransactionInvNum"))) Then
                            ls_LastBillInvNum = CStr(rsTrans.Rows(li_index)("TransactionInvNum"))
                            ldtm_InvoiceDate = rsTrans.Rows(li_index)("InvoiceDate")

                            ls_SQLStmt = CStr(rsTrans.Rows(li_index)("TransactionInvBillAmt")) & ""
                            If ls_SQLStmt = "" Then
                                ls_SQLStmt = "0"
                            End If
                            ld_LastBillAmt = CDbl(ls_SQLStmt)
                            ls_LastBillDate = ldtm_InvoiceDate

                        End If

                        ls_SQLStmt = rsTrans.Rows(li_index)("RetainageAmount") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_TotRetAmt += CDbl(ls_SQLStmt)
                    Case Else
                        '    ------------------------------------------------------------CALC PAID TO DATE
                        '    '1 = CASH PAYMENTS
                        '    '2 = CHECK PAYMENTS
                        '    '5 = CREDIT PAYMENTS

                        ls_SQLStmt = rsTrans.Rows(li_index)("InvRetainerAmtApplied") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If
                        ld_TotRetAmtApplied += CDbl(ls_SQLStmt)

                        ' The Payment lookup runs only when PayID differs from the one seen
                        ' before. A PayID missing from Payment keeps the method and date of the
                        ' previous lookup, and a blank method counts as "5".
                        If Not lg_PayId.Equals(rsTrans.Rows(li_index)("PayID")) Then
                            lg_PayId = rsTrans.Rows(li_index)("PayID")
                            ldr_Payment = lds_CalcInvTotalsSQL.Tables("Payment").Select("PayID = '" & lg_PayId.ToString() & "'")
                            If ldr_Payment.Length > 0 Then
                                ls_PayMeth = ldr_Payment(0)("PayMethod") & ""
                                If ls_PayMeth = "" Then
                                    ls_PayMeth = "5"
                                End If
                                ldtm_PayDate = ldr_Payment(0)("PayDate")
                            End If
                        End If

                        ' The payment row with the latest date, later rows winning ties, sets
                        ' calcLastBillPayAmt.
                        If CDate(ldtm_PayDateMAX) <= CDate(ldtm_PayDate) Then
                            ldtm_PayDateMAX = ldtm_PayDate
                            lg_PayId = rsTrans.Rows(li_index)("PayID")
                            ld_LastBillPayAmt = rsTrans.Rows(li_index)("TransactionPayAmtApplied")
                        End If

                        ls_SQLStmt = rsTrans.Rows(li_index)("TransactionPayAmtApplied") & ""
                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If

                        ' Methods 1, 2, 5, 6, 7, 8, 9 and A add to paid, 3 to credited and 4 to
                        ' written off; any other method is not counted.
                        Select Case ls_PayMeth
                            Case "1", "2"    '--Cash or Check Pay
                                ld_AmtPaidToDate += CDbl(ls_SQLStmt)

                            Case "5"    '-----CreditCard pay
                                ld_AmtPaidToDate += CDbl(ls_SQLStmt)

                            Case "3"    '-----Credit
                                ld_AmtCreditedToDate += CDbl(ls_SQLStmt)

                            Case "4"    '-----WOff Pay
                                ld_AmtWriteOffToDate += CDbl(ls_SQLStmt)

                            Case "6"    '-----RW Payment
                                ld_AmtPaidToDate += CDbl(ls_SQLStmt)

                            Case "7", "8", "9", "A"
                                ld_AmtPaidToDate += CDbl(ls_SQLStmt)

                        End Select


                        ls_SQLStmt = rsTrans.Rows(li_index)("RetainagePayAmt") & ""

                        If ls_SQLStmt = "" Then
                            ls_SQLStmt = "0"
                        End If

                        ld_RetPayToDate += CDbl(ls_SQLStmt)

                End Select

            Next
            rsTrans = Nothing

            'Subtract credit, wof, refund payments from paid to date
            ld_AmtPaidToDate -= System.Convert.ToDouble(pPaidToday)
            ' pPaidToday is taken off paid before owed is worked out; the call in fp_AddNewInvoice
            ' passes 0, so nothing is subtracted there.
            ld_AmtOwedToDate = ld_AmtBilledToDate - (ld_AmtPaidToDate + ld_AmtCreditedToDate + ld_AmtWriteOffToDate)

            'Get time totals
            ls_SQLStmt = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            ls_SQLStmt = ls_SQLStmt + "From Timeentry "
            ls_SQLStmt = ls_SQLStmt + "WHERE (((TimeEntry.TransactionID)= '" + transaction.ToString() + "') AND "
            ls_SQLStmt = ls_SQLStmt + "((TimeEntry.TEBillStatus)='P'));"
            ' Hours and billable amounts come only from time entries and expenses linked to this
            ' transaction whose status is 'P', the status the attach helpers set.
            lcmd_CalcInvTotalsSQL.CommandText = ls_SQLStmt
            If Not IsDBNull(lcmd_CalcInvTotalsSQL.ExecuteScalar()) Then
                ld_QueryResult = lcmd_CalcInvTotalsSQL.ExecuteScalar()
            End If

            ld_HoursWorked = 0
            If Not IsDBNull(ld_QueryResult) Then
                ld_HoursWorked = ld_QueryResult
            Else
                ld_HoursWorked = 0
            End If

            'Get time amount to bill
            ls_SQLStmt = "SELECT Sum(TEHours*TEBillRate) AS AmtBillabletoDate "
            ls_SQLStmt = ls_SQLStmt + "From TimeEntry "
            ls_SQLStmt = ls_SQLStmt + "WHERE (((TimeEntry.TransactionID)= '" + transaction.ToString() + "') AND "
            ls_SQLStmt = ls_SQLStmt + "((TimeEntry.TEBillStatus)='P'));"
            lcmd_CalcInvTotalsSQL.CommandText = ls_SQLStmt
            If Not IsDBNull(lcmd_CalcInvTotalsSQL.ExecuteScalar()) Then
                ld_QueryResult = lcmd_CalcInvTotalsSQL.ExecuteScalar()
                ld_AmtAwaitingBilled = ld_QueryResult
            Else
                ld_AmtAwaitingBilled = 0
            End If

            'Get expense amount to bill
            ls_SQLStmt = "SELECT Sum(ELChgAmt) AS AmtBillabletoDate "
            ls_SQLStmt = ls_SQLStmt + "From ExpenseLog "
            ls_SQLStmt = ls_SQLStmt + "WHERE (((ExpenseLog.TransactionID)= '" + transaction.ToString() + "') AND "
            ls_SQLStmt = ls_SQLStmt + "((ExpenseLog.ElBilled)='P'));"
            lcmd_CalcInvTotalsSQL.CommandText = ls_SQLStmt
            If Not IsDBNull(lcmd_CalcInvTotalsSQL.ExecuteScalar()) Then
                ld_QueryResult = lcmd_CalcInvTotalsSQL.ExecuteScalar()
                ld_AmtAwaitingBilled += ld_QueryResult
            End If

            ' Only the row matching the transaction is edited, between BeginEdit and EndEdit. The
            ' save runs only if the dataset has pending changes, which after the per-row Update
            ' are just these calc columns.
            rsTrans2Row = rsTrans2.Select("TransactionID = '" + transaction.ToString() + "'")

            If rsTrans2Row.Length > 0 Then
                rsTrans2Row(0).BeginEdit()
                rsTrans2Row(0)("calcAmtBilledtoDate") = ld_AmtBilledToDate
                rsTrans2Row(0)("calcAmtPaidtoDate") = ld_AmtPaidToDate
                rsTrans2Row(0)("calcAmtCreditedtoDate") = ld_AmtCreditedToDate
                rsTrans2Row(0)("calcAmtWriteOfftoDate") = ld_AmtWriteOffToDate
                rsTrans2Row(0)("calcAmtOwedToDate") = ld_AmtOwedToDate
                rsTrans2Row(0)("calcHoursWorked") = ld_HoursWorked
                rsTrans2Row(0)("calcLastBillAmt") = ld_LastBillAmt
                rsTrans2Row(0)("calcLastBillPayAmt") = ld_LastBillPayAmt
                If ls_LastBillDate <> "" Then
                    rsTrans2Row(0)("calcLastBillDate") = CDate(ls_LastBillDate)
                End If
                rsTrans2Row(0)("calcTotRetAmtApplied") = ld_TotRetAmtApplied
                rsTrans2Row(0)("calcLastBillInvNum") = ls_LastBillInvNum

                rsTrans2Row(0)("calcServiceAmtBilledtoDate") = ld_AmtServiceBilledToDate
                rsTrans2Row(0)("calcExpAmtBilledtoDate") = ld_AmtExpBilledToDate
                rsTrans2Row(0)("calcServiceTaxAmtBilledtoDate") = ld_AmtServiceTaxBilledToDate
                rsTrans2Row(0)("calcMSTBilledToDate") = ld_TotMST
                rsTrans2Row(0)("calcMETBilledToDate") = ld_AmtMET_BilledToDate
                rsTrans2Row(0)("calcExpTaxAmtBilledToDate") = ld_ExpTaxTot

                rsTrans2Row(0)("CalcRetainageAmtToDate") = ld_TotRetAmt
                rsTrans2Row(0)("CalcRetainagePayAmtToDate") = ld_RetPayToDate
                rsTrans2Row(0).EndEdit()

                If fds_TransactionTable.HasChanges() Then
                    fda_TransactionTable.Update(fds_TransactionTable, "TransactionTable")
                End If
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ldr_Payment = Nothing
            rsTrans2Row = Nothing
            lds_CalcInvTotalsSQL.Dispose()
            lapt_SQL.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Attaches the project's posted, unbilled time entries without a BRID to the transaction with
    ''' status 'P'. It then scales their WUD so the attached time matches the given amount and
    ''' renumbers them in CreatedOn order. Example: entries worth 1000 with 100 tax give a ratio of
    ''' 1.1, a passed 880 becomes 800, the percentage is 0.8 and each WUD is multiplied by 0.8. Any
    ''' error jumps to ErrHandle, which disposes the command and ends the sub.
    ''' </summary>
    Private Sub fp_TEProcessedForB(ls_ProjectID As String, lg_TransactionID As Guid, ls_currentServiceAmount As String)
        On Error GoTo ErrHandle

        Dim lcmd_TimeEntrySQL As New OleDbCommand

        Dim ls_SQLStmt As String

        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            ls_SQLStmt = "UPDATE TimeEntry SET TEBillStatus = 'P', TransactionID ='{" + lg_TransactionID.ToString() + "}' "
        Else
            ls_SQLStmt = "UPDATE TimeEntry SET TEBillStatus = 'P', TransactionID ={guid {" + lg_TransactionID.ToString() + "}} "
        End If
        ' Unbilled means TEBillStatus 'N' or empty, and only entries with TEPosted -1 are taken.
        ls_SQLStmt = ls_SQLStmt + "WHERE ((TEBillStatus='N' OR TEBillStatus='')"

        ls_SQLStmt = ls_SQLStmt + " AND "

        ls_SQLStmt = ls_SQLStmt + " BRID IS NULL AND "

        ls_SQLStmt = ls_SQLStmt + " ProjectID= ?) AND TEPosted=-1;"
        fp_ExecuteScalarParams(fcn_Connection, ls_SQLStmt, ls_ProjectID)

        'get amount of billable item
        Dim ls_TotalServiceAmount As String

        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            ' On SQL Server each entry's amount is rounded to gs_DecimalPlaces before summing. Jet
            ' instead formats each product with the session NumberFormat, commas swapped for dots,
            ' before summing.
            ls_SQLStmt = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS DECIMAL(14,4))," & gs_DecimalPlaces & ")) FROM TimeEntry "
            ls_SQLStmt = ls_SQLStmt + "WHERE TransactionID ='{" + lg_TransactionID.ToString() + "}' AND TEBill<>0;"
        Else
            Dim ls_NumberFormat As String = CStr(Session("NumberFormat")).Replace(",", ".")
            ls_SQLStmt = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & ls_NumberFormat & "')) FROM TimeEntry "
            ls_SQLStmt = ls_SQLStmt + "WHERE TransactionID ={guid {" + lg_TransactionID.ToString() + "}} AND TEBill<>0;"
        End If

        ls_TotalServiceAmount = gf_ExecuteQueryScalar(ls_SQLStmt, fcn_Connection)

        ' Tax is each entry's amount times the sum of tetax1 to tetax3 as a percentage, rounded
        ' per entry and then summed.
        ls_SQLStmt = "SELECT SUM" & "(" & "ROUND" & "(" & "(TimeEntry.WUD)*TimeEntry.TEHours*TimeEntry.TEBillRate*" & "(((TimeEntry.tetax1)+"
        ls_SQLStmt = ls_SQLStmt + "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100" & ")," & gs_DecimalPlaces & "))" & " AS ServiceTaxAmt FROM TimeEntry "

        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            ls_SQLStmt = ls_SQLStmt + "WHERE TransactionID ='{" + lg_TransactionID.ToString() + "}' AND TEBill<>0;"
        Else
            ls_SQLStmt = ls_SQLStmt + "WHERE TransactionID ={guid {" + lg_TransactionID.ToString() + "}}  AND TEBill<>0;"
        End If

        Dim ls_TotalTax As String = gf_ExecuteQueryScalar(ls_SQLStmt, fcn_Connection)

        'validate amout
        If ls_TotalServiceAmount = "" Then
            ' With no attached billable entries the sum is empty and no WUD is rescaled.
            Exit Sub
        End If

        Dim ldb_PercentageOfAmountBill As Double

        ' Below 0.01 the tax ratio falls back to 1, which avoids dividing by a near-zero total.
        ' The passed amount is divided by the ratio to remove tax.
        If ls_TotalServiceAmount < 0.01 Then
            ldb_PercentageOfAmountBill = 1
        Else
            ldb_PercentageOfAmountBill = (CDbl(ls_TotalServiceAmount) + CDbl(ls_TotalTax)) / CDbl(ls_TotalServiceAmount)
        End If

        ls_currentServiceAmount = CDbl(ls_currentServiceAmount) / CDbl(ldb_PercentageOfAmountBill)

        'Calculate percentage of giving service amount
        Dim ld_Percentage As Double
        Dim ls_Percentage As String
        ' A total that is not positive gives a percentage of 1, which leaves every WUD unchanged.
        If Decimal.Parse(ls_TotalServiceAmount, System.Globalization.NumberStyles.Currency) > 0 Then
            ld_Percentage = Decimal.Parse(ls_currentServiceAmount, System.Globalization.NumberStyles.Currency) / Decimal.Parse(ls_TotalServiceAmount, System.Globalization.NumberStyles.Currency)

            ls_Percentage = ld_Percentage.ToString()
        Else
            ls_Percentage = "1"
        End If

        Dim ldt_TE As DataTable = New DataTable()

        ls_SQLStmt = "SELECT TEID, LineNumber, WUD FROM TimeEntry "
        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            ls_SQLStmt = ls_SQLStmt + "WHERE TransactionID ='{" + lg_TransactionID.ToString() + "}' AND TEBill<>0 "
        Else
            ls_SQLStmt = ls_SQLStmt + "WHERE TransactionID ={guid {" + lg_TransactionID.ToString() + "}} AND TEBill<>0 "
        End If
        ls_SQLStmt = ls_SQLStmt + " ORDER BY CreatedOn;"

        Dim lcmd_select_time As OleDbCommand = New OleDbCommand(ls_SQLStmt, fcn_Connection)
        Dim ldapt_TE As OleDbDataAdapter = New OleDbDataAdapter(lcmd_select_time)
        Dim lcmdb_TE As OleDbCommandBuilder = New OleDbCommandBuilder(ldapt_TE)

        ldapt_TE.Fill(ldt_TE)

        If Not ldt_TE Is Nothing Then
            Dim li_Last As Integer = ldt_TE.Rows.Count - 1
            For li_index As Integer = 0 To li_Last
                ldt_TE.Rows(li_index).BeginEdit()
                ' LineNumber runs 1, 2, 3 in CreatedOn order; Update saves through the
                ' builder-generated update command.
                ldt_TE.Rows(li_index)("LineNumber") = li_index + 1
                ldt_TE.Rows(li_index)("WUD") = CDbl(ls_Percentage) * CDbl(ldt_TE.Rows(li_index)("WUD"))
                ldt_TE.Rows(li_index).EndEdit()
            Next

        End If
        ldapt_TE.Update(ldt_TE)

        ldapt_TE.Dispose()
        lcmd_select_time.Dispose()
        ldt_TE.Dispose()

        Exit Sub


ErrHandle:
        lcmd_TimeEntrySQL.Dispose()
        Resume 999
999:
    End Sub

    ''' <summary>
    ''' Attaches the project's unbilled expenses (ELBilled 'N', empty or NULL) that are posted
    ''' (ELPosted -1 or 1) and have no BRID to the transaction as 'P'. It then renumbers every
    ''' expense on that transaction 1, 2, 3 in CreatedOn order. Errors are caught and dropped.
    ''' </summary>
    Private Sub fp_ExpProcessedForB(ls_ProjectID As String, lg_TransactionID As Guid)

        Dim lcmd_Exp As New OleDbCommand
        Try
            Dim ls_SQLStmt As String

            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                ls_SQLStmt = "UPDATE ExpenseLog SET ELBilled = 'P', TransactionID ='{" + lg_TransactionID.ToString() + "}'"
            Else
                ls_SQLStmt = "UPDATE ExpenseLog SET ELBilled = 'P', TransactionID ={guid {" + lg_TransactionID.ToString() + "}}"
            End If

            ls_SQLStmt = ls_SQLStmt + " WHERE ((ELBilled='N' OR ELBilled='' OR ELBilled IS NULL) AND (ProjectID = ?) And "
            ls_SQLStmt = ls_SQLStmt + "BRID IS NULL And ((ELPosted) =-1  or (ELPosted) = 1));"

            fp_ExecuteScalarParams(fcn_Connection, ls_SQLStmt, ls_ProjectID)

            Dim ldt_Expense As DataTable = New DataTable

            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                ls_SQLStmt = "SELECT * FROM ExpenseLog WHERE TransactionID ='{" + lg_TransactionID.ToString() + "}'"
            Else
                ls_SQLStmt = "SELECT * FROM ExpenseLog WHERE TransactionID ={guid {" + lg_TransactionID.ToString() + "}}"
            End If
            ls_SQLStmt = ls_SQLStmt + " ORDER BY CreatedOn;"

            Dim lcmd_select_Exp As OleDbCommand = New OleDbCommand(ls_SQLStmt, fcn_Connection)
            Dim ldapt_Exp As OleDbDataAdapter = New OleDbDataAdapter(lcmd_select_Exp)
            Dim lcmdb_builder As OleDbCommandBuilder = New OleDbCommandBuilder(ldapt_Exp)

            ldapt_Exp.Fill(ldt_Expense)

            If Not ldt_Expense Is Nothing Then
                Dim li_Last As Integer = ldt_Expense.Rows.Count - 1
                For li_index As Integer = 0 To li_Last
                    ldt_Expense.Rows(li_index)("LineNumber") = li_index + 1
                Next
            End If
            ldapt_Exp.Update(ldt_Expense)

            ldapt_Exp.Dispose()
            lcmd_select_Exp.Dispose()
            ldt_Expense.Dispose()
        Catch ex As Exception
        Finally
            lcmd_Exp.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Starts from the RETAINER_INV_NUMBER setting, or from the custom parts when the option is
    ''' "2", and uses 1001 when the number is blank. It then increments until RetainerHistory has no
    ''' entry with that number once the separators are removed. Example: a stored 1005 that is
    ''' already used leads to 1006, which is returned between Chr(254)-separated prefix and suffix
    ''' and saved as the last used number. Custom numbers are not saved.
    ''' </summary>
    Private Function fp_GetRetainerInvoiceNumber(pTransactionOption As String, pCustomInvoiceNumber As String) As String
        Dim ls_cn As String = gf_GetSettings(fcn_Connection, "RETAINER_INV_NUMBER", "", False, "")
        Dim ls_cnp As String = gf_GetSettings(fcn_Connection, "RETAINER_INV_NUMBER_PREFIX", "", False, "")
        Dim ls_cns As String = gf_GetSettings(fcn_Connection, "RETAINER_INV_NUMBER_SUFIX", "", False, "")

        If pTransactionOption = "2" Then
            Dim ls_TmpArray() As String = pCustomInvoiceNumber.Split(Chr(254))
            ls_cnp = ls_TmpArray(0)
            ls_cn = ls_TmpArray(1)
            ls_cns = ls_TmpArray(2)
        End If

        If ls_cn.Trim() = "" Then
            ls_cn = "1001"
        End If

        Dim ls_NewNumber As String = ls_cnp + Chr(254) + ls_cn + Chr(254) + ls_cns
        Dim ls_SQL As String
        Dim lo_NewNumberExists

        Do
            ls_SQL = "SELECT COUNT(*) FROM RetainerHistory WHERE TransactionInvNum=?;"
            lo_NewNumberExists = fp_ExecuteScalarParams(fcn_Connection, ls_SQL, ls_NewNumber.Replace(Chr(254).ToString(), ""))

            ' COUNT(*) yields "0" for a free number, and "" is also treated as free; CInt needs a
            ' numeric number part.
            If lo_NewNumberExists.ToString() <> "" AndAlso lo_NewNumberExists.ToString() <> "0" Then
                ls_cn = CInt(ls_cn) + 1
                ls_NewNumber = ls_cnp + Chr(254) + ls_cn + Chr(254) + ls_cns
            Else
                Exit Do
            End If
        Loop

        If pTransactionOption <> "2" Then
            '=== This field must be the last used number
            gf_WriteSettings(fcn_Connection, "RETAINER_INV_NUMBER", ls_cn, False, "")
        End If

        Return ls_NewNumber.ToString()
    End Function

    'Save invoce in retainer history
    '===== 2023-09-01 - For InvoiceDate and LastUpdated, please use formatted ConvertDateToISOFormat() for SQL server
    Private Function fp_SaveToRetainerHistory(lsInvNum As String, TransactionInvNum As String, ldInvoiceDate As Date, Optional ByVal UseMemoOnInvoice As Boolean = False, Optional ByVal InvocieMemo As String = "") As Decimal
        ' Reads the unpaid RetainerHistory entry for the source number. If one exists, inserts a
        ' new entry with fresh dates and ID that copies the first match's bill amount, project and
        ' client, using either the cleaned memo passed in or the source memo. Returns that amount,
        ' or 0 when nothing matched.
        Dim ls_SQL As String
        Dim ldt_RecurringInvoice As DataTable

        ls_SQL = "SELECT * FROM RetainerHistory WHERE TransactionInvNum = ? AND PayID IS NULL;"
        ldt_RecurringInvoice = fp_GetDataTableParams(fcn_Connection, ls_SQL, lsInvNum)

        If ldt_RecurringInvoice.Rows.Count > 0 Then
            ls_SQL = "INSERT INTO RetainerHistory (ProjectID, TransactionDate, InvoiceDate, LastUpdated, TransactionID, TransactionInvBillAmt,"
            ls_SQL = ls_SQL + "TransactionInvNum, ClientID, TransactionMemo) VALUES(?,"
            ' Jet gets # dates from MakeUSDATE and a decimal LastUpdated; other providers get ISO
            ' strings. The bill amount is written into the SQL text, and project, number, client
            ' and memo fill the four ? in that order.
            If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                ls_SQL = ls_SQL + "#" & MakeUSDATE(Now(), False) & "#,"
                ls_SQL = ls_SQL + "#" & MakeUSDATE(ldInvoiceDate, False) & "#,"
                ls_SQL = ls_SQL + gf_GetDecimalDate(Now) & ","
                ls_SQL = ls_SQL & "{guid {" & Guid.NewGuid.ToString() & "}},"
            Else
                ls_SQL = ls_SQL + "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                ls_SQL = ls_SQL + "'" & gf_ConvertDateToISOFormat(ldInvoiceDate) & "',"
                ls_SQL = ls_SQL + "'" & gf_ConvertDateToISOFormat(Now()) & "',"
                ls_SQL = ls_SQL & "'{" & Guid.NewGuid.ToString() & "}',"
            End If
            ls_SQL = ls_SQL + "" & ldt_RecurringInvoice.Rows(0)("TransactionInvBillAmt") & ","
            ls_SQL = ls_SQL + "?,"
            ls_SQL = ls_SQL + "?,?);"

            Dim ls_Memo As String
            If UseMemoOnInvoice Then
                ls_Memo = gf_CleanString(InvocieMemo)
            Else
                ls_Memo = ldt_RecurringInvoice.Rows(0)("TransactionMemo") & ""
            End If

            fp_ExecuteScalarParams(fcn_Connection, ls_SQL, ldt_RecurringInvoice.Rows(0)("ProjectID") & "", TransactionInvNum, ldt_RecurringInvoice.Rows(0)("ClientID") & "", ls_Memo)

            WriteToEventLogFile(Session.Item("gs_UserID").ToString(), "Memorized Invoices", "Bill", TransactionInvNum + ": Retainer")
            Return ldt_RecurringInvoice.Rows(0)("TransactionInvBillAmt")
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Adds one parameter per value, in order. OleDb binds "?" by position, so the value order must
    ''' match the placeholder order in the SQL; Nothing is sent as DBNull.
    ''' </summary>
    Private Function fp_CreateCommand(ByVal pConnection As OleDbConnection, ByVal pSQL As String, ByVal pValues() As Object) As OleDbCommand
        Dim lcmd As New OleDbCommand(pSQL, pConnection)
        For Each lo_Value As Object In pValues
            lcmd.Parameters.AddWithValue("?", If(lo_Value, DBNull.Value))
        Next
        Return lcmd
    End Function

    ''' <summary>
    ''' Fill opens and closes a closed connection itself, so callers need not manage it; a query
    ''' with no rows gives an empty table rather than Nothing.
    ''' </summary>
    Private Function fp_GetDataTableParams(ByVal pConnection As OleDbConnection, ByVal pSQL As String, ByVal ParamArray pValues() As Object) As DataTable
        Dim ldt_Result As New DataTable()
        Using lcmd As OleDbCommand = fp_CreateCommand(pConnection, pSQL, pValues)
            Using lda As New OleDbDataAdapter(lcmd)
                lda.Fill(ldt_Result)
            End Using
        End Using
        Return ldt_Result
    End Function

    ''' <summary>
    ''' Opens the connection only when it is closed and closes only what it opened. A Nothing or
    ''' DBNull result becomes "", which callers read as "no row".
    ''' </summary>
    Private Function fp_ExecuteScalarParams(ByVal pConnection As OleDbConnection, ByVal pSQL As String, ByVal ParamArray pValues() As Object) As String
        Using lcmd As OleDbCommand = fp_CreateCommand(pConnection, pSQL, pValues)
            Dim lb_Opened As Boolean = False
            If pConnection.State = ConnectionState.Closed Then
                pConnection.Open()
                lb_Opened = True
            End If
            Try
                Dim lo_Result As Object = lcmd.ExecuteScalar()
                If lo_Result Is Nothing OrElse IsDBNull(lo_Result) Then
                    Return ""
                End If
                Return lo_Result.ToString()
            Finally
                If lb_Opened Then
                    pConnection.Close()
                End If
            End Try
        End Using
    End Function

#End Region
    ''' <summary>
    ''' Scans each run of adjacent rows that share a RecurringID in cell 0, looking for a checked
    ''' occurrence dated after an unchecked one. If it finds one, it shows the confirmation panel
    ''' and disables the toolbar and grid; otherwise it processes at once. Example: an unchecked row
    ''' a week older than a checked row of the same schedule triggers the warning, while the reverse
    ''' does not.
    ''' </summary>
    Private Sub fp_StartInvoiceProcessing()
        Try
            If gridMI.Items.Count > 0 Then

                Dim li_HasChecked As Integer = 0
                Dim checkedScheduledDate As Date = Date.Now.Date()
                Dim inscheduledDate As Date = Date.Now.Date()
                Dim c As Integer

                For i As Integer = 0 To gridMI.Items.Count - 1
                    li_HasChecked = 0
                    checkedScheduledDate = Date.Now.Date()
                    inscheduledDate = Date.Now.Date()

                    ' A schedule with a single row is skipped; a group scan starts only when the
                    ' next row has the same RecurringID.
                    If i + 1 < gridMI.Items.Count Then
                        If gridMI.Items(i).Cells(0).Text = gridMI.Items(i + 1).Cells(0).Text Then
                            For c = i To gridMI.Items.Count - 1
                                If Not DirectCast(gridMI.Items(c).FindControl("chkB"), CheckBox).Checked Then
                                    ' inscheduledDate keeps the most recent unchecked date in the
                                    ' group. It starts at today, so a checked row with no older
                                    ' unchecked row before it never triggers the warning.
                                    inscheduledDate = CDate(gridMI.Items(c).Cells(7).Text)
                                Else
                                    If DirectCast(gridMI.Items(c).FindControl("chkB"), CheckBox).Checked Then
                                        checkedScheduledDate = CDate(gridMI.Items(c).Cells(7).Text)

                                        If inscheduledDate < checkedScheduledDate Then
                                            li_HasChecked = -1
                                            Exit For
                                        End If
                                    End If
                                End If

                                ' Stops the scan at the last row of the current group.
                                If c + 1 < gridMI.Items.Count AndAlso gridMI.Items(c).Cells(0).Text <> gridMI.Items(c + 1).Cells(0).Text Then
                                    Exit For
                                End If
                            Next 'end for
                            ' Setting i to c lets the outer Next continue with the row after the
                            ' scanned group.
                            i = c
                            If li_HasChecked = -1 Then Exit For
                        End If
                    End If
                Next 'end for i As Integer = 0 To gridMI.Items.Count - 1

                Dim ls_message As String = "You have skipped one or more invoices with schedule date "
                ls_message += "older than the date of the selected invoice. The older ones "
                ls_message += "will be removed from future reminder notifications. "
                ls_message += "Would you like to continue?"

                ' With any skipped older occurrence the user must confirm first; otherwise the
                ' checked rows are processed immediately.
                If Not li_HasChecked = 0 Then
                    lblConfirm.Text = ls_message
                    PnlConfirmPanel.Visible = True
                    pnlTB.Enabled = False
                    gridMI.Enabled = False
                Else
                    fp_ProcessInvoices()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
