Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web.UI.WebControls
Imports System.Web

''' <summary>
''' Code-behind for the home dashboard. On the first request, Page_Load writes per-user permission
''' flags into Session, builds the quick summary table, the reminder and message lists, and fills
''' TN1 with items awaiting approval. Later postbacks do one of two things: re-render the summary
''' for another employee, or turn a TN1 selection into Session filter values plus a client-side jump
''' to another page of wbFrmMain.aspx. Every query is built as SQL text, and its date syntax
''' switches on Session("gs_DataProvider").
''' </summary>
Public Class Home
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The session guard runs on every request. All dashboard content is built only on the first,
    ''' non-postback request. Postbacks are handled by the dropdown and TN1 event handlers below,
    ''' which rely on what this first pass left on the page.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Session("ID") must equal the current session identifier. If it does not, the expiry
        ' message is written and Response.End stops page processing, so none of the dashboard
        ' queries run for that request.
        If (Session("ID") <> Session.SessionID) Then
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Not IsPostBack Then

            ' These two calls must come before the permission checks further down. They write
            ' giReminder_AllowRead, AllowReminders_EmpVen and giMS_AllowRead into Session, and
            ' those checks read exactly those keys.
            fp_getUserReminderSecurity()
            fp_getUserMessageSecurity()

            ' Called here with True. fp_CheckMemorizedInvoices calls the same routine with False
            ' after it opens its popup.
            gp_MessageAlert(6, Page, True)

            ' This is the default for every user. fp_GetIRSecurity may replace it, but only when
            ' security is on and the user is not SUPERVISOR. The user ID is upper-cased before
            ' that comparison, so any casing of that name counts as SUPERVISOR.
            Session("giIR_SkipEmployeeControl") = True

            If HttpContext.Current.Session("gb_SecurityOn") = True And HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                fp_GetIRSecurity(Session("gs_UserID").ToString)
            End If

            ' Runs on every first load. The dropdown handler calls it again on postback, so it has
            ' to work both with and without IsPostBack.
            fp_GetQuickSummary()

            ' All three flags must be True to see reminders. Any single False replaces the whole
            ' reminder panel with a permission notice, and the reminder queries never run.
            If Session("MainSecurity_Reminder") = False Or Session("giReminder_AllowRead") = False Or Session("AllowReminders_EmpVen") = False Then
                lblReminderContent.Text = "<br><br><center><b>You do not have permission to view reminders</b></center>"
            Else
                ' Today is the current date at midnight. The date comparisons inside
                ' fp_getReminder therefore include items dated today itself.
                fp_getReminder(Today)
            End If

            ' Messages need both the module flag and the read flag set by
            ' fp_getUserMessageSecurity. Otherwise a notice is shown and no message query is
            ' issued.
            If Session("MainSecurity_Message") = False Or Session("giMS_AllowRead") = False Then
                lblMessagesContent.Text = "<br><br><center><b>You do not have permission to view messages</b></center>"
            Else
                fp_getMessage()
            End If

            ' TN1 is cleared and rebuilt from the database on each first load, so it reflects
            ' approval states at the time the page is opened.
            fp_FillTreeNode()

            ' The memorized-invoice check runs once per session. Storing Session("ID") under this
            ' key makes the key non-Nothing, so a later first load of Home in the same session
            ' skips the check and its popup.
            If Session("HomePageLoadedIstTime") Is Nothing Then
                fp_CheckMemorizedInvoices()
                Session("HomePageLoadedIstTime") = Session("ID")
            End If

        End If
    End Sub

    ''' <summary>
    ''' The dropdown only takes part in the manager view. Because fp_GetQuickSummary does not rebind
    ''' the list on postback, SelectedValue still holds the user's choice and the summary is
    ''' recalculated for that employee.
    ''' </summary>
    Protected Sub ddEmployeeID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddEmployeeID.SelectedIndexChanged
        fp_GetQuickSummary()
    End Sub

    ''' <summary>
    ''' Section roots carry bare tags (TE, EL, IR, RTE, REL, PO), and clicking one does nothing.
    ''' Employee or submitter nodes carry "EmployeeID,TAG", or "SubmittedBy,PONumber,PO" for
    ''' purchase orders. Leaves carry "ProjectID,EmployeeID,minDate,maxDate,TAG", with a sixth
    ''' InvNum field for invoices. A PO leaf carries the literal "PONumber".
    ''' </summary>
    Protected Sub TN1_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TN1.SelectedNodeChanged
        If TN1.SelectedNode.Value = "TE" Or TN1.SelectedNode.Value = "EL" Or TN1.SelectedNode.Value = "IR" Or TN1.SelectedNode.Value = "RTE" Or TN1.SelectedNode.Value = "REL" Or TN1.SelectedNode.Value = "PO" Then
        Else
            Dim dt As String = ""
            Dim df As String = ""
            Dim bStatus As Boolean = False
            Dim InvNo As String = ""
            Dim UID As String
            Dim strArray1() As String
            Dim strArray2() As String
            Dim PID As String
            Dim bSbmt As Boolean

            ' A node with children is an employee or submitter node. bSbmt marks that the whole
            ' group was chosen rather than one project or invoice, and this decides which filter
            ' keys are written below.
            If TN1.SelectedNode.ChildNodes.Count > 0 Then
                bSbmt = True
                ' A purchase-order submitter node leads nowhere. Only its individual PO leaves
                ' navigate.
                If TN1.SelectedNode.Parent.Value = "PO" Then
                    Exit Sub
                ElseIf TN1.SelectedNode.Parent.Value = "EL" Or TN1.SelectedNode.Parent.Value = "REL" Then
                    bStatus = True
                Else
                    bStatus = False
                End If
                ' The first field of the group node's own value is the employee ID for time,
                ' expense and invoice groups.
                strArray2 = TN1.SelectedNode.Value.Split(","c)
                UID = strArray2(0)

                ' For invoice groups, field 5 of each child is its invoice number, and the numbers
                ' are gathered as a quoted list. For example, children numbered 101, <X> and 103
                ' give "'101','103',". Numbers beginning with "<" are skipped in this first pass.
                If TN1.SelectedNode.Parent.Value = "IR" Then
                    For i As Integer = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                        strArray1 = Split(TN1.SelectedNode.ChildNodes(i).Value, ",")
                        'Don't set intermediate Transaction to Edit Invoice 
                        If strArray1(5).StartsWith("<") Then
                            Continue For
                        End If
                        InvNo = InvNo & "'" & strArray1(5) & "',"
                    Next
                    ' Reached when every child's number began with "<". The second pass then takes
                    ' them all. Since the node has at least one child, the list cannot be empty
                    ' afterwards.
                    If InvNo = "" Then
                        For i As Integer = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                            strArray1 = Split(TN1.SelectedNode.ChildNodes(i).Value, ",")

                            InvNo = InvNo & "'" & strArray1(5) & "',"
                        Next
                    End If
                    ' Removes the trailing comma, so "'101','103'," becomes "'101','103'".
                    InvNo = InvNo.Substring(0, Len(InvNo) - 1)
                Else
                    InvNo = ""
                    ' Besides its date work, this loop leaves strArray1 holding the last child's
                    ' fields. The routing below reads field 4 of it to choose between the Rejected
                    ' and Submitted filters. That tag is the same on every leaf of one section.
                    For i As Integer = 0 To TN1.SelectedNode.ChildNodes.Count - 1
                        strArray1 = Split(TN1.SelectedNode.ChildNodes(i).Value, ",")
                        PID = strArray1(2)
                        If dt <> "" Then
                            If Date.Compare(CDate(PID), CDate(dt)) < 0 Then
                                dt = PID
                            End If
                        Else
                            dt = PID
                        End If

                        PID = strArray1(3)
                        If df <> "" Then
                            If Date.Compare(CDate(PID), CDate(df)) > 0 Then
                                df = PID
                            End If
                        Else
                            df = PID
                        End If
                    Next
                End If
            Else
                bSbmt = False
                ' PO leaves all carry the marker value "PONumber". The purchase-order number is
                ' taken from field 1 of the parent submitter node, stored for the PurchaseOrder
                ' page, and the parent window is navigated there before leaving.
                If TN1.SelectedNode.Value = "PONumber" Then
                    strArray2 = TN1.SelectedNode.Parent.Value.Split(","c)
                    Session("NewPOCloneID") = strArray2(1)
                    ClientScript.RegisterClientScriptBlock(GetType(Object), "PO", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=PurchaseOrder';</script>")
                    Exit Sub
                End If
                ' The leaf value is split into its fields. For example, "P7,E01,d1,d2,TE" gives
                ' PID "P7" and tag "TE", and the parent "E01,TE" supplies UID "E01". The two date
                ' fields go into dt and df.
                strArray1 = Split(TN1.SelectedNode.Value, ",")
                PID = strArray1(0)
                dt = strArray1(2)
                df = strArray1(3)
                strArray2 = TN1.SelectedNode.Parent.Value.Split(","c)
                UID = strArray2(0)

                ' Field 4 is the section tag written by fp_FillTreeNode. Either expense tag routes
                ' the click to the expense log.
                If strArray1(4) = "EL" Or strArray1(4) = "REL" Then
                    bStatus = True
                Else
                    bStatus = False
                End If

                ' Only invoice leaves have a field 5. It is wrapped in quotes to match the list
                ' format built for invoice groups.
                If strArray1(4) = "IR" Then
                    InvNo = "'" & strArray1(5) & "'"
                Else
                    InvNo = ""
                End If

            End If

            ' A non-empty invoice list always goes to the InvoiceReview page. Time and expense
            ' clicks fall to the Else branch.
            If InvNo <> "" Then

                ' For a whole submitter group, the review is filtered by employee and the
                ' invoice-number filter is cleared.
                If bSbmt Then
                    Session("ShowSubmitted") = True
                    Session("ShowSubmittedEmpID") = UID
                    Session("ShowSubmittedInvNum") = ""
                Else
                    Session("ShowSubmitted") = True
                    Session("ShowSubmittedEmpID") = ""
                    InvNo = InvNo.Replace("'", "")
                    Session("ShowSubmittedInvNum") = InvNo
                End If

                ' The test only matters for a single leaf. A group's list starts with a quote, so
                ' it never matches here. An invoice number that itself begins with "<" sets
                ' ShowDraftOnly.
                If InvNo.StartsWith("<") Then
                    Session("ShowDraftOnly") = True
                Else
                    Session("ShowDraftOnly") = False
                End If

                ' The script is emitted into this response and runs in the browser, navigating the
                ' parent window. Because the Session keys above are written first, they are
                ' already stored when that next request arrives.
                ClientScript.RegisterClientScriptBlock(GetType(Object), "IR", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=InvoiceReview';</script>")
            Else
                ' bStatus False means a time click, which opens the sheetview page. bSbmt then
                ' picks between an employee-wide filter and a project-plus-employee filter.
                If bStatus = False Then
                    If bSbmt Then
                        Session("ShowSubmitted") = True
                        Session("ShowSubmittedEmpID") = UID
                        Session("ShowSubmittedProjectID") = ""
                        ' The RTE tag comes from the Rejected Time section. It switches the time
                        ' sheet to its rejected filter; every other time tag selects the submitted
                        ' filter.
                        If strArray1(4) = "RTE" Then
                            Session("SelectSubmittedFilter") = "Rejected"
                        Else
                            Session("SelectSubmittedFilter") = "Submitted"
                        End If

                        ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=sheetview';</script>")
                    Else
                        ' A single time leaf filters to its project (PID) and to its employee
                        ' through ShowOnlyEmployee, and clears the employee-wide filter.
                        Session("ShowSubmitted") = True
                        Session("ShowSubmittedEmpID") = ""
                        Session("ShowSubmittedProjectID") = PID
                        Session("ShowOnlyEmployee") = UID
                        If strArray1(4) = "RTE" Then
                            Session("SelectSubmittedFilter") = "Rejected"
                        Else
                            Session("SelectSubmittedFilter") = "Submitted"
                        End If
                        ClientScript.RegisterClientScriptBlock(GetType(Object), "TC", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=sheetview';</script>")
                    End If
                Else
                    ' The expense path mirrors the time path. REL selects the rejected filter, and
                    ' the target page is expenselog.
                    If bSbmt Then
                        Session("ShowSubmitted") = True
                        Session("ShowSubmittedEmpID") = UID
                        Session("ShowSubmittedProjectID") = ""
                        If strArray1(4) = "REL" Then
                            Session("SelectSubmittedFilter") = "Rejected"
                        Else
                            Session("SelectSubmittedFilter") = "Submitted"
                        End If

                        ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=expenselog';</script>")
                    Else
                        ' A single expense leaf narrows to its project and employee, in the same
                        ' way as a time leaf.
                        Session("ShowSubmitted") = True
                        Session("ShowSubmittedEmpID") = ""
                        Session("ShowSubmittedProjectID") = PID
                        Session("ShowOnlyEmployee") = UID
                        If strArray1(4) = "REL" Then
                            Session("SelectSubmittedFilter") = "Rejected"
                        Else
                            Session("SelectSubmittedFilter") = "Submitted"
                        End If
                        ClientScript.RegisterClientScriptBlock(GetType(Object), "EL", "<script language=Javascript>parent.location.href='wbFrmMain.aspx?pageName=expenselog';</script>")
                    End If


                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Chooses between two layouts. Users who manage nobody, and are not SUPERVISOR, see their own
    ''' totals split by billable flags. Managers and SUPERVISOR get an employee dropdown, and totals
    ''' split by billed status for the selected employee. Each table cell is a separate query made
    ''' by ff_GetQuickSummaryData.
    ''' </summary>
    Private Sub fp_GetQuickSummary()
        Try
            Dim strSummary As String = ""
            Dim iResultTemp As Integer
            ' The number of employees whose EmpManager is the current user decides which layout is
            ' used.
            iResultTemp = gf_ExecuteQueryScalar("select Count(*) from Employee where EmpManager='" & Session("gs_UserID") & "'", Session("cnGlobal"))
            Dim dtNow As Date = Now()
            ' Personal layout. Each of the four rows makes four calls: billable and non-billable
            ' hours, then billable and non-billable expense, all for Session("gs_UserID").
            If iResultTemp = 0 And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                Dim sd As Date
                Dim ed As Date

                strSummary = "<table width='450' align='center' class='quickSummaryTable'><tr >"
                strSummary &= "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;><b>Time Summary</b></td>"
                strSummary &= "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;><b>Expense Summary</b></td></tr>"
                strSummary &= "<tr style='font-size:small'>"
                strSummary &= "<td>Time</td><td title='Billable Hours'>Billable</td>"
                strSummary &= "<td title='Nonbillable Hours'>Nonbillable(H)</td>"
                strSummary &= "<td>Time</td><td title='Billable Expense'>Billable</td>"
                strSummary &= "<td title='Nonbillable Expense Amount'>Non-Billable</td></tr>"
                ' "Today" runs from midnight to 23:59:59 of the current date. The filters compare
                ' TEBill and ELBillable with -1 and 0.
                strSummary &= "<tr><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr>"
                ' The week start is now, minus Weekday(now), plus the number of the configured
                ' first weekday. The setting defaults to the culture's DayNames(0). For example,
                ' Weekday 4 with a begin-day number of 2 moves two days back.
                sd = DateAdd("d", 0 - Weekday(dtNow) + gf_ConvertWeekDayToNumber(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")), dtNow)
                ' The week ends six days after its start, giving a seven-day window.
                ed = sd.AddDays(6)

                strSummary &= "<tr><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr>"

                ' "Bi-Weekly" starts seven days before the current week's start and ends at the
                ' same end date, covering the previous week plus this one.
                strSummary &= "<tr><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr>"

                dtNow = Today
                ' DatePart("D") is the day of the month. Subtracting it and adding one lands on
                ' the 1st; for example, day 17 moves back 16 days.
                sd = DateAdd("D", -1 * DatePart("D", dtNow, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1, dtNow)
                ' One month after the 1st, minus one second, is the last day of the month at
                ' 23:59:59.
                ed = sd.AddMonths(1).AddSeconds(-1)
                strSummary &= "<tr><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " TEBill=-1", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " TEBill=0", "TimeSummary") & "</td><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " ELBillable=-1", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, Session("gs_UserID"), " ELBillable=0", "ExpenseSummary") & "</td></tr></table>"

            Else
                Dim strSQL As String = String.Empty
                Dim dtRS As DataTable = Nothing
                Dim drTemp As DataRow = Nothing

                ' Manager layout. The dropdown and its label are made visible on every call,
                ' including postbacks.
                ddEmployeeID.Visible = True
                Label4.Visible = True
                ' The list is bound only on the first load. Rebinding on postback would reset the
                ' selection that ddEmployeeID_SelectedIndexChanged depends on.
                If Page.IsPostBack = False Then
                    strSQL = "select EmployeeID from Employee where EmpManager='" & Session("gs_UserID") & "'"
                    ' SUPERVISOR sees every employee in ID order instead of only direct reports.
                    If Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                        strSQL = "select EmployeeID from Employee order by EmployeeID"
                    End If
                    ddEmployeeID.DataValueField = "EmployeeID"
                    ddEmployeeID.DataTextField = "EmployeeID"

                    dtRS = gf_GetDataTable(Session("CnGlobal"), strSQL, 1, 10, Session("MaximumRecords"), True)
                    If Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ' A non-supervisor manager's own ID is inserted as the first row. With no
                        ' explicit selection the first item is selected, so the first load shows
                        ' the manager's own figures.
                        drTemp = dtRS.NewRow()
                        drTemp(0) = Session("gs_UserID")
                        dtRS.Rows.InsertAt(drTemp, 0)
                    End If

                    ddEmployeeID.DataSource = dtRS
                    ddEmployeeID.DataBind()
                End If

                strSummary = "<table width='450' align='center' class='quickSummaryTable'><tr >"
                strSummary &= "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;'><u>Time Summary</u></td>"
                strSummary &= "<td colspan='3' width='225' align='left' style='color:#006699; font-family:'Trebuchet MS',Arial,Helvetica,sans-serif !important; font-size:small;><u>Expense Summary</u></td></tr>"
                strSummary &= "<tr style='font-size:small; text-align:center; '><td></td>"
                strSummary &= "<td title='Billed Hours'><u>Billed</u></td><td title='Unbilled Hours'><u>Unbilled</u></td>"
                strSummary &= "<td></td><td title='Billed Expense'><u>Billed</u></td><td title='Unbilled Expense'><u>Unbilled</u></td></tr>"
                ' The manager rows filter TEBillStatus and ELBilled on 'P' and 'N', shown under
                ' the Billed and Unbilled headings. The employee is ddEmployeeID.SelectedValue,
                ' not the logged-in user.
                strSummary &= "<tr><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td><td>Today</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(dtNow.Date, dtNow.Date.AddHours(23).AddMinutes(59).AddSeconds(59), ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

                ' This uses the same week and bi-weekly arithmetic as the personal layout, and the
                ' same month arithmetic below.
                Dim sd As Date = DateAdd("d", 0 - Weekday(dtNow) + gf_ConvertWeekDayToNumber(gf_GetSettings(HttpContext.Current.Session("cnGlobal"), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, "")), dtNow)
                Dim ed As Date = sd.AddDays(6)
                strSummary &= "<tr><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td><td >Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

                strSummary &= "<tr><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td><td>Bi-Weekly</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd.AddDays(-7), ed, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr>"

                dtNow = Today
                sd = DateAdd("D", -1 * DatePart("D", dtNow, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1, dtNow)
                ed = sd.AddMonths(1).AddSeconds(-1)
                strSummary &= "<tr><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " TEBillStatus='P'", "TimeSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " TEBillStatus='N'", "TimeSummary") & "</td><td>Month</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " ELBilled='P'", "ExpenseSummary") & "</td><td align='center'>" & ff_GetQuickSummaryData(sd, ed, ddEmployeeID.SelectedValue, " ELBilled='N'", "ExpenseSummary") & "</td></tr></table>"


            End If
            ' The label is written once, at the end. If any step throws, the handler runs and the
            ' label keeps its previous text.
            Me.QuickSummaryContent.Text = strSummary
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Returns one formatted total. It builds a SUM query over TimeEntry hours or ExpenseLog units
    ''' times cost for one employee and a date range, appends the caller's extra condition, and
    ''' formats the scalar result as a number or as currency.
    ''' </summary>
    Private Function ff_GetQuickSummaryData(pDateFrom As Date, pDateTo As Date, pEmpID As String, pWhereClause As String, pSummaryType As String) As String
        Try
            Dim strSQL As String = ""
            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Single quotes in the employee ID are doubled, so an ID containing a quote
                    ' stays inside its SQL string literal.
                    strSQL = "SELECT SUM(aHours) FROM TimeEntry where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "
                    ' Jet wraps date literals in #. Other providers receive the same US-format
                    ' date text in single quotes.
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        strSQL = strSQL & "AND TEDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        strSQL = strSQL & "AND TEDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If
                Case "EXPENSESUMMARY"
                    strSQL = "SELECT SUM (ELUnits * ELCost) as ELCost FROM ExpenseLog where EmployeeID='" & Replace(pEmpID, "'", "''") & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        strSQL = strSQL & "AND ELDate BETWEEN #" & MakeUSDATE(pDateFrom, False) & "# AND #" & MakeUSDATE(pDateTo, False) & "#"
                    Else
                        strSQL = strSQL & "AND ELDate BETWEEN '" & MakeUSDATE(pDateFrom, False) & "' AND '" & MakeUSDATE(pDateTo, False) & "'"
                    End If
            End Select

            ' pWhereClause is appended as given. Callers include a leading space, so " TEBill=-1"
            ' yields "... AND  TEBill=-1;".
            strSQL = strSQL & " AND " & pWhereClause & ";"
            Dim strResult As String = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))
            ' SUM over no rows yields an empty scalar, which is replaced by zero in the session
            ' decimal format (for example "0.0") so the format functions receive a number.
            If strResult = "" Then strResult = "0" & gs_decChar & "0"

            Select Case pSummaryType.ToUpper
                Case "TIMESUMMARY"
                    ' Hours are shown with two decimals and expenses as currency with two
                    ' decimals. On an exception the function returns Nothing, which concatenates
                    ' as an empty table cell.
                    ff_GetQuickSummaryData = FormatNumber(strResult, 2)
                Case "EXPENSESUMMARY"
                    ff_GetQuickSummaryData = FormatCurrency(strResult, 2)
            End Select
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Function
    ''' <summary>
    ''' Builds the reminder list from five sources in turn: the user's own reminder, the next
    ''' important date, projects due on pDateFrom, outstanding billing schedule lines, and unprinted
    ''' invoices. iReminderCount counts how many lines were appended.
    ''' </summary>
    Private Sub fp_getReminder(ByVal pDateFrom As Date)
        Dim strSQL As String = ""
        Dim Reader As OleDbDataReader = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim iCount As Integer = 0
        Dim strTemp As String = ""
        Dim iReminderCount As Integer = 0
        Try

            ' Matches the user's row when reminders are switched on and the reminder date is not
            ' before pDateFrom. Only the first row read is shown.
            strSQL = "SELECT EmpReminderDate,  EmpReminderMessage, IsSub FROM Employee WHERE EmployeeID ='" & Session("gs_UserID") & "' AND( EmpReminderDate "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strSQL = strSQL & ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
            Else
                strSQL = strSQL & ">= '" & MakeUSDATE(pDateFrom, False) & "') "
            End If

            strSQL = strSQL & " AND (EmpReminderOnOff <> 0);"
            Cmd = New OleDbCommand(strSQL, HttpContext.Current.Session("cnGlobal"))
            Reader = Cmd.ExecuteReader()

            lblReminderContent.Text = "<br><ul class='reminderSummary'>"

            If Reader.HasRows Then
                Reader.Read()
                ' When IsSub is 0 the employee custom label is used; otherwise the vendor label is
                ' used.
                lblReminderContent.Text += "<li>" & IIf(Reader("IsSub") = 0, Session("gs_Employee_CusLabels_0"), Session("VNDRCustonLabel")) & " Reminder dated " & Reader("EmpReminderDate") & " : " & Reader("EmpReminderMessage") & "</li>"
                iReminderCount = iReminderCount + 1
            End If

            ' Reads a single scalar. An empty result means no upcoming important date with the
            ' load-reminder switch on, and no line is added.
            strSQL = "SELECT EmpNextImpDate, IsSub FROM Employee WHERE EmployeeID ='" & Session("gs_UserID") & "' AND( EmpNextImpDate "
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strSQL = strSQL & ">=#" & MakeUSDATE(pDateFrom, False) & "#) "
            Else
                strSQL = strSQL & ">= '" & MakeUSDATE(pDateFrom, False) & "') "
            End If

            strSQL = strSQL & " AND (EmpLoadReminder <> 0);"

            strTemp = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

            If strTemp <> "" Then
                ' The scalar text is parsed with CDate and shown as a short date in the current
                ' culture.
                lblReminderContent.Text &= "<li>Important Date Reminder : Next important date for you  is " & CDate(strTemp).ToShortDateString & "</li>"
                iReminderCount = iReminderCount + 1
            End If

            ' Uses an equality test on DueDate, so only projects due exactly on pDateFrom are
            ' counted. Canceled, inactive and completed projects are left out.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strSQL = "SELECT ProjectID FROM Project WHERE (DueDate=#" & MakeUSDATE(pDateFrom, False) & "# AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed');"
            Else
                strSQL = "SELECT ProjectID FROM Project WHERE (DueDate='" & MakeUSDATE(pDateFrom, False) & "' AND ProjectStatus <> 'Canceled' AND ProjectStatus <> 'Inactive' AND ProjectStatus <> 'Completed');"
            End If
            Cmd = New OleDbCommand(strSQL, HttpContext.Current.Session("cnGlobal"))
            strTemp = ""
            Reader = Cmd.ExecuteReader()
            If Reader.HasRows = True Then
                Do While Reader.Read
                    strTemp = strTemp & Reader("ProjectID") & ", "
                    iCount = iCount + 1
                Loop
                If iCount > 0 Then
                    ' IDs are joined as "A, B, ". Trim gives "A, B," and dropping the last
                    ' character gives "A, B".
                    strTemp = strTemp.Trim.Substring(0, strTemp.Trim.Length - 1)
                    ' One project uses the singular label. Otherwise "s" is appended to the custom
                    ' project label and the verb becomes "are".
                    If iCount = 1 Then
                        strTemp = iCount & " " & Session("gs_Project_CusLabels_0") & " [" & strTemp & "]" & " is due today."
                    Else
                        strTemp = iCount & " " & Session("gs_Project_CusLabels_0") & "s [" & strTemp & "]" & " are due today."
                    End If

                    lblReminderContent.Text += "<li>" & Session("gs_Project_CusLabels_0") & " Due Date Reminder : " & strTemp & "</li>"

                    iReminderCount = iReminderCount + 1
                End If

            End If

            ' Jet gets DISTINCTROW, while other providers use a plain SELECT of the same columns.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strSQL = "SELECT DISTINCTROW BSDCounter,  "
            Else
                strSQL = "SELECT BSDCounter, "
            End If
            strSQL = strSQL & " BSDAmount, ProjectID "
            strSQL = strSQL & " FROM BillingScheduleDetail"

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                strSQL = strSQL & " WHERE (((BillingScheduleDetail.BSDDate)<= #" & MakeUSDATE(pDateFrom, False) & "#) AND"
            Else
                strSQL = strSQL & " WHERE (((BillingScheduleDetail.BSDDate)<= '" & MakeUSDATE(pDateFrom, False) & "') AND"
            End If
            strSQL = strSQL & " ((BillingScheduleDetail.BSDStatus) Is Null)) OR "
            strSQL = strSQL & " (((BillingScheduleDetail.BSDStatus)<>'P'));"

            Dim dTotalBilling As Double = 0
            iCount = 0
            Dim strToolTipMsg As String = ""
            Cmd = New OleDbCommand(strSQL, HttpContext.Current.Session("cnGlobal"))
            Reader = Cmd.ExecuteReader()
            ' Each billing row adds its BSDAmount to the total and one newline-terminated line to
            ' the tooltip text, so the tooltip lists every pending line.
            Do While Reader.Read
                iCount = iCount + 1
                dTotalBilling = dTotalBilling + Reader("BSDAmount")
                strToolTipMsg += "Process Invoice for " & Reader("ProjectID") & " :   Amount " & gs_decCurrSym & " " & Reader("BSDAmount") & System.Environment.NewLine
            Loop

            If iCount > 0 Then
                ' The per-project breakdown is placed in the title attribute, so it appears on
                ' hover. The visible line shows only the count and the total.
                lblReminderContent.Text &= "<li title='" & strToolTipMsg & "'>Billing Reminder :  You have " & iCount & " invoices worth " & gs_decCurrSym & dTotalBilling & " </li>"
                iReminderCount = iReminderCount + 1
            End If

            Dim dTotalInvoice As Double = 0
            ' Sums are grouped by invoice number, so iCount counts invoices rather than
            ' transaction rows. Only sent, non-draft, unpaid rows with a non-zero invoice number
            ' are included.
            strSQL = "SELECT Sum(TransactionTable.TransactionInvBillAmt) AS cAmount "
            strSQL = strSQL & "FROM TransactionTable "
            strSQL = strSQL & "WHERE (((TransactionTable.TransactionInvSendBillFlag)='Y') AND "
            strSQL = strSQL & "((TransactionTable.IsDraft)=0 Or (TransactionTable.IsDraft) Is Null) AND "
            strSQL = strSQL & "((TransactionTable.TransactionInvNum)<>'0') AND ((TransactionTable.PayID) Is Null)) "
            strSQL = strSQL & "GROUP BY TransactionTable.TransactionInvNum;"
            Cmd = New OleDbCommand(strSQL, HttpContext.Current.Session("cnGlobal"))
            Reader = Cmd.ExecuteReader()
            iCount = 0
            Do While Reader.Read
                iCount = iCount + 1
                dTotalInvoice = dTotalInvoice + Reader("cAmount")
            Loop
            If iCount >= 0 Then
                lblReminderContent.Text += "<li>Invoice Reminder : You have " & iCount & " unprinted invoice" & IIf(iCount = 1, "", "s") & "</li>"
                iReminderCount = iReminderCount + 1
            End If

            lblReminderContent.Text &= "</ul>"

            ' When no reminder line was appended, the whole list is replaced by a "no reminders"
            ' notice.
            If iReminderCount = 0 Then
                lblReminderContent.Text = "<br><br><center><b>You do not have any reminders</b></center>"
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            Reader.Close()
            Reader = Nothing
            Cmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Lists up to five unread messages for the current user as links to MessageView.aspx, or shows
    ''' an empty-inbox notice.
    ''' </summary>
    Private Sub fp_getMessage()
        Dim Reader As OleDbDataReader = Nothing
        Dim Cmd As OleDbCommand = Nothing
        Dim iCount As Integer = 0

        Try

            ' TOP 5 combined with ORDER BY MessageDate DESC picks the five newest unread messages.
            Dim strSQL As String = "SELECT TOP 5 MessageID, MessageDate, MessageFrom, MessageReaded, "
            ' The SQL provider uses SUBSTRING and other providers use Jet's MID. Both take the
            ' first 30 characters and add " ...".
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strSQL += "SUBSTRING([Message],1,30) + ' ...' AS [Message] FROM MessageTable WHERE MessageTo='" _
                & Session("gs_UserID") & "' "
                strSQL = strSQL + " AND (MessageReaded=0) "
                strSQL = strSQL + " ORDER BY MessageDate DESC;"
            Else
                strSQL += " MID([Message],1,30) + ' ...' AS [Message] FROM MessageTable WHERE MessageTo='" _
                & Session("gs_UserID") & "' "
                strSQL = strSQL + " AND (MessageReaded=0) "
                strSQL = strSQL + " ORDER BY MessageDate DESC;"
            End If
            Cmd = New OleDbCommand(strSQL, HttpContext.Current.Session("cnGlobal"))
            Reader = Cmd.ExecuteReader()

            lblMessagesContent.Text = "<br><ul class='MessageSummary'>"

            If Reader.HasRows Then

                Do While Reader.Read
                    ' The ID is URL-encoded for the query string, and the message text and sender
                    ' are HTML-encoded before being placed in the markup. Unread rows are wrapped
                    ' in bold tags.
                    lblMessagesContent.Text += "<li><a href='" & "Message" & "/" & "MessageView.aspx?MessageID=" & HttpUtility.UrlEncode(Reader("MessageID").ToString) & "'>" & IIf(Reader("MessageReaded") = 0, "<b>", "") & HttpUtility.HtmlEncode(Reader("Message").ToString) & "  From : " & HttpUtility.HtmlEncode(Reader("MessageFrom").ToString) & IIf(Reader("MessageReaded") = 0, "</b>", "") & "</a></li>"
                    iCount = iCount + 1
                Loop

            End If

            lblMessagesContent.Text &= "</ul>"

            If iCount = 0 Then
                lblMessagesContent.Text = "<br><br><center><b>You have no new messages in your inbox</b></center>"
            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally
            ' The reader is closed only if the query got far enough to create it.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
            Cmd.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Sets three Session flags. giReminder_AllowRead and giReminder_AllowDelete come from one
    ''' security string. AllowReminders_EmpVen comes from a second string, chosen by the user's
    ''' IsSub value. Every flag starts permissive, and a "0" in the matching field withdraws it.
    ''' </summary>
    Private Function fp_getUserReminderSecurity() As Boolean
        Try

            Dim iAttr(2) As Byte
            Dim index As Short
            Dim strCode As String
            Dim i As Short
            Dim n As Short
            Dim itmp As Integer

            Session("giReminder_AllowRead") = True
            Session("giReminder_AllowDelete") = True

            ' Every flag starts as 1, so a field missing from the stored string grants the
            ' permission.
            For index = 0 To 2
                iAttr(index) = "1"
            Next

            strCode = gf_GetSecuritySettings(26, Session("gs_UserID"), Session("cnGlobal"), True)
            ' String.Replace does not match overlapping pairs, so it is applied three times to
            ' fill runs of empty fields. For example, "0|||1" becomes "0|1||1" and then "0|1|1|1".
            strCode = strCode.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Fields are single characters at even positions. For example, "0|1|1" yields flags 0,
            ' 1, 1.
            For i = 0 To Len(Trim(strCode)) - 1 Step 2
                ' A field beyond the array, or a character that cannot convert to Byte, throws
                ' inside this Try. The throw is swallowed, so the default 1 stays in place.
                Try
                    iAttr(n) = strCode.Substring(i, 1)
                Catch
                End Try
                n = n + 1
            Next

            ' The parsed flags are only applied when security is on and the user is not
            ' SUPERVISOR. Otherwise both flags stay True.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If iAttr(0) = 0 Then
                    Session("giReminder_AllowRead") = False
                End If

                If iAttr(1) = 0 Then
                    Session("giReminder_AllowDelete") = False
                End If
            End If

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                ' The user's IsSub value decides which security setting and which flag position
                ' control AllowReminders_EmpVen.
                itmp = gf_ExecuteQueryScalar("select IsSub from Employee where EmployeeID='" & Session("gs_UserID") & "'", Session("cnGlobal"))

                If itmp = 0 Then

                    ' ReDim without Preserve creates a new zero-filled array, so every entry is
                    ' set back to 1 before parsing.
                    ReDim iAttr(13)
                    Session("AllowReminders_EmpVen") = True
                    For index = 0 To 13
                        iAttr(index) = "1"
                    Next
                    strCode = gf_GetSecuritySettings(9, Session("gs_UserID"), Session("cnGlobal"), True)
                    strCode = strCode.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")


                    ' A string that starts with "|" has both its first and last characters
                    ' removed. For example, "|0|1|" becomes "0|1", so the even-position parse
                    ' lines up with the fields.
                    If Left(strCode, 1) = "|" Then
                        strCode = Mid(strCode, 2, strCode.Length - 2)
                    End If

                    n = 0
                    For i = 0 To Len(Trim(strCode)) - 1 Step 2
                        Try
                            iAttr(n) = strCode.Substring(i, 1)
                        Catch
                        End Try
                        n = n + 1
                    Next

                    ' Flag 10 of this 14-entry layout controls reminder access for IsSub 0.
                    If iAttr(10) = 0 Then
                        Session("AllowReminders_EmpVen") = False
                    End If
                Else
                    ' For a non-zero IsSub, a 15-entry layout from a different setting is used,
                    ' and flag 11 governs access.
                    ReDim iAttr(14)
                    Session("AllowReminders_EmpVen") = True
                    For index = 0 To iAttr.Length - 1
                        iAttr(index) = "1"
                    Next

                    strCode = gf_GetSecuritySettings(29, Session("gs_UserID"), Session("cnGlobal"), True)
                    strCode = strCode.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                    If Left(strCode, 1) = "|" Then
                        strCode = Mid(strCode, 2, strCode.Length - 2)
                    End If

                    Try
                        n = 0
                        For i = 0 To Len(Trim(strCode)) - 1 Step 2
                            Try
                                iAttr(n) = strCode.Substring(i, 1)
                            Catch
                            End Try
                            n = n + 1
                        Next
                    Catch ex As Exception
                    End Try

                    If iAttr(11) = 0 Then
                        Session("AllowReminders_EmpVen") = False
                    End If

                End If
            Else
                ' With security off, or for SUPERVISOR, reminders for this category are always
                ' allowed.
                Session("AllowReminders_EmpVen") = True

            End If

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Function
    ''' <summary>
    ''' Parses the message security string in the same way as the reminder routine. Flags 0, 1 and 2
    ''' map to read, send and delete, and all three start True.
    ''' </summary>
    Private Function fp_getUserMessageSecurity() As Boolean
        Try
            Dim iAttr(3) As Byte
            Dim index As Short
            Dim strCode As String
            Dim i As Short
            Dim n As Short

            Session("giMS_AllowRead") = True
            Session("giMS_AllowSend") = True
            Session("giMS_AllowDelete") = True

            For index = 0 To 3
                iAttr(index) = "1"
            Next

            ' The same triple replace fills empty fields. This string is not stripped of edge
            ' pipes before parsing.
            strCode = gf_GetSecuritySettings(37, Session("gs_UserID"), Session("cnGlobal"), True)
            strCode = strCode.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            For i = 0 To Len(Trim(strCode)) - 1 Step 2
                Try
                    iAttr(n) = strCode.Substring(i, 1)
                Catch
                End Try
                n = n + 1
            Next

            ' Only restricted users lose a permission, and only when their field holds 0.
            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If iAttr(0) = 0 Then
                    Session("giMS_AllowRead") = False
                End If

                If iAttr(1) = 0 Then
                    Session("giMS_AllowSend") = False
                End If

                If iAttr(2) = 0 Then
                    Session("giMS_AllowDelete") = False
                End If
            End If



        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Function

    ''' <summary>
    ''' Sets giIR_SkipEmployeeControl for UID. It starts True and changes only when security is on
    ''' and the paid-user count is at least 5; flag 11 of the parsed string then decides the value.
    ''' </summary>
    Private Sub fp_GetIRSecurity(ByVal UID As String)
        Dim gs_Security_Setting As String = ""
        Dim iAttr(12) As Byte
        Session("giIR_SkipEmployeeControl") = True

        For index As Integer = 0 To 12
            iAttr(index) = "1"
        Next

        If Session("gb_SecurityOn") = True Then

            gs_Security_Setting = gf_GetSecuritySettings(13, UID, Session("cnGlobal"), True)

            gs_Security_Setting = gs_Security_Setting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(gs_Security_Setting, 1) = "|" Then
                gs_Security_Setting = Mid(gs_Security_Setting, 2, gs_Security_Setting.Length - 2)
            End If

            Dim i As Short
            Dim n As Short

            ' Each slot is set to 1 before it is assigned, so a field that fails to convert leaves
            ' a permissive 1. An index past the 13-entry array is swallowed by the Try.
            For i = 0 To Len(Trim(gs_Security_Setting)) - 1 Step 2
                Try
                    iAttr(n) = "1"
                Catch
                End Try
                Try
                    iAttr(n) = gs_Security_Setting.Substring(i, 1)
                Catch
                End Try
                n = n + 1
            Next

            ' Below 5 paid users the flag is forced True, whatever the stored setting says.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giIR_SkipEmployeeControl") = True
            Else
                ' Flag 11 set to 0 turns the skip off. Any other digit keeps it on.
                Session("giIR_SkipEmployeeControl") = iAttr(11) <> 0
            End If

        End If

    End Sub


    ''' <summary>
    ''' Rebuilds TN1 from up to six queries, adding a section root only when its query returns rows:
    ''' Submitted Time, Rejected Time, Submitted Expenses, Rejected Expenses, Submitted Purchase
    ''' Order and Submitted Invoices. Node values are comma-joined fields, and
    ''' TN1_SelectedNodeChanged splits them by position, so any change here must keep the field
    ''' order.
    ''' </summary>
    Friend Sub fp_FillTreeNode()
        Dim dtRS As DataTable
        Dim strValue As String = ""
        Dim strText As String = ""
        Dim Str As String
        Dim SQL As String
        Dim bSortByProj As Boolean = False

        'TO SEE LAST 6 MONTH RECORD
        SQL = "SELECT TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
        SQL = SQL & "TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS MaxOfProjectName, "
        SQL = SQL & "Sum(TimeEntry.TEHours) AS SumOfTEHours, MAX(TimeEntry.TEDate) as MaxofTEDate, MIN(TimeEntry.TEDate) as MinofTEDate "
        SQL = SQL & "FROM TimeEntry "
        SQL = SQL & "INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
        ' Time rows with ApprovalStatus 1 or 3 go under Submitted Time. Non-supervisors see only
        ' rows they are set to approve.
        SQL = SQL & "WHERE ((((TimeEntry.ApprovalStatus)=1) OR TimeEntry.ApprovalStatus =3) "

        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            SQL = SQL & "AND ((TimeEntry.ApprovedBy)='" & Session("gs_UserID") & "')"
        End If

        ' Only entries dated within the last six months are included. The date literal is wrapped
        ' in # for non-SQL providers and in quotes for SQL.
        If Session("gs_DataProvider") <> "SQL" Then
            SQL = SQL & " AND (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "#)) "
        Else
            SQL = SQL & " AND (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "')) "
        End If

        If bSortByProj = True Then
            SQL = SQL & " GROUP BY TimeEntry.ProjectID, TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName "
            SQL = SQL & "ORDER BY TimeEntry.ProjectID,TimeEntry.EmployeeID;"
        Else
            ' Grouping and ordering by employee and then project is required, because the loop
            ' below opens a new employee node whenever EmployeeID changes from the previous row.
            SQL = SQL & " GROUP BY TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, TimeEntry.ProjectID "
            SQL = SQL & "ORDER BY TimeEntry.EmployeeID, TimeEntry.ProjectID;"
        End If

        Dim dt As New DataTable
        dtRS = gf_GetDataTable(Session("cnGlobal"), SQL, 1, 100, 0, True)
        ' The tree is cleared and hidden first. Any later section with rows makes it visible
        ' again.
        Me.TN1.Nodes.Clear()
        Me.TN1.Visible = False


        If dtRS.Rows.Count > 0 Then
            If bSortByProj = True Then
                Me.TN1.Visible = True

                Dim pnode1 As New System.Web.UI.WebControls.TreeNode("Submitted Time", "TE")
                TN1.Nodes.Add(pnode1)
                Dim cnode1 As System.Web.UI.WebControls.TreeNode
                Dim Str1 As String
                For index As Integer = 0 To dtRS.Rows.Count - 1
                    If dtRS.Rows(index).Item("ProjectID") <> strText Then
                        strText = dtRS.Rows(index).Item("ProjectID")
                        Str1 = "(" & strText & ") " & dtRS.Rows(index).Item("MaxOfProjectName")
                        cnode1 = New System.Web.UI.WebControls.TreeNode(Str1, strText & ",TE")
                        pnode1.ChildNodes.Add(cnode1)
                    End If
                    strValue = dtRS.Rows(index).Item("EmployeeID") & "," & strText

                    Dim maxDate As String = dtRS.Rows(index).Item("MaxofTEDate") & ""
                    Dim minDate As String = dtRS.Rows(index).Item("MinofTEDate") & ""
                    strValue = strValue & "," & minDate & "," & maxDate & ",TE"

                    Str1 = dtRS.Rows(index).Item("EmpFName") & " " & dtRS.Rows(index).Item("EmpLName") & " (" & dtRS.Rows(index).Item("SumOfTEHours") & ")"
                    Dim node3 = New System.Web.UI.WebControls.TreeNode(Str1, strValue)
                    cnode1.ChildNodes.Add(node3)
                Next
                pnode1.Expanded = True
            Else
                Me.TN1.Visible = True
                Dim pnode As New System.Web.UI.WebControls.TreeNode("Submitted Time", "TE")
                TN1.Nodes.Add(pnode)
                Dim cnode As System.Web.UI.WebControls.TreeNode
                For index As Integer = 0 To dtRS.Rows.Count - 1
                    ' strValue holds the previous row's employee ID. Since it starts empty, the
                    ' first row always opens an employee node.
                    If dtRS.Rows(index).Item("EmployeeID") <> strValue Then
                        strValue = dtRS.Rows(index).Item("EmployeeID")
                        Str = dtRS.Rows(index).Item("EmpFName") & " " & dtRS.Rows(index).Item("EmpLName")
                        cnode = New System.Web.UI.WebControls.TreeNode(Str, strValue & ",TE")
                        pnode.ChildNodes.Add(cnode)
                    End If
                    ' Leaf value: "ProjectID,EmployeeID,minDate,maxDate,TE". The click handler
                    ' reads fields 0, 2, 3 and 4 of it.
                    Dim str1 As String = dtRS.Rows(index).Item("ProjectID") & "," & strValue

                    Dim maxDate As String = dtRS.Rows(index).Item("MaxofTEDate") & ""
                    Dim minDate As String = dtRS.Rows(index).Item("MinofTEDate") & ""
                    str1 = str1 & "," & minDate & "," & maxDate & ",TE"

                    ' The leaf text is the project name followed by the summed hours in
                    ' parentheses.
                    Dim str2 As String = dtRS.Rows(index).Item("MaxOfProjectName") & " (" & dtRS.Rows(index).Item("SumOfTEHours") & ")"
                    Dim node1 = New System.Web.UI.WebControls.TreeNode(str2, str1)
                    cnode.ChildNodes.Add(node1)
                Next
                pnode.Expanded = True
            End If
        Else
            Me.TN1.Visible = False
        End If
        dtRS = Nothing


        'TO SEE LAST 6 MONTH RECORD
        If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            SQL = "SELECT TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
            SQL = SQL & "TimeEntry.ProjectID, Max(TimeEntry.ProjectName) AS MaxOfProjectName, "
            SQL = SQL & "Sum(TimeEntry.TEHours) AS SumOfTEHours, MAX(TimeEntry.TEDate) as MaxofTEDate, MIN(TimeEntry.TEDate) as MinofTEDate "
            SQL = SQL & "FROM TimeEntry "
            SQL = SQL & "INNER JOIN Employee ON TimeEntry.EmployeeID = Employee.EmployeeID "
            SQL = SQL & "WHERE (((TimeEntry.ApprovalStatus)=4) "
            SQL = SQL & "AND ((TimeEntry.EmployeeID)='" & Session("gs_UserID") & "')"
            If Session("gs_DataProvider") <> "SQL" Then
                SQL = SQL & " AND (TimeEntry.TEDate > #" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "#)) "
            Else
                SQL = SQL & " AND (TimeEntry.TEDate > '" & MakeUSDATE(DateAdd(DateInterval.Month, -6, Now()), False) & "')) "
            End If

            SQL = SQL & " GROUP BY TimeEntry.EmployeeID, Employee.EmpFName, Employee.EmpLName, TimeEntry.ProjectID "
            SQL = SQL & "ORDER BY TimeEntry.EmployeeID, TimeEntry.ProjectID;"

            dt = New DataTable
            dtRS = gf_GetDataTable(Session("cnGlobal"), SQL, 1, 100, 0, True)

            ' The grouping state is reset so that the first row of this section opens a new
            ' employee node instead of being compared with the previous section.
            strValue = ""
            strText = ""
            strValue = ""
            Str = ""


            If dtRS.Rows.Count > 0 Then
                Me.TN1.Visible = True

                Dim pnode2 As New System.Web.UI.WebControls.TreeNode("Rejected Time", "RTE")
                TN1.Nodes.Add(pnode2)
                Dim cnode2 As System.Web.UI.WebControls.TreeNode
                Dim str1 As String
                For index As Integer = 0 To dtRS.Rows.Count - 1
                    If dtRS.Rows(index).Item("EmployeeID") <> strValue Then
                        strValue = dtRS.Rows(index).Item("EmployeeID")
                        Str = dtRS.Rows(index).Item("EmpFName") & " " & dtRS.Rows(index).Item("EmpLName")
                        cnode2 = New System.Web.UI.WebControls.TreeNode(Str, strValue & ",RTE")
                        pnode2.ChildNodes.Add(cnode2)
                    End If
                    ' This uses the same leaf layout as submitted time, with the tag RTE.
                    str1 = dtRS.Rows(index).Item("ProjectID") & "," & strValue

                    Dim maxDate As String = dtRS.Rows(index).Item("MaxofTEDate") & ""
                    Dim minDate As String = dtRS.Rows(index).Item("MinofTEDate") & ""
                    str1 = str1 & "," & minDate & "," & maxDate & ",RTE"
                    Dim str2 As String = dtRS.Rows(index).Item("MaxOfProjectName") & " (" & dtRS.Rows(index).Item("SumOfTEHours") & ")"
                    Dim node2 = New System.Web.UI.WebControls.TreeNode(str2, str1)
                    cnode2.ChildNodes.Add(node2)
                Next
                pnode2.Expanded = True
            End If
            dtRS = Nothing
        End If


        'Expenses
        SQL = "SELECT Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
        SQL = SQL & "Project.ProjectID, Max(Project.ProjectName) AS MaxOfProjectName, "
        SQL = SQL & "Sum(Expenselog.ELChgAmt) AS SumofAmount, MAX(Expenselog.ELDate) as MaxofELDate, MIN(Expenselog.ELDate) as MinofELDate "
        SQL = SQL & "FROM (Expenselog INNER JOIN Project ON Expenselog.ProjectID = Project.ProjectID) "
        SQL = SQL & "INNER JOIN Employee ON Expenselog.EmployeeID = Employee.EmployeeID "
        SQL = SQL & "WHERE ((((Expenselog.ApprovalStatus)=1) OR Expenselog.ApprovalStatus =3) "

        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            SQL = SQL & "AND ((Expenselog.ApprovedBy)='" & Session("gs_UserID") & "')"
        End If
        If bSortByProj = True Then
            SQL = SQL & ") GROUP BY Project.ProjectID, Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName "
            SQL = SQL & "ORDER BY Project.ProjectID,Expenselog.EmployeeID;"
        Else
            SQL = SQL & ") GROUP BY Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, Project.ProjectID "
            SQL = SQL & "ORDER BY Expenselog.EmployeeID, Project.ProjectID;"
        End If

        Dim dtRS1 As New DataTable

        dtRS1 = gf_GetDataTable(Session("cnGlobal"), SQL, 1, 100, 0, True)

        ' The grouping state is reset before the expense section, for the same reason as before
        ' the rejected time section.
        strValue = ""
        Str = ""
        strText = ""
        strValue = ""
        If dtRS1.Rows.Count > 0 Then
            If bSortByProj = True Then
                Me.TN1.Visible = True

                Dim pnode3 As New System.Web.UI.WebControls.TreeNode("Submitted Expenses", "EL")
                TN1.Nodes.Add(pnode3)
                Dim cnode3 As System.Web.UI.WebControls.TreeNode
                Dim str3 As String
                For index As Integer = 0 To dtRS1.Rows.Count - 1
                    If dtRS1.Rows(index).Item("ProjectID") <> strText Then
                        strText = dtRS1.Rows(index).Item("ProjectID")
                        str3 = "(" & strText & ") " & dtRS1.Rows(index).Item("MaxOfProjectName")
                        cnode3 = New System.Web.UI.WebControls.TreeNode(str3, strText & ",EL")
                        pnode3.ChildNodes.Add(cnode3)
                    End If
                    strValue = dtRS1.Rows(index).Item("EmployeeID") & "," & strText

                    Dim maxDate As String = dtRS1.Rows(index).Item("MaxofELDate") & ""
                    Dim minDate As String = dtRS1.Rows(index).Item("MinofELDate") & ""
                    strValue = strValue & "," & minDate & "," & maxDate & ",EL"

                    str3 = dtRS1.Rows(index).Item("EmpFName") & " " & dtRS1.Rows(index).Item("EmpLName") & " (" & FormatCurrency(dtRS1.Rows(index).Item("SumOfAmount"), 2) & ")"
                    Dim node4 = New System.Web.UI.WebControls.TreeNode(str3, strValue)
                    cnode3.ChildNodes.Add(node4)
                Next
                pnode3.Expanded = True
            Else
                Me.TN1.Visible = True
                Dim pnode3 As New System.Web.UI.WebControls.TreeNode("Submitted Expenses", "EL")
                TN1.Nodes.Add(pnode3)
                Dim cnode3 As System.Web.UI.WebControls.TreeNode
                Dim str3 As String
                For index As Integer = 0 To dtRS1.Rows.Count - 1
                    ' Employee nodes are tagged EL, and leaves use
                    ' "ProjectID,EmployeeID,minDate,maxDate,EL". The amount is shown as currency
                    ' with two decimals.
                    If dtRS1.Rows(index).Item("EmployeeID") <> strValue Then
                        strValue = dtRS1.Rows(index).Item("EmployeeID")
                        str3 = dtRS1.Rows(index).Item("EmpFName") & " " & dtRS1.Rows(index).Item("EmpLName")
                        cnode3 = New System.Web.UI.WebControls.TreeNode(str3, strValue & ",EL")
                        pnode3.ChildNodes.Add(cnode3)
                    End If
                    Dim str2 As String = dtRS1.Rows(index).Item("ProjectID") & "," & strValue
                    Dim maxDate As String = dtRS1.Rows(index).Item("MaxofELDate") & ""
                    Dim minDate As String = dtRS1.Rows(index).Item("MinofELDate") & ""
                    str2 = str2 & "," & minDate & "," & maxDate & ",EL"
                    Dim str1 As String = dtRS1.Rows(index).Item("MaxOfProjectName") & " (" & FormatCurrency(dtRS1.Rows(index).Item("SumOfAmount"), 2) & ")"
                    Dim node3 = New System.Web.UI.WebControls.TreeNode(str1, str2)
                    cnode3.ChildNodes.Add(node3)
                Next
                pnode3.Expanded = True
            End If

        End If
        dtRS1 = Nothing


        ' Rejected Expenses is built only for non-supervisors. It lists the user's own
        ' ApprovalStatus 4 expenses, tagged REL.
        If Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            SQL = "SELECT Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, "
            SQL = SQL & "Project.ProjectID, Max(Project.ProjectName) AS MaxOfProjectName, "
            SQL = SQL & "Sum(Expenselog.ELChgAmt) AS SumofAmount, MAX(Expenselog.ELDate) as MaxofELDate, MIN(Expenselog.ELDate) as MinofELDate "
            SQL = SQL & "FROM (Expenselog INNER JOIN Project ON Expenselog.ProjectID = Project.ProjectID) "
            SQL = SQL & "INNER JOIN Employee ON Expenselog.EmployeeID = Employee.EmployeeID "
            SQL = SQL & "WHERE (((Expenselog.ApprovalStatus)=4) "
            SQL = SQL & "AND ((Expenselog.EmployeeID)='" & Session("gs_UserID") & "')"

            SQL = SQL & ") GROUP BY Expenselog.EmployeeID, Employee.EmpFName, Employee.EmpLName, Project.ProjectID "
            SQL = SQL & "ORDER BY Expenselog.EmployeeID, Project.ProjectID;"

            Dim dtRS2 As New DataTable
            dtRS2 = gf_GetDataTable(Session("cnGlobal"), SQL, 1, 100, 0, True)

            strValue = ""
            Str = ""
            strText = ""
            strValue = ""
            If dtRS2.Rows.Count > 0 Then
                Me.TN1.Visible = True

                Dim pnode5 As New System.Web.UI.WebControls.TreeNode("Rejected Expenses", "REL")
                TN1.Nodes.Add(pnode5)
                Dim cnode5 As System.Web.UI.WebControls.TreeNode
                Dim str5 As String
                For index As Integer = 0 To dtRS2.Rows.Count - 1
                    If dtRS2.Rows(index).Item("EmployeeID") <> strValue Then
                        strValue = dtRS2.Rows(index).Item("EmployeeID")
                        str5 = dtRS2.Rows(index).Item("EmpFName") & " " & dtRS2.Rows(index).Item("EmpLName")
                        cnode5 = New System.Web.UI.WebControls.TreeNode(str5, strValue & ",REL")
                        pnode5.ChildNodes.Add(cnode5)
                    End If
                    Dim str2 As String = dtRS2.Rows(index).Item("ProjectID") & "," & strValue

                    Dim maxDate As String = dtRS2.Rows(index).Item("MaxofELDate") & ""
                    Dim minDate As String = dtRS2.Rows(index).Item("MinofELDate") & ""
                    str2 = str2 & "," & minDate & "," & maxDate & ",REL"
                    Dim str1 As String = dtRS2.Rows(index).Item("MaxOfProjectName") & " (" & FormatCurrency(dtRS2.Rows(index).Item("SumOfAmount"), 2) & ")"
                    Dim node5 = New System.Web.UI.WebControls.TreeNode(str1, str2)
                    cnode5.ChildNodes.Add(node5)
                Next
                pnode5.Expanded = True
            End If
            dtRS2 = Nothing
        End If

        'PURCHASE ORDER
        SQL = "SELECT PONumber, SubmittedBy, VendorID, PODate  FROM PurchaseOrder "
        SQL = SQL & "WHERE ApprovalStatus=1 "
        SQL = SQL & "AND ApprovedBy='" & Session("gs_UserID") & "'"
        Dim dtRS3 As New DataTable
        dtRS3 = gf_GetDataTable(Session("cnGlobal"), SQL, 0, 50, 0, False)

        strValue = ""
        Str = ""
        strText = ""
        strValue = ""
        If dtRS3.Rows.Count > 0 Then
            Me.TN1.Visible = True
            Dim pnode6 As New System.Web.UI.WebControls.TreeNode("Submitted Purchase Order", "PO")
            TN1.Nodes.Add(pnode6)
            Dim cnode6 As System.Web.UI.WebControls.TreeNode
            Dim str6 As String
            For index As Integer = 0 To dtRS3.Rows.Count - 1
                ' A submitter node is opened whenever SubmittedBy differs from the previous row.
                If dtRS3.Rows(index).Item("SubmittedBy") <> strValue Then
                    strValue = dtRS3.Rows(index).Item("SubmittedBy")
                    str6 = dtRS3.Rows(index).Item("SubmittedBy")
                    ' The submitter node's value carries the PONumber of the row that opened the
                    ' group. PO leaf clicks read that number from field 1.
                    cnode6 = New System.Web.UI.WebControls.TreeNode(str6, strValue & "," & dtRS3.Rows(index).Item("PONumber") & ",PO")
                    pnode6.ChildNodes.Add(cnode6)
                End If

                Dim str7 As String = dtRS3.Rows(index).Item("PONumber") & " (" & dtRS3.Rows(index).Item("VendorID") & "-" & dtRS3.Rows(index).Item("PODate") & ")"
                ' Every PO leaf shares the literal value "PONumber". The click handler recognises
                ' a PO leaf by this value.
                Dim node7 = New System.Web.UI.WebControls.TreeNode(str7, "PONumber")
                cnode6.ChildNodes.Add(node7)
            Next
            pnode6.Expanded = True
        End If
        dtRS3 = Nothing

        strValue = ""
        Str = ""
        strText = ""
        strValue = ""

        ' The LEFT JOIN keeps invoices whose SubmittedBy matches no employee; their names come out
        ' blank. Grouping by invoice number makes each leaf one invoice, with MAX picking a single
        ' bill amount.
        SQL = "SELECT TransactionTable.SubmittedBy, Employee.EmpFName, Employee.EmpLName, "
        SQL = SQL & "TransactionTable.ProjectID,TransactionTable.TransactionInvNum, MAX(TransactionTable.TransactionInvBillAmt) as InvoiceAmount, "
        SQL = SQL & "MAX(TransactionTable.TransactionDate) as MaxofIRDate, MIN(TransactionTable.TransactionDate) as MinofIRDate "
        SQL = SQL & "FROM TransactionTable "
        SQL = SQL & "LEFT JOIN Employee ON TransactionTable.SubmittedBy = Employee.EmployeeID "
        SQL = SQL & "WHERE ((((TransactionTable.ApprovalStatus)=1) OR TransactionTable.ApprovalStatus =3) "

        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            SQL = SQL & "AND ((TransactionTable.ApprovedBy)='" & Session("gs_UserID") & "')"
        End If
        SQL = SQL & ") "

        bSortByProj = False

        If bSortByProj = True Then
            SQL = SQL & " GROUP BY TransactionTable.ProjectID, TransactionTable.SubmittedBy, TransactionTable.TransactionInvNum, Employee.EmpFName, Employee.EmpLName "
            SQL = SQL & "ORDER BY TransactionTable.ProjectID,TransactionTable.SubmittedBy,TransactionTable.TransactionInvNum;"
        Else
            ' Ordering by submitter first keeps each submitter's invoices consecutive, which the
            ' grouping loop needs.
            SQL = SQL & " GROUP BY TransactionTable.SubmittedBy, TransactionTable.TransactionInvNum, Employee.EmpFName, Employee.EmpLName, TransactionTable.ProjectID "
            SQL = SQL & "ORDER BY TransactionTable.SubmittedBy, TransactionTable.ProjectID,TransactionTable.TransactionInvNum;"
        End If
        Dim dtRS4 As New DataTable
        dtRS4 = gf_GetDataTable(Session("CnGlobal"), SQL, 1, 100, 0, True)

        If dtRS4.Rows.Count > 0 Then
            If bSortByProj = True Then
                Me.TN1.Visible = True

                Dim pnode5 As New System.Web.UI.WebControls.TreeNode("Submitted Invoices", "IR")
                TN1.Nodes.Add(pnode5)
                Dim cnode5 As System.Web.UI.WebControls.TreeNode
                Dim Str5 As String
                For index As Integer = 0 To dtRS4.Rows.Count - 1
                    If dtRS4.Rows(index).Item("ProjectID") <> strText Then
                        strText = dtRS4.Rows(index).Item("ProjectID")
                        Str5 = "(" & strText & ") "
                        cnode5 = New System.Web.UI.WebControls.TreeNode(strText, strText & ",IR")
                        pnode5.ChildNodes.Add(cnode5)
                    End If

                    Dim Str1 As String = dtRS4.Rows(index).Item("InvoiceAmount") & ""

                    strValue = dtRS4.Rows(index).Item("SubmittedBy") & "," & strText

                    Dim maxDate As String = dtRS4.Rows(index).Item("MaxofIRDate") & ""
                    Dim minDate As String = dtRS4.Rows(index).Item("MinofIRDate") & ""
                    strValue = strValue & "," & minDate & "," & maxDate & ",IR," & dtRS4.Rows(index).Item("TransactionInvNum")

                    Dim Emp As String = dtRS4.Rows(index).Item("EmpFName") & " " & dtRS4.Rows(index).Item("EmpLName") & " (" & dtRS4.Rows(index).Item("TransactionInvNum") & ") - " & FormatCurrency(Str1, 2)
                    Dim node3 = New System.Web.UI.WebControls.TreeNode(Emp, strValue)

                    cnode5.ChildNodes.Add(node3)
                Next
                pnode5.Expanded = True
            Else
                Me.TN1.Visible = True
                Dim pnode5 As New System.Web.UI.WebControls.TreeNode("Submitted Invoices", "IR")
                TN1.Nodes.Add(pnode5)
                Dim cnode5 As System.Web.UI.WebControls.TreeNode
                Dim str5 As String
                For index As Integer = 0 To dtRS4.Rows.Count - 1
                    ' A submitter node is opened whenever SubmittedBy changes. Its value is
                    ' "SubmittedBy,IR".
                    If dtRS4.Rows(index).Item("SubmittedBy") <> strValue Then
                        strValue = dtRS4.Rows(index).Item("SubmittedBy")
                        str5 = dtRS4.Rows(index).Item("EmpFName") & " " & dtRS4.Rows(index).Item("EmpLName")
                        cnode5 = New System.Web.UI.WebControls.TreeNode(str5, strValue & ",IR")
                        pnode5.ChildNodes.Add(cnode5)
                    End If
                    Dim str1 As String = dtRS4.Rows(index).Item("InvoiceAmount") & ""
                    Dim str2 As String = dtRS4.Rows(index).Item("ProjectID") & "," & strValue

                    Dim maxDate As String = dtRS4.Rows(index).Item("MaxofIRDate") & ""
                    Dim minDate As String = dtRS4.Rows(index).Item("MinofIRDate") & ""
                    ' Invoice leaves add the invoice number as field 5. The click handler reads
                    ' it, and treats numbers beginning with "<" as drafts.
                    str2 = str2 & "," & minDate & "," & maxDate & ",IR," & dtRS4.Rows(index).Item("TransactionInvNum")

                    ' The leaf text is the project ID, then the invoice number in parentheses,
                    ' then the amount as currency.
                    Dim str3 As String = dtRS4.Rows(index).Item("ProjectID") & " (" & dtRS4.Rows(index).Item("TransactionInvNum") & ") - " & FormatCurrency(str1, 2)
                    Dim node3 = New System.Web.UI.WebControls.TreeNode(str3, str2)
                    cnode5.ChildNodes.Add(node3)
                Next
                pnode5.Expanded = True
            End If
        End If
        dtRS4 = Nothing
    End Sub

    ''' <summary>
    ''' Counts the current user's active recurring schedules that are due and still within their
    ''' recurrence limit. If any exist, it opens the memorized-invoice list in a popup.
    ''' </summary>
    Protected Sub fp_CheckMemorizedInvoices()
        Try
            ' Schedules linked through either TransactionTable or RetainerHistory to an Active
            ' project are combined. UNION removes rows that appear through both paths.
            Dim strSQL As String = "SELECT Count(*) AS CountOfTransactionID FROM ("
            strSQL += "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            strSQL += "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN TransactionTable ON RecurringSchedules.TransactionID = TransactionTable.TransactionID) "
            strSQL += "INNER JOIN Project ON TransactionTable.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active' "
            strSQL += "UNION "
            strSQL += "SELECT RecurringSchedules.TransactionID,RecurringSchedules.[ProcessCounter],RecurringSchedules.[isInActive],RecurringSchedules.[EmployeeID], "
            strSQL += "RecurringSchedules.[StartDate],RecurringSchedules.[RecurOption],RecurringSchedules.[RecurValue] FROM (RecurringSchedules INNER JOIN RetainerHistory ON RecurringSchedules.TransactionID = RetainerHistory.TransactionID) "
            strSQL += "INNER JOIN Project ON RetainerHistory.ProjectID = Project.ProjectID WHERE Project.ProjectStatus='Active') AS PARTIALTABLE "
            strSQL += "WHERE ProcessCounter >= 0 AND isInActive=0 AND PARTIALTABLE.EmployeeID='" & Session("gs_UserID") & "' AND "
            ' A schedule is due when StartDate plus ProcessCounter has reached the current date:
            ' GETDATE on SQL Server, Now() otherwise.
            strSQL += "(Startdate + ProcessCounter) <= " & If(Session("gs_DataProvider").ToString.ToUpper = "SQL", "CONVERT(VARCHAR(10),GETDATE(),126)", "Now()") & " AND "
            ' RecurOption 1 always qualifies. Option 2 qualifies while the next run date is within
            ' the RecurValue limit. Option 3 qualifies while ProcessCounter is below RecurValue.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                strSQL += "(1=CASE WHEN(RecurOption = 1) THEN 1 ELSE CASE WHEN(RecurOption = 2 AND (StartDate+ProcessCounter)<= RecurValue-2) THEN 1 ELSE CASE WHEN(RecurOption = 3 AND ProcessCounter < RecurValue) THEN 1 ELSE 0 END END END);"
            Else
                strSQL += "(1=IIF(RecurOption=1, 1,IIF(RecurOption=2 AND (StartDate+ProcessCounter)<= RecurValue, 1, IIF(RecurOption=3 AND ProcessCounter < RecurValue, 1,0))));"
            End If
            Dim strResult As String = gf_ExecuteQueryScalar(strSQL, HttpContext.Current.Session("cnGlobal"))
            ' An empty scalar is treated as zero before CDbl, so the comparison below does not
            ' throw.
            If strResult.Trim = "" Then strResult = "0"
            If CDbl(strResult) > 0 Then
                ' The popup script is registered with the Home type as its key. Any exception in
                ' this routine is caught and discarded, so the rest of the page still renders.
                ClientScript.RegisterClientScriptBlock(GetType(Home), "MyWin", "<script language=Javascript> var Wnd=window.open('Billing/MemorizedInvoicesList.aspx','FileAttach','status=0,top=200,left=50,toolbar=0,width=700,height=600,scrollbars=1,resizable=0');Wnd.focus()</script>")
                gp_MessageAlert(6, Page, False)
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
