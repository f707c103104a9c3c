' Handles the project journal page's code-behind work: saving the user's filter choices, laying
' out the new-journal panel, working out the date range, building the journal listing query,
' loading one journal entry into the edit controls, and turning the user's security string into
' session permission flags. fnGetQuery calls fp_SetDate, which fills the class fields
' ls_tempdatefrom and ls_tempdateto; the query then places them in a date BETWEEN clause.
' fp_fillControls calls fp_open_reader, which sets the fb_isNew and fb_isNewUpdate flags and
' Session("ls_JournalID"). fp_fillControls then enables the save controls from the
' Allow*_ProjectJournal session flags that fp_GetProjectJournalSecurity writes.
Option Strict Off
Option Explicit On
Imports System
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Namespace RenneLin
Partial Class ProjectJournal
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves the filter settings as one comma-delimited string in a fixed order: filter ID, journal
    ''' type index, period index, rows index, active flag, from date, to date and view-by index.
    ''' Code that reads these settings back must split them in the same order.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        Try
            Dim ls_DataString As String
            Dim ls_KeyUser As String
            Dim ld_Date As Date

            ' The user ID is upper-cased, so the same user gets the same settings key whatever
            ' case they logged in with.
            ls_KeyUser = Session("gs_UserID").ToUpper

            ' Concatenate a long string of the selection settings delimited with commas
            ls_DataString = txtProjectID.Text.Trim
            ls_DataString = ls_DataString & "," & ddJournalType.SelectedIndex
            ls_DataString = ls_DataString & "," & ddPeriod.SelectedIndex
            ls_DataString = ls_DataString & "," & ddRows.SelectedIndex
            ' CInt(True) is -1 in VB, so a checked box is stored as -1 and an unchecked one as 0.
            ls_DataString = ls_DataString & "," & CInt(chkActiveJournals.Checked)
            ' With Option Strict Off, the value from gf_ConvertDateToString is converted to a Date
            ' here. It is then joined to the string in its default text form.
            ld_Date = ControlHoursChecker.gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            ls_DataString = ls_DataString & "," & ld_Date
            ld_Date = ControlHoursChecker.gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)
            ls_DataString = ls_DataString & "," & ld_Date
            ls_DataString = ls_DataString & "," & ddViewBy.SelectedIndex

            ControlHoursChecker.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "ProjectJ_Settings", _
                ls_DataString, True, ls_KeyUser)

        Catch ex As Exception
            ' Any error is rethrown to the caller, so a failed save is not silently ignored.
            Throw ex
        End Try
    End Sub


    ''' <summary>
    ''' Gives the panels and the note box the same 555 px width and sets the buttons' left positions
    ''' 40 px apart, starting at 424 px: help is at 424, save at 464 and close at 504. Each link
    ''' button sits at the same left as its image button.
    ''' </summary>
    Private Sub fp_AllignControls()
        Dim ls_offset As String

        pnlNewProjJoornal.Width = Unit.Pixel(555)
        Panel1.Width = pnlNewProjJoornal.Width
        panel2.Width = Panel1.Width
        txtNewJournalNote.Width = panel2.Width

        'allign buttons
        ls_offset = "424px"
        cmdNewJournalHelp.Style("left") = ls_offset
        lnkNewJournalHelp.Style("left") = cmdNewJournalHelp.Style("left")
        ' Takes the number in front of "px" and adds 40. For example, "424px" has IndexOf("px") =
        ' 3, Mid gives "424", and the result is "464px".
        cmdNewJournalSave.Style("left") = CDbl(Mid(cmdNewJournalHelp.Style("left"), 1, cmdNewJournalHelp.Style _
            ("left").IndexOf("px"))) + 40 & "px"
        lnkNewJournalSave.Style("left") = cmdNewJournalSave.Style("left")
        cmdNewJournalClose.Style("left") = CDbl(Mid(cmdNewJournalSave.Style("left"), 1, cmdNewJournalSave.Style _
            ("left").IndexOf("px"))) + 40 & "px"
        lnkNewJournalClose.Style("left") = cmdNewJournalClose.Style("left")
        chkNewJournalActive.Style("left") = "490px"

    End Sub

    ''' <summary>
    ''' Fills ls_tempdatefrom and ls_tempdateto from the chosen period. The custom from/to panel is
    ''' shown only for "Custom". A period that matches no case leaves the previous values in place.
    ''' </summary>
    Private Sub fp_SetDate()
        pnlFromTo.Visible = False
        Select Case ddPeriod.SelectedValue.Trim
            Case "This Month"
                ls_tempdatefrom = Now.ToString
                ls_tempdateto = Now.ToString
                Dim li_Last As Short
                ' Goes back (day of month - 1) days to reach the 1st, then adds a month and
                ' subtracts a day. For example, 17 March gives 16, so the range is 1 March to 31
                ' March.
                li_Last = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom))) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * li_Last, CDate(ls_tempdatefrom))
                ls_tempdateto = (DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom)))
                ls_tempdateto = (DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto)))

            Case "Last Month"
                ' DateAdd moves to the same day of the previous month, clamped to that month's
                ' length; for example, 31 March gives 28 or 29 February. The same first-day and
                ' last-day steps then run on that month.
                ls_tempdatefrom = DateAdd(DateInterval.Month, -1, Now).ToString
                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString
                Dim li_Last As Short
                li_Last = Val(DatePart(DateInterval.Day, CDate(ls_tempdatefrom))) - 1
                ls_tempdatefrom = DateAdd(DateInterval.Day, -1 * li_Last, CDate(ls_tempdatefrom))
                ls_tempdateto = (DateAdd(DateInterval.Month, 1, CDate(ls_tempdatefrom)))
                ls_tempdateto = (DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto)))

            Case "All To End Of Last Month"
                ' The 1900 lower bound is written in a different literal format for the SQL
                ' provider than for the others.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_tempdatefrom = "Jan 01 1900"
                Else
                    ls_tempdatefrom = "1/1/1900"
                End If

                ' The end date is the last day of the previous month, found with the same
                ' first-of-month, add-a-month, minus-a-day steps.
                ls_tempdateto = DateAdd(DateInterval.Month, -1, Now).ToString


                Dim li_Last As Short
                li_Last = Val(DatePart(DateInterval.Day, CDate(ls_tempdateto))) - 1
                ls_tempdateto = DateAdd(DateInterval.Day, -1 * li_Last, CDate(ls_tempdateto))
                ls_tempdateto = (DateAdd(DateInterval.Month, 1, CDate(ls_tempdateto)))
                ls_tempdateto = (DateAdd(DateInterval.Day, -1, CDate(ls_tempdateto)))

            Case "All"
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_tempdatefrom = "Jan 01 1900"
                    ' "All" uses fixed bounds from 1900 to 2099.
                    ls_tempdateto = "Jan 01 2099"
                Else
                    ls_tempdatefrom = "1/1/1900"
                    ls_tempdateto = "1/1/2099"
                End If

            Case "Custom"
                ' Only the custom period reads the six day, month and year dropdowns, and only
                ' then is their panel shown.
                pnlFromTo.Visible = True
                ls_tempdatefrom = ControlHoursChecker.gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
                ls_tempdateto = ControlHoursChecker.gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)

        End Select
        ' Both bounds are normalised by MakeUSDATE whatever the period, so fnGetQuery can place
        ' them straight into a date literal.
        ls_tempdatefrom = ControlHoursChecker.MakeUSDATE(ls_tempdatefrom, False)
        ls_tempdateto = ControlHoursChecker.MakeUSDATE(ls_tempdateto, False)
    End Sub
    ''' <summary>
    ''' Selects today's date in three dropdowns. The list item values must be the unpadded numbers,
    ''' such as "3" rather than "03", or the SelectedValue assignment throws because no item
    ''' matches.
    ''' </summary>
    Private Sub fp_SetDateToToday(ByVal ddMM As DropDownList, ByVal ddDD As DropDownList, ByVal ddYY As DropDownList)

        ddMM.SelectedValue = Today.Month
        ddDD.SelectedValue = Today.Day
        ddYY.SelectedValue = Today.Year

    End Sub
    ''' <summary>
    ''' Builds the journal listing SQL. The journal table is joined to the journal type table
    ''' through the WHERE clause, and only projects in Main or Active status are kept. The
    ''' "IN(SELECT ProjectID FROM Project" subquery opened here must be closed by the view-by
    ''' branch, which is why each branch ends with extra closing parentheses.
    ''' </summary>
    Private Function fnGetQuery() As String
        Dim ls_query As String
        ls_query = "SELECT ProjectJournal.JournalID,jDate, EmployeeID,Notes"
        ls_query = ls_query & " ,LinkID,Status,ProjectJournal.LastUpdated,ProjectJournaltype.Description FROM ProjectJournal,ProjectJournaltype WHERE ProjectID "
        ls_query = ls_query & "IN(SELECT ProjectID FROM Project "
        ' Unless employee control is skipped, security is off, or the user is SUPERVISOR, projects
        ' are limited to the ControlIDs with ControlType 1 for the current user. Single quotes are
        ' doubled before the ID is placed in the literal.
        If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ls_query = ls_query & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            ls_query = ls_query & " ON Project.ProjectID = EC.ControlID "
        End If

        ls_query = ls_query & "WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "
        ' now add the top level items
        Dim strSelectedprojectIDs As String
        Dim countChecked As Integer = 0
        ' View-by indexes: 0 is a client, 1 a client group, 2 and 6 an employee, 3 and 7 an
        ' employee group, 4 a project, 5 a project group, and 8 the projects checked in the grid.
        If ddViewBy.SelectedIndex = 0 Then
            ls_query = ls_query & "ClientID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
        ElseIf ddViewBy.SelectedIndex = 1 Then
            ls_query = ls_query & "ClientID IN(SELECT ClientID FROM ClientGroupDetail WHERE CGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
        ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
            ls_query = ls_query & "EmployeeID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
        ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
            ls_query = ls_query & "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
        ElseIf ddViewBy.SelectedIndex = 4 Then
            ' Opens a group for the project itself. With child notes shown, the group adds
            ' children, grandchildren and great-grandchildren of the project.
            ls_query = ls_query & "(ProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "'"
            If chkShowChildProjectNotes.Checked Then
                ls_query = ls_query & " OR  ProjectID IN( "
                ' The innermost select finds the children, the middle one the grandchildren, and
                ' the outer one the great-grandchildren. The following ORs extend that same inner
                ' WHERE with the grandchildren (parent is a child) and the children (parent is the
                ' project).
                ls_query = ls_query & "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid " &
                "FROM Project   WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
                ls_query = ls_query & " OR  ParentProjectID IN (SELECT ProjectID  FROM Project" & _
                " WHERE project.[ParentProjectID]='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                ls_query = ls_query & " OR  ParentProjectID='" & txtProjectID.Text.Trim.Replace("'", "''") & "') "
                ' Closes the ProjectID group and the IN(SELECT ProjectID FROM Project opened at the start of the query.
                ls_query = ls_query & "))"

            Else
                ls_query = ls_query & ")) "
            End If
        ElseIf ddViewBy.SelectedIndex = 5 Then
            ls_query = ls_query & "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail WHERE PGID='" & txtProjectID.Text.Trim.Replace("'", "''") & "')) "
        ElseIf ddViewBy.SelectedIndex = 8 Then
            ' Collects the IDs in cell 1 of each grid row whose chkSelect box in cell 0 is
            ' checked. For example, A and B checked give "'A', 'B', " and the trim at the last
            ' comma leaves "'A', 'B'".
            strSelectedprojectIDs = ""
            Dim X As Integer
            For X = 0 To gridProjectList.Items.Count - 1
                Dim chkSelection As CheckBox
                chkSelection = CType(gridProjectList.Items(X).Cells(0).FindControl("chkSelect"), CheckBox)
                If chkSelection.Checked = True Then
                    strSelectedprojectIDs = strSelectedprojectIDs & "'" & gridProjectList.Items(X).Cells(1).Text.Trim.Replace("'", "''") & "', "
                    countChecked = countChecked + 1
                End If
            Next
            If countChecked > 0 Then strSelectedprojectIDs = strSelectedprojectIDs.Substring(0, strSelectedprojectIDs.LastIndexOf(","))
            If countChecked = 0 Then
                ' With nothing checked, the IN list still gets one literal so the SQL stays valid,
                ' and the count text is cleared.
                strSelectedprojectIDs = "''"
                txtMultiProjectIDS.Text = ""
            Else
                txtMultiProjectIDS.Text = countChecked & " Item(s) Selected"
                HiddenMultiProjectCountField.Value = countChecked
            End If
            ls_query = ls_query & "ProjectID IN(" & strSelectedprojectIDs & " )) "
        End If
        ' check to see if date is within range
        ls_query = ls_query & " AND (ProjectJournaltype.JType=ProjectJournal.jType"

        ' fp_SetDate must run before the two fields are read, because it is what sets them.
        fp_SetDate()
        Dim ls_frmDate As String = ls_tempdatefrom
        Dim ls_ToDate As String = ls_tempdateto

        ' The SQL provider gets quoted string dates, and the other providers get #-delimited date
        ' literals.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_query = ls_query & " AND (ProjectJournal.JDate Between '" & ls_frmDate & "' And '" & _
                    ls_ToDate & "'))  "
        Else
            ls_query = ls_query & " AND (ProjectJournal.JDate Between #" & ls_frmDate & "# And #" & _
                    ls_ToDate & "# )) "
        End If
        ' The active-only filter is added after the grouped conditions, so it applies to every row
        ' returned.
        If chkActiveJournals.Checked = True Then
            ls_query = ls_query & " AND ProjectJournal.Status<> 0"
        End If
        Return ls_query
    End Function

    ''' <summary>
    ''' Prepares the edit panel for a journal entry of type Jtype that is linked by LinkID. Types
    ''' 1-3 and 5-9 look for an existing row with that LinkID and type. Type 4 is always set up as
    ''' new with today's date. Any other value runs no query. CInt throws on text that is not
    ''' numeric.
    ''' </summary>
    Private Sub fp_fillControls(ByVal ls_ProjectID As String, ByVal ls_EmployeeID As String, _
                                ByVal ls_linkID As String, ByVal Jtype As String)
        Dim li_Jtype As Integer = CInt(Jtype)
        Dim ls_SQlq As String = String.Empty
        txtProjID.Text = ls_ProjectID
        txtProjID.Enabled = False
        lstNewProjID.Enabled = False
        txtEmployee.Text = ls_EmployeeID
        ' The journal ID is cleared first, so a new entry never keeps the ID of a previously
        ' opened one. fp_open_reader sets it again when a row is found.
        Session("ls_JournalID") = ""
        Select Case li_Jtype
            Case 1
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=1"
                fp_open_reader(ls_SQlq)
            Case 2
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=2"
                fp_open_reader(ls_SQlq)
            Case 3
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=3"
                fp_open_reader(ls_SQlq)
            Case 4
                fb_isNewUpdate = False
                cmbDay.SelectedValue = CStr(Today.Day)
                cmbMonth.SelectedValue = CStr(Today.Month)
                ControlHoursChecker.gf_HandleMissingComboItem(cmbYear, CStr(Today.Year))
                cmbYear.SelectedValue = CStr(Today.Year)
                fb_isNew = True
                fb_isNewUpdate = False
            Case 5
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=5"
                fp_open_reader(ls_SQlq)
            Case 6
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=6"
                fp_open_reader(ls_SQlq)
            Case 7
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=7"
                fp_open_reader(ls_SQlq)
            Case 8
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=8"
                fp_open_reader(ls_SQlq)
            Case 9
                ls_SQlq = "SELECT * FROM ProjectJournal Where LinkID='" & Replace(ls_linkID, "'", "''") & "'"
                ls_SQlq = ls_SQlq & " AND jTYPE=9"
                fp_open_reader(ls_SQlq)
        End Select
        ' The type dropdown is indexed by Jtype - 1, so its items must be in jType order starting
        ' at 1.
        ddJournalType.SelectedIndex = li_Jtype - 1
        ddJournalType.Enabled = False

        ' The save controls are enabled by the add-new permission for a new entry and by the
        ' update permission for an existing one.
        If fb_isNew = True Then
            cmdNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
        Else
            cmdNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowUpdate_ProjectJournal")
        End If

    End Sub

    ''' <summary>
    ''' Runs the query on the session connection and reads only the first row. If a row exists, it
    ''' fills the note, active flag and date combos, stores the JournalID in Session and ViewState,
    ''' enables the link-file controls and marks the entry as an update. If no row exists, it sets
    ''' today's date and marks the entry as new.
    ''' </summary>
    Private Sub fp_open_reader(ByVal strsql As String)
        Dim cmdDetailRetrieve As OleDbCommand
        Dim rdoDetailRet As OleDbDataReader
        cmdDetailRetrieve = New OleDbCommand(strsql, CType(Session("CnGlobal"), OleDb.OleDbConnection))
        rdoDetailRet = cmdDetailRetrieve.ExecuteReader
        Try
        If rdoDetailRet.HasRows Then
            rdoDetailRet.Read()
            ' Joining with "" turns a DBNull note into an empty string.
            txtNewJournalNote.Text = rdoDetailRet("Notes") & ""
            chkNewJournalActive.Checked = CBool(rdoDetailRet("Status") & "")
            Dim ld_EventDate As Date = CDate(rdoDetailRet("JDate") & "")
            cmbMonth.SelectedValue = CStr(ld_EventDate.Month)
            cmbDay.SelectedValue = CStr(ld_EventDate.Day)
            ControlHoursChecker.gf_HandleMissingComboItem(cmbYear, CStr(ld_EventDate.Year))
            cmbYear.SelectedValue = CStr(ld_EventDate.Year)
            Session("ls_JournalID") = rdoDetailRet("JournalID").ToString
            ViewState("fo_NewlyAddedUpdatedID") = rdoDetailRet("JournalID").ToString()
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True
            fb_isNewUpdate = True

            rdoDetailRet.Close()
        Else
            fb_isNewUpdate = False
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            ControlHoursChecker.gf_HandleMissingComboItem(cmbYear, Today.Year)
            cmbYear.SelectedValue = Today.Year
            fb_isNew = True
            fb_isNewUpdate = False

            rdoDetailRet.Close()
        End If
        Finally
            ' The Finally block closes the reader even if filling a control throws.
            rdoDetailRet.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Starts by granting all five permissions and changes them only when security is on and the
    ''' user is not SUPERVISOR. In that case it reads the pipe-delimited settings for module 42 and
    ''' fills the six-entry ln_SecColumns array (indexes 0-5, all preset to 1). Index 0 is use, 1
    ''' update, 2 delete, 3 print and 4 add new.
    ''' </summary>
    Private Sub fp_GetProjectJournalSecurity(ByVal UID As String)

        Dim li_Loop As Short
        Dim ln_SecColumns(5) As Byte
        Dim li_CurrentValueIndex As Short
        Dim ls_Array As String

        Try
            Session("AllowToUse_ProjectJournal") = True
            Session("AllowUpdate_ProjectJournal") = True
            Session("AllowDelete_ProjectJournal") = True
            Session("AllowAddNew_ProjectJournal") = True
            Session("AllowPrint_ProjectJournal") = True
            For li_Loop = 0 To ln_SecColumns.Length - 1
                ln_SecColumns(li_Loop) = "1"
            Next
            If Session("gb_SecurityOn") = True And Not UID.ToUpper = "SUPERVISOR" Then
                ls_Array = ControlHoursChecker.gf_GetSecuritySettings(42, UID, CType(Session("cnGlobal"), OleDbConnection), True)

                ' An empty field between pipes becomes 1. The Replace runs three times because one
                ' pass does not reuse a pipe it has just matched: "|||" becomes "|1||" after the
                ' first pass and "|1|1|" after the second.
                ls_Array = ls_Array.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' With a leading pipe, Mid drops the first and last characters. For example,
                ' "|0|1|1|" becomes "0|1|1".
                If Left(ls_Array, 1) = "|" Then
                    ls_Array = Mid(ls_Array, 2, ls_Array.Length - 2)
                End If

                ' Reads the characters at positions 0, 2, 4 and so on as one-character flags.
                ' "0|1|1" fills indexes 0-2 with 0, 1 and 1, and indexes 3-5 keep their preset 1.
                ' An index past 5 throws, and the empty Catch skips it.
                For li_Loop = 0 To Len(Trim(ls_Array)) - 1 Step 2
                    Try
                        ln_SecColumns(li_CurrentValueIndex) = "1"
                    Catch
                    End Try
                    Try
                        ln_SecColumns(li_CurrentValueIndex) = ls_Array.Substring(li_Loop, 1)
                    Catch
                    End Try
                    li_CurrentValueIndex = li_CurrentValueIndex + 1
                Next
                If ln_SecColumns(0) = 0 Then
                    Session("AllowToUse_ProjectJournal") = False
                End If
                ' A user without use permission gets the permission message and the response ends.
                ' Response.End raises a ThreadAbortException, so the Catch below also runs and
                ' sets every flag to False.
                If Session("AllowToUse_ProjectJournal") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If ln_SecColumns(1) = 0 Then
                    Session("AllowUpdate_ProjectJournal") = False
                End If
                If ln_SecColumns(2) = 0 Then
                    Session("AllowDelete_ProjectJournal") = False
                End If

                If ln_SecColumns(4) = 0 Then
                    Session("AllowAddNew_ProjectJournal") = False
                End If

                If ln_SecColumns(3) = 0 Then
                    Session("AllowPrint_ProjectJournal") = False
                End If
            End If
        Catch ex As Exception
            ' Any failure while reading the settings denies every permission.
            Session("AllowToUse_ProjectJournal") = False
            Session("AllowUpdate_ProjectJournal") = False
            Session("AllowDelete_ProjectJournal") = False
            Session("AllowAddNew_ProjectJournal") = False
            Session("AllowPrint_ProjectJournal") = False
        End Try

    End Sub


End Class
End Namespace
