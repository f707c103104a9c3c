Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb

Partial Public Class PTO_PTORequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs on every request; the session and PTO permission checks come first so that no control
    ''' setup or database work happens for an expired session or an unauthorised user.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the request right after the message is written, so the rest of
        ' Page_Load and any later handler never run for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_PTO") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' Reset on every request. The client sets it to 1 when the From list window opens, and
        ' txtEmpFrom's onfocus posts back only while it is 1, so the reset here allows one
        ' postback per window opening.
        HiddenField1.Value = 0
        gp_AddGlobalClientVar(Page)
        If (Not (Page.IsPostBack)) Then
            ' The security lookup has to run before fp_ImplementSecurities, because that method
            ' reads only the ViewState flags written here.
            fp_getUserSecurityPTO()
            fp_ImplementSecurities()
            ' Selects the period option at index 4. fp_FillPTOUsageDatedd then turns that
            ' selection into concrete usage From/To dates.
            ddPTOPeriod.SelectedIndex = 4
            fp_FillEmployeeID()
            gp_SetDDmonthDDdayLocation(ddTimeOffMonthFrom, ddTimeOffDayFrom)
            gp_SetDDmonthDDdayLocation(ddTimeOffMonthTo, ddTimeOffDayTo)
            ' The time-off range starts and ends on today. GetPTOUsageInfo later counts weekdays
            ' in this range, so the first hours value covers one day, or zero if today falls on a
            ' weekend.
            txtDate.Text = Now.ToShortDateString
            ddTimeOffMonthFrom.SelectedValue = Today.Month
            ddTimeOffDayFrom.SelectedValue = Today.Day
            ddTimeOffYearFrom.SelectedValue = Today.Year
            ddTimeOffMonthTo.SelectedValue = Today.Month
            ddTimeOffDayTo.SelectedValue = Today.Day
            ddTimeOffYearTo.SelectedValue = Today.Year
            ' The usage date dropdowns must be filled before GetPTOUsageInfo, which builds its
            ' TEDATE range from them.
            fp_FillPTOUsageDatedd()
            GetPTOUsageInfo()
            gp_MessageAlert(10, Page, False)
            ' Clicking the report list posts back with 'lstReporttypes' as the event target and
            ' the chosen report value as the argument. The ElseIf branch below picks this up.
            lstReporttypes.Attributes.Add("onclick", "__doPostBack('lstReporttypes',this.value);")
        ElseIf Request.Form(postEventSourceID).Equals("lstReporttypes") Then
            fp_PrintReport(Request.Form(postEventArgumentID))
        End If
    End Sub

    ''' <summary>
    ''' Converts the selected PTO period into start and end dates and writes them into the six usage
    ''' dropdowns. The date panels and calendar images are disabled first, and only the CUSTOM
    ''' branch turns them back on.
    ''' </summary>
    Private Sub fp_FillPTOUsageDatedd()
        pnlDateFrom.Enabled = False
        pnlDateTo.Enabled = False
        ImgCalendarUsageFrom.Visible = False
        ImgCalendarUsageTo.Visible = False
        Dim ls_PTOPeriod As String
        ls_PTOPeriod = ddPTOPeriod.SelectedValue.ToString.ToUpper
        ' ALL uses a fixed range from day 1, month 1, 1980 to January 1 of the later of 2020 and
        ' next year. It writes the dropdowns directly and skips the shared write-back below.
        If ls_PTOPeriod = "ALL" Then
            ddUsageDayFrom.SelectedValue = 1
            ddUsageMonthFrom.SelectedValue = 1
            ddUsageYearFrom.SelectedValue = 1980
            ddUsageDayTo.SelectedValue = 1
            ddUsageMonthTo.SelectedValue = 1
            ddUsageYearTo.SelectedValue = Math.Max(2020, Date.Today.Year + 1)
        End If
        Dim ll_number_days As Integer
        Dim ldt_current_date, ldt_start_date, ldt_end_date As Date
        ' Each month-based branch finds day 1 by subtracting (day of month − 1) days. For example,
        ' on the 17th, 16 days are subtracted to reach the 1st; adding one month and taking away
        ' one day then gives the last day of that month.
        If ls_PTOPeriod = "THIS MONTH" Then
            ldt_current_date = Now.ToString
            ldt_start_date = Now.ToString
            'first day of the months
            ll_number_days = Val(DatePart(DateInterval.Day, ldt_start_date, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
            ldt_start_date = DateAdd(DateInterval.Day, -1 * ll_number_days, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Month, 1, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Day, -1, ldt_end_date)
        ElseIf ls_PTOPeriod = "LAST MONTH" Then
            ldt_current_date = DateAdd(DateInterval.Month, -1, Now).ToString
            ldt_start_date = DateAdd(DateInterval.Month, -1, Now).ToString
            'firstdayofthemonth
            ll_number_days = Val(DatePart(DateInterval.Day, ldt_start_date, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
            ldt_start_date = DateAdd(DateInterval.Day, -1 * ll_number_days, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Month, 1, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Day, -1, ldt_end_date)
        ElseIf ls_PTOPeriod = "AS OF LAST MONTH" Then
            ldt_start_date = gf_ConvertDateToString("1", "1", "1980")
            ldt_current_date = DateAdd(DateInterval.Month, -1, Now).ToString
            ldt_end_date = ldt_current_date
            'firstdayofthemonth
            ll_number_days = Val(DatePart(DateInterval.Day, ldt_end_date, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
            ldt_end_date = DateAdd(DateInterval.Day, -1 * ll_number_days, ldt_end_date)
            ldt_end_date = DateAdd(DateInterval.Month, 1, ldt_end_date)
            ldt_end_date = DateAdd(DateInterval.Day, -1, ldt_end_date)
        ElseIf ls_PTOPeriod = "THIS YEAR TO DATE" Then
            ' Subtracting (DayOfYear − 1) days from today gives January 1 of this year. The range
            ' ends today.
            ldt_start_date = DateAdd(DateInterval.Day, 0 - Today.DayOfYear + 1, Today)
            ldt_end_date = Now.ToShortDateString
        ElseIf ls_PTOPeriod = "LAST 2 MONTHS" Then
            ldt_current_date = DateAdd(DateInterval.Month, -1, Now).ToString
            ldt_start_date = DateAdd(DateInterval.Month, -1, Now).ToString
            'firstdayofthemonth
            ll_number_days = Val(DatePart(DateInterval.Day, ldt_start_date, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
            ldt_start_date = DateAdd(DateInterval.Day, -1 * ll_number_days, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Month, 1, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Day, -1, ldt_end_date)
            ' The end stays on the last day of last month, and the start moves back one more
            ' month. The range therefore covers two whole calendar months.
            ldt_start_date = DateAdd(DateInterval.Month, -1, ldt_start_date).ToString
        ElseIf ls_PTOPeriod = "LAST 3 MONTHS" Then
            ldt_current_date = DateAdd(DateInterval.Month, -1, Now).ToString
            ldt_start_date = DateAdd(DateInterval.Month, -1, Now).ToString
            'firstdayofthemonth
            ll_number_days = Val(DatePart(DateInterval.Day, ldt_start_date, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)) - 1
            ldt_start_date = DateAdd(DateInterval.Day, -1 * ll_number_days, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Month, 1, ldt_start_date)
            ldt_end_date = DateAdd(DateInterval.Day, -1, ldt_end_date)
            ' Same as LAST 2 MONTHS, but the start moves back two months, so the range covers
            ' three whole months that end with last month.
            ldt_start_date = DateAdd(DateInterval.Month, -2, ldt_start_date).ToString
        ElseIf ls_PTOPeriod = "CUSTOM" Then
            pnlDateFrom.Enabled = True
            pnlDateTo.Enabled = True
            ImgCalendarUsageFrom.Visible = True
            ImgCalendarUsageTo.Visible = True

            ldt_start_date = gf_ConvertDateToString(ddUsageDayFrom.SelectedValue, ddUsageMonthFrom.SelectedValue, ddUsageYearFrom.SelectedValue)
            ldt_end_date = gf_ConvertDateToString(ddUsageDayTo.SelectedValue, ddUsageMonthTo.SelectedValue, ddUsageYearTo.SelectedValue)
        End If
        ' Every period except ALL copies the computed start and end dates into the usage dropdowns
        ' as day, month and year values.
        If ddPTOPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            ddUsageDayFrom.SelectedValue = ldt_start_date.Day
            ddUsageMonthFrom.SelectedValue = ldt_start_date.Month
            ddUsageYearFrom.SelectedValue = ldt_start_date.Year
            ddUsageDayTo.SelectedValue = ldt_end_date.Day
            ddUsageMonthTo.SelectedValue = ldt_end_date.Month
            ddUsageYearTo.SelectedValue = ldt_end_date.Year
        End If
    End Sub
    ''' <summary>
    ''' Loads the active employees into Session under the key 'PTOTableAjax'. The onkeyup handlers
    ''' in fp_AddControlAttributes pass that same key to GetItems for auto-complete.
    ''' </summary>
    Private Sub fp_FillEmployeeID()
        Try
            Dim SQLstring As String
            ' SQL Server joins strings with + and uses coalesce to cover a null first name. The
            ' other provider's branch uses the & operator instead.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                SQLstring = "SELECT  EmployeeID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
            Else
                SQLstring = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpFName  as ID "
            End If
            SQLstring &= " FROM Employee WHERE Status = 'Active';"
            ' Any failure here is caught below and leaves the session entry unchanged, so the page
            ' still loads.
            Session("PTOTableAjax") = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), SQLstring, 1, 10, CInt(Session("MaximumRecords")), True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Called from Page_PreRender on every request, after all event handlers. It attaches the
    ''' client-side handlers for the list pop-ups, auto-complete, help, date validation and send
    ''' validation.
    ''' </summary>
    Private Sub fp_AddControlAttributes()
        lstFromID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmpFrom&flts=True&SkipEmployeeControl=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddenField1').value=1;")
        lstToID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtEmpTo&flts=True&SkipEmployeeControl=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")

        ' Typing clears the box whenever the text contains '['. Otherwise it asks the
        ' auto-complete list to match against the PTOTableAjax data.
        txtEmpFrom.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOTableAjax',true)")
        txtEmpFrom.Attributes.Add("autocomplete", "off")
        txtEmpFrom.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpFrom')")
        ' After the From list window has opened (HiddenField1 = 1), focus coming back to the box
        ' posts the page back, so the server sees the ID that the window filled in.
        txtEmpFrom.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1) __doPostBack('txtProject','');")
        ' new added for auto complete

        txtEmpTo.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'PTOTableAjax',true)")
        txtEmpTo.Attributes.Add("autocomplete", "off")
        txtEmpTo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpTo')")

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/pto_request.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/pto_request.htm',false);return false;")
        ' Each time-off date dropdown validates its day/month/year trio and then recomputes the
        ' hours field on the client. This mirrors the weekday count that GetPTOUsageInfo does on
        ' the server.
        ddTimeOffDayFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayFrom','ddTimeOffMonthFrom','ddTimeOffYearFrom');getTOPHours('txtTOPHours');")
        ddTimeOffMonthFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayFrom','ddTimeOffMonthFrom','ddTimeOffYearFrom');getTOPHours('txtTOPHours');")
        ddTimeOffYearFrom.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayFrom','ddTimeOffMonthFrom','ddTimeOffYearFrom');getTOPHours('txtTOPHours');")

        ddTimeOffYearFrom.Attributes.Add("onfocus", "javascript:getTOPHours('txtTOPHours');")
        ddTimeOffDayTo.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayTo','ddTimeOffMonthTo','ddTimeOffYearTo');getTOPHours('txtTOPHours');")
        ddTimeOffMonthTo.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayTo','ddTimeOffMonthTo','ddTimeOffYearTo');getTOPHours('txtTOPHours');")
        ddTimeOffYearTo.Attributes.Add("onchange", "javascript:validateDates2('ddTimeOffDayTo','ddTimeOffMonthTo','ddTimeOffYearTo');getTOPHours('txtTOPHours');")

        ddTimeOffYearTo.Attributes.Add("onfocus", "javascript:getTOPHours('txtTOPHours');")
        txtAreaPTORequest.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtAreaPTORequest.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' The send button and link post back only when PTOvalidate returns true. fp_save repeats
        ' the required-field checks on the server.
        cmdSend.Attributes.Add("onclick", "Javascript:return PTOvalidate();")
        lnkSend.Attributes.Add("onclick", "Javascript:return PTOvalidate();")
    End Sub


    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_AddControlAttributes()
    End Sub


    Protected Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSend.Click
        fp_save()
    End Sub
    ''' <summary>
    ''' Saves a new PTO request in three steps: it validates the fields, inserts the PTORequests
    ''' row, and then inserts a MessageTable entry for the approver. After that it shows the
    ''' email-confirmation panel, may send an email, disables Send and writes an event-log entry.
    ''' </summary>
    Private Sub fp_save()
        Try
            ' Users without all-employee rights always file requests for themselves, whatever is
            ' in the From box.
            If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then Me.txtEmpFrom.Text = Session("gs_UserID")
            If (Me.txtEmpFrom.Text.Trim = String.Empty) Then
                Alert.Show("Please select the requested employee ID.")
                Me.txtEmpFrom.Focus()
                Exit Sub
            Else
                'do nothing
            End If
            If (Me.txtEmpTo.Text.Trim = String.Empty) Then
                Alert.Show("Please select the concerned approval ID.")
                Me.txtEmpTo.Focus()
                Exit Sub
            Else
                'do nothing
            End If

            If (Me.txtTOPHours.Text.Trim = String.Empty) Then
                Alert.Show("Please enter the value in Hours field.")
                Me.txtTOPHours.Focus()
                Exit Sub
            Else
                'do nothing
            End If

            Dim ls_date_from, ls_date_to, ls_statement As String
            ls_statement = ""
            ' A new GUID becomes PTOID. JET takes it as a {guid {...}} literal; other providers
            ' take it as a quoted '{...}' string.
            Dim ls_id As String = System.Guid.NewGuid.ToString
            ls_date_from = gf_ConvertDateToString(Me.ddTimeOffDayFrom.SelectedItem.Text, Me.ddTimeOffMonthFrom.SelectedItem.Text, Me.ddTimeOffYearFrom.SelectedItem.Text)
            ls_date_to = gf_ConvertDateToString(Me.ddTimeOffDayTo.SelectedItem.Text, Me.ddTimeOffMonthTo.SelectedItem.Text, Me.ddTimeOffYearTo.SelectedItem.Text)

            ls_statement = "INSERT INTO PTORequests (PTOID,EmployeeID,ApprovedBy,TotalHours,ApprovalStatus,RequestMemo,PaidHours,UnPaidHours,CompTimeHours,DateRequested,StartDate,EndDate,LastUpdated)"
            ls_statement &= " VALUES("
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_statement &= " {guid {" & ls_id & "}}, "
            Else
                ls_statement &= " '{" & ls_id & "}', "
            End If
            ls_statement &= "'" & Me.txtEmpFrom.Text.Trim.Replace("'", "''") & "', "
            ls_statement &= "'" & Me.txtEmpTo.Text.Trim.Replace("'", "''") & "', "
            ' The hours values go through gf_ConvertNumToUSDecimal, which keeps them as numeric
            ' literals in the SQL text. A blank paid, unpaid or comp field is written as 0.
            ls_statement &= gf_ConvertNumToUSDecimal(Me.txtTOPHours.Text) & ","
            ' Every new request is stored with ApprovalStatus 1. GetPTOUsageInfo totals only
            ' TimeEntry rows with ApprovalStatus 2.
            ls_statement &= "1,'"
            ls_statement &= gf_CleanString(Me.txtAreaPTORequest.Value) & "', "
            ls_statement &= IIf(Me.txtPaidHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(Me.txtPaidHours.Text.Trim)) & ", "
            ls_statement &= IIf(Me.txtUNPaidHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(Me.txtUNPaidHours.Text.Trim)) & ", "
            ls_statement &= IIf(Me.txtCompHours.Text.Trim = "", 0, gf_ConvertNumToUSDecimal(Me.txtCompHours.Text.Trim)) & ", "

            ' SQL Server date literals are quoted; the other provider's are wrapped in #. In both
            ' cases the dates are formatted by MakeUSDATE.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_statement &= "'" & MakeUSDATE(CDate(txtDate.Text), True) & "',"
                ls_statement &= "'" & MakeUSDATE(CDate(ls_date_from), True) & "',"
                ls_statement &= "'" & MakeUSDATE(CDate(ls_date_to), True) & "',"
                ' LastUpdated is the current time converted to UTC. DateRequested, StartDate and
                ' EndDate come from the screen's dropdowns and date box.
                ls_statement &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
            Else
                ls_statement &= "#" & MakeUSDATE(CDate(txtDate.Text), True) & "#,"
                ls_statement &= "#" & MakeUSDATE(CDate(ls_date_from), True) & "#,"
                ls_statement &= "#" & MakeUSDATE(CDate(ls_date_to), True) & "#,"
                ls_statement &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
            End If
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_statement)

            ' The message row gets its own GUID, separate from the PTOID used above.
            ls_id = System.Guid.NewGuid.ToString
            Dim ls_comment As String
            ls_comment = Me.txtEmpFrom.Text.Trim & " has requested Personal Time off "
            ls_comment &= " for " & txtTOPHours.Text & " hours, starting on "
            ls_comment &= ls_date_from & " and ending on " & ls_date_to & "." & vbCrLf
            ls_comment &= "Please go to the PTO Review screen to approve or reject this request."
            ' The approver's inbox entry is addressed from the requester to the approver.
            ' MessageReaded starts at 0.
            ls_statement = "INSERT INTO MessageTable (MessageID,MessageDate,LastUpdated,MessageFrom,MessageTo,MessageAction,MessageReaded,Message)"
            ls_statement &= " VALUES("
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_statement &= " {guid {" & ls_id & "}}, "
                ls_statement &= "#" & MakeUSDATE(CDate(txtDate.Text), True) & "#, "
                ls_statement &= "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#, "
            Else
                ls_statement &= " '{" & ls_id & "}', "
                ls_statement &= "'" & MakeUSDATE(CDate(txtDate.Text), True) & "', "
                ls_statement &= "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "', "
            End If
            ls_statement &= "'" & Me.txtEmpFrom.Text.Trim.Replace("'", "''") & "', "
            ls_statement &= "'" & Me.txtEmpTo.Text.Trim.Replace("'", "''") & "', "
            ls_statement &= "6, " 'PTO requests
            ls_statement &= "0, " 'no read
            ls_statement &= "'" & ls_comment.Replace("'", "''") & "')"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_statement)
            ' The approver ID is HTML-encoded because it goes into label text. The main and bottom
            ' panels stay disabled until the user answers Yes or No.
            lblConfirm.Text = "Would you like to notify " + HttpUtility.HtmlEncode(Me.txtEmpTo.Text.Trim) + " via email about your time off request?"
            PnlConfirmPanel.Visible = True
            pnlMain.Enabled = False
            pnlBottom.Enabled = False
            ' Builds the setting key from the upper-cased approver ID; for example, approver "abc"
            ' gives ABC_NOTIFY_PTO_VIA_EMAIL, which defaults to "0". When the setting is on, this
            ' email is sent in addition to the one offered in the confirmation panel.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), Me.txtEmpTo.Text.Trim.ToUpper + "_NOTIFY_PTO_VIA_EMAIL", "0", False, "") Then
                Dim ls_email_from, ls_email_to As String
                ls_email_from = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
                ls_statement = "SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Me.txtEmpTo.Text.Trim.Replace("'", "''") & "';"
                ' The email goes out only when the approver's Employee row has a non-empty
                ' EmpEmail.
                ls_email_to = gf_ExecuteQueryScalar(ls_statement, CType(Session("cnGlobal"), OleDbConnection))
                If ls_email_to <> "" Then
                    Dim ll_return As Object
                    ll_return = ControlHoursChecker.gf_SendEmail(ls_email_to, "", ls_email_from, Me.txtEmpFrom.Text.Trim & " has requested Personal Time Off", Me.txtEmpFrom.Text.Trim & " has requested Personal Time Off for your approval")
                End If
            End If
            ' Send stays disabled after a save so the same request can't be inserted twice. Only
            ' cmdNew or lnkNew turn it back on.
            cmdSend.Enabled = False
            lnkSend.Enabled = False

            WriteToEventLogFile(Session("gs_UserID").ToString, "PTO", "New", Me.txtEmpFrom.Text.Trim)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Fills the usage boxes with approved vacation, sick and comp-time hours for the From employee
    ''' over the usage date range. It then sets the hours field to the employee's standard day hours
    ''' times the number of weekdays in the time-off range.
    ''' </summary>
    Private Sub GetPTOUsageInfo()
        Dim ls_Sick As String = String.Empty
        Dim ls_CompTime As String = String.Empty
        Dim ls_Vacation As String = String.Empty
        Try
            If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then Me.txtEmpFrom.Text = Session("gs_UserID")
            If Me.txtEmpFrom.Text.Trim <> "" Then
                ' The activity IDs come from BQStable parameters, falling back to GEN:SICK,
                ' GEN:COMP and GEN:VAC when the parameter is blank.
                ls_Sick = gf_ExecuteQueryScalar("Select ParamValue from BQStable where ParamName='ACTIVITY_SICK'", CType(Session("CnGlobal"), OleDbConnection))
                If ls_Sick.Trim = String.Empty Then
                    ls_Sick = "GEN:SICK"
                End If

                ls_CompTime = gf_ExecuteQueryScalar("Select ParamValue from BQStable where ParamName='ACTIVITY_COMP'", CType(Session("CnGlobal"), OleDbConnection))
                If ls_CompTime.Trim = String.Empty Then
                    ls_CompTime = "GEN:COMP"
                End If

                ' ls_Vacation is always empty at this point, so the lookup always runs.
                If ls_Vacation.Trim = String.Empty Then
                    ls_Vacation = gf_ExecuteQueryScalar("Select ParamValue from BQStable where ParamName='ACTIVITY_VAC'", CType(Session("CnGlobal"), OleDbConnection))
                    If ls_Vacation.Trim = String.Empty Then
                        ls_Vacation = "GEN:VAC"
                    End If
                End If

                ' The usage range comes from the dropdowns that fp_FillPTOUsageDatedd filled. Only
                ' TimeEntry rows with ApprovalStatus 2 inside this range are summed.
                Dim ls_DateFrom As String = gf_ConvertDateToString(ddUsageDayFrom.SelectedValue, ddUsageMonthFrom.SelectedValue, ddUsageYearFrom.SelectedValue)
                Dim ls_DateTo As String = gf_ConvertDateToString(ddUsageDayTo.SelectedValue, ddUsageMonthTo.SelectedValue, ddUsageYearTo.SelectedValue)
                Dim ls_condition As String
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ls_condition = " AND TEDATE Between #" & MakeUSDATE(CDate(ls_DateFrom), False) & "# AND #" & MakeUSDATE(CDate(ls_DateTo), False) & "# AND ApprovalStatus=2"
                Else
                    ls_condition = " AND TEDATE Between '" & MakeUSDATE(CDate(ls_DateFrom), False) & "' AND '" & MakeUSDATE(CDate(ls_DateTo), False) & "' AND ApprovalStatus=2"
                End If

                ' Vacation
                txtPTOUVacation.Text = gf_ExecuteQueryScalar("SELECT SUM(TEHours) FROM TimeEntry WHERE ActivityID='" & ls_Vacation & "' AND EmployeeID='" & Me.txtEmpFrom.Text.Replace("'", "''") & "' " & ls_condition, CType(Session("CnGlobal"), OleDbConnection))
                If txtPTOUVacation.Text.Trim = String.Empty Then
                    txtPTOUVacation.Text = "0"
                End If
                txtSick.Text = gf_ExecuteQueryScalar("SELECT SUM(TEHours) FROM TimeEntry WHERE ActivityID='" & ls_Sick & "' AND EmployeeID='" & Me.txtEmpFrom.Text.Replace("'", "''") & "' " & ls_condition, CType(Session("CnGlobal"), OleDbConnection))
                If txtSick.Text.Trim = String.Empty Then
                    txtSick.Text = "0"
                End If
                ' Comp-time usage also requires TECompTime=0, unlike the vacation and sick totals.
                txtPTOUCompTime.Text = gf_ExecuteQueryScalar("SELECT SUM(TEHours) FROM TimeEntry WHERE ActivityID='" & ls_CompTime & "' AND TECompTime=0 AND EmployeeID='" & Me.txtEmpFrom.Text.Replace("'", "''") & "' " & ls_condition, CType(Session("CnGlobal"), OleDbConnection))
                If txtPTOUCompTime.Text.Trim = String.Empty Then
                    txtPTOUCompTime.Text = "0"
                End If

                ' A blank or zero StandardDayHours falls back to 8 hours per day.
                txtTOPHours.Text = gf_ExecuteQueryScalar("SELECT SUM(StandardDayHours) FROM Employee WHERE EmployeeID='" & Me.txtEmpFrom.Text.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDbConnection))
                If txtTOPHours.Text.Trim = String.Empty Then
                    txtTOPHours.Text = "0"
                End If

                If Convert.ToDouble(txtTOPHours.Text) = 0 Then
                    txtTOPHours.Text = "8"
                End If
            Else
                ' When there is no employee ID, all four boxes become 0, so the weekday
                ' multiplication below also gives 0.
                txtPTOUVacation.Text = "0"
                txtSick.Text = "0"
                txtPTOUCompTime.Text = "0"
                txtTOPHours.Text = "0"
            End If

            'This changes will cause the "PTO Hours" calculated to not include the Weekends
            Dim ld_dateFrom As Date = gf_ConvertDateToString(Me.ddTimeOffDayFrom.SelectedItem.Text, Me.ddTimeOffMonthFrom.SelectedItem.Text, Me.ddTimeOffYearFrom.SelectedItem.Text)
            Dim ld_dateTo As Date = gf_ConvertDateToString(Me.ddTimeOffDayTo.SelectedItem.Text, Me.ddTimeOffMonthTo.SelectedItem.Text, Me.ddTimeOffYearTo.SelectedItem.Text)

            ' Counts the weekdays from the From date to the To date, both included. For example,
            ' Friday through Monday counts 2 days, which at 8 standard hours makes 16. If From is
            ' after To, the count is 0.
            Dim Count As Long = 0
            While ld_dateFrom.Date <= ld_dateTo.Date
                If (ld_dateFrom.DayOfWeek <> System.DayOfWeek.Saturday) And (ld_dateFrom.DayOfWeek <> System.DayOfWeek.Sunday) Then
                    Count += 1
                End If

                ld_dateFrom = ld_dateFrom.AddDays(1)
            End While
            ' This overwrites the per-day hours with the total for the range. Running the method
            ' twice therefore starts again from StandardDayHours and does not compound.
            txtTOPHours.Text = Count * Convert.ToDouble(txtTOPHours.Text)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts with every PTO permission granted. It then clears each flag whose digit in the stored
    ''' security string is 0, but only when security is on and the user isn't SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurityPTO() As Boolean
        Dim liSecurity(6) As Byte

        ViewState("giPTO_AllowRead") = True
        ViewState("giPTO_AllowUpdateDelete") = True
        ViewState("giPTO_AllowPrint") = True
        ViewState("giPTO_AllowApproveReject") = True
        ViewState("giPTO_AllowReadUpdateAllEmployeeData") = True
        ViewState("giPTO_AllowReadUpdateEmployeeIManage") = True

        Dim iPos As Short
        ' All seven slots default to 1, so any slot the security string doesn't cover stays
        ' allowed.
        For iPos = 0 To 6
            liSecurity(iPos) = "1"
        Next

        Dim ls_strSecure As String = gf_GetSecuritySettings(49, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True)

        ' An empty slot between two bars becomes 1. The replace runs three times because one pass
        ' skips neighbouring matches; for example, "1|||0" becomes "1|1||0" and then "1|1|1|0".
        ls_strSecure = ls_strSecure.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim iCnt As Integer = 0
        ' Takes every second character, skipping the separators, so "1|0|1" fills slots 0, 1 and 2
        ' with 1, 0 and 1. If the string holds more than seven slots, the extra assignments throw
        ' and are caught inside the loop.
        For iPos = 0 To Len(Trim(ls_strSecure)) - 1 Step 2
            Try

                liSecurity(iCnt) = ls_strSecure.Substring(iPos, 1)

            Catch ex As Exception

            End Try
            iCnt = iCnt + 1
        Next

        ' Security off or the SUPERVISOR user skips these checks, so all flags stay True. Slot 6
        ' is read but not checked.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If liSecurity(0) = 0 Then ViewState("giPTO_AllowRead") = False 'gi_SECURITY_0_READ_ACCESS
            If liSecurity(1) = 0 Then ViewState("giPTO_AllowUpdateDelete") = False 'gi_SECURITY_1_DELETE_ACCESS
            If liSecurity(2) = 0 Then ViewState("giPTO_AllowPrint") = False 'gi_SECURITY_2_PRINT_ACCESS
            If liSecurity(3) = 0 Then ViewState("giPTO_AllowApproveReject") = False 'gi_SECURITY_3_UPDATE_APPROVALS
            If liSecurity(4) = 0 Then ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False 'gi_Security_4_ReadUpdate_All
            If liSecurity(5) = 0 Then ViewState("giPTO_AllowReadUpdateEmployeeIManage") = False 'gi_Security_5_ReadUpdate_Employee_I_Manage
        End If

    End Function
    ''' <summary>
    ''' Read access is required to show the page at all. Without print rights, the print button and
    ''' link are disabled.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If ViewState("giPTO_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If ViewState("giPTO_AllowPrint") = False Then
            Me.cmdPrint.Enabled = False
            Me.lnkPrint.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' When the period changes, the dates are recomputed first and the usage totals after, because
    ''' the totals read the updated dropdowns.
    ''' </summary>
    Protected Sub ddPTOPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPTOPeriod.SelectedIndexChanged
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()
        ddPTOPeriod.Focus()
    End Sub

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        GetPTOUsageInfo()
    End Sub

    ''' <summary>
    ''' When the From employee changes, the totals and hours are recomputed for the new ID.
    ''' </summary>
    Protected Sub txtEmpFrom_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpFrom.TextChanged
        GetPTOUsageInfo()
        Me.txtEmpFrom.Focus()
    End Sub

    ''' <summary>
    ''' Registers a startup script that calls LogoutNavigator on the client when the page renders.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Clears the request fields and goes back to the period at index 4 before recomputing usage.
    ''' The time-off dates are kept. Send is re-enabled for a new request.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        txtEmpFrom.Text = ""
        txtEmpTo.Text = ""
        txtUNPaidHours.Text = ""
        txtPaidHours.Text = ""
        txtCompHours.Text = ""
        txtAreaPTORequest.Value = ""
        ddPTOPeriod.SelectedIndex = 4
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()
        cmdSend.Enabled = True
        lnkSend.Enabled = True
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "Close", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Same reset as cmdNew_Click, for the link version of the button.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        txtEmpFrom.Text = ""
        txtEmpTo.Text = ""
        txtUNPaidHours.Text = ""
        txtPaidHours.Text = ""
        txtCompHours.Text = ""
        txtAreaPTORequest.Value = ""
        ddPTOPeriod.SelectedIndex = 4
        fp_FillPTOUsageDatedd()
        GetPTOUsageInfo()
        cmdSend.Enabled = True
        lnkSend.Enabled = True

    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        GetPTOUsageInfo()
    End Sub

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        fp_save()
    End Sub

    ''' <summary>
    ''' Declining only closes the confirmation panel and re-enables the form; the saved request and
    ''' message stay.
    ''' </summary>
    Protected Sub btnNoConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNoConfirm.Click
        pnlMain.Enabled = True
        pnlBottom.Enabled = True
        PnlConfirmPanel.Visible = False
    End Sub

    ''' <summary>
    ''' Opens PTOEmail.aspx in a pop-up, passing the requester, approver, hours and time-off dates
    ''' as query parameters.
    ''' </summary>
    Protected Sub btnYesConfirm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnYesConfirm.Click
        pnlMain.Enabled = True
        pnlBottom.Enabled = True
        PnlConfirmPanel.Visible = False

        Dim ls_date_from As String
        Dim ls_date_to As String
        ls_date_from = gf_ConvertDateToString(Me.ddTimeOffDayFrom.SelectedItem.Text, Me.ddTimeOffMonthFrom.SelectedItem.Text, Me.ddTimeOffYearFrom.SelectedItem.Text)
        ls_date_to = gf_ConvertDateToString(Me.ddTimeOffDayTo.SelectedItem.Text, Me.ddTimeOffMonthTo.SelectedItem.Text, Me.ddTimeOffYearTo.SelectedItem.Text)
        ' Each & in the IDs becomes $$ before URL encoding. The dates are added without encoding.
        Dim ls_allparameter As String = "from=" & HttpUtility.UrlEncode(Me.txtEmpFrom.Text.Trim.Replace("&", "$$")) & "&to=" & HttpUtility.UrlEncode(Me.txtEmpTo.Text.Trim.Replace("&", "$$")) & "&hours=" & HttpUtility.UrlEncode(txtTOPHours.Text) & "&dateFrom=" & ls_date_from & "&dateTo=" & ls_date_to
        ' The query string is JavaScript-string-encoded because it sits inside the single-quoted
        ' window.open argument.
        Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTORequest), "MyWin", "<script language=Javascript> var Wnd=window.open('PTOEmail.aspx?" & HttpUtility.JavaScriptStringEncode(ls_allparameter) & "','PTOEmail','status=0,top=200,left=300,toolbar=0,height=480,scrollbars=1,resizable=0, width=720');Wnd.focus()</script>")
    End Sub

    ''' <summary>
    ''' Each call flips the report list's visibility. When the list is hidden, a call just shows it;
    ''' when it is visible, the call opens the given report and then hides the list.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")
        If Me.ViewState("giPTO_AllowPrint") = False Then Exit Sub
        ' Print button clicks pass no argument, so the list's current selection is used. The
        ' list's postback passes the clicked value.
        If ls_report = "" Then ls_report = Me.lstReporttypes.SelectedValue.Trim
        If Me.ViewState("giPTO_AllowReadUpdateAllEmployeeData") = False Then
            Session("PTORequestFromID") = Session("gs_UserID")
        Else
            Session("PTORequestFromID") = Me.txtEmpFrom.Text.Trim
        End If
        ' The formula flag is set only when there is an employee ID to filter the report by.
        If Session("PTORequestFromID") = "" Then
            Session("PTORequest_AppendFormula") = False
        Else
            Session("PTORequest_AppendFormula") = True
        End If
        If Me.lstReporttypes.Visible = True Then
            gp_OpenReport(ls_report, Session, Page, True, False)
        End If
        Me.lstReporttypes.Visible = Not Me.lstReporttypes.Visible
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Only restores focus; unlike the From box, changing the approver doesn't recompute anything.
    ''' </summary>
    Protected Sub txtEmpTo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtEmpTo.TextChanged
        txtEmpTo.Focus()
    End Sub

End Class
