#Region "Imports"
Imports System
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

#End Region


Namespace RenneLin
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Reloads the journal grid from the first page and returns the page to browse mode: it clears
    ''' the selection and note box, closes the new-entry panel, resets both save flags, and enables
    ''' only New, according to the session permission. Any exception is caught here and only shows
    ''' an error in the browser status bar. Display settings are saved only when a non-empty target
    ''' is passed, which chkActiveJournals_CheckedChanged does by passing its own ID.
    ''' </summary>
    Private Sub fp_refresh(Optional ByVal target As String = "")
        Try
            fp_PopulateProjectJournalGrid(0, False)
            ' With no row selected, the update branch of lnkSave_Click saves nothing until the
            ' user selects a row again.
            grdProjectJournal.SelectedIndex = -1
            pnlNewProjJoornal.Visible = False
            txtJournalNotes.Text = ""
            'Position both pnlbottom and grdProjectJournal to their original place
            If Not String.IsNullOrEmpty(pnlBottom.Attributes("pnlInitialTop")) Then
                ' The starting top positions come from custom attributes on each control. When an
                ' attribute is missing or empty, the control keeps its current top style.
                pnlBottom.Style("top") = pnlBottom.Attributes("pnlInitialTop")
            End If
            If Not String.IsNullOrEmpty(grdProjectJournal.Attributes("grdInitialTop")) Then
                grdProjectJournal.Style("top") = grdProjectJournal.Attributes("grdInitialTop")
            End If

            lstReporttypes.Visible = False
            ' With both flags False, the next lnkSave_Click treats the edit box as the active one
            ' and saves only if a grid row is selected.
            fb_isNew = False            'New Record
            fb_isNewUpdate = False      'Update Record

            ' The session permission is converted to Boolean without an explicit cast, so a
            ' missing session value disables New.
            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
           
            ' Trim allows for padding in the item value. Any period other than Custom hides the
            ' from/to date panel.
            If ddPeriod.SelectedValue.Trim = "Custom" Then
                pnlFromTo.Visible = True
            Else
                pnlFromTo.Visible = False
            End If

            'Save the Display Settings only if the user has selected any active checkbox checked for journal,employee,Journal category.
            If Not target = "" Then
                ' This runs after the grid reload and button reset, so an error above skips the
                ' settings save.
                Call fp_SaveDisplaySettings()
            End If
            ' Clear the link-to-file tooltips.
            cmdLinkFile.ToolTip = ""
            lnkLinkFile.ToolTip = ""
        Catch ex As Exception
            'Register the client script to display the error message
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error occured!';</script>")
        End Try

    End Sub
    'PARAMETERS:    e - The EventArgs object contains event data
    'RETURNS:       none
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Handles three save paths. An existing row is updated when a grid row is selected. A
        ' first save from the new-entry panel inserts a row. Any later save from that panel
        ' updates the row just inserted, because fp_SaveRecord sets fb_isNewUpdate after
        ' inserting.
        Try
            ' The required note is taken from the new-entry box while adding and from the edit box
            ' otherwise. A note of only spaces counts as empty and stops the save.
            If If(fb_isNew, txtNewJournalNote, txtJournalNotes).Text.Trim = "" Then
                Alert.Show("Journal Note is required field")
                Exit Sub
            End If
            If fb_isNew = False Then
                If grdProjectJournal.SelectedIndex <> -1 Then   'Record is being updated
                    ' fb_isNewUpdate is False on this path, so passing True makes fp_SaveRecord
                    ' update the selected row by the JournalID in its grid cell.
                    Call fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid(0, False)
                End If
            Else               'New Add Record

                ' fb_isNewUpdate is True only after an insert in this entry session. A repeat Save
                ' therefore updates that row instead of inserting a duplicate.
                If fb_isNewUpdate = True Then
                    ' Once the new entry exists, the Save buttons follow the update permission
                    ' rather than the add permission.
                    cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                    Call fp_SaveRecord(True)
                Else
                    Call fp_SaveRecord()
                End If
            End If
            'Register the client script to display the alert message
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            'Register the client script to display the error message
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error occured while trying to save data';</script>")
        End Try
    End Sub
    'DESCRIPTION: The Pre_Render event is used to set script properties in the asp:textbox attribute 
    'PARAMETERS:    e - The EventArgs object contains event data
    'RETURNS:       none
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after the click handlers. The Save and Delete visibility set at the end
        ' of this method therefore follows the Enabled values those handlers left.
        If CType(Session("AllowDelete_ProjectJournal"), Boolean) = True Then
            lnkDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
            cmdDelete.Attributes.Add("onclick", "Javascript:return confirm('Are you sure you want to delete this record?');")
        Else
            cmdDelete.Attributes.Remove("onclick")
        End If
        ' A '[' in the box clears it. GetItems is then given the session key of the view-by lookup
        ' table that fp_FillProjectID stores. The new-entry box below uses the separate
        ' NewProjectJournalTableAjax table.
        txtProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'ProjectJournalTableAjax',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        txtProjID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'NewProjectJournalTableAjax',true)")
        txtProjID.Attributes.Add("autocomplete", "off")
        txtProjID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjID')")
        'Add new Journal Category
        cmdAddJournalCategory.Attributes.Add("onclick", "Javascript:window.location='ProjectJournalCategory.aspx';return false;")
        lnkAddJournalCategory.Attributes.Add("href", "Javascript:window.location='ProjectJournalCategory.aspx';")

        ' Hidden2 is set to 1 by the list-window onclick built in fp_FillProjectID. When focus
        ' comes back to this box after that picker was opened, a postback is triggered.
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtProjectID','');")

        lstProjID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        lstProjID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        'Help button Shortcut
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/project_journal/project_journal.htm',false)")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/project_journal/project_journal.htm',false)")
        cmdNewJournalHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/project_journal/project_journal.htm',false)")
        lnkNewJournalHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/project_journal/project_journal.htm',false)")
        txtJournalNotes.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtJournalNotes.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtNewJournalNote.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtNewJournalNote.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

        ' A disabled button is also hidden. After fp_refresh, Save and Delete stay hidden until a
        ' later handler enables them.
        If cmdSave.Enabled = False Then
            cmdSave.Visible = False
            lnkSave.Visible = False
        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If
        If cmdDelete.Enabled = False Then
            cmdDelete.Visible = False
            lnkDelete.Visible = False
        Else
            cmdDelete.Visible = True
            lnkDelete.Visible = True
        End If
    End Sub

    'The Grid_ItemDataBound event handler changes the foreground color of the item
    'if it is inactive i.e. the checkbox in the status column is unchecked
    Protected Sub grdProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound
        ' A row with no chkActive control is not greyed out. The caption replacement below still
        ' runs for it.
        Dim chkActive As CheckBox = e.Item.FindControl("chkActive")
        Dim ls_ColText As String

        If Not chkActive Is Nothing Then
            If chkActive.Checked = False Then
                e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
            End If
        End If

        ' Cell 5 is compared in upper case, so "Time Entry" in any letter case is shown with the
        ' session TECustomLabel text. Values that match none of the three cases are left
        ' unchanged.
        ls_ColText = e.Item.Cells(5).Text.ToUpper
        If ls_ColText = "TIME ENTRY" Then
            e.Item.Cells(5).Text = Session("TECustomLabel")
        ElseIf ls_ColText = "EXPENSE LOG" Then
            e.Item.Cells(5).Text = Session("ELCustomLabel")
        ElseIf ls_ColText = "VENDOR BILL" Then
            e.Item.Cells(5).Text = Session("VNDRCustonLabel") & " Bill"
        End If

    End Sub

#Region "New Journal DropDown Event Handlers"

    'The Click event handler for the Close New Journal Entry Image Button
    'The event handler makesthe Project Journal Grid Visible
    Protected Sub cmdNewJournalClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewJournalClose.Click
        'Check if Request is From Management Summary then Close the Window
        If Not Request.QueryString.Item("JType") Is Nothing Then
            'Register the client script to display the alert message
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            ' When the page was opened with a JType query value, closing runs LogoutNavigator on
            ' the client, and the grid is not restored.
            Exit Sub
        End If
        pnlNewProjJoornal.Visible = False
        grdProjectJournal.Visible = True
        pnlProjJournal1.Visible = True

        pnlProjJournal1.Style("left") = "8px"    'Position the panel
        pnlProjJournal1.Style("top") = "5px"    'Position the panel

        ' Only this image-button version clears the grid selection before reloading. The
        ' link-button version below reloads without clearing it.
        grdProjectJournal.SelectedIndex = -1
        Call fp_PopulateProjectJournalGrid(0)

        cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
        lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")

    End Sub
    'The Click event handler for the Close New Journal Entry Link Button
    'The event handler makes the Project Journal Grid visible
    Protected Sub lnkNewJournalClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewJournalClose.Click
        'Check if Request is From Management Summary then Close the Window
        If Not Request.QueryString.Item("JType") Is Nothing Then
            'Register the client script to display the alert message
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Exit Sub
        End If

        pnlNewProjJoornal.Visible = False
        grdProjectJournal.Visible = True
        pnlProjJournal1.Visible = True
        pnlProjJournal1.Style("left") = "8px"    'Position the panel
        pnlProjJournal1.Style("top") = "5px"    'Position the panel

        Call fp_PopulateProjectJournalGrid(0)
        cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
        lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")

    End Sub

#End Region

    ''' <summary>
    ''' Builds and runs one SQL statement, or one per project for a joint invoice. Without lb_update
    ''' it inserts. With lb_update and fb_isNewUpdate False it updates the selected grid row; with
    ''' both True it updates the row inserted earlier in this entry session. The affected JournalID
    ''' goes into ViewState fo_NewlyAddedUpdatedID, and errors are rethrown to the caller.
    ''' </summary>
    Private Sub fp_SaveRecord(Optional ByVal lb_update As Boolean = False)
        Try
            Dim dr As OleDbDataReader
            Dim ls_sql As String = ""
            Dim strJournalID As String = String.Empty
            Dim ls_New As String
            ' Concatenating with "" turns a missing jLinkID query value into an empty string. Its
            ' quotes are then doubled so it can sit inside SQL literals.
            Dim ls_LinkID As String = String.Concat(Request.QueryString("jLinkID"), "").Replace("'", "''")
            'Set the date to today if empty data comes from the user
            If cmbMonth.SelectedValue.Trim = "MM" Or cmbDay.SelectedValue.Trim = "DD" Or cmbYear.SelectedValue.Trim = "YYYY" Then
                cmbMonth.SelectedValue = Today.Month
                cmbDay.SelectedValue = Today.Day
                Call ControlHoursChecker.gf_HandleMissingComboItem(cmbYear, Today.Year)
                cmbYear.SelectedValue = Today.Year
            End If
            ' If the combos do not form a date that gf_ConvertDateToString accepts, today's short
            ' date in the current culture is used. CDate later parses ls_New with that same
            ' culture.
            Try
                ls_New = gf_ConvertDateToString(cmbDay.SelectedValue.Trim, cmbMonth.SelectedValue.Trim, cmbYear.SelectedValue.Trim)
            Catch ex As Exception
                ls_New = Now.ToShortDateString()
            End Try

            If lb_update = True Then
                If fb_isNewUpdate = False Then

                    ' Cell 1 of the selected row supplies the JournalID, which is placed between
                    ' braces in the GUID literal.
                    strJournalID = grdProjectJournal.SelectedItem.Cells(1).Text & ""
                    ls_sql = "UPDATE ProjectJournal SET Notes='" & gf_CleanString(txtJournalNotes.Text) & "',"
                    ls_sql &= "Status=" & CType(chkEditJournalActive.Checked, Integer)
                    ' This branch tests for JET, so every other provider gets quoted literals. The
                    ' new-entry update below tests for SQL, so there every provider other than SQL
                    ' gets # date delimiters.
                    If UCase(Session(("gs_DataProvider" & ""))) = "JET" Then
                        ' LastUpdated is the current local time converted to UTC and passed to
                        ' MakeUSDATE with True. JDate values are always passed with False.
                        ls_sql &= ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"


                        ls_sql &= " WHERE (JournalID = {guid {" & strJournalID & "}})"
                    Else
                        ls_sql &= ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"


                        ls_sql &= " WHERE (JournalID = '{" & strJournalID & "}')"

                    End If
                    gf_ExecuteQuery(CType(Session(("cnGlobal")), OleDbConnection), ls_sql)
                    Me.ViewState("fo_NewlyAddedUpdatedID") = strJournalID
                Else

                    ' Besides the note and status, this rewrites the project, journal type and
                    ' date, since all of these can be edited on the new-entry panel.
                    ls_sql = "UPDATE ProjectJournal Set Notes='" & gf_CleanString(txtNewJournalNote.Text) & "',"
                    ls_sql &= " ProjectID='" & txtProjID.Text.Trim().Replace("'", "''") & "', "
                    ls_sql &= " JType=" & CInt(ddJournalType.SelectedValue) & ", "
                    ls_sql &= "Status = " & CType(chkNewJournalActive.Checked, Integer)
                    If UCase(Session(("gs_DataProvider" & ""))) = "SQL" Then
                        ls_sql &= ",JDate='" & MakeUSDATE(CDate(ls_New), False) & "'"
                        ls_sql &= ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"


                    Else
                        ls_sql &= ",JDate=#" & MakeUSDATE(CDate(ls_New), False) & "#"
                        ls_sql &= ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"


                    End If
                    ' Without a link ID, the row is found by the session JournalID set at insert.
                    ' With a link ID, every row sharing that LinkID and journal type is updated,
                    ' which covers every row a joint-invoice insert created.
                    If ls_LinkID.Trim = "" Then
                        If Not Session("ls_JournalID") Is Nothing Then
                            If UCase(Session(("gs_DataProvider" & ""))) = "JET" Then
                                ls_sql &= " WHERE JournalID = {guid {" & Session("ls_JournalID").ToString() & "}}"
                            Else
                                ls_sql &= " WHERE JournalID = '{" & Session("ls_JournalID").ToString() & "}'"
                            End If
                        End If

                    Else
                        ls_sql &= " WHERE  LinkID='" & ls_LinkID & "' AND JType="
                        ls_sql &= CInt(ddJournalType.SelectedValue)
                    End If
                    gf_ExecuteQuery(CType(Session(("cnGlobal")), OleDbConnection), ls_sql)
                    Me.ViewState("fo_NewlyAddedUpdatedID") = Session("ls_JournalID").ToString()

                End If
                WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "Modify", txtProjectID.Text)
            Else
                ' An insert needs a project ID. The alert uses the session's custom project label.
                If txtProjID.Text.Trim = "" Then
                    'Register the client script to display the alert message
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "AlertMsg", "<script language=Javascript> alert('Please enter a " & Session("gs_Project_CusLabels_0") & " ID.')</script>")
                    Exit Sub
                End If
                ' JOINT INV matches after trimming, in any letter case. One journal row is
                ' inserted for each unpaid transaction (PAYID null) whose invoice number equals
                ' the link ID. Each row gets a new GUID and shares the date, employee, note,
                ' status, type and LinkID. With no matching transactions, nothing is inserted.
                If UCase(txtProjID.Text.Trim()) = "JOINT INV" Then
                    'Fill the Project IDs 
                    ls_sql = "SELECT ProjectID FROM TransactionTable WHERE TransactionInvNum='"
                    ls_sql = ls_sql & ls_LinkID & "' AND (PAYID IS NULL)"

                    Dim oCmd1 As New OleDbCommand
                    ' The session connection is passed without a cast, so the constructor receives
                    ' it through late binding.
                    oCmd1 = New OleDbCommand(ls_sql, Session("CnGlobal"))
                    dr = oCmd1.ExecuteReader
                    'Check if there are transactions for the Joint Invoice
                    Do While dr.Read()
                        Dim ls_NewJournalID As String = Guid.NewGuid.ToString

                        ' The text box is overwritten for each row so the shared insert text can
                        ' read it. After the loop it shows the last project read.
                        txtProjID.Text = dr("ProjectID") & ""
                        ls_sql = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_sql &= "LinkID,LastUpdated) VALUES("
                        If UCase(Session(("gs_DataProvider" & ""))) = "JET" Then
                            ls_sql = ls_sql & " {guid {" & ls_NewJournalID & "}},'"
                        Else
                            ls_sql = ls_sql & " '{" & ls_NewJournalID & "}','"
                        End If
                        ls_sql = ls_sql & txtProjID.Text.Trim.Replace("'", "''") & "',"

                        If UCase(Session(("gs_DataProvider" & ""))) = "SQL" Then
                            ls_sql = ls_sql & "'" & MakeUSDATE(CDate(ls_New), False) & "','"
                        Else
                            ls_sql = ls_sql & "#" & MakeUSDATE(CDate(ls_New), False) & "#,'"
                        End If
                        ls_sql = ls_sql & txtEmployee.Text.Trim.Replace("'", "''") & "','"
                        ls_sql = ls_sql & gf_CleanString(txtNewJournalNote.Text) & "',"
                        ls_sql = ls_sql & CType(chkNewJournalActive.Checked, Integer) & ","
                        ls_sql = ls_sql & CInt(ddJournalType.SelectedValue) & ",'"
                        ls_sql = ls_sql & ls_LinkID & "',"
                        If UCase(Session(("gs_DataProvider" & ""))) = "SQL" Then
                            ls_sql = ls_sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                        Else
                            ls_sql = ls_sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                        End If

                        gf_ExecuteQuery(CType(Session(("cnGlobal")), OleDbConnection), ls_sql)

                    Loop
                    ' The session JournalID is cleared because this path created several rows.
                    ' When a link ID is present, a later save of this entry reaches the rows
                    ' through the LinkID branch.
                    Session("ls_JournalID") = ""
                Else
                    ' The GUID is made here rather than by the database, so it can go into
                    ' ViewState and session at once for the next update.
                    Dim ls_NewJournalID As String = Guid.NewGuid.ToString
                    ls_sql = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                    ls_sql &= "LinkID,LastUpdated) VALUES("
                    If UCase(Session(("gs_DataProvider" & ""))) = "JET" Then
                        ls_sql = ls_sql & " {guid {" & ls_NewJournalID & "}},'"
                    Else
                        ls_sql = ls_sql & " '{" & ls_NewJournalID & "}','"
                    End If
                    ls_sql = ls_sql & txtProjID.Text.Trim.Replace("'", "''") & "',"

                    If UCase(Session(("gs_DataProvider" & ""))) = "SQL" Then
                        ls_sql = ls_sql & "'" & MakeUSDATE(CDate(ls_New), False) & "','"
                    Else
                        ls_sql = ls_sql & "#" & MakeUSDATE(CDate(ls_New), False) & "#,'"
                    End If
                    ls_sql = ls_sql & txtEmployee.Text.Trim.Replace("'", "''") & "','"
                    ls_sql = ls_sql & gf_CleanString(txtNewJournalNote.Text) & "',"
                    ls_sql = ls_sql & CType(chkNewJournalActive.Checked, Integer) & ","
                    ls_sql = ls_sql & CInt(ddJournalType.SelectedValue) & ",'"
                    ls_sql = ls_sql & ls_LinkID & "',"
                    If UCase(Session(("gs_DataProvider" & ""))) = "SQL" Then
                        ls_sql = ls_sql & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "')"
                    Else
                        ls_sql = ls_sql & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#)"
                    End If

                    gf_ExecuteQuery(CType(Session(("cnGlobal")), OleDbConnection), ls_sql)
                    WriteToEventLogFile(Session("gs_UserID").ToString, "Project Journal", "New", txtProjectID.Text)
                    Me.ViewState("fo_NewlyAddedUpdatedID") = ls_NewJournalID
                    Session("ls_JournalID") = ls_NewJournalID
                End If
                ' Set after either insert path, so the next save on this panel updates the row
                ' instead of inserting again. fp_refresh sets it back to False.
                fb_isNewUpdate = True
            End If
        Catch ex As Exception
            ' Rethrowing lets lnkSave_Click's handler show its save-error status text.
            Throw ex
        End Try
    End Sub

    'The event handler for the index changed event for the status Checkbox
    Protected Sub chkActiveJournals_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkActiveJournals.CheckedChanged
        ' The checkbox ID is never empty, so this refresh also saves the display settings.
        fp_refresh(CType(sender, CheckBox).ID.ToString)
    End Sub

End Class
End Namespace
