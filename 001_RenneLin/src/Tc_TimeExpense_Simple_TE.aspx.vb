' Drives a simple weekly time-entry page: it loads per-user and system settings into Session,
' wires browser-side JavaScript handlers onto the page and grid controls, and appends blank rows
' so the user can add entries. The Session values set by fp_GetOtherSettings, such as the weekend
' and permission flags, are read again in gridTESimple_RowCreated as each grid row is built. Each
' grid row carries seven hour cells, H0 to H6, and its data row has a matching set of TEID,
' TEPosted, TEBillStatus and TEBill columns for each index. The New button and New link handlers
' can save first, then add an empty row to dtNew and rebind the grid. Rebinding fires RowCreated
' for every row again.
#Region " Imports "

Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Imports ControlHoursChecker

#End Region

Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Context Values and Redirection/Information Loading"

#Region " Fn:  fp_GetOtherSettings "

    ''' <summary>
    ''' On Error Resume Next makes a failing lookup or conversion skip only that statement. An
    ''' example is CBool applied to a non-boolean string. The Session key or control then keeps
    ''' whatever value it already had.
    ''' </summary>
    Public Sub fp_GetOtherSettings()
        On Error Resume Next

        Dim s_UserID As String = UCase(Session("gs_UserID"))

        Dim s_Settings As String
        Dim as_Settings() As String = Nothing
        s_Settings = String.Empty

        ' The calls that pass True also pass the upper-cased user ID. The calls that pass False
        ' pass no user ID.
        Session("TCWV_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_EMP_SORTFLD", "EmployeeID", True, s_UserID)
        s_Settings = gf_GetSettings(Session("cnGlobal"), "TCWV_GRD_SORTFLD", "ASC", True, s_UserID)
        Session("TCWV_GridSortOrder") = s_Settings

        Session("TCWV_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_PROJ_SORTFLD", "ProjectID", True, s_UserID)
        Session("TCWV_ActivityListSortField") = gf_GetSettings(Session("cnGlobal"), "TCWV_ACTIVITY_SORTFLD", "ActivityID", True, s_UserID)
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "TCWV_SHOW_VENDORS", "True", True, s_UserID))
        Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, s_UserID))
        Session("ShowAHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "True", False))
        Session("ShowBHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False))
        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False))
        Session("DoNotShowTotalsUser") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_USER", "0", True, Session("gs_UserID").ToUpper))

        ' The current Session("MaximumRecords") is passed as the default value for this lookup.
        Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False)
        ' DayNames(0) is the current culture's name for Sunday, so that name is the default.
        ' gf_ConvertWeekDayToNumber then turns the stored or default day name into a number.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False))
        ' The default "0.25" is written in US notation, and gf_ConvertUSNumToGlobalDecimal
        ' converts it. The stored value goes through the same conversion.
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False))
        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False)
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False)
        Session("ShowWeekEnds") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_WEEKENDS", "0", True, Session("gs_UserID").ToUpper))
        Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, s_UserID))
        Session("AllowNegTE") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False))

        'Display settings
        s_Settings = gf_GetSettings(Session("cnGlobal"), "TCST_DisplaySettings", "0", True, s_UserID)
        ' Split on the whole delimiter " .| " rather than on single characters. For example, "2 .|
        ' a .| b .| c .| d .| True" gives six items at indices 0 to 5. The default "0" gives one
        ' item, so UBound is 0 and no display setting is applied.
        as_Settings = Split(s_Settings, " .| ")

        ' The item at index 0 is the view-by index and index 5 is the filters flag. Index 6, the
        ' memo flag, needs at least seven items. Index 7, match-by-name, needs at least eight. The
        ' strings are converted implicitly to Integer or Boolean.
        If UBound(as_Settings) > 2 Then
            cmbViewBy.SelectedIndex = as_Settings(0)
            chkFilters.Checked = as_Settings(5)
            If UBound(as_Settings) > 5 Then
                chkShowMemo.Checked = as_Settings(6)
            End If
            If UBound(as_Settings) > 6 Then
                chkMatchByName.Checked = as_Settings(7)
            End If
        End If
        'End of Context Value Load
    End Sub


#End Region

#Region " Fp: fp_ControlAttributes "

    Private Sub fp_ControlAttributes()

        Calendar1.Style.Add("visibility", "hidden")
        ' Typing in txtEmpProj calls GetItemsTE with cmbViewBy to fill the lstMatch suggestion
        ' list, and leaving the box hides that list. Turning autocomplete off keeps the browser's
        ' own suggestions from covering lstMatch.
        txtEmpProj.Attributes.Add("onkeyup", "javascript:skipWarning = true;GetItemsTE(this,'cmbViewBy',event,'false')")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        'Custom Validation
        If System.Configuration.ConfigurationManager.AppSettings("UseCustomJSValidation") IsNot Nothing Then
            ' The save controls get the hours-limit check only when UseCustomJSValidation exists
            ' in AppSettings and converts to True. In every other case they get only DisableSave.
            If CBool(System.Configuration.ConfigurationManager.AppSettings("UseCustomJSValidation")) = True Then
                'Set default value used to check number of hours
                Dim iMaxHours As Integer = 100
                ' The limit defaults to 100 hours. A configured value is read with CInt, which
                ' throws if the value is not numeric; this method has no error handler to catch
                ' that.
                If Not System.Configuration.ConfigurationManager.AppSettings("UseCustomJSValidationHoursLimit") Is Nothing Then
                    'Set number of hours
                    iMaxHours = CInt(System.Configuration.ConfigurationManager.AppSettings("UseCustomJSValidationHoursLimit"))
                End If
                'Use custom JS validatio function to show warning message when hours reach set limit
                cmdSave.Attributes.Add("onclick", "javascript:return CalcColumnTotals('gridTESimple'," & iMaxHours & ");return DisableSave();")
                lnkSave.Attributes.Add("onclick", "javascript:return CalcColumnTotals('gridTESimple'," & iMaxHours & ");return DisableSave();")
            Else
                'Remove custom validation JS code
                cmdSave.Attributes.Remove("onclick")
                lnkSave.Attributes.Remove("onclick")
                'Add generic JS validation code
                cmdSave.Attributes.Add("onclick", "javascript:return DisableSave()")
                lnkSave.Attributes.Add("onclick", "javascript:return DisableSave()")
            End If
        Else
            'Add generic JS validation
            cmdSave.Attributes.Add("onclick", "javascript:return DisableSave()")
            lnkSave.Attributes.Add("onclick", "javascript:return DisableSave()")
        End If

        ' Using visibility hidden, rather than Visible = False, keeps the attach controls on the
        ' page for script to reveal. Returning false from onclick stops the postback.
        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        lnkAttachFiles.Style("visibility") = "hidden"
        cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(2);return false;")
        cmdAttachFiles.Style("visibility") = "hidden"

        txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnChange(this);txtMemoOnFocus(this)")
        txtMemo.Attributes.Add("onblur", "javascript:CleanString(this);txtMemoOnChange(this);txtMemoOnBlur(this);")
        chkBillable.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
        chkXtra.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")
        chkOT.Attributes.Add("onclick", "javascript:chkOnClickSTCMoreOptions();")

        ' A change to any of the three date dropdowns runs the same day/month/year validation on
        ' all three together.
        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")

        ' The href runs script directly, so today, next day and previous day change the dropdowns
        ' in the browser without a postback.
        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")


        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/simple_time_card.htm','false'); return false;")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/simple_time_card.htm','false'); return false;")

        ' Printing depends on the giTEAllowPrint session flag. When it is not True, both print
        ' controls are disabled instead of wired.
        If Session("giTEAllowPrint") = True Then
            lnkPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('SimpleTE','TC1');")
            cmdPrint.Attributes.Add("onclick", "javascript:return PrintTEReport('SimpleTE','TC1');")
        Else
            lnkPrint.Enabled = False
            cmdPrint.Enabled = False
        End If

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' RowCreated fires for every row, including header and footer. The txtProjectID check limits
    ''' the work to rows built from the entry template. DataItem is set only while the grid is
    ''' data-bound, so the locking, colouring and tooltip logic below runs only after a DataBind,
    ''' not when rows are rebuilt from view state.
    ''' </summary>
    Protected Sub gridTESimple_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridTESimple.RowCreated
        Dim b_ReadOnlyRecord As Boolean = False

        If e.Row.FindControl("txtProjectID") IsNot Nothing Then
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:skipWarning = true;GetItemsTE(this,'cmbViewBy',event)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
            CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onchange", "javascript: skipWarning = true;")
            ' The project text boxes are fixed at 225px only when weekends are hidden.
            If Not CBool(Session("ShowWeekends")) Then
                CType(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("style", "width:225px; overflow: hidden; text-align: left;")
                CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("style", "width:225px; overflow: hidden; text-align: left;")
            End If

            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event)")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")

            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onkeyup", "javascript:skipWarning = true;GetItemsTE(this,'cmbViewBy',event,'false')")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("autocomplete", "off")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            CType(e.Row.FindControl("txtActivityID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")

            ' The description stays read-only unless gi_TEAllowDescriptionEdit allows editing.
            ' Only editable descriptions get focus and blur handlers.
            If Session("gi_TEAllowDescriptionEdit") = False Then
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = True
            Else
                CType(e.Row.FindControl("txtTEDescription"), TextBox).ReadOnly = False
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
                CType(e.Row.FindControl("txtTEDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this);CleanString(this);")
            End If

            Dim i As Integer

            ' The loop handles one hour cell per day, H0 to H6, and reads the data-row columns
            ' with the same index suffix.
            For i = 0 To 6
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onfocus", "javascript:SimpleTEOnFocus(this)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onblur", "javascript:SimpleTEOnBlur(this)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridTESimple',this.id,event);SimpleTEHrsOnKeyUp(this,event)")
                CType(e.Row.FindControl("H" & i), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

                If Not e.Row.DataItem Is Nothing Then
                    Dim drv_Row As DataRowView
                    drv_Row = CType(e.Row.DataItem, DataRowView)

                    ' If either delete or update is not allowed, any day cell that already has
                    ' hours is locked. For example, H2 = "7.5" with giTEAllowUpdate False makes H2
                    ' read-only. Appending "" turns DBNull into an empty string, so empty cells
                    ' stay editable.
                    If (Session("giTEAllowDelete") = False Or Session("giTEAllowUpdate") = False) AndAlso (drv_Row.Row("H" & i) & "") <> "" Then
                        b_ReadOnlyRecord = True
                    End If

                    If Not IsDBNull(drv_Row.Row("TEPosted" & i)) Then
                        Dim temp_posted As String
                        temp_posted = drv_Row.Row("TEPosted" & i) & ""

                        ' A posted value of "-1" locks the cell only when gi_TEAllowPostedEdit is
                        ' False.
                        If Session("gi_TEAllowPostedEdit") = False And temp_posted = "-1" Then
                            b_ReadOnlyRecord = True
                        End If
                    End If

                    If Not IsDBNull(drv_Row.Row("TEBillStatus" & i)) Then
                        Dim temp_billed As String
                        temp_billed = drv_Row.Row("TEBillStatus" & i) & ""

                        ' A bill status of "B" or "P" locks the cell when billed editing is not
                        ' allowed. The billed text colour below is applied whether or not editing
                        ' is allowed.
                        If Session("gi_TEAllowBilledEdit") = False And (temp_billed = "B" Or temp_billed = "P") Then
                            b_ReadOnlyRecord = True
                        End If

                        If temp_billed = "B" Or temp_billed = "P" Then
                            CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_BilledGridRowTextColor
                        End If
                    End If

                    If Not IsDBNull(drv_Row.Row("TEBill" & i)) Then
                        ' A TEBill value of "0" shows the hours in the non-billable colour. This
                        ' is applied after the billed colour, so it wins when both conditions
                        ' hold.
                        If drv_Row.Row("TEBill" & i) = "0" Then
                            CType(e.Row.FindControl("H" & i), TextBox).ForeColor = gColor_NonBillableGridRowTextColor
                        End If
                    End If

                    ' The five result lists are checked in order, and each match overwrites the
                    ' border and tooltip. If a TEID is in both the inserted and the not-updated
                    ' lists, the red "not updated" marking is what remains.
                    If Not IsDBNull(drv_Row.Row("TEID" & i)) Then
                        If fs_InsertedGUIDArray.Contains(drv_Row.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Blue
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                        End If

                        If fs_deletedGUIDArray.Contains(drv_Row.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Red
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was deleted Successfully!"
                        End If

                        If fs_notdeletedGUIDArray.Contains(drv_Row.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Red
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not deleted!"
                        End If

                        If fs_updatedGUIDArray.Contains(drv_Row.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Blue
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was Saved Successfully!"
                        End If

                        If fs_notupdatedGUIDArray.Contains(drv_Row.Row("TEID" & i) & "") Then
                            CType(e.Row.FindControl("H" & i), TextBox).BorderColor = Drawing.Color.Red
                            CType(e.Row.FindControl("H" & i), TextBox).ToolTip = "This Entry was not updated!"
                        End If
                    End If

                End If

                If b_ReadOnlyRecord = True Then
                    CType(e.Row.FindControl("H" & i), TextBox).ReadOnly = True
                End If
                ' The flag is reset on each pass so that a lock on one day does not carry over to
                ' the next day's cell.
                b_ReadOnlyRecord = False
            Next
        End If

    End Sub

    ''' <summary>
    ''' A post argument of "Save" saves before the row is added. On IE, the
    ''' STC_IEDoublePostBackProblem flag alternates. A first "Save" post with the flag False only
    ''' refreshes and sets the flag. The next "Save" post saves and clears it.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request.Item(postEventArgumentID) = "Save" Then
                Call fp_Save()
            End If
        Else
            'IE Double Post Back IE-Specific Code
            If Request.Item(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
                Session("STC_IEDoublePostBackProblem") = False
                Call fp_Save()
            ElseIf Request.Item(postEventArgumentID) = "Save" Then
                Call fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            End If
        End If

        ' The blank row is added whether or not a save happened.
        Call fp_AddNewRow()

        ' When the grid has more than one row, the client ID of the last row's project box is
        ' stored in gs_STFocusID. With a single row, no focus ID is stored.
        If gridTESimple.Rows.Count > 1 Then
            Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
        End If
    End Sub

    ''' <summary>
    ''' Uses the same save, IE-alternation, add-row and focus logic as cmdNew_Click, for the link
    ''' version of the New control.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request.Item(postEventArgumentID) = "Save" Then
                Call fp_Save()
            End If
        Else
            'IE Double Post Back IE-Specific Code
            If Request.Item(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
                Session("STC_IEDoublePostBackProblem") = False
                Call fp_Save()
            ElseIf Request.Item(postEventArgumentID) = "Save" Then
                Call fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            End If
        End If

        Call fp_AddNewRow()

        If gridTESimple.Rows.Count > 1 Then
            Session("gs_STFocusID") = CType(gridTESimple.Rows(gridTESimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
        End If
    End Sub

    ''' <summary>
    ''' Every column of the new DataRow is DBNull. When RowCreated runs during this DataBind, the
    ''' hours, posted, billed and TEID checks all skip that row, so its hour cells stay editable.
    ''' </summary>
    Private Sub fp_AddNewRow()
        ' Call fp_AddNewRow to add a new line to the gridTESimple.

        Dim dr_New As DataRow

        dr_New = dtNew.NewRow
        dtNew.Rows.Add(dr_New)

        gridTESimple.DataSource = dtNew
        gridTESimple.DataBind()
    End Sub

End Class
