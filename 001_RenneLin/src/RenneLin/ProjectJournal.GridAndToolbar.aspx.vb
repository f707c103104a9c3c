Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Enables each image button and its link twin from session permission flags. A missing flag
    ''' converts to False. A value that cannot convert throws, and the empty Catch then leaves the
    ''' remaining buttons unchanged.
    ''' </summary>
    Private Sub fp_ImplementClientSecurity()
        Try


            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")

            cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")

            cmdpRINT.Enabled = Session("AllowPrint_ProjectJournal")
            lnkprint.Enabled = Session("AllowPrint_ProjectJournal")

            ' The save buttons on the new-journal panel follow the add-new permission, not the
            ' update permission.
            cmdNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNewJournalSave.Enabled = Session("AllowAddNew_ProjectJournal")

        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_SetCustomLabels()
        ' Column 4's header and the employee label change only when a custom employee label is
        ' set.
        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            grdProjectJournal.Columns(4).HeaderText = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
            lblEmployee.Text = CStr(Session("gs_Employee_CusLabels_0") & " ID:")
        End If
        lblProjectID.Text = CStr(Session("gs_Project_CusLabels_0") & " ID:")
        lblProjID.Text = CStr(Session("gs_Project_CusLabels_0") & " ID:")

        ' The item order is relied on by index elsewhere: 0 client, 1 client group, 2 employee, 3
        ' employee group, 4 project, 5 project group, 6 vendor label, 7 vendor group, 8 multiple
        ' projects.
        ddViewBy.Items.Clear()
        ddViewBy.Items.Add(Session("Client_CustomLabel"))
        ddViewBy.Items.Add(Session("Client_CustomLabel") & " Group")
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Employee_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0"))
        ddViewBy.Items.Add(Session("gs_Project_CusLabels_0") & " Group")
        ddViewBy.Items.Add(Session("VNDRCustonLabel"))
        ddViewBy.Items.Add(Session("VNDRCustonLabel") & " Group")
        ddViewBy.Items.Add("Multiple " & Session("gs_Project_CusLabels_0"))

    End Sub


    ''' <summary>
    ''' Counts matching journal rows to set the grid's total for paging, then loads the page through
    ''' fnGetQuery and gf_GetDataTable, sorts it and binds it. Selection-dependent buttons are
    ''' disabled because rebinding clears the selection. Any error shows one alert.
    ''' </summary>
    Sub fp_PopulateProjectJournalGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal NotAllRows As Boolean = False)
        Dim lstrQuery As String
        Dim li_count As Integer
        Dim lstrCommand As String
        Try


            ' Page 0 and the default both select the first page.
            If PageNumber = 0 Then
                grdProjectJournal.CurrentPageIndex = 0
            Else
                grdProjectJournal.CurrentPageIndex = PageNumber
            End If
            grdProjectJournal.PageSize = CInt(ddRows.SelectedValue)
            Dim lstrParams As New List(Of String)

            ' Runs on every grid load, so ProjectJournal rows whose LinkID matches the pattern
            ' '%{}' are removed each time before counting.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'")

            ' Only projects with status Main or Active count. Each view-by branch below completes
            ' this inner WHERE and closes the IN parenthesis.
            lstrQuery = "SELECT COUNT(*) FROM ProjectJournal Where ProjectID "
            lstrQuery &= "IN(SELECT ProjectID FROM Project WHERE (ProjectStatus = 'Main' OR ProjectStatus = 'Active') AND "

            ' Parameters are added in the same order as their "?" placeholders because OLE DB
            ' binds by position; every branch binds the txtProjectID text.
            If ddViewBy.SelectedIndex = 0 Then
                lstrQuery &= "ClientID=?) "
                lstrParams.Add(txtProjectID.Text.Trim)
            ElseIf ddViewBy.SelectedIndex = 1 Then
                lstrQuery &= "ClientID IN(SELECT ClientID FROM ClientGroupDetail WHERE CGID=?)) "
                lstrParams.Add(txtProjectID.Text.Trim)
            ElseIf ddViewBy.SelectedIndex = 2 Or ddViewBy.SelectedIndex = 6 Then
                lstrQuery &= "EmployeeID=?) "
                lstrParams.Add(txtProjectID.Text.Trim)
            ElseIf ddViewBy.SelectedIndex = 3 Or ddViewBy.SelectedIndex = 7 Then
                lstrQuery &= "EmployeeID IN(SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID=?)) "
                lstrParams.Add(txtProjectID.Text.Trim)
            ElseIf ddViewBy.SelectedIndex = 4 Then
                ' Project view matches the project itself. With child notes shown it also matches
                ' children, grandchildren and great-grandchildren through nested ParentProjectID
                ' lookups: four placeholders and four parameters.
                lstrQuery &= "(ProjectID=? "
                lstrParams.Add(txtProjectID.Text.Trim)
                If chkShowChildProjectNotes.Checked = True Then
                    lstrQuery &= " OR  ProjectID IN( "
                    lstrQuery &= "Select ProjectID  FROM Project  WHERE ParentProjectID  IN(SELECT ProjectID   FROM Project  WHERE ParentProjectID IN (SELECT projectid "
                    lstrQuery &= "FROM Project   WHERE project.[ParentProjectID]=?)) "
                    lstrParams.Add(txtProjectID.Text.Trim)
                    lstrQuery &= " OR  ParentProjectID IN (SELECT ProjectID  FROM Project"
                    lstrQuery &= " WHERE project.[ParentProjectID]=?) "
                    lstrParams.Add(txtProjectID.Text.Trim)
                    lstrQuery &= " OR  ParentProjectID=?) "
                    lstrParams.Add(txtProjectID.Text.Trim)
                    lstrQuery &= "))"
                Else
                    lstrQuery &= ")) "
                End If
            ElseIf ddViewBy.SelectedIndex = 5 Then
                lstrQuery &= "ProjectID IN(SELECT ProjectID FROM ProjectGroupDetail WHERE PGID=?)) "
                lstrParams.Add(txtProjectID.Text.Trim)
            ElseIf ddViewBy.SelectedIndex = 8 Then
                ' Multiple-projects view adds one placeholder per checked row, taking the project
                ' ID from cell 1. Three checked rows give "?, ?, ?, ", which is cut at the last
                ' comma. With none checked the list becomes '', which matches only an empty
                ' ProjectID.
                Dim str As String = ""
                Dim counter As Integer = 0
                For i As Integer = 0 To gridProjectList.Items.Count - 1
                    If CType(gridProjectList.Items(i).Cells(0).FindControl("chkSelect"), CheckBox).Checked Then
                        str += "?, "
                        lstrParams.Add(gridProjectList.Items(i).Cells(1).Text.Trim())
                        counter += 1
                    End If
                Next

                If counter = 0 Then
                    str = "''"
                Else
                    str = str.Substring(0, str.LastIndexOf(","))
                End If
                lstrQuery &= "ProjectID IN(" + str + " )) "
            End If
            ' fp_SetDate fills ls_tempdatefrom and ls_tempdateto, so it must run before they are
            ' read.
            fp_SetDate()
            Dim ldDateFrom As String = ls_tempdatefrom
            Dim ldDateTo As String = ls_tempdateto
            If UCase(Session("gs_DataProvider")) = "SQL" Then ' SQL
                lstrQuery &= " AND (ProjectJournal.JDate Between '" & ldDateFrom & "' And '" & ldDateTo & "') "
            Else
                lstrQuery &= " AND (ProjectJournal.JDate Between #" & ldDateFrom & "# And #" & ldDateTo & "# ) "
                '#28 Jul 2004#
            End If

            If chkActiveJournals.Checked Then
                lstrQuery &= " AND ProjectJournal.Status<>0"
            End If

            lstrQuery &= ";"

            Using MyCommand6 As New OleDb.OleDbCommand(lstrQuery, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            For Each lstrParam As String In lstrParams
                MyCommand6.Parameters.AddWithValue("?", lstrParam)
            Next
            ' A DBNull count is treated as 1.
            If Not IsDBNull(MyCommand6.ExecuteScalar) Then
                li_count = CInt(MyCommand6.ExecuteScalar)
            Else
                li_count = 1
            End If

            End Using

            ' The total count drives the pager, since the data source holds only the current page.
            grdProjectJournal.VirtualItemCount = li_count
            grdProjectJournal.Visible = True
            txtJournalNotes.Visible = True
            lblJournalNotes.Visible = True
            txtJournalNotes.Text = ""

            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False

            ' The last gf_GetDataTable argument is True only on the first page load and False on
            ' postbacks.
            lstrCommand = fnGetQuery()
            If Not Page.IsPostBack Then
                _journalTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), lstrCommand, PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
            Else
                _journalTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), lstrCommand, PageNumber, ddRows.SelectedValue, fs_MaxRecords, False)
            End If
            Dim dv As DataView = _journalTable.DefaultView

            ' The default order is newest LastUpdated first. Once a sort field is set, each
            ' repopulate flips bToggle, so successive calls alternate DESC and ASC, including
            ' calls made by paging.
            dv.Sort = "LastUpdated DESC"
            If sortField <> "" Then
                dv.Sort = ""
                If bToggle = True Then
                    dv.Sort = sortField & " DESC "
                Else
                    dv.Sort = sortField & " ASC "
                End If
                bToggle = Not bToggle
            End If

            grdProjectJournal.DataSource = dv
            grdProjectJournal.DataBind()

        Catch ex As Exception
            Alert.Show("Error occured while trying to load data")
        Finally
            lstrCommand = Nothing
            lstrQuery = Nothing
            li_count = Nothing
        End Try
    End Sub

    Protected Sub gridProjectJournal_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdProjectJournal.ItemDataBound

    End Sub

    ''' <summary>
    ''' Reloads the requested page and clears the selection, because the rebound rows are different
    ''' ones.
    ''' </summary>
    Private Sub grdProjectJournal_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles grdProjectJournal.PageIndexChanged
        Try
            grdProjectJournal.CurrentPageIndex = e.NewPageIndex
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            grdProjectJournal.SelectedIndex = -1
        Catch
        End Try
    End Sub
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        Try
            ' The drop-down's own ID is passed on to fp_refresh.
            fp_refresh(CType(sender, DropDownList).ID.ToString())

        Catch
        End Try
    End Sub

    Private Sub grdProjectJournal_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdProjectJournal.SortCommand
        Try
            sortField = e.SortExpression
            fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            grdProjectJournal.SelectedIndex = -1
        Catch ex As Exception
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the value converts to True; DBNull and values that cannot convert
    ''' give False.
    ''' </summary>
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        Try
            If IsDBNull(objParam) Then Return False
            Return CBool(objParam)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Selecting a row re-enables actions by permission and loads its note from cell 2 (a blank
    ''' cell renders as "&amp;nbsp;"), its active flag and its attachment count, and switches to
    ''' edit mode. Any failure disables delete and save.
    ''' </summary>
    Private Sub grdProjectJournal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdProjectJournal.SelectedIndexChanged
        Try
            cmdDelete.Enabled = Session("AllowDelete_ProjectJournal")
            lnkDelete.Enabled = Session("AllowDelete_ProjectJournal")

            cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
            lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")

            cmdNew.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkNew.Enabled = Session("AllowAddNew_ProjectJournal")

            txtJournalNotes.Text = IIf(grdProjectJournal.SelectedItem.Cells(2).Text.Trim = "&nbsp;", "", CRTF2Text(grdProjectJournal.SelectedItem.Cells(2).Text.Trim))

            chkEditJournalActive.Checked = CType(grdProjectJournal.SelectedItem.FindControl("chkActive"), CheckBox).Checked

            Dim lscount As String
            Dim LinkedFiles As Integer

            ' The attachment count text for the journal ID in cell 1 becomes the tooltip on both
            ' link-file buttons.
            lscount = gf_GetLinkFilesCount(FileAttachmentEntryType.ProjectJournal, grdProjectJournal.SelectedItem.Cells(1).Text, LinkedFiles)
            cmdLinkFile.ToolTip = lscount
            lnkLinkFile.ToolTip = lscount


            txtJournalNotes.Focus()

            fb_isNew = False
            fb_isNewUpdate = False

        Catch ex As Exception
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End Try
    End Sub
    ''' <summary>
    ''' Returns the index of the first of grdpagesize rows whose cell 1 equals JournalID. If none
    ''' matches, the function's default return value 0 is used.
    ''' </summary>
    Function fp_setSelectedIndex(ByVal grdpagesize As Integer, ByVal JournalID As String) As Integer
        For iCount As Integer = 0 To grdpagesize - 1
            If JournalID = grdProjectJournal.Items(iCount).Cells(1).Text Then
                fp_setSelectedIndex = iCount
                Exit Function
            End If
        Next
    End Function
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ' Both "new" buttons preset the journal type to index 3 before opening the new-journal
        ' panel.
        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub

    ''' <summary>
    ''' Swaps the grid for the new-journal panel, fills the defaults (current user, today's date)
    ''' and sets new mode so the next save inserts.
    ''' </summary>
    Private Sub fp_ClickNew()
        Try
            pnlNewProjJoornal.Visible = True
            grdProjectJournal.Visible = False
            pnlProjJournal1.Visible = False
            pnlNewProjJoornal.Style("left") = "8px"
            pnlNewProjJoornal.Style("top") = "5px"
            cmdNewLinkFile.Enabled = False
            lnkNewLinkFile.Enabled = False

            cmdSave.Enabled = Session("AllowAddNew_ProjectJournal")
            lnkSave.Enabled = Session("AllowAddNew_ProjectJournal")
            ' SelectedValue is the item text built from the custom labels, so the project ID is
            ' copied only when the project label reads "Project".
            If ddViewBy.SelectedValue.ToUpper = "PROJECT" Then
                txtProjID.Text = txtProjectID.Text.Trim
            End If

            txtNewJournalNote.Text = ""
            txtProjID.Focus()
            txtEmployee.Text = Session("gs_UserID").ToString
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            ' Setting a DropDownList SelectedValue that is not in its items throws, so the year
            ' helper runs before the year is selected.
            gf_HandleMissingComboItem(cmbYear, Today.Year)
            cmbYear.SelectedValue = Today.Year
            fb_isNew = True
            fb_isNewUpdate = False
            lstReporttypes.Visible = False


        Catch ex As Exception

        End Try
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ddJournalType.SelectedIndex = 3
        fp_ClickNew()
    End Sub

    Private Sub fp_NavigateToHome()
        ' When PJOpenedFrom is set, the flag is cleared and the client navigator is called with
        ' true; otherwise it is called with no argument.
        If Session("PJOpenedFrom") Is Nothing = False Then
            Session.Remove("PJOpenedFrom")

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
        End If
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Display settings are saved before navigating away.
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_SaveDisplaySettings()
        fp_NavigateToHome()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub
    ''' <summary>
    ''' Deletes the selected journal by the JournalID in cell 1. Only status 0 reloads the grid and
    ''' clears the selection. The event log entry is written whatever the status, but not when an
    ''' exception occurs.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim iRecordStatus As Short = 0
        Try
            iRecordStatus = gf_DeleteRecord(grdProjectJournal.SelectedItem.Cells(1).Text, "JournalID", "ProjectJournal", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If iRecordStatus = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
                fp_PopulateProjectJournalGrid()
                grdProjectJournal.SelectedIndex = -1
            End If
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Project Journal", "Delete", txtProjectID.Text)
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error occured while trying to delete  data';</script>")
        End Try
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If grdProjectJournal.SelectedIndex <> -1 Then
            fp_DeleteCP()
        End If
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        fp_PrintReport()
    End Sub

    Private Sub fp_PrintReport(Optional ByVal ls_report As String = "")

        ' Needs a project ID unless the multiple-projects view is active.
        If txtProjectID.Text.Trim = "" And Not (ddViewBy.SelectedIndex = 8) Then
        Else
            If ls_report = "" Then ls_report = lstReporttypes.SelectedValue.Trim
            Session("ProjJourProjectID") = txtProjectID.Text.Trim

            ' The append-formula flag is set only for the single-project view.
            If ddViewBy.SelectedIndex = 4 Then
                Session("ProjJour_AppendFormula") = True
            Else
                Session("ProjJour_AppendFormula") = False
            End If

            ' Works as a toggle: the first click shows the report list, and the next click opens
            ' the selected report and hides it again.
            If lstReporttypes.Visible = True Then
                gp_OpenReport(ls_report, Session, Page, True, False)
            End If

            lstReporttypes.Visible = Not lstReporttypes.Visible
        End If
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click

    End Sub

    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click

    End Sub

    ''' <summary>
    ''' The note is validated from the new-journal box or the edit box depending on fb_isNew. An
    ''' existing selected row is saved with True and the grid reloads. A new journal already saved
    ''' once (fb_isNewUpdate) is saved with True. A first save of a new journal passes False.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        Try

            If If(fb_isNew, txtNewJournalNote, txtJournalNotes).Text.Trim = "" Then
                Alert.Show("Journal Note is required field")
                Exit Sub
            End If

            If fb_isNew = False Then
                If grdProjectJournal.SelectedIndex <> -1 Then
                    fp_SaveRecord(True)
                    grdProjectJournal.SelectedIndex = -1
                    fp_PopulateProjectJournalGrid()
                End If
            ElseIf fb_isNewUpdate = True Then
                cmdSave.Enabled = Session("AllowUpdate_ProjectJournal")
                lnkSave.Enabled = Session("AllowUpdate_ProjectJournal")
                fp_SaveRecord(True)
            Else
                fp_SaveRecord(False)
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error occured while trying to save data';</script>")
        End Try
    End Sub

End Class
End Namespace
