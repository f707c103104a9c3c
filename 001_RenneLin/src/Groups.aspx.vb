Imports System.Data.OleDb

''' <summary>
''' The VWBY query-string value picks which kind of group the page maintains (client, employee,
''' vendor, project, activity or expense). The Select Case blocks below map that value to a table,
''' key column, labels, help page and permissions.
''' </summary>
Public Class Groups
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the table that BindGrid last loaded, but only for the current request. Each postback
    ''' gets a new page instance, so the sort handler reads the copy cached in Session("GrpsDtable")
    ''' instead.
    ''' </summary>
    Private dt As New DataTable


#Region "Page Events"
    ''' <summary>
    ''' On first load, security flags are written into Session before fp_ImlementSecurities and
    ''' fp_NewGroups read them. The grid is also bound before the form is reset to add mode.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session value "ID" must equal the current SessionID. Otherwise the expiry message is
        ' written and Response.End stops the request, so no later handler runs.
        If Session("ID") <> Session.SessionID Then
            Response.Write(ControlHoursChecker.gs_SessionExpireMessageRoot)
            Response.End()
        End If

        fp_CheckPageTitle()
        If Not Page.IsPostBack Then
            ' Clears the close flag set by cmdClose_Click and the parent page set by fp_BindGrid,
            ' so each first load starts without stale values.
            Session("FrmGroups") = Nothing
            Session("ParentPageGroups") = Nothing

            fp_getUserSecurity(CStr(Session("gs_UserID")))
            fp_ImlementSecurities()
            fp_BindGrid()
            ' Seeds the toggle used by gridActivity_SortCommand. With "ASC" stored, the first
            ' header click sorts descending.
            Session("Grps_LastSortOrder") = "ASC"
            fp_NewGroups()
            fp_setControlAttributes()

        End If

    End Sub

    ''' <summary>
    ''' Sets the title from the custom label kept in Session for the chosen group kind. An unknown
    ''' or missing VWBY leaves the title unchanged and the name limit at 35 characters.
    ''' </summary>
    Sub fp_CheckPageTitle()
        Try
            txtGrpName.MaxLength = 35
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    Page.Title = Session("Client_CustomLabel") & " Groups"
                    lblTitle.Text = CStr(Session("Client_CustomLabel") & " Groups")
                Case "Employee"
                    Page.Title = Session("gs_Employee_CusLabels_0") & " Groups"
                    lblTitle.Text = CStr(Session("gs_Employee_CusLabels_0") & " Groups")
                Case "Vendor"
                    Page.Title = Session("VNDRCustonLabel") & " Groups"
                    lblTitle.Text = CStr(Session("VNDRCustonLabel") & " Groups")
                Case "Project"
                    Page.Title = Session("gs_Project_CusLabels_0") & " Groups"
                    lblTitle.Text = CStr(Session("gs_Project_CusLabels_0") & " Groups")
                Case "Activity"
                    ' Activity groups allow longer names: 50 characters instead of the default 35
                    ' set above.
                    txtGrpName.MaxLength = 50
                    Page.Title = Session("Activity_CustomLabel") & " Groups"
                    lblTitle.Text = CStr(Session("Activity_CustomLabel") & " Groups")
                Case "Expense"
                    Page.Title = Session("EC_CustomLabel") & " Groups"
                    lblTitle.Text = CStr(Session("EC_CustomLabel") & " Groups")
            End Select

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the list query for the chosen kind and keeps it in Session("GSQLQ"), so save, update,
    ''' delete and cancel can rebind the grid with the same query. Each query aliases its key and
    ''' name columns to GID and GNAME, so one set of grid columns fits all six tables.
    ''' </summary>
    Sub fp_BindGrid()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    Session("GSQLQ") = "SELECT CGID AS GID,CGNAME AS GNAME,IsInActive from ClientGroup ;"
                    BindGrid(CStr(Session("GSQLQ")))
                    Session("ParentPageGroups") = "Client/ClientGroup.aspx"
                Case "Employee"
                    ' Employee and vendor groups share the EmployeeGroup table. They differ only
                    ' by IsVendorGroup: 0 for employee groups, -1 for vendor groups.
                    Session("GSQLQ") = "SELECT EGID AS GID,EGNAME AS GNAME,IsInActive from EmployeeGroup where IsVendorGroup=0;"
                    BindGrid(CStr(Session("GSQLQ")))
                    Session("ParentPageGroups") = "Employee/EmployeeGroup.aspx"
                Case "Vendor"
                    Session("GSQLQ") = "SELECT EGID AS GID,EGNAME AS GNAME,IsInActive from EmployeeGroup where IsVendorGroup=-1;"
                    BindGrid(CStr(Session("GSQLQ")))
                    Session("ParentPageGroups") = "Vendor/VendorGroup.aspx"
                Case "Project"
                    Session("GSQLQ") = "SELECT PGID AS GID,PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                    BindGrid(CStr(Session("GSQLQ")))
                    Session("ParentPageGroups") = "Project/ProjectGroup.aspx"
                Case "Activity"
                    Session("GSQLQ") = "SELECT AGID AS GID,AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                    BindGrid(CStr(Session("GSQLQ")))
                    Session("ParentPageGroups") = "Activity/ActivityGroup.aspx"
                Case "Expense"
                    Session("GSQLQ") = "SELECT XGID AS GID,XGNAME AS GNAME,IsInActive from ExpenseGroup ;"
                    BindGrid(CStr(Session("GSQLQ")))
                    Session("ParentPageGroups") = "ExpenseGroup.aspx"
            End Select

        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_SetBrowserCompatabilitySettings()
    End Sub

    ''' <summary>
    ''' Wires client-side script to buttons and textboxes. The help onclick ends with "return false"
    ''' so the help image opens help without posting back.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        Select Case Request.QueryString("VWBY")
            Case "Client"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_client_group.htm',true);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_client_group.htm',true);")
            Case "Employee"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_employee_group.htm',true);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_employee_group.htm',true);")
            Case "Vendor"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_vendor_group.htm',true);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_vendor_group.htm',true);")
            Case "Project"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_project_group.htm',true);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_project_group.htm',true);")
            Case "Activity"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_activity_group.htm',true);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_activity_group.htm',true);")
            Case "Expense"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_expense_group.htm',true);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_expense_group.htm',true);")

        End Select


        ' Swaps each image button between its normal and glow image while the pointer is over it.
        cmdClose.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/closeglow.gif')")
        cmdClose.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/close.gif')")

        cmdNew.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/newglow.gif')")
        cmdNew.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/new.gif')")

        cmdSave.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/saveglow.gif')")
        cmdSave.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/save.gif')")

        cmdUpdate.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/updateglow.gif')")
        cmdUpdate.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/update.gif')")

        cmdDelete.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/deleteglow.gif')")
        cmdDelete.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/delete.gif')")

        cmdHelp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/helpglow.gif')")
        cmdHelp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/help.gif')")

        cmdCancel.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Buttons/cancelglow.gif')")
        cmdCancel.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'images/Buttons/cancel.gif')")

        ' Runs client-side cleanup on the ID and name fields and limits ID keystrokes to letters
        ' and digits. This only shapes browser input; the server code still trims the values
        ' itself.
        txtGrpID.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtGrpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtGrpName.Attributes.Add("onblur", "javascript:CleanString(this)")
    End Sub

#End Region

#Region "User Defined Functions"


    ''' <summary>
    ''' Applies the flags set by fp_getUserSecurity. Without read permission the page stops with the
    ''' permission message; each other denied permission disables its buttons. SetGridEditMode calls
    ''' this again after enabling buttons, so denied actions stay off.
    ''' </summary>
    Private Sub fp_ImlementSecurities()

        If Session("Groups_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        If Session("Groups_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False

        End If
        If Session("Groups_AllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If
        If Session("Groups_AllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False

        End If
    End Sub

    ''' <summary>
    ''' Starts with every permission granted, then lets fp_GetSecurity clear some. The module number
    ''' and the four positions (read, update, delete, add) depend on the kind: client groups use
    ''' positions 4 to 7, the others 5 to 8. An unknown VWBY leaves everything granted.
    ''' </summary>
    Private Function fp_getUserSecurity(ByVal UID As String) As Boolean

        Session("Groups_AllowRead") = True
        Session("Groups_AllowUpdate") = True
        Session("Groups_AllowDelete") = True
        Session("Groups_AllowAddNew") = True
        Session("Groups_AllowPrint") = True

        Select Case Request.QueryString("VWBY")
            Case "Client"
                fp_GetSecurity(6, 4, 5, 6, 7)
            Case "Employee"
                fp_GetSecurity(9, 5, 6, 7, 8)
            Case "Vendor"
                fp_GetSecurity(29, 5, 6, 7, 8)
            Case "Project"
                fp_GetSecurity(16, 5, 6, 7, 8)
            Case "Activity"
                fp_GetSecurity(1, 5, 6, 7, 8)
            Case "Expense"
                fp_GetSecurity(21, 5, 6, 7, 8)
        End Select

    End Function

    ''' <summary>
    ''' Reads the user's security string for one module and turns it into 21 one-digit flags, where
    ''' 1 allows and 0 denies. The four requested positions clear Session permissions only when
    ''' gb_SecurityOn is True.
    ''' </summary>
    Sub fp_GetSecurity(ByVal ModID As Integer, ByVal SecBit1 As Short, ByVal SecBit2 As Short, ByVal SecBit3 As Short, ByVal SecBit4 As Short)
        Dim strSecurity As String

        Dim SecurityBytes(20) As Byte
        Dim i, P As Short

        ' Every flag defaults to 1, so positions the string does not reach count as allowed.
        For i = 0 To 20
            SecurityBytes(i) = CByte("1")
        Next

        strSecurity = ControlHoursChecker.gf_GetSecuritySettings(ModID, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True)

        ' Fills empty pipe-separated fields with 1. Several passes are needed because one Replace
        ' only half fills a run of empties: "0|||1" becomes "0|1||1" after the first pass and
        ' "0|1|1|1" after the second.
        strSecurity = (strSecurity.Replace("||", "|1|")).Replace("||", "|1|").Replace("||", "|1|")

        P = 0
        ' Steps by two to read one character per field, which assumes single-digit values with one
        ' separator. For example, "1|0|1" yields flags 1, 0 and 1 at positions 0, 1 and 2.
        For i = 0 To Len(Trim(strSecurity)) - 1 Step 2
            Try
                ' An index past 20 throws here and in the next Try, and both exceptions are
                ' swallowed, so extra fields are ignored.
                SecurityBytes(P) = CByte("1")  'Set each security bit to true, by default
            Catch ex As Exception
            End Try
            Try
                ' A character that is not a digit makes CByte throw, which leaves the default 1 in
                ' place.
                SecurityBytes(P) = CByte(strSecurity.Substring(i, 1))
            Catch ex As Exception
            End Try
            P = CShort(P + 1)
        Next

        If Session("gb_SecurityOn") = True Then

            ' Only an explicit 0 denies; any other digit leaves the permission granted.
            If SecurityBytes(SecBit1) = CByte("0") Then Session("Groups_AllowRead") = False
            If SecurityBytes(SecBit2) = CByte("0") Then Session("Groups_AllowUpdate") = False
            If SecurityBytes(SecBit3) = CByte("0") Then Session("Groups_AllowDelete") = False
            If SecurityBytes(SecBit4) = CByte("0") Then Session("Groups_AllowAddNew") = False

        End If

    End Sub

    Private Sub HideShowControls()

        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
    End Sub

    Private Sub fp_GetActivityCodeCustomLabel()

    End Sub
    Private Sub fp_DisplayActivityCustomLabels()

        Try


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads rows through gf_GetDataTable, caches the table in Session("GrpsDtable") for sorting,
    ''' and binds the grid.
    ''' </summary>
    Private Sub BindGrid(ByVal SSQL As String, Optional ByVal sortfield As String = "ORDER BY CGID;")
        Try

            dt = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SSQL, 0, 100, CInt(Session("MaximumRecords")), False)
            Session("GrpsDtable") = dt


            gridGrps.DataSource = dt
            gridGrps.DataBind()


        Catch ex As Exception
        Finally

            ' Runs even when loading failed, and hides the grid whenever it ended up with no rows.
            If gridGrps.Items.Count > 0 Then
                gridGrps.Visible = True
            Else
                gridGrps.Visible = False
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Leaves DataGrid edit mode. Editing on this page happens in the textboxes, not in grid rows.
    ''' </summary>
    Sub ItemsGrid_Cancel(ByVal sender As Object, ByVal e As Global.System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridGrps.CancelCommand
        gridGrps.EditItemIndex = -1
    End Sub
    ''' <summary>
    ''' Returns the index of the first row whose second cell, the group ID, equals ActID. With no
    ''' match or no rows the result is 0, because indx keeps its default value.
    ''' </summary>
    Function fp_setSelectedIndex(ByVal grdItmCount As Integer, ByVal ActID As String) As Integer
        Dim indx, i As Integer
        For i = 0 To grdItmCount - 1
            If ActID = gridGrps.Items(i).Cells(1).Text Then
                indx = i
                Exit For
            End If
        Next
        Return indx

    End Function
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_NewGroups()

    End Sub
    ''' <summary>
    ''' Clears the entry fields and puts the cursor in the ID box for a new entry.
    ''' </summary>
    Private Sub fp_initializeControlValues()
        txtGrpID.Text = ""
        txtGrpName.Text = ""
        chkinactive.Checked = False
        txtGrpID.Focus()


    End Sub

    ''' <summary>
    ''' Marks the page as closed through Session("FrmGroups"), then emits script that resubmits the
    ''' opener's first form so the calling page refreshes, and closes the window. The script's
    ''' try/catch stops a missing opener from raising a browser error.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next

        Me.MaintainScrollPositionOnPostBack = False
        fp_DisposeSessionVariables()
        Session("FrmGroups") = "yes"
        Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
    End Sub
    Private Sub fp_DisposeSessionVariables()


    End Sub
    ''' <summary>
    ''' Unlike cmdClose_Click, this only closes the window. The opener is not resubmitted and
    ''' FrmGroups is not set.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        On Error Resume Next

        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub

    ''' <summary>
    ''' Fills the textboxes from the values fp_UpdateSessionVars last stored in Session.
    ''' </summary>
    Private Sub cmdedit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_fillControls()
    End Sub

    ''' <summary>
    ''' Reads the selected group row into Session("CGID"), Session("CGNAME") and
    ''' Session("CGIsInActive"). The query uses positional ? placeholders, which OleDb fills in the
    ''' order the values are passed. Nothing runs when no grid row is selected.
    ''' </summary>
    Private Sub fp_UpdateSessionVars(ByVal sSQL As String, ByVal ParamArray values() As Object)
        Dim myCOmmand As OleDbCommand
        Dim mydatareader As OleDbDataReader
        Try
            If gridGrps.SelectedIndex < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Select the record from grid'); </script>")
                Exit Sub
            End If
            myCOmmand = New OleDbCommand(sSQL, CType(Session("CnGlobal"), OleDbConnection))
            For Each value As Object In values
                myCOmmand.Parameters.AddWithValue("?", value)
            Next
            mydatareader = myCOmmand.ExecuteReader
            While mydatareader.Read
                ' The first two columns are taken by position as ID and name. Appending "" turns a
                ' DBNull into an empty string. If several rows match, the last one read wins.
                Session("CGID") = mydatareader(0) & ""
                Session("CGNAME") = mydatareader(1) & ""
                If Not IsDBNull(mydatareader("IsInActive")) Then
                    ' Stores the text "True" or "False" here, but a Boolean False when the column
                    ' is null. fp_fillControls converts either form back with CBool.
                    Session("CGIsInActive") = (CBool(mydatareader("IsInActive")) & "")
                Else
                    Session("CGIsInActive") = False
                End If
            End While
            mydatareader.Close()
            mydatareader = Nothing
        Catch
        End Try
    End Sub
    Private Sub fp_fillControls()
        txtGrpID.Text = CStr(Session("CGID"))
        txtGrpName.Text = CStr(Session("CGNAME"))
        chkinactive.Checked = CBool(Session("CGIsInActive"))
    End Sub

    ''' <summary>
    ''' Disables grid rows whose ID is "ALL" or "ALL V" so they show gray. fp_saveRecord and
    ''' fp_DelRecord also refuse these IDs.
    ''' </summary>
    Protected Sub gridGrps_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGrps.ItemDataBound
        If e.Item.Cells(1).Text.Trim = "ALL" Or e.Item.Cells(1).Text.Trim = "ALL V" Then
            'Set to disabled - will appear gray.
            e.Item.Enabled = False
        End If
    End Sub

    Protected Sub gridActivity_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridGrps.PageIndexChanged

    End Sub

    ''' <summary>
    ''' Switches the form to editing the selected row: save off; update, delete and cancel on. The
    ''' ID box is locked because update and delete find the row by the grid's ID cell.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
            cmdDelete.Enabled = True
            lnkDelete.Enabled = True
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            txtGrpID.Enabled = False
            txtGrpName.Focus()

            Try
                Select Case Request.QueryString("VWBY")
                    Case "Client"
                        ' Cells(1) of the selected grid row holds the group ID used as the key.
                        fp_UpdateSessionVars("SELECT * FROM ClientGroup WHERE CGID = ?;", gridGrps.SelectedItem.Cells(1).Text)
                    Case "Employee"
                        fp_UpdateSessionVars("SELECT * FROM EmployeeGroup WHERE EGID = ?;", gridGrps.SelectedItem.Cells(1).Text)
                    Case "Vendor"
                        fp_UpdateSessionVars("SELECT * FROM EmployeeGroup WHERE EGID = ? ;", gridGrps.SelectedItem.Cells(1).Text)
                    Case "Project"
                        fp_UpdateSessionVars("SELECT * FROM ProjectGroup WHERE PGID = ?;", gridGrps.SelectedItem.Cells(1).Text)
                    Case "Activity"
                        fp_UpdateSessionVars("SELECT * FROM ActivityGroup WHERE AGID = ?;", gridGrps.SelectedItem.Cells(1).Text)
                    Case "Expense"
                        fp_UpdateSessionVars("SELECT * FROM ExpenseGroup WHERE XGID = ?;", gridGrps.SelectedItem.Cells(1).Text)

                End Select
                ' Security is reapplied after the row loads, so the enables set at the top of this
                ' method cannot override denied update or delete permissions.
                fp_fillControls()
                fp_ImlementSecurities()
                ' Adds a browser confirmation to both delete controls. fp_NewGroups removes it
                ' when the form returns to add mode.
                cmdDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")
                lnkDelete.Attributes.Add("onclick", "javascript:  return confirm('Are you sure you want to delete the selected row?');")

            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Picking a row in the grid loads it into the form for editing.
    ''' </summary>
    Private Sub gridActivity_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridGrps.SelectedIndexChanged
        SetGridEditMode()
    End Sub

    ''' <summary>
    ''' Passes two queries to fp_saveRecord. The first, with WHERE 1 = 2, returns no rows but gives
    ''' the adapter the table's columns for building the INSERT. The second counts rows with the ID,
    ''' for the duplicate check. Employee and vendor share EmployeeGroup, so an ID taken by either
    ''' kind blocks the other.
    ''' </summary>
    Sub fp_ChkAndSaveRec()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    fp_saveRecord("SELECT * FROM ClientGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ClientGroup WHERE CGID=?;")
                Case "Employee"
                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID=?;")
                Case "Vendor"
                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID=?;")
                Case "Project"
                    fp_saveRecord("SELECT * FROM ProjectGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ProjectGroup WHERE PGID=?;")
                Case "Activity"
                    fp_saveRecord("SELECT * FROM ActivityGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ActivityGroup WHERE AGID=?;")
                Case "Expense"
                    fp_saveRecord("SELECT * FROM ExpenseGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ExpenseGroup WHERE XGID=?;")

            End Select

        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_ChkAndSaveRec()
    End Sub

    ''' <summary>
    ''' Counts rows matching the trimmed ID from txtGrpID; a count above 0 shows an alert and
    ''' returns True. Errors are rethrown, so fp_saveRecord shows its own failure alert instead.
    ''' </summary>
    Private Function ff_IsDuplicateID(ByVal SQLcount As String) As Boolean

        Dim boolFound As String = ""
        Dim myCmd As OleDbCommand
        Dim myCnn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)

        myCmd = New OleDbCommand(SQLcount, myCnn)
        myCmd.Parameters.AddWithValue("?", txtGrpID.Text.Trim)
        Try
            If myCmd.ExecuteScalar() > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Group already exists.' ); </script>")
                Return True
            Else
                Return False
            End If


        Catch ex As Exception
            Throw
        Finally
            myCmd.Dispose()
            myCmd = Nothing

        End Try

        Return False
    End Function

    ''' <summary>
    ''' Resets the form to add mode. Save follows the add permission, update and delete are off, the
    ''' delete confirmation is removed, the grid selection is cleared and the fields are emptied.
    ''' </summary>
    Private Sub fp_NewGroups()
        txtGrpID.Enabled = True
        txtGrpID.Focus()
        cmdSave.Enabled = CBool(Session("Groups_AllowAddNew"))
        lnkSave.Enabled = CBool(Session("Groups_AllowAddNew"))

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        cmdDelete.Enabled = False
        lnkDelete.Enabled = False
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdDelete.Attributes.Remove("onclick")
        lnkDelete.Attributes.Remove("onclick")
        gridGrps.SelectedIndex = -1
        fp_initializeControlValues()
    End Sub
    ''' <summary>
    ''' Inserts a new group row from the form after refusing reserved IDs and duplicates. Any
    ''' failure during the insert ends in a single "Unable to save" alert.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        Try
            ' Reserved IDs are refused without a message. The check ignores case, so "all v" is
            ' caught too.
            If txtGrpID.Text.Trim.ToUpper = "ALL" Or txtGrpID.Text.Trim.ToUpper = "ALL V" Then
                Exit Sub
            End If

            If (ff_IsDuplicateID(SQLCount)) Then
                ' On a duplicate only the ID is cleared; the name stays, so the user just retypes
                ' the ID.
                txtGrpID.Text = ""
                txtGrpID.Focus()
                Exit Sub
            End If

            Dim da As OleDbDataAdapter
            da = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
            ' This local table hides the page field of the same name and serves only the insert.
            Dim dt As New DataTable
            Dim dbCmdBuilder As OleDbCommandBuilder

            Dim dr As DataRow

            Dim strBuilder As String = String.Empty
            ' The command builder derives the INSERT from the empty SELECT's columns, and
            ' da.Update runs it for the one added row.
            dbCmdBuilder = New OleDbCommandBuilder(da)

            da.Fill(dt)
            dr = dt.NewRow

            ' Columns 0 and 1 are set by position as ID and name, which relies on each group
            ' table's column order.
            dr(0) = txtGrpID.Text.Trim
            dr(1) = txtGrpName.Text.Trim
            If chkinactive.Checked = True Then
                ' -1 and 0 are the true and false values this page writes to flag columns,
                ' matching the UPDATE statements below.
                dr("IsInActive") = -1
            Else
                dr("IsInActive") = 0
            End If
            ' Only employee and vendor rows set IsVendorGroup; the other kinds leave that column
            ' unset.
            If Request.QueryString("VWBY") = "Employee" Then
                dr("IsVendorGroup") = 0
            ElseIf Request.QueryString("VWBY") = "Vendor" Then
                dr("IsVendorGroup") = -1
            End If
            dr("IncludesAll") = 0
            ' Converts the server's local time to UTC before storing it.
            dr("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            dt.Rows.Add(dr)
            da.Update(dt)
            BindGrid(CStr(Session("GSQLQ")))

            ' Logged before fp_NewGroups clears txtGrpID, so the log records the ID just saved.
            ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString(), Request.QueryString("VWBY") + " Group", "New", txtGrpID.Text.Trim)
            fp_NewGroups()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Unable to save the record.'); </script>")
        End Try

    End Sub
    ''' <summary>
    ''' Runs a statement with positional ? parameters bound in the order given. On failure it alerts
    ''' and rethrows, so the caller skips its rebind and log.
    ''' </summary>
    Private Sub fp_UpdateRecord(ByVal strBuilder As String, ByVal ParamArray values() As Object)
        Dim myCmd As OleDbCommand
        Try
            myCmd = New OleDbCommand(strBuilder, CType(Session("cnGlobal"), OleDbConnection))
            For Each value As Object In values
                myCmd.Parameters.AddWithValue("?", value)
            Next
            myCmd.ExecuteNonQuery()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Unable to update the record.'); </script>")
            Throw
        Finally

        End Try

    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_ChkAndUpdateRec()
    End Sub
    ''' <summary>
    ''' Builds and runs an UPDATE of name, inactive flag and LastUpdated for the selected grid row.
    ''' The date goes in as a literal: between # signs for Jet, between quotes for other providers.
    ''' </summary>
    Sub fp_ChkAndUpdateRec()
        Dim sSQL1 As String = ""
        Dim dateStr As String = String.Empty
        Try

            If UCase(Session("gs_DataProvider")) = "JET" Then
                dateStr = ", LastUpdated = #" & ControlHoursChecker.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
            Else
                dateStr = ", LastUpdated = '" & ControlHoursChecker.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"

            End If

            Select Case Request.QueryString("VWBY")
                Case "Client"
                    ' For an inactive client group on Jet, the finished statement reads UPDATE
                    ' ClientGroup set CGNAME=?, IsInactive=-1, LastUpdated = #...# WHERE CGID=?;
                    ' the name binds to the first ? and the ID to the second.
                    sSQL1 = "UPDATE ClientGroup set CGNAME=?,"
                    If chkinactive.Checked = True Then
                        sSQL1 += " IsInactive=-1"
                    Else
                        sSQL1 += " IsInactive=0"
                    End If
                    sSQL1 += dateStr
                    sSQL1 += " WHERE CGID=?;"
                    ' The key comes from the selected grid row, trimmed and upper-cased, not from
                    ' the locked ID box.
                    fp_UpdateRecord(sSQL1, txtGrpName.Text.Trim, gridGrps.SelectedItem.Cells(1).Text.Trim.ToUpper)

                Case "Employee"
                    sSQL1 = "UPDATE EmployeeGroup set EGNAME=?,"
                    If chkinactive.Checked = True Then
                        ' Employee and vendor statements need a comma here because IsVendorGroup
                        ' follows, restating which kind the row belongs to.
                        sSQL1 += " IsInactive=-1,"
                    Else
                        sSQL1 += " IsInactive=0,"
                    End If
                    sSQL1 += " IsVendorGroup=0"
                    sSQL1 += dateStr
                    sSQL1 += " WHERE EGID=? ;"
                    fp_UpdateRecord(sSQL1, txtGrpName.Text.Trim, gridGrps.SelectedItem.Cells(1).Text.Trim.ToUpper)

                Case "Vendor"
                    sSQL1 = "UPDATE EmployeeGroup set EGNAME=?,"
                    If chkinactive.Checked = True Then
                        sSQL1 += " IsInactive=-1,"
                    Else
                        sSQL1 += " IsInactive=0,"
                    End If
                    sSQL1 += " IsVendorGroup=-1"
                    sSQL1 += dateStr
                    sSQL1 += " WHERE EGID=? ;"
                    fp_UpdateRecord(sSQL1, txtGrpName.Text.Trim, gridGrps.SelectedItem.Cells(1).Text.Trim.ToUpper)

                Case "Project"
                    sSQL1 = "UPDATE ProjectGroup set PGNAME=?,"
                    If chkinactive.Checked = True Then
                        sSQL1 += " IsInactive=-1"
                    Else
                        sSQL1 += " IsInactive=0"
                    End If
                    sSQL1 += dateStr
                    sSQL1 += " WHERE PGID=?;"
                    fp_UpdateRecord(sSQL1, txtGrpName.Text.Trim, gridGrps.SelectedItem.Cells(1).Text.Trim.ToUpper)

                Case "Activity"
                    sSQL1 = "UPDATE ActivityGroup set AGDesc=?,"
                    If chkinactive.Checked = True Then
                        sSQL1 += " IsInactive=-1"
                    Else
                        sSQL1 += " IsInactive=0"
                    End If
                    sSQL1 += dateStr
                    sSQL1 += " WHERE AGID=?;"
                    fp_UpdateRecord(sSQL1, txtGrpName.Text.Trim, gridGrps.SelectedItem.Cells(1).Text.Trim.ToUpper)

                Case "Expense"
                    sSQL1 = "UPDATE ExpenseGroup set XGNAME=?,"
                    If chkinactive.Checked = True Then
                        sSQL1 += " IsInactive=-1"
                    Else
                        sSQL1 += " IsInactive=0"
                    End If
                    sSQL1 += dateStr
                    sSQL1 += " WHERE XGID=?;"
                    fp_UpdateRecord(sSQL1, txtGrpName.Text.Trim, gridGrps.SelectedItem.Cells(1).Text.Trim.ToUpper)
            End Select
            ' Errors anywhere above are swallowed, so a failed update skips both the rebind and
            ' the log entry.
            BindGrid(CStr(Session("GSQLQ")))
            ' txtGrpID still holds the ID that SetGridEditMode loaded, so the log names the
            ' updated group.
            ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString(), Request.QueryString("VWBY") + " Group", "Modify", txtGrpID.Text.Trim)
        Catch ex As Exception
        End Try

    End Sub
    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_ChkAndDeleteRec()
    End Sub
    ''' <summary>
    ''' Each kind passes its key column and table; vendor and employee groups both delete from
    ''' EmployeeGroup by EGID.
    ''' </summary>
    Sub fp_ChkAndDeleteRec()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    fp_DelRecord(gridGrps.SelectedItem.Cells(1).Text.Trim, "CGID", "ClientGroup")
                Case "Employee"
                    fp_DelRecord(gridGrps.SelectedItem.Cells(1).Text.Trim, "EGID", "EmployeeGroup")
                Case "Vendor"
                    fp_DelRecord(gridGrps.SelectedItem.Cells(1).Text.Trim, "EGID", "EmployeeGroup")
                Case "Project"
                    fp_DelRecord(gridGrps.SelectedItem.Cells(1).Text.Trim, "PGID", "ProjectGroup")
                Case "Activity"
                    fp_DelRecord(gridGrps.SelectedItem.Cells(1).Text.Trim, "AGID", "ActivityGroup")
                Case "Expense"
                    fp_DelRecord(gridGrps.SelectedItem.Cells(1).Text.Trim, "XGID", "ExpenseGroup")
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the selected group through gf_DeleteRecord unless no row is selected or the ID is
    ''' reserved. It then rebinds, logs, and moves the form onto the first row.
    ''' </summary>
    Private Sub fp_DelRecord(ByVal GID As String, ByVal Gkey As String, ByVal TableName As String)
        Dim strBuilder As String = String.Empty
        Dim i As Short = 0
        If gridGrps.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Select a record to delete'); </script>")
            Exit Sub
        End If

        Try
            If GID <> "ALL" And GID <> "ALL V" Then
                i = ControlHoursChecker.gf_DeleteRecord(GID, Gkey, TableName, CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))

                If i = 0 Then
                End If
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Cannot Delete this Group'); </script>")
                Exit Sub
            End If
            BindGrid(CStr(Session("GSQLQ")))
            ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString(), Request.QueryString("VWBY") + " Group", "Delete", txtGrpID.Text.Trim)
            ' fp_Cancel selects row 0 of the rebound grid and loads it for editing.
            fp_Cancel()
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Rebinds from the saved query, returns to add mode and sets New from the add permission.
    ''' Cancel is then turned off because there is nothing left to cancel.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        BindGrid(CStr(Session("GSQLQ")))
        fp_NewGroups()
        cmdNew.Enabled = CBool(Session("Groups_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("Groups_AllowAddNew"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

    End Sub


    ''' <summary>
    ''' Flips the direction on every header click, whichever column is clicked, using
    ''' Session("Grps_LastSortOrder"). For example, with "ASC" stored, a click on GNAME gives "GNAME
    ''' DESC" and stores "DESC".
    ''' </summary>
    Private Sub gridActivity_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGrps.SortCommand

        Try
            Dim ods As New DataView()
            Dim strSortExpr As String

            ' Sorts the table cached by the last BindGrid. A rebind replaces that table, so the
            ' sort is lost.
            ods = CType(Session("GrpsDtable"), DataTable).DefaultView

            If Session("Grps_LastSortOrder") = "ASC" Then

                strSortExpr = e.SortExpression.ToString() & " DESC"
                Session("Grps_LastSortOrder") = "DESC"
            Else
                strSortExpr = e.SortExpression.ToString() & " ASC"
                Session("Grps_LastSortOrder") = "ASC"
            End If

            ods.Sort = strSortExpr
            ' Binding the table still shows the sorted order, because a DataTable binds through
            ' its DefaultView, whose Sort was just set.
            gridGrps.DataSource = ods.Table
            gridGrps.DataBind()
            ' Row positions have changed, so any selection is cleared.
            gridGrps.SelectedIndex = -1
        Catch
        End Try

    End Sub

    Private Sub fp_ChangeButtonCaption(ByVal setText As String)

    End Sub
    ''' <summary>
    ''' Fills and returns a new table from SQL on the given connection.
    ''' </summary>
    Function ff_findRows(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String) As DataTable
        Dim myTable As New DataTable
        Dim myAdapter As OleDbDataAdapter
        myAdapter = New OleDbDataAdapter(SQL, pcnGlobal)
        myAdapter.Fill(myTable)
        Return myTable
    End Function

#End Region

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewGroups()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ChkAndSaveRec()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_ChkAndUpdateRec()
    End Sub

    ''' <summary>
    ''' Same as cmdCancel_Click, except New keeps its current state.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        BindGrid(CStr(Session("GSQLQ")))
        fp_NewGroups()
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
    End Sub
    ''' <summary>
    ''' Reloads the grid and loads its first row for editing; used after a delete.
    ''' </summary>
    Private Sub fp_Cancel()
        Try
            BindGrid(CStr(Session("GSQLQ")))
            gridGrps.SelectedIndex = 0
            SetGridEditMode()

        Catch
        End Try
    End Sub

    Private Sub lnkDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_ChkAndDeleteRec()
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender

    End Sub
End Class
