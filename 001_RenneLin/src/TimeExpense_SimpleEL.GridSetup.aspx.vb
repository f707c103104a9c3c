Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Drawing.Color

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

#Region " Funcion and Procedures "
    ''' <summary>
    ''' Loads per-user and system settings into Session and restores the saved display options onto
    ''' the page controls. Under On Error Resume Next a failing statement is skipped and the rest
    ''' still run, so a stored value that CBool cannot convert leaves that Session item as it was.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        'most settings are loaded from the Global file

        On Error Resume Next

        ' The user ID is upper-cased so every per-user lookup below uses one key whatever case the
        ' session holds. The grid sort setting is keyed by "EL" plus this ID; the other per-user
        ' settings use the ID alone.
        Dim strUserID As String = UCase(Session.Item("gs_UserID"))

        'Grids
        Session.Item("EL_OrderByEL") = "ORDER BY " & gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "EL_GRID_SORTFLD", "ELDate", True, "EL" & strUserID) & " " 'we don't want to use "S" or "d" for displaying temp expense list

        Session.Item("EL_EmployeeListSortField") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "EL_EMP_SORTFLD", "EmployeeID", True, strUserID)
        Session.Item("EL_ProjectListSortField") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "EL_PROJ_SORTFLD", "ProjectID", True, strUserID)
        Session.Item("EL_ExpenseListSortField") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "EXPENSE_SORTFLD", "ExpID", True, strUserID)

        Session.Item("ShowVendors") = CBool(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "SHOW_VENDORS", "True", True, strUserID))
        Session.Item("RBAddNewModeEE") = CBool(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "RETURN_NEW_MODE_EE", "False", True, strUserID)) 'modified 7/21/04 for new settings option

        'Time and Expense Settings
        HttpContext.Current.Session.Item("EVALTEBILLABLEHRSONLY") = False
        ' Only the exact string "0" leaves the flag False. Any other returned value, including an
        ' empty string, sets it True.
        If gf_GetSettings(CType(HttpContext.Current.Session.Item("cnGlobal"), OleDbConnection), "FRMTIMECARD_EVALTEBILLABLEHRSONLY", "0", False, "") = "0" Then
            HttpContext.Current.Session.Item("EVALTEBILLABLEHRSONLY") = False
        Else
            HttpContext.Current.Session.Item("EVALTEBILLABLEHRSONLY") = True
        End If

        ' Both date limits stay as the strings returned here, so code that reads them must convert
        ' them itself.
        Session.Item("DATE_ENT_OLDER_EXP") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        Session.Item("DATE_ENT_GREATER_EXP") = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")


        ' DayNames(0) is always the current culture's name for Sunday. That name is the default
        ' passed in, and it is then turned into a number.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

        'previous display settings
        Dim strPreviousDisplay As String = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "SEL_DisplaySettings", "0", True, strUserID)
        Dim arrSplit() As String
        ' Fields are separated by " .| ". Index 0 is the view-by index, 5 the filters flag, 6 show
        ' memo, 7 match by name and 8 the units/amount choice.
        arrSplit = Split(strPreviousDisplay, " .| ")
        ' Fields past index 5 are read only when present, so shorter stored strings still load. A
        ' string with no separator, such as "0", has UBound 0, so nothing is restored.
        If UBound(arrSplit) > 2 Then
            ' The stored text is converted implicitly, to an Integer index here and to Booleans
            ' for the check boxes below.
            cmbViewBy.SelectedIndex = arrSplit(0)
            chkFilters.Checked = arrSplit(5)
            If UBound(arrSplit) > 5 Then chkShowMemo.Checked = arrSplit(6) 'added 10/27
            If UBound(arrSplit) > 6 Then chkMatchByName.Checked = arrSplit(7)
            If UBound(arrSplit) > 7 Then
                ' "0" means units; any other value means amount. txtShowAmount carries 0 for units
                ' and -1 for amount alongside the radio pair.
                If arrSplit(8) = "0" Then
                    optUnits.Checked = True
                    optAmount.Checked = False
                    txtShowAmount.Value = 0
                Else
                    optAmount.Checked = True
                    optUnits.Checked = False
                    txtShowAmount.Value = -1
                End If
            End If
        End If

        Session.Item("DoNotShowTotalsSys") = CBool(gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "SHOW_TOTALS_SYS", "False", False, ""))

    End Sub


    ''' <summary>
    ''' Attaches browser-side handlers. Handlers that return a value let the script cancel the
    ''' default postback or navigation.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        'Set the control attributes

        Calendar1.Style.Add("visibility", "hidden")

        txtEmpProj.Attributes.Add("onkeyup", "javascript:skipWarning = true;GetItemsTE(this,'cmbViewBy',event,'false')")
        txtEmpProj.Attributes.Add("autocomplete", "off")
        txtEmpProj.Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','txtEmpProj')")

        'Disable tab functionality (that was implemented differently with DisableTab for IE/ DisableTabSF for Safari) and changed the Save button to a LinkButton with a disabled Style (VERSION 9.2 BC33)
        cmdSave.Attributes.Add("onclick", "javascript:return DisableSave()")
        ' Both Save controls go through the same DisableSave guard, and its return value decides
        ' whether the postback happens.
        lnkSave.Attributes.Add("onclick", "javascript:return DisableSave()")

        txtMemo.Attributes.Add("onfocus", "javascript:txtMemoOnFocus(this)") 'added 4/25/06
        txtMemo.Attributes.Add("onblur", "javascript:CleanString(this);txtMemoOnChangeEL(this);txtMemoOnBlur(this);") 'modified 8/18/04

        chkReimb.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);") 'moved from server 8/11/04
        chkPaid.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkELXtra.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkBillable.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")
        chkApproved.Attributes.Add("onclick", "javascript:chkMoreOptionsOnChangeEL(this);")

        ddDay.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddMonth.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")
        ddYear.Attributes.Add("onchange", "javascript:validateDates2('ddDay','ddMonth','ddYear')")

        lnkToday.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','today')")
        lnkNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','next')")
        lnkPreviousDay.Attributes.Add("href", "javascript:ChangeDate2('ddDay','ddMonth','ddYear','previous')")

        ' "return false" stops the image button from posting back. The link uses href, so it never
        ' posts back either.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/time_and_expense/simple_expense_log.htm','false');return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/time_and_expense/simple_expense_log.htm','false')")

        'Permission check for Print
        If Session.Item("giELAllowPrint") = True Then
            ' Without print permission no print handler is attached and both print controls are
            ' disabled.
            lnkPrint.Attributes.Add("onclick", "javascript:return PrintELReport('SimpleEL')")
            cmdPrint.Attributes.Add("onclick", "javascript:return PrintELReport('SimpleEL')")
        Else
            lnkPrint.Enabled = False
            cmdPrint.Enabled = False
        End If

        optAmount.Attributes.Add("onClick", "javascript:return ShowHideUnitCost('amount')")
        optUnits.Attributes.Add("onClick", "javascript:return ShowHideUnitCost('units')")

        lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        ' The attach controls get their handlers now but start hidden.
        lnkAttachFiles.Style("visibility") = "hidden"
        cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        cmdAttachFiles.Style("visibility") = "hidden"
    End Sub

    ''' <summary>
    ''' Runs for every row the grid creates, including header and footer. Only rows that contain
    ''' txtProjectID are wired.
    ''' </summary>
    Protected Sub gridELSimple_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridELSimple.RowCreated

        ' Reset at the end of each day's pass, so a lock on one day never carries into the next.
        Dim blTotalChangesMade As Boolean = False
        'BT914 - add the description edit grants
        'take care here for the time cell - adding the hours
        'this is called for each row created
        If e.Row.FindControl("txtProjectID") IsNot Nothing Then 'modified 10/28/06 in case some views show task before project
            ' Once txtProjectID is found, the row must also contain txtProjectName, txtExpID,
            ' txtELDescription and H0-H6/A0-A6. DirectCast on a missing control fails here.
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onkeyup", "javascript:skipWarning = true;GetItemsTE(this,'cmbViewBy',event);")
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("autocomplete", "off")
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)") 'moved up 5/2/03

            DirectCast(e.Row.FindControl("txtProjectID"), TextBox).Attributes.Add("onchange", "javascript: skipWarning = true;") 'added 5/29/03 here so the error icon checks on blur not on change

            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onkeyup", "javascript:GetItemsTE(this,'cmbViewBy',event);")
            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("autocomplete", "off")
            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            DirectCast(e.Row.FindControl("txtProjectName"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)") 'moved up 5/2/03
            '2/11/2011 Changed ItemNo to ExpID (VERSION 10 BC51)
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onkeyup", "javascript:skipWarning = true;GetItemsTE(this,'cmbViewBy',event,'false');")
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("autocomplete", "off")
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onblur", "javascript:hideListboxGen('lstMatch','',this)")
            DirectCast(e.Row.FindControl("txtExpID"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)")

            ' A missing Session value compares equal to False, so the description stays read-only
            ' unless the permission is set.
            If Session.Item("gi_ELAllowDescriptionEdit") = False Then 'SA064 Description Edit Permission
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = True
            Else
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).ReadOnly = False
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)") 'added 4/25/06
                DirectCast(e.Row.FindControl("txtELDescription"), TextBox).Attributes.Add("onblur", "javascript:BQOnBlur(this);CleanString(this);")
            End If

            'added 4/25/06
            Dim i As Integer
            ' There are seven day columns, 0 to 6. Each has an H box and an A box and matching
            ' ELPosted, ELBilled, ELBillable and ELID data columns.
            For i = 0 To 6 'touch all displayed days
                DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)")
                DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this)")
                '2/11/2011 Added SimpleELUnitsOnKeyUp (VERSION 10 BC48)
                DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridELSimple',this.id,event);SimpleELUnitsOnKeyUp(this,event)")
                ' Returning NumericOnly's result lets the script reject a key before it reaches
                ' the box.
                DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);") '2/17/2011 Added NumericOnly (VERSION 10 BC82)

                DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).Attributes.Add("onfocus", "javascript:SimpleELOnFocus(this)")
                DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).Attributes.Add("onblur", "javascript:SimpleELOnBlur(this)")
                '2/11/2011 Added SimpleELUnitsOnKeyUp (VERSION 10 BC48)
                DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).Attributes.Add("onkeyup", "javascript:keyGridPressed('gridELSimple',this.id,event);SimpleELUnitsOnKeyUp(this,event)")
                DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).Attributes.Add("onkeypress", "javascript:return NumericOnly(event);") '2/17/2011 Added NumericOnly (VERSION 10 BC82)

                'updated 9/9/05
                If Not e.Row.DataItem Is Nothing Then 'only checking rows that have been added (first call creates empty line all the time irrespective of databind any ways)

                    ' DataItem is set only while the grid is data-bound, so the locking and
                    ' colouring below happen only on a bind.
                    Dim iReturnFields As DataRowView = CType(e.Row.DataItem, DataRowView)

                    'added checks for billed/posted days
                    'Adding a html input tag to the cell is not possible for this, so the time cell is made readonly with a yellow background 
                    'and when the cell is blurred making sure the day totals are not updated. 
                    If Session.Item("giELAllowDelete") = False Or Session.Item("giELAllowUpdate") = False Then 'added 8/12/05  generally do not want them to delete time entries if they can't update
                        ' Appending "" turns DBNull into an empty string. Empty days stay editable
                        ' for new entries, while days with a value lock when the user lacks delete
                        ' or update permission.
                        If (iReturnFields.Row("H" & CStr(i)) & "" <> "") Then 'there is a line with a time entry
                            blTotalChangesMade = True
                        End If
                        If (iReturnFields.Row("A" & CStr(i)) & "" <> "") Then 'there is a line with a allowance entry
                            blTotalChangesMade = True
                        End If
                    End If

                    ' A posted day ("-1") locks only when posted-edit permission is off.
                    If (Not IsDBNull(iReturnFields.Row("ELPosted" & CStr(i)))) Then
                        Dim tmpPosted As String = CStr(iReturnFields.Row("ELPosted" & CStr(i)) & "")
                        If (Session.Item("gi_ELAllowPostedEdit") = False And tmpPosted = "-1") Then
                            blTotalChangesMade = True
                        End If
                    End If

                    If (Not IsDBNull(iReturnFields.Row("ELBilled" & CStr(i)))) Then
                        Dim tmpBilled As String = CStr(iReturnFields.Row("ELBilled" & CStr(i)) & "")
                        ' Billed entries ("B" or "P") are always coloured blue. They are locked
                        ' only without billed-edit permission.
                        If (Session.Item("gi_ELAllowBilledEdit") = False And (tmpBilled = "B" Or tmpBilled = "P")) Then
                            blTotalChangesMade = True
                        End If
                        If (tmpBilled = "B" Or tmpBilled = "P") Then
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ForeColor = Blue 'adding feed back to users for billed entries
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ForeColor = Blue
                        End If
                    End If
                    'ET 54 - Mark non billable expenses red
                    If (Not IsDBNull(iReturnFields.Row("ELBillable" & CStr(i))) AndAlso iReturnFields.Row("ELBillable" & CStr(i)) = "0") Then
                        ' This runs after the billed colouring, so an entry that is both billed
                        ' and non-billable ("0") ends up red.
                        DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ForeColor = Red 'adding feed back to users for non billable entries
                        DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ForeColor = Red
                    End If
                    'Change the color of these TextBoxes corresponding to their Saved state
                    If (Not IsDBNull(iReturnFields.Row("ELID" & CStr(i)))) Then

                        ' The five ID lists are checked in order. An ID found in more than one
                        ' list keeps the colour and tooltip of the last match.
                        If fs_InsertedGUIDArray.Contains(CStr(iReturnFields.Row("ELID" & CStr(i)) & "")) Then
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).BorderColor = Blue
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ToolTip = "This Expense Entry was saved successfully!"
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).BorderColor = Blue
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ToolTip = "This Expense Entry was saved successfully!"
                        End If
                        If fs_deletedGUIDArray.Contains(CStr(iReturnFields.Row("ELID" & CStr(i)) & "")) Then
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).BorderColor = Red
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ToolTip = "This Entry was deleted Successfully!"
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).BorderColor = Red
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ToolTip = "This Entry was deleted Successfully!"
                        End If
                        If fs_notdeletedGUIDArray.Contains(CStr(iReturnFields.Row("ELID" & CStr(i)) & "")) Then
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).BorderColor = Red
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ToolTip = "This Entry was not deleted!"
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).BorderColor = Red
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ToolTip = "This Entry was not deleted!"
                        End If
                        If fs_updatedGUIDArray.Contains(CStr(iReturnFields.Row("ELID" & CStr(i)) & "")) Then
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).BorderColor = Blue
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ToolTip = "This Entry was Saved Successfully!"
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).BorderColor = Blue
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ToolTip = "This Entry was Saved Successfully!"
                        End If
                        If fs_notupdatedGUIDArray.Contains(CStr(iReturnFields.Row("ELID" & CStr(i)) & "")) Then
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).BorderColor = Red
                            DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ToolTip = "This Entry was not updated!"
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).BorderColor = Red
                            DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ToolTip = "This Entry was not updated!"
                        End If
                    End If

                End If
                '***********************************************************************************
                'updated 8/12/05
                If blTotalChangesMade Then
                    ' ReadOnly is only ever set to True here, never cleared.
                    DirectCast(e.Row.FindControl("H" + CStr(i)), TextBox).ReadOnly = True
                    DirectCast(e.Row.FindControl("A" + CStr(i)), TextBox).ReadOnly = True
                End If
                blTotalChangesMade = False
                '***********************************************************************************

            Next
        End If

    End Sub
#End Region


    ''' <summary>
    ''' On IE a "Save" postback argument alternates through the Session flag. The first one only
    ''' refreshes and sets the flag; the next one saves and clears it. On other browsers every
    ''' "Save" saves.
    ''' </summary>
    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        'STimecard Pressing the enter key triggers to add a new row instead of a tab to the expense field
        'Also converting the IFrame to the EXP_Log and it is throwing off a window inside the IFrame that
        'needs to be ignored, in the cell below. (Not sure why the additional frame is being thrown off -- only when running 
        'locally, something with all the IFrames on the screen locally.
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
            If Request.Item(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
        Else
            If ((Request.Item(postEventArgumentID) = "Save") And (Session.Item("SEL_IEDoublePostBackProblem") = True)) Then 'for IE, if save gets called twice
                Session.Item("SEL_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request.Item(postEventArgumentID) = "Save" Then 'For IE, the first save time being pressed the PostbackEvent Arg returns Save and Save gets called but there si also another change in the grid
                'The cell below should not be called again here. So calling fp_refresh because there are no unsaved cells so no need to save again
                fp_Refresh()
                Session.Item("SEL_IEDoublePostBackProblem") = True
            End If
        End If

        'Next lines ensures that the new row is added at the end
        fp_AddNewRow()
        'Next lines ensures that the focus is set on the new row's 1st expense field
        If gridELSimple.Rows.Count > 1 Then
            ' With one row or none, no focus ID is written, and any earlier gs_STFocusID value
            ' stays in Session.
            Session("gs_STFocusID") = DirectCast(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
        End If
    End Sub

    ''' <summary>
    ''' Mirrors cmdNew_Click and shares the same SEL_IEDoublePostBackProblem flag, so both handlers
    ''' must change together.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
            If Request.Item(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
        Else
            If ((Request.Item(postEventArgumentID) = "Save") And (Session.Item("SEL_IEDoublePostBackProblem") = True)) Then 'for IE, if save gets called twice
                Session.Item("SEL_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request.Item(postEventArgumentID) = "Save" Then 'For IE, the first save time being pressed the PostbackEvent Arg returns Save and Save gets called but there si also another change in the grid
                'The cell below should not be called again here. So calling fp_refresh because there are no unsaved cells so no need to save again
                fp_Refresh()
                Session.Item("SEL_IEDoublePostBackProblem") = True
            End If
        End If

        'Next lines ensures that the new row is added at the end
        fp_AddNewRow()
        'Next lines ensures that the focus is set on the new row's 1st expense field
        If gridELSimple.Rows.Count > 1 Then
            Session("gs_STFocusID") = DirectCast(gridELSimple.Rows(gridELSimple.Rows.Count - 1).FindControl("txtProjectID"), TextBox).ClientID
        End If
    End Sub

    ''' <summary>
    ''' Appends a blank row to dtNew and rebinds the whole grid. The new row's columns are all
    ''' DBNull, so RowCreated neither locks nor colours it.
    ''' </summary>
    Private Sub fp_AddNewRow()
        Dim workload As DataTable = dtNew
        Dim newRowWork As DataRow = workload.NewRow()
        workload.Rows.Add(newRowWork)
        gridELSimple.DataSource = workload
        gridELSimple.DataBind()
    End Sub

End Class
