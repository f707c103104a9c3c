Imports System.Data.OleDb
Imports RenneLin.BQENUMS
Imports System.Web.UI

Namespace RenneLin
Partial Public Class WebiTimer
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' Controls declared WithEvents so the Handles clauses below can bind to them. txtempProj holds
    ''' the project ID and txtempproj2 holds the employee or vendor ID. lstProject, lstEmp and
    ''' lstActivity are Image controls that act as list buttons through onclick script added in
    ''' Page_PreRender. The text box named time shows the stopwatch as hh:mm:ss, and the log and
    ''' clear paths reset it to 00:00:00.
    ''' </summary>
    Protected WithEvents lbl_AdjTime As System.Web.UI.WebControls.Label
    Protected WithEvents txtTime As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_hrs1 As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_beep As System.Web.UI.WebControls.Label
    Protected WithEvents txtBeep As System.Web.UI.WebControls.TextBox
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents lblHrs As System.Web.UI.WebControls.Label
    Protected WithEvents lblMins As System.Web.UI.WebControls.Label
    Protected WithEvents lblSecs As System.Web.UI.WebControls.Label
    Protected WithEvents chkFlag1 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag2 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFlag3 As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lbHrs As System.Web.UI.WebControls.ListBox
    Protected WithEvents lbMins As System.Web.UI.WebControls.ListBox
    Protected WithEvents lbSecs As System.Web.UI.WebControls.ListBox
    Protected WithEvents time As System.Web.UI.WebControls.TextBox
    Protected WithEvents btnMore As System.Web.UI.WebControls.Panel
    Protected WithEvents btnInfo As System.Web.UI.WebControls.Panel
    Protected WithEvents ddDay As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddMonth As System.Web.UI.WebControls.DropDownList
    Protected WithEvents ddYear As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lbl_date As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_Activity As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_Project As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_emp As System.Web.UI.WebControls.Label
    Protected WithEvents txtempproj2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_ProjName As System.Web.UI.WebControls.Label
    Protected WithEvents txtActivity As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_ActDesc As System.Web.UI.WebControls.Label
    Protected WithEvents txtProjectName As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtTEDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtempProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents lstProject As System.Web.UI.WebControls.Image
    Protected WithEvents lbl_BR As System.Web.UI.WebControls.Label
    Protected WithEvents lbl_CR As System.Web.UI.WebControls.Label
    Protected WithEvents txtCR As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBR As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_tax1 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtTax1 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_tax2 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtTax2 As System.Web.UI.WebControls.TextBox
    Protected WithEvents lbl_tax3 As System.Web.UI.WebControls.Label
    Protected WithEvents TxtTax3 As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBhrs As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkBhrs As System.Web.UI.WebControls.CheckBox
    Protected WithEvents lnkNextDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkToday As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkPreviousDay As System.Web.UI.WebControls.LinkButton
    Protected WithEvents lstEmp As System.Web.UI.WebControls.Image
    Protected WithEvents lstActivity As System.Web.UI.WebControls.Image
    Protected WithEvents chkBillable As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkOT As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkFilters As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents txtMinTimeIncrement As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtStartTime As System.Web.UI.WebControls.TextBox
    Protected WithEvents lblMemo As System.Web.UI.WebControls.Label
    Protected WithEvents txtTEMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlMemo As System.Web.UI.WebControls.Panel
    Protected WithEvents btnHelp As System.Web.UI.WebControls.Image
    Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnNew As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdStart As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkStart As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdStop As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkStop As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnClear As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClear As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnLog As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkLog As System.Web.UI.WebControls.LinkButton
    Protected WithEvents btnClose As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton
    Protected WithEvents chkRem As System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlTB As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Carries a flag between server and browser. Page_Load resets it to 0 on every request, and
    ''' the project list button's script sets it to 1. For non-IE browsers, focusing txtempProj
    ''' submits the form while the flag is 1, so the page posts back once after the list window has
    ''' been used.
    ''' </summary>
    Protected WithEvents HiddenField1 As System.Web.UI.WebControls.HiddenField
    Protected WithEvents watch As System.Web.UI.HtmlControls.HtmlForm

#End Region

    ''' <summary>
    ''' Built anew in every Page_Load, with the database type chosen from the session's provider,
    ''' because page fields do not survive between requests. Page_Load's first-load path sets its
    ''' filter properties, and so does txtempProj_TextChanged. Both store its three result tables in
    ''' Session. Event handlers and Page_PreRender run after Load, so the object already exists when
    ''' they use it.
    ''' </summary>
    Dim obj_GetDataTable As AJAXEngine.GetDataTables

    Public Event Leave As EventHandler

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' Page_Load puts the user ID and password into view state so that a lost session can be
        ' rebuilt. Encryption of view state is therefore requested here during Init, before view
        ' state is ever saved.
        Me.Page.RegisterRequiresViewStateEncryption()
    End Sub

#Region " Protected Method Declarations "
    Friend WithEvents f_dsTimeEntry As DataSet = New DataSet
    Friend WithEvents f_daTimeEntry As OleDb.OleDbDataAdapter
    Friend WithEvents f_TESelectCmd As OleDb.OleDbCommand
    Friend WithEvents f_TEInsertCmd As OleDb.OleDbCommand
    Friend WithEvents f_TEUpdateCmd As OleDb.OleDbCommand
    Friend WithEvents f_TEDelCmd As OleDb.OleDbCommand
    Friend WithEvents f_dsCommon As DataSet = New DataSet
    Friend WithEvents f_daCommon As OleDb.OleDbDataAdapter = New OleDb.OleDbDataAdapter
#End Region
    Public gs_DataProvider As String = "JET"
    Private fs_LastTotProjID As String = String.Empty
    Private fs_CurrProjName As String = String.Empty
    Private fs_CurrProjFS As String = String.Empty
    Private fs_CurrProjectConType As String = String.Empty
    Private fs_CurrProjectConAmt As String = String.Empty
    Private fs_CurrCalc_TotalLaborBillAmtWOExtra As String = String.Empty
    Private fs_CurrCalc_TotNonReimbExpCost As String = String.Empty
    Private fs_BillRateFromEmp As String = String.Empty
    Private fs_CostRateFromEmp As String = String.Empty
    Private fdbl_TimeIncr As Double
    Private fs_lasttime As String = String.Empty
    ''' <summary>
    ''' Set per save by saveTimeEntry and handed to the TimeEntry object. It is True only for a
    ''' leave-type activity logged as overtime while the ignore setting is on.
    ''' </summary>
    Private IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
    ''' <summary>
    ''' Read from the FRMTIMECARD_EVALTEBILLABLEHRSONLY setting on every request, not only on first
    ''' load, because each request gets a new page instance and this field would otherwise revert to
    ''' False before saveTimeEntry copies it.
    ''' </summary>
    Private fb_EvaluateTEBillableOnly As Boolean = False

    ''' <summary>
    ''' Page_Load first checks the session, then checks the timer permission, then either does full
    ''' initialization (first GET or a rebuilt login) or only the per-request work. The checks end
    ''' the response, so nothing after a failed check runs.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Reset on every request so that the flag set by the project list button triggers at most
        ' one resubmit.
        Me.HiddenField1.Value = 0
        Dim blnPostLogin As Boolean = False

        ' A stored ID that no longer matches the current session ID means the session was lost or
        ' replaced. The user is logged in again from the credentials kept in view state, and the
        ' session expired message is shown only when none were saved.
        If Session("ID") <> Session.SessionID Then
            If Me.ViewState("gs_UserID") <> "" Then
                ' On failure the error text from gf_DoPostLoginWork is written and the response
                ' ends, so the page never renders with a half-built session.
                Dim ls_Error As String = gf_DoPostLoginWork(CType(Me.ViewState("gs_UserID"), String), _
                                                CType(Me.ViewState("gs_UserPassword"), String), _
                                                Request.UserHostAddress)
                If ls_Error <> "" Then
                    Response.Write(ls_Error)
                    Response.End()
                End If
                ' Forces the first-load initialization below to run even though this request is a
                ' postback, because the Session values it fills were lost with the old session.
                blnPostLogin = True
            Else
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SessionExpireMessage)
                Response.End()
            End If
        End If

        If Session.Item("MainSecurity_TIMER") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        lbl_ProjName.Text = CType(Session("gs_Project_CusLabels_0") & " Name:", String)
        lbl_Activity.Text = CType(Session("Activity_CustomLabel") & ":", String)
        lbl_ActDesc.Text = CType(Session("Activity_CustomLabel") & " Description:", String)
        Session("IS_FRMTIMER_LOADED") = True

        ' "JET" in any letter case selects the Access database type. Every other provider value
        ' selects SQL. saveTimeEntry repeats the same choice for the TimeEntry object.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            obj_GetDataTable = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), RenneLin.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            obj_GetDataTable = New AJAXEngine.GetDataTables(CType(Session("cnGlobal"), OleDbConnection), RenneLin.BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        gp_AddGlobalClientVar(Me.Page)

        If Me.Page.IsPostBack = False Or blnPostLogin Then
            If Me.Page.IsPostBack = False Then
                ' Outside IE these LinkButtons forward their click to the matching image buttons
                ' by element ID, and the filter checkbox submits the form itself. btnLog_Click and
                ' lnkLog_Click both end in fp_LogTime, so either path logs the time.
                If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
                    chkFilters.Attributes.Add("onClick", "Javascript:document.forms[0].submit();")
                    lnkLog.Attributes.Add("onClick", "Javascript:var btn = document.getElementById('btnLog'); if (btn != null){ btn.click();}")
                    lnkClose.Attributes.Add("onClick", "Javascript:var btn = document.getElementById('btnClose'); if (btn != null){ btn.click();}")
                End If
            End If
            lbl_emp.Text = CType(Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":", String)
            lbl_Project.Text = CType(Session("gs_Project_CusLabels_0") & ":", String)
            chkFlag1.Text = CStr(Session("TECustomLabelFlag1"))
            chkFlag2.Text = CStr(Session("TECustomLabelFlag2"))
            chkFlag3.Text = CStr(Session("TECustomLabelFlag3"))

            ' Stored in Session rather than in the page field, because saveTimeEntry reads it on a
            ' later postback, when this first-load block does not run.
            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
            "MODULE_FRMTIMECARD_IGNORE_OT", "0", False, ""))

            ' Must run before fp_ControlAttributes, which reads the ShowTaxNFieldforTE session
            ' values set here to decide whether the tax boxes get blur validation.
            fp_GetOtherSettings()

            fp_ControlAttributes()
            fp_ControlStyleforMAC()

            If Me.Page.IsPostBack = False Then
                ' Rates and taxes are cleared only on a real first GET. On a postback that rebuilt
                ' the login, the values the user typed are kept.
                txtBR.Text = "" : txtCR.Text = "" : TxtTax1.Text = "" : TxtTax2.Text = "" : TxtTax3.Text = ""
            End If

            ' Order matters. Both security readers fill the session flags that fp_SetSecurity
            ' applies to controls: giTimerAllowBillCol and giTimerAllowLog come from the timer
            ' reader, and gi_TEShowBill_CostRates comes from the time card reader.
            fp_GetTimerUserSecurity(CStr(Session("gs_UserID")))
            fp_GetTimeCardUserSecurity(CStr(Session("gs_UserID")))
            fp_SetSecurity()

            If Me.Page.IsPostBack = False Then
                ' Selects today's date. The values are unpadded numbers, for example "3" for the
                ' third, so the dropdown items must use the same unpadded values or SelectedValue
                ' throws.
                ddMonth.SelectedValue = CType(DateAndTime.Month(Now()), String)
                ddDay.SelectedValue = CType(DateAndTime.Day(Now()), String)
                ddYear.SelectedValue = CType(DateAndTime.Year(Now()), String)
            End If

            'assign filters
            obj_GetDataTable.CurrentEmployeeID = CStr(Session("TCSV_CurrentEmployeeID"))
            obj_GetDataTable.CurrentProjectID = CStr(Session("TCSV_CurrentProjectID"))
            obj_GetDataTable.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
            obj_GetDataTable.EmpFilter = CStr(Session("gs_EmpFilter"))
            obj_GetDataTable.FiltersONOFF = chkFilters.Checked

            ' Builds a SQL expression that joins ID and name with the separator " |. ".
            ' txtempProj_TextChanged splits list text on this same separator, so the two must stay
            ' identical.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' " & "|. " & "' + ProjectName"

            ' Caps lookup results at the session's MaximumRecords, or at 1000 when that key is
            ' absent.
            If Session("MaximumRecords") IsNot Nothing Then
                obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Project control is switched on when gf_GetProjectCtrlItems returns any non-blank
            ' text for the project currently typed.
            If gf_GetProjectCtrlItems(DORVEDOR_ProjectControlType.Employee, txtempProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection)).Trim <> "" Then
                obj_GetDataTable.ProjectControl = True
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTimer_SkipEmployeeControl"))
            obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTimerEmpData"))
            obj_GetDataTable.EmployeeManagerSecurity = False

            ' The active employee/vendor, project and activity tables are cached in Session.
            ' txtempProj_TextChanged later reads the employee/vendor table, for example to count
            ' its rows.
            Session("TimerEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.EmpVen, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
            Session("TimerProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
            Session("TimerActivityTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")

            If Not Me.Page.IsPostBack Then
                ' Restores the beep and time values from Session when the remember box is checked.
                ' On a first GET that box holds its markup default, because fp_Clear is the only
                ' code shown that unchecks it.
                If chkRem.Checked Then
                    txtBeep.Text = CType(Session("txtBeep"), String)
                    txtTime.Text = CType(Session("txttime"), String)
                End If
            End If

            ' The increment is kept in hours and shown in minutes. For example, a blank setting
            ' falls back to "0.25", and 0.25 × 60 gives 15. This overwrites the hours value that
            ' fp_GetOtherSettings just put into the same box.
            If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
            txtMinTimeIncrement.Text = CType(CDec(gf_ConvertUSNumToGlobalDecimal(CType(Session("MinTimeIncrement"), String))) * 60, String)

            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)

            ddMonth.Focus()

            ' These credentials are what the session check at the top of Page_Load uses to log the
            ' user in again after the session is lost.
            Me.ViewState.Add("gs_UserID", Session("gs_UserID"))
            Me.ViewState.Add("gs_UserPassword", Session("gs_UserPassword"))
        End If

        Me.fb_EvaluateTEBillableOnly = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
            "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, ""))

        ' The billable-hours box and checkbox are shown when the session flag is True.
        ' fp_GetTimerUserSecurity defaults it to True and clears it only when security position 7
        ' is 0.
        chkBhrs.Visible = CType(Session("giTimerHideBHrs"), Boolean)
        txtBhrs.Visible = CType(Session("giTimerHideBHrs"), Boolean)

        ' Uses CSS visibility instead of Visible so that the text box is still rendered and the
        ' client onClickBhrs script can reveal it without a postback.
        If chkBhrs.Checked = False Then
            txtBhrs.Style("visibility") = "hidden"
        Else
            txtBhrs.Style("visibility") = "visible"
        End If

        ' Runs on every request, whether or not security is on. The script key matches the one
        ' used in fp_SetSecurity, and a second registration with the same type and key is ignored.
        ' Both build the script from the same session value, so the result is the same whichever
        ' one registers first.
        If Session("giTimerAllowAjust") = False Then
            txtTime.Enabled = False : txtTime.BackColor = System.Drawing.Color.AliceBlue
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " & Chr(9) & "document.getElementById('lnk1').disabled=true; </script>")
        Else
            Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " & Chr(9) & "document.getElementById('lnk1').disabled=false; </script>")
            txtTime.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Loads page settings into Session. The tax-field flags are read per user, with the
    ''' upper-cased user ID passed to gf_GetSettings. The date limits and time increment are global
    ''' settings.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        'This function checks the Table BQSTable if there are any values.  If there are values in BQSTable, 
        'then this function retrieves the values.  Upon retrieving the values, these values are put out of
        'the code of the program (i.e., if someone needs to go to the values in this program for modification
        'or other stuff, then they will not find any default values that are hard coded in this program.)


        Session("UseProjectCtrl") = False
        ' Project control is looked up only when a project is already typed. Otherwise it stays
        ' False.
        If txtempProj.Text <> "" Then Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))

        Session("ShowTax1FieldforTE") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                             "SHOW_TAX1_FLD_TE", "False", True, UCase(Session("gs_UserID")))

        ' Each tax label is shown or hidden together with its text box, so the label never appears
        ' without its field.
        If Session("ShowTax1FieldforTE") = True Then
            Me.TxtTax1.Visible = True : Me.lbl_tax1.Visible = True
        Else
            Me.TxtTax1.Visible = False : Me.lbl_tax1.Visible = False
        End If

        Session("ShowTax2FieldforTE") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                             "SHOW_TAX2_FLD_TE", "False", True, UCase(Session("gs_UserID")))

        If Session("ShowTax2FieldforTE") = True Then
            Me.TxtTax2.Visible = True : Me.lbl_tax2.Visible = True
        Else
            Me.TxtTax2.Visible = False : Me.lbl_tax2.Visible = False
        End If

        Session("ShowTax3FieldforTE") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                             "SHOW_TAX3_FLD_TE", "False", True, UCase(Session("gs_UserID")))

        If Session("ShowTax3FieldforTE") = True Then
            Me.TxtTax3.Visible = True : Me.lbl_tax3.Visible = True
        Else
            Me.TxtTax3.Visible = False : Me.lbl_tax3.Visible = False
        End If

        ' Day limits, default 365, that saveTimeEntry enforces for past and future entry dates
        ' when the user may not adjust dates.
        Session("DATE_ENT_OLDER") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                "FRMTIMECARD_TEDATELIMIT", "365", False, "")

        Session("DATE_ENT_GREATER") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

        Session("MinTimeIncrement") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                     "FRMTIMECARD_TIMEINCR", "0.25", False, "")

        ' Converts the increment from US number format to the local decimal format. saveTimeEntry
        ' and Page_Load both read it from Session later.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(CType(Session("MinTimeIncrement"), String))

        txtMinTimeIncrement.Text = Session("MinTimeIncrement")


    End Sub

#Region " Protected Method Declarations "

    ''' <summary>
    ''' Serves both the Clear and the New link buttons. btnClear_Click covers the matching image
    ''' buttons, and all four end in fp_Clear.
    ''' </summary>
    Private Sub lnkClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClear.Click, lnkNew.Click
        fp_Clear()
    End Sub

    ''' <summary>
    ''' Resets only the per-entry inputs: flags, memo, hours and stopwatch. Employee, project,
    ''' activity and rates are kept. Under On Error Resume Next a failing assignment is skipped and
    ''' the rest still run. Start and stop are enabled here regardless of the log permission that
    ''' fp_SetSecurity applied.
    ''' </summary>
    Private Sub fp_Clear()
        ' clear the memo, and charge info and checkboxes 

        On Error Resume Next
        chkXtra.Checked = False
        chkOT.Checked = False
        chkRem.Checked = False
        txtTEMemo.Text = ""
        txtBhrs.Text = ""
        btnLog.Enabled = Session("giTimerAllowLog") : lnkLog.Enabled = Session("giTimerAllowLog")

        cmdStart.Enabled = True : cmdStop.Enabled = True : lnkStop.Enabled = True

        txtTime.Text = "0"
        chkFlag1.Checked = False : chkFlag2.Checked = False : chkFlag3.Checked = False
        time.Text = "00:00:00"

    End Sub

    ''' <summary>
    ''' The hours box and stopwatch are reset after fp_LogTime whatever its outcome, including when
    ''' a validation message was shown instead of saving.
    ''' </summary>
    Private Sub lnkLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLog.Click
        fp_LogTime()
        txtTime.Text = CStr(0)
        time.Text = "00:00:00"
    End Sub

    ''' <summary>
    ''' Validates the entry date, gathers the form values and settings into a TimeEntry object and
    ''' calls InsertTimeEntry. Failures show a client alert or a status message. fp_LogTime calls
    ''' this only after its own field and hours checks and does not use the Boolean result.
    ''' </summary>
    Private Function saveTimeEntry() As Boolean
        Dim lb_Save As Boolean
        Dim ls_TDate As String = gf_ConvertDateToString(ddDay.SelectedValue, _
                        ddMonth.SelectedValue, ddYear.SelectedValue)

        ' The test is <=, so an entry dated on the closing date itself is also rejected.
        If CType(ls_TDate, Date) <= Session("gs_ClosingDate") Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Alert Message", "<script language=Javascript> alert('Time Entry with date prior to the closing date is not permitted.'); </script>")
            Return False : Exit Function
        End If
        Dim li_maxDays, li_biggerdays As Integer

        Dim ls_Msg1ToShow As String
        Dim ls_Msg2ToShow As String

        ' Counts days from the entry date to today: positive for past entries, negative for future
        ' ones. An entry three days old gives 3, and one two days ahead gives -2. With a limit of
        ' 365, a difference of 365 passes and 366 is rejected.
        Dim diff As Integer = CInt(DateDiff(DateInterval.Day, CType(ls_TDate, DateTime), CType(Now.ToShortDateString, DateTime)))
        ' The day limits apply only to users without the timer's adjust-date permission. Position
        ' 6 of the timer security string controls this.
        If Session("giTimerAllowAdjustDate") = False Then
            li_maxDays = CInt(Session("DATE_ENT_OLDER"))
            li_biggerdays = CInt(Session("DATE_ENT_GREATER"))

            Select Case diff
                Case Is = 0
                Case Is > 0
                    If diff > li_maxDays Then

                        ls_Msg1ToShow = "Your security settings restrict you from recording a time entry \n"
                        ls_Msg1ToShow += "that is more than " & li_maxDays & " days old."
                        ' Both date alerts use the key "Alert1Message". "\n" is left as written so
                        ' the browser's alert shows a line break.
                        Me.Page.ClientScript.RegisterStartupScript(GetType(WebiTimer), "Alert1Message", "<script language=Javascript>alert('" & ls_Msg1ToShow & "') </script>")
                        Return False : Exit Function
                    End If
                Case Is < 0
                    If (0 - diff) > li_biggerdays Then

                        ls_Msg2ToShow = "Your security settings restrict you from recording a time entry \n"
                        ls_Msg2ToShow += "that is more than " & li_biggerdays & " days in advance."
                        Me.Page.ClientScript.RegisterStartupScript(GetType(WebiTimer), "Alert1Message", "<script language=Javascript>alert('" & ls_Msg2ToShow & "') </script>")
                        Return False : Exit Function
                    End If
            End Select

        End If

        Dim ls_NewActivityID As String = txtActivity.Text

        ' The four leave activity IDs are re-read on each save, defaulting to GEN:VAC, GEN:SICK,
        ' GEN:HOL and GEN:COMP. They are kept in Session until Fp_NavigateToHome removes them.
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                        "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                      "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                       "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' The parentheses group the four activity matches, so all three parts must hold. For
        ' example, activity GEN:SICK with overtime checked and the ignore setting on gives True.
        ' The same activity without overtime gives False.
        If (ls_NewActivityID = Session("gs_DefaultGENVAC") _
                Or ls_NewActivityID = Session("gs_DefaultGENSICK") _
                Or ls_NewActivityID = Session("gs_DefaultGENHOL") Or ls_NewActivityID = Session("gs_DefaultGENCOMP")) _
                And chkOT.Checked = True And Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True Then

            Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL") = True
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = True
        Else
            IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = False
        End If

        Dim TimeEntry As DORVEDOR_TimeEntry.TimeEntry

        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), RenneLin.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            TimeEntry = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDbConnection), RenneLin.BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        TimeEntry.AllowOverTime = CBool(Session("gi_TEAllow_OT"))
        TimeEntry.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        ' Each lookup fetches the row for one ID, with single quotes doubled: the activity from
        ' txtActivity, the employee from txtempproj2 and the project from txtempProj.
        TimeEntry.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & txtActivity.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        TimeEntry.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & txtempproj2.Text.Replace("'", "''") & "'", 0, 10, 10, False)
        TimeEntry.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & txtempProj.Text.Replace("'", "''") & "'", 0, 10, 10, False)

        ' The description is passed only with edit permission and is cut to its first 100
        ' characters. Without permission the TimeEntry keeps its own default description.
        If Session("gi_TEAllowDescriptionEdit") = True Then
            If txtTEDescription.Text <> String.Empty Then
                If txtTEDescription.Text.Length > 100 Then
                    txtTEDescription.Text = txtTEDescription.Text.Substring(0, 100)
                End If
            End If

            TimeEntry.Description = txtTEDescription.Text
        End If

        TimeEntry.GeneralTimeEntry = New RenneLin.DORVEDOR_TimeEntry.GeneralTimeEntry(CType(Session("cnGlobal"), OleDbConnection))
        TimeEntry.GetCorrectRates = New RenneLin.DORVEDOR_TimeEntry.RatesForTimeEntry(CType(Session("cnGlobal"), OleDbConnection))

        TimeEntry.IsOverTime = chkOT.Checked
        TimeEntry.ExtraWork = chkXtra.Checked

        'Businesses assumed that once recorded the apropriate billable state is the state it will remain.  
        'If TE timer is to account for this we need to restrict the ability to change the billable attribute

        If Me.chkBillable.Enabled = False Then
            If Not (TimeEntry.ActivityTable Is Nothing) AndAlso TimeEntry.ActivityTable.Rows.Count > 0 Then
                TimeEntry.Billable = CInt(TimeEntry.ActivityTable.Rows(0)("ActivityBillable"))
            End If
        Else
            'Allow to change the value (chk box billable is enable)
            TimeEntry.Billable = chkBillable.Checked
        End If

        ' A tax is set only when its box has text. Blank boxes leave the TimeEntry defaults, and
        ' the rate boxes below follow the same rule.
        If TxtTax1.Text <> "" Then TimeEntry.Tax1 = gf_ConvertUSNumToGlobalDecimal(TxtTax1.Text)
        If TxtTax2.Text <> "" Then TimeEntry.Tax2 = gf_ConvertUSNumToGlobalDecimal(TxtTax2.Text)
        If TxtTax3.Text <> "" Then TimeEntry.Tax3 = gf_ConvertUSNumToGlobalDecimal(TxtTax3.Text)

        Dim startLessAllow As Integer = gf_TimeSlotValue(txtStartTime.Text.Trim, Session("MinTimeIncrement"))
        Dim stopLessAllow As Integer = gf_TimeSlotValue(Now.ToLongTimeString(), Session("MinTimeIncrement"))

        ' The start time combines today's date with the typed start time. The stop time is the
        ' current time of day only, taken when the entry is logged.
        TimeEntry.StartTime = Now.ToShortDateString() & " " & Me.txtStartTime.Text.Trim
        TimeEntry.StopTime = Now.ToLongTimeString()

        If txtBR.Text <> "" Then TimeEntry.BillRate = gf_ConvertUSNumToGlobalDecimal(txtBR.Text)
        If txtCR.Text <> "" Then TimeEntry.CostRate = gf_ConvertUSNumToGlobalDecimal(txtCR.Text)

        TimeEntry.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = IGNORE_OTRatesFor_COMP_VAC_SICK_HOL

        ' Actual hours always come from the hours box. Billable hours come from the billable-hours
        ' box when its checkbox is ticked and the box is not blank. For example, hours 1.5 with a
        ' ticked checkbox and an empty box give billable hours 1.5, while a box holding 1 gives 1.
        TimeEntry.aHours = gf_ConvertUSNumToGlobalDecimal(txtTime.Text)

        If chkBhrs.Checked Then
            TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(CStr(IIf(txtBhrs.Text = "", txtTime.Text, txtBhrs.Text)))
        Else
            TimeEntry.TEHours = gf_ConvertUSNumToGlobalDecimal(txtTime.Text)
        End If


        ' The same fallback to 0.25 hours as in Page_Load, repeated so a save still has an
        ' increment if the session value was cleared.
        If Session("MinTimeIncrement") = "" Then Session("MinTimeIncrement") = "0.25"
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(CType(Session("MinTimeIncrement"), String))

        TimeEntry.MinimumTimeIncrement = Session("MinTimeIncrement")

        Dim ls_NumStr As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                        "FRMTIMECARD_B_HOURS_ONLY", CStr(0), False, "")
        ' A non-numeric setting counts as 0. Zero passes the string "False", and any other number
        ' passes "True".
        If IsNumeric(ls_NumStr) = False Then ls_NumStr = CStr(0)

        If CInt(ls_NumStr) = 0 Then
            TimeEntry.EvaluateApplyToBHoursOnly = CStr(False)
        Else
            TimeEntry.EvaluateApplyToBHoursOnly = CStr(True)
        End If

        TimeEntry.ApprovedBy = CStr(UCase(Session("gs_UserID")))
        TimeEntry.TEDate = CDate(ls_TDate)

        TimeEntry.Memo = txtTEMemo.Text

        ' The defaults differ. "0" is read as False, so the memo is kept off the journal unless
        ' the setting is changed. "-1" is read as True, so the memo shows on invoices by default.
        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
            "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") = False Then
            TimeEntry.ShowMemoOnJournal = False
        Else
            TimeEntry.ShowMemoOnJournal = True
        End If

        If gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
            "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") = False Then
            TimeEntry.ShowMemoOnInvoice = False
        Else
            TimeEntry.ShowMemoOnInvoice = True
        End If

        If chkFlag1.Checked = True Then
            TimeEntry.Flag1 = True
        Else
            TimeEntry.Flag1 = False
        End If

        If chkFlag2.Checked = True Then
            TimeEntry.Flag2 = True
        Else
            TimeEntry.Flag2 = False
        End If

        If chkFlag3.Checked = True Then
            TimeEntry.Flag3 = True
        Else
            TimeEntry.Flag3 = False
        End If

        ' Three separate scalar queries read the activity's Other1 to Other3 values, each keyed by
        ' the quote-doubled activity ID.
        TimeEntry.Other1 = gf_ExecuteQueryScalar(" SELECT Activity.Other1 FROM Activity WHERE ActivityID = '" & txtActivity.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        TimeEntry.Other2 = gf_ExecuteQueryScalar(" SELECT Activity.Other2 FROM Activity WHERE ActivityID = '" & txtActivity.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        TimeEntry.Other3 = gf_ExecuteQueryScalar(" SELECT Activity.Other3 FROM Activity WHERE ActivityID = '" & txtActivity.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))

        ' Whatever the insert returns, the status label shows the entry's ReturnMessage. A result
        ' of -1 does not change what is displayed.
        Dim li_InsertTimeState As Integer = CInt(TimeEntry.InsertTimeEntry())
        If li_InsertTimeState = -1 Then
            lblStatus.Text = "Status: " & TimeEntry.ReturnMessage
        Else
            lblStatus.Text = "Status: " & TimeEntry.ReturnMessage
        End If

    End Function

    ''' <summary>
    ''' Writes a per-user setting to BQSTable. It counts rows for the key and then updates or
    ''' inserts. The key is "DORVEDOR2009_" followed by the upper-cased user ID, "_" and the
    ''' upper-cased name, so user abc and name xyz give DORVEDOR2009_ABC_XYZ. The queries run on the
    ''' Session connection.
    ''' </summary>
    Public Sub gf_WriteSettings(ByRef pcnGlobal As System.Data.OleDb.OleDbConnection, ByVal UserID As String, ByVal ParamName As String, ByVal pValue As String)
        Dim StrSQL As String = String.Empty
        Dim LongCount As Long = 0
        Dim cmdQuery As OleDb.OleDbCommand
        Dim varTemp As Object
        Dim tempParam As String = String.Empty

        tempParam = "DORVEDOR2009_" & UserID.ToUpper & "_" & ParamName.ToUpper
        tempParam = tempParam.Replace("'", "''")
        StrSQL = "SELECT Count(ParamName) FROM BQSTable WHERE ParamName = '" & tempParam & "';"

        cmdQuery = New OleDb.OleDbCommand(StrSQL, CType(Session.Item("cnGlobal"), OleDbConnection))

        ' Errors from the count query and its conversion are captured, normal error handling is
        ' restored, and the exception is rethrown. A failed count therefore stops the write
        ' instead of being taken as zero.
        On Error Resume Next
        varTemp = cmdQuery.ExecuteScalar
        LongCount = varTemp
        cmdQuery.Cancel()
        Dim lex_Count As Exception = Err.GetException()
        Err.Clear()
        On Error GoTo 0
        If lex_Count IsNot Nothing Then Throw lex_Count

        ' After trimming and doubling quotes, a value that is empty is stored as NULL in both the
        ' update and the insert branches.
        pValue = gf_CleanString(pValue)

        If LongCount > 0 Then
            If pValue <> "" Then
                StrSQL = "UPDATE BQSTable SET ParamValue ='" & pValue & _
                       "' WHERE ParamName = '" & tempParam & "'"
            Else
                StrSQL = "UPDATE BQSTable SET ParamValue = NULL" & _
                       " WHERE ParamName = '" & tempParam & "'"
            End If
        Else
            If pValue <> "" Then
                StrSQL = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ('" & pValue & _
                        "','" & tempParam & "')"

            Else
                StrSQL = "INSERT INTO BQSTable (ParamValue ,ParamName) VALUES ( NULL ,'" & tempParam & "')"
            End If
        End If

        cmdQuery.CommandText = StrSQL
        cmdQuery.ExecuteNonQuery()
        cmdQuery = Nothing
    End Sub

    ''' <summary>
    ''' Trims the input and doubles each single quote so the text fits inside a quoted SQL literal.
    ''' For example, " it's " becomes "it''s". Empty or all-space input returns an empty string.
    ''' </summary>
    Public Function gf_CleanString(ByVal sInput As String) As String
        Dim sTemp As String = String.Empty
        Dim lcnt As Integer

        sInput = Trim(sInput)
        For lcnt = 1 To Len(sInput)
            If Mid(sInput, lcnt, 1) = "'" Then
                'For charater which should be allowed but has an reserved meaning in SQL.
                sTemp &= "''"
            Else
                sTemp &= Mid(sInput, lcnt, 1)
            End If
        Next

        Return sTemp
    End Function

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClear.Click, btnNew.Click
        fp_Clear()
    End Sub

    Private Sub btnLog_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnLog.Click
        fp_LogTime()
        txtTime.Text = CStr(0)
        time.Text = "00:00:00"
    End Sub

    ''' <summary>
    ''' Applies the session permission flags to controls, and only when security is on. Otherwise
    ''' the controls keep their markup settings. It must run after both security readers in
    ''' Page_Load.
    ''' </summary>
    Private Sub fp_SetSecurity()
        If Session("gb_SecurityOn") = True Then
            If Session("giTimerAllowBillCol") = False Then
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If
            ' Without log permission the start and stop buttons are disabled too, so the stopwatch
            ' cannot be run at all.
            If Session("giTimerAllowLog") = False Then
                btnLog.Enabled = False : lnkLog.Enabled = False : cmdStart.Enabled = False : cmdStop.Enabled = False
            Else
                btnLog.Enabled = CBool(Session("giTimerAllowLog"))
                lnkLog.Enabled = CBool(Session("giTimerAllowLog"))
                cmdStart.Enabled = True : cmdStop.Enabled = True

            End If
            If Session("gi_TEShowBill_CostRates") = False Then
                txtBR.Visible = False : txtCR.Visible = False : lbl_BR.Visible = False : lbl_CR.Visible = False
            Else
                txtBR.Visible = True : txtCR.Visible = True : lbl_BR.Visible = True : lbl_CR.Visible = True
            End If
            If Session("giTimerAllowAjust") = False Then
                txtTime.Enabled = False : txtTime.BackColor = System.Drawing.Color.AliceBlue
                Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " & Chr(9) & "document.getElementById('lnk1').disabled=true; </script>")
            Else
                Me.Page.ClientScript.RegisterStartupScript(Me.GetType(), "code execute", "<script language=Javascript> " & Chr(9) & "document.getElementById('lnk1').disabled=false; </script>")
                txtTime.Enabled = True
            End If
        End If


    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click
        Fp_NavigateToHome()

    End Sub

    ''' <summary>
    ''' Registers client script that requests Reconnect.aspx through an image load, 30 seconds
    ''' before each session timeout period ends. With a 20-minute timeout the interval is 20 × 60000
    ''' − 30000 = 1,170,000 ms. The counter increments before the check against 5, so at most four
    ''' pings are sent.
    ''' </summary>
    Private Sub AddKeepAlive()

        Dim interval As Integer = Session.Timeout * 60000 - 30000
        Dim lscript As String = String.Empty
        lscript = " <script type='text/javascript'> " & vbCrLf & _
                       " //Number of Reconnects " & vbCrLf & _
                       " var count=0; " & _
                       " //Maximum reconnects setting " & vbCrLf & _
                       " var max = 5; " & vbCrLf & _
                       " function Reconnect(){ " & vbCrLf & _
                       " count++; " & vbCrLf & _
                       " if (count < max) " & vbCrLf & _
                       " { " & vbCrLf & _
                       " window.status = 'Link to Server Refreshed ' + count.toString() + ' time(s)' ; " & vbCrLf & _
                       " var img = new Image(1,1); " & vbCrLf & _
                       " img.src = 'Reconnect.aspx'; " & vbCrLf & _
                       " } " & vbCrLf & _
                       " } " & vbCrLf & _
                       " window.setInterval(" & Chr(34) & "Reconnect()" & Chr(34) & _
                       "," & interval.ToString & "); " & vbCrLf & _
                       " //Set to length required " & vbCrLf & _
                       " </script>"

        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Reconnect", lscript)
    End Sub

    ''' <summary>
    ''' Wires client-side behaviour: date links that move the dropdowns, type-ahead lookups for the
    ''' three ID boxes, numeric checks, help links and list-button hover images. The ID boxes turn
    ''' off browser autocomplete so its suggestions do not cover the shared lstMatch list.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")
        txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event)")
        txtActivity.Attributes.Add("autocomplete", "off")
        txtActivity.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtActivity')")
        txtempProj.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event)")
        txtempProj.Attributes.Add("autocomplete", "off")
        txtempProj.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtempProj');")
        txtempproj2.Attributes.Add("onkeyup", "javascript:GetItemsTimer(this,event)")
        txtempproj2.Attributes.Add("autocomplete", "off")
        txtempproj2.Attributes.Add("onblur", "javascript:hideTimerListbox('lstMatch','txtempproj2')")
        chkBhrs.Attributes.Add("onclick", "javascript:onClickBhrs()")
        btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/timer.htm','false')")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/timer.htm','false')")

        ddDay.Attributes.Add("onchange", "javascript:calDate()")
        ddMonth.Attributes.Add("onchange", "javascript:calDate()")
        ddYear.Attributes.Add("onchange", "javascript:calDate()")

        txtTime.Attributes.Add("onchange", "javascript:IsNumeric2(this)")

        ' The onclick returns the stopwatch function's result. A false value stops the button's
        ' postback, which keeps timing on the client.
        cmdStart.Attributes.Add("onclick", "javascript:return stopWatch.start();")
        lnkStart.Attributes.Add("onclick", "javascript:return stopWatch.start();")
        cmdStop.Attributes.Add("onclick", "javascirpt:return stopWatch.stop();")
        lnkStop.Attributes.Add("onclick", "javascirpt:return stopWatch.stop();")

        txtBR.Attributes.Add("onblur", "javascript:CheckNumeric(this)")
        txtCR.Attributes.Add("onblur", "javascript:CheckNumeric(this)")
        txtBhrs.Attributes.Add("onblur", "javascript:CheckNumeric(this)")

        ' Blur validation is added only to tax boxes that fp_GetOtherSettings made visible, which
        ' is why that method runs first.
        If Session("ShowTax1FieldforTE") = True Then TxtTax1.Attributes.Add("onblur", "javascript:IsNumeric2(this)")
        If Session("ShowTax2FieldforTE") = True Then TxtTax2.Attributes.Add("onblur", "javascript:IsNumeric2(this)")
        If Session("ShowTax3FieldforTE") = True Then TxtTax3.Attributes.Add("onblur", "javascript:IsNumeric2(this)")

        lstProject.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstProject.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        lstEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        lstActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

    End Sub

    ''' <summary>
    ''' Hides the hour, minute and second list boxes and their labels with CSS visibility, which
    ''' keeps their layout space. It runs for every browser on first load.
    ''' </summary>
    Private Sub fp_ControlStyleforMAC()
        lbHrs.Style("visibility") = "hidden" : lbMins.Style("visibility") = "hidden" : lbSecs.Style("visibility") = "hidden"
        lblHrs.Style("visibility") = "hidden" : lblMins.Style("visibility") = "hidden" : lblSecs.Style("visibility") = "hidden"
    End Sub


#End Region

#Region " Non-Protected Method Declarations "
    ''' <summary>
    ''' Starts every timer permission at True. A SUPERVISOR user returns with all of them still
    ''' True. Other users have their security string parsed into positions that may only turn
    ''' permissions off, and only when security is on. Losing run permission ends the response.
    ''' </summary>
    Private Function fp_GetTimerUserSecurity(ByVal UID As String) As Boolean
        Dim ls_retVal As String = String.Empty
        Dim barrSecurity(9) As Byte
        Session("giTimerAllowRun") = True : Session("giTimerAllowLog") = True : Session("giAllowMutipleTimer") = True
        Session("giTimerEmpData") = True : Session("giTimerAllowBillCol") = True
        Session("giTimerAllowAjust") = True : Session("giTimerAllowAdjustDate") = True : Session("giTimerHideBHrs") = True
        Session("giTimer_SkipEmployeeControl") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Function
        End If

        Dim idx As Int16
        Dim q As Int16
        Dim j As Int16

        For idx = 0 To CType(barrSecurity.Length - 1, Int16)
            barrSecurity(CType(idx, Integer)) = CType("1", Byte)
        Next

        ls_retVal = gf_GetSecuritySettings(23, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)
        ' Fills empty fields with 1. Replace does not overlap matches, so runs of empties need
        ' repeated passes. For example, "1|||0" becomes "1|1||0" and then "1|1|1|0".
        ls_retVal = ls_retVal.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Reads one character at every even index, which expects single-character values split by
        ' single separators, so "1|0|1" gives 1, 0, 1. An index past the array end or a non-digit
        ' character throws into an empty Catch, so those positions stay 1, meaning allowed.
        For q = 0 To CType(Len(Trim(ls_retVal)) - 1, Int16) Step 2
            Try
                barrSecurity(j) = CType("1", Byte)
            Catch ex3 As Exception
            End Try
            Try
                barrSecurity(j) = CType(ls_retVal.Substring(q, 1), Byte)
            Catch ex3 As Exception
            End Try
            j += 1
        Next

        If Session("gb_SecurityOn") = True Then
            If barrSecurity(0) = 0 Then
                Session("giTimerAllowRun") = False
            End If
            If barrSecurity(1) = 0 Then
                Session("giTimerAllowLog") = False
            End If
            If barrSecurity(2) = 0 Then
                Session("giAllowMutipleTimer") = False
            End If
            If barrSecurity(3) = 0 Then
                Session("giTimerEmpData") = False
            End If
            If barrSecurity(4) = 0 Then
                Session("giTimerAllowBillCol") = False
            End If
            If barrSecurity(5) = 0 Then
                Session("giTimerAllowAjust") = False
            End If
            If barrSecurity(6) = 0 Then
                Session("giTimerAllowAdjustDate") = False
            End If
            If barrSecurity(7) = 0 Then
                Session("giTimerHideBHrs") = False
            End If

            ' With fewer than 5 paid users, employee control is always skipped. Otherwise position
            ' 8 decides, where any non-zero value means skip.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giTimer_SkipEmployeeControl") = True 'DEFAULT TO TRUE (THIS ALLOWS FULL EMPLOYEES AND VENDORS TO GO INTO LISTBOX FOR TPs AND TEs FOR TRIALS AND 3 USERS)
            Else
                Session("giTimer_SkipEmployeeControl") = CBool(barrSecurity(8))
            End If

            If Session("giTimerAllowRun") = False Then
                Response.Write(gs_SecurityPermissionMessage) : Response.End()
            End If

        End If
    End Function


    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' The shared leave and time values are removed only when neither time card page flag is
    ''' present, because those pages may still use them. The timer's own loaded flag is always
    ''' removed, and the client is told to navigate away.
    ''' </summary>
    Private Sub Fp_NavigateToHome()
        If Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTC2_LOADED") Is Nothing Then ' Remove the Session variables if both the TimeCard page (time entries) and the Timer are closed
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("txtBeep")
            Session.Remove("txttime")

            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("gs_DefaultGENSICK")
        End If
        Session.Remove("IS_FRMTIMER_LOADED")
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiTimer), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")
    End Sub

    ''' <summary>
    ''' Runs when the project text or the filter checkbox changes, and Page_PreRender also calls it
    ''' directly. Unlike Page_Load, it takes the current IDs from the text boxes, then rebuilds and
    ''' re-caches the three lookup tables.
    ''' </summary>
    Protected Sub txtempProj_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtempProj.TextChanged, chkFilters.CheckedChanged

        'assign filters
        obj_GetDataTable.CurrentEmployeeID = txtempproj2.Text
        obj_GetDataTable.CurrentProjectID = txtempProj.Text
        obj_GetDataTable.CurrentUserLoggedIn = CStr(Session("gs_UserID"))
        obj_GetDataTable.EmpFilter = CStr(Session("gs_EmpFilter"))
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked

        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' " & "|. " & "' + ProjectName"

        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        If txtempProj.Text <> "" Then Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))

        ' A missing UseProjectCtrl value counts as no project control.
        If Not Session("UseProjectCtrl") Is Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        obj_GetDataTable.SkipEmployeeControl = CBool(Session("giTimer_SkipEmployeeControl"))
        obj_GetDataTable.GetAllEmployeeData = CBool(Session("giTimerEmpData"))

        obj_GetDataTable.EmployeeManagerSecurity = False

        Session("TimerEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.EmpVen, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
        Session("TimerProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
        Session("TimerActivityTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Activities, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")

        txtempproj2.Focus()

        ' With project control and exactly one employee/vendor row, that row's ID is filled in
        ' from the text before the " |. " separator, so "E01 |. Name" gives "E01". The row text
        ' must contain the separator, because IndexOf returns -1 otherwise and Substring throws.
        If obj_GetDataTable.ProjectControl = True And Session("TimerEmpVenTableAJAX").Rows.Count = 1 Then
            txtempproj2.Text = Session("TimerEmpVenTableAJAX").Rows(0).Item(0).ToString()
            txtempproj2.Text = txtempproj2.Text.Substring(0, txtempproj2.Text.IndexOf(" " & "|. " & ""))
        ElseIf Session("giTimerEmpData") = False And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            txtempproj2.Text = Session("gs_UserID").ToString.Trim
        End If

        If txtempProj.Text.Trim <> "" Then
            txtProjectName.Text = CType(gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & txtempProj.Text.Trim.Replace("'", "''") & "';", _
                                                CType(Session("cnGlobal"), OleDbConnection)), String)
        End If

    End Sub

    ''' <summary>
    ''' Runs after all event handlers, so these settings decide what renders. Users who may not see
    ''' all employee data get their own ID locked in the employee box. When project control is on,
    ''' the lookups are refreshed, even if the text-changed handler already ran during this request.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Session("gs_UserID") <> "" AndAlso Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            If Session("giTimerEmpData") = False Then
                txtempproj2.Text = CStr(Session("gs_UserID"))
                txtempproj2.ReadOnly = True
                txtempproj2.Enabled = False
                txtempProj.ReadOnly = False
            End If


            If Session("UseProjectCtrl") IsNot Nothing Then
                If txtempProj.Text <> "" Then Session("UseProjectCtrl") = gf_IsProjectControlON(txtempProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
                If Session("UseProjectCtrl") = True Then
                    txtempProj_TextChanged(txtempProj, Nothing)
                End If
            End If
        End If

        ' Builds the list window URLs from the current IDs and session flags. Boolean values
        ' appear as the text True or False. IDs pass through fp_ScriptUrlValue because the URL
        ' sits inside a single-quoted script string. Only the project button also sets
        ' HiddenField1 to 1.
        lstProject.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr" & "&txtBx=2" & "&ReqObj=0" & "&EmpMNGR=False" & "&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & fp_ScriptUrlValue(txtempproj2.Text) & "&CRul=" & "True" & "&cPID=" & fp_ScriptUrlValue(txtempProj.Text) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempProj" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTimer_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;")
        lstEmp.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr" & "&txtBx=2" & "&ReqObj=1" & "&EmpMNGR=False" & "&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & fp_ScriptUrlValue(txtempproj2.Text) & "&CRul=" & "True" & "&cPID=" & fp_ScriptUrlValue(txtempProj.Text) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtempproj2" & "&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        lstActivity.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tmr" & "&txtBx=3" & "&ReqObj=" & "&EmpMNGR=False" & "&TERUDNUrTEs=" & Session("giTimerEmpData") & "&cEID=" & fp_ScriptUrlValue(txtempproj2.Text) & "&CRul=" & "True" & "&cPID=" & fp_ScriptUrlValue(txtempProj.Text) & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTimer_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        ' Writes a script variable that holds the negation of the log permission: "false" when
        ' logging is allowed. Response.Write here puts it ahead of the page markup.
        Response.Write("<script language=Javascript>" & "var giTimerAllowLog = " & IIf(CBool(Session("giTimerAllowLog")) = True, "false", "true") & ";" & "</script>")

        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            txtempProj.Attributes.Add("onfocus", "javascript:if(document.getElementById('HiddenField1').value==1)document.forms[0].submit();")
        End If

    End Sub

    ''' <summary>
    ''' UrlEncode leaves apostrophes alone, so they are replaced with %27 to keep the value from
    ''' ending the single-quoted script string. For example, "a'b c" becomes "a%27b+c".
    ''' </summary>
    Private Function fp_ScriptUrlValue(ByVal value As String) As String
        Return System.Web.HttpUtility.UrlEncode(value).Replace("'", "%27")
    End Function

    ''' <summary>
    ''' Checks run in this order before saving: force the employee ID for restricted users, require
    ''' all three IDs, reject negative hours, then reject zero hours. Each of the last two is
    ''' skipped when its setting allows it, and both settings default to "0", not allowed.
    ''' </summary>
    Private Sub fp_LogTime()
        If Session("gs_UserID") <> "" AndAlso Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
            If Session("giTimerEmpData") = False Then
                txtempproj2.Text = CStr(Session("gs_UserID"))
            End If
        End If

        If txtActivity.Text.Trim.Equals(String.Empty) Or txtempProj.Text.Trim.Equals(String.Empty) Or txtempproj2.Text.Trim.Equals(String.Empty) Then
            lblStatus.Text = "<Font color = red> All Fields are Required.</font>"
        Else

            ' Blank hours count as 0, so an empty box fails the zero-hour check unless zero
            ' entries are allowed.
            Dim ln_CurTimeValue As Double = CDbl(IIf(txtTime.Text.Length > 0, gf_ConvertUSNumToGlobalDecimal(txtTime.Text), 0))

            Dim DORVEDOR_NEGATIVE_TIME_ENTRY As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))

            If DORVEDOR_NEGATIVE_TIME_ENTRY = False And ln_CurTimeValue < 0 Then
                lblStatus.Text = "<Font color = red> Negative Time Entry Not Allowed.</font>"
            Else 'show error if zero hour time entries are not allowed
                Dim DORVEDOR_ALLOW_ZERO_HOUR_TIME_ENTRY As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))

                If DORVEDOR_ALLOW_ZERO_HOUR_TIME_ENTRY = False AndAlso ln_CurTimeValue = 0 Then
                    lblStatus.Text = "<Font color = red> Zero Hour Time Entry Not Allowed.</font>"
                Else
                    saveTimeEntry()
                End If
            End If


        End If
    End Sub

    ''' <summary>
    ''' Reads time card permissions in the same way as the timer reader, into 24 positions under a
    ''' different security ID, and then reads project-control access. Everything defaults to True,
    ''' and a SUPERVISOR user returns with all defaults untouched.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        Dim ls_retVal As String
        Dim barrSecurity(23) As Byte

        Session("giAllowToUseTC") = True : Session("giTEAllowUpdate") = True : Session("giTEAllowDelete") = True : Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True : Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True : Session("giTEAllowPrint") = True : Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True : Session("giTEAllowMemo") = True : Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True : Session("gi_TEAllowDescriptionEdit") = True : Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True : Session("giTEAccesTopEval") = True : Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("giTE_SkipEmployeeControl") = True

        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            Exit Sub
        End If

        Dim idx As Int16
        Dim q As Int16
        Dim j As Int16

        For idx = 0 To CType(barrSecurity.Length - 1, Int16)
            barrSecurity(CType(idx, Integer)) = CType("1", Byte)
        Next

        ls_retVal = gf_GetSecuritySettings(8, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)
        ls_retVal = ls_retVal.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' A leading separator means the string is wrapped in separators. Mid drops its first and
        ' last characters, so "|1|0|" becomes "1|0" and the even-index parse stays aligned.
        If Left(ls_retVal, 1) = "|" Then ls_retVal = Mid(ls_retVal, 2, ls_retVal.Length - 2)

        For q = 0 To CType(Len(Trim(ls_retVal)) - 1, Int16) Step 2
            Try
                barrSecurity(j) = CType("1", Byte)
            Catch ex As Exception
            End Try
            Try
                barrSecurity(CType(j, Integer)) = CType(ls_retVal.Substring(q, 1), Byte)
            Catch ex1 As Exception
            End Try
            j += 1
        Next

        If Session("gb_SecurityOn") = True Then

            If barrSecurity(0) = 0 Then
                Session("giAllowToUseTC") = False
            End If
            If barrSecurity(1) = 0 Then
                Session("giTEAllowUpdate") = False
            End If
            If barrSecurity(2) = 0 Then
                Session("giTEAllowDelete") = False
            End If
            If barrSecurity(3) = 0 Then
                Session("giTEAllowAddNew") = False
            End If
            If barrSecurity(4) = 0 Then
                Session("giTERUDNUrTEs") = False
            End If
            'RESERVED FOR TE_ONLY_USER_ENTERED CHECKBOX
            If barrSecurity(6) = 0 Then '<-- NOTE VALUE 5 IncLudes gf_GetLaborSecuritySetting FOR BILLING ACTIVITY/CAT OR detail hours.Not TE secursecurity. DO NOT CHANGE
                Session("giAllowToApproveTEs") = False
            End If
            If barrSecurity(7) = 0 Then
                Session("giAllowBN_NB") = False
            End If
            'RESERVED FOR ALLOWING POST TES CHECKBOX
            If barrSecurity(9) = 0 Then
                Session("giTEAccesTopEval") = False
            End If
            If barrSecurity(10) = 0 Then
                Session("giTEAllowPrint") = False
            End If
            If barrSecurity(12) = 0 Then
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If
            If barrSecurity(13) = 0 Then
                Session("gi_TEAllowBilledEdit") = False
            End If
            If barrSecurity(14) = 0 Then
                Session("giTEAllowMemo") = False
            End If
            If barrSecurity(15) = 0 Then
                Session("gi_TEShowBill_CostRates") = False
            End If

            If barrSecurity(16) = 0 Then
                Session("gi_TEAllowPostedEdit") = False
            End If

            If barrSecurity(17) = 0 Then
                Session("gi_TEAllowDescriptionEdit") = False
            End If

            If barrSecurity(18) = 0 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If

            If barrSecurity(19) = 0 Then
                Session("gi_TEAllow_OT") = False
            End If

            If barrSecurity(20) = 0 Then
                Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            End If

            If barrSecurity(21) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If

            ' As in the timer reader, fewer than 5 paid users always skip employee control.
            ' Otherwise position 22 decides.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giTE_SkipEmployeeControl") = True 'DEFAULT TO TRUE (THIS ALLOWS FULL EMPLOYEES AND VENDORS TO GO INTO LISTBOX FOR TPs AND TEs FOR TRIALS AND 3 USERS)
            Else
                Session("giTE_SkipEmployeeControl") = CBool(barrSecurity(22))
            End If

        End If

        ' This block runs for every non-supervisor user, whether or not security is on.
        Dim arrSecurityControls(4) As Byte ' Security control access for Activity Control and Project control 

        For idx = 0 To CType(arrSecurityControls.Length - 1, Int16)
            arrSecurityControls(CType(idx, Integer)) = CType("1", Byte)
        Next

        ls_retVal = gf_GetSecuritySettings(31, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)
        ls_retVal = ls_retVal.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(ls_retVal, 1) = "|" Then ls_retVal = Mid(ls_retVal, 2, ls_retVal.Length - 2)

        ' j still holds the count from the previous loop. Without this reset, parsing would start
        ' at that index, every write would fall outside this five-element array and be swallowed,
        ' and every control would stay 1.
        j = 0

        For q = 0 To CType(Len(Trim(ls_retVal)) - 1, Int16) Step 2
            Try
                arrSecurityControls(j) = CType("1", Byte)
            Catch ex As Exception
            End Try
            Try
                arrSecurityControls(j) = CType(ls_retVal.Substring(q, 1), Byte)
            Catch ex1 As Exception
            End Try
            j += 1
        Next

        ' A 0 at either of the first two positions turns project control off. This method never
        ' sets gi_AllowProjectControl to True, so it only restricts.
        If arrSecurityControls(0) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If

        If arrSecurityControls(1) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If

    End Sub
#End Region

End Class
End Namespace
