Imports ControlHoursChecker
Imports RenneLin
Imports RenneLin.BQENUMS
Imports RenneLin.AJAXEngine
Imports RenneLin.DORVEDOR_TimeEntry


Partial Public Class mAddEditTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Holds the data-table helper only while the first load fills the two lists. A postback gets a
    ''' new page instance, so this field is not set during the save handlers.
    ''' </summary>
    Dim obj_GetDataTable As GetDataTables
    ''' <summary>
    ''' Refreshes the two caption labels on every request. All list filling, date setup and loading
    ''' of an existing entry run only on the first, non-postback request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Captions come from custom labels in session, so the page shows the site's own word for a
        ' project or activity followed by a suffix.
        lblProect.Text = Session("gs_Project_CusLabels_0") & " Name:"
        lblActivity.Text = Session("Activity_CustomLabel") & ":"
        If Not Page.IsPostBack Then
            ' Must run before the helper below is configured, because it refreshes the
            ' MaximumRecords and UseProjectCtrl session values read a few lines down.
            fp_GetOtherSettings()
            ' The provider name is compared case-insensitively, so "jet" or "Jet" also picks the
            ' MSAccess dialect; any other value uses the SQL dialect. Session must hold
            ' gs_DataProvider, since ToString is called on it.
            If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                obj_GetDataTable = New GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else

                obj_GetDataTable = New GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)

            End If
            obj_GetDataTable.CurrentProjectID = ""
            obj_GetDataTable.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
            obj_GetDataTable.EmpFilter = ""
            obj_GetDataTable.FiltersONOFF = False
            ' Builds each project's display text as the ID, the " |. " separator and the name.
            ' GetProjectName and the Split calls in the save code take the text apart again at
            ' that separator.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            ' Falls back to 1000 rows when no maximum has been stored in session.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If
            If Session("UseProjectCtrl") IsNot Nothing Then
                obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
            Else
                obj_GetDataTable.ProjectControl = False
            End If
            ' CBool of a missing session value gives False, so each of these three switches is off
            ' unless set elsewhere.
            obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTE_SkipEmployeeControl"))
            obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTERUDNUrTEs"))
            obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_TEAllow_RUD_EmpMNGR"))

            ' Both lists are limited to active records for the time-card context. A Nothing result
            ' leaves the matching dropdown empty instead of failing.
            Dim objProjectTable As DataTable = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
            Dim objActivityTable As DataTable = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

            ' Add Project.
            If objProjectTable IsNot Nothing Then
                Dim objDataRow As DataRow = objProjectTable.NewRow
                ' A blank row is put first so the dropdown starts with no project chosen. The save
                ' code then finds no project row for the empty ID and asks the user to pick one.
                objDataRow(0) = ""
                objProjectTable.Rows.InsertAt(objDataRow, 0)

                ddProjID.DataSource = objProjectTable

                ddProjID.DataTextField = "ID"
                ddProjID.DataValueField = "ID"
                ddProjID.DataBind()
            End If


            ' Add Activity.
            If objActivityTable IsNot Nothing Then
                Dim objDataRow As DataRow = objActivityTable.NewRow
                ' Same blank first row for activities, so no activity is preselected.
                objDataRow(0) = ""
                objActivityTable.Rows.InsertAt(objDataRow, 0)

                ddActID.DataSource = objActivityTable

                ddActID.DataTextField = "ID"
                ddActID.DataValueField = "ID"
                ddActID.DataBind()
            End If
            ' After binding, the blank first row is selected by default, so the text is normally
            ' empty and this block is skipped on a fresh load.
            If ddActID.Text <> "" Then
                Dim strBillableValue As String = ddActID.SelectedItem.Text
                ' CChar keeps only the first character of the separator, a space, so the text is
                ' split on spaces. For "ABC |. Design |. B |. 0.25" the items are ABC, |., Design,
                ' |., B, so item 4 is the billable marker when the ID and description contain no
                ' spaces.
                If strBillableValue.Split(CChar(" |. "))(4) = "B" Then
                    chkBillable.Checked = True
                Else
                    chkBillable.Checked = False
                End If
            End If
            ' Starts with 31 days so any day number can be selected before a month change trims
            ' the list.
            Call AddDays(31)
            Call Addyears()
            ' Addyears always runs past the current year, so this value exists in the list.
            ddYear.SelectedValue = Date.Now.Year.ToString

            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            'get and add the months name to the dropdown
            Dim strMonths As New Generic.List(Of String)(Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames)

            'remove the last item in the list because it is blank - the 13th month
            strMonths.RemoveAt(12)
            ' Items are the culture's abbreviated month names in calendar order, so SelectedIndex
            ' plus one is the month number used by ddMonth_SelectedIndexChanged.
            ddMonth.DataSource = strMonths
            ddMonth.DataBind()

            ' A missing TEID query value means add mode; any TEID switches the page to editing
            ' that entry.
            If Request.QueryString.Get("TEID") Is Nothing Then
                lblTitle.Text = "Add Time Entry"
                ' Defaults the date pickers to today; the month is chosen by index because the
                ' items are culture-dependent names.
                ddDay.SelectedValue = CStr(Date.Today.Day)
                ddMonth.SelectedIndex = Date.Today.Month - 1
                ddYear.SelectedValue = CStr(Date.Today.Year)
            Else
                lblTitle.Text = "Update Time Entry"
                ' Loads the stored entry over the defaults just set for the lists.
                Call FillControls()
            End If

            ' The browser title follows whichever heading the mode chose.
            Me.Page.Title = lblTitle.Text
        End If


    End Sub
    ''' <summary>
    ''' This procedure fills the controls if it is an update.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub FillControls()
        ' Loads one existing entry and copies its values into the controls. The dropdowns are set
        ' by matching the exact display text that Page_Load bound into them.
        Dim objTimeEntry As DORVEDOR_TimeEntry.TimeEntry
        If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
            objTimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else

            objTimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        ' Request searches the query string and other request collections, so TEID is found even
        ' without QueryString.Get.
        objTimeEntry.TEID = Request("TEID").ToString
        '   Only the user's own entries, as the time viewer lists them.
        If objTimeEntry.GetTimeEntryDetails("") = False OrElse UCase(objTimeEntry.EmployeeID) <> UCase(Session("gs_UserID")) Then
            ' On a failed load or someone else's entry, the controls keep the add-mode defaults
            ' and the title still reads Update.
            Exit Sub
        End If

        ' ddDay still holds 31 items from Page_Load, so any stored day can be selected.
        ddDay.SelectedValue = CStr(objTimeEntry.TEDate.Day)
        ' The helper's result must equal one of the abbreviated month names bound to ddMonth, or
        ' the selection will not match.
        ddMonth.SelectedValue = gf_ConvertMonthNumberToName(CStr(objTimeEntry.TEDate.Month))
        ddYear.SelectedValue = CStr(objTimeEntry.TEDate.Year)
        ' Rebuilds the same "ID |. Name" text used for the project list, so the scalar result can
        ' be matched against an item value.
        Dim strQuery As String = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project WHERE ProjectID='" & fp_SqlQuote(objTimeEntry.ProjectID) & "';"

        Dim strValue As String = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

        ddProjID.SelectedValue = strValue
        lblProjectName.Text = objTimeEntry.ProjectName
        If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
            ' Jet needs & for joining text and IIf for the test; a stored -1 means billable. The
            ' result has the form "ID |. Description |. B or NB |. minimum hours".
            strQuery = "SELECT ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' &  AC_MinHours AS ID FROM Activity WHERE ActivityID='" & fp_SqlQuote(objTimeEntry.ActivityID) & "';"

        Else
            ' SQL Server joins text with +, so AC_MinHours is cast to varchar; without the cast, +
            ' with a number would be treated as numeric addition.
            strQuery = "SELECT ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' +  cast(AC_MinHours as varchar) AS ID FROM Activity  WHERE ActivityID='" & fp_SqlQuote(objTimeEntry.ActivityID) & "';"
        End If
        strValue = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

        ' Selects the activity by that full four-part text, which must match the value bound from
        ' the activity table.
        ddActID.SelectedValue = strValue
        txtTEHours.Text = CStr(objTimeEntry.aHours)
        txtTECostRate.Text = CStr(objTimeEntry.CostRate)
        txtTEBillRate.Text = CStr(objTimeEntry.BillRate)
        txtTEMemo.Text = objTimeEntry.Memo
        txtTEDescription.Text = objTimeEntry.Description
        ' Billable, approved and extra-work flags are stored as numbers, and CBool maps any
        ' nonzero value to checked.
        chkBillable.Checked = CBool(objTimeEntry.Billable)
        chkApproved.Checked = CBool(objTimeEntry.IsApproved)
        chkOT.Checked = objTimeEntry.IsOverTime
        chkXtra.Checked = CBool(objTimeEntry.ExtraWork)
        chkApproved.Checked = CBool(objTimeEntry.IsApproved)
        ' An approved entry can be saved only when both posted-edit and update rights are on;
        ' otherwise Save is disabled. An unapproved entry leaves the button's state unchanged.
        If chkApproved.Checked = True Then
            If Session("gi_TEAllowPostedEdit") = True Then
                If Session("giTEAllowUpdate") = True Then
                    cmdSave.Enabled = True
                Else
                    cmdSave.Enabled = False
                End If
            Else
                cmdSave.Enabled = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies time-card settings into session for this and other time-card pages. Each value comes
    ''' from gf_GetSettings with a key and a default, either per login user or system-wide, so later
    ''' code reads session instead of the database.
    ''' </summary>
    Sub fp_GetOtherSettings()
        ' Any failing read is skipped and the rest still run, leaving that session key at its
        ' previous value.
        On Error Resume Next

        ' The login ID is upper-cased once and reused as the user key for the per-user settings
        ' below.
        Dim TCLoginUser As String = UCase(Session("gs_UserID"))
        Dim strSortFields() As String = Nothing
        Dim TCRGridSortOrder As String = String.Empty

        'set TimeCard Viewer EMPLOYEE LIST - SORT FIELDS
        Session("TCWV_EmployeeListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCWV_EMP_SORTFLD", "EmployeeID", True, TCLoginUser)

        'set TimeCard Viewer TIME GRID  - SORT FIELDS
        TCRGridSortOrder = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCWV_GRD_SORTFLD", "ASC", True, TCLoginUser)
        ' Stores the grid sort order, defaulting to ascending when no setting exists.
        Session("TCWV_GridSortOrder") = TCRGridSortOrder
        'set TimeCard Viewer PROJECT LIST - SORT FIELDS
        Session("TCWV_ProjectListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCWV_PROJ_SORTFLD", "ProjectID", True, TCLoginUser)

        'set TimeCard Viewer ACTIVITY LIST - SORT FIELDS
        Session("TCWV_ActivityListSortField") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCWV_ACTIVITY_SORTFLD", "ActivityID", True, TCLoginUser)

        'set Showvendors for TimeCard Viewer
        Session("ShowVendors") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCWV_SHOW_VENDORS", "True", True, TCLoginUser))

        'set RETURN NEW MODE for TimeCard
        Session("RBAddNewModeTE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "RETURN_NEW_MODE_TE", "True", True, TCLoginUser))

        'set if auto-approved is on
        If (TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AutoApproveTE", CStr(Session("gs_SettingPath"))) = -1) And (Session("giAllowToApproveTEs") = True) Then
            ' Approval can only be ticked when the application setting returns -1 and the user may
            ' approve entries. The same result is kept in session as AutoApproveTE.
            chkApproved.Enabled = True
            Session("AutoApproveTE") = True
        Else
            chkApproved.Enabled = False
            Session("AutoApproveTE") = False
        End If

        'set Show A Hrs for TimeCard 
        Session("ShowAHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_A_HRS", "True", False, ""))

        'Show B Hrs for TimeCard
        Session("ShowBHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_B_HRS", "False", False, ""))

        ' DONT Show TOTALS SYSTEM for TimeCard
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_TOTALS_SYS", "False", False, ""))

        ' DONT Show TOTALS USER for TimeCard
        Session("DoNotShowTotalsUser") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_TOTALS_USER", "0", True, CStr(Session("gs_UserID").ToUpper())))

        'set MAXIMUM RECORDS for TimeCard
        Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, "")

        ' Project control for Employee....
        If TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProjectControl", CStr(Session("gs_SettingPath"))) = -1 Then
            ' Setting True first makes CStr produce "True" as the default for the database read on
            ' the next line. Without the licence setting, project control is always off.
            Session("UseProjectCtrl") = True
            Session("UseProjectCtrl") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "USE_PROJECT_CONTROL", CStr(Session("UseProjectCtrl")), False, ""))
        Else
            Session("UseProjectCtrl") = False

        End If

        'set First Day of week for the user in TimeCard 
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        'Set the Minimum Time Entry increment
        Session("MinTimeIncrement") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_TIMEINCR", "0.25", False, "")

        'MODULE_FRMTIMECARD_SSTIMEINCR
        Session("SSTimeIncr") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_FRMTIMECARD_SSTIMEINCR", "15", False, "")


        ' Date settings
        Session("DATE_ENT_OLDER") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        ' Both date windows default to 365 days. updateTimeEntry and saveTimeEntry compare the
        ' entry date against them unless the user may go beyond these limits.
        Session("DATE_ENT_GREATER") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")


        'set Show WEEKENDS for the user 
        Session("ShowWeekEnds") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_WEEKENDS", "0", True, CStr(Session("gs_UserID").ToUpper())))

        'set Show Start and Stop for TimeCard 
        Session("SHOW_START_STOP") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_START_STOP", "0", True, TCLoginUser))


        'set Show ALLOW_NEG_TE for TimeCard 
        Session("AllowNegTE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "ALLOW_NEG_TE", "0", False, ""))

    End Sub

    ''' <summary>
    ''' The presence of TEID in the query string picks between inserting a new entry and updating
    ''' the current one.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        If Request.QueryString.Get("TEID") Is Nothing Then
            Call fp_SaveTE()
        Else
            Call fp_UpdateTE()
        End If
    End Sub
    ''' <summary>
    ''' this procedure updates a time entry
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_UpdateTE()
        ' Trim makes hours of only spaces count as empty.
        If txtTEHours.Text.Trim.Length <= 0 Then
            Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            Exit Sub
        End If

        ' The setting's text is compared with True, and the default "1" converts to True, so
        ' zero-hour entries are allowed unless the setting says otherwise.
        If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "") = True Then
            If updateTimeEntry() Then
                ' In return-new-mode, Save stays enabled after a successful update; otherwise it
                ' is disabled to stop a second submit.
                If Session("RBAddNewModeTE") = True Then
                Else
                    cmdSave.Enabled = False
                End If

            Else
                'save time entry failed or rejected by user
            End If
        Else
            ' Only the exact texts "", "0" and "0.0" count as zero, so "0.00" goes on to the
            ' update. In update mode a zero entry just disables Save without a message.
            If txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0" Then
                cmdSave.Enabled = False
            Else
                If updateTimeEntry() Then

                    If Session("RBAddNewModeTE") = True Then
                        Exit Sub
                    Else
                        cmdSave.Enabled = False
                    End If
                Else
                    'save time entry failed or rejected by user
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Update the time entry.
    ''' </summary>
    ''' <returns>boolean to represent success: true, failure: false.</returns>
    ''' <remarks></remarks>
    Private Function updateTimeEntry() As Boolean
        ' Turns the three date dropdowns into one text date, checks it against the allowed window,
        ' then reloads the stored entry. It overlays the form values on that entry and calls
        ' UpdateTimeEntry with the previous hours.
        Dim strTeDateString As String
        ' The day comes first unless the culture's short date pattern is exactly M/d/yyyy. The
        ' month part is the abbreviated name, for example "5/Mar/2024" against "Mar/5/2024", which
        ' CDate then parses.
        If System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern <> "M/d/yyyy" Then
            strTeDateString = ddDay.SelectedValue & "/" & ddMonth.SelectedValue & "/" & ddYear.SelectedValue
        Else
            strTeDateString = ddMonth.SelectedValue & "/" & ddDay.SelectedValue & "/" & ddYear.SelectedValue
        End If
        
        ' The day difference is counted from the entry date to today, so a past date is positive
        ' and a future one negative; an entry 10 days old gives 10.
        Dim intLimitDate As Integer = DateDiff(DateInterval.Day, CDate(strTeDateString), CDate(Now.ToShortDateString))
        ' Users with giTEAdjustDateBeyondSystemSettings skip the whole date-window check.
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim intLimitHistoric As Integer = CInt(Session("DATE_ENT_OLDER"))
            Dim intLimitFuture As Integer = CInt(Session("DATE_ENT_GREATER"))
            Select Case intLimitDate
                Case Is = 0
                    '   proceed to save
                Case Is > 0
                    ' TimeEntry date is older than today
                    If intLimitDate <= intLimitHistoric Then
                        ' proceed to save
                    Else
                        Dim strMessage As String = "Your security settings restrict you from recording a time entry \n"
                        strMessage &= "that is more than " & CStr(intLimitHistoric) & " days old."
                        ' A startup script runs once the page's markup has loaded, and \n inside
                        ' the string breaks the alert onto two lines.
                        Call Me.Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & strMessage & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    ' TimeEntry date is greater than today and that is NOT allowed
                    If 0 - intLimitDate <= intLimitFuture Then
                        ' proceed to save
                    Else
                        Dim strMessage As String = "Your security settings restrict you from recording a time entry \n"
                        strMessage &= "that is more than " & CStr(intLimitFuture) & " days in advance."
                        Call Me.Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & strMessage & "') </script>")
                        Return False
                    End If
            End Select
        End If
        ' When negative hours are not allowed, negative hours end the update with no alert.
        If (Session("AllowNegTE") = False) And CDbl(gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text.Trim) < 0) Then

            Return False

        End If
        ' Split with the whole " |. " string keeps the activity ID as item 0 even when the
        ' description holds spaces.
        Dim strArrayActivityID() As String = Split(ddActID.SelectedValue, " |. ")
        Dim strActivityID As String = strArrayActivityID(0)

        ' The four leave-type activity IDs are read again on each save, defaulting to GEN:VAC,
        ' GEN:SICK, GEN:HOL and GEN:COMP.
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_COMP", "GEN:COMP", False, "")
        Dim blnIgnoreOTRates As Boolean = False
        ' Overtime rates are skipped only when the activity is one of those four, the overtime box
        ' is ticked, and the session flag asks for it.
        If (((strActivityID = Session("gs_DefaultGENVAC")) Or (strActivityID = Session("gs_DefaultGENSICK")) Or (strActivityID = Session("gs_DefaultGENHOL")) Or (strActivityID = Session("gs_DefaultGENCOMP"))) And (chkOT.Checked) And (Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True)) Then
            blnIgnoreOTRates = True
        Else
            blnIgnoreOTRates = False
        End If

        Dim obj_TimeEntry As DORVEDOR_TimeEntry.TimeEntry
        If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
            obj_TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else

            obj_TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If
        ' The entry is reloaded from the database so unchanged fields keep their stored values.
        ' The ownership check that follows stops the user from changing another employee's entry.
        obj_TimeEntry.TEID = Request.QueryString.Get("TEID")
        obj_TimeEntry.GetTimeEntryDetails("")
        If UCase(obj_TimeEntry.EmployeeID) <> UCase(Session("gs_UserID")) Then Return False
        ' The old hours are kept before the form overwrites aHours, because UpdateTimeEntry
        ' receives them separately.
        Dim dblTempAHourHolder As Double = obj_TimeEntry.aHours
        If obj_TimeEntry.ActivityID = ddActID.SelectedValue Then
            ' Both branches load the activity row, but only the other branch also refreshes the
            ' three tax rates from it.
            obj_TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & fp_SqlQuote(Split(ddActID.SelectedValue, " |. ")(0)) & "'", 0, 10, 10, False)
        Else
            obj_TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & fp_SqlQuote(Split(ddActID.SelectedValue, " |. ")(0)) & "'", 0, 10, 10, False)
            'Activity Billing 
            If Not IsDBNull(obj_TimeEntry.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                obj_TimeEntry.Tax1 = CDbl(obj_TimeEntry.ActivityTable.Rows(0).Item("Tax1_Rate"))
            Else
                obj_TimeEntry.Tax1 = 0
            End If
            If Not IsDBNull(obj_TimeEntry.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                obj_TimeEntry.Tax2 = CDbl(obj_TimeEntry.ActivityTable.Rows(0).Item("Tax2_Rate"))
            Else
                obj_TimeEntry.Tax2 = 0
            End If
            If Not IsDBNull(obj_TimeEntry.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                obj_TimeEntry.Tax3 = CDbl(obj_TimeEntry.ActivityTable.Rows(0).Item("Tax3_Rate"))
            Else
                obj_TimeEntry.Tax3 = 0
            End If
        End If
        obj_TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & fp_SqlQuote(Session("gs_UserID").ToString) & "'", 0, 10, 10, False)
        ' The blank first project item gives an empty ID, finds no row, and ends with the "Please
        ' select" alert.
        Dim objProjectTable As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Project WHERE ProjectID='" & fp_SqlQuote(Split(ddProjID.SelectedValue, " |. ")(0)) & "'", 0, 10, 10, False)
        If objProjectTable Is Nothing OrElse objProjectTable.Rows.Count = 0 Then
            Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript>alert('Please select a " & CStr(Session("gs_Project_CusLabels_0")) & ".') </script>")
            Return False
        End If
        obj_TimeEntry.ProjectTable = objProjectTable

        ' The description is written only when editing is allowed, and it is cut to its first 100
        ' characters.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then

                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If

            End If

            obj_TimeEntry.Description = txtTEDescription.Text
        End If
        obj_TimeEntry.IsOverTime = chkOT.Checked
        ' CInt of a checked box gives -1 and of an unchecked box 0, matching the -1 true value
        ' that the activity queries test for.
        obj_TimeEntry.ExtraWork = CInt(chkXtra.Checked)
        obj_TimeEntry.Billable = CInt(chkBillable.Checked)

        If txtTEBillRate.Text <> "" Then
            obj_TimeEntry.BillRate = gf_ConvertUSNumToGlobalDecimal(txtTEBillRate.Text)
        End If
        If txtTECostRate.Text <> "" Then
            obj_TimeEntry.CostRate = gf_ConvertUSNumToGlobalDecimal(txtTECostRate.Text)
        End If

        obj_TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = blnIgnoreOTRates

        If txtTEHours.Text <> "" Then
            ' Actual and entered hours both take the same converted value from the hours box.
            obj_TimeEntry.aHours = gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
            obj_TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
        End If

        ' An empty increment setting falls back to a quarter hour before it is converted.
        If Session("MinTimeIncrement") = "" Then
            Session("MinTimeIncrement") = "0.25"
        End If
        obj_TimeEntry.MinimumTimeIncrement = gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement")))

        obj_TimeEntry.IsApproved = CInt(chkApproved.Checked)
        ' The approver is always the logged-in user, whether or not the box is ticked.
        obj_TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
        obj_TimeEntry.TEDate = CDate("#" & strTeDateString & "#")
        obj_TimeEntry.Memo = txtTEMemo.Text

        Dim blnSuccess As Boolean = obj_TimeEntry.UpdateTimeEntry(dblTempAHourHolder)
        ' The entry's return message is shown whether the update succeeded or not.
        Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript>alert('" & obj_TimeEntry.ReturnMessage & "') </script>")

        Return blnSuccess

    End Function

    Private Sub fp_SaveTE()


        ' A blank hours field turns the label red and keeps Save available so the user can correct
        ' it.
        If txtTEHours.Text.Trim.Length <= 0 Then
            lblHours.Style("color") = "Red"
            cmdSave.Enabled = True
            Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
            Exit Sub
        End If

        ' An empty description is filled with the chosen activity's own description before saving.
        If txtTEDescription.Text.Trim.Equals(String.Empty) Then
            Dim strQuery As String = "SELECT ActivityDescription FROM Activity WHERE ActivityID = '" & fp_SqlQuote(Split(ddActID.SelectedValue, " |. ")(0)) & "';"
            txtTEDescription.Text = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        End If

        ' The project name label is filled from the database when the dropdown change event has
        ' not already set it.
        If lblProjectName.Text.Trim.Equals(String.Empty) Then
            Dim strQuery As String = "SELECT ProjectName FROM Project WHERE ProjectID = '" & fp_SqlQuote(Split(ddProjID.SelectedValue, " |. ")(0)) & "';"
            lblProjectName.Text = gf_ExecuteQueryScalar(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))

        End If
        If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "") = True Then
            If saveTimeEntry() = True Then

                ' Redirect with True ends the response, so the alert registered by saveTimeEntry
                ' never reaches the browser after a successful insert.
                Response.Redirect("mTimeViewer.aspx", True)
            Else
                'save time entry failed or rejected by user
            End If
        Else
            ' Same exact-text zero test as the update path, but here the user gets an alert and
            ' the label turns red.
            If txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0" Then
                lblHours.ForeColor = System.Drawing.Color.Red
                Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript> alert('Zero Hour Time entry is not allowed.'); </script>")
            Else
                If saveTimeEntry() = True Then
                    Response.Redirect("mTimeViewer.aspx", True)
                Else
                    'save time entry failed or rejected by user
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Save the whole time entry.
    ''' </summary>
    ''' <returns>boolean representing success: true or failure: false.</returns>
    ''' <remarks></remarks>
    Private Function saveTimeEntry() As Boolean
        ' Builds the entry date text through the shared helper from the day, month name and year.
        ' It then goes through the same window check as updateTimeEntry.
        Dim strTeDateString As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        Dim intLimitDate As Integer = DateDiff(DateInterval.Day, CDate(strTeDateString), CDate(Now.ToShortDateString))
        If Session("giTEAdjustDateBeyondSystemSettings") = False Then
            Dim intLimitHistoric As Integer = CInt(Session("DATE_ENT_OLDER"))
            Dim intLimitFuture As Integer = CInt(Session("DATE_ENT_GREATER"))
            Select Case intLimitDate
                Case Is = 0
                    '   proceed to save
                Case Is > 0
                    ' TimeEntry date is older than today
                    If intLimitDate <= intLimitHistoric Then
                        ' proceed to save
                    Else
                        Dim strMessage As String = "Your security settings restrict you from recording a time entry \n"
                        strMessage &= "that is more than " & CStr(intLimitHistoric) & " days old."
                        Call Me.Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & strMessage & "') </script>")
                        Return False
                    End If
                Case Is < 0
                    ' TimeEntry date is greater than today and that is NOT allowed
                    If 0 - intLimitDate <= intLimitFuture Then
                        ' proceed to save
                    Else
                        Dim strMessage As String = "Your security settings restrict you from recording a time entry \n"
                        strMessage &= "that is more than " & CStr(intLimitFuture) & " days in advance."
                        Call Me.Page.ClientScript.RegisterStartupScript(GetType(mAddEditTE), "Alert1Message", "<script language=Javascript>alert('" & strMessage & "') </script>")
                        Return False
                    End If
            End Select
        End If

        ' With negatives prohibited, an empty hours field also ends the save.
        If Session("AllowNegTE") = False Then 'if negative hours are prohibited
            If txtTEHours.Text.Trim = "" Then 'if hours are empty abort
                Return False
            Else
                If CDbl(gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text.Trim) < 0) Then 'if hours are less than zero abort
                    Return False
                End If
            End If
        End If

        Dim strArrayActivityID() As String = Split(ddActID.SelectedValue, " |. ")
        Dim strActivityID As String = strArrayActivityID(0)

        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "MODULE_ACTIVITY_COMP", "GEN:COMP", False, "")
        Dim obj_TimeEntry As DORVEDOR_TimeEntry.TimeEntry
        If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
            obj_TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else

            obj_TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        ' The insert gets the user's overtime right, plus fresh activity, employee and project
        ' rows, each looked up by the ID part of the dropdown text or by the login ID.
        obj_TimeEntry.AllowOverTime = CBool(Session("gi_TEAllow_OT"))
        obj_TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & fp_SqlQuote(Split(ddActID.SelectedValue, " |. ")(0)) & "'", 0, 10, 10, False)
        obj_TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & fp_SqlQuote(Session("gs_UserID").ToString) & "'", 0, 10, 10, False)
        Dim objProjectTable As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Project WHERE ProjectID='" & fp_SqlQuote(Split(ddProjID.SelectedValue, " |. ")(0)) & "'", 0, 10, 10, False)
        If objProjectTable Is Nothing OrElse objProjectTable.Rows.Count = 0 Then
            Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript>alert('Please select a " & CStr(Session("gs_Project_CusLabels_0")) & ".') </script>")
            Return False
        End If
        obj_TimeEntry.ProjectTable = objProjectTable
        ' Appending "" turns a DBNull BudgetID into an empty string, so a project without a budget
        ' skips the budget check.
        Dim strBudgetID As String = CStr(obj_TimeEntry.ProjectTable.Rows(0).Item("BudgetID") & "")
        Dim intUse_EmpfromBudgetOnly As Int16 = CShort(obj_TimeEntry.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & "")
        ' Comparing the Int16 with True converts True to -1, so only a stored -1 turns on
        ' budget-only time entry.
        If intUse_EmpfromBudgetOnly = True And Not strBudgetID = "" Then

            ' First looks for the employee listed directly on a budget activity of this project's
            ' budget.
            Dim strQuery As String = "SELECT EmployeeID FROM BudgetActivity WHERE "
            strQuery += "BudgetID = '" & fp_SqlQuote(strBudgetID) & "' AND "
            strQuery += "EmployeeID = '" & fp_SqlQuote(obj_TimeEntry.EmployeeID) & "';"
            Dim cmdObj As New OleDb.OleDbCommand(strQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim drObj As OleDb.OleDbDataReader = cmdObj.ExecuteReader
            ' The first reader is closed before the same command runs again on the same
            ' connection.
            If Not drObj.Read Then
                drObj.Close()

                ' Otherwise it accepts the employee through an employee group linked to the
                ' budget. The ? marker takes the parameter added below by position.
                strQuery = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail "
                strQuery &= "ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE "
                strQuery &= "((BudgetActivity.BudgetID = '" & fp_SqlQuote(strBudgetID) & "') AND (EmployeeGroupDetail.EmployeeID = ?));"

                cmdObj.CommandText = strQuery
                cmdObj.Parameters.AddWithValue("@EmployeeID", obj_TimeEntry.EmployeeID & "")

                drObj = cmdObj.ExecuteReader

                ' No match by either route blocks the entry and explains the budget restriction
                ' using the site's custom labels.
                If Not drObj.Read Then
                    If drObj.IsClosed = False Then drObj.Close()
                    drObj = Nothing
                    cmdObj = Nothing
                    Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "BudgetMessage",
                        "<script language=Javascript>alert('" &
                        "You are not allowed to record time against this " &
                        Session("gs_Project_CusLabels_0") & ". REASON: The " &
                        Session("gs_Project_CusLabels_0") & " has a " &
                        Session("Budget_CustomLabel") & " associated to it. Also, " &
                        "the " & Session("gs_Project_CusLabels_0") & " settings have been restricted to time " &
                        "entry to those " & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " &
                        Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and therfore is restricted." &
                        "') </script>")

                    Return False
                Else
                    drObj.Close()
                End If

            End If

            ' Releases the reader and command on every path that reaches here, whether it matched
            ' directly or through a group.
            If drObj.IsClosed = False Then drObj.Close()
            drObj = Nothing
            cmdObj = Nothing

        End If


        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then

                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If

            End If
            'gi_TEAllowDescriptionEdit  get value from edit screen description textbox
            obj_TimeEntry.Description = txtTEDescription.Text

        End If


        obj_TimeEntry.GeneralTimeEntry = New GeneralTimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection))
        obj_TimeEntry.GetCorrectRates = New RatesForTimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection))
        obj_TimeEntry.IsOverTime = chkOT.Checked
        obj_TimeEntry.ExtraWork = CInt(chkXtra.Checked)
        ' With the billable box disabled, the flag comes from the activity's own ActivityBillable
        ' column.
        If chkBillable.Enabled = False Then
            If obj_TimeEntry.ActivityTable IsNot Nothing Then
                obj_TimeEntry.Billable = CInt(obj_TimeEntry.ActivityTable.Rows(0).Item("ActivityBillable"))
            End If
        Else
            obj_TimeEntry.Billable = CInt(chkBillable.Checked)
        End If
        ' The start/stop increment defaults to "15" when none is stored in session.
        obj_TimeEntry.SSTimeIncr = CStr(IIf(Session("SSTimeIncr") Is Nothing, "15", Session("SSTimeIncr")))

        If txtTEBillRate.Text <> "" Then
            obj_TimeEntry.BillRate = gf_ConvertUSNumToGlobalDecimal(txtTEBillRate.Text)
        End If
        If txtTECostRate.Text <> "" Then
            obj_TimeEntry.CostRate = gf_ConvertUSNumToGlobalDecimal(txtTECostRate.Text)
        End If

        If txtTEHours.Text <> "" Then
            obj_TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
            obj_TimeEntry.aHours = gf_ConvertUSNumToGlobalDecimal(txtTEHours.Text)
        End If
        obj_TimeEntry.MinimumTimeIncrement = gf_ConvertUSNumToGlobalDecimal(CStr(Session("MinTimeIncrement")))

        obj_TimeEntry.IsApproved = CInt(chkApproved.Checked)
        obj_TimeEntry.ApprovedBy = UCase(Session("gs_UserID"))
        obj_TimeEntry.TEDate = CDate("#" & strTeDateString & "#")
        obj_TimeEntry.Memo = txtTEMemo.Text

        Dim objIsSub As Object = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & fp_SqlQuote(CStr(Session("gs_UserID"))) & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))

        ' Only a stored -1 marks the user as a sub; any other value is saved as 0.
        obj_TimeEntry.IsSub = CInt(IIf(objIsSub.ToString = "-1", "-1", "0"))

        ' Like the update, the insert's message is registered as an alert whatever the outcome.
        Dim blnSuccess As Boolean = obj_TimeEntry.InsertTimeEntry()
        Call Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditTE), "Alert Message", "<script language=Javascript>alert('" & obj_TimeEntry.ReturnMessage & "') </script>")
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Doubles single quotes so a value can stand inside a quoted SQL literal.
    ''' </summary>
    Private Function fp_SqlQuote(ByVal value As String) As String
        If value Is Nothing Then
            Return value
        End If
        ' For example O'Brien becomes O''Brien; a Nothing value is returned unchanged.
        Return value.Replace("'", "''")
    End Function

    Protected Sub ddMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddMonth.SelectedIndexChanged

        ' The month number comes from the list position, because the item text is a
        ' culture-dependent name.
        Dim strSelectedMonth As String = (CStr(ddMonth.SelectedIndex + 1))
        Dim shtNumberOfDays As Int16 = 0

        Select Case strSelectedMonth
            Case "1"
                shtNumberOfDays = 31
            Case "2"
                ' February's length depends on the selected year: 29 days in a leap year, 28
                ' otherwise.
                shtNumberOfDays = CShort(Date.DaysInMonth(CInt(ddYear.SelectedValue), 2))
            Case "3"
                shtNumberOfDays = 31
            Case "4"
                shtNumberOfDays = 30
            Case "5"
                shtNumberOfDays = 31
            Case "6"
                shtNumberOfDays = 30
            Case "7"
                shtNumberOfDays = 31
            Case "8"
                shtNumberOfDays = 31
            Case "9"
                shtNumberOfDays = 30
            Case "10"
                shtNumberOfDays = 31
            Case "11"
                shtNumberOfDays = 30
            Case "12"
                shtNumberOfDays = 31
        End Select

        ' Rebuilding the day list drops the old selection, so the day goes back to 1.
        Call AddDays(shtNumberOfDays)

    End Sub
    Private Sub AddDays(ByVal days As Int16)


        ' The list is cleared so a shorter month does not keep stale day numbers.
        If ddDay.Items.Count > 0 Then
            ddDay.Items.Clear()
        End If

        For i As Integer = 1 To days
            ddDay.Items.Add(i.ToString())
        Next

    End Sub
    ''' <summary>
    ''' Fills the year list from 1980 up to the later of 2020 and next year, so the current year and
    ''' the following one are always available.
    ''' </summary>
    Private Sub Addyears()
        ' This will add ranges of year to the dropdown
        For i As Integer = 1980 To Math.Max(2020, Date.Today.Year + 1)
            ddYear.Items.Add(i.ToString())
        Next
    End Sub

    Protected Sub ddProjID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddProjID.SelectedIndexChanged
        Call GetProjectName()
    End Sub

    Private Sub GetProjectName()
        Dim strValue As String = ddProjID.SelectedValue
        ' The separator is four characters long, so the name starts four past its position; "P100
        ' |. Main Street" gives "Main Street", and the blank item gives an empty label.
        Dim intSepPos As Integer = strValue.IndexOf(" |. ")
        If intSepPos >= 0 Then lblProjectName.Text = strValue.Substring(intSepPos + 4) Else lblProjectName.Text = ""
    End Sub

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        ' Leaves without saving and ends the response at once.
        Response.Redirect("mTimeViewer.aspx", True)
    End Sub
End Class
