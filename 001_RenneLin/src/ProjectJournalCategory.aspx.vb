Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.OleDb

Partial Class Project_ProjectJournalCategory
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Request entry point. When Session("ID") does not match the current SessionID, or the
    ''' page-level flag is False, the page writes a message and Response.End stops the request, so
    ''' nothing below runs. Only the first, non-postback request loads permissions and binds the
    ''' grid; postbacks leave binding to the grid event handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_ProjectJournalCategory") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Order matters: fp_getUserSecurity sets the giPJG_ session flags that
        ' fp_ImplementSecurities reads, and both run before the first bind so footer and column
        ' visibility are settled before rows are created.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ImplementSecurities()
            fp_FillGridJournal()
        End If
    End Sub

    ''' <summary>
    ''' Binds one page of non-system journal types (IsSystemType &lt;&gt; -1), 15 rows per page, and
    ''' sets VirtualItemCount from a separate COUNT so the pager knows the total. For example, 40
    ''' matching rows give pages 0, 1 and 2 holding 15, 15 and 10 rows. pOrderBy is appended as is,
    ''' so callers pass either a column name or a column name followed by ASC or DESC.
    ''' </summary>
    Private Sub fp_FillGridJournal(Optional ByVal PageNumber As Integer = 0, Optional ByVal pOrderBy As String = "JType")

        Dim dt_Journal As DataTable
        Dim lsSQLStmt As String

        dt_Journal = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "Select * from ProjectJournaltype where IsSystemType <> -1 order by " & pOrderBy, CShort(PageNumber), 15, Session("MaximumRecords"), False)
        lsSQLStmt = "SELECT count(JTypeID) " & "FROM ProjectJournaltype where IsSystemType <> -1"
        Dim lvCount As Object = gf_ExecuteQueryScalar(lsSQLStmt, Session("cnGlobal"))
        ' An empty scalar result is treated as zero rows, so the pager shows no extra pages.
        If lvCount <> "" Then
            gridJournalCategory.VirtualItemCount = CInt(lvCount)
        Else
            gridJournalCategory.VirtualItemCount = 0
        End If

        gridJournalCategory.DataSource = dt_Journal
        gridJournalCategory.DataBind()
        ' Saved after binding so later handlers can rebind with the same sort through
        ' ViewState("OrderBy").
        ViewState("OrderBy") = pOrderBy
    End Sub

    ''' <summary>
    ''' Leaves edit mode and brings the add footer back according to the user's add permission,
    ''' because EditCommand hides the footer.
    ''' </summary>
    Protected Sub gridJournalCategory_CancelCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.CancelCommand
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' A category can be deleted only when no ProjectJournal row uses its JType. Otherwise the user
    ''' is told to mark it inactive, and the grid is left as it is.
    ''' </summary>
    Protected Sub gridJournalCategory_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridJournalCategory.DeleteCommand
        Try
            Dim llJournalCount As Object
            Dim llJType As Object
            Dim lsSQL As String

            ' JType comes from a label in the row and goes into the count query as a bare number.
            llJType = CType(e.Item.FindControl("JType"), Label).Text
            lsSQL = "SELECT COUNT(*) FROM ProjectJournal WHERE JType = " & llJType & ";"
            llJournalCount = gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
            If llJournalCount > 0 Then
                Alert.Show("Categories used in Journal cannot be deleted, you may make them inactive.")
                Exit Sub
            End If

            Dim JTypeID As String = ""
            JTypeID = CType(e.Item.FindControl("lblJTypeID"), Label).Text
            ' The row is removed by its JTypeID. JType is only used above for the usage check.
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "DELETE FROM ProjectJournaltype WHERE JTypeID IN('" & JTypeID & "')")
            Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Conformation Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry deleted successfully.'); </script>")

            gridJournalCategory.EditItemIndex = -1
            gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")
            ' When the deleted row was the only one on its page, the grid returns to page 0. For
            ' example, with 16 rows the second page holds one row; after the delete, 15 rows fit
            ' on one page, so index 1 would point past the end.
            If gridJournalCategory.Items.Count = 1 Then
                gridJournalCategory.CurrentPageIndex = 0
            End If
            fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The footer is hidden so that an add row and an edit row are never open at the same time.
    ''' </summary>
    Protected Sub gridJournalCategory_EditCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.EditCommand
        gridJournalCategory.ShowFooter = False
        gridJournalCategory.EditItemIndex = e.Item.ItemIndex
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    ''' <summary>
    ''' ItemCommand fires for every grid command, including Edit, Delete and Sort. doInsert ignores
    ''' everything except CommandName "Insert".
    ''' </summary>
    Protected Sub gridJournalCategory_ItemCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.ItemCommand
        Call doInsert(source, e)
    End Sub

    ''' <summary>
    ''' Applies to data rows only (item, alternating and edit). Rows whose IsSystemType label reads
    ''' "-1" get cells 3, 5 and 6 disabled, and their built-in descriptions are swapped for the
    ''' custom labels held in session. Other rows get their inactive checkbox, a delete confirmation
    ''' prompt, and a delete cell enabled according to the delete permission.
    ''' </summary>
    Protected Sub gridJournalCategory_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridJournalCategory.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If CType(e.Item.FindControl("IsSystemType"), Label).Text = "-1" Then
                e.Item.Cells.Item(3).Enabled = False
                e.Item.Cells.Item(5).Enabled = False
                e.Item.Cells.Item(6).Enabled = False
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Time Entry" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("TECustomLabel")
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Expense Log" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("ELCustomLabel")
                End If
                If CType(e.Item.FindControl("lblJournalDescription"), Label).Text = "Vendor Bill" Then
                    CType(e.Item.FindControl("lblJournalDescription"), Label).Text = Session("VNDRCustonLabel") & " Bill"
                End If
            Else
                ' Only the text "0" leaves the box unchecked. Any other stored value, such as the
                ' -1 written by CInt(True), shows as inactive.
                If CType(e.Item.FindControl("lblisInActive"), Label).Text = "0" Then
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = False
                Else
                    CType(e.Item.FindControl("chkInActive"), CheckBox).Checked = True
                End If
                CType(e.Item.FindControl("imgDeleteButton"), ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
                e.Item.Cells(6).Enabled = Session("giPJG_AllowDelete")
            End If
        End If


        Select Case e.Item.ItemType
            Case ListItemType.Footer
                ' The footer text box ClientID is kept in ViewState("PJCSetFocus"); the print
                ' handlers overwrite it with "DoNotFocus".
                ViewState("PJCSetFocus") = CType(e.Item.FindControl("txtNewDescription"), TextBox).ClientID
        End Select
    End Sub

    ''' <summary>
    ''' Adds a category from the footer row. A blank description is rejected, and so is a
    ''' description that already exists; the duplicate check runs on the trimmed text with
    ''' apostrophes doubled. The new row gets a fresh GUID JTypeID, JType set to the current maximum
    ''' plus one, isSystemType 0, and a UTC LastUpdated.
    ''' </summary>
    Sub doInsert(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)

        If e.CommandName <> "Insert" Then
            Exit Sub
        End If

        Dim sDescription As String = CType(e.Item.FindControl("txtNewDescription"), TextBox).Text
        Dim isInActive As Object = CType(e.Item.FindControl("chkNewInActive"), CheckBox).Checked
        ' The GUID is written inside braces: as a {guid {...}} literal for the JET provider and as
        ' a quoted string for the others.
        Dim lsJTypeID As String = Guid.NewGuid.ToString
        Dim lsSQLStmt As String = ""

        If sDescription.Trim <> "" Then

            Try

                Dim lvCount As Object = gf_ExecuteQueryScalar("SELECT COUNT(JTypeID) " & "FROM ProjectJournaltype WHERE Description='" & Trim(sDescription).Replace("'", "''") & "';", Session("cnGlobal"))
                ' A count of "0" or an empty result both mean there is no duplicate.
                If lvCount <> "0" And lvCount <> "" Then
                    Alert.Show(sDescription & " already exists.")
                    Exit Sub
                End If

                Dim JType As Object
                JType = gf_ExecuteQueryScalar("SELECT MAX(JType) FROM ProjectJournaltype;", Session("cnGlobal"))

                lsSQLStmt = "INSERT INTO ProjectJournaltype (JTypeID,JType,Description,isInActive,isSystemType,LastUpdated)"
                lsSQLStmt = lsSQLStmt & " VALUES("
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQLStmt = lsSQLStmt & " {guid {" & lsJTypeID & "}}, "
                Else
                    lsSQLStmt = lsSQLStmt & " '{" & lsJTypeID & "}', "
                End If
                ' VB evaluates + before &, so the number is computed before it is appended. For
                ' example, a MAX(JType) of 7 writes 8.
                lsSQLStmt = lsSQLStmt & CInt(JType) + 1 & ", '"
                lsSQLStmt = lsSQLStmt & gf_CleanString(sDescription) & "',"
                ' CInt(True) is -1 and CInt(False) is 0, so an inactive row is stored as -1.
                lsSQLStmt = lsSQLStmt & CInt(isInActive) & ","
                lsSQLStmt = lsSQLStmt & "0" & ","
                ' Date literals are quoted for the SQL provider and wrapped in # for every other
                ' provider.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lsSQLStmt = lsSQLStmt & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "')"
                Else
                    lsSQLStmt = lsSQLStmt & "#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#)"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQLStmt)

                ' ShowFooter is not changed here, so the add row stays open for the next entry.
                gridJournalCategory.EditItemIndex = -1
                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Entry saved successfully.','MID'); </script>")
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try
        Else
            Alert.Show("Please enter Description.")
        End If
    End Sub

    Protected Sub gridJournalCategory_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridJournalCategory.PageIndexChanged
        Try
            ' The new page index is set before rebinding, and the current sort order is kept.
            gridJournalCategory.CurrentPageIndex = e.NewPageIndex
            fp_FillGridJournal(e.NewPageIndex, ViewState("OrderBy"))
            gridJournalCategory.SelectedIndex = -1
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips the direction, and clicking a new column starts at ASC.
    ''' For example, Description gives "Description ASC", Description again gives "Description
    ''' DESC", then JType gives "JType ASC". The current page index is kept.
    ''' </summary>
    Protected Sub gridJournalCategory_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridJournalCategory.SortCommand
        Dim lsOrderBy As String = ""

        If ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString Then
            If ViewState("fs_LastSortOrder_PJC") = "ASC" Then
                lsOrderBy = e.SortExpression.ToString & " DESC"
                ViewState("fs_LastSortOrder_PJC") = "DESC"
            Else
                lsOrderBy = e.SortExpression.ToString & " ASC"
                ViewState("fs_LastSortOrder_PJC") = "ASC"
            End If
        Else
            lsOrderBy = e.SortExpression.ToString & " ASC"
            ViewState("fs_LastSortField_PJC") = e.SortExpression.ToString
            ViewState("fs_LastSortOrder_PJC") = "ASC"
        End If
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, lsOrderBy)
    End Sub

    Protected Sub gridJournalCategory_UpdateCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridJournalCategory.UpdateCommand

        Dim sDescription As String = CType(e.Item.FindControl("txtEditDescription"), TextBox).Text
        Dim isInActive As Object = CType(e.Item.FindControl("chkInActive"), CheckBox).Checked
        Dim lsJTypeID As String = CType(e.Item.FindControl("lblJTypeID"), Label).Text
        Dim lsSQLStmt As String = ""

        If sDescription.Trim <> "" Then

            Try
                ' The duplicate check skips the row being edited (JTypeID <>), so saving an
                ' unchanged description is not flagged as a duplicate.
                lsSQLStmt = "SELECT COUNT(JTypeID) " & "FROM ProjectJournaltype WHERE Description='" & Trim(sDescription).Replace("'", "''") & "' and JTypeID <>"

                ' The key is wrapped the same way as on insert: a guid literal for JET, a quoted
                ' braced string otherwise.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQLStmt = lsSQLStmt & "{guid {" & lsJTypeID & "}};"
                Else
                    lsSQLStmt = lsSQLStmt & "'{" & lsJTypeID & "}';"
                End If

                Dim lvCount As Object = gf_ExecuteQueryScalar(lsSQLStmt, Session("cnGlobal"))
                If lvCount <> "0" And lvCount <> "" Then
                    Alert.Show("You have entered a duplicate Description. Description must be a unique value.")
                    Exit Sub
                End If

                lsSQLStmt = "UPDATE ProjectJournaltype SET"
                lsSQLStmt = lsSQLStmt & " Description='" & gf_CleanString(sDescription) & "'"
                lsSQLStmt = lsSQLStmt & ", isInActive=" & CInt(isInActive)

                ' On this statement the provider choice is made by testing for "JET", not "SQL";
                ' the date delimiter and the key form change together.
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    lsSQLStmt = lsSQLStmt & ", LastUpdated =#" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#"
                    lsSQLStmt = lsSQLStmt & " WHERE (JTypeID = {guid {" & lsJTypeID & "}})"
                Else
                    lsSQLStmt = lsSQLStmt & ", LastUpdated ='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    lsSQLStmt = lsSQLStmt & " WHERE (JTypeID = '{" & lsJTypeID & "}')"
                End If

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), lsSQLStmt)

                ' After the update the grid leaves edit mode and the footer returns according to
                ' the add permission, mirroring CancelCommand.
                gridJournalCategory.EditItemIndex = -1
                gridJournalCategory.ShowFooter = Session("giPJG_AllowAdd")
                fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project_ProjectJournalCategory), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully.'); </script>")
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try
        Else
            Alert.Show("Please enter Description.")
        End If
    End Sub

    Protected Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    ''' <summary>
    ''' All four permissions start as True, and the five slots start at 1, so anything missing from
    ''' the settings string counts as allowed. The stored values only take effect when security is
    ''' switched on and the user is not "SUPERVISOR".
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim laSec(4) As Byte
        Dim lsSec As String = ""
        Dim i As Int16 = 0

        Session("giPJG_AllowRead") = True
        Session("giPJG_AllowAdd") = True
        Session("giPJG_AllowUpdate") = True
        Session("giPJG_AllowDelete") = True

        For i = 0 To 4
            laSec(i) = "1"
        Next i

        'Read Security Settings from DB
        lsSec = gf_GetSecuritySettings(48, Session("gs_UserID"), Session("cnGlobal"), True)

        ' Empty fields become 1. Three passes are needed because Replace does not match
        ' overlapping pairs. For example, "|||" becomes "|1||" after the first pass and "|1|1|"
        ' after the second.
        lsSec = lsSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        Dim llI As Int16
        ' The loop reads one character at each even position, assuming single-character values
        ' separated by "|". For example, "1|0|1|1" fills slots 0 to 3 with 1, 0, 1, 1. A character
        ' that does not convert to Byte, or an index past slot 4, raises an error that the empty
        ' Catch swallows, so that slot keeps its default.
        For i = 0 To Len(Trim(lsSec)) - 1 Step 2
            Try
                laSec(llI) = lsSec.Substring(i, 1)
            Catch
            End Try
            llI += 1
        Next i


        ' Only the first four slots are checked: read, add, update and delete.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then   'Make sure Security is activated

            If laSec(0) = 0 Then
                Session("giPJG_AllowRead") = False
            End If

            If laSec(1) = 0 Then
                Session("giPJG_AllowAdd") = False
            End If

            If laSec(2) = 0 Then
                Session("giPJG_AllowUpdate") = False
            End If

            If laSec(3) = 0 Then
                Session("giPJG_AllowDelete") = False
            End If

        End If

    End Function

    ''' <summary>
    ''' Without read permission the request ends here. Without add permission both "new" controls
    ''' and the footer are disabled. Without update permission grid column 5 is hidden, and the new
    ''' controls are set again from the add flag.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giPJG_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giPJG_AllowAdd") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            gridJournalCategory.ShowFooter = False
        End If

        If Session("giPJG_AllowUpdate") = False Then
            cmdNew.Enabled = Session("giPJG_AllowAdd")
            lnkNew.Enabled = Session("giPJG_AllowAdd")
            gridJournalCategory.Columns(5).Visible = False
        End If

    End Sub

    Protected Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        gridJournalCategory.EditItemIndex = -1
        gridJournalCategory.ShowFooter = True
        fp_FillGridJournal(gridJournalCategory.CurrentPageIndex, ViewState("OrderBy"))
    End Sub

    ''' <summary>
    ''' Runs on every request. The close controls navigate to ProjectJournal.aspx on the client, and
    ''' cmdClose's "return false" stops its postback.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        cmdClose.Attributes.Add("onclick", "Javascript:window.location='" & "ProjectJournal.aspx" & "';return false;")
        lnkClose.Attributes.Add("href", "Javascript:window.location='" & "ProjectJournal.aspx" & "';")
    End Sub

    Protected Sub cmdPrint_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrint.Click
        ' Set after the report opens, this value replaces the footer ClientID stored during
        ' binding.
        Call gp_OpenReport("Project Journal Category", Session, Me.Page, True, False)
        ViewState("PJCSetFocus") = "DoNotFocus"
    End Sub

    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        Call gp_OpenReport("Project Journal Category", Session, Me.Page, True, False)
        ViewState("PJCSetFocus") = "DoNotFocus"
    End Sub
End Class
