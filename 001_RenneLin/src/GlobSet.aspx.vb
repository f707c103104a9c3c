' Fills the global settings page from stored settings. One method reads each key through
' gf_GetSettings over the OleDbConnection kept in Session("cnGlobal") and copies the result into
' text boxes, check boxes and drop-down lists. Several flags are cached in session state and read
' from the store only when their session entry is empty, while most other values are read on every
' call. Some values are also written into extra session keys, dates are split into month, day and
' year lists, and the mail option lists are bound from fixed arrays before stored codes pick their
' index.
Imports Microsoft.VisualBasic        'Basic VB functionality
Imports System                       'Base Class functionality
Imports System.data
Imports System.data.OleDb            'for database cnGlobal
Imports System.Web.UI                'for page functionality
Imports System.Web                   'for form elements
Imports System.Web.UI.WebControls    'for web page controls
Imports ControlHoursChecker
Imports System.Web.SessionState
Imports System.Web.UI.Page
Imports System.Globalization

Partial Class GlobalSettings
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Form Functions"
    ''' <summary>
    ''' Needs Session("cnGlobal") to hold an OleDbConnection, because every read casts it with
    ''' CType. The cached flags (AutoCompleted, MaximumRecords, LastInvNum, AllowNegTE,
    ''' DoNotShowTotalsSys, ShowAHrs, ShowBHrs, AUTO_INCR_PROJ_CODE) skip the store once their
    ''' session key is set. A value changed elsewhere during the session therefore shows here only
    ''' after that key is replaced or removed.
    ''' </summary>
    Private Sub fp_BindControlsToPage()
        ' Read fresh on each call, with no session copy. CBool turns a numeric string into a flag,
        ' so "0" gives False and any other number, such as "1" or "-1", gives True. Text that is
        ' neither numeric nor True/False throws.
        chkAllowZeroHrTE.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""))

        ' A cached value wins over the store. The comparison with True is late-bound because the
        ' session entry is an Object.
        If Not Session("AutoCompleted") Is Nothing Then
            If Session("AutoCompleted") = True Then
                ichkAutoCompleteProject.Checked = True
            Else
                ichkAutoCompleteProject.Checked = False
            End If
        Else
            ' On the first call the flag is read, kept in the session as a Boolean and then shown,
            ' and later calls reuse it. The same key is read again, without the cache, for
            ' chkMrkProCompWenBilled further down.
            Session("AutoCompleted") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, ""))
            ichkAutoCompleteProject.Checked = Session("AutoCompleted")
        End If

        ' When nothing is cached, the stored value is read, cached in the session and shown in the
        ' text box.
        If Not (Session("MaximumRecords") Is Nothing) Then
            itxtMaxRecords.Text = CStr(Session("MaximumRecords"))
        Else
            Session("MaximumRecords") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", "0", False, "")
            itxtMaxRecords.Text = CStr(Session("MaximumRecords"))
        End If

        ' Only a cached invoice number reaches the text box. With nothing cached, the session gets
        ' "{1000}" and the text box keeps whatever it already held on this call, so the value
        ' first appears on a later call.
        If Not (Session("LastInvNum") Is Nothing) Then
            itxtLastPrintInvoice.Text = Session("LastInvNum").ToString
        Else
            Session("LastInvNum") = "{1000}"
        End If

        ' Day-count limits for time entries, backward and forward, each default to "365". They are
        ' shown as raw text and are not parsed here.
        itxtDateEntOlder.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        itxtDateEntGreater.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

        ' Same pair of limits for expense log entries, with the same defaults.
        itxtDateEntOlderexp.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        itxtDateEntGreaterexp.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")

        ' The setting is always read fresh, cached in the session and shown in the checkbox.
        Session("UseProjectCtrl") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "USE_PROJECT_CONTROL", "0", False, ""))
        ichkUseProjectCtrl.Checked = CBool(Session("UseProjectCtrl"))
        ' Same cache-first pattern as AutoCompleted: the store is consulted only while the session
        ' key is empty.
        If Not Session("AllowNegTE") Is Nothing Then
            If Session("AllowNegTE") = True Then
                ichkAllowNegTE.Checked = True
            Else
                ichkAllowNegTE.Checked = False
            End If
        Else
            Session("AllowNegTE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
            ichkAllowNegTE.Checked = CBool(Session("AllowNegTE"))
        End If

        If Not Session("DoNotShowTotalsSys") Is Nothing Then
            If Session("DoNotShowTotalsSys") = True Then
                ichkDoNotShowTotals.Checked = True
            Else
                ichkDoNotShowTotals.Checked = False
            End If
        Else
            ' The SHOW_TOTALS_SYS value goes straight into the DoNotShowTotals box with no
            ' inversion. Its default "1" converts to True, so a missing setting leaves the box
            ' checked.
            Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_TOTALS_SYS", "1", False, ""))
            ichkDoNotShowTotals.Checked = CBool(Session("DoNotShowTotalsSys"))
        End If

        ' Both hour flags below default to "1", so they start checked when the setting is unset,
        ' and afterwards they come from the session.
        If Not Session("ShowAHrs") Is Nothing Then
            If Session("ShowAHrs") = True Then
                ichkShowAHrs.Checked = True
            Else
                ichkShowAHrs.Checked = False
            End If
        Else
            Session("ShowAHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_A_HRS", "1", False, ""))
            ichkShowAHrs.Checked = CBool(Session("ShowAHrs"))
        End If

        If Not Session("ShowBHrs") Is Nothing Then
            If Session("ShowBHrs") = True Then
                ichkShowBHrs.Checked = True
            Else
                ichkShowBHrs.Checked = False
            End If
        Else
            Session("ShowBHrs") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_B_HRS", "1", False, ""))
            ichkShowBHrs.Checked = CBool(Session("ShowBHrs"))
        End If


        ' When the flag is already cached, the last project ID is reloaded from
        ' MODULE_LAST_PROJECTID into the session and the text box whether the flag is on or off.
        ' When the flag is not cached, it comes from AUTO_PROJECTID and the ID is loaded only if
        ' that flag is True. Example: a first call with AUTO_PROJECTID "0" caches False and leaves
        ' txtAutoIncrProjCode untouched, while the next call takes the cached-False branch and
        ' fills it.
        If Not (Session("AUTO_INCR_PROJ_CODE") Is Nothing) Then
            If Session("AUTO_INCR_PROJ_CODE") = True Then
                chkAutoIncrProjCode.Checked = True
                Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
                If Not (Session("LastProjectID") Is Nothing) Then
                    txtAutoIncrProjCode.Text = Session("LastProjectID").ToString
                Else
                    txtAutoIncrProjCode.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
                End If
            Else
                chkAutoIncrProjCode.Checked = False
                Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
                txtAutoIncrProjCode.Text = Session("LastProjectID").ToString
            End If
        Else
            Session("AUTO_INCR_PROJ_CODE") = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "AUTO_PROJECTID", "0", False, ""))
            chkAutoIncrProjCode.Checked = Session("AUTO_INCR_PROJ_CODE")
            If Session("AUTO_INCR_PROJ_CODE") = True Then
                Session("LastProjectID") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MODULE_LAST_PROJECTID", "", False, "")
                txtAutoIncrProjCode.Text = Session("LastProjectID").ToString
            End If
        End If
        ' Standard weekly and daily hours have empty defaults, so the boxes show empty when
        ' nothing is stored.
        txtEmpStndHrsWeek.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDWEEKHRS", "", False, "")
        txtEmpStndHrsDay.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEMP_STDDAYHRS", "", False, "")

        ' Each stored activity code, or its GEN: default, is assigned as SelectedValue, so it has
        ' to match the value of an item already in the list.
        ddVacationTime.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        ddSickTime.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")

        ddHolidayTime.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        ddCompTime.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' The same four activity keys are read again and kept under gs_Default session keys.
        ' HttpContext.Current.Session is the session this page uses, so these values come from the
        ' store, not from the drop-down selections.
        System.Web.HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        System.Web.HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        System.Web.HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        System.Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

        ' Decimal places default to "2", which likewise has to match a list item value.
        ddDecNo.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES", "2", False, "")
        ' The default week start is the first entry of the current culture's DayNames array,
        ' upper-cased. DayNames starts at Sunday, so under an English culture the default is
        ' "SUNDAY".
        ddDaysofWeek.SelectedValue = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0).ToUpper, False, "")

        ' Three tax rates default to "0" and are shown as stored text.
        txtRate1.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX1AMT", "0", False, "")
        txtRate2.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX2AMT", "0", False, "")
        txtRate3.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX3AMT", "0", False, "")

        Dim tmpDate As String

        ' The fiscal year start defaults to a date ten years before now, formatted by MakeUSDATE.
        ' Its parts are then read as month, day and year, in that order.
        tmpDate = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYBEGIN", MakeUSDATE(Now.AddYears(-10), False), False, "")
        Try
            If tmpDate <> "" Then
                ' The split on "/" takes parts 0, 1 and 2 as month, day and year, so "07/01/2015"
                ' gives "07", "01" and "2015". Setting Text on a list control selects the item
                ' with that value. A part with no matching item, or fewer than three parts,
                ' throws, and the Catch ends the block with the earlier parts already set.
                Dim mySplit() As String = tmpDate.Split("/")
                ddFDOYMonth.Text = mySplit(0)
                ddFDOYDay.Text = mySplit(1)
                ddFDOYYear.Text = mySplit(2)
            Else
                ' With an empty setting, the caption of the currently selected item is renamed; no
                ' different item is chosen.
                ddFDOYMonth.SelectedItem.Text = "MM"
                ddFDOYDay.SelectedItem.Text = "DD"
                ddFDOYYear.SelectedItem.Text = "YYYY"
            End If
        Catch ex As Exception   'IF SETTING = NULL, LEAVE DDLIST EMPTY
        End Try

        ' The fiscal year end defaults to one year after now and is split and applied the same way
        ' as the start date.
        tmpDate = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DATE_FYEND", MakeUSDATE(Now.AddYears(1), False), False, "")
        Try
            If tmpDate <> "" Then
                Dim mySplit() As String = tmpDate.Split("/")
                ddLDOYMonth.Text = mySplit(0)
                ddLDOYDay.Text = mySplit(1)
                ddLDOYYear.Text = mySplit(2)
            Else
                ddLDOYMonth.SelectedItem.Text = "MM"
                ddLDOYDay.SelectedItem.Text = "DD"
                ddLDOYYear.SelectedItem.Text = "YYYY"

            End If
        Catch ex As Exception   'IF SETTING = NULL, LEAVE DDLIST EMPTY
        End Try

        ' The billing minimum and aging period default to "0". The billing and invoice flags that
        ' follow are read fresh with CBool.
        txtMinBillAmt.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_MINAMT", "0", False, "")
        txtAgingPeriod.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMREPORTS_AGING", "0", False, "")
        chkContAmtIncTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "0", False, ""))
        chkMrkProCompWenBilled.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTO_COMPLETED", "0", False, ""))
        chkRevWrtUpWrtDwnWenInvRev.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, ""))
        chkVoidInvPayOnDel.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, ""))
        chkShowProjMemoOnInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_USEMEMO2", "0", False, ""))
        chkShowBillingThruOnInv.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_BILLINGTHROUGH", "0", False, ""))
        chkAutoApplyRet.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, ""))
        chkDisplayErrorMsg.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DORVEDOR2009_DISPLAY_ERROR_MESSAGE", "0", False, ""))
        ' Defaults to "-1", which CBool reads as True, so the box starts checked when the key is
        ' missing. The timecard evaluation, start/stop and invoice memo flags below work the same
        ' way.
        saveUpdateMsgAlerts.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "DORVEDOR2009_TURN_OFF_SAVEUPDATE_MESSAGE", "-1", False, ""))

        chkHNBTEI.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "0", False, ""))
        chkHNBEEI.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "0", False, ""))

        chkAllowReceiveUnapprovedPO.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, ""))
        chkApplyDiscountToPreTaxAmount.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, ""))

        ' The increment defaults to "0.25" and goes through gf_ConvertDecimalInToTime only when it
        ' is not empty. An empty stored value leaves txtMinTIncVal as it was.
        Dim myTInc As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        If myTInc <> "" Then txtMinTIncVal.Text = gf_ConvertDecimalInToTime(myTInc)
        ' Tax-column flags for time entries and expense logs, then the auto-post and
        ' skip-evaluation flags, all default to "0", so they are unchecked when unset.
        chkTETax1.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX1HIDE", "0", False, ""))
        chkTETax2.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX2HIDE", "0", False, ""))
        chkTETax3.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_TAX3HIDE", "0", False, ""))
        chkELTax1.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX1HIDE", "0", False, ""))
        chkELTax2.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX2HIDE", "0", False, ""))
        chkELTax3.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_TAX3HIDE", "0", False, ""))
        chkTEAuto.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_AUTOPOST", "0", False, ""))
        chkAppExpLog.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMEXPLOG_AUTOPOST", "0", False, ""))
        chkTnEentryEval.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SKIP_EVAL", "0", False, ""))

        ' Each invoice type has its own key, but several share the same default report path, so
        ' without stored values those boxes show identical paths.
        txtDIFixed.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtDIHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
        txtDIHnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
        txtDIMarketing.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
        txtDIOverhead.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
        txtDIPercent.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtRecurring.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtDITnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
        txtDIManual.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc", False, "")
        txtDIJoin.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc", False, "")
        txtCostPlus.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")

        ' All statement keys default to the same statement report except the retainer key, which
        ' has its own path.
        txtDSFixed.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDST", "Billing\Statement(by project).rpt", False, "")
        txtDSHourly.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYST", "Billing\Statement(by project).rpt", False, "")
        txtDSHnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEST", "Billing\Statement(by project).rpt", False, "")
        txtDSMarketing.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGST", "Billing\Statement(by project).rpt", False, "")
        txtDSOverhead.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADST", "Billing\Statement(by project).rpt", False, "")
        txtDSPercent.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEST", "Billing\Statement(by project).rpt", False, "")
        txtDSRecurring.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RECURRINGST", "Billing\Statement(by project).rpt", False, "")
        txtDSRnte.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEST", "Billing\Statement(by project).rpt", False, "")
        txtDSManual.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALST", "Billing\Statement(by project).rpt", False, "")
        txtDSRetainer.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RETAINERINVOICE", "Payment\Retainer Invoice.rpt", False, "")

        ' Arrays declared with upper bound 2 hold three entries each. The order matters: the
        ' Select Case blocks below map stored codes "1", "2" and "3" onto indices 0, 1 and 2 of
        ' these lists.
        Dim DelMeth(2) As String
        Dim SMTPAuth(2) As String

        DelMeth(0) = "Network"
        DelMeth(1) = "Specified Pickup Directory"
        DelMeth(2) = "Pickup from IIS"
        SMTPAuth(0) = "Anonymous"
        SMTPAuth(1) = "Basic"
        SMTPAuth(2) = "NTLM"

        ddAuthenticate.DataSource = SMTPAuth
        ddDeliveryMethod.DataSource = DelMeth
        ' Binding comes before the stored codes are applied, because SelectedIndex refers to the
        ' items created by this binding.
        ddAuthenticate.DataBind()
        ddDeliveryMethod.DataBind()

        txtOutGoingMailServer.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingMailServer", "", False, "")
        txtLoginID.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpLoginID", "", False, "")
        txtPassword.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPassword", "", False, "")
        txtOutGoingEmailAdd.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
        chkUseSMTPServerAuth.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseAuthentication", "0", False, ""))

        Dim myAuthType As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpAuthType", "", False, "")
        ' Example: a stored "2" selects index 1, "Basic". Any other value, including an empty one,
        ' matches no case and leaves the first entry selected after binding.
        Select Case myAuthType   '1-Anonymous, 2-Basic, 3-NTLM
            Case "1"
                ddAuthenticate.SelectedIndex = 0
            Case "2"
                ddAuthenticate.SelectedIndex = 1
            Case "3"
                ddAuthenticate.SelectedIndex = 2
        End Select

        ' Delivery method codes map the same way as the authentication codes, so "3" selects
        ' "Pickup from IIS".
        Dim myDelMethod = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpDeliveryMethod", "", False, "")
        Select Case myDelMethod  '1-Network, 2-Specified Pickup Directory, 3-Pickup Directory Form IIS
            Case "1"
                ddDeliveryMethod.SelectedIndex = 0
            Case "2"
                ddDeliveryMethod.SelectedIndex = 1
            Case "3"
                ddDeliveryMethod.SelectedIndex = 2
        End Select

        txtUserName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserName", "", False, "")
        txtUserPassword.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUserPassword", "", False, "")
        txtPortNo.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPortNo", "", False, "")
        txtDirName.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpPickupDirname", "", False, "")
        chkUseSSL.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "smtpUseSSL", "0", False, ""))

        ' FRMTIMECARD_SSTIMEINCR defaults to "15" and VB_LASTVBNUM to "{1000}", and both are shown
        ' as raw text.
        txtSSTimeIncr.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_SSTIMEINCR", "15", False, "")
        txtLstVB.Text = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "{1000}", False, "")

        ' Service-tax and expense-tax exclusion flags default to "0", so they are unchecked when
        ' unset.
        chkMSTExcludeServTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", "0", False, ""))
        chkMETExcludeExpTax.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", "0", False, ""))

        ' Of these three timecard flags, evaluation and start/stop default to "-1" (checked) and
        ' FRMTIMECARD_B_HOURS_ONLY defaults to "0".
        chkEvalTEBillableHrs.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, ""))
        chkBHrsOnly.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_B_HOURS_ONLY", "0", False, ""))
        chkStartStopBHrs.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, ""))

        ' Memo on invoices defaults to checked and memo on journal to unchecked. The extra
        ' parentheses do not change the value passed to CBool.
        chkShowMemoOnInvoice.Checked = CBool((gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")))
        chkShowMemoOnJournal.Checked = CBool((gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")))
    End Sub

#End Region

End Class
