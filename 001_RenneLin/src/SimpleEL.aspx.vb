' Code-behind for a weekly expense-log grid. Page_Load first checks the session and the
' permission, then builds a GetDataTables helper for the data provider. On first load it builds
' the 62-column table and keeps it in ViewState, seeds blank rows, and caches employee, vendor,
' project and expense lookup lists in Session. It also fills the date dropdowns and either loads
' the current employee's week or leaves an empty grid. On postbacks it restores the table and
' passes grid-raised events to gridPostBack. Refresh, Previous and Print read the day, month and
' year dropdowns, and GetDateFilter turns the chosen date into week bounds for the print formula.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Rebuilt on every request from Session("cnGlobal"). Only the first-load branch configures it
    ''' and queries it for lookup lists.
    ''' </summary>
    Private obj_GetDataTable As RenneLin.AJAXEngine.GetDataTables

    Protected WithEvents chkFilters As CheckBox
    Protected WithEvents chkMemoOnJournal As CheckBox
    Protected WithEvents chkMemoOnInvoice As CheckBox
    Protected WithEvents chkMatchByName As CheckBox
    Protected WithEvents cmbViewBy As DropDownList
    Protected WithEvents txtEmpProj As TextBox
    Protected WithEvents ddMonth As DropDownList
    Protected WithEvents ddDay As DropDownList
    Protected WithEvents ddYear As DropDownList


#Region "INITIALIZE PAGE"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Response.Cache.SetCacheability(HttpCacheability.NoCache)
        ' When the stored ID differs from the live session ID, the expire message is written and
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_EL") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Set after the checks: on Mono this handler swallowed Response.End's abort and the page ran on to fail
        On Error GoTo SEL_Page_Load_Error

        ' Only the provider value "JET" selects MSAccess mode. Any other value, including
        ' mixed-case "sql", falls to the SQL mode.
        If Session("gs_DataProvider").ToString.ToUpper() = "JET" Then
            obj_GetDataTable = New RenneLin.AJAXEngine.GetDataTables(Session("cnGlobal"), RenneLin.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New RenneLin.AJAXEngine.GetDataTables(Session("cnGlobal"), RenneLin.BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        Session("IS_FRMST_LOADED") = True 'To be used to avoid double postbacks on IE 
        ' Reset on every request, so the view label always starts as the employee custom label.
        Session("ViewBy") = Session("gs_Employee_CusLabels_0")

        txtDecPlaces.Value = Session("No_Decimals")

        'Paint the Settings
        gp_AddGlobalClientVar(Me.Page)

        Dim sGetValueIfExist As Object
        ' Default "-1" means billable-only is on. A blank setting is also treated as on, and only
        ' a value that converts to 0 turns it off. A non-numeric value makes CInt raise, which
        ' jumps to SEL_Page_Load_Error.
        sGetValueIfExist = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        If Trim(sGetValueIfExist) <> "" Then
            If CInt(sGetValueIfExist) = 0 Then
                fb_EvaluateTEBillableOnly = False
            Else
                fb_EvaluateTEBillableOnly = True

            End If
        Else
            fb_EvaluateTEBillableOnly = True
        End If
        ' Everything in this branch runs once per visit. Later postbacks only restore the grid
        ' table from ViewState.
        If Not Page.IsPostBack Then

            Session("SEL_IEDoublePostBackProblem") = True 'To be used to avoid double postbacks on IE 
            ' Per-user settings keyed by the upper-cased user ID. Blank results fall back to True
            ' and "10" just below.
            Session("AUTOFILL_SIMPLE_TC") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_TC", "-1", True, Session("gs_UserID").ToUpper())
            Session("AUTOFILL_SIMPLE_ROWCOUNT") = gf_GetSettings(Session("cnGlobal"), "AUTOFILL_SIMPLE_ROWCOUNT", "10", True, Session("gs_UserID").ToUpper())
            If Session("AUTOFILL_SIMPLE_TC") = "" Then
                Session("AUTOFILL_SIMPLE_TC") = True
            End If
            If Session("AUTOFILL_SIMPLE_ROWCOUNT") = "" Then
                Session("AUTOFILL_SIMPLE_ROWCOUNT") = "10"
            End If
            ' The five cached lookup lists are cleared before they are refetched further down. If
            ' a fetch fails and jumps to the error handler, no list from an earlier visit remains.
            Session("ELSTEmployeeTableAJAX") = Nothing
            Session("ELSTVendorTableAJAX") = Nothing
            Session("ELSTProjectTableAJAX") = Nothing
            Session("ELSTProjectNameTableAJAX") = Nothing
            Session("ExpenseTableAJAX") = Nothing
            DefineDataTable()
            ' The table is added to ViewState before its rows are added. The later rows are still
            ' saved, because it is the same DataTable object that view state serializes at the end
            ' of the request.
            ViewState.Add("CurrentTable", dtNew) 'Store table within viewstate

            Dim iCounter As Integer
            Dim newRow As DataRow
            'Create empty table with 5 rows
            For iCounter = 0 To 4
                newRow = dtNew.NewRow()
                dtNew.Rows.Add(newRow)
            Next
            ' Security is read first and then applied. fp_SetExpenseLogUserSecurity depends on
            ' what fp_GetExpenseLogUserSecurity loaded.
            fp_GetExpenseLogUserSecurity(Session("gs_UserID"))
            fp_SetExpenseLogUserSecurity()

            ' Column headers come from the custom labels, each padded with two line breaks.
            gridELSimple.Columns(0).HeaderText = Session("gs_Project_CusLabels_0") & " ID " & "<BR><BR>"
            gridELSimple.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " Name " & "<BR><BR>"
            gridELSimple.Columns(2).HeaderText = Session("EC_CustomLabel") & " ID " & "<BR><BR>"
            gridELSimple.Columns(3).HeaderText = "Description " & "<BR><BR>"

            'update labels for each control on form using Custom Labels
            chkMatchByName.Text = chkMatchByName.Text.Replace("Project", Session("gs_Project_CusLabels_0"))

            gridELSimple.DataSource = dtNew
            gridELSimple.DataBind() ' Bind the table t the GridView
            gp_FillDateDropdowns(ddMonth, ddDay, ddYear, True)
            Session("ReturnURL") = "TimeExpense\SimpleEL.aspx"

            ' Item 0 is the employee view and item 1 is the vendor view. Both texts are replaced
            ' by custom labels.
            cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
            cmbViewBy.Items(1).Text = Session("VNDRCustonLabel")

            fp_GetOtherSettings()
            fp_ControlAttributes()
            ' Rows are restricted to the user's own EmployeeID only when reading all employee data
            ' is off and manager rights are also off. Single quotes are doubled, so O'Neil becomes
            ' 'O''Neil' in the filter.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    Session("gs_EmpFilter") = ""
                Else
                    Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                End If
            Else
                Session("gs_EmpFilter") = ""
            End If

            Dim LocalOnOFF As Boolean = chkFilters.Checked
            Session("ELST_CurrentProjectID") = ""
            Session("ELST_CurrentEmployeeID") = ""
            Session("ELST_CurrentExpID") = ""
            ' txtEmpProj and cmbViewBy are read right after this call, so this call must come
            ' before the helper is configured.
            fp_GetLastUserInfo()
            If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then 'If by employee o by vendor id
                obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            End If
            obj_GetDataTable.CurrentProjectID = Session("ELST_CurrentProjectID")
            obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
            obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked
            ' The employee, vendor and expense lists and the ID-ordered project list use the "ID
            ' |. Name" display form.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' A missing MaximumRecords session value caps each lookup at 1000 rows.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If
            ' A stored project ID refreshes the UseProjectCtrl flag. With no flag at all, project
            ' control is off.
            If Session("SEL_TempProjectID_PC") IsNot Nothing Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString.Trim(), Session("cnGlobal"))
            End If
            If Session("UseProjectCtrl") IsNot Nothing Then
                obj_GetDataTable.ProjectControl = Session("UseProjectCtrl")
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            obj_GetDataTable.SkipEmployeeControl = Session("giEL_SkipEmployeeControl")
            obj_GetDataTable.GetAllEmployeeData = Session("giELReadAllEmpData")
            obj_GetDataTable.EmployeeManagerSecurity = Session("gi_ELAllow_RUD_EmpMNGR")
            Session("ELSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Employees, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
            Session("ELSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Vendors, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
            ' This is switched to "Name |. ID" only for the by-name project list, then restored
            ' before the ID-ordered project list is built. Reordering these lines would swap the
            ' two lists' display text.
            obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
            Session("ELSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Projects, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Projects, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
            Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Expenses, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")


            ' Tells later code to refill the dropdowns, and clears the last and previous grid
            ' positions, so the first edit starts from an empty state.
            Session("ELST_ReFillDDs") = True

            Session("ELST_LastProjectID") = ""
            Session("ELST_LastEmployeeID") = ""
            Session("ELST_LastExpID") = ""
            Session("PreviousELIDCol") = 0
            Session("PreviousRow") = 0

            ' From here to the end of the method, errors are skipped line by line instead of
            ' reaching SEL_Page_Load_Error. This also covers the column-style block below on first
            ' load.
            On Error Resume Next
            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            ' The setting strings become Booleans. The default "-1" checks the invoice memo box,
            ' and the default "0" leaves the journal memo box clear.
            chkMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
            chkMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")

            ' With an employee already chosen, the week is loaded through fp_Refresh. Otherwise
            ' the grid is filled with dates only and rebound.
            If txtEmpProj.Text <> "" Then
                fp_Refresh()
            Else
                ' Add a new row and rebind the data.
                fp_FloodDateInGrid()
                gridELSimple.DataBind()
            End If

            ' Focus is set only when an employee is chosen. It then goes to the project box of the
            ' first data row, which gets the client ID ctl02 because the header takes ctl01.
            If CType(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).Text = "" And txtEmpProj.Text = "" Then
                Session("gs_STFocusID") = ""
            Else
                If txtEmpProj.Text <> "" Then
                    Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
                Else
                    Session("gs_STFocusID") = ""
                End If
            End If
            gp_MessageAlert(4, Me.Page, False)
        Else
            ' The DataTable comes back from ViewState, so dtNew holds the grid's columns and rows
            ' before any handler uses it.
            dtNew = DirectCast(ViewState("CurrentTable"), DataTable)
            ' Only postbacks raised by a grid child control, whose event target starts with the
            ' grid's ctl prefix, go to gridPostBack with their event argument.
            If Request(postEventSourceID).StartsWith("gridELSimple_ctl") Then
                gridPostBack(Request(postEventArgumentID), Request(postEventSourceID))
            End If

        End If
        ' This runs on every request, so the visible column always follows the checkbox. Matching
        ' by name hides the Project ID column and shows the Name column, and the reverse when
        ' unchecked.
        If chkMatchByName.Checked Then
            gridELSimple.Columns(0).HeaderStyle.CssClass = "hiddenColumn"
            gridELSimple.Columns(0).ItemStyle.CssClass = "hiddenColumn" 'Collapse Project ID in grid
            gridELSimple.Columns(0).FooterStyle.CssClass = "hiddenColumn" 'Collapse Project ID in grid
            gridELSimple.Columns(1).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(1).ItemStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(1).FooterStyle.CssClass = "BQGridSimpleCell"
        Else
            gridELSimple.Columns(0).HeaderStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(0).ItemStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(0).FooterStyle.CssClass = "BQGridSimpleCell"
            gridELSimple.Columns(1).HeaderStyle.CssClass = "hiddenColumn" 'Collapse Project NAME in grid
            gridELSimple.Columns(1).ItemStyle.CssClass = "hiddenColumn" 'Collapse Project NAME in grid
            gridELSimple.Columns(1).FooterStyle.CssClass = "hiddenColumn" 'Collapse Project NAME in grid
        End If
        Exit Sub
' Errors caught by the GoTo handler are not rethrown. The handler only sets gsActivePage to
' "REFRESH" and the method ends.
SEL_Page_Load_Error:
        Session("gsActivePage") = "REFRESH"

    End Sub
#End Region

#Region "FUNCTIONS - Filling Grid"

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        ' Outside IE, a "Save" argument saves and then always refreshes. In IE the session flag
        ' lets only the first of two "Save" posts save. With the flag True, "Save" saves and
        ' clears the flag. A repeated "Save" refreshes and sets the flag again, and an empty
        ' argument just refreshes.
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
            fp_Refresh()
        Else
            If Request(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                Session("SEL_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                fp_Refresh()
                Session("SEL_IEDoublePostBackProblem") = True
            ElseIf Request(postEventArgumentID) = "" Then
                fp_Refresh()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Moves pDate back to the configured first day of the week and sets the end six days later.
    ''' Both use Weekday on the Sunday=1 to 7 scale. With a Wednesday (4) and FirstDayOfWeek 2, the
    ''' offset is -(4-2)=-2, giving Monday. With a Sunday (1), the offset is +1, and since it is
    ''' positive a further 7 days are taken off, giving the Monday before.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String

        Dim sFirstDay As String = "01/01/1900"
        Dim sLastDay As String = "01/01/2099"

        sFirstDay = pDate

        Dim iIncDecDate As Short

        If Weekday(CDate(sFirstDay), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then
            iIncDecDate = -1 * (Weekday(CDate(sFirstDay), vbSunday) - CInt(Session("FirstDayOfWeek")))
            sFirstDay = DateAdd(DateInterval.Day, CDbl(iIncDecDate), CDate(sFirstDay))
            If iIncDecDate > 0 Then
                sFirstDay = DateAdd(DateInterval.Day, -7, CDate(sFirstDay))
            End If
        End If

        sLastDay = DateAdd("d", 6, CDate(sFirstDay))

        ' Session("DateFrom") receives the week start before it is turned into the US form used by
        ' the filter.
        Session("DateFrom") = sFirstDay

        sFirstDay = sFirstDay
        sLastDay = sLastDay

        ' The ByRef outputs first get the unformatted dates. The print branch below overwrites
        ' them with the US-formatted ones.
        fromDate = sFirstDay
        toDate = sLastDay

        sFirstDay = MakeUSDATE(sFirstDay, False)
        sLastDay = MakeUSDATE(sLastDay, False)

        ' For queries, SQL Server gets quoted date literals and any other provider gets
        ' Access-style #...# literals. For printing, the filter string is empty and only the
        ' outputs matter.
        If Not RptPrint Then
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    GetDateFilter = "ELDate BETWEEN '" & sFirstDay & "' AND '" & sLastDay & "'"
                Case Else
                    GetDateFilter = "ELDate BETWEEN #" & sFirstDay & "# AND #" & sLastDay & "#"
            End Select

        ElseIf RptPrint Then
            fromDate = sFirstDay
            toDate = sLastDay
            GetDateFilter = ""
        Else
            GetDateFilter = String.Empty
        End If


    End Function

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Prints the shown employee's expense entries of the shown week.
    ''' </summary>
    Private Sub fp_PrintReport()
        Dim ls_FromDate As String = ""
        Dim ls_ToDate As String = ""
        ' Only the week bounds written to ls_FromDate and ls_ToDate are used here. The date comes
        ' from the three dropdowns.
        GetDateFilter(txtEmpProj.Text, CDate(gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)), True, ls_FromDate, ls_ToDate)
        ' The print branch gives the dates as MM/dd/yyyy.
        Session("ls_SelFormula") = "{ExpenseLog.EmployeeID} = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' AND " & gf_DateRangeFormula("ExpenseLog.ELDate", ls_FromDate, ls_ToDate)
        gp_OpenReport("Simple Expense Log", Session, Page, True, False)
    End Sub

#End Region

#Region "GRID"
    ''' <summary>
    ''' Builds 62 string columns: six row-level fields, then eight fields per day for day indexes 0
    ''' to 6. The grid and the ViewState copy rely on these exact names.
    ''' </summary>
    Private Sub DefineDataTable()
        'Define Columns 
        dtNew.Columns.Add("ProjectID")
        dtNew.Columns.Add("ProjectName")
        dtNew.Columns.Add("ExpID")
        dtNew.Columns.Add("ELDescription")
        dtNew.Columns.Add("RowTotal")
        dtNew.Columns.Add("RowTotalCost")
        dtNew.Columns.Add("H0")
        dtNew.Columns.Add("A0")
        dtNew.Columns.Add("ELID0")
        dtNew.Columns.Add("ELBillable0")
        dtNew.Columns.Add("ELBilled0")
        dtNew.Columns.Add("ELPosted0")
        dtNew.Columns.Add("ELMemo0")
        dtNew.Columns.Add("ELMoreOptions0")
        dtNew.Columns.Add("H1")
        dtNew.Columns.Add("A1")
        dtNew.Columns.Add("ELID1")
        dtNew.Columns.Add("ELBillable1")
        dtNew.Columns.Add("ELBilled1")
        dtNew.Columns.Add("ELPosted1")
        dtNew.Columns.Add("ELMemo1")
        dtNew.Columns.Add("ELMoreOptions1")
        dtNew.Columns.Add("H2")
        dtNew.Columns.Add("A2")
        dtNew.Columns.Add("ELID2")
        dtNew.Columns.Add("ELBillable2")
        dtNew.Columns.Add("ELBilled2")
        dtNew.Columns.Add("ELPosted2")
        dtNew.Columns.Add("ELMemo2")
        dtNew.Columns.Add("ELMoreOptions2")
        dtNew.Columns.Add("H3")
        dtNew.Columns.Add("A3")
        dtNew.Columns.Add("ELID3")
        dtNew.Columns.Add("ELBillable3")
        dtNew.Columns.Add("ELBilled3")
        dtNew.Columns.Add("ELPosted3")
        dtNew.Columns.Add("ELMemo3")
        dtNew.Columns.Add("ELMoreOptions3")
        dtNew.Columns.Add("H4")
        dtNew.Columns.Add("A4")
        dtNew.Columns.Add("ELID4")
        dtNew.Columns.Add("ELBillable4")
        dtNew.Columns.Add("ELBilled4")
        dtNew.Columns.Add("ELPosted4")
        dtNew.Columns.Add("ELMemo4")
        dtNew.Columns.Add("ELMoreOptions4")
        dtNew.Columns.Add("H5")
        dtNew.Columns.Add("A5")
        dtNew.Columns.Add("ELID5")
        dtNew.Columns.Add("ELBillable5")
        dtNew.Columns.Add("ELBilled5")
        dtNew.Columns.Add("ELPosted5")
        dtNew.Columns.Add("ELMemo5")
        dtNew.Columns.Add("ELMoreOptions5")
        dtNew.Columns.Add("H6")
        dtNew.Columns.Add("A6")
        dtNew.Columns.Add("ELID6")
        dtNew.Columns.Add("ELBillable6")
        dtNew.Columns.Add("ELBilled6")
        dtNew.Columns.Add("ELPosted6")
        dtNew.Columns.Add("ELMemo6")
        dtNew.Columns.Add("ELMoreOptions6")


    End Sub
    ''' <summary>
    ''' Uses the same save rules as Refresh, but without the non-IE refresh, because every path ends
    ''' in fp_PreviousWeek and that method refreshes itself.
    ''' </summary>
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
        Else
            If Request(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                Session("SEL_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                fp_Refresh()
                Session("SEL_IEDoublePostBackProblem") = True
            End If
        End If

        fp_PreviousWeek()
    End Sub
    Private Sub fp_PreviousWeek()
        ' When the dropdowns show day 1, month 1 and year 1980, nothing moves and the grid is not
        ' refreshed.
        If ddMonth.SelectedValue = "1" And ddDay.SelectedValue = "1" And ddYear.SelectedValue = "1980" Then
            Exit Sub
        End If
        Dim dateString As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' DateAdd carries the seven-day step across month and year boundaries. That is why all
        ' three dropdowns are set from the result.
        Dim dateThing As Date = DateAdd(DateInterval.Day, -7, DateValue(dateString))
        ' Day, Month and Year give unpadded numbers such as "5", the same form the 1980 check
        ' compares against. Each value must exist in its dropdown for the assignment to succeed.
        ddDay.SelectedValue = Day(dateThing)
        ddMonth.SelectedValue = Month(dateThing)
        ddYear.SelectedValue = Year(dateThing)
        fp_Refresh()
    End Sub
#End Region

End Class
