' Shows entries from monthly text log files in a paged, sortable grid, filtered by a period (day,
' week, month, year or custom range) and by a view-by choice (all, one user, one module or one
' action). Page_Load checks the session, rebuilds the empty LogTable on every request, and on
' first load applies permissions, sets the date dropdowns and restores saved settings. Each grid
' refill goes through fp_PopulateGrid, which calls lp_ReadFromFile to read and split the files;
' lp_AddToLogView filters each five-field entry and passes it to lp_addToDataTable. When
' HiddenField1 holds "True", fp_PopulateGrid restarts at page 0; otherwise it returns to the page
' number kept in session. A delete is marked in ViewState by the grid's ItemCommand, and the
' SelectedIndexChanged handler that follows runs lp_DeleteRow, which rewrites the month's file
' without the selected entry.
#Region " Imports "

Option Explicit On

Imports System.Diagnostics
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

#End Region

Namespace RenneLin
Partial Public Class Logviewer
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Declarations "

    ''' <summary>
    ''' Rebuilt empty by fp_MakeLogDataTables on every request and refilled by lp_ReadFromFile, so
    ''' it only ever holds the entries that pass the current period and view filters; its
    ''' DefaultView is what the grid binds to.
    ''' </summary>
    Dim LogTable As New DataTable
    ''' <summary>
    ''' Set by lp_weakSettings; the week filter keeps entries whose date is on or after weekdayStart
    ''' and before weekdayEnd.
    ''' </summary>
    Dim weekdayStart As Date
    Dim weekdayEnd As Date
    ''' <summary>
    ''' Read on first load through gf_GetSettings with the MAX_RECORDS key; being an instance field,
    ''' it holds its value only for that request.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    ''' <summary>
    ''' An instance field, so each new request starts with "DateTime"; only the sort handler changes
    ''' it, and only for the request that handles the click.
    ''' </summary>
    Dim sortfield As String = "DateTime"
    ''' <summary>
    ''' Shared, so one value serves every request to this page in the application domain. It starts
    ''' False, which makes the first sort DateTime descending, and each sort click flips it: True
    ''' sorts ascending, False descending.
    ''' </summary>
    Shared toggle As Boolean

#End Region

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Searching"

    ''' <summary>
    ''' Sets the caption of the filter list and hides the grid column that would only repeat the
    ''' filter value: view 0 shows columns 2 to 4, view 1 hides column 2, view 2 hides column 3 and
    ''' view 3 hides column 4.
    ''' </summary>
    Private Sub fp_ToggleLabels()
        Select Case cmbViewBy.SelectedIndex
            ' SelectedIndex is an Integer, and VB compares it with these strings by value, so "1"
            ' matches index 1.
            Case "0"
                lblAction.Text = ""
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(3).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "1"
                lblAction.Text = "User"
                gridLogviewer.Columns(2).Visible = False
                gridLogviewer.Columns(3).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "2"
                lblAction.Text = "Module"
                gridLogviewer.Columns(3).Visible = False
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(4).Visible = True
            Case "3"
                lblAction.Text = "Action"
                gridLogviewer.Columns(4).Visible = False
                gridLogviewer.Columns(2).Visible = True
                gridLogviewer.Columns(3).Visible = True
        End Select


    End Sub

    ''' <summary>
    ''' Chooses the page to show, applies the page size, reloads LogTable from the log files,
    ''' switches the print controls, grid and status label by whether any rows passed the filters,
    ''' then sorts and binds. Any exception is swallowed, so on failure the grid keeps what it last
    ''' rendered.
    ''' </summary>
    Sub fp_PopulateGrid(Optional ByVal PageNumber As Integer = -1, Optional ByVal NotAllRows As Boolean = False)

        Dim TempDataSet As New DataSet
        Dim MyRows As Integer = 0

        Try

            If PageNumber = -1 Then ' Means come from viewby or period combos

                ' HiddenField1 is "True" after a filter change, and its id is also passed to the
                ' client checkStatus call; in that case the grid goes back to the first page with
                ' no selection, and the flag is reset so later refills keep their page.
                If HiddenField1.Value = "True" Then
                    gridLogviewer.CurrentPageIndex = 0
                    gridLogviewer.SelectedIndex = -1
                    HiddenField1.Value = "False"
                    Session("logViewer_PageNumber") = 0
                Else
                    ' Page_Load stores this value as the string "0" and the page handler stores an
                    ' Integer; CType accepts both.
                    gridLogviewer.CurrentPageIndex = CType(Session("logViewer_PageNumber"), Integer)
                End If
            Else
                gridLogviewer.CurrentPageIndex = PageNumber
            End If

            ' The selected value is text and converts implicitly to the Integer PageSize.
            gridLogviewer.PageSize = ddRows.SelectedValue

            lp_ReadFromFile()
            If LogTable.Rows.Count > 0 Then
                MyRows = LogTable.Rows.Count
            Else
                MyRows = 0
            End If

            ' fp_ImplementSecurity runs after both print controls are enabled, so a denied print
            ' permission turns them off again; with read denied, it ends the response here.
            If MyRows > 0 Then
                cmdPrint.Enabled = True
                lnkPrint.Enabled = True
                fp_ImplementSecurity()
                gridLogviewer.Visible = True
                lblStatus.Visible = False
            Else
                gridLogviewer.Visible = False
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
                lblStatus.Visible = True
                ' Leaves before binding, so the grid stays hidden and only the status label shows.
                Exit Sub
            End If

            Dim MyView As System.Data.DataView
            ' DefaultView carries the sort without reordering LogTable itself.
            MyView = LogTable.DefaultView


            ' Example: the first sort click on a column flips toggle from False to True and gives
            ' "<expression> ASC"; a second click gives DESC. The expression must name a LogTable
            ' column, or setting Sort throws and the catch leaves the grid unbound.
            If sortfield <> "" Then
                If toggle Then
                    'sort in ascending order
                    MyView.Sort = sortfield & " ASC"
                Else
                    'sort in descending order
                    MyView.Sort = sortfield & " DESC"
                End If
            End If

            gridLogviewer.DataSource = MyView

            gridLogviewer.DataBind()
        Catch
            '//do nothing
        End Try
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        ' Settings go to session before the client script runs, so fp_getLastSettings can restore
        ' them on the page's next first load.
        fp_SaveSetings()
        'Call Logoff Page
        Page.ClientScript.RegisterClientScriptBlock(GetType(Logviewer), "MyWin", "<script language=Javascript>LogoutNavigator();<" + "/script>")
    End Sub

    ''' <summary>
    ''' Fills cmbAction with the choices for the chosen view, then flags a filter change and refills
    ''' the grid. Errors are swallowed, which also skips the grid refill.
    ''' </summary>
    Private Sub fp_FillList()
        Dim sSQL As String

        Try
            Session("ViewBy") = cmbViewBy.SelectedItem
            Select Case cmbViewBy.SelectedIndex
                Case 0
                    ' View 0 applies no second filter, so the list is hidden.
                    cmbAction.Visible = False
                Case 1
                    cmbAction.Visible = True
                    Dim TempDataTable As New System.Data.DataTable
                    Try
                        sSQL = "Select EmployeeID FROM WebUsers ORDER BY EmployeeID;"
                        ' The connection comes from the session's cnGlobal; the data adapter opens
                        ' it for the fill and closes it again only if it was closed before.
                        Dim myAdapter As New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))

                        cmbAction.DataSource = Nothing
                        cmbAction.DataTextField = Nothing

                        If Not TempDataTable Is Nothing Then
                            TempDataTable.Rows.Clear()
                        End If

                        myAdapter.Fill(TempDataTable)
                        Dim myRow As DataRow = TempDataTable.NewRow
                        ' SUPERVISOR is added after the database rows, so it appears last in the
                        ' list.
                        myRow("EmployeeID") = "SUPERVISOR"
                        TempDataTable.Rows.Add(myRow)

                        cmbAction.DataSource = TempDataTable
                        cmbAction.DataTextField = "EmployeeID"
                        cmbAction.DataBind()
                    Catch ex As Exception
                    End Try

                Case 2
                    ' The items shown are the session's custom labels plus fixed names.
                    ' lf_getCustomName maps the selected text back to the module name stored in
                    ' the log. The order of this list matters, because fp_SaveSetings keeps
                    ' cmbAction by index rather than by text.
                    cmbAction.Visible = True
                    Dim listObj As New ArrayList
                    listObj.Clear()

                    cmbAction.DataSource = Nothing
                    cmbAction.DataTextField = Nothing

                    listObj.Add(Session("gs_Employee_CusLabels_0"))
                    listObj.Add(Session("VNDRCustonLabel"))
                    listObj.Add(Session("Client_CustomLabel"))
                    listObj.Add(Session("gs_Project_CusLabels_0"))
                    listObj.Add(Session("TECustomLabel"))
                    listObj.Add(Session("ELCustomLabel"))
                    listObj.Add(Session("Budget_CustomLabel"))
                    listObj.Add(Session("Estimate_CustomLabel"))
                    listObj.Add(Session("Activity_CustomLabel"))
                    listObj.Add(Session("EC_CustomLabel"))
                    listObj.Add(Session("CompanyCustomLabel"))
                    listObj.Add(Session("ClientCon_CustomLabel"))
                    listObj.Add("Invoice Review")
                    listObj.Add("Billing Review")
                    listObj.Add("Payment")
                    listObj.Add("Manual Invoice")
                    listObj.Add("Expense Fee Schedule")
                    listObj.Add("Service Fee Schedule")
                    listObj.Add("Billing Schedule")
                    listObj.Add("Currency Manager")
                    listObj.Add("Terms")
                    listObj.Add("Settings")
                    ' Combined entries such as "<client label> Group" are resolved by the " Group"
                    ' branch of lf_getCustomName.
                    listObj.Add(Session("Client_CustomLabel") & " Group")
                    listObj.Add(Session("gs_Employee_CusLabels_0") & " Group")
                    listObj.Add(Session("gs_Project_CusLabels_0") & " Group")
                    listObj.Add(Session("Activity_CustomLabel") & " Group")
                    listObj.Add(Session("VNDRCustonLabel") & " Group")
                    listObj.Add(Session("EC_CustomLabel") & " Group")
                    listObj.Add("Security")
                    listObj.Add("Credit Memo")
                    listObj.Add("Retainer History")
                    listObj.Add(Session("gs_Project_CusLabels_0") & " Control")
                    listObj.Add(Session("gs_Project_CusLabels_0") & " Journal")
                    listObj.Add(Session("VNDRCustonLabel") & " Bills")
                    listObj.Add("Chart of Accounts")
                    listObj.Add(Session("PurchaseOrder_CustomLabel"))
                    listObj.Add("Received Items")
                    listObj.Add("Report List")
                    listObj.Add("Report Permissions")
                    listObj.Add("Link Files")
                    listObj.Add("Memorized Invoices")
                    listObj.Add("PTO")
                    listObj.Add("Login")
                    cmbAction.DataSource = listObj
                    cmbAction.DataBind()
                Case 3
                    Dim listObj As New ArrayList
                    cmbAction.Visible = True
                    cmbAction.DataSource = Nothing
                    cmbAction.DataTextField = Nothing
                    ' These values are matched against the fourth field of each log entry, the
                    ' action.
                    listObj.Add("New")
                    listObj.Add("Modify")
                    listObj.Add("Delete")
                    listObj.Add("Bill")
                    listObj.Add("Reverse")
                    listObj.Add("Started")
                    listObj.Add("Stopped")
                    listObj.Add("Voided")
                    cmbAction.DataSource = listObj
                    cmbAction.DataBind()
            End Select

            ' Makes fp_PopulateGrid start at the first page, since the old page may not exist
            ' under the new filter.
            HiddenField1.Value = "True"
            fp_PopulateGrid()

        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region " Declarations "

    '=============================================================================
    '=                                IMPLEMENT SECURITY
    '=============================================================================
    Private Sub fp_ImplementSecurity()

        'detect if security is actives
        If Session("gb_SecurityOn") = False Then
            ' With security off, the permission flags are not consulted here;
            ' fp_SetLogViewerSecurity also leaves them all True in that case.
            Exit Sub
        End If
        ' Reading is denied: the message is written and Response.End stops the request, so nothing
        ' after this runs, including the rest of fp_PopulateGrid when it is the caller.
        If Session("giLV_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giLV_AllowDelete") = False Then
        End If
        ' This runs after fp_PopulateGrid enables printing, so it overrides that.
        If Session("giLV_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
    End Sub

    Private Sub fp_SetControlSizes()
        cmbViewBy.Style.Add("width", "120px")
        cmbAction.Style.Add("width", "185px")
    End Sub

#End Region

#Region " Constructor "

    '=============================================================================
    '                           PAGE LOAD
    '=============================================================================
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The session must carry this session's own id under "ID"; otherwise the expiry message is
        ' written and the request ends before anything else loads.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' LogTable is a new field on every request, so its columns must be defined on postbacks
        ' too, before any handler fills it.
        fp_MakeLogDataTables()

        ' The order of these steps matters: permissions are put into session before
        ' fp_ImplementSecurity reads them, and the dates are set to today before
        ' fp_getLastSettings may replace them with saved values.
        If Me.Page.IsPostBack = False Then
            fp_SetLogViewerSecurity()
            fp_ImplementSecurity()

            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)

            fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
            fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)

            ' When saved settings exist, this already refills the grid through fp_FillList. The
            ' grid is then filled a second time below, at page 0, because the page number is set
            ' to "0" and the flag to "False".
            fp_getLastSettings()
            fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", (Session("MaximumRecords")), False, "")
            Session("logViewer_PageNumber") = "0"
            HiddenField1.Value = "False"
            fp_PopulateGrid()
        End If
    End Sub
#End Region

#Region " Functions "

    ''' <summary>
    ''' Runs from Page_PreRender, so the attributes are added again on every render. Each date
    ''' dropdown passes validateDates2 the ids of its own date's three dropdowns.
    ''' </summary>
    Private Sub fp_AddControlAttributes()

        '//validate dates
        ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
        ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")

        ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
        ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")

        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/utilities/log_viewer.htm',false)")
        ' checkStatus receives the id of HiddenField1, the flag that fp_PopulateGrid tests for
        ' "True".
        cmdRefresh.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        lnkRefresh.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbAction.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbViewBy.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        cmbPeriod.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
        ddRows.Attributes.Add("onclick", "javascript:checkStatus('HiddenField1');")
    End Sub

    ''' <summary>
    ''' Sets all three permissions to allowed, then reads the user's setting string for module 35 as
    ''' pipe-separated single digits. Only when security is on does a 0 at index 0, 1 or 2 deny
    ''' read, delete or print.
    ''' </summary>
    Private Sub fp_SetLogViewerSecurity()
        Dim a_Security(3) As Byte
        Dim s_SecuritySetting As String
        Dim i As Int16
        Dim j As Int16

        Session("giLV_AllowRead") = True
        Session("giLV_AllowDelete") = True
        Session("giLV_AllowPrint") = True

        'make all permissions allowed
        For i = 0 To 3
            ' The string "1" converts to the Byte 1, so any slot the setting does not fill stays
            ' allowed.
            a_Security(i) = "1"
        Next

        s_SecuritySetting = gf_GetSecuritySettings(35, Session("gs_UserID"), CType(Session("cnGlobal"), OleDb.OleDbConnection), True)

        ' One Replace pass handles only non-overlapping pairs, so runs of empty fields need
        ' repeats. Example: "0|||1" becomes "0|1||1" after the first pass and "0|1|1|1" after the
        ' second; each empty field reads as allowed.
        s_SecuritySetting = s_SecuritySetting.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Only every second character is read, assuming one-digit fields. Example: "1|0|1" has
        ' length 5, so i is 0, 2 and 4, filling slots 0 to 2 with 1, 0 and 1. j starts at 0 and
        ' advances even when a conversion fails, so a slot whose character is not numeric keeps
        ' its 1.
        For i = 0 To CType(Len(Trim(s_SecuritySetting)) - 1, Short) Step 2
            Try
                a_Security(j) = s_SecuritySetting.Substring(i, 1)
            Catch
                '//error that gets thrown if a non numeric value is found
            End Try
            j = CType(j + 1, Int16)
        Next

        If Session("gb_SecurityOn") = True Then
            'Allow READ
            If a_Security(0) = 0 Then
                Session("giLV_AllowRead") = False
            End If
            'Allow Delete
            If a_Security(1) = 0 Then
                Session("giLV_AllowDelete") = False
            End If
            'Allow Print
            If a_Security(2) = 0 Then
                Session("giLV_AllowPrint") = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Restores only when fp_SaveSetings has stored LogViewBy. The dates come back from the strings
    ''' that gf_ConvertDateToString saved. Labels, the action list and the grid are refreshed last.
    ''' If any step fails, for example a value missing from its dropdown, the remaining steps are
    ''' skipped and those controls keep today's date.
    ''' </summary>
    Private Sub fp_getLastSettings()
        Dim ld_FromDate As Date
        Dim ld_ToDate As Date
        Try
            If Not Session("LogViewBy") Is Nothing Then
                cmbViewBy.SelectedIndex = CType(Session("LogViewBy"), Integer)
                cmbAction.SelectedIndex = CType(Session("LogAction"), Integer)
                cmbPeriod.SelectedIndex = CType(Session("LogPeriod"), Integer)

                ld_FromDate = CType(Session("LogDateFrom"), Date)
                ld_ToDate = CType(Session("LogDateTo"), Date)

                ddRows.SelectedValue = CType(Session("LogddRows"), String)
                ddFromDay.SelectedValue = CType(ld_FromDate.Day, String)
                ddFromMonth.SelectedValue = CType(ld_FromDate.Month, String)
                ddFromYear.SelectedValue = CType(ld_FromDate.Year, String)
                ddToDay.SelectedValue = CType(ld_ToDate.Day, String)
                ddToMonth.SelectedValue = CType(ld_ToDate.Month, String)
                ddToYear.SelectedValue = CType(ld_ToDate.Year, String)
                fp_ToggleLabels()
                fp_FillList()

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores indexes and the row count as selected, and both dates as strings; fp_getLastSettings
    ''' reads them back in the same form.
    ''' </summary>
    Private Sub fp_SaveSetings()
        Try
            Session("LogViewBy") = cmbViewBy.SelectedIndex
            Session("LogAction") = cmbAction.SelectedIndex
            Session("LogPeriod") = cmbPeriod.SelectedIndex

            Session("LogDateFrom") = gf_ConvertDateToString(ddFromDay.SelectedValue, ddFromMonth.SelectedValue, ddFromYear.SelectedValue)
            Session("LogDateTo") = gf_ConvertDateToString(ddToDay.SelectedValue, ddToMonth.SelectedValue, ddToYear.SelectedValue)

            Session("LogddRows") = ddRows.SelectedValue
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Finds the log folder and the database name prefix, reads one or more monthly files, splits
    ''' them on the "~ö~" separator into a flat array of five fields per entry (date, user, module,
    ''' action, entry id), and hands each entry that passes the view filter to lp_AddToLogView.
    ''' </summary>
    Private Sub lp_ReadFromFile()
        Dim sSaveString As Object
        Dim sAllData As Object
        Dim sPathString As String
        Dim sDBName As String
        Dim MyArray() As Object
        Dim J As Integer
        Dim iYearHolder As Integer
        Dim iMonthHolder As Integer
        Dim iCounter As Integer
        Dim sTempPath As String
        Dim lo_Process As StreamReader


        'reread the table from file
        LogTable.Clear()
        sAllData = ""

        sPathString = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", CType(System.Web.HttpContext.Current.Session("gs_SettingPath"), String))
        'if path is not set or the directory does not exists, use application path;
        If sPathString.Trim() = "" Then
            sPathString = HttpContext.Current.Request.PhysicalApplicationPath()
        End If
        ' An unset log path or a folder that does not exist both fall back to the application's
        ' physical folder.
        If System.IO.Directory.Exists(sPathString) = False Then
            sPathString = HttpContext.Current.Request.PhysicalApplicationPath()
        End If

        'confirm we have ending backslash
        If sPathString.EndsWith("\") = False Then
            sPathString = sPathString & "\"
        End If

        If UCase(Session("gs_DataProvider")) = "JET" Then
            sDBName = Session("DBName")
            ' Given a full path, Dir returns only the file name with its extension, which becomes
            ' the file prefix; if no such file exists it returns an empty string.
            sDBName = Dir(sDBName, FileAttribute.Normal)
        Else
            sDBName = Session("gs_InitialCatalog")
        End If

        Try

            If (cmbPeriod.Text.Trim = "Month" Or cmbPeriod.Text.Trim = "Week" Or cmbPeriod.Text.Trim = "Day") Then
                ' The file name joins the month and year as the dropdowns hold them, with no
                ' padding or separator; a Week or Day view reads only the from-month's file.
                sTempPath = sPathString & sDBName & "_Log_WS2010_" & ddFromMonth.Text & ddFromYear.Text & ".txt"
                If File.Exists(sTempPath) = False Then
                    Exit Sub
                End If

                'Open log file and read data
                lo_Process = New StreamReader(sTempPath, System.Text.Encoding.Default)
                sAllData = lo_Process.ReadToEnd()

            ElseIf cmbPeriod.Text.Trim = "Custom" Then
                ' DateDiff counts the month boundaries crossed, and the loop runs one more time
                ' than that so both end months are read. Example: from month 11 to month 2 of the
                ' next year gives a span of 3, and the files read are months 11, 12, 1 (year plus
                ' one) and 2.
                Dim NumOfMonthSpan As Integer = DateDiff(DateInterval.Month, CType(gf_ConvertDateToString(ddFromDay.Text, ddFromMonth.Text, ddFromYear.Text), Date), CType(gf_ConvertDateToString(ddToDay.Text, ddToMonth.Text, ddToYear.Text), Date), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                iMonthHolder = CType(ddFromMonth.Text, Integer)
                iYearHolder = CType(ddFromYear.Text, Integer)
                Dim iYearCount1 As Integer
                For iYearCount1 = 0 To NumOfMonthSpan
                    If iMonthHolder = 13 Then
                        iMonthHolder = 1
                        iYearHolder = iYearHolder + 1
                    End If
                    sTempPath = sPathString & sDBName & "_Log_WS2010_" & iMonthHolder.ToString & iYearHolder.ToString & ".txt"
                    ' Missing months are skipped, and the existing files are joined in month
                    ' order.
                    If File.Exists(sTempPath) = True Then
                        'Open log file and read data
                        lo_Process = New StreamReader(sTempPath, System.Text.Encoding.Default)
                        sAllData = sAllData + lo_Process.ReadToEnd()
                        lo_Process.Close()
                    End If
                    iMonthHolder = iMonthHolder + 1
                Next
                If sAllData.Trim = "" Then
                    Exit Sub
                End If

            Else
                ' Any other period, such as Year, reads months 1 to 12 of the from-year.
                For iCounter = 1 To 12
                    sTempPath = sPathString & sDBName & "_Log_WS2010_" & iCounter & ddFromYear.Text & ".txt"
                    If File.Exists(sTempPath) = True Then
                        'Open log file and read data
                        lo_Process = New StreamReader(sTempPath, System.Text.Encoding.Default)
                        sAllData = sAllData + lo_Process.ReadToEnd()
                        lo_Process.Close()
                    End If
                Next
                If sAllData.Trim = "" Then
                    Exit Sub
                End If
            End If

            lo_Process.Close()

            If sAllData.Trim <> "" Then

                sSaveString = sAllData

                If sSaveString.Trim <> "" Then
                    ' Every entry ends with a separator, so n entries split into 5n+1 elements.
                    ' The loops below stop at UBound-1 in steps of 5 (J = 0, 5, …, 5(n-1)), which
                    ' leaves out the trailing remainder. Line breaks between entries attach to the
                    ' next date field, so fields are trimmed when compared.
                    MyArray = Split(sSaveString, "~ö~")
                End If

                ' For a DropDownList, Text is the selected value, which is compared numerically
                ' here; a case matches only if the item values are the digits 0 to 3.
                Select Case cmbViewBy.Text.Trim
                    Case 0
                        For J = 0 To UBound(MyArray) - 1 Step 5
                            Call lp_AddToLogView(MyArray, J)
                        Next
                        gridLogviewer.Columns(4).Visible = True
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = True
                    Case 1
                        For J = 0 To UBound(MyArray) - 1 Step 5
                            ' Field 1 of each entry is the user, compared with the selected text.
                            If MyArray(J + 1).Trim = cmbAction.Text.Trim Then
                                Call lp_AddToLogView(MyArray, J)
                            End If
                        Next
                        gridLogviewer.Columns(4).Visible = True
                        gridLogviewer.Columns(2).Visible = False
                        gridLogviewer.Columns(3).Visible = True
                    Case 2
                        Dim sTempStr As String
                        ' With nothing selected in the list, no entries are added for the module
                        ' view.
                        If cmbAction.Text.Trim <> "" Then
                            For J = 0 To UBound(MyArray) - 1 Step 5
                                ' The log stores module names, not display labels, so the selected
                                ' label is turned back into the stored name before comparing it
                                ' with field 2.
                                sTempStr = lf_getCustomName()
                                If MyArray(J + 2).Trim = sTempStr.Trim Then
                                    Call lp_AddToLogView(MyArray, J)
                                End If
                            Next
                        End If
                        gridLogviewer.Columns(4).Visible = True
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = False
                    Case 3
                        For J = 0 To UBound(MyArray) - 1 Step 5
                            ' Field 3 of each entry is the action.
                            If MyArray(J + 3).Trim = cmbAction.Text.Trim Then
                                Call lp_AddToLogView(MyArray, J)
                            End If
                        Next
                        gridLogviewer.Columns(4).Visible = False
                        gridLogviewer.Columns(2).Visible = True
                        gridLogviewer.Columns(3).Visible = True
                End Select
            End If
        Catch EX As Exception
        End Try

    End Sub
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)
        ' The integers become unpadded text such as "7", so the dropdown values must be unpadded
        ' to match.
        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year
    End Sub

    ''' <summary>
    ''' A date that does not parse in the current culture has its first two parts swapped,
    ''' turning day-first into month-first or the reverse.
    ''' </summary>
    Private Function lf_ReadableDate(ByVal dateStr As String) As String
        ' Only the first two parts are swapped, and the result is not checked again. The time
        ' stays attached to the last part. A string with no date separator gives a single part,
        ' and reading the second part throws to the caller.
        If IsDate(dateStr) = False Then
            Dim strDs As String = DateTimeFormatInfo.CurrentInfo.DateSeparator
            Dim MyDateArr() As String
            Dim MyDateArrTemp As String
            MyDateArr = dateStr.Split(CChar(strDs))
            MyDateArrTemp = MyDateArr(0)
            MyDateArr(0) = MyDateArr(1)
            MyDateArr(1) = MyDateArrTemp
            dateStr = Join(MyDateArr, strDs)
        End If
        Return dateStr
    End Function

    ''' <summary>
    ''' Normalizes an entry's date and decides by period whether it goes into LogTable. The from and
    ''' to dates are rebuilt from the dropdowns on each call. Because the array is passed ByRef,
    ''' changes made here and in lp_addToDataTable stay in the caller's array.
    ''' </summary>
    Private Sub lp_AddToLogView(ByRef MyDataArray As Object, ByRef I As Integer)
        'Add Data to LogTable
        Dim dToDate As Date
        Dim dFromDate As Date

        dToDate = CType(gf_ConvertDateToString(ddToDay.Text, ddToMonth.Text, ddToYear.Text), Date)
        dFromDate = CType(gf_ConvertDateToString(ddFromDay.Text, ddFromMonth.Text, ddFromYear.Text), Date)

        Dim dateStr As String
        Dim dateStr2 As String
        Dim dateStr3 As String

        dateStr = MyDataArray(I)
        Dim strDs As String = DateTimeFormatInfo.CurrentInfo.DateSeparator
        ' Day-first short date patterns, with and without a leading zero, are written in the
        ' current culture's separator; the Year case uses them to tell day-first cultures from
        ' month-first ones.
        dateStr2 = "d" & strDs & "MM" & strDs & "yyyy"
        dateStr3 = "dd" & strDs & "MM" & strDs & "yyyy"

        ' The date as it reads in the current culture is written back into the array, so the
        ' filters and the table row below both use it.
        dateStr = lf_ReadableDate(dateStr)
        MyDataArray(I) = dateStr

        Select Case cmbPeriod.Text.Trim
            Case "Month"
                ' Month keeps every entry unchecked, since the one file that was read already
                ' covers that month.
                Call lp_addToDataTable(MyDataArray, I)

            Case "Week"

                Call lp_weekSettings()
                ' The week bounds are recomputed for each entry. The entry's text is converted to
                ' a Date for the comparison and keeps its time, while weekdayStart falls at
                ' midnight.
                If MyDataArray(I) >= weekdayStart And MyDataArray(I) < weekdayEnd Then
                    Call lp_addToDataTable(MyDataArray, I)
                End If

            Case "Day"
                ' ToShortDateString followed by CDate drops the time, so an entry at 14:30 on the
                ' chosen day equals dFromDate, which is at midnight.
                If CDate(CDate(MyDataArray(I).Trim).ToShortDateString) = dFromDate Then
                    Call lp_addToDataTable(MyDataArray, I)
                End If

            Case "Custom"
                ' Both ends are inclusive by calendar date, so every entry made on the to-date is
                ' kept.
                If (CDate(CDate(MyDataArray(I).Trim).ToShortDateString) >= dFromDate) And (CDate(CDate(MyDataArray(I).Trim).ToShortDateString) <= dToDate) Then
                    Call lp_addToDataTable(MyDataArray, I)
                End If

            Case "Year"

                ' CDate reads text in the current culture's order. The Jan 1 and Dec 31 bounds are
                ' therefore built day-first or month-first to match the short date pattern; the Dec
                ' 31 bound is compared by calendar date, as the custom range is.
                If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = dateStr2 Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = dateStr3 _
                    Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d" & strDs & "M" & strDs & "yyyy" Then
                    If MyDataArray(I) >= CDate("01" & strDs & "01" & strDs & ddFromYear.Text) And CDate(CDate(MyDataArray(I).Trim).ToShortDateString) <= CDate("31" & strDs & "12" & strDs & ddFromYear.Text) Then
                        Call lp_addToDataTable(MyDataArray, I)
                    End If
                Else
                    If MyDataArray(I) >= CDate("01" & strDs & "01" & strDs & ddFromYear.Text) And CDate(CDate(MyDataArray(I).Trim).ToShortDateString) <= CDate("12" & strDs & "31" & strDs & ddFromYear.Text) Then
                        Call lp_addToDataTable(MyDataArray, I)
                    End If
                End If

        End Select


    End Sub

    Private Sub lp_weekSettings()

        'if beginningweek is set to 2 then the week begin with monday, otherwise the begin with sunday
        Dim iBeginingWeekDay As Integer = 1
        ' The setting defaults to DayNames(0), which is Sunday in .NET, and is converted to a
        ' number string; only "2" selects a Monday start.
        Dim sBeginningDayOfWeek As String = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        ' The week shown is the one containing the from-date.
        Dim dSessionDate As Date = gf_ConvertDateToString(ddFromDay.Text, ddFromMonth.Text, ddFromYear.Text)

        Select Case If(Trim(sBeginningDayOfWeek) = "", "1", sBeginningDayOfWeek)
            Case "2"
                iBeginingWeekDay = 2
            Case Else
                iBeginingWeekDay = 1
        End Select

        ' Weekday counted from the begin day returns 1 to 7, and the start is the date minus
        ' (weekday - 1). For example, a Wednesday gives the Sunday 3 days before when the begin
        ' day is 1, or the Monday 2 days before when it is 2; a Sunday gives the Monday 6 days before.
        weekdayStart = DateAdd("d", -Weekday(dSessionDate, iBeginingWeekDay) + 1, dSessionDate)

        ' The end is the start of the next week, seven days after the start; entries before it
        ' belong to the week.
        weekdayEnd = DateAdd(DateInterval.Day, 7, weekdayStart)
    End Sub

    ''' <summary>
    ''' Copies the five fields into a new row. The DateTime column converts the date text, and an
    ''' unparseable date throws out through lp_ReadFromFile's catch. The module name is relabeled in
    ''' the array itself.
    ''' </summary>
    Private Sub lp_addToDataTable(ByRef myDataArray As Object, ByRef i As Integer)

        Dim dr As DataRow = LogTable.NewRow
        dr("DateTime") = myDataArray(i + 0)
        dr("User") = myDataArray(i + 1)
        ' The replacements run in this order, each on the result of the one before. "Expense Log"
        ' is replaced before "Expense", so it is not split. "Client" runs before "Client Contact",
        ' so "Client Contact" becomes "<client label> Contact". "Project Control" becomes
        ' "<project label> Control", the form used in the module list.
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Employee", Session("gs_Employee_CusLabels_0"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Vendor", Session("VNDRCustonLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Project", Session("gs_Project_CusLabels_0"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Client", Session("Client_CustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Time Entry", Session("TECustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Expense Log", Session("ELCustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Budget", Session("Budget_CustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Estimate", Session("Estimate_CustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Activity", Session("Activity_CustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Expense", Session("EC_CustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Client Contact", Session("ClientCon_CustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Company", Session("CompanyCustomLabel"), 1, -1)
        myDataArray(i + 2) = Replace(myDataArray(i + 2), "Purchase Order", Session("PurchaseOrder_CustomLabel"), 1, -1)
        dr("ModuleType") = myDataArray(i + 2)

        dr("Action") = myDataArray(i + 3)
        dr("EntryID") = myDataArray(i + 4)
        ' Status is always "None"; the row icon comes from the action cell in
        ' gridLogviewer_ItemDataBound.
        dr("Status") = "None"
        LogTable.Rows.Add(dr)
    End Sub

    ''' <summary>
    ''' The reverse of the relabeling in lp_addToDataTable: it maps the selected display text back
    ''' to the module name stored in the log, and the first match in the chain wins. Example: with a
    ''' project label of "Job", "Job Journal" gives "Project Journal". Fixed names such as "Invoice
    ''' Review" match nothing and are returned as they are.
    ''' </summary>
    Private Function lf_getCustomName() As String

        Dim sTempStr As String
        If Session("gs_Employee_CusLabels_0") = cmbAction.Text.Trim Then
            sTempStr = "Employee"
        ElseIf Session("VNDRCustonLabel") = cmbAction.Text.Trim Then
            sTempStr = "Vendor"
        ElseIf Session("gs_Project_CusLabels_0") = cmbAction.Text.Trim Then
            sTempStr = "Project"
        ElseIf Session("Client_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Client"
        ElseIf Session("TECustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Time Entry"
        ElseIf Session("ELCustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Expense Log"
        ElseIf Session("Budget_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Budget"
        ElseIf Session("Estimate_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Estimate"
        ElseIf Session("Activity_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Activity"
        ElseIf Session("ClientCon_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Client Contact"
        ElseIf Session("CompanyCustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Company"
        ElseIf Session("EC_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Expense"
        ElseIf Session("gs_Project_CusLabels_0") & " Control" = cmbAction.Text.Trim Then
            sTempStr = "Project Control"
        ElseIf Session("gs_Project_CusLabels_0") & " Journal" = cmbAction.Text.Trim Then
            sTempStr = "Project Journal"
        ElseIf Session("VNDRCustonLabel") & " Bills" = cmbAction.Text.Trim Then
            sTempStr = "Vendor Bills"
        ElseIf Session("PurchaseOrder_CustomLabel") = cmbAction.Text.Trim Then
            sTempStr = "Purchase Order"
        ElseIf InStr(cmbAction.Text.Trim, " Group") Then
            If InStr(cmbAction.Text.Trim, Session("gs_Employee_CusLabels_0")) Then
                sTempStr = "Employee Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("VNDRCustonLabel")) Then
                sTempStr = "Vendor Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("gs_Project_CusLabels_0")) Then
                sTempStr = "Project Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("Client_CustomLabel")) Then
                sTempStr = "Client Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("EC_CustomLabel")) Then
                sTempStr = "Expense Group"
            ElseIf InStr(cmbAction.Text.Trim, Session("Activity_CustomLabel")) Then
                sTempStr = "Activity Group"
            Else
                sTempStr = cmbAction.Text.Trim
            End If
        Else
            sTempStr = cmbAction.Text.Trim
        End If
        Return sTempStr
    End Function

    '=============================================================================
    '=                           SUB MAKE TABLES
    '=============================================================================
    Private Sub fp_MakeLogDataTables()

        ' The column names must match the ones lp_addToDataTable writes and the grid's sort
        ' expressions. DateTime is typed, so sorting on it is chronological rather than by text.
        LogTable = New DataTable("LOGS")

        'Define Columns
        Dim DateTimeColumn As New DataColumn("DateTime")
        Dim UserColumn As New DataColumn("User")
        Dim ModuleTypeColumn As New DataColumn("ModuleType")
        Dim ActionColumn As New DataColumn("Action")
        Dim EntryIDColumn As New DataColumn("EntryID")
        Dim StatusColumn As New DataColumn("Status")

        'Set Data Types
        DateTimeColumn.DataType = System.Type.GetType("System.DateTime")
        UserColumn.DataType = System.Type.GetType("System.String")
        ModuleTypeColumn.DataType = System.Type.GetType("System.String")
        ActionColumn.DataType = System.Type.GetType("System.String")
        EntryIDColumn.DataType = System.Type.GetType("System.String")
        StatusColumn.DataType = System.Type.GetType("System.Object")

        'Add Columns To Table
        LogTable.Columns.Add(DateTimeColumn)
        LogTable.Columns.Add(UserColumn)
        LogTable.Columns.Add(ModuleTypeColumn)
        LogTable.Columns.Add(ActionColumn)
        LogTable.Columns.Add(EntryIDColumn)
        LogTable.Columns.Add(StatusColumn)

    End Sub
#End Region

#Region "Prints, Refresh, and Delete"

    Private Sub cmbViewBy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        ' Columns and caption are updated before the list and grid refill for the new view.
        fp_ToggleLabels()
        fp_FillList()
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
    End Sub

    'this function populates the data based on the drop down lists
    Protected Sub cmbAction_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbAction.SelectedIndexChanged
        ' Any filter change sets the flag so the refill starts at the first page.
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub


    Protected Sub cmbPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbPeriod.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub

    Protected Sub gridLogviewer_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridLogviewer.ItemCommand
        ' Only marks the request. The DataGrid raises ItemCommand before SelectedIndexChanged, so
        ' by the time that handler runs lp_DeleteRow, SelectedItem is the clicked row.
        If e.CommandArgument.ToString().ToUpper = "DELETEROW" Then
            Me.ViewState("action") = "Delete"
        End If

    End Sub

    Protected Sub gridLogviewer_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridLogviewer.PageIndexChanged
        Try
            gridLogviewer.CurrentPageIndex = e.NewPageIndex
            ' The new page is saved to session, so later refills without a filter change return to
            ' it.
            Session("logViewer_PageNumber") = e.NewPageIndex
            fp_PopulateGrid(e.NewPageIndex)
            gridLogviewer.SelectedIndex = -1
        Catch

            '//do nothing
        End Try

    End Sub

    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddRows.SelectedIndexChanged
        HiddenField1.Value = "True"
        fp_PopulateGrid()
    End Sub

    Private Sub gridLogviewer_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridLogviewer.SortCommand
        sortfield = e.SortExpression
        ' sortfield holds only for this request, so a later refresh sorts by DateTime again, in
        ' whatever direction the shared toggle has reached.
        toggle = Not toggle
        fp_PopulateGrid()
    End Sub


    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_SaveSetings()
        'Call Logoff Page
        Page.ClientScript.RegisterClientScriptBlock(GetType(Logviewer), "MyWin", "<script language=Javascript>LogoutNavigator();<" + "/script>")
    End Sub

    ''' <summary>
    ''' Needs a selected row and delete permission. It finds the month file from the selected row's
    ''' date cell, reads it whole, rewrites it without the entries matching that row, and then shows
    ''' the first page again. The final refill runs even when the file step fails, because the catch
    ''' above it swallows the error.
    ''' </summary>
    Private Sub lp_DeleteRow()
        Dim s_TempStream As Object
        Dim sAllData As Object
        Dim sPathString As String
        Dim sDBName As String
        Dim MyArray() As Object
        Dim J As Integer
        Dim sTempPath As String
        Dim lo_Process As StreamReader
        Dim lo_File As StreamWriter
        Dim dt_LogDate As DateTime

        If gridLogviewer.SelectedIndex = -1 Then
            Exit Sub
        End If

        If Session("giLV_AllowDelete") = False Then
            gridLogviewer.SelectedIndex = -1
            Exit Sub
        End If

        Try
            sPathString = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", CType(System.Web.HttpContext.Current.Session("gs_SettingPath"), String))
            'if path is not set or the directory does not exists, use application path;
            If sPathString.Trim() = "" Then
                sPathString = HttpContext.Current.Request.PhysicalApplicationPath()
            End If
            If System.IO.Directory.Exists(sPathString) = False Then
                sPathString = HttpContext.Current.Request.PhysicalApplicationPath()
            End If

            'confirm we have ending backslash
            If sPathString.EndsWith("\") = False Then
                sPathString = sPathString & "\"
            End If

            If UCase(Session("gs_DataProvider")) = "JET" Then
                sDBName = Session("DBName")
                sDBName = Dir(sDBName, FileAttribute.Normal)
            Else
                sDBName = Session("gs_InitialCatalog")
            End If

            ' Cell 1 holds the date as the grid rendered it, and CDate reads it back in the same
            ' current culture.
            dt_LogDate = CDate(gridLogviewer.SelectedItem.Cells(1).Text)
            ' The month and year are unpadded, as in lp_ReadFromFile, so this names the file the
            ' entry was read from.
            sTempPath = sPathString & sDBName & "_Log_WS2010_" & dt_LogDate.Month & dt_LogDate.Year & ".txt"
            sAllData = ""
            If File.Exists(sTempPath) = False Then
                Exit Sub
            End If
            'Open log file and read data
            lo_Process = New StreamReader(sTempPath, System.Text.Encoding.Default)
            sAllData = lo_Process.ReadToEnd()
            lo_Process.Close()
            If sAllData.Trim <> "" Then
                s_TempStream = sAllData
                If s_TempStream.Trim <> "" Then
                    MyArray = Split(s_TempStream, "~ö~")
                End If
                sAllData = ""
                'erase the current file as it is opened and write it to file minus the record that was deleted
                Try
                    ' The reader was already closed after reading the whole file, so the same file
                    ' can be opened here and truncated. When this fails, the rethrow reaches the
                    ' outer catch.
                    lo_File = New StreamWriter(sTempPath, False, System.Text.Encoding.Default)
                Catch ex As Exception
                    'file access error - probably means no disk access or too many open files; the file is left as it was
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Logviewer), "Alert Message", "<script language=Javascript>alert('The log entry was not deleted: the log file cannot be written.');<" + "/script>")
                    Throw
                End Try
                For J = 0 To UBound(MyArray) - 1 Step 5
                    'Check if current row is the same as the one selected by the user: its date read as the
                    'view reads it, and its entry, as entries of the same second share a date. A kept entry
                    'is written back as it stands.
                    If CDate(lf_ReadableDate(MyArray(J).Trim)) <> dt_LogDate OrElse MyArray(J + 4).Trim <> Server.HtmlDecode(gridLogviewer.SelectedItem.Cells(5).Text).Trim Then
                        ' Each kept entry is written trimmed, five fields each followed by the
                        ' separator, and WriteLine adds a line break. The array comes straight
                        ' from the file, so module names are written back without the custom
                        ' labels lp_addToDataTable applies.
                        sAllData = MyArray(J).Trim & "~ö~" & MyArray(J + 1).Trim & "~ö~" & MyArray(J + 2).Trim & "~ö~" & MyArray(J + 3).Trim & "~ö~" & MyArray(J + 4).Trim & "~ö~"
                        Try
                            lo_File.WriteLine(sAllData)
                        Catch ex As Exception
                            'disk write error
                        End Try
                    End If
                Next
                lo_File.Close()
            End If


        Catch EX As Exception
        End Try
        ' The selection is cleared so the same row is not deleted again, and the refill starts at
        ' page 0.
        gridLogviewer.SelectedIndex = -1
        gridLogviewer.CurrentPageIndex = 0
        fp_PopulateGrid(0)
    End Sub

#End Region


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Runs on every request, after event handlers, so the client attributes are present on
        ' every render.
        fp_AddControlAttributes()
    End Sub

    Protected Sub gridLogviewer_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridLogviewer.SelectedIndexChanged
        ' A plain row selection does nothing; only a selection that follows the delete command
        ' deletes, and the mark is cleared afterwards.
        If Me.ViewState("action") = "Delete" Then
            lp_DeleteRow()
            Me.ViewState("action") = ""
        End If
    End Sub

    Protected Sub gridLogviewer_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles gridLogviewer.PreRender
        ' Controls(0) is the grid's inner table. Its last row is taken as the bottom pager, whose
        ' single cell is widened to the number of cells in row 1, the first row after the header.
        Dim grid As Table = gridLogviewer.Controls(0)
        Dim pagerRow As TableRow = grid.Rows(grid.Rows.Count - 1)
        pagerRow.Cells(0).Attributes.Add("colspan", grid.Rows(1).Cells.Count.ToString())

    End Sub


    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        ' The refill does not set the flag itself, so the page saved in session is kept unless
        ' HiddenField1 was set to "True".
        fp_PopulateGrid()
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_PopulateGrid()
    End Sub

    Protected Sub gridLogviewer_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridLogviewer.ItemDataBound
        ' Header, footer and pager rows are skipped; only data rows have these cells.
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.SelectedItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            ' Cell 7 is enabled only when the session permits deletion, and the session value
            ' converts to Boolean.
            e.Item.Cells(7).Enabled = Session("giLV_AllowDelete")

            ' Cell 4 holds the action, compared in upper case. Actions not listed here, such as
            ' "Started", leave the Status button's image unchanged.
            Select Case e.Item.Cells(4).Text.ToUpper
                Case "NEW"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/Logviewer_add.png"
                Case "MODIFY"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/Logviewer_edit1.png"
                Case "BILL"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/Logviewer_Bill.png"

                Case "DELETE"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/Logviewer_delete.png"

                Case "REVERSE"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/reverse.png"

                Case "LOGGED IN"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/Logged_in.png"

                Case "LOGGED OUT"
                    CType(e.Item.FindControl("Status"), ImageButton).ImageUrl = "~/Images/logged_out.png"

            End Select
        End If
    End Sub

End Class
End Namespace
