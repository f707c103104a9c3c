Imports System.Web.UI.WebControls
Imports RenneLin.BQENUMS
Imports RenneLin.DORVEDOR_EmployeeProjectData

Namespace RenneLin.ProjectControl2
Partial Class Project_ProjectControl2
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Data object for the employee/project control lines. Page_Load creates it when it is Nothing,
    ''' which happens on every request because ASP.NET builds a new page instance for each one. The
    ''' click handlers fill its properties and call InsertRecord, UpdateRecord or DeleteRecord.
    ''' Page_PreRender then replaces it with a fresh instance to load the grid, so properties set
    ''' during an event never reach the grid query.
    ''' </summary>
    Private Obj_ProjCtrl2 As DORVEDOR_EmployeeProjectData.EmployeeProjectData

    ''' <summary>
    ''' Inserts a new control line from the entry fields. It runs after Page_Load, which created
    ''' Obj_ProjCtrl2, and before Page_PreRender, which rebinds the grid, so the new row appears in
    ''' the grid on the same response. Employee and project must both be filled; otherwise nothing
    ''' happens and no message is shown. The client onclick added in ControlAttributes runs
    ''' formValidation first and can cancel the postback.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
        If txtEmployee.Text = "" Or txtProject.Text = "" Then
            'Do not save
        Else
            Dim StartDate As String
            Dim EndDate As String

            ' A date is used only when all three dropdowns hold a real choice, and a single
            ' placeholder blanks the whole date. For example, month 3, day DD and year 2024 give
            ' StartDate "" rather than a partial date. gf_ConvertDateToString takes day, month and
            ' year in that order.
            If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
                StartDate = ""
            Else
                StartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
            End If
            If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
                EndDate = ""
            Else
                EndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
            End If

            ' ExpenseID and ActivityID are copied even when blank. An expense line leaves the
            ' activity empty and an activity line leaves the expense empty, as the grid selection
            ' handler shows.
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            Obj_ProjCtrl2.StartDate = StartDate
            Obj_ProjCtrl2.EndDate = EndDate

            ' Group flags use -1 for yes and 0 for no, which is VB's integer form of True and
            ' False. The employee flag comes from the txtIsEmpGroup marker. The activity and
            ' expense flags both read the txtIsGroup marker, and each is set only when its own ID
            ' box is filled.
            If txtEmployee.Text <> "" Then
                If txtIsEmpGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsEmpGroup = -1
                Else
                    Obj_ProjCtrl2.IsEmpGroup = 0
                End If
            End If
            If txtActivity.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsGroup = -1
                Else
                    Obj_ProjCtrl2.IsGroup = 0
                End If
            End If
            If txtExpense.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsExpGroup = -1
                Else
                    Obj_ProjCtrl2.IsExpGroup = 0
                End If
            End If

            ' Hours and units are assigned only when not blank; a blank box leaves the property as
            ' the freshly built object had it. CDbl converts with the server culture and raises an
            ' error for text that is not a number, so the client IsNumeric2 keyup check added in
            ' Page_PreRender is the first filter.
            If Not txtControlHours.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlHours = CDbl(txtControlHours.Text)
            End If
            If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlUnits = CDbl(txtControlUnits.Text)
            End If

            ' On success Save is disabled so a second click cannot insert the same line again.
            ' New, or picking a grid row, is what brings the buttons back.
            If Obj_ProjCtrl2.InsertRecord Then
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If
            ' The data object's message is shown whatever the outcome, so failures reach the user
            ' through the same alert. Employee and project stay filled while the detail fields and
            ' both group markers are cleared, ready for another line for the same pair.
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtExpense.Text = String.Empty
            txtIsGroup.Text = String.Empty
            txtIsEmpGroup.Text = String.Empty
            ' The insert is logged as "New" against the project ID before the panel is shown
            ' again.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "New", txtProject.Text)
            fp_SetControlLoc()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as btnSave_Click, for the link-style Save control. The two handlers must stay in
    ''' step, log entry included.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If txtEmployee.Text = "" Or txtProject.Text = "" Then
            'Do not save
        Else
            Dim StartDate As String
            Dim EndDate As String

            If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
                StartDate = ""
            Else
                StartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
            End If
            If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
                EndDate = ""
            Else
                EndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
            End If

            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            Obj_ProjCtrl2.StartDate = StartDate
            Obj_ProjCtrl2.EndDate = EndDate

            If txtEmployee.Text <> "" Then
                If txtIsEmpGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsEmpGroup = -1
                Else
                    Obj_ProjCtrl2.IsEmpGroup = 0
                End If
            End If
            If txtActivity.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsGroup = -1
                Else
                    Obj_ProjCtrl2.IsGroup = 0
                End If
            End If
            If txtExpense.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsExpGroup = -1
                Else
                    Obj_ProjCtrl2.IsExpGroup = 0
                End If
            End If

            If Not txtControlHours.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlHours = CDbl(txtControlHours.Text)
            End If
            If Not txtControlUnits.Text.Trim.Equals(String.Empty) Then
                Obj_ProjCtrl2.ControlUnits = CDbl(txtControlUnits.Text)
            End If

            If Obj_ProjCtrl2.InsertRecord Then
                btnSave.Enabled = False
                lnkSave.Enabled = False
            End If
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            txtActivity.Text = String.Empty
            txtControlHours.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtExpense.Text = String.Empty
            txtIsGroup.Text = String.Empty
            txtIsEmpGroup.Text = String.Empty
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "New", txtProject.Text)
            fp_SetControlLoc()
        End If
    End Sub

    ''' <summary>
    ''' Ends the page. It drops the four lookup tables that fp_FillDataTable and the TextChanged
    ''' handlers keep in Session, clears the data object reference, and registers a startup script
    ''' that calls the client function LogoutNavigator.
    ''' </summary>
    Protected Sub btnClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click

        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2Proj")
        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2EV")
        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2Act")
        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2Exp")

        'Dispose the page
        If Not Obj_ProjCtrl2 Is Nothing Then Obj_ProjCtrl2 = Nothing
        Me.Page.Dispose()
        Me.MaintainScrollPositionOnPostBack = False

        Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectControl2), _
                                      "Alert Message", _
                                      "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Link-style twin of btnClose_Click; it removes the same four Session keys.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2Proj")
        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2EV")
        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2Act")
        System.Web.HttpContext.Current.Session.Remove("ProjCtrl2Exp")

        'Dispose the page
        If Not Obj_ProjCtrl2 Is Nothing Then Obj_ProjCtrl2 = Nothing
        Me.Page.Dispose()
        Page.ClientScript.RegisterStartupScript(GetType(Project_ProjectControl2), _
                                      "Alert Message", _
                                      "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Runs on every request before the control events. If the session flag
    ''' MainSecurity_AllocateHoursAndUnits is False, the user gets the permission message and
    ''' Response.End stops the request, so nothing below runs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Session("MainSecurity_AllocateHoursAndUnits") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' JET in gs_DataProvider, in any letter case, selects the Access dialect; every other
        ' value selects SQL. The same test is repeated wherever a GetDataTables or
        ' EmployeeProjectData object is built.
        If Obj_ProjCtrl2 Is Nothing Then
            If Session("gs_DataProvider").ToUpper = "JET" Then
                Obj_ProjCtrl2 = New DORVEDOR_EmployeeProjectData.EmployeeProjectData(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else
                Obj_ProjCtrl2 = New DORVEDOR_EmployeeProjectData.EmployeeProjectData(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
            End If
        End If

        gp_AddGlobalClientVar(Page)

        ' First-request setup, where order matters. AllocateHrsAndUnitsSecurity stores
        ' Allocate_EmployeeControl before fp_FillDataTable reads it. fp_FillDataTable runs before
        ' ddViewBy has items, so at that moment ddViewBy.Text is empty and its project-view branch
        ' runs. ddViewBy is then filled with the project and employee labels, with the project
        ' label first and selected.
        If Not Page.IsPostBack Then

            Call AllocateHrsAndUnitsSecurity(CType(Session("gs_UserID"), String))
            fp_FillDataTable()
            ControlAttributes()

            ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
            ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
            ddViewBy.SelectedValue = Session("gs_Project_CusLabels_0").ToString
            gp_SetDDmonthDDdayLocation(ddStartMonth, ddStartDay)
            gp_SetDDmonthDDdayLocation(ddEndMonth, ddEndDay)

        End If

        ' Labels and grid headers are rebuilt from the session's custom labels on every request,
        ' postbacks included.
        lblActivity.Text = Session("Activity_CustomLabel") & " ID:"
        lblEmployeeID.Text = Session("gs_Employee_CusLabels_0") & " ID:"
        lblProjectID.Text = Session("gs_Project_CusLabels_0") & " ID:"
        lblExpense.Text = Session("EC_CustomLabel") & " ID:"

        ' Column positions match the cells read in gridEmpControlData_SelectedIndexChanged: 1 is
        ' the line ID, 2 the employee, 3 the project, 4 the activity or expense ID, 5 the hours or
        ' units, and 9 and 10 the start and end dates. The headers of columns 4 and 5 are fixed
        ' text because one column serves both kinds of line.
        With gridEmpControlData
            .Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
            .Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
            .Columns(4).HeaderText = "ID"
            .Columns(5).HeaderText = "Units"
            .Columns(6).HeaderText = " " & Session("EC_CustomLabel")
        End With

        Session("ViewbyReturn") = ddViewBy.Text

        ' Focus goes to the box that drives the current view: the project box in project view and
        ' the employee box in employee view.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            txtProject.Focus()
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            txtEmployee.Focus()
        End If
    End Sub

    ''' <summary>
    ''' The help button and help link open the same page through the client DisplayHelp function.
    ''' btnSave's onclick returns formValidation's result, so a false return stops the postback
    ''' before btnSave_Click runs.
    ''' </summary>
    Private Sub ControlAttributes()
        btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/allocate/control_hours.htm','false')")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/allocate/control_hours.htm','false')")
        btnSave.Attributes.Add("onclick", "javascript:return formValidation();")
    End Sub

    ''' <summary>
    ''' Loads the clicked grid row into the entry fields and switches the form from add mode to edit
    ''' mode.
    ''' </summary>
    Protected Sub gridEmpControlData_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles gridEmpControlData.SelectedIndexChanged
        ' A blank date cell renders as "&nbsp;", which resets the dropdowns to their placeholders;
        ' the save and update handlers then turn those placeholders into an empty date. A filled
        ' cell is parsed with CDate in the server culture, so "3/7/2024" under a month-first
        ' culture sets month 3, day 7, year 2024. Setting SelectedValue to a value the list lacks
        ' raises an error, so the dropdowns must hold every month, day and year the data can
        ' contain.
        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(9).Text) AndAlso gridEmpControlData.SelectedItem.Cells(9).Text.Trim <> "&nbsp;" Then

            Dim myDateTime As DateTime = CDate(gridEmpControlData.SelectedItem.Cells(9).Text)
            ddStartMonth.SelectedValue = myDateTime.Month
            ddStartDay.SelectedValue = myDateTime.Day
            ddStartYear.SelectedValue = myDateTime.Year
        Else
            ddStartMonth.SelectedValue = "MM"
            ddStartDay.SelectedValue = "DD"
            ddStartYear.SelectedValue = "YYYY"
        End If

        If Not IsDBNull(gridEmpControlData.SelectedItem.Cells(10).Text) AndAlso gridEmpControlData.SelectedItem.Cells(10).Text.Trim <> "&nbsp;" Then

            Dim myDateTime As DateTime = CDate(gridEmpControlData.SelectedItem.Cells(10).Text)
            ddEndMonth.SelectedValue = myDateTime.Month
            ddEndDay.SelectedValue = myDateTime.Day
            ddEndYear.SelectedValue = myDateTime.Year
        Else
            ddEndMonth.SelectedValue = "MM"
            ddEndDay.SelectedValue = "DD"
            ddEndYear.SelectedValue = "YYYY"
        End If

        ' lineid is the hidden key that cmdUpdate and cmddelete require. It stays set until
        ' another row is picked.
        lineid.Value = gridEmpControlData.SelectedItem.Cells(1).Text
        txtEmployee.Text = gridEmpControlData.SelectedItem.Cells(2).Text
        txtProject.Text = gridEmpControlData.SelectedItem.Cells(3).Text
        ' The row's chkIsExpense checkbox decides how cells 4 and 5 are read. An expense line
        ' fills the expense ID and units and locks activity and hours; any other line fills the
        ' activity and hours and locks the expense and units. If the row has no such checkbox,
        ' those four fields keep their previous values.
        Dim chkIsExpense As CheckBox = gridEmpControlData.SelectedItem.FindControl("chkIsExpense")

        If Not chkIsExpense Is Nothing Then
            If chkIsExpense.Checked = True Then
                txtExpense.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                txtControlUnits.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                txtActivity.Text = ""
                txtControlHours.Text = ""
                txtActivity.ReadOnly = True
                txtControlHours.ReadOnly = True
                txtExpense.ReadOnly = False
                txtControlUnits.ReadOnly = False
            Else
                txtActivity.Text = gridEmpControlData.SelectedItem.Cells(4).Text
                txtControlHours.Text = gridEmpControlData.SelectedItem.Cells(5).Text
                txtExpense.Text = ""
                txtControlUnits.Text = ""
                txtActivity.ReadOnly = False
                txtControlHours.ReadOnly = False
                txtExpense.ReadOnly = True
                txtControlUnits.ReadOnly = True
            End If
        End If

        ' Edit mode: Save is hidden and disabled, while Update and Delete are enabled.
        ' btnNew_Click reverses this.
        btnSave.Enabled = False
        lnkSave.Enabled = False
        cmdUpdate.Enabled = True
        lnkUpdate.Enabled = True
        cmddelete.Enabled = True
        lnkDelete.Enabled = True

        cmdUpdate.Visible = True
        lnkUpdate.Visible = True
        btnSave.Visible = False
        lnkSave.Visible = False
        fp_SetControlLoc()
    End Sub

    ''' <summary>
    ''' Builds the autocomplete lookup tables and stores them in Session under ProjCtrl2Proj,
    ''' ProjCtrl2EV, ProjCtrl2Act and ProjCtrl2Exp. Page_PreRender passes these key names to the
    ''' client GetItemsPC calls. This is called only from Page_Load on the first request.
    ''' </summary>
    Private Sub fp_FillDataTable()
        Dim obj_GetDT As AJAXEngine.GetDataTables = Nothing

        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
        End If

        ' Each project entry is the ID and name joined by " |. ", the same separator that
        ' fp_GetEmpVenWithGroups uses in the employee list.
        obj_GetDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' The project list depends on view and user. In employee view it holds the control
        ' projects for the employee in ProjIdSelecte. Otherwise a non-supervisor gets the control
        ' projects for their own user ID, while SUPERVISOR, compared without regard to case, gets
        ' all active projects through the TimeCardPage calling mode.
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            obj_GetDT.CurrentEmployeeID = Session("ProjIdSelecte").ToString.Trim
            Session("ProjCtrl2Proj") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlProject, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
        Else
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                obj_GetDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                obj_GetDT.CurrentEmployeeID = Session("gs_UserID").ToString
                obj_GetDT.SkipEmployeeControl = True

                Session("ProjCtrl2Proj") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlProject, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2Proj") = obj_GetDT.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
            End If
        End If

        ' ProjIdSelecte becomes an empty string when missing, so the ToString calls below and on
        ' later requests do not meet Nothing.
        If Not Session("ProjIdSelecte") Is Nothing Then
            obj_GetDT.CurrentProjectID = Session("ProjIdSelecte").ToString.Trim
        Else
            Session("ProjIdSelecte") = String.Empty
        End If

        ' ProjectControl is True only when gf_GetProjectCtrlItems returns non-blank text for the
        ' selected project.
        If gf_GetProjectCtrlItems(DORVEDOR_ProjectControlType.Employee, Session("ProjIdSelecte").ToString.Trim, CType(Session("cnGlobal"), OleDb.OleDbConnection)).Trim <> "" Then
            obj_GetDT.ProjectControl = True
        Else
            obj_GetDT.ProjectControl = False
        End If
        obj_GetDT.GetAllEmployeeData = True

        ' Resets the entry fields and enables Save for a fresh add.
        txtExpense.Text = String.Empty
        txtActivity.Text = String.Empty
        txtEmployee.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtControlUnits.Text = String.Empty
        btnSave.Enabled = True
        lnkSave.Enabled = True

        ' Non-supervisors get the control activity and expense lists, scoped by their user ID,
        ' which is written into both CurrentProjectID and CurrentUserLoggedIn. SkipEmployeeControl
        ' is turned off only when Allocate_EmployeeControl reads as "False"; otherwise it keeps
        ' the value set above. The supervisor gets the full Activities and Expenses tables.
        If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            obj_GetDT.CurrentProjectID = Session("gs_UserID").ToString
            obj_GetDT.CurrentUserLoggedIn = Session("gs_UserID").ToString
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                If Session("Allocate_EmployeeControl") = "False" Then
                    obj_GetDT.SkipEmployeeControl = False
                End If
            Else
                obj_GetDT.SkipEmployeeControl = True
            End If

            Session("ProjCtrl2Act") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlActivity, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Session("ProjCtrl2Exp") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlExpenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Session("ProjCtrl2EV") = Me.fp_GetEmpVenWithGroups()

        Else
            Session("ProjCtrl2EV") = Me.fp_GetEmpVenWithGroups()
            Session("ProjCtrl2Act") = obj_GetDT.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Session("ProjCtrl2Exp") = obj_GetDT.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")

        End If

    End Sub

    ''' <summary>
    ''' Runs after all control events, so it sees the final state of this postback. It wires the
    ''' client handlers, reloads the grid from the database and builds the popup list URLs for the
    ''' current view and user.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' UseProjectCtrl is refreshed only while a project is entered. With the project box empty,
        ' the previous value stays in Session.
        If txtProject.Text <> "" Then
            Session("UseProjectCtrl") = gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        End If

        ' The third argument of each GetItemsPC call is the Session key of the lookup table filled
        ' by fp_FillDataTable or the TextChanged handlers. Renaming a key means changing it here,
        ' where it is filled, and in btnClose_Click.
        txtEmployee.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2EV',true)")
        txtEmployee.Attributes.Add("autocomplete", "off")
        txtExpense.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Exp',true)")
        txtExpense.Attributes.Add("autocomplete", "off")
        txtProject.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Proj',true)")
        txtProject.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsPC(this,event,'ProjCtrl2Act',true)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtControlHours.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlUnits.Attributes.Add("onkeyup", "javascript:return IsNumeric2(this)")
        txtControlHours.Attributes.Add("onblur", "javascript:RatesEdited('txtControlHours');")
        txtControlUnits.Attributes.Add("onblur", "javascript:RatesEdited('txtControlUnits');")

        ' A new data object is built here so the grid query carries only the current view's
        ' filter: the project ID in project view or the employee ID in employee view.
        If Session("gs_DataProvider").ToUpper = "JET" Then
            Obj_ProjCtrl2 = New DORVEDOR_EmployeeProjectData.EmployeeProjectData(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
        Else
            Obj_ProjCtrl2 = New DORVEDOR_EmployeeProjectData.EmployeeProjectData(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
        End If

        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then
            Obj_ProjCtrl2.ProjectID = txtProject.Text
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
        End If

        ' PageSize is set to the row count so all rows fit on one page. With no rows, the grid
        ' keeps its configured size.
        Dim dt As DataTable = Obj_ProjCtrl2.GetEmployeeProjectData
        If dt.Rows.Count <> 0 Then
            gridEmpControlData.PageSize = dt.Rows.Count
        End If

        ' The sort defaults to "ID"; otherwise it uses the expression saved by
        ' gridEmpControlData_SortCommand. Because the value lives in Session, it carries across
        ' requests.
        If Session("SortStr") = Nothing Then
            Session("SortStr") = "ID"
        End If
        Obj_ProjCtrl2.SortString = Session("SortStr").ToString
        Dim sortString As String = Obj_ProjCtrl2.SortString
        ' A sort expression that names no column of the table makes DataView.Sort raise an error.
        ' The catch swallows it, and the grid is not bound on that request.
        Try
            Dim dv As DataView = New DataView(dt)
            dv.Sort = Obj_ProjCtrl2.SortString
            gridEmpControlData.DataSource = dv
            gridEmpControlData.DataBind()
        Catch ex As Exception

        End Try

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        ' Popup URLs mix server and client parts. Text inside the quotes is fixed when the page
        ' renders, including the user ID wherever Session gs_UserID is concatenated. returnValue
        ' and returnPCVal are client calls evaluated at click time. The reqtextbxName parameter
        ' names the box the popup is opened for.
        imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProject&EmpMNGR=True&status=1&CRul=False&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        imglstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imglstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ' The vendor checkbox chooses between two employee list URLs that differ in txtBx and
        ' ReqObj. Checked is compared with the strings "True" and "False" through VB's conversion
        ' of the Boolean.
        If chk_Vendor.Checked = "True" Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmployee&CRul=True&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        ElseIf chk_Vendor.Checked = "False" Then
            imglstEmp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&reqtextbxName=txtEmployee&CRul=True&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
        End If

        imgLstAct.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstAct.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgLstExp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgLstExp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")

        ' The OnClick attributes set in this block replace the defaults set just above, because
        ' Attributes.Add on an existing key overwrites its value. In project view, the
        ' supervisor's activity and expense lists pass the employee box as cEID and no project.
        ' Other users pass the project and set SkipEmployeeControl according to
        ' Allocate_EmployeeControl.
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then

            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=23&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=False&PC=False&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=False&PC=False&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=True&FromPC=False&PC=False' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
            ElseIf Session("Allocate_EmployeeControl") = "False" Then
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=True&FromPC=True&SkipEmployeeControl=False&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=True&FromPC=False&SkipEmployeeControl=False&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
            Else
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=True&FromPC=True&SkipEmployeeControl=True&cPID='+ returnValue('txtProject') + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=True&FromPC=False&SkipEmployeeControl=True&PC=False&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
            End If

        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0").ToString Then
            ' In employee view, non-supervisor lists are keyed to the logged-in user ID embedded
            ' at render time, not to the employee box.
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then

                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=23&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=False&PC=False&SkipEmployeeControl=True&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=False&PC=False&SkipEmployeeControl=False&cEID='+ returnValue('txtEmployee') ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=True&FromPC=False&PC=False' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
            Else
                imgLstAct.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=23&ReqObj=&reqtextbxName=txtActivity&CRul=False&flts=True&FromPC=True&SkipEmployeeControl=True&cEID=" & Session("gs_UserID") & "' + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgLstExp.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=4&ReqObj=&reqtextbxName=txtExpense&CRul=False&flts=True&FromPC=True&FromPC=True&cEID=" & Session("gs_UserID") & "' + '&PC='+returnPCVal(),'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
                imgList.Attributes.Add("OnClick", "javascript: var win1=window.open('../TimeExpense/frmList.aspx?txtBx=25&ReqObj=1&reqtextbxName=txtProject&CRul=False&flts=True&FromPC=True&cEID=" & Session("gs_UserID") & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');win1.focus();return false;")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the selected line. lineid must have been set by a grid selection. With no selection,
    ''' or with employee or project blank, nothing happens and no message is shown.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click

        If lineid.Value.Length = 0 Then
            'record not selected
        ElseIf txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
            'Do not save
        Else
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            Obj_ProjCtrl2.LineID = lineid.Value

            ' Unlike the save path, blank hours or units become 0 here, so an update always writes
            ' both values. For example, an expense line with units 4 and no hours sends hours 0
            ' and units "4".
            Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, 0)
            Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, 0)

            Dim StartDate As String
            Dim EndDate As String

            If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
                StartDate = ""
            Else
                StartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
            End If
            If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
                EndDate = ""
            Else
                EndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
            End If

            Obj_ProjCtrl2.StartDate = StartDate
            Obj_ProjCtrl2.EndDate = EndDate

            If txtEmployee.Text <> "" Then
                If txtIsEmpGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsEmpGroup = -1
                Else
                    Obj_ProjCtrl2.IsEmpGroup = 0
                End If
            End If
            If txtActivity.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsGroup = -1
                Else
                    Obj_ProjCtrl2.IsGroup = 0
                End If
            End If
            If txtExpense.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsExpGroup = -1
                Else
                    Obj_ProjCtrl2.IsExpGroup = 0
                End If
            End If

            ' After a successful update the detail fields are cleared, but lineid, employee and
            ' project stay. Update therefore still targets the same line.
            If Obj_ProjCtrl2.UpdateRecord Then
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtActivity.Text = String.Empty
                txtExpense.Text = String.Empty
            End If
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            ' The update is logged as "Modify" against the project ID.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Modify", txtProject.Text)
            fp_SetControlLoc()
        End If
    End Sub

    ''' <summary>
    ''' Link-style twin of cmdUpdate_Click, with the same checks and the same record update.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click

        If lineid.Value.Length = 0 Then
            'record not selected
        ElseIf txtEmployee.Text.Trim.Equals(String.Empty) Or txtProject.Text.Trim.Equals(String.Empty) Then
            'Do not save
        Else
            Obj_ProjCtrl2.EmployeeID = txtEmployee.Text
            Obj_ProjCtrl2.ProjectID = txtProject.Text
            Obj_ProjCtrl2.ExpenseID = txtExpense.Text
            Obj_ProjCtrl2.ActivityID = txtActivity.Text
            Obj_ProjCtrl2.LineID = lineid.Value

            Obj_ProjCtrl2.ControlHours = IIf(txtControlHours.Text <> "", txtControlHours.Text, 0)
            Obj_ProjCtrl2.ControlUnits = IIf(txtControlUnits.Text <> "", txtControlUnits.Text, 0)

            Dim StartDate As String
            Dim EndDate As String

            If ddStartMonth.SelectedItem.Text = "MM" Or ddStartDay.SelectedItem.Text = "DD" Or ddStartYear.SelectedItem.Text = "YYYY" Then
                StartDate = ""
            Else
                StartDate = gf_ConvertDateToString(ddStartDay.SelectedValue, ddStartMonth.SelectedValue, ddStartYear.SelectedValue)
            End If
            If ddEndMonth.SelectedItem.Text = "MM" Or ddEndDay.SelectedItem.Text = "DD" Or ddEndYear.SelectedItem.Text = "YYYY" Then
                EndDate = ""
            Else
                EndDate = gf_ConvertDateToString(ddEndDay.SelectedValue, ddEndMonth.SelectedValue, ddEndYear.SelectedValue)
            End If

            Obj_ProjCtrl2.StartDate = StartDate
            Obj_ProjCtrl2.EndDate = EndDate

            If txtEmployee.Text <> "" Then
                If txtIsEmpGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsEmpGroup = -1
                Else
                    Obj_ProjCtrl2.IsEmpGroup = 0
                End If
            End If
            If txtActivity.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsGroup = -1
                Else
                    Obj_ProjCtrl2.IsGroup = 0
                End If
            End If
            If txtExpense.Text <> "" Then
                If txtIsGroup.Text.Trim = "IsGroup" Then
                    Obj_ProjCtrl2.IsExpGroup = -1
                Else
                    Obj_ProjCtrl2.IsExpGroup = 0
                End If
            End If

            If Obj_ProjCtrl2.UpdateRecord Then
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtActivity.Text = String.Empty
                txtExpense.Text = String.Empty
            End If
            Page.ClientScript.RegisterStartupScript(Page.GetType(), "Alert1Message", "<script language=Javascript>alert('" & Obj_ProjCtrl2.ConfirmationMessage & "') </script>")
            fp_SetControlLoc()
        End If
    End Sub

    ''' <summary>
    ''' Returns the form to add mode. The detail fields are cleared and unlocked, Update and Delete
    ''' are disabled and Update is hidden, and Save is shown and enabled. Employee, project, dates
    ''' and lineid are left as they were.
    ''' </summary>
    Protected Sub btnNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnNew.Click
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        txtActivity.ReadOnly = False
        txtControlHours.ReadOnly = False
        txtExpense.ReadOnly = False
        txtControlUnits.ReadOnly = False
        cmddelete.Enabled = False
        lnkDelete.Enabled = False
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty

        cmdUpdate.Visible = False
        lnkUpdate.Visible = False
        btnSave.Visible = True
        lnkSave.Visible = True
        btnSave.Enabled = True
        lnkSave.Enabled = True
        fp_SetControlLoc()
    End Sub

    ''' <summary>
    ''' Link-style twin of btnNew_Click.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        txtActivity.ReadOnly = False
        txtControlHours.ReadOnly = False
        txtExpense.ReadOnly = False
        txtControlUnits.ReadOnly = False
        cmddelete.Enabled = False
        lnkDelete.Enabled = False
        txtActivity.Text = String.Empty
        txtControlHours.Text = String.Empty
        txtControlUnits.Text = String.Empty
        txtExpense.Text = String.Empty

        cmdUpdate.Visible = False
        lnkUpdate.Visible = False
        btnSave.Visible = True
        lnkSave.Visible = True
        btnSave.Enabled = True
        lnkSave.Enabled = True
        fp_SetControlLoc()
    End Sub

    ''' <summary>
    ''' Deletes the line whose key is in lineid. On success the employee and detail fields are
    ''' cleared and Update is disabled, while project, dates and lineid stay. The "Delete" log entry
    ''' is written whether or not DeleteRecord succeeded.
    ''' </summary>
    Protected Sub cmddelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmddelete.Click
        If lineid.Value.Length = 0 Then
            'record not selected
        Else
            Obj_ProjCtrl2.LineID = lineid.Value
            If Obj_ProjCtrl2.DeleteRecord Then
                txtActivity.Text = String.Empty
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtExpense.Text = String.Empty
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            End If
            WriteToEventLogFile(Session("gs_UserID").ToString, "Project Control", "Delete", txtProject.Text)
        End If
    End Sub

    ''' <summary>
    ''' Link-style twin of cmddelete_Click.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If lineid.Value.Length = 0 Then
            'record not selected
        Else
            Obj_ProjCtrl2.LineID = lineid.Value
            If Obj_ProjCtrl2.DeleteRecord Then
                txtActivity.Text = String.Empty
                txtControlHours.Text = String.Empty
                txtControlUnits.Text = String.Empty
                txtEmployee.Text = String.Empty
                txtExpense.Text = String.Empty
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles a server-side change of the project box, but acts only in project view. It rebuilds
    ''' the employee, activity and expense lookups for the new project and clears fields that
    ''' belonged to the previous one. ddViewBy_SelectedIndexChanged also calls it directly with
    ''' Nothing arguments, which it never reads.
    ''' </summary>
    Protected Sub txtProject_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProject.TextChanged
        If ddViewBy.Text = Session("gs_Project_CusLabels_0").ToString Then

            Dim obj_GetDT As AJAXEngine.GetDataTables = Nothing

            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else
                obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
            End If

            obj_GetDT.CurrentProjectID = txtProject.Text.Trim

            ' Same project-control test as in fp_FillDataTable, but for the typed project instead
            ' of ProjIdSelecte.
            If gf_GetProjectCtrlItems(DORVEDOR_ProjectControlType.Employee, txtProject.Text.Trim, CType(Session("cnGlobal"), OleDb.OleDbConnection)).Trim <> "" Then
                obj_GetDT.ProjectControl = True
            Else
                obj_GetDT.ProjectControl = False
            End If
            obj_GetDT.GetAllEmployeeData = True

            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtEmployee.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlUnits.Text = String.Empty
            btnSave.Enabled = True
            lnkSave.Enabled = True

            ' fp_GetEmpVenWithGroups reads txtProject, which is still filled here. The employee
            ' list is therefore limited to the project's controlled employees when the project has
            ' any.
            Session("ProjCtrl2EV") = Me.fp_GetEmpVenWithGroups()

            ' For non-supervisors, CurrentProjectID is pointed at the user ID, replacing the
            ' project ID set above, before the control activity and expense lists are loaded.
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                obj_GetDT.CurrentProjectID = Session("gs_UserID").ToString
                obj_GetDT.CurrentUserLoggedIn = Session("gs_UserID").ToString
                If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    If Session("Allocate_EmployeeControl") = "False" Then
                        obj_GetDT.SkipEmployeeControl = False
                    End If
                Else
                    obj_GetDT.SkipEmployeeControl = True
                End If

                Session("ProjCtrl2Act") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlActivity, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
                Session("ProjCtrl2Exp") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlExpenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2EV") = Me.fp_GetEmpVenWithGroups()
                Session("ProjCtrl2Act") = obj_GetDT.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
                Session("ProjCtrl2Exp") = obj_GetDT.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Only stores the clicked sort expression. Page_PreRender, which runs afterwards, applies it
    ''' when it rebinds the grid.
    ''' </summary>
    Protected Sub gridEmpControlData_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmpControlData.SortCommand
        Session("SortStr") = e.SortExpression.ToString
    End Sub

    ''' <summary>
    ''' Switching view shows the vendor checkbox only in employee view and reruns the matching
    ''' TextChanged handler, so the lookup tables are rebuilt for the new view. ddViewBy.Text
    ''' already holds the new selection, so that handler's own view check passes.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddViewBy.SelectedIndexChanged
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            chk_Vendor.Visible = True
            txtEmployee_TextChanged(Nothing, Nothing)
        ElseIf ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            chk_Vendor.Visible = False
            txtProject_TextChanged(Nothing, Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Reads the user's button permissions into seven flags, where 1 means allowed and 0 means
    ''' denied, and applies them to the page. Page_Load calls it only on the first request.
    ''' </summary>
    Private Sub AllocateHrsAndUnitsSecurity(ByVal UID As String)
        Dim Settings(6) As Byte
        Dim BtnSettings As String
        Dim i As Int16, q As Int16

        ' Every flag starts at 1, since the string "1" converts to the byte 1. Any flag the
        ' settings string does not supply therefore counts as allowed.
        For i = 0 To Settings.Length - 1

            Settings(i) = "1"

        Next

        ' SUPERVISOR, in any letter case, gets every flag and employee control, and the stored
        ' settings are never read.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Settings(0) = 1
            Settings(1) = 1
            Settings(2) = 1
            Settings(3) = 1
            Settings(4) = 1
            Settings(5) = 1
            Settings(6) = 1
            Session("Allocate_EmployeeControl") = True
        Else
            BtnSettings = gf_GetSecuritySettings(54, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True)
            ' Fills empty slots between pipes with 1. Replace does not rescan what it inserted, so
            ' adjacent gaps need repeated passes. For example, "0|||1" becomes "0|1||1" after the
            ' first pass and "0|1|1|1" after the second.
            BtnSettings = BtnSettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            Try
                ' When the string starts with a pipe, Mid drops both its first and last
                ' characters. For example, "|1|0|1|" has 7 characters and Mid(s, 2, 5) gives
                ' "1|0|1".
                If Left(BtnSettings, 1) = "|" Then
                    BtnSettings = Mid(BtnSettings, 2, BtnSettings.Length - 2)
                End If

                ' Reads every other character, which is the single digit between separators. For
                ' "1|0|1" it takes i = 0, 2 and 4 into Settings(0), (1) and (2). A character that
                ' is not a digit keeps the default 1. A value past the seventh raises an index
                ' error that the inner Try swallows, so extra values are ignored.
                For i = 0 To Len(Trim(BtnSettings)) - 1 Step 2

                    Try
                        Settings(q) = "1"
                    Catch

                    End Try

                    Try
                        Settings(q) = CType(BtnSettings.Substring(i, 1), Byte)
                    Catch

                    End Try

                    q = q + 1

                Next
            Catch ex As Exception
            End Try
            ' Flags are enforced only when gb_SecurityOn is True. With security off, nothing is
            ' disabled and Allocate_EmployeeControl keeps whatever Session already held.
            If Session("gb_SecurityOn") = True Then

                ' Flag 0 denies the page outright. Response.End stops the request, so the rest of
                ' Page_Load's first-request setup never runs.
                If Settings(0) = 0 Then
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                ' Flag 1 disables New and Save, flag 2 disables Update and flag 3 disables Delete;
                ' flags 4 and 5 change nothing on this page.
                If Settings(1) = 0 Then
                    btnNew.Enabled = False
                    lnkNew.Enabled = False
                    btnSave.Enabled = False
                    lnkSave.Enabled = False
                End If

                If Settings(2) = 0 Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If

                If Settings(3) = 0 Then
                    cmddelete.Enabled = False
                    lnkDelete.Enabled = False
                End If

                If Settings(4) = 0 Then

                End If

                If Settings(5) = 0 Then

                End If

                ' Flag 6 is stored as a Boolean in Allocate_EmployeeControl. fp_FillDataTable,
                ' txtEmployee_TextChanged and Page_PreRender read it to set SkipEmployeeControl
                ' and to choose the popup URLs.
                If Settings(6) = 0 Then
                    Session("Allocate_EmployeeControl") = False
                Else
                    Session("Allocate_EmployeeControl") = True
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds only the employee/vendor lookup, since fp_GetEmpVenWithGroups reads this checkbox
    ''' to include or leave out vendors.
    ''' </summary>
    Protected Sub chk_Vendor_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Vendor.CheckedChanged

        Dim obj_GetDT As AJAXEngine.GetDataTables = Nothing

        If Session("gs_DataProvider").ToUpper = "JET" Then
            obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
        End If

        Session("ProjCtrl2EV") = Me.fp_GetEmpVenWithGroups()

    End Sub

    ''' <summary>
    ''' Builds the list behind the employee box: active employees and employee groups, returned as
    ''' one column named ID. An employee row reads "ID |. First Last |. EMP", or ends in "VEN" when
    ''' IsSub is -1, and a null name part becomes an empty string. A group row ends in "|. IsGroup",
    ''' the same literal the save and update handlers compare txtIsEmpGroup against.
    ''' </summary>
    Private Function fp_GetEmpVenWithGroups() As DataTable
        'Create List from Employee table and employee groups; when the Vendor checkbox is unchecked, vendors are left out with an IsSub<>-1 condition in queryString.

        Dim prjctrl2EVCount As String = String.Empty
        Dim prjctrl2EVCountQuery, prjctrl2EVQuery As String
        prjctrl2EVCountQuery = "" : prjctrl2EVQuery = ""

        ' When project control is on for the entered project, the ProjectControl rows with
        ' ControlType 1 are counted; otherwise the count is "0". The count is held as a string and
        ' compared with "0", so a zero count means no employee filter.
        If txtProject.Text.Trim <> String.Empty AndAlso gf_IsProjectControlON(txtProject.Text.Trim, CType(Session("cnGlobal"), OleDb.OleDbConnection)) Then
            ' Single quotes in the project ID are doubled for the SQL literal; for example, "A'1"
            ' becomes "A''1".
            prjctrl2EVCountQuery = "SELECT Count(*) FROM ProjectControl WHERE ControlType= 1 AND ProjectID ='" & txtProject.Text.Trim.Replace("'", "''") & "'"
            prjctrl2EVCount = gf_ExecuteQueryScalar(prjctrl2EVCountQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Else
            prjctrl2EVCount = CType(0, String)
        End If


        ' With the vendor checkbox ticked there is no IsSub filter and all groups are included.
        ' The Access text uses iif(isnull(...)) and the SQL Server text uses ISNULL and CASE for
        ' the same output, so both must change together.
        If chk_Vendor.Checked = "True" Then

            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                prjctrl2EVQuery = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' ))"
                If prjctrl2EVCount <> CType(0, String) Then
                    ' A non-zero count limits employees to the ControlID values listed for this
                    ' project. Groups in the UNION are never limited by project.
                    prjctrl2EVQuery = prjctrl2EVQuery + " AND EmployeeID IN("
                    prjctrl2EVQuery = prjctrl2EVQuery + " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    prjctrl2EVQuery = prjctrl2EVQuery + ") "
                End If
                prjctrl2EVQuery = prjctrl2EVQuery + "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "
            Else

                ' Only the JET and SQL providers build a query; any other provider leaves it empty
                ' when it reaches gf_GetDataTable.
                If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
                    prjctrl2EVQuery = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' ))"
                    If prjctrl2EVCount <> CType(0, String) Then
                        prjctrl2EVQuery = prjctrl2EVQuery + " AND EmployeeID IN("
                        prjctrl2EVQuery = prjctrl2EVQuery + " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                        prjctrl2EVQuery = prjctrl2EVQuery + ") "
                    End If
                    prjctrl2EVQuery = prjctrl2EVQuery + "  UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup    "
                End If
            End If

        ElseIf chk_Vendor.Checked = "False" Then
            ' With the checkbox unticked, employees with IsSub -1 and groups with IsVendorGroup -1
            ' are left out; otherwise the query matches the ticked case.
            If UCase(CStr(Session("gs_DataProvider"))) = "JET" Then
                prjctrl2EVQuery = "SELECT EmployeeID + ' |. ' +iif(isnull(EmpFName),'',EmpFName) + ' ' + iif(isnull(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
                If prjctrl2EVCount <> CType(0, String) Then
                    prjctrl2EVQuery = prjctrl2EVQuery + " AND EmployeeID IN("
                    prjctrl2EVQuery = prjctrl2EVQuery + " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                    prjctrl2EVQuery = prjctrl2EVQuery + ") "
                End If
                prjctrl2EVQuery = prjctrl2EVQuery + " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
            Else
                If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
                    prjctrl2EVQuery = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'')  + ' |. ' + (CASE WHEN (Employee.IsSub=-1) THEN 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE ((Status = 'Active' AND IsSub <> -1)) "
                    If prjctrl2EVCount <> CType(0, String) Then
                        prjctrl2EVQuery = prjctrl2EVQuery + " AND EmployeeID IN("
                        prjctrl2EVQuery = prjctrl2EVQuery + " SELECT ControlID FROM ProjectControl WHERE ControlType= 1 AND ProjectID='" & txtProject.Text.Trim.Replace("'", "''") & "'"
                        prjctrl2EVQuery = prjctrl2EVQuery + ") "
                    End If
                    prjctrl2EVQuery = prjctrl2EVQuery + " UNION SELECT   EGID + ' |. ' + EGName  + ' |. ' + 'IsGroup' AS ID FROM EmployeeGroup WHERE IsVendorGroup <> -1   "
                End If
            End If
        End If
        ' Runs the assembled query on the session connection, passing the MaximumRecords session
        ' value. UNION also removes duplicate rows from the combined list.
        Return gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), prjctrl2EVQuery, 0, 10, CType(Session("MaximumRecords"), Integer), True)
    End Function

    ''' <summary>
    ''' Employee-view counterpart of txtProject_TextChanged. It clears the project and detail
    ''' fields, then rebuilds the employee, project, activity and expense lookups.
    ''' </summary>
    Protected Sub txtEmployee_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmployee.TextChanged
        If ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then

            Dim obj_GetDT As AJAXEngine.GetDataTables = Nothing

            If Session("gs_DataProvider").ToUpper = "JET" Then
                obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.MSAccess)
            Else
                obj_GetDT = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), DORVEDOR_DataBaseType.SQL)
            End If

            obj_GetDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
            obj_GetDT.CurrentEmployeeID = txtEmployee.Text.Trim
            obj_GetDT.SkipEmployeeControl = True
            obj_GetDT.GetAllEmployeeData = True

            txtExpense.Text = String.Empty
            txtActivity.Text = String.Empty
            txtProject.Text = String.Empty
            txtControlUnits.Text = String.Empty
            txtControlUnits.Text = String.Empty
            btnSave.Enabled = True
            lnkSave.Enabled = True

            Session("ProjCtrl2EV") = Me.fp_GetEmpVenWithGroups()
            ' Non-supervisors get the control projects for their own user ID, which replaces the
            ' employee ID set above. SUPERVISOR gets all active projects.
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                obj_GetDT.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                obj_GetDT.CurrentEmployeeID = Session("gs_UserID").ToString
                obj_GetDT.SkipEmployeeControl = True

                Session("ProjCtrl2Proj") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlProject, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Else
                Session("ProjCtrl2Proj") = obj_GetDT.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
            End If

            ' CurrentProjectID first takes the employee box. For non-supervisors it is then
            ' replaced by the user ID before the activity and expense lists are read.
            obj_GetDT.CurrentProjectID = txtEmployee.Text.Trim
            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

                obj_GetDT.CurrentProjectID = Session("gs_UserID").ToString
                If Session("Allocate_EmployeeControl") = "False" Then
                    obj_GetDT.SkipEmployeeControl = False
                End If
            Else
                obj_GetDT.SkipEmployeeControl = True
            End If

            Session("ProjCtrl2Act") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlActivity, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")
            Session("ProjCtrl2Exp") = obj_GetDT.GetDataTable(DORVEDOR_TableName.ControlExpenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.ProjectControl, "")

        End If
    End Sub
    ''' <summary>
    ''' Opens the report that matches the current view: AllocateProject in project view or
    ''' AllocateEmployee in employee view.
    ''' </summary>
    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        If ddViewBy.Text = Session("gs_Project_CusLabels_0") Then
            gp_OpenReport("AllocateProject", Session, Page, True, False)
        ElseIf ddViewBy.Text = Session("gs_Employee_CusLabels_0") Then
            gp_OpenReport("AllocateEmployee", Session, Page, True, False)
        End If
    End Sub

    ''' <summary>
    ''' Makes panelmain2 visible and pins the grid 208px from the top. It is called after save,
    ''' update, grid selection and New, so the panel shows after the postback.
    ''' </summary>
    Private Sub fp_SetControlLoc()
        panelmain2.Style.Item("visibility") = "visible"
        panelmain2.Style.Item("display") = "block"
        gridEmpControlData.Style.Item("top") = "208px"
    End Sub

End Class
End Namespace
