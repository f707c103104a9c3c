' Code-behind for a week-at-a-time time entry page: a grid of entries for the employee or vendor
' chosen in the view-by list, plus refresh, save and print actions. The first load checks the
' session and permission, builds the employee filter, loads active employee, vendor, project and
' activity lookup tables into session for AJAX lookups, and fills the grid from a table kept in
' ViewState. Later postbacks restore that table and send events raised inside grid rows to
' gridPostBack. Refresh and print both work from the week that GetDateFilter derives from the date
' dropdowns and the session's first day of week.
#Region "Imports"
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RenneLin
Imports RenneLin.AJAXEngine

#End Region

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " Page Load Event "

    Protected WithEvents lnkRefresh As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlSelection As System.Web.UI.WebControls.Panel

    Protected WithEvents gridTESimple As System.Web.UI.WebControls.GridView
    Protected WithEvents lstProject As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lstActivity As System.Web.UI.WebControls.LinkButton
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOT As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents txtDecPlaces As System.Web.UI.WebControls.HiddenField
    Protected WithEvents HiddenF1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtBufferState As System.Web.UI.WebControls.HiddenField
    Protected WithEvents txtHiddenIsDirty As System.Web.UI.WebControls.HiddenField

    Protected WithEvents imgCloseShowTotalPanel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lblBillablePercentage As System.Web.UI.WebControls.Label
    Protected WithEvents lblBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblNonBillableHours As System.Web.UI.WebControls.Label
    Protected WithEvents lblTotHrs As System.Web.UI.WebControls.Label
    Protected WithEvents pnlTotal As System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Runs on every request; the block under Not IsPostBack sets up session state that the
    ''' refresh, save and grid handlers depend on later.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        Dim i As Integer = 0
        Dim s_DerivedTableName As String = ""
        Dim s_sqlCmd As String = ""
        Dim msg As String = ""
        Dim Filterchk As Boolean = False

        ' A session whose stored ID no longer matches the current session ID is treated as
        ' expired; Response.End stops all further processing of the request.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Users without the time card permission flag get only the permission message.
        If Session("MainSecurity_TC") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        'declare and populate the objGetDataTable with the required parameters for later use  
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            ' The provider name "JET" selects the Access database type; any other value is treated
            ' as SQL.
            obj_GetDataTable = New GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        '*******************************************
        '******** MIND THE DOUBLE POSTBACK *********
        '*******************************************
        Session("IS_FRMST_LOADED") = True

        Session("ViewBy") = Session("gs_Employee_CusLabels_0")

        'hidden field carries some variables from the backend to the frontend (asp -> JS) 
        txtDecPlaces.Value = Session("No_Decimals")

        ' Runs on postbacks too, so client-side variables are emitted on every render.
        gp_AddGlobalClientVar(Me.Page)

        If Not Page.IsPostBack Then
            ' Arms the flag that cmdRefresh_Click uses to let only the first Save of a duplicated
            ' IE postback through.
            Session("STC_IEDoublePostBackProblem") = True

            'Fill Simple Grid with initial data and Bind

            Session("AUTOFILL_SIMPLE_TC") = CBool(gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_TC", "1", True, Session("gs_UserID").ToUpper))

            ' Both autofill settings are read per user (upper-cased user ID), with defaults "1"
            ' and "10".
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper)

            ' The lookup tables are cleared here and reloaded further down, so tables from an
            ' earlier visit are not reused.
            Session("TcSTEmployeeTableAJAX") = Nothing
            Session("TcSTEmpVenTableAJAX") = Nothing
            Session("TcSTProjectTableAJAX") = Nothing
            Session("TcSTProjectNameTableAJAX") = Nothing
            Session("TcSTActivityTableAJAX") = Nothing

            DefineDataTable()
            ViewState.Add("CurrentTable", dtNew)
            ' Starts the grid with five blank rows (i = 0 to 4) in the table that was just stored
            ' in ViewState.
            For i = 0 To 4
                Dim dr As DataRow = dtNew.NewRow()
                dtNew.Rows.Add(dr)
            Next

            ' Column headers take the user-defined project and activity labels; the two BR tags
            ' pad every header to the same height.
            gridTESimple.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID" & " <BR><BR>"
            gridTESimple.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " Name" & " <BR><BR>"
            gridTESimple.Columns(2).HeaderText = Session("Activity_CustomLabel") & " ID" & " <BR><BR>"
            gridTESimple.Columns(3).HeaderText = "Description" & " <BR><BR>"

            chkMatchByName.Text = chkMatchByName.Text.Replace("Project", CStr(Session("gs_Project_CusLabels_0")))

            gridTESimple.DataSource = dtNew
            gridTESimple.DataBind()

            gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)
            Session("ReturnURL") = "TimeExpense\SimpleTE.aspx"

            'use user-defined labels
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")

            fp_GetTimeCardUserSecurity(Session("gs_UserID"))
            fp_SetTimeCardUserSecurity()
            fp_GetOtherSettings()
            fp_ControlAttributes()

            ' Users who may not see others' records are limited to their own entries, and managers
            ' with the manager right also see employees whose EmpManager is them. Quotes are
            ' doubled for the SQL literal, so an ID of O'Neil becomes 'O''Neil'. An empty filter
            ' allows all records.
            If Session("giTERUDNUrTEs") = False Then '' User can NOT see Records of others 
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') OR (EmployeeID IN ( SELECT EmployeeID FROM Employee WHERE Employee.EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) )"
                Else
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If


            Filterchk = chkFilters.Checked
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(Session("cnGlobal"), "MODULE_FRMTIMECARD_IGNORE_OT", "0", False, ""))

            ' Cleared before fp_GetLastUserInfo, so the project ID passed on below stays empty
            ' unless that call sets it.
            Session("TCST_CurrentProjectID") = ""
            Session("TCST_CurrentEmployeeID") = ""
            Session("TCST_CurrentActivityID") = ""

            fp_GetLastUserInfo()

            ' Only view-by options 0 and 2 use the text box value as the employee ID for the
            ' lookups.
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            End If

            obj_GetDataTable.CurrentProjectID = Session("TCST_CurrentProjectID")
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")

            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked ' the values CHECK status is driven by webconfig
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

            ' Lookups are capped at 1000 records when no maximum is stored in session.
            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control is re-evaluated only when a project ID from the query string is in
            ' session; otherwise any earlier UseProjectCtrl value, or False, is used.
            If Not Session("STC_TempProjectID_PC") Is Nothing Then 'STC_TempProjectID_PC is set from query-string
                Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString.Trim, Session("cnGlobal"))
            End If

            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
            obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

            Session("TcSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
            Session("TcSTEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

            ' ProjectFieldNames must be set before each project lookup: the ID-first form feeds
            ' the lookup by ID and the name-first form feeds the "ByProjectName" lookup, so
            ' swapping the order would mix up the two lists.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

            obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
            Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")

            Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

            ' Resets the last-used IDs and previous row and column so grid tracking starts fresh
            ' for this visit.
            Session("TCST_ReFillDDs") = True
            Session("TCST_LastProjectID") = ""
            Session("TCST_LastEmployeeID") = ""
            Session("TCST_LastActivityID") = ""
            Session("PreviousTEIDCol") = 0
            Session("PreviousRow") = 0

            ' From here to the end of Page_Load, runtime errors are skipped and execution
            ' continues with the next statement, including on first loads.
            On Error Resume Next
            If txtEmpProj.Text <> "" Then
                fp_Refresh()
            Else
                fp_FloodDateInGrid()
                gridTESimple.DataBind()
            End If

            ' Reads the last grid row's project box, which fails on an empty grid and is then
            ' skipped. When an employee is shown, focus goes to the project box of the first data
            ' row (ctl02 follows the header row's ctl01).
            If CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).Text = "" And txtEmpProj.Text = "" Then
                Session("gs_STFocusID") = ""
            ElseIf txtEmpProj.Text <> "" Then
                Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
            Else
                Session("gs_STFocusID") = ""
            End If

            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            ' The defaults are "-1" and "0", so memo on invoice starts checked and memo on journal
            ' unchecked unless settings say otherwise.
            chkMemoOnInvoice.Checked = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, ""))
            chkMemoOnJournal.Checked = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, ""))

            gp_MessageAlert(3, Me.Page, False)

        Else
            ' On postback the grid table comes back from ViewState; only events raised by controls
            ' inside grid rows, whose IDs start with "gridTESimple_ctl", are passed to
            ' gridPostBack with their argument.
            dtNew = ViewState("CurrentTable")
            If Request.Item(postEventSourceID).StartsWith("gridTESimple_ctl") = True Then
                gridPostBack(Request.Item(postEventArgumentID), Request.Item(postEventSourceID))
            End If
        End If
        Dim s_EvalTEBillableOnly As String = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "")
        ' An empty setting becomes "0" because CBool("") would throw.
        If s_EvalTEBillableOnly = "" Then
            s_EvalTEBillableOnly = "0"
        End If
        fb_EvaluateTEBillableOnly = CBool(s_EvalTEBillableOnly)

        ' Runs on every request so column visibility follows the checkbox: when matching by name,
        ' the ID column 0 is hidden and the name column 1 shown, otherwise the reverse.
        If chkMatchByName.Checked = True Then
            gridTESimple.Columns(0).HeaderStyle.CssClass = "hiddenColumn"
            gridTESimple.Columns(0).ItemStyle.CssClass = "hiddenColumn"
            gridTESimple.Columns(0).FooterStyle.CssClass = "hiddenColumn"
            gridTESimple.Columns(1).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(1).ItemStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(1).FooterStyle.CssClass = "BQGridSimpleCell"
        Else
            gridTESimple.Columns(0).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(0).ItemStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(0).FooterStyle.CssClass = "BQGridSimpleCell"
            gridTESimple.Columns(1).ItemStyle.CssClass = "hiddenColumn"
            gridTESimple.Columns(1).HeaderStyle.CssClass = "hiddenColumn"
            gridTESimple.Columns(1).FooterStyle.CssClass = "hiddenColumn"
        End If
    End Sub

    ''' <summary>
    ''' Outside IE a "Save" argument saves and then refreshes. In IE, Save alternates on the flag: a
    ''' Save while the flag is True saves and clears it without refreshing, and the next Save only
    ''' refreshes and sets the flag again, so a doubled postback saves once. An empty argument
    ''' refreshes; in IE any other argument does nothing.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        '*******************************************
        '******** MIND THE DOUBLE POSTBACK *********
        '*******************************************
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request.Item(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
            fp_Refresh()
        ElseIf Request.Item(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
            Session("STC_IEDoublePostBackProblem") = False
            fp_Save()
        ElseIf Request.Item(postEventArgumentID) = "Save" Then
            fp_Refresh()

            Session("STC_IEDoublePostBackProblem") = True
        ElseIf Request.Item(postEventArgumentID) = "" Then
            fp_Refresh()
        End If

    End Sub

    '
    'This function has been copied from webmethods.aspx and modified its final parameter are 
    'kept just for easy reference.
    'Dont make any changes here
    'However if changed at webmethods.asp then it is advisable to do the same changes here
    '
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As DateTime, _
                        Optional ByVal RptPrint As Boolean = False, _
                        Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        ' The defaults are overwritten at once by pDate; only the date part matters for finding
        ' the week.
        Dim DateFrom As String = "01/01/1900"
        Dim DateTo As String = "01/01/2099"
        Dim iCompare As Short

        DateFrom = pDate


        ' Weekday counts Sunday as 1. With FirstDayOfWeek 2 and a Wednesday (4), iCompare is -2
        ' and DateFrom moves back to Monday. With a Sunday (1), iCompare is +1, which lands on the
        ' next Monday, so 7 more days are taken off to give the Monday before.
        If Weekday(DateFrom, vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
            iCompare = -1 * (Weekday(DateFrom, vbSunday) - CInt(Session("FirstDayOfWeek")))
            DateFrom = DateAdd(DateInterval.Day, iCompare, CDate(DateFrom))
            If iCompare > 0 Then
                DateFrom = DateAdd(DateInterval.Day, -7, CDate(DateFrom))
            End If
        End If

        ' The week runs from DateFrom through six days later, seven days inclusive.
        DateTo = DateAdd("d", 6, CDate(DateFrom))

        ' Session DateFrom and the ByRef outputs get the dates before the US formatting below; the
        ' print branch then replaces the outputs with the formatted values.
        Session("DateFrom") = DateFrom
        DateFrom = DateFrom
        DateTo = DateTo
        fromDate = DateFrom
        toDate = DateTo
        DateFrom = MakeUSDATE(DateFrom, False)
        DateTo = MakeUSDATE(DateTo, False)

        ' SQL Server takes quoted date literals, while the Access provider needs # delimiters.
        If Not RptPrint Then
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                Return "TEDate BETWEEN '" & DateFrom & "' AND '" & DateTo & "'"
            Else
                Return "TEDate BETWEEN #" & DateFrom & "# AND #" & DateTo & "#"
            End If

        ElseIf RptPrint Then
            ' In print mode the caller gets only the ByRef dates; the returned filter is empty.
            fromDate = DateFrom
            toDate = DateTo
            Return ""
        End If

        Return String.Empty
    End Function

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' The image button and the link both print through the same routine.
        fp_PrintReport()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Prints the shown employee's time entries of the shown week.
    ''' </summary>
    Private Sub fp_PrintReport()
        Dim ls_FromDate As String = ""
        Dim ls_ToDate As String = ""
        ' The returned filter string is discarded; only the ByRef from and to dates are used.
        GetDateFilter("", gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue), True, ls_FromDate, ls_ToDate)
        ' The print branch gives the dates as MM/dd/yyyy.
        Session("ls_SelFormula") = "{TimeEntry.EmployeeID} = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' AND " & gf_DateRangeFormula("TimeEntry.TEDate", ls_FromDate, ls_ToDate)
        ' The Session passed here holds the selection formula set just above, limiting the report
        ' to the shown employee and week.
        gp_OpenReport("Simple Time Card", Session, Page, True, False)
    End Sub
#End Region

End Class
