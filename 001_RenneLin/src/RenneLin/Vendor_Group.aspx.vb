Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace RenneLin
Partial Public Class VendorGroup
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Holds the group rows last fetched by fp_GridRecords; fp_clearAll and gridGroup_SortCommand
    ''' declare their own local dt and sSQL, which hide this field and the one below inside those
    ''' methods.
    ''' </summary>
    Dim dt As DataTable = New DataTable()
    ''' <summary>
    ''' Used only by fp_GridRecords for its count query, and disposed and set to Nothing as soon as
    ''' the count is read.
    ''' </summary>
    Dim l_Cmd As OleDbCommand
    Dim sSQL As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Stops at once if the session check fails. On the first request it sets up the controls,
    ''' binds the grid and fills the ID and name boxes from session values. On later postbacks it
    ''' rebinds only when the FrmGroups flag asks for it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A session whose stored ID differs from its own SessionID gets the expiry message.
        ' Response.End stops the request, so none of the setup below runs for it.
        If Session("ID") <> Session.SessionID() Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Labels and the employee list are prepared before fp_GridRecords, which binds the grid
        ' and then ticks the saved groups, so the checkboxes exist when they are looked up.
        If Page.IsPostBack = False Then
            fp_ControlAttributes()
            fp_DisplayEmployeeCustomLabel()
            fp_PopulateCombos()
            fp_MacSettings()
            fp_GridRecords()
            ' Clearing the page list makes any later fp_LoadGroups call with IsSession reload
            ' settings through gf_GetGroupSettings instead of reusing cached ones.
            Session("EmpGroupPageList") = ""
            txtEmpGrp.Text = Session("txtVenID")
            txtEmpName.Text = Session("txtVenFName")
        End If
        ' Rebinds the grid when the session flag FrmGroups is "yes", then clears the flag so the
        ' rebind happens on one request only.
        If Session("FrmGroups") = "yes" Then
            fp_GridRecords()
            Session("FrmGroups") = ""
        End If

    End Sub

    ''' <summary>
    ''' Builds the ID and name captions from the custom vendor label. Any exception is swallowed and
    ''' leaves the labels as they were.
    ''' </summary>
    Private Sub fp_DisplayEmployeeCustomLabel()
        Try
            lblEmpId.Text = Session("VNDRCustonLabel") & " ID:"
            lblEmpName.Text = Session("VNDRCustonLabel") & " Name:"
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Width values are written as plain numbers with no unit in the inline style.
    ''' </summary>
    Private Sub fp_MacSettings()
        txtEmpGrp.Style.Add("width", "245")
        txtEmpName.Style.Add("width", "244")
    End Sub
    ''' <summary>
    ''' Sets the grid's VirtualItemCount from a count over all EmployeeGroup rows, then binds the
    ''' active vendor groups. It then ticks their checkboxes, or shows a message and disables saving
    ''' when none exist.
    ''' </summary>
    Private Sub fp_GridRecords()
        Dim li_Count As Integer
        l_Cmd = New OleDbCommand("SELECT COUNT(EGID) FROM EmployeeGroup;", Session("cnGlobal"))
        ' ExecuteScalar runs once for the DBNull test and again for the value. A DBNull result
        ' falls back to a count of 1.
        If Not IsDBNull(l_Cmd.ExecuteScalar) Then
            li_Count = l_Cmd.ExecuteScalar
        Else
            li_Count = 1
        End If
        l_Cmd.Dispose()
        l_Cmd = Nothing
        gridGroup.VirtualItemCount = li_Count


        sSQL = "SELECT EGID,EGName FROM EmployeeGroup WHERE IsVendorGroup =-1 AND IsInActive <>-1   ORDER BY EGID;"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 100, Session("MaximumRecords"), False)
        ' With no rows, only the return controls stay enabled; Save and Clear All are turned off
        ' because there would be nothing to tick.
        If dt.Rows.Count > 0 Then
            gridGroup.DataSource = dt
            gridGroup.DataBind()
            ' Must run after DataBind, because the checkboxes it looks up by name are only created
            ' when the grid is bound.
            fp_LoadGroups()
        Else
            lblNoGroup.Visible = True
            lblNoGroup.Text = "No Group Exist! Please create Vendor Groups."
            cmdReturn.Enabled = True
            LnkReturn.Enabled = True
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdClearAll.Enabled = False
            lnkClearAll.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Client-side handlers: Return closes the popup window, and New opens the Groups page in its
    ''' own window; "return false" keeps New from posting back. Page_PreRender attaches the same
    ''' handlers again on every request.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdReturn.Attributes.Add("onclick", "javascript:window.close();")
        LnkReturn.Attributes.Add("onclick", "javascript:window.close();")
        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Vendor','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Vendor','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")

    End Sub

    ''' <summary>
    ''' Picks a settings list and ticks each grid row whose group ID appears in it. The list comes
    ''' from gf_GetGroupSettings for the current user, or from Session("EmpGroup_" &amp; PageNumber)
    ''' when IsSession is True and the page number is found in Session("EmpGroupPageList").
    ''' </summary>
    Private Sub fp_LoadGroups(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim lb_LoadSettings As Boolean = True
        Dim ls_RowNum As String = String.Empty
        Try
            If IsSession = True Then
                If Session("EmpGroupPageList") <> "" Then
                    ' IndexOf is a substring search, so the page number only has to appear
                    ' somewhere in the list text. For example, page "2" is found in "0,2", and the
                    ' cached list is used.
                    If Session("EmpGroupPageList").IndexOf(PageNumber) >= 0 Then
                        lb_LoadSettings = False
                    Else
                        lb_LoadSettings = True
                    End If
                Else
                    lb_LoadSettings = True
                End If
            Else
                lb_LoadSettings = True
            End If
            Dim li_GridCount As Integer = gridGroup.Items.Count
            Dim lo_ConnObj As OleDbConnection
            Dim lo_GrpField As String
            Dim ls_List As String

            If lb_LoadSettings = True Then
                lo_ConnObj = Session("cnGlobal")
                lo_GrpField = "EMP_GROUP"
                ls_List = gf_GetGroupSettings(lo_ConnObj, UCase(Session("gs_UserID")), lo_GrpField, "")
            Else
                ls_List = Session("EmpGroup_" & PageNumber)
            End If
            If ls_List <> "" Then
                For li_GridCtr As Integer = 0 To li_GridCount - 1
                    'Get ID from Session List has Vendor Name so
                    If li_GridCtr < 8 Then
                        ' Builds the DataGrid's generated row number. In VB, + binds tighter than
                        ' &, so index 0 gives 0 & 2 = "02" (the name "gridGroup$ctl02$chkSel"),
                        ' and index 8 goes to the Else branch and gives "10". The first data row
                        ' is ctl02 because the header row takes ctl01.
                        ls_RowNum = 0 & li_GridCtr + 2
                    Else
                        ls_RowNum = li_GridCtr + 2
                    End If
                    ' Cell 1 holds the group ID; appending "" turns a Nothing text into an empty
                    ' string so the test below can compare it.
                    Dim ls_OtherItem As String = gridGroup.Items(li_GridCtr).Cells(1).Text & ""


                    If ls_OtherItem <> "" Then
                        ' A substring match: the row is ticked whenever its ID text occurs
                        ' anywhere in the settings list.
                        If ls_List.IndexOf(ls_OtherItem) >= 0 Then
                            ' Page-level FindControl with the $-separated unique name. Rows whose
                            ' checkbox is not found come back as Nothing and are skipped.
                            Dim lo_CheckBox As CheckBox = FindControl("gridGroup$ctl" & ls_RowNum & "$chkSel")
                            If lo_CheckBox IsNot Nothing Then
                                lo_CheckBox.Checked = True
                            End If
                        End If

                    End If

                Next
            End If

        Catch ex As Exception
        Finally
            Dim li_GridCount As Integer = 0
            Dim li_GridCtr As Integer = 0
            Dim ls_OtherItem As String = Nothing
            Dim ls_List As String = Nothing
            Dim lo_CheckBox As CheckBox = Nothing
            lb_LoadSettings = Nothing

        End Try

    End Sub

    ''' <summary>
    ''' Stores the employee IDs offered by the client-side lookup in Session("VendGroupData"). When
    ''' AllowReadUpdateDel_For_Emp is False, only the user's own active ID is listed; otherwise
    ''' every active employee with IsSub = -1 is listed.
    ''' </summary>
    Private Sub fp_PopulateCombos()
        Dim ls_sql As String
        If Session("AllowReadUpdateDel_For_Emp") = False Then
            ls_sql = "SELECT EmployeeID, EmployeeID as ID "
            ' Doubling single quotes keeps the user ID inside the SQL string literal; for example,
            ' ab'c becomes ab''c.
            ls_sql += " FROM Employee WHERE Employee.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "' AND (Status IS NULL OR Status='Active') ORDER BY EmployeeID;"

        Else
            ls_sql = "SELECT EmployeeID, EmployeeID as ID "
            ls_sql += " FROM Employee WHERE ((Status IS NULL OR Status='Active') AND (IsSub=-1)) ORDER BY EmployeeID;"
        End If

        Session("VendGroupData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, 1, 10, Session("MaximumRecords"), True)
    End Sub
    ''' <summary>
    ''' The image button and the link both call the same save routine.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveGroup()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveGroup()
    End Sub
    ''' <summary>
    ''' Runs on every request from lblEmpId's PreRender, after the click handlers. It looks up the
    ''' first name for the ID in txtEmpGrp, clears every checkbox for each matching employee row,
    ''' and then always calls fp_RefreshGrid so the grid shows that employee's stored groups.
    ''' </summary>
    Private Sub fp_DisplaySelectedGroupValues()
        Dim ls_SQL As String = String.Empty
        Dim lo_gridreader As OleDbDataReader = Nothing
        Dim lo_Command As OleDbCommand = Nothing
        ' Last grid index, stored as Int16; an empty grid gives -1, so the loops below do not run.
        Dim Endlooping As Int16 = CType(gridGroup.Items.Count - 1, Int16)
        Dim ls_RowNum As String = String.Empty

        Dim ls_UserId As String = txtEmpGrp.Text
        ls_SQL = "SELECT EmpFName, EmployeeID FROM Employee WHERE EmployeeID = ?;"
        Dim li_GridCtr As Int16
        Dim lo_CheckBox As CheckBox
        Try
            lo_Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))
            lo_Command.Parameters.AddWithValue("@EmployeeID", ls_UserId)
            lo_gridreader = lo_Command.ExecuteReader()
            Do While lo_gridreader.Read
                ' A non-empty first name replaces the textbox text; when no employee row matches,
                ' the loop body never runs and txtEmpName keeps its previous text.
                If lo_gridreader.Item("EmpFName") <> "" Then
                    txtEmpName.Text = lo_gridreader.Item("EmpFName")
                Else
                    txtEmpName.Text = ""
                End If
                ' The boxes are cleared here because fp_RefreshGrid, when it finds rows, only
                ' ticks boxes and never unticks them.
                For li_GridCtr = 0 To Endlooping 'clear the check-boxes before loading the user's groups
                    If li_GridCtr < 8 Then
                        ls_RowNum = 0 & li_GridCtr + 2
                    Else
                        ls_RowNum = li_GridCtr + 2
                    End If

                    lo_CheckBox = FindControl("gridGroup$ctl" & ls_RowNum & "$chkSel")
                    If lo_CheckBox IsNot Nothing Then
                        If lo_CheckBox.Checked = True Then
                            lo_CheckBox.Checked = False
                        End If
                    End If
                Next
            Loop
        Catch ex As Exception
        Finally
            lo_gridreader.Close()
            lo_gridreader = Nothing
            ls_SQL = Nothing
            lo_Command.Dispose()
            lo_Command = Nothing
            li_GridCtr = Nothing
            Endlooping = Nothing
            lo_CheckBox = Nothing
            ' Called from Finally so the grid is refreshed even when the name lookup throws.
            fp_RefreshGrid(ls_UserId)
            ls_UserId = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Reads the EGIDs linked to pID in EmployeeGroupDetail. For each one it scans every grid row
    ''' and ticks the row whose ID cell matches. With no linked rows it unticks every box instead.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pID As String)
        Dim ls_SQL As String = String.Empty
        Dim lo_Command As OleDbCommand = Nothing
        Dim lo_gridreader As OleDbDataReader = Nothing
        Dim Endlooping As Int16 = CType(gridGroup.Items.Count - 1, Int16)
        Dim ls_RowNum As String = String.Empty

        ls_SQL = "Select EGID FROM EmployeeGroupDetail WHERE EmployeeID = ?;"
        Dim li_GridCtr As Int16
        Dim lo_CheckBox As CheckBox
        Try
            lo_Command = New OleDbCommand(ls_SQL, Session("cnGlobal"))
            lo_Command.Parameters.AddWithValue("@EmployeeID", pID)
            lo_gridreader = lo_Command.ExecuteReader()
            If lo_gridreader.HasRows = True Then
                Do While lo_gridreader.Read

                    For li_GridCtr = 0 To Endlooping 'check check-boxes depending on the user
                        If li_GridCtr < 8 Then
                            ls_RowNum = 0 & li_GridCtr + 2
                        Else
                            ls_RowNum = li_GridCtr + 2
                        End If
                        lo_CheckBox = FindControl("gridGroup$ctl" & ls_RowNum & "$chkSel")
                        If lo_CheckBox IsNot Nothing Then
                            ' Compares the stored EGID with the ID text in cell 1; for example, a
                            ' reader value "G1" ticks only the row whose cell reads "G1".
                            If lo_gridreader.Item("EGID") = gridGroup.Items(li_GridCtr).Cells(1).Text Then
                                lo_CheckBox.Checked = True
                            End If
                        End If
                    Next
                Loop
            Else
                For li_GridCtr = 0 To Endlooping
                    If li_GridCtr < 8 Then
                        ls_RowNum = 0 & li_GridCtr + 2
                    Else
                        ls_RowNum = li_GridCtr + 2
                    End If
                    lo_CheckBox = FindControl("gridGroup$ctl" & ls_RowNum & "$chkSel")
                    If lo_CheckBox IsNot Nothing Then
                        lo_CheckBox.Checked = False
                    End If
                Next
            End If
        Catch ex As Exception
        Finally
            lo_gridreader.Close()
            lo_gridreader = Nothing
            lo_Command.Dispose()
            lo_Command = Nothing
            ls_SQL = Nothing
            lo_CheckBox = Nothing
            li_GridCtr = Nothing
            Endlooping = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Saves memberships for the employee in txtEmpGrp from the rows on the current grid page only.
    ''' Unticked rows are deleted from EmployeeGroupDetail, and ticked rows are inserted unless
    ''' already present, so memberships for groups on other pages are left alone.
    ''' </summary>
    Private Sub fp_SaveGroup()
        Dim ls_CheckedIDs As String = String.Empty
        Dim ls_UncheckedIDs As String = String.Empty
        Dim ls_SQLInsert As String = String.Empty
        Dim ls_EmpID As String = String.Empty
        Dim ls_RowNum As String = String.Empty
        Dim li_GridCount As Integer = gridGroup.Items.Count
        ls_EmpID = txtEmpGrp.Text
        Dim li_GridCtr As Integer
        Dim lo_CheckBox As CheckBox
        Dim lo_Command As OleDbCommand
        Dim newguid As Guid

        Try
            ' Collects comma-joined ID lists; for example, rows A ticked, B unticked and C ticked
            ' give "A,C" and "B".
            For li_GridCtr = 0 To li_GridCount - 1 'check the checkbox of current items
                If li_GridCtr < 8 Then
                    ls_RowNum = 0 & li_GridCtr + 2
                Else
                    ls_RowNum = li_GridCtr + 2
                End If
                lo_CheckBox = FindControl("gridGroup$ctl" & ls_RowNum & "$chkSel")
                If lo_CheckBox IsNot Nothing Then
                    If lo_CheckBox.Checked = True Then
                        If ls_CheckedIDs = "" Then
                            ls_CheckedIDs = gridGroup.Items(li_GridCtr).Cells(1).Text
                        Else
                            ls_CheckedIDs = ls_CheckedIDs & "," & gridGroup.Items(li_GridCtr).Cells(1).Text
                        End If
                    ElseIf lo_CheckBox.Checked = False Then
                        If ls_UncheckedIDs = "" Then
                            ls_UncheckedIDs = gridGroup.Items(li_GridCtr).Cells(1).Text
                        Else
                            ls_UncheckedIDs = ls_UncheckedIDs & "," & gridGroup.Items(li_GridCtr).Cells(1).Text
                        End If
                    End If
                End If
            Next
            ' Split of an empty string returns one empty element, which is why each loop below is
            ' guarded by a test on the joined string rather than on the array length.
            Dim lsTrue As String() = Split(ls_CheckedIDs, ",")
            Dim lsFalse As String() = Split(ls_UncheckedIDs, ",")
            Dim lirecCount As Integer
            lirecCount = lsFalse.Length
            If ls_UncheckedIDs <> "" Then
                For li_GridCtr = 0 To lirecCount - 1
                    ' Deleting a pair that does not exist affects no rows, so every unticked row
                    ' can be sent without checking first.
                    ls_SQLInsert = "DELETE FROM " & "EmployeeGroupDetail" & " WHERE (EmployeeID = ? AND EGID = ?);"
                    lo_Command = New OleDbCommand(ls_SQLInsert, Session("cnGlobal"))
                    lo_Command.Parameters.AddWithValue("@EmployeeID", ls_EmpID)
                    lo_Command.Parameters.AddWithValue("@EGID", lsFalse(li_GridCtr))
                    lo_Command.ExecuteNonQuery()
                    lo_Command.Dispose()
                Next
            End If
            lirecCount = lsTrue.Length
            If ls_CheckedIDs <> "" Then

                For li_GridCtr = 0 To lirecCount - 1
                    ' The duplicate check keeps at most one detail row per employee and group pair
                    ' when a ticked group is saved again.
                    If ff_ChechDupe(ls_EmpID, lsTrue(li_GridCtr)) = False Then
                        ' Each new detail row gets a fresh GUID, stored as text, for its
                        ' EGDetailID.
                        newguid = Guid.NewGuid()
                        ls_SQLInsert = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID) VALUES(? , ?, ?);"
                        lo_Command = New OleDbCommand(ls_SQLInsert, Session("cnGlobal"))
                        lo_Command.Parameters.AddWithValue("@EGDetailID", newguid.ToString())
                        lo_Command.Parameters.AddWithValue("@EmployeeID", ls_EmpID)
                        lo_Command.Parameters.AddWithValue("@EGID", lsTrue(li_GridCtr))
                        lo_Command.ExecuteNonQuery()
                        lo_Command.Dispose()
                    End If
                Next
            End If
        Catch ex As Exception
        Finally
            lo_Command = Nothing
            li_GridCount = Nothing
            li_GridCtr = Nothing
            ls_CheckedIDs = Nothing
            ls_UncheckedIDs = Nothing
            ls_SQLInsert = Nothing
            ls_EmpID = Nothing
            lo_CheckBox = Nothing
            newguid = Nothing

        End Try
    End Sub
    '--------------------------------------------------------------------------------------------------------------------------------
    'Description :   This function will check if dupe records
    'Parameters  :   val1, val2
    'Returns     :   Boolean  
    Private Function ff_ChechDupe(ByVal val1 As String, ByVal val2 As String) As Boolean
        ' Counts the EmployeeGroupDetail rows for the given employee and group IDs (parameters are
        ' positional, in that order). Returns True when at least one exists.
        Dim lo_Cmd As OleDbCommand
        lo_Cmd = New OleDbCommand("SELECT Count(*) FROM EmployeeGroupDetail WHERE EmployeeID=? AND EGID=?", Session("cnGlobal"))
        lo_Cmd.Parameters.AddWithValue("@EmployeeID", val1)
        lo_Cmd.Parameters.AddWithValue("@EGID", val2)
        If lo_Cmd.ExecuteScalar > 0 Then
            ff_ChechDupe = True
        Else
            ff_ChechDupe = False
        End If

    End Function
    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearAll.Click
        fp_clearAll()
    End Sub

    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        fp_clearAll()

    End Sub
    ''' <summary>
    ''' Rebinds the grid from the database without ticking saved groups. The lblEmpId PreRender pass
    ''' that runs later in the same request still re-applies the stored memberships for the ID in
    ''' txtEmpGrp.
    ''' </summary>
    Private Sub fp_clearAll()
        Dim dt As DataTable = New DataTable()
        Dim sSQL As String = "SELECT EGID,EGName FROM EmployeeGroup WHERE IsVendorGroup =-1 AND IsInActive <>-1  ORDER BY EGID;"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 100, Session("MaximumRecords"), False)
        gridGroup.DataSource = dt
        gridGroup.DataBind()
    End Sub

    ''' <summary>
    ''' A row whose ID trims to "ALL V" is forced ticked and disabled. Its name cell is rewritten
    ''' from the custom label; for example, "Vendor" shows as "ALL Vendors", with a non-breaking
    ''' space keeping the two words together.
    ''' </summary>
    Protected Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridGroup.ItemDataBound
        If e.Item.Cells(1).Text.Trim = "ALL V" Then
            Dim ls_RowNum As String = String.Empty
            Dim li_GridCtr As Int16 = e.Item.ItemIndex
            Dim lo_CheckBox As CheckBox
            If li_GridCtr < 8 Then
                ls_RowNum = 0 & li_GridCtr + 2
                lo_CheckBox = FindControl("gridGroup$ctl" & ls_RowNum & "$chkSel")
            Else
                lo_CheckBox = FindControl("gridGroup$ctl" & li_GridCtr + 2 & "$chkSel")
            End If
            If lo_CheckBox IsNot Nothing Then
                lo_CheckBox.Checked = True
                lo_CheckBox.Enabled = False
            End If
            e.Item.Cells(2).Text = "ALL&nbsp;" & Session("VNDRCustonLabel") & "s"

        End If

    End Sub

    ''' <summary>
    ''' The new page index must be set before fp_GridRecords rebinds. fp_LoadGroups then gets the
    ''' index (converted to a string) so it can reuse a cached list for that page.
    ''' </summary>
    Private Sub gridGroup_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridGroup.PageIndexChanged
        gridGroup.CurrentPageIndex = e.NewPageIndex
        fp_GridRecords()
        fp_LoadGroups(True, gridGroup.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Toggles the order when the same column is clicked again and resets to ascending for a new
    ''' column. For example, EGName gives ASC, then DESC, then ASC; switching to EGID starts again
    ''' at ASC.
    ''' </summary>
    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridGroup.SortCommand
        Dim ls_Sort As String
        If Session("fs_EmpLastSortField") = e.SortExpression.ToString Then
            If Session("fs_EmpLastSortOrder") = "ASC" Then
                ls_Sort = e.SortExpression.ToString & " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else
                ls_Sort = e.SortExpression.ToString & " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            ls_Sort = e.SortExpression.ToString & " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If

        Session("fs_EmpLastSortField") = e.SortExpression.ToString
        Dim dt As DataTable = New DataTable()
        ' The sort expression and direction from the grid are joined straight into the ORDER BY
        ' clause.
        Dim sSQL As String = "SELECT EGID,EGName FROM EmployeeGroup WHERE IsVendorGroup =-1 AND IsInActive <>-1 ORDER BY " & ls_Sort & ";"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 10, Session("MaximumRecords"), True)
        gridGroup.DataSource = dt
        gridGroup.DataBind()
        fp_LoadGroups()
        ' Cleared after sorting so later paging reloads settings instead of using lists cached
        ' under the old order.
        Session("EmpGroupPageList") = ""
    End Sub

    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click

    End Sub

    Private Sub LnkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkReturn.Click

    End Sub

    ''' <summary>
    ''' Re-attaches all client handlers on every request, since Page_Load's setup only runs on the
    ''' first one. The list picker sets hiddenTest to 1; when focus returns to txtEmpGrp with that
    ''' flag set, the page posts back, and lblEmpId's PreRender then reloads the name and checkboxes
    ''' for the chosen ID.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        listlink.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&CRul=False&reqtextbxName=txtEmpGrp&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&CRul=False&reqtextbxName=txtEmpGrp&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');document.getElementById('hiddenTest').value=1;")
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        listlink.Attributes.Add("onclick", "document.getElementById('hiddenTest').value=1;")

        txtEmpGrp.Attributes.Add("onfocus", "if(document.getElementById('hiddenTest').value==1) __doPostBack('txtEmpGrp','');")
        ' Passes the same name under which fp_PopulateCombos stores the employee list, so key
        ' presses filter against that list.
        txtEmpGrp.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendGroupData',true)")
        txtEmpGrp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch',' txtEmpGrp')")
        txtEmpGrp.Attributes.Add("autocomplete", "off")

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/vendor/vendor_group.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/vendor/vendor_group.htm',false);")
        cmdReturn.Attributes.Add("onclick", "javascript:window.close();")
        LnkReturn.Attributes.Add("onclick", "javascript:window.close();")

        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Vendor','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Vendor','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")

    End Sub

    ''' <summary>
    ''' Hooked to the label's PreRender so the selected employee's name and groups are reloaded
    ''' after any save, clear, sort or paging handler has run.
    ''' </summary>
    Protected Sub lblEmpId_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEmpId.PreRender
        fp_DisplaySelectedGroupValues()
    End Sub

    Protected Sub txtEmpGrp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmpGrp.TextChanged

    End Sub
End Class
End Namespace
