Option Explicit On
Option Strict Off
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Net.Mail
Imports ControlHoursChecker


Partial Class PTO_PTOReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Entry point for every request. Two guards run first and end the response outright: the
    ''' session must carry its own ID in Session("ID"), and the PTO main security flag must be set.
    ''' On first load the helpers run in a fixed order because each feeds the next. Permissions are
    ''' read into ViewState before they are applied. The view-by list is filled before the lookup
    ''' query reads its index. The date dropdowns are set before the grid reads them to build its
    ''' date range.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any value other than the live session ID, including a missing one, writes the expiry
        ' message and stops the request here.
        If Session("ID") <> Session.SessionID Then
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A False flag ends the response with the permission message, after scroll position
        ' restoration is switched off.
        If Session("MainSecurity_PTO") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Me.Page)
        If Page.IsPostBack = False Then
            Call fp_getUserSecurityPTO()
            Call fp_ImplementSecurities()
            Call fp_FillCombos()
            Call fp_FillDD()
            Call fp_FillDatedd()
            Call fp_BindGrid()
            ' Clicking a report type posts back with 'lstReporttypes' as the event target and the
            ' chosen value as the argument. The Else branch below reads both back from the form.
            lstReporttypes.Attributes.Add("onclick", "__doPostBack('lstReporttypes',this.value);")
            gp_MessageAlert(10, Me.Page, False)
        Else
            ' postEventSourceID and postEventArgumentID are the page's names for the __EVENTTARGET
            ' and __EVENTARGUMENT form fields. The report runs only for the postback raised by the
            ' report list script, not for button clicks.
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                Call fp_PrintReport(Request.Form(postEventArgumentID))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Fills the five view-by choices from the session's custom labels. The order is a contract:
    ''' fp_FillDD, ff_GetEmpQuery and fp_PrintReport all branch on SelectedIndex 0 to 4. Index 0
    ''' covers everyone, 1 and 2 the two individual kinds (IsSub 0 and -1 in the queries), and 3 and
    ''' 4 their groups.
    ''' </summary>
    Private Sub fp_FillCombos()
        Dim larrDataSource(4) As String
        larrDataSource(0) = "All " & Session("gs_Employee_CusLabels_0") & " and " & Session("VNDRCustonLabel") & ""
        larrDataSource(1) = Session("gs_Employee_CusLabels_0") & " Only"
        larrDataSource(2) = Session("VNDRCustonLabel") & " Only"
        larrDataSource(3) = Session("gs_Employee_CusLabels_0") & " Groups"
        larrDataSource(4) = Session("VNDRCustonLabel") & " Groups"

        ddViewBy.DataSource = larrDataSource
        ddViewBy.DataBind()
    End Sub
    ''' <summary>
    ''' Runs on every request after the postback event handlers, so the client attributes are
    ''' attached whichever path the request took.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Call fp_AddControlAttributes()
    End Sub
    ''' <summary>
    ''' Turns the chosen period into a from/to date and writes it into the six day/month/year
    ''' dropdowns, which fp_BindGrid later reads. The date panels and calendar icons are disabled
    ''' first and only CUSTOM re-enables them, so preset ranges cannot be edited by hand.
    ''' </summary>
    Private Sub fp_FillDatedd()
        Dim larrTodayDate, ldtStartdate As Date
        Dim ldtEndDate As Date
        Dim lintNooffiles As Integer

        pnlDateFrom.Enabled = False
        pnlDateTo.Enabled = False
        ImgCalendarFrom.Visible = False
        ImgCalendarTo.Visible = False


        Select Case ddPTOPeriod.SelectedValue.ToString.ToUpper
            ' ALL skips the shared write-back at the end and sets the dropdowns directly: 1/1/1980
            ' to the first of January of next year, never earlier than 2020. In 2025, for example,
            ' the upper bound is 1 January 2026.
            Case "ALL"
                ddDayFrom.SelectedValue = 1
                ddMonthFrom.SelectedValue = 1
                ddYearFrom.SelectedValue = 1980
                ddDayTo.SelectedValue = 1
                ddMonthTo.SelectedValue = 1
                ddYearTo.SelectedValue = Math.Max(2020, Date.Today.Year + 1)
            Case "THIS MONTH"
                ' Start and end both begin as now; only their day, month and year are used later.
                ' Subtracting (day − 1) days moves the start to the 1st, and adding a month then
                ' taking off one day gives the month's last day. On 17 March: 16 days back is 1
                ' March, plus a month is 1 April, minus a day is 31 March.
                larrTodayDate = Now
                ldtStartdate = CDate(larrTodayDate.ToString)
                larrTodayDate = Now
                ldtEndDate = CDate(larrTodayDate.ToString)
                lintNooffiles = CInt(Val(DatePart(DateInterval.Day, ldtStartdate)) - 1)
                ldtStartdate = DateAdd(DateInterval.Day, -1 * lintNooffiles, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Month, 1, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Day, -1, ldtEndDate)

            Case "LAST MONTH"
                ' Same month arithmetic as THIS MONTH, seeded one month back. On 17 March the
                ' range is 1 February to the last day of February.
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtStartdate = CDate(larrTodayDate.ToString)
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtEndDate = CDate(larrTodayDate.ToString)
                lintNooffiles = CInt(Val(DatePart(DateInterval.Day, ldtStartdate)) - 1)
                ldtStartdate = DateAdd(DateInterval.Day, -1 * lintNooffiles, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Month, 1, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Day, -1, ldtEndDate)
            Case "AS OF LAST MONTH"
                ' The start is fixed at the 1980 date; the end is the last day of the previous
                ' month, found by the same first-of-month, plus-a-month, minus-a-day steps. On 17
                ' March the end is the last day of February.
                ldtStartdate = CDate(gf_ConvertDateToString("1", "1", "1980"))
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtEndDate = CDate(larrTodayDate.ToString)
                lintNooffiles = CInt(Val(DatePart(DateInterval.Day, ldtEndDate)) - 1)
                ldtEndDate = DateAdd(DateInterval.Day, -1 * lintNooffiles, ldtEndDate)
                ldtEndDate = DateAdd(DateInterval.Month, 1, ldtEndDate)
                ldtEndDate = DateAdd(DateInterval.Day, -1, ldtEndDate)

            Case "THIS YEAR TO DATE"
                ' DateInterval.Day is cast to an Integer and straight back, so DateAdd still adds
                ' days, 1 − DayOfYear of them. On 14 February (day 45) that is −44 days, which
                ' lands on 1 January; the end is today.
                Dim mFirstDayOfYear As Integer = CInt(DateInterval.Day)
                Dim ys As Integer = 0
                ldtStartdate = DateAdd(CType(mFirstDayOfYear, DateInterval), ys - Today.DayOfYear + 1, Today)
                ldtEndDate = Now.ToShortDateString
            Case "LAST 2 MONTHS"
                ' Builds last month's full range as LAST MONTH does, then moves only the start
                ' back one more month, covering two whole months before the current one. On 17 May
                ' this gives 1 March to 30 April.
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtStartdate = CDate(larrTodayDate.ToString)
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtEndDate = CDate(larrTodayDate.ToString)
                lintNooffiles = CInt(Val(DatePart(DateInterval.Day, ldtStartdate)) - 1)
                ldtStartdate = DateAdd(DateInterval.Day, -1 * lintNooffiles, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Month, 1, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Day, -1, ldtEndDate)
                larrTodayDate = DateAdd(DateInterval.Month, -1, ldtStartdate)
                ldtStartdate = CDate(larrTodayDate.ToString)
            Case "LAST 3 MONTHS"
                ' Same as LAST 2 MONTHS, but the start goes back two further months, giving three
                ' whole months. On 17 May the range is 1 February to 30 April.
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtStartdate = CDate(larrTodayDate.ToString)
                larrTodayDate = DateAdd(DateInterval.Month, -1, Now)
                ldtEndDate = CDate(larrTodayDate.ToString)
                lintNooffiles = CInt(Val(DatePart(DateInterval.Day, ldtStartdate)) - 1)
                ldtStartdate = DateAdd(DateInterval.Day, -1 * lintNooffiles, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Month, 1, ldtStartdate)
                ldtEndDate = DateAdd(DateInterval.Day, -1, ldtEndDate)
                larrTodayDate = DateAdd(DateInterval.Month, -2, ldtStartdate)
                ldtStartdate = CDate(larrTodayDate.ToString)
            Case "CUSTOM"
                ' Only CUSTOM opens the date panels and calendars. The range is read from the
                ' dropdowns as they stand, so the write-back below reselects the same values.
                pnlDateFrom.Enabled = True
                pnlDateTo.Enabled = True
                ImgCalendarFrom.Visible = True
                ImgCalendarTo.Visible = True
                ldtStartdate = CDate(gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue))
                ldtEndDate = CDate(gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue))
        End Select
        ' Copies the computed range into the dropdowns for every case but ALL. Setting a
        ' SelectedValue that is not among a list's items throws, so the year lists must contain
        ' every year these cases can produce.
        If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            ddDayFrom.SelectedValue = ldtStartdate.Day
            ddMonthFrom.SelectedValue = ldtStartdate.Month
            ddYearFrom.SelectedValue = ldtStartdate.Year
            ddDayTo.SelectedValue = ldtEndDate.Day
            ddMonthTo.SelectedValue = ldtEndDate.Month
            ddYearTo.SelectedValue = ldtEndDate.Year
        End If
    End Sub

    ''' <summary>
    ''' Attaches client behaviour to the range boxes, memo areas and action buttons. The
    ''' autocomplete calls name 'PTOReviewTableAjax', the same session key fp_FillDD fills with the
    ''' lookup table, so the two must stay in step.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        ' Typing a '[' clears the box before the lookup runs.
        txtFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOReviewTableAjax',true)")
        txtFrom.Attributes.Add("autocomplete", "off")
        txtFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtFrom')")
        txtTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOReviewTableAjax',true)")
        txtTo.Attributes.Add("autocomplete", "off")
        txtTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtTo')")
        ' Reject asks for confirmation through PTORejectMessageConfirm; a false return cancels the
        ' postback.
        cmdReject.Attributes.Add("onclick", "Javascript:return PTORejectMessageConfirm();")
        lnkReject.Attributes.Add("onclick", "Javascript:return PTORejectMessageConfirm();")
        txtAreaPTORequest.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTORequest.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtAreaPTOApproval.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTOApproval.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' Both delete controls first look at the disabled state of the cmdDelete element. While it
        ' is disabled a click does nothing; otherwise the user must confirm.
        cmdDelete.Attributes.Add("onclick", "Javascript:if(document.getElementById('cmdDelete').disabled==true){return false;} else{ return confirm('Are you sure you want to delete the PTO Request(s)?');}")
        lnkDelete.Attributes.Add("onclick", "Javascript:if(document.getElementById('cmdDelete').disabled==true){return false;} else{ return confirm('Are you sure you want to delete the PTO Request(s)?');}")

    End Sub
    ''' <summary>
    ''' Builds the lookup query behind the From/To autocomplete and list pickers for the current
    ''' view-by choice, and stores its result in Session("PTOReviewTableAjax"). It also points both
    ''' picker icons at frmList with that choice's object type and box number. Each branch returns
    ''' the same two columns: the code as ProjectID and "code |. name" as ID.
    ''' </summary>
    Private Sub fp_FillDD()
        Dim lstrSelect As String
        Dim lintObjectType As Integer
        Dim lintTextBoxNo As Integer

        lstrSelect = ""
        ' Any failure is swallowed; the session then keeps whatever lookup table it held before.
        Try
            Select Case ddViewBy.SelectedIndex
                Case 0
                    ' SQL providers concatenate with + and wrap the name in coalesce, so a null
                    ' name still yields the code. The other branch uses the & operator.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lstrSelect = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lstrSelect = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lstrSelect = lstrSelect & " FROM Employee WHERE Status = 'Active';"

                    ' lintObjectType and lintTextBoxNo are only passed on to frmList in the query
                    ' strings below.
                    lintObjectType = 2
                    lintTextBoxNo = 1
                Case 1
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lstrSelect = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lstrSelect = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lstrSelect = lstrSelect & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"

                    lintObjectType = 1
                    lintTextBoxNo = 0
                Case 2
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lstrSelect = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                    Else
                        lstrSelect = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End If
                    lstrSelect = lstrSelect & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"

                    lintObjectType = 1
                    lintTextBoxNo = 2
                Case 3
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lstrSelect = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        lstrSelect = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If
                    lstrSelect = lstrSelect & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"

                    lintObjectType = 6
                    lintTextBoxNo = 0
                Case 4
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        lstrSelect = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                    Else
                        lstrSelect = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                    End If
                    lstrSelect = lstrSelect & " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"

                    lintObjectType = 26
                    lintTextBoxNo = 0

            End Select
            ' Both boxes open the same popup; only reqtextbxName differs, txtFrom here and txtTo
            ' on the next line.
            imgListFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & lintObjectType & "&ReqObj=" & lintTextBoxNo & "&reqtextbxName=txtFrom&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgListTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & lintObjectType & "&ReqObj=" & lintTextBoxNo & "&reqtextbxName=txtTo&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            Session("PTOReviewTableAjax") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lstrSelect, 1, 10, CInt(Session("MaximumRecords")), True)

        Catch ex As Exception
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' A range typed for one view (employee codes) does not fit another (group codes), so both
    ''' boxes are cleared before the lookup is rebuilt for the new view.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        txtFrom.Text = ""
        txtTo.Text = ""
        Call fp_FillDD()
        txtFrom.Focus()

    End Sub
    ''' <summary>
    ''' Rebuilds the grid for one page. The WHERE text is assembled after "(DateRequested BETWEEN"
    ''' in this order: the date range with its closing parenthesis, the status criteria, then the
    ''' row scope. The same tail feeds a count query for the pager and the page query with the sort.
    ''' Defaults give page 0 of 15 rows, newest request first; pSortField must carry its own ORDER
    ''' BY.
    ''' </summary>
    Private Sub fp_BindGrid(Optional ByVal pCurrentPage As Int16 = 0, Optional ByVal pPageSize As Int16 = 15, Optional ByVal pSortField As String = " ORDER BY DateRequested DESC;")
        Dim lstrSelectSQL As String
        Dim lstrCriteria As String

        Dim ldtTable As DataTable = New DataTable
        Dim lstrFromDate As String
        Dim lstrToDate As String

        lstrCriteria = ""
        ' The dropdowns set by fp_FillDatedd are the only source of the date range.
        lstrFromDate = gf_ConvertDateToString(ddDayFrom.SelectedValue, ddMonthFrom.SelectedValue, ddYearFrom.SelectedValue)
        lstrToDate = gf_ConvertDateToString(ddDayTo.SelectedValue, ddMonthTo.SelectedValue, ddYearTo.SelectedValue)
        Try
            lstrSelectSQL = ""
            ' Jet needs #...# around date literals; other providers get quoted strings. The
            ' closing parenthesis matches the one opened in "(DateRequested BETWEEN".
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                lstrSelectSQL = "#" & MakeUSDATE(CDate(lstrFromDate), False) & "# AND #" & MakeUSDATE(CDate(lstrToDate), False) & "#) "
            Else
                lstrSelectSQL = "'" & MakeUSDATE(CDate(lstrFromDate), False) & "' AND '" & MakeUSDATE(CDate(lstrToDate), False) & "') "
            End If

            ' Checked status boxes are joined with OR, so each one adds rows rather than narrowing
            ' them. With Approved and Rejected checked the text is "ApprovalStatus=2 OR
            ' ApprovalStatus=4".
            If chkApprovedOnly.Checked = True Then
                lstrCriteria = "ApprovalStatus=2"
            End If
            If chkUnApprovedOnly.Checked Then
                lstrCriteria = lstrCriteria & If(lstrCriteria.Trim = "", "ApprovalStatus<>2", " OR ApprovalStatus<>2")
            End If
            If chkSubmittedOnly.Checked Then
                lstrCriteria = lstrCriteria & If(lstrCriteria.Trim = "", "((ApprovalStatus IS NOT NULL) OR (ApprovalStatus > 0))", " OR ((ApprovalStatus IS NOT NULL) OR (ApprovalStatus > 0))")
            End If
            If chkRejectedOnly.Checked Then
                lstrCriteria = lstrCriteria & If(lstrCriteria.Trim = "", "ApprovalStatus=4", " OR ApprovalStatus=4")
            End If
            ' With no box checked, every row that has a status is shown.
            If lstrCriteria.Trim = "" Then
                lstrCriteria = "(ApprovalStatus IS NOT NULL) OR (ApprovalStatus > 0)"
            End If
            lstrSelectSQL = lstrSelectSQL & " AND (" & lstrCriteria & ")"

            ' Row scope follows the flags from fp_getUserSecurityPTO. Without the all-employees
            ' right the user sees their own requests. The manager right adds those of employees
            ' whose EmpManager is the user. With the all-employees right, rows are limited to the
            ' IDs from ff_GetEmpQuery plus any SUPERVISOR rows. Single quotes in the user ID are
            ' doubled for the literal.
            If ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
                If ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True Then
                    lstrSelectSQL = lstrSelectSQL + ("AND ((PTORequests.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') OR PTORequests.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Replace(Session("gs_UserID"), "'", "''") & "')) ")
                Else
                    lstrSelectSQL = lstrSelectSQL + ("AND (PTORequests.EmployeeID = '" & Replace(Session("gs_UserID"), "'", "''") & "') ")
                End If
            Else
                lstrSelectSQL = lstrSelectSQL + "AND (PTORequests.EmployeeID IN (" & ff_GetEmpQuery() & ") or PTORequests.EmployeeID='SUPERVISOR') "

            End If
            Dim lvntTest As Object
            ' The count becomes VirtualItemCount, giving the pager the total row count while only
            ' one page of rows is loaded below. An empty result counts as zero.
            lvntTest = gf_ExecuteQueryScalar("SELECT count(*) FROM PTORequests WHERE (DateRequested BETWEEN " + lstrSelectSQL, CType(Session("cnGlobal"), OleDbConnection))
            If lvntTest <> "" Then
                gridPTOReview.VirtualItemCount = CInt(lvntTest)
            Else
                gridPTOReview.VirtualItemCount = 0
            End If
            gridPTOReview.CurrentPageIndex = pCurrentPage
            lstrSelectSQL = "SELECT * FROM PTORequests WHERE (DateRequested BETWEEN " + lstrSelectSQL + pSortField

            ' The page index and size go to gf_GetDataTable together with the session's
            ' MaximumRecords limit.
            ldtTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), lstrSelectSQL, pCurrentPage, pPageSize, CInt(Session("MaximumRecords")), False)
            gridPTOReview.DataSource = ldtTable
            gridPTOReview.DataBind()

            ' After a rebind no memos are shown: Delete is disabled and both memo areas are
            ' emptied until a row is selected again.
            cmdDelete.Enabled = False
            txtAreaPTOApproval.Value = ""
            txtAreaPTORequest.Value = ""
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Returns the subquery of employee IDs that fp_BindGrid puts inside IN(...) when the user may
    ''' see all employees. If the From or To box is empty, no range is applied. Otherwise the typed
    ''' codes bound EmployeeID for views 0–2, or EGID for views 3–4. For views 3 and 4 an empty
    ''' range falls back to all employees. Quotes in the typed codes are doubled.
    ''' </summary>
    Private Function ff_GetEmpQuery() As String
        Dim strSelect As String

        strSelect = "Select EmployeeID from Employee"
        Try

            Select Case ddViewBy.SelectedIndex
                Case 0
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        strSelect = "SELECT EmployeeID  FROM Employee "
                    Else
                        strSelect = "SELECT EmployeeID FROM Employee where EmployeeID Between '" + txtFrom.Text.Trim.Replace("'", "''") + "' AND '" + txtTo.Text.Trim.Replace("'", "''") + "'"
                    End If
                Case 1
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        strSelect = "SELECT EmployeeID FROM Employee where isSub=0"
                    Else
                        strSelect = "SELECT EmployeeID  FROM Employee where EmployeeID Between '" + txtFrom.Text.Trim.Replace("'", "''") + "' AND '" + txtTo.Text.Trim.Replace("'", "''") + "' AND isSub=0"
                    End If

                Case 2
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        strSelect = "SELECT EmployeeID FROM Employee where isSub=-1"
                    Else
                        strSelect = "SELECT EmployeeID   FROM Employee where EmployeeID Between '" + txtFrom.Text.Trim.Replace("'", "''") + "' AND '" + txtTo.Text.Trim.Replace("'", "''") + "' AND isSub=-1"
                    End If

                Case 3
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        strSelect = "SELECT EmployeeID  FROM Employee"
                    Else
                        ' The group join can list an employee once per matching group, so DISTINCT
                        ' keeps each ID once. Members are also limited by IsSub: 0 for view 3,
                        ' nonzero for view 4.
                        strSelect = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN employeeGroupDetail ON  employeeGroupDetail.EmployeeID=Employee.EmployeeID  WHERE EGID between '" + txtFrom.Text.Trim.Replace("'", "''") + "' AND '" + txtTo.Text.Trim.Replace("'", "''") + "' AND Employee.IsSub=0"
                    End If


                Case 4
                    If txtFrom.Text.Trim = "" Or txtTo.Text.Trim = "" Then
                        strSelect = "SELECT EmployeeID  FROM Employee"
                    Else
                        strSelect = "SELECT Distinct Employee.EmployeeID FROM Employee LEFT JOIN EmployeeGroupDetail ON  EmployeeGroupDetail.EmployeeID=Employee.EmployeeID  WHERE EGID between '" + txtFrom.Text.Trim.Replace("'", "''") + "' AND '" + txtTo.Text.Trim.Replace("'", "''") + "' AND Employee.IsSub<>0"
                    End If
            End Select

            Return strSelect
        Catch ex As Exception

        End Try

        Return strSelect
    End Function
    ''' <summary>
    ''' Reads the PTO permission flags into ViewState, where they persist across postbacks because
    ''' Page_Load calls this only on the first request. All six flags start True and are cleared
    ''' only when security is on and the user is not SUPERVISOR. The settings string is
    ''' pipe-separated single digits, read at every second character into up to seven slots.
    ''' </summary>
    Private Function fp_getUserSecurityPTO() As Boolean
        Dim lstrAllowedFields As String
        Dim larrAllowedFields() As Byte
        Dim liRowCount, liIndex As Int16

        ReDim larrAllowedFields(6)

        ViewState("giPTO_AllowRead") = True
        ViewState("giPTO_AllowUpdateDelete") = True
        ViewState("giPTO_AllowPrint") = True
        ViewState("giPTO_AllowApproveReject") = True
        ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True
        ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True
        For liRowCount = 0 To 6
            ' Unread slots default to allowed; under Option Strict Off the string "1" converts to
            ' the byte 1.
            larrAllowedFields(liRowCount) = "1"
        Next
        lstrAllowedFields = gf_GetSecuritySettings(49, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True)
        ' An empty field shows up as "||" and is filled with "1", meaning allowed. Each pass
        ' replaces non-overlapping pairs, so repeating it fills runs of empty fields: "1|||0"
        ' becomes "1|1||0" after one pass and "1|1|1|0" after two.
        lstrAllowedFields = lstrAllowedFields.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        liIndex = 0
        ' Fields are one character wide, so stepping by 2 lands on each digit: "1|0|1" puts 1, 0
        ' and 1 into slots 0–2.
        For liRowCount = 0 To Len(Trim(lstrAllowedFields)) - 1 Step 2
            Try
                larrAllowedFields(liIndex) = CByte(lstrAllowedFields.Substring(liRowCount, 1))
            Catch
                ' do nothing. Because out of bounds exception occurred when 1|0|1|0|1)
            End Try
            liIndex = liIndex + 1
        Next liRowCount
        ' A zero byte compares equal to False, so a 0 digit removes the matching right. The slots
        ' are: 0 read, 1 update/delete, 2 print, 3 approve/reject, 4 all employees' data, 5
        ' employees the user manages.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            If larrAllowedFields(0) = False Then
                ViewState("giPTO_AllowRead") = False
            End If
            If larrAllowedFields(1) = False Then
                ViewState("giPTO_AllowUpdateDelete") = False
            End If
            If larrAllowedFields(2) = False Then
                ViewState("giPTO_AllowPrint") = False
            End If
            If larrAllowedFields(3) = False Then
                ViewState("giPTO_AllowApproveReject") = False
            End If
            If larrAllowedFields(4) = False Then
                ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False
            End If
            If larrAllowedFields(5) = False Then
                ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False
            End If
        End If

    End Function
    ''' <summary>
    ''' Applies the ViewState flags to the page. With no read right, the response ends with the
    ''' permission message. The other flags disable both the image button and the link form of each
    ''' action. Unapprove is disabled when either approve/reject or update/delete is denied.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If ViewState("giPTO_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If ViewState("giPTO_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
        If ViewState("giPTO_AllowApproveReject") = False Then
            cmdReject.Enabled = False
            lnkReject.Enabled = False
            cmdApprove.Enabled = False
            lnkApprove.Enabled = False
            cmdUnapprove.Enabled = False
            lnkUnapprove.Enabled = False
        End If
        If ViewState("giPTO_AllowUpdateDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUnapprove.Enabled = False
            lnkUnapprove.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Rebinds from the first page with the default sort and hides the report list, so the next
    ''' Print click shows the list again instead of opening a report.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        Call fp_BindGrid()
        lstReporttypes.Visible = False
    End Sub
    ''' <summary>
    ''' Only resets the date dropdowns; the grid keeps its rows until Refresh rebinds it.
    ''' </summary>
    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        Call fp_FillDatedd()
        ddPTOPeriod.Focus()
    End Sub
    Protected Sub cmdApprove_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_ApprovePTO()
    End Sub
    ''' <summary>
    ''' For each checked row on the current page, sets ApprovalStatus to 2 and ApprovedBy to the
    ''' current user. If that employee's notify setting is on, it also emails them from the
    ''' configured outgoing address. The PTOID in the first cell is written as '{guid}' for SQL and
    ''' as a Jet {guid {...}} literal otherwise. An exception stops the loop with earlier rows
    ''' already updated, but the grid is still rebound on the current page.
    ''' </summary>
    Protected Sub fp_ApprovePTO()
        Dim lstrCreateSQl As String
        Try

            Dim lstrEmpEmail As String
            Dim strEmailAddress As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
            Dim lstrNotifySetting As String
            lstrCreateSQl = ""

            For lintCount As Integer = 0 To gridPTOReview.Items.Count - 1
                If CType(gridPTOReview.Items.Item(lintCount).Cells(1).FindControl("chkSelect"), CheckBox).Checked Then
                    lstrCreateSQl = "UPDATE PTORequests SET ApprovalStatus = 2, ApprovedBy='" & Replace(Session("gs_UserID"), "'", "''") & "'"
                    If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
                        lstrCreateSQl = lstrCreateSQl + " WHERE PTOID ='{" + gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim() + "}'"
                    Else
                        lstrCreateSQl = lstrCreateSQl + " WHERE PTOID = {guid {" + gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim() + "}}"
                    End If
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrCreateSQl)

                    ' The setting name is built from the employee code in the fifth cell. For E01
                    ' it is "E01_NOTIFY_PTOAPPREJ_VIA_EMAIL", read with a default of "0", which
                    ' converts to False.
                    lstrNotifySetting = gridPTOReview.Items.Item(lintCount).Cells(4).Text.Trim().ToUpper() & "_NOTIFY_PTOAPPREJ_VIA_EMAIL"
                    If CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), lstrNotifySetting, "0", False, ""), Boolean) Then
                        lstrEmpEmail = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & gridPTOReview.Items.Item(lintCount).Cells(4).Text.Trim() & "';", CType(Session("cnGlobal"), OleDbConnection))
                        ' No email is sent when the lookup returns an empty address.
                        If lstrEmpEmail <> "" Then
                            Dim retMail As Object
                            retMail = gf_SendEmail(lstrEmpEmail, "", strEmailAddress, Session("gs_UserID") & " has approved your Personal Time Off request", Session("gs_UserID") & " has approved your Personal Time Off request")
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        Call fp_BindGrid(gridPTOReview.CurrentPageIndex)
    End Sub
    ''' <summary>
    ''' Runs for each grid row as it binds. For the header and each data row it wires the select
    ''' checkboxes to enable the delete controls on the client. This happens only if ViewState
    ''' allows update/delete, because that flag is written into the script as true or false. The
    ''' approval code in the thirteenth cell sets the status icon's tooltip: 1 Submitted, 2
    ''' Approved, 3 Forward, 4 Rejected.
    ''' </summary>
    Protected Sub gridPTOReview_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridPTOReview.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            If Not (CType(e.Item.FindControl("chkSelectHeader"), CheckBox) Is Nothing) Then
                ' Unchecking the header always disables both delete controls; checking it enables
                ' them only when deletion is allowed.
                CType(e.Item.FindControl("chkSelectHeader"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" + CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID + "','chkSelect','gridPTOReview',3);if(document.getElementById('" + CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID + "').checked==true){document.getElementById('cmdDelete').disabled=" & (Not ViewState("giPTO_AllowUpdateDelete")).ToString().ToLower() & ";document.getElementById('lnkDelete').disabled=" & (Not ViewState("giPTO_AllowUpdateDelete")).ToString().ToLower() & ";} else {document.getElementById('cmdDelete').disabled=true;document.getElementById('lnkDelete').disabled=true;}")
            End If
        End If

        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If Not (CType(e.Item.FindControl("chkSelect"), CheckBox) Is Nothing) Then
                ' A row box can only enable the delete controls; unchecking it leaves them as they
                ' are.
                CType(e.Item.FindControl("chkSelect"), CheckBox).Attributes.Add("onclick", "javascript:if(document.getElementById('" + CType(e.Item.FindControl("chkSelect"), CheckBox).ClientID + "').checked==true){document.getElementById('cmdDelete').disabled=" & (Not ViewState("giPTO_AllowUpdateDelete")).ToString().ToLower() & ";document.getElementById('lnkDelete').disabled=" & (Not ViewState("giPTO_AllowUpdateDelete")).ToString().ToLower() & ";}")
            End If
            If Not (CType(e.Item.FindControl("imgStatusButton"), ImageButton) Is Nothing) Then
                If e.Item.Cells(12).Text = "1" Then
                    CType(e.Item.FindControl("imgStatusButton"), ImageButton).ToolTip = "Submitted"
                ElseIf (e.Item.Cells(12).Text = "2") Then
                    CType(e.Item.FindControl("imgStatusButton"), ImageButton).ToolTip = "Approved"
                ElseIf (e.Item.Cells(12).Text = "3") Then
                    CType(e.Item.FindControl("imgStatusButton"), ImageButton).ToolTip = "Forward"
                ElseIf (e.Item.Cells(12).Text = "4") Then
                    CType(e.Item.FindControl("imgStatusButton"), ImageButton).ToolTip = "Rejected"
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Paging rebinds with the default sort, so a column sort chosen earlier is dropped when the
    ''' page changes.
    ''' </summary>
    Protected Sub gridPTOReview_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridPTOReview.PageIndexChanged
        Try
            gridPTOReview.CurrentPageIndex = e.NewPageIndex
            Call fp_BindGrid(e.NewPageIndex)
            gridPTOReview.SelectedIndex = 0
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Loads the request and admin memos of the clicked row into the two text areas, converting
    ''' them from RTF with CRTF2Text. It then checks that row's box and enables Delete as far as the
    ''' update/delete flag allows. The reader runs on the session connection and is closed before
    ''' the command is disposed.
    ''' </summary>
    Protected Sub gridPTOReview_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridPTOReview.SelectedIndexChanged

        Dim lstrSQL As String
        Dim lcmdCommand As OleDbCommand = Nothing
        Dim lrdrReader As OleDbDataReader = Nothing


        lstrSQL = ""
        txtAreaPTORequest.Value = ""
        txtAreaPTOApproval.Value = ""

        Try
            ' The key literal is chosen per provider as in the update methods: Jet {guid {...}},
            ' otherwise '{...}'.
            lstrSQL = "SELECT RequestMemo, AdminMemo FROM PTORequests WHERE PTOID = "

            If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                lstrSQL = lstrSQL & "{guid {" + gridPTOReview.SelectedItem.Cells(0).Text.Trim() + "}}"
            Else
                lstrSQL = lstrSQL & "'{" + gridPTOReview.SelectedItem.Cells(0).Text.Trim() + "}'"
            End If

            lcmdCommand = New OleDbCommand(lstrSQL, CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection))

            lrdrReader = lcmdCommand.ExecuteReader()

            If (lrdrReader.HasRows) Then
                lrdrReader.Read()

                ' A null memo leaves its area empty, as cleared above.
                If Not IsDBNull(lrdrReader("RequestMemo")) Then
                    txtAreaPTORequest.Value = CRTF2Text(lrdrReader("RequestMemo"))
                End If

                If Not IsDBNull(lrdrReader("AdminMemo")) Then
                    txtAreaPTOApproval.Value = CRTF2Text(lrdrReader("AdminMemo"))
                End If
            End If

            lrdrReader.Close()
            lrdrReader = Nothing
            lcmdCommand.Dispose()

            CType(gridPTOReview.SelectedItem.Cells(2).FindControl("chkSelect"), CheckBox).Checked = True

            cmdDelete.Enabled = ViewState("giPTO_AllowUpdateDelete")
            lnkDelete.Enabled = ViewState("giPTO_AllowUpdateDelete")
        Catch ex As Exception
        End Try
    End Sub
    Protected Sub cmdReject_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReject.Click
        fp_RejectPTORequest()
    End Sub
    ''' <summary>
    ''' Rejects the checked rows whose status is 1 or 3 by setting ApprovalStatus to 4 and
    ''' ApprovedBy, with the same per-employee email rule as approval. The employee codes of all
    ''' checked rows, whatever their status, are collected with commas. When HiddenMessage is 1, the
    ''' flag is reset, the list is stored in Session("pSubmittedBy"), and the parent frame is sent
    ''' to the message compose page.
    ''' </summary>
    Protected Sub fp_RejectPTORequest()

        Dim lstrCreateSQL As String
        Dim StrSubmittedBy As String
        Dim lstrNotifySetting As String
        lstrCreateSQL = ""
        StrSubmittedBy = ""
        Dim lstrEmpEmail As String
        Dim strEmailAddress As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")

        Try
            For intCount As Integer = 0 To gridPTOReview.Items.Count - 1
                If (CType(gridPTOReview.Items.Item(intCount).Cells(1).FindControl("chkSelect"), CheckBox).Checked AndAlso Not IsDBNull(gridPTOReview.Items.Item(intCount).Cells(12).Text.Trim())) Then
                    StrSubmittedBy = StrSubmittedBy & gridPTOReview.Items.Item(intCount).Cells(4).Text.Trim() & ","

                    ' The cell text is compared with the numbers 1 and 3 through late-bound
                    ' conversion, so only submitted or forwarded requests change. Approved or
                    ' already rejected rows are left as they are.
                    If (gridPTOReview.Items.Item(intCount).Cells(12).Text.Trim() = 1 Or gridPTOReview.Items.Item(intCount).Cells(12).Text.Trim() = 3) Then
                        lstrCreateSQL = "UPDATE PTORequests SET ApprovalStatus = 4, ApprovedBy='" & Replace(Session("gs_UserID"), "'", "''") & "'"
                        If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
                            lstrCreateSQL = lstrCreateSQL + " WHERE PTOID ='{" + gridPTOReview.Items.Item(intCount).Cells(0).Text.Trim() + "}'"
                        Else
                            lstrCreateSQL = lstrCreateSQL + " WHERE PTOID = {guid {" + gridPTOReview.Items.Item(intCount).Cells(0).Text.Trim() + "}}"
                        End If
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrCreateSQL)

                        lstrNotifySetting = gridPTOReview.Items.Item(intCount).Cells(4).Text.Trim().ToUpper() & "_NOTIFY_PTOAPPREJ_VIA_EMAIL"
                        If CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), lstrNotifySetting, "0", False, ""), Boolean) Then
                            lstrEmpEmail = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & gridPTOReview.Items.Item(intCount).Cells(4).Text.Trim() & "';", CType(Session("cnGlobal"), OleDbConnection))
                            If lstrEmpEmail <> "" Then
                                Dim retMail As Object
                                retMail = gf_SendEmail(lstrEmpEmail, "", strEmailAddress, Session("gs_UserID") & " has rejected your Personal Time Off request", Session("gs_UserID") & " has rejected your Personal Time Off request")
                            End If
                        End If
                    End If
                End If
            Next

            ' HiddenMessage is compared with 1 through late-bound conversion and set back to 0
            ' before the redirect is registered.
            If HiddenMessage.Value = 1 Then
                HiddenMessage.Value = 0
                If StrSubmittedBy <> "" Then
                    ' Drops the trailing comma, so "E01,E02," becomes "E01,E02".
                    StrSubmittedBy = StrSubmittedBy.Remove(StrSubmittedBy.Length - 1, 1)
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "MyWin", "<SCRIPT LANGUAGE=JAVASCRIPT>parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=PTOREVIEW&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';</SCRIPT>")
                    Session("pSubmittedBy") = StrSubmittedBy
                End If
            End If
        Catch ex As Exception
        End Try
        Call fp_BindGrid(gridPTOReview.CurrentPageIndex)
    End Sub


    Protected Sub cmdUnapprove_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUnapprove.Click
        fp_UnapprovePTORequest()
    End Sub
    ''' <summary>
    ''' Returns every checked row on the current page to status 1 and records the current user in
    ''' ApprovedBy, whatever the previous status, then rebinds the same page.
    ''' </summary>
    Protected Sub fp_UnapprovePTORequest()

        Dim lstrCreateSQL As String
        lstrCreateSQL = ""

        Try
            For lintCount As Integer = 0 To gridPTOReview.Items.Count - 1
                If CType(gridPTOReview.Items.Item(lintCount).Cells(1).FindControl("chkSelect"), CheckBox).Checked Then
                    lstrCreateSQL = "UPDATE PTORequests SET ApprovalStatus = 1, ApprovedBy='" & Replace(Session("gs_UserID"), "'", "''") & "'"
                    If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
                        lstrCreateSQL = lstrCreateSQL + " WHERE PTOID ='{" + gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim() + "}'"

                    Else
                        lstrCreateSQL = lstrCreateSQL + " WHERE PTOID = {guid {" + gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim() + "}}"

                    End If
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrCreateSQL)
                End If
            Next
        Catch ex As Exception
        End Try
        Call fp_BindGrid(gridPTOReview.CurrentPageIndex)

    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_UpdatePTO()
    End Sub
    ''' <summary>
    ''' Saves both memo areas to the selected row only; with no row selected (SelectedIndex -1)
    ''' nothing happens. The texts pass through gf_CleanString before being quoted, and the change
    ''' is logged with the row's employee code.
    ''' </summary>
    Protected Sub fp_UpdatePTO()

        Dim lstrCreateSQL As String
        lstrCreateSQL = ""

        Try
            If gridPTOReview.SelectedIndex <> -1 Then
                lstrCreateSQL = "UPDATE PTORequests SET RequestMemo='" & gf_CleanString(txtAreaPTORequest.Value.Trim) & "',"
                lstrCreateSQL = lstrCreateSQL & " AdminMemo='" & gf_CleanString(txtAreaPTOApproval.Value.Trim) & "' "
                If (Session("gs_DataProvider").ToString.ToUpper = "SQL") Then
                    lstrCreateSQL = lstrCreateSQL + " WHERE PTOID ='{" + gridPTOReview.SelectedItem.Cells(0).Text.Trim() + "}'"
                Else
                    lstrCreateSQL = lstrCreateSQL + " WHERE PTOID = {guid {" + gridPTOReview.SelectedItem.Cells(0).Text.Trim() + "}}"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrCreateSQL)
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Activity", "Modify", gridPTOReview.SelectedItem.Cells(4).Text.Trim)
            End If

        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeletePTORequest()
    End Sub
    ''' <summary>
    ''' Deletes all checked rows on the current page in one DELETE ... IN statement, after removing
    ''' each row's attached files. Jet keys use {guid {...}} literals; other providers use the bare
    ''' key in quotes, without the braces the update methods add. With no checked rows a prompt is
    ''' shown instead of running SQL. Otherwise the count is reported and the grid returns to page
    ''' 0.
    ''' </summary>
    Protected Sub fp_DeletePTORequest()
        Dim lstrPTOIDS As String = ""
        Dim lintDeleteCount As Integer
        Dim lstrSQL As String
        Dim lintCount As Integer
        lintDeleteCount = 0
        For lintCount = 0 To gridPTOReview.Items.Count - 1
            If CType(gridPTOReview.Items.Item(lintCount).Cells(2).FindControl("chkSelect"), CheckBox).Checked Then
                If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                    lstrPTOIDS = lstrPTOIDS & "{guid {" & gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim & "}}, "
                Else
                    lstrPTOIDS = lstrPTOIDS & "'" & gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim & "', "
                End If
                lintDeleteCount = lintDeleteCount + 1
                gp_DeleteAttachedFiles(gridPTOReview.Items.Item(lintCount).Cells(0).Text.Trim, "PTORequests", ControlHoursChecker.FileAttachmentEntryType.PTO)
            End If
        Next lintCount
        If lintDeleteCount > 0 Then

            ' Cuts at the last comma to drop the trailing ", ", so "'a', 'b', " becomes "'a',
            ' 'b'".
            lstrPTOIDS = lstrPTOIDS.Substring(0, lstrPTOIDS.LastIndexOf(","))
            lstrSQL = "DELETE FROM PTORequests WHERE PTOID IN(" & lstrPTOIDS & ")"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lstrSQL)
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" & lintDeleteCount & " record(s) deleted successfully.'); </script>")
            Call fp_BindGrid()
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select message(s) '); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Opens the PTO request page in a new browser window through a client script block.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('../wbFrmMain.aspx?pageName=ptorequest','_blank','');</script>")
    End Sub

    ''' <summary>
    ''' Closing happens on the client through LogoutNavigator.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOReview), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('../wbFrmMain.aspx?pageName=ptorequest','_blank','');</script>")
    End Sub

    ''' <summary>
    ''' Each link handler below calls the same routine as its image-button twin, so the two forms of
    ''' every action behave alike.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_UpdatePTO()
    End Sub
    Protected Sub lnkApprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        Call fp_ApprovePTO()
    End Sub
    Protected Sub lnkReject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReject.Click
        Call fp_RejectPTORequest()
    End Sub
    Protected Sub lnkUnapprove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUnapprove.Click
        Call fp_UnapprovePTORequest()
    End Sub
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        Call fp_DeletePTORequest()
    End Sub
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        Call fp_BindGrid()
        lstReporttypes.Visible = False
    End Sub
    ''' <summary>
    ''' Clicking the column sorted last flips its order between ASC and DESC; any other column
    ''' starts ASC. The resulting ORDER BY clause ends in a semicolon, as fp_BindGrid expects, and
    ''' is applied to the current page with 15 rows.
    ''' </summary>
    Protected Sub gridPTOReview_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridPTOReview.SortCommand
        Dim lstrSortSQL As String = ""

        If ViewState("fs_LastSortField_PTO") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_PTO") = "ASC" Then
                lstrSortSQL = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder_PTO") = "DESC"
            Else
                lstrSortSQL = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder_PTO") = "ASC"
            End If
        Else
            lstrSortSQL = e.SortExpression.ToString & " ASC"
        End If

        ViewState("fs_LastSortField_PTO") = e.SortExpression.ToString
        lstrSortSQL = " ORDER BY " & lstrSortSQL & ";"
        fp_BindGrid(gridPTOReview.CurrentPageIndex, 15, lstrSortSQL)
    End Sub
    ''' <summary>
    ''' Runs only with the print right. The report list works as a toggle. While it is hidden, a
    ''' call only shows it. While it is visible, the named report (or the list's selection when none
    ''' is passed) is opened and the list is hidden again.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        If ViewState("giPTO_AllowPrint") = False Then Exit Sub

        If ls_report = "" Then ls_report = lstReporttypes.SelectedValue.Trim()

        ' The typed codes are stored in the session before gp_OpenReport, which receives the whole
        ' Session.
        Session("PTOReviewFromID") = txtFrom.Text.Trim()
        Session("PTOReviewToID") = txtTo.Text.Trim()

        ' AppendFormula is True when either box has text, and is forced back to False for the
        ' group views 3 and 4.
        If txtFrom.Text.Trim = "" And txtTo.Text.Trim = "" Then
            Session("PTOReview_AppendFormula") = False
        Else
            Session("PTOReview_AppendFormula") = True
        End If

        If ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 4 Then
            Session("PTOReview_AppendFormula") = False
        End If

        If lstReporttypes.Visible = True Then

            gp_OpenReport(ls_report, Session, Me.Page, True, False)
        End If

        lstReporttypes.Visible = Not lstReporttypes.Visible

    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Call fp_PrintReport()
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Call fp_PrintReport()
    End Sub

    Protected Sub txtFrom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFrom.TextChanged
        txtFrom.Focus()
    End Sub

    Protected Sub txtTo_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtTo.TextChanged
        txtTo.Focus()
    End Sub
End Class
