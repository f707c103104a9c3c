' Saves the global settings page. One routine checks the format of the numbered fields typed on
' the form, then writes each control's value to the settings store through
' ControlHoursChecker.gf_WriteSettings, using the connection held in Session("cnGlobal"). Many
' values are also copied into session keys so the rest of the current session sees them without
' rereading the store, and four activity defaults are read back through gf_GetSettings right after
' they are written. The culture choice goes to web.config instead of the store. Checks and writes
' are interleaved, so where a check fails decides how much has already been saved, and a full run
' ends with an event-log entry.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Drawing.Printing
Imports RenneLin


Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each check failure registers an alert and leaves with Exit Sub, and writes are not rolled
    ''' back. An invoice-number failure happens before anything is written. A project-code failure
    ''' happens after the invoice number has already been saved. A vendor-bill failure happens after
    ''' most settings are written, so it skips only the last tax, time-card, memo and discount flags
    ''' and the event-log entry.
    ''' </summary>
    Private Sub fp_SaveSettings()
        Dim l_string As String = itxtLastPrintInvoice.Text.Trim
        ' The invoice text must hold a number between braces, for example "INV-{0042}". Any text
        ' around the braces is allowed and is kept as part of the stored value.
        If l_string.IndexOf("{") < 0 Then
            ' Every plain alert in this routine uses the same type and key, "Alert Message".
            ' ASP.NET ignores a second RegisterClientScriptBlock with a key that is already
            ' registered, so one response shows at most one of these alerts.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
            Exit Sub
        ElseIf l_string.IndexOf("}", l_string.IndexOf("{") + 1) < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
            Exit Sub
        End If
        ' Takes the text between the first "{" and the next "}". For "INV-{0042}", "{" is at index
        ' 4 and "}" at index 9, so the substring starts at 5 with length 9 - 4 - 1 = 4, giving
        ' "0042".
        l_string = l_string.Substring(l_string.IndexOf("{") + 1, l_string.IndexOf("}", l_string.IndexOf("{") + 1) - l_string.IndexOf("{") - 1)
        Try
            ' The parsed value is only a format check. Empty braces, letters, or a number beyond
            ' the Integer range throw and end the save with an alert.
            Dim l_int_number As Integer = Integer.Parse(l_string)
        Catch e As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Invalid Number within curly brackets.'); </script>")
            Exit Sub
        End Try

        ' Integer.Parse accepts a leading sign, so "{-5}" passes the parse and is rejected here
        ' instead. "{0}" is accepted.
        If CInt(l_string) < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enter a valid Invoice Number.'); </script>")
            Exit Sub
        End If

        ' Session("LastInvNum") must already be set, because ToString is called on it directly.
        ' The whole trimmed text, braces included, is compared and stored, not just the extracted
        ' number. gp_UpdateInvoiceNum runs only when that text actually changed.
        If Session("LastInvNum").ToString.Trim <> itxtLastPrintInvoice.Text.Trim Then
            Session("LastInvNum") = itxtLastPrintInvoice.Text.Trim
            ControlHoursChecker.gp_UpdateInvoiceNum(Session, "INV", Session("LastInvNum"))
        End If

        ' The project code is checked only for a "{...}" pair, with no numeric parse. An empty
        ' code or an unchecked box skips the check.
        If chkAutoIncrProjCode.Checked = True AndAlso txtAutoIncrProjCode.Text <> "" Then
            l_string = txtAutoIncrProjCode.Text
            If l_string.IndexOf("{") < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
                Exit Sub
            ElseIf l_string.IndexOf("}", l_string.IndexOf("{") + 1) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the numerical part in curly brackets.'); </script>")
                Exit Sub
            End If

        End If
        ' Both branches write LAST_PROJECTID with the same text. Only the checked branch sets
        ' AUTO_PROJECTID to "1" instead of the "-1" used by most flags, and only that branch
        ' updates session and calls gp_UpdateInvoiceNum with "PROJ".
        If chkAutoIncrProjCode.Checked = True Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "AUTO_PROJECTID", "1", False, "")
            Session("AUTO_INCR_PROJ_CODE") = True
            Session("LastProjectID") = txtAutoIncrProjCode.Text
            ControlHoursChecker.gp_UpdateInvoiceNum(Session, "PROJ", Session("LastProjectID"))
            l_string = txtAutoIncrProjCode.Text

            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "LAST_PROJECTID", l_string, False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "AUTO_PROJECTID", "0", False, "")
            Session("AUTO_INCR_PROJ_CODE") = False

            l_string = txtAutoIncrProjCode.Text
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "LAST_PROJECTID", l_string, False, "")
        End If

        ' An empty box falls back to the current session value, so the stored maximum stays the
        ' same unless the user types something.
        If itxtMaxRecords.Text = "" Then
            itxtMaxRecords.Text = Session("MaximumRecords")
        End If

        ' Val reads only the leading numeric part: "2500rows" gives 2500, and "abc" or "" gives 0.
        Dim l_max_value As Double = Val(itxtMaxRecords.Text)
        ' A value outside the Integer range is treated as zero.
        If l_max_value > Integer.MaxValue OrElse l_max_value < Integer.MinValue Then l_max_value = 0
        ' Assigning the Double to an Integer rounds to the nearest value, with halves going to the
        ' even number, so 12.5 becomes 12 and 13.5 becomes 14.
        Dim l_max_records As Integer = l_max_value
        ' Zero, whether typed or produced by non-numeric or out-of-range input, becomes the
        ' default of 1000. Negative values are kept as typed.
        If l_max_records = 0 Then l_max_records = 1000
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MAX_RECORDS", l_max_records, False, "")
        Session("MaximumRecords") = l_max_records

        ' Flags use "-1" for checked and "0" for unchecked, which match Visual Basic's True and
        ' False as numbers. The session copy is kept as a real Boolean.
        If ichkAllowNegTE.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "-1", False, "")
            Session("AllowNegTE") = True
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, "")
            Session("AllowNegTE") = False
        End If

        If ichkDoNotShowTotals.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "-1", False, "")
            Session("DoNotShowTotalsSys") = True
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "0", False, "")
            Session("DoNotShowTotalsSys") = False
        End If

        If ichkShowAHrs.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "SHOW_A_HRS", "-1", False, "")
            Session("ShowAHrs") = True
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "SHOW_A_HRS", "0", False, "")
            Session("ShowAHrs") = False
        End If

        If ichkShowBHrs.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "SHOW_B_HRS", "-1", False, "")
            Session("ShowBHrs") = True
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "SHOW_B_HRS", "0", False, "")
            Session("ShowBHrs") = False
        End If

        ' When the checkbox is disabled, neither the stored flag nor Session("UseProjectCtrl") is
        ' touched, so the previous value stays in force.
        If ichkUseProjectCtrl.Enabled Then
            If ichkUseProjectCtrl.Checked Then
                ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", "-1", False, "")
                Session("UseProjectCtrl") = True
            Else
                ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", "0", False, "")
                Session("UseProjectCtrl") = False
            End If
        End If
        Dim dateValue As String = String.Empty
        dateValue = itxtDateEntOlder.Text
        dateValue = itxtDateEntOlder.Text
        ' Each date-limit box is written only when it is not empty. Clearing a box keeps the old
        ' stored and session values. The text is stored as typed, without date parsing.
        If dateValue <> "" Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", dateValue, False, "")
            Session("DATE_ENT_OLDER") = dateValue
        End If
        ' This flag is only written to the store and has no session copy. Other code reads it from
        ' the store.
        If chkAllowZeroHrTE.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")
        End If
        dateValue = itxtDateEntGreater.Text
        If dateValue <> "" Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", dateValue, False, "")
            Session("DATE_ENT_GREATER") = dateValue
        End If

        dateValue = Me.itxtDateEntOlderexp.Text
        If dateValue <> "" Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMIT", dateValue, False, "")
            Session("DATE_ENT_OLDER_EXP") = dateValue
        End If

        dateValue = Me.itxtDateEntGreaterexp.Text
        If dateValue <> "" Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_ELDATELIMITFORWARD", dateValue, False, "")
            Session("DATE_ENT_GREATER_EXP") = dateValue
        End If

        ' Standard hours and tax rates are stored as the raw text, with no numeric check. The tax
        ' rates are not trimmed.
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEMP_STDWEEKHRS", txtEmpStndHrsWeek.Text.Trim, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEMP_STDDAYHRS", txtEmpStndHrsDay.Text.Trim, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "ACTIVITY_VAC", ddVacationTime.SelectedValue, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "ACTIVITY_SICK", ddSickTime.SelectedValue, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "ACTIVITY_HOL", ddHolidayTime.SelectedValue, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "ACTIVITY_COMP", ddCompTime.SelectedValue, False, "")
        ' The session copies of the activity defaults are reread through gf_GetSettings right
        ' after the four writes above, so they reflect what the store holds now.
        ' HttpContext.Current.Session is the same session that the page's Session property
        ' returns.
        System.Web.HttpContext.Current.Session("gs_DefaultGENVAC") = ControlHoursChecker.gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        System.Web.HttpContext.Current.Session("gs_DefaultGENSICK") = ControlHoursChecker.gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        System.Web.HttpContext.Current.Session("gs_DefaultGENHOL") = ControlHoursChecker.gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        System.Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = ControlHoursChecker.gf_GetSettings(System.Web.HttpContext.Current.Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MISC_DECIMAL_PLACES", ddDecNo.SelectedValue, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", ddDaysofWeek.SelectedValue, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "TAXES_TAX1AMT", txtRate1.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "TAXES_TAX2AMT", txtRate2.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "TAXES_TAX3AMT", txtRate3.Text, False, "")

        Dim l_str_date As String = String.Empty
        ' The fiscal year start and end are built from the day, month and year dropdowns, then
        ' passed through MakeUSDATE before storage. Both ends are written on every save.
        l_str_date = ControlHoursChecker.MakeUSDATE(ControlHoursChecker.gf_ConvertDateToString(ddFDOYDay.Text, ddFDOYMonth.Text, ddFDOYYear.Text), False)
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "DATE_FYBEGIN", l_str_date, False, "")
        l_str_date = ControlHoursChecker.MakeUSDATE(ControlHoursChecker.gf_ConvertDateToString(ddLDOYDay.Text, ddLDOYMonth.Text, ddLDOYYear.Text), False)
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "DATE_FYEND", l_str_date, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_MINAMT", txtMinBillAmt.Text.Trim, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMREPORTS_AGING", txtAgingPeriod.Text.Trim, False, "")
        ' These billing and invoice flags are written to the store only. Pages that use them read
        ' them again from the store.
        If chkContAmtIncTax.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_CONTRACT_AMOUNT_TAX", "0", False, "")
        End If
        If chkMrkProCompWenBilled.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_AUTO_COMPLETED", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_AUTO_COMPLETED", "0", False, "")
        End If
        If chkRevWrtUpWrtDwnWenInvRev.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMINVREV_REVERSE_WUD", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMINVREV_REVERSE_WUD", "0", False, "")
        End If
        If chkVoidInvPayOnDel.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMINVREV_VOIDINVOICES", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMINVREV_VOIDINVOICES", "0", False, "")
        End If
        If chkShowProjMemoOnInv.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_USEMEMO2", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_USEMEMO2", "0", False, "")
        End If
        If chkShowBillingThruOnInv.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_BILLINGTHROUGH", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_BILLINGTHROUGH", "0", False, "")
        End If
        If chkAutoApplyRet.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_AUTOAPPLYRETAINER", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMBILLREV_AUTOAPPLYRETAINER", "0", False, "")
        End If
        If chkDisplayErrorMsg.Checked Then
            ' These two flags are mirrored into session as the strings "-1" and "0", not as
            ' Booleans like the earlier flags. Code that reads them must compare strings.
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "DORVEDOR2009_DISPLAY_ERROR_MESSAGE", "-1", False, "")
            Session("DisplayExceptions") = "-1"
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "DORVEDOR2009_DISPLAY_ERROR_MESSAGE", "0", False, "")
            Session("DisplayExceptions") = "0"
        End If
        If saveUpdateMsgAlerts.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "DORVEDOR2009_TURN_OFF_SAVEUPDATE_MESSAGE", "-1", False, "")
            Session("TurnOffSaveUpdateMsgAlerts") = "-1"
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "DORVEDOR2009_TURN_OFF_SAVEUPDATE_MESSAGE", "0", False, "")
            Session("TurnOffSaveUpdateMsgAlerts") = "0"
        End If
        ' The no-charge hiding flags store "1" for checked, not "-1".
        If chkHNBTEI.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MISC_HIDE_NO_CHARGE_TIMEENTRIES", "0", False, "")
        End If
        If chkHNBEEI.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MISC_HIDE_NO_CHARGE_EXPENTRIES", "0", False, "")
        End If
        If chkAllowReceiveUnapprovedPO.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        End If
        ' An h:mm value is converted to decimal hours before it is stored, while any other text is
        ' stored unchanged. When the conversion gives zero, as it can for "0:00", the increment
        ' becomes 0.25 hours. That value is built with the app's decimal separator, and the box
        ' shows "0:15" again.
        If txtMinTIncVal.Text.Contains(":") Then
            Dim l_double As String = ControlHoursChecker.gf_ConvertTimeInToDecimal(txtMinTIncVal.Text.Trim, 8)
            ' l_double is a String, so this comparison relies on Visual Basic converting the text
            ' to a number. Text that cannot convert would throw here.
            If l_double = 0 Then
                l_double = "0" & ControlHoursChecker.gs_DecimalSeperator & "25"
                txtMinTIncVal.Text = "0:15"
            End If
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", l_double, False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", txtMinTIncVal.Text, False, "")
        End If
        If chkTETax1.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TAX1HIDE", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TAX1HIDE", "0", False, "")
        End If
        If chkTETax2.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TAX2HIDE", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TAX2HIDE", "0", False, "")
        End If
        If chkTETax3.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TAX3HIDE", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_TAX3HIDE", "0", False, "")
        End If
        If chkELTax1.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_TAX1HIDE", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_TAX1HIDE", "0", False, "")
        End If

        If chkELTax2.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_TAX2HIDE", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_TAX2HIDE", "0", False, "")
        End If
        If chkELTax3.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_TAX3HIDE", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_TAX3HIDE", "0", False, "")
        End If

        If chkTEAuto.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_AUTOPOST", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_AUTOPOST", "0", False, "")
        End If
        If chkAppExpLog.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_AUTOPOST", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMEXPLOG_AUTOPOST", "0", False, "")
        End If

        If Me.chkTnEentryEval.Checked = True Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_SKIP_EVAL", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_SKIP_EVAL", "0", False, "")
        End If
        ' The culture is written to web.config only when it differs from the current culture and
        ' the section is not locked. Saving web.config makes ASP.NET restart the application,
        ' which drops in-process session state. Any error here shows an alert, and the remaining
        ' settings still get saved.
        If ddCulture.SelectedValue <> System.Globalization.CultureInfo.CurrentCulture.Name Then
            Try
                ' "~" opens the web.config at the application root.
                Dim lconfig As System.Configuration.Configuration = System.Web.Configuration.WebConfigurationManager.OpenWebConfiguration("~")
                Dim ls_SysCulture As Web.Configuration.GlobalizationSection = lconfig.GetSection("system.web/globalization")
                If Not ls_SysCulture Is Nothing Then
                    ' A locked globalization section is skipped without an alert, so the culture
                    ' choice is then silently not applied.
                    If Not ls_SysCulture.SectionInformation.IsLocked Then
                        ls_SysCulture.Culture = ddCulture.SelectedValue
                        lconfig.Save()
                    End If
                End If
            Catch ex As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Culture Alert Message", "<script language=Javascript> alert('The culture setting could not be saved.'); </script>")
            End Try
        End If
        ' Report file names for each invoice and statement type are stored exactly as typed, not
        ' trimmed, and empty values overwrite earlier ones.
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_FIXEDINV", txtDIFixed.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_HOURLYINV", txtDIHourly.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_HNTEINV", txtDIHnte.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_MARKETINGINV", txtDIMarketing.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_OVERHEADINV", txtDIOverhead.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_PERCENTAGEINV", txtDIPercent.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_RECURRINGINV", txtRecurring.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_RNTEINV", txtDITnte.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_MANUALINV", txtDIManual.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_JOINTINV", txtDIJoin.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_COSTPLUSINV", txtCostPlus.Text, False, "")

        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_FIXEDST", txtDSFixed.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_HOURLYST", txtDSHourly.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_HNTEST", txtDSHnte.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_MARKETINGST", txtDSMarketing.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_OVERHEADST", txtDSOverhead.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_PERCENTAGEST", txtDSPercent.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_RECURRINGST", txtDSRecurring.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_RNTEST", txtDSRnte.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_MANUALST", txtDSManual.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "REPORTS_RETAINERINVOICE", txtDSRetainer.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpOutGoingMailServer", txtOutGoingMailServer.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpLoginID", txtLoginID.Text, False, "")
        ' A single space shows the alert but does not stop the save. The password line below then
        ' writes nothing, because the trimmed text is empty.
        If txtPassword.Text = " " Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Password Canot be Blank.'); </script>")
        End If

        ' A blank or whitespace-only box keeps the stored password. This means the field can be
        ' left empty on later saves. The untrimmed text is passed to DoEncrypt, while the user
        ' password below is trimmed first.
        If txtPassword.Text.Trim <> "" Then ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpPassword", ControlHoursChecker.DoEncrypt(txtPassword.Text), False, "")

        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpOutGoingEmailAdd", txtOutGoingEmailAdd.Text, False, "")
        If chkUseSMTPServerAuth.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpUseAuthentication", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpUseAuthentication", "0", False, "")
        End If

        ' Both dropdowns are stored as position plus one, so the first item becomes "1".
        ' Reordering the items changes what existing stored numbers mean.
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpAuthType", CStr(ddAuthenticate.SelectedIndex + 1), False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpDeliveryMethod", CStr(ddDeliveryMethod.SelectedIndex + 1), False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpUserName", txtUserName.Text, False, "")
        If txtUserPassword.Text = " " Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Password Canot be Blank.'); </script>")
        End If
        ' Same blank-keeps-old rule as the login password, but the text is trimmed before
        ' DoEncrypt.
        If txtUserPassword.Text.Trim <> "" Then ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpUserPassword", ControlHoursChecker.DoEncrypt(txtUserPassword.Text.Trim), False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpPortNo", txtPortNo.Text, False, "")
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpPickupDirname", txtDirName.Text, False, "")
        If chkUseSSL.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpUseSSL", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "smtpUseSSL", "0", False, "")
        End If

        ' Val returns 0 for empty or non-numeric text, so such input becomes 1 in both the box and
        ' the store. Negative numbers pass through unchanged.
        If Val(txtSSTimeIncr.Text) = 0 Then txtSSTimeIncr.Text = 1
        ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_SSTIMEINCR", txtSSTimeIncr.Text, False, "")

        ' Vendor bill numbers follow the same "{number}" rules as the invoice number. The Catch
        ' below swallows any exception, including one from the write, without an alert, and the
        ' save then continues.
        Try
            l_string = txtLstVB.Text.Trim
            If l_string.IndexOf("{") < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the Vendor Bill Number in curly brackets.'); </script>")
                ' Exit Sub inside the Try still leaves the routine. The flags below and the
                ' event-log entry are skipped, while everything written above stays saved.
                Exit Sub
            ElseIf l_string.IndexOf("}", l_string.IndexOf("{") + 1) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enclose the Vendor Bill Number in curly brackets.'); </script>")
                Exit Sub
            End If
            l_string = l_string.Substring(l_string.IndexOf("{") + 1, l_string.IndexOf("}", l_string.IndexOf("{") + 1) - l_string.IndexOf("{") - 1)
            Try
                Dim l_int_number As Integer = Integer.Parse(l_string)
            Catch e As Exception
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Invalid Vendor Bill Number within curly brackets.'); </script>")
                Exit Sub
            End Try

            If CInt(l_string) < 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('Please enter a valid Vendor Bill Number.'); </script>")
                Exit Sub
            End If
            ' As with the invoice number, the full text including the braces is stored, not only
            ' the extracted digits.
            l_string = txtLstVB.Text.Trim
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "VB_LASTVBNUM", l_string, False, "")
        Catch ex As Exception
            'do nothing
        End Try
        ' These flags are written only when the vendor bill number passed its checks, or when its
        ' block threw an exception.
        If chkMSTExcludeServTax.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MSTEXCLUDESERVICETAX", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "MSTEXCLUDESERVICETAX", "0", False, "")
        End If
        If chkMETExcludeExpTax.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "METEXCLUDEEXPENSESTAX", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "METEXCLUDEEXPENSESTAX", "0", False, "")
        End If
        If chkEvalTEBillableHrs.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "")
        End If
        If chkBHrsOnly.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_B_HOURS_ONLY", "0", False, "")
        End If
        If chkStartStopBHrs.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARD_START_STOP_B_HOURS_ONLY", "0", False, "")
        End If
        If chkShowMemoOnInvoice.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "0", False, "")
        End If
        If chkShowMemoOnJournal.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "")
        End If
        If chkApplyDiscountToPreTaxAmount.Checked Then
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "-1", False, "")
        Else
            ControlHoursChecker.gf_WriteSettings(Session("cnGlobal"), "GENERAL_APPLYDISCOUNTTOPRETAXAMOUNT", "0", False, "")
        End If
        ' Runs only when no check ended the save early. Session("gs_UserID") must be set, because
        ' ToString is called on it directly.
        ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Global Settings")
    End Sub
End Class
