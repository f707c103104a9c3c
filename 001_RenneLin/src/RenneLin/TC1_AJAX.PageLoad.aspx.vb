' Loads and drives the AJAX time card page. Each request first checks that the session is still
' valid and the user has time card permission; on the first load only, it then sets up labels,
' filters, the base time entry query and the lookup tables that callbacks read from session.
' Shared state lives almost entirely in session keys: the pieces TCSV_Select, TCSV_Where,
' gs_EmpFilter and TCSV_OrderBy are joined into TCSV_sSQL, which the sort and paging handlers
' reuse to refetch a page of the grid. The obj_GetDataTable helper is rebuilt on every load for
' the provider named in gs_DataProvider, and on first load it is configured with the current IDs
' and security flags before it fills the cached tables. The grid handlers rebind the grid and then
' reapply column visibility, color coding and vendor bill images.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls


Namespace RenneLin
    Partial Public Class TC1_AJAX
        Inherits System.Web.UI.Page

        'SEE SAME PROC in TC1.aspx.vb code behind
        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

            Dim sEmpVenSQLsel As String = ""
            Dim sEmpVenSQLWh As String = ""
            Dim sFilter As String = ""

            ' Stamps the time of this request into session before the expiry check, so the stamp
            ' is written even for a request that is then ended.
            Session("Timercount") = Now
            'Session Expired
            If Session("ID") <> Session.SessionID Then
                ' A session whose stored ID no longer matches the current session ID is treated as
                ' expired; Response.End stops all further processing, so nothing below runs for
                ' such a request.
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SessionExpireMessage)
                Response.End()
            End If

            ' Users without time card permission get the permission message and the request ends
            ' here; because this runs after the expiry check, an expired session always sees the
            ' expiry message first.
            If Session("MainSecurity_TC") = False Then
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            Session("IS_FRMTC1_LOADED") = True

            lblProjectName.Text = Session("gs_Project_CusLabels_0") & " Name:"
            lblActivityID.Text = Session("Activity_CustomLabel") & ":"

            ' JET, compared case-insensitively, selects the Access variant, and any other provider
            ' value selects SQL; the key must be present in session because ToString is called on
            ' it.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                obj_GetDataTable = New RenneLin.AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
            Else
                obj_GetDataTable = New RenneLin.AJAXEngine.GetDataTables(Session("cnGlobal"), BQENUMS.DORVEDOR_DataBaseType.SQL)
            End If

            lnkLastTen.ToolTip = "Show recently used 50 " & Session("gs_Project_CusLabels_0") & "(s) and " & _
                               Session("Activity_CustomLabel") & "(s)"


            txtDecPlaces.Value = Session("No_Decimals")

            gp_AddGlobalClientVar(Page)
            ' Everything in this branch runs only on the initial request, not on postbacks.
            If (Page.IsPostBack = False) Then
                gp_MessageAlert(3, Page, False)
                ' Cached lookup tables from an earlier visit are cleared first so they are rebuilt
                ' below from the current database state.
                Session("TcSVEmpVenTableAJAX") = Nothing
                Session("TcSVEmployeeTableAJAX") = Nothing
                Session("TcSVVendorTableAJAX") = Nothing
                Session("TcSVProjectTableAJAX") = Nothing
                Session("TcSVActivityTableAJAX") = Nothing

                lblCompany.Text = CStr(Session("gs_CoName"))

                Session("ReturnURL") = "TimeExpense\TC1_ajax.aspx"

                ' The three view modes are positional: index 0 is the employee view, 1 the project
                ' view and 2 the vendor view, and later code relies on these indexes to decide
                ' which text box holds the employee ID and which holds the project ID.
                cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
                cmbViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")
                cmbViewBy.Items(2).Text = Session("VNDRCustonLabel")

                chkFlag1.Text = Session("TECustomLabelFlag1")
                chkFlag2.Text = Session("TECustomLabelFlag2")
                chkFlag3.Text = Session("TECustomLabelFlag3")

                fp_ControlStylesforMAC()
                fp_GetTimeCardUserSecurity(Session("gs_UserID"))
                fp_GetOtherSettings()

                PopulateStartTimeAndEndTimeCombos(ddStartTime, ddStopTime, CDbl(Session("SSTimeIncr")), True)
                fp_GetCustomLabelAndTypes_CustomFields()

                ' Disabling Control on page load
                fp_ControlAttributes()

                ' Builds the employee restriction appended to the time entry query. When
                ' giTERUDNUrTEs is False, the user sees only their own rows, or, when
                ' gi_TEAllow_RUD_EmpMNGR is also True, their own rows plus those of employees
                ' whose EmpManager is the user; when giTERUDNUrTEs is True the filter is empty.
                ' Quotes are doubled, so a user ID of O'Neil becomes 'O''Neil'.
                If Session("giTERUDNUrTEs") = False Then
                    If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                        Session("gs_EmpFilter") = " AND ((EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') " & _
                                  "OR (EmployeeID IN ( SELECT EmployeeID FROM Employee " & _
                                  "WHERE Employee.EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')) )"
                    Else
                        Session("gs_EmpFilter") = " AND (EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') "
                    End If
                Else
                    Session("gs_EmpFilter") = ""
                End If
                Dim bApplyFilters As Boolean
                bApplyFilters = chkFilters.Checked

                ' The grid query is kept as separate session pieces so the sort handler can
                ' replace only the ORDER BY part. The initial WHERE matches only rows with an
                ' empty EmployeeID, and an unset TCSV_OrderBy joins as an empty string, giving for
                ' example ...FROM TimeEntry WHERE EmployeeID = '' AND (EmployeeID='U1') ;
                Session("TCSV_Select") = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, " & _
                              "aHours, TEHours, TEDescription, ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,CreatedOn " & _
                              "FROM TimeEntry "
                Session("TCSV_Where") = "WHERE EmployeeID = '' "
                Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("TCSV_OrderBy") & ";"
                Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(Session("cnGlobal"), "MODULE_FRMTIMECARD_IGNORE_OT", "0", False, ""))

                Session("TCSV_CurrentProjectID") = ""
                Session("TCSV_CurrentEmployeeID") = ""
                Session("TCSV_CurrentActivityID") = ""


                fp_GetLastUserInfo()

                ' When DoNotShowTotalsSys is True, the check box is disabled and unchecked and the
                ' panel is hidden. Otherwise, including when the key is absent, the panel follows
                ' chkShowTotals; unchecked sets only display none and leaves visibility unchanged.
                If Not (Session("DoNotShowTotalsSys") Is Nothing) Then
                    If Session("DoNotShowTotalsSys") = True Then
                        chkShowTotals.Enabled = False
                        chkShowTotals.Checked = False
                        pnlTotal.Style("visibility") = "hidden"
                        pnlTotal.Style("display") = "none"
                    Else
                        ' Set the style based on whether or not the check box is checked or unchecked
                        If chkShowTotals.Checked = True Then
                            pnlTotal.Style("visibility") = "visible"
                            pnlTotal.Style("display") = "block"
                        Else
                            pnlTotal.Style("display") = "none"
                        End If
                    End If
                Else
                    ' Set the style based on whether or not the check box is checked or unchecked
                    If chkShowTotals.Checked = True Then
                        pnlTotal.Style("visibility") = "visible"
                        pnlTotal.Style("display") = "block"
                    Else
                        pnlTotal.Style("display") = "none"
                    End If
                End If

                ' A hidden grid overrides the choice above by setting visibility to hidden, even
                ' if display was set to block.
                If gridTE.Visible = False Then
                    pnlTotal.Style("visibility") = "hidden"
                End If
                Session("TCSV_ReFillDDs") = True
                Session("TCSV_LastProjectID") = ""
                Session("TCSV_LastEmployeeID") = ""
                Session("TCSV_LastActivityID") = ""

                ' In the employee view (0) and the vendor view (2), txtEmpProj holds the employee
                ' ID and txtEmpProj2 the project ID; the project view (1) swaps them.
                If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                    obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
                    obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
                Else
                    obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
                    obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
                End If

                'Page Level variables
                obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
                obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")

                obj_GetDataTable.FiltersONOFF = chkFilters.Checked
                ' Project list items are built as ID, then ' |. ', then name; the drill-down code
                ' below splits on the same separator to recover the ID.
                obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
                ' Falls back to 1000 when MaximumRecords is not in session.
                If Not (Session("MaximumRecords") Is Nothing) Then
                    obj_GetDataTable.MaximumRecords = Session("MaximumRecords")
                Else ''Session is Nothing
                    obj_GetDataTable.MaximumRecords = 1000
                End If

                ' Project control is looked up from whichever box holds the project ID for the
                ' current view, and only when that box is not empty. If no value is found and
                ' session holds none from before, it defaults to False and that default is stored.
                If cmbViewBy.SelectedIndex = 1 Then
                    If txtEmpProj.Text <> "" Then
                        Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, Session("cnGlobal"))
                    End If
                Else
                    If txtEmpProj2.Text <> "" Then
                        Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, Session("cnGlobal"))
                    End If
                End If
                If Not (Session("UseProjectCtrl") Is Nothing) Then
                    obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))

                Else
                    Session("UseProjectCtrl") = False
                    obj_GetDataTable.ProjectControl = False
                End If

                ' These flags, like the properties above, are set before the GetDataTable calls
                ' below so those calls run on the fully configured helper.
                obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
                obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
                obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")



                'Get All DT for controls once only at page load
                Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
                Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

                Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
                Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

                Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

                ' No Need to get more datatable here , Call of GetActivitiesViewByEmp or GetProjectsViewByEmp will be when call back occurs to get Activity and Project Table for Activity.TextChanged

                'jul-142160 Initialize date fields with the current date
                On Error Resume Next
                ' From here to the end of the procedure on a first load, On Error Resume Next
                ' makes any runtime error skip to the next statement. For example, a value missing
                ' from a date list leaves that list unchanged and execution carries on; the same
                ' applies to errors in the refresh, new-entry and settings calls further down.
                ddMonth2.SelectedValue = Month(Now)
                ddDay2.SelectedValue = Day(Now)
                ddYear2.SelectedValue = Year(Now)
                ' Order matters here: setSecurity runs after these lines, so anything it disables
                ' stays disabled; reversing the order would re-enable buttons the user may not
                ' use.
                cmdCancelAll.Enabled = True
                lnkCancelAll.Enabled = True
                cmdDelete.Enabled = True
                lnkDelete.Enabled = True
                cmdSubmit.Enabled = True
                lnkSubmit.Enabled = True
                cmdPrint.Enabled = True
                lnkPrint.Enabled = True
                cmdUpdate.Enabled = True
                lnkUpdate.Enabled = True
                cmdSave.Enabled = True
                lnkSave.Enabled = True
                'jul-139162 Enable all relevant buttons and links before calling setSecurity
                setSecurity()

                ' This is the drill-down from the approval screen. An employee whose isSub is True
                ' switches the view to vendor (2), any other employee to employee (0), and a
                ' project ID to project (1). The grid then opens with period All and the stored or
                ' default Submitted filter, and the ID is the part before ' |. ', so 'E01 |.
                ' Smith' yields 'E01'.
                If Session("ShowSubmitted") = True Then
                    If Session("ShowSubmittedEmpID") <> "" AndAlso Session("ShowSubmittedEmpID").ToString.Length > 0 Then
                        Dim bIsSubVendor As Boolean = False
                        ''' Note : This part of code Is executed when Drilldown from Approve Time Link.
                        bIsSubVendor = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(CStr(Session("ShowSubmittedEmpID")), "'", "''") & "';", Session("cnGlobal"))
                        If bIsSubVendor = True Then
                            cmbViewBy.SelectedIndex = 2
                        Else
                            cmbViewBy.SelectedIndex = 0
                        End If
                        txtEmpProj.Text = Split(Session("ShowSubmittedEmpID"), " |. ")(0)
                    ElseIf Session("ShowSubmittedProjectID").ToString.Length > 0 Then
                        cmbViewBy.SelectedIndex = 1
                        txtEmpProj.Text = Split(Session("ShowSubmittedProjectID"), " |. ")(0)
                    End If
                    ' Stores an AND clause on ApprovedBy for the current user, with quotes
                    ' doubled, for use by queries that read this key.
                    Session("ApprovedBy") = " AND ApprovedBy='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' "
                    cmbPeriod.SelectedValue = "All"

                    If Not Session("SelectSubmittedFilter") Is Nothing Then
                        ddApplyFilters.SelectedValue = CStr(Session("SelectSubmittedFilter"))
                    Else
                        ddApplyFilters.SelectedValue = "Submitted"
                    End If
                    ' The drill-down IDs are cleared so a later first load does not repeat the
                    ' selection; ShowSubmitted itself is left as it is.
                    Session("ShowSubmittedEmpID") = ""
                    Session("ShowSubmittedProjectID") = ""
                End If

                ' Loads page 0 of the grid now that the view mode, IDs and filters are set.
                fp_Refresh(0)

                ' When the user may add entries, the page opens with a new entry started by
                ' calling the New button handler directly.
                If cmdNew.Enabled = True Then
                    cmdNew_Click(cmdNew, Nothing)
                End If


                gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
                gp_SetDDmonthDDdayLocation(ddMonth2, ddDay2)
                chkMemoOnInvoice.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
                chkMemoOnJournal.Checked = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")
                fp_HideEditPanel(True)
            Else ' page.IsPostBack

                '''This code reloads the screen components previous selected after clicking In or Out timer clock.
                If Session("NewEntry") = True Then
                    ImgCover.Visible = False
                End If

                txtProjectName.Text = Request.Form("txtProjectName") '' Brings the project name which is holded but not saved          

            End If ' page.IsPostBack

            ' These run on every request after either branch, so the current IDs and the two hours
            ' settings are refreshed on postbacks as well.
            fp_GetCurrentIDs()

            fb_ApplyToBHoursOnly = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", "0", False, "")
            fb_EvaluateTEBillableOnly = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "")

        End Sub

        'Page Level Code for TextBoxes and controls call back.
        Private Sub fp_ControlAttributes()

            ' GetItemsTE receives the view combo's ID so the client lookup can tell which kind of
            ' item the box holds; browser autocomplete is turned off so only the page's own
            ' lstMatch list appears.
            txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
            txtActivity.Attributes.Add("autocomplete", "off")
            txtActivity.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch')")
            ' On focus, the activity box raises a postback for txtActivity only when the hidden
            ' field HdnDoPostBkActLst holds 1.
            txtActivity.Attributes.Add("onfocus", "if(document.getElementById('HdnDoPostBkActLst').value==1) __doPostBack('txtActivity','');")

            txtEmpProj.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
            txtEmpProj.Attributes.Add("autocomplete", "off")

            txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

            txtEmpProj2.Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
            txtEmpProj2.Attributes.Add("autocomplete", "off")
            txtEmpProj2.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj2')")



            ' Returning the confirm result cancels the click, and with it the delete postback,
            ' when the user chooses Cancel.
            cmdDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record(s)?');")
            lnkDelete.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected record(s)?');")

            ' Changes made for Mouseover and Mouse out events for the ListBoxes
            lstcmbEmp1.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            lstcmbEmp1.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            lstcmbEmp2.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            lstcmbEmp2.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            lstActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            lstActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            'jul-24-09 [frmTimeCard.frm, Private Sub txtHours_GotFocus() ]  
            ' On gotfocus can not call calculatetime(), need to wait till ddStartTime OR ddStopTime changed
            ddStartTime.Attributes.Add("onchange", "javascript:calculatetime()")
            ddStopTime.Attributes.Add("onchange", "javascript:calculatetime()")

            lnkFind.Attributes.Add("href", "javascript:FindScreen()")

            txtaHours.Attributes.Add("onblur", "javascript:ChangeAHrs()")

            If gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "") Then
                txtTEHours.Attributes.Add("onblur", "javascript:ChangeBHrs()")
            Else
                txtTEHours.Attributes.Add("onblur", "javascript:ChangeBHrs()")
            End If
            txtTECostRate.Attributes.Add("onblur", "javascript:validateNumbers(this)")
            txtTEBillRate.Attributes.Add("onblur", "javascript:validateNumbers(this)")
            txtTETax1.Attributes.Add("onblur", "javascript:validateNumbers(this)")
            txtTETax2.Attributes.Add("onblur", "javascript:validateNumbers(this)")
            txtTETax3.Attributes.Add("onblur", "javascript:validateNumbers(this)")

            'SELECT METHODS
            'jul-14-09 [period Selection] BUG FIX for mm, dd and year field updates the period account when end period is changed
            ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
            ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
            ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")

            ddDay2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
            ddMonth2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")
            ddYear2.Attributes.Add("onchange", "javascript:validateDates2('ddDay2','ddMonth2','ddYear2')")

            ' The today, next and previous links move the first date group; the links ending in 2
            ' move the second group.
            lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
            lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
            lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")

            lnkToday2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','today')")
            lnkNextDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','next')")
            lnkPreviousDay2.Attributes.Add("href", "javascript:ChangeDate2('ddDay2','ddMonth2','ddYear2','previous')")


            ' The description is checked against 100 characters and then cleaned when the user
            ' leaves the box.
            txtTEDescription.Attributes.Add("onblur", "javascript:checklength(this, '100');CleanString(this);")

            ' The print handlers return PrintTEReport's result, so a false result stops the
            ' postback from the button or link.
            lnkPrintTE.Attributes.Add("onclick", "javascript:return PrintTEReport('SheetView','TC1')")
            cmdPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('SheetView','TC1')")
            lnkPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('SheetView','TC1')")


            lnkLastTen.Attributes.Add("href", "javascript:OpenPage('LastFifty.aspx','LastFifty')")

        End Sub

        Protected Sub gridTE_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTE.DeleteCommand
            ' Deletes only when the row's chkSelected box is checked; after fp_DeleteTE, the edit
            ' panel is hidden and the grid is reloaded at the page currently shown.
            If e.CommandName.ToUpper = "DELETE" Then
                If CType(e.Item.FindControl("chkSelected"), CheckBox).Checked = True Then
                    CType(e.Item.FindControl("chkSelected"), CheckBox).Checked = True
                    fp_DeleteTE()
                    fp_HideEditPanel(True)
                    fp_Refresh(gridTE.CurrentPageIndex)
                End If
            End If
        End Sub


        '___________________________________________________________________________________________
        Private Sub gridTE_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridTE.SortCommand
            ' Clicking the same column flips its order, and clicking a different column starts
            ' ascending. For example, TEDate gives 'TEDate ASC', a second click gives 'TEDate
            ' DESC' and a third gives 'TEDate ASC', while a click on ProjectID then gives
            ' 'ProjectID ASC'.
            Dim sSort As String
            If Session("TCSV_LastSortField") = e.SortExpression.ToString Then
                If Session("TCSV_LastSortOrder") = "ASC" Then
                    sSort = e.SortExpression.ToString & " DESC"
                    Session("TCSV_LastSortOrder") = "DESC"
                Else
                    sSort = e.SortExpression.ToString & " ASC"
                    Session("TCSV_LastSortOrder") = "ASC"
                End If
            Else
                sSort = e.SortExpression.ToString & " ASC"
                Session("TCSV_LastSortOrder") = "ASC"
            End If
            ' Only the ORDER BY piece changes; the full query is rebuilt from the stored pieces,
            ' so later paging keeps this order and the same filters.
            Session("TCSV_OrderBy") = "ORDER BY " & sSort
            Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("TCSV_OrderBy") & ";"

            ' Refetches the page currently shown, passing the rows per page from ddRows and the
            ' session MaximumRecords value.
            _timeEntryTable = gf_GetDataTable(Session("cnGlobal"), Session("TCSV_sSQL"), gridTE.CurrentPageIndex, ddRows.SelectedValue, CInt(Session("MaximumRecords")), False)
            BindGrid(gridTE, _timeEntryTable)

            ' Columns 7 and 8 are shown only when the matching hours text boxes are visible; both
            ' grid handlers reapply this after each bind.
            If (Not txtaHours.Visible) Then
                gridTE.Columns(7).Visible = False
            Else
                gridTE.Columns(7).Visible = True
            End If

            If (Not txtTEHours.Visible) Then
                gridTE.Columns(8).Visible = False
            Else
                gridTE.Columns(8).Visible = True
            End If

            ' Color coding and vendor bill images are applied after the bind and column setup, in
            ' the same order as in the paging handler.
            fp_ColorCoding()
            fp_Bind_VendorBillImage()

            ' The field is recorded only after the query is built, so the comparison above always
            ' sees the field from the previous click.
            Session("TCSV_LastSortField") = e.SortExpression.ToString
            ' Clears the selection because row positions change with the new order.
            gridTE.SelectedIndex = -1

            ' The sort is saved as a per-user setting keyed by the upper-case user ID, and then
            ' the display settings are saved.
            gf_WriteSettings(Session("cnGlobal"), "TCSV_GRID_SORTFLD", sSort, True, Session("gs_UserID").ToUpper)

            fp_SaveDisplaySettings()

        End Sub

        Private Sub gridTE_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridTE.PageIndexChanged
            ' The new index is set on the grid before the fetch and bind so the grid shows the
            ' requested page; the stored TCSV_sSQL carries the filters and the last sort.
            gridTE.CurrentPageIndex = e.NewPageIndex


            _timeEntryTable = gf_GetDataTable(Session("cnGlobal"), Session("TCSV_sSQL"), e.NewPageIndex, ddRows.SelectedValue, CInt(Session("MaximumRecords")), False)

            BindGrid(gridTE, _timeEntryTable)

            If (Not txtaHours.Visible) Then
                gridTE.Columns(7).Visible = False
            Else
                gridTE.Columns(7).Visible = True
            End If

            If (Not txtTEHours.Visible) Then
                gridTE.Columns(8).Visible = False
            Else
                gridTE.Columns(8).Visible = True
            End If

            fp_ColorCoding()
            fp_Bind_VendorBillImage()
            ' Clears the selection because the rows on the new page differ from those on the old
            ' one.
            gridTE.SelectedIndex = -1
        End Sub

    End Class


End Namespace
