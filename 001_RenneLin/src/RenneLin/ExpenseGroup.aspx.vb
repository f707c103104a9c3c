' Lets a user pick an expense ID and tick the expense groups it belongs to, storing each pairing
' as a row in ExpenseGroupDetail. On first load Page_Load fills the expense ID dropdown and the
' group grid. fp_DisplaySelectedGroupValues then shows the chosen expense's fields and, through
' fp_RefreshGrid, ticks the groups already linked to it. Each grid checkbox is found by rebuilding
' its unique name from the row index, so the grid must be bound before any of these loops run.
' Saving deletes links for unticked groups and inserts missing links for ticked ones. Permissions,
' the connection and the custom label all come from session state.
Imports Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Drawing
Imports System.Web.UI.HtmlControls
Imports System.Web.HttpServerUtility
Namespace RenneLin
Partial Class ExpenseGroup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Page-level fields used by fp_GridRecords. Other methods declare their own local l_Cmd, which
    ''' hides this one inside them.
    ''' </summary>
    Dim dt As New DataTable
    Dim l_Cmd As OleDbCommand
    Dim sSQL As String

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        lblTitle.Text = Session("EC_CustomLabel") & " Groups"
        Label1.Text = Session("EC_CustomLabel") & " ID:"
        ' The order matters. The dropdown must be filled before a saved value can be selected, and
        ' the grid must be bound before fp_DisplaySelectedGroupValues walks its rows.
        If Not Page.IsPostBack Then
            ' Implement Expense Code Dynamic Security AddNew,Update,Security
            fp_ImplementExpenseSecurity()
            fp_ControlAttributes()
            fp_MacSettings()
            fp_PopulateCombos()
            ' Populate GROUPS
            fp_GridRecords()
            Try
                ' Setting SelectedValue to an ID that is not in the list throws. The empty Catch
                ' then leaves the dropdown on its first item.
                If Session("ExpSelectedID") <> "" Then
                    ddExpID.SelectedValue = Session("ExpSelectedID")
                End If
            Catch ex As Exception
                ' do nothing 
            End Try
            fp_DisplaySelectedGroupValues()
            ' Clears the list of grid pages whose selections were kept in session, so
            ' fp_LoadGroups reads settings fresh again.
            Session("ExpGroupPageList") = ""
            'To check the loaded session Reload the multiple pages.
        End If
        ' When this flag is "yes", the grid and the selected expense's ticks are rebuilt on this
        ' request. The flag is then blanked so the rebuild happens once.
        If Session("FrmGroups") = "yes" Then
            ' Call the Function to Retrieve and Populate the Items
            fp_GridRecords()
            Session("FrmGroups") = ""
            fp_DisplaySelectedGroupValues()
        End If
    End Sub
    Private Sub fp_ImplementExpenseSecurity()
        ' The session values are converted to Boolean. A missing value converts to False, which
        ' disables the control.
        cmdClearAll.Enabled = Session("AllowGroupDelete_Exp")
        lnkClearAll.Enabled = Session("AllowGroupDelete_Exp")
        cmdSave.Enabled = Session("AllowGroupUpdate_Exp")
        lnkSave.Enabled = Session("AllowGroupUpdate_Exp")
        cmdNew.Enabled = Session("AllowGroupAddNew_Exp")
        lnkNew.Enabled = Session("AllowGroupAddNew_Exp")
    End Sub
    Private Sub fp_MacSettings()
        ' Fixes the widths of the dropdown and text boxes through inline styles.
        ddExpID.Style.Add("width", "248")
        txtExpCode.Style.Add("width", "100")
        txtExpSub.Style.Add("width", "100")
        txtExpDesc.Style.Add("width", "246")
    End Sub
    '
    ' GROUP GRID SECTION
    '
    Private Sub fp_GridRecords()
        Dim iRecordCount As Integer
        ' Counts rows in ExpenseGroupDetail and uses that number as the grid's VirtualItemCount. A
        ' DBNull result is treated as 1.
        l_Cmd = New OleDbCommand("Select COUNT(XGID) FROM ExpenseGroupDetail;", Session("cnGlobal"))
        If Not IsDBNull(l_Cmd.ExecuteScalar()) Then
            iRecordCount = CInt(l_Cmd.ExecuteScalar())
        Else
            iRecordCount = 1
        End If
        l_Cmd.Dispose()
        l_Cmd = Nothing
        gridGroup.VirtualItemCount = iRecordCount
        sSQL = "SELECT XGID,XGName FROM ExpenseGroup WHERE IsInActive<>-1 ORDER BY XGID;"
        ' Only active groups are listed (IsInActive not -1), ordered by group ID. Column 1 of each
        ' grid row holds the XGID that the other methods compare and save.
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 100, Session("MaximumRecords"))
        If dt.Rows.Count > 0 Then
            gridGroup.DataSource = dt
            gridGroup.DataBind()
            ' Load the previously saved groups on load
            fp_LoadGroups()
        Else
            ' With no groups there is nothing to link, so save and clear are disabled even if the
            ' security settings allowed them. Only return stays enabled.
            lblNoGroup.Visible = True
            lblNoGroup.Text = "No Group Exists., Please create " & Session("EC_CustomLabel") & " Group(s) using BillQuick."
            cmdReturn.Enabled = True
            LnkReturn.Enabled = True
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdClearAll.Enabled = False
            lnkClearAll.Enabled = False
        End If
    End Sub
    Private Sub fp_ControlAttributes()
        ' The return controls close the window on the client. The server-side Return handlers
        ' redirect instead.
        cmdReturn.Attributes.Add("onclick", "javascript:window.close();")
        LnkReturn.Attributes.Add("href", "javascript:window.close();")
        ddExpID.Height = Unit.Pixel(21)
        cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/expense_codes/expense_group.htm',true)")
        lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/expense_codes/expense_group.htm',true)")
        cmdNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/expense_codes/expense_group.htm',true")
        ' Opens Groups.aspx as a popup, and the trailing "return false" cancels the postback of
        ' the new button.
        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('Groups.aspx?VWBY=Expense','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('Groups.aspx?VWBY=Expense','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
    End Sub
    ''' <summary>
    ''' Ticks the grid rows whose group ID appears in the user's saved group settings. When
    ''' IsSession is True and PageNumber is already listed in Session("ExpGroupPageList"), the
    ''' per-page string Session("ExpGroup_" &amp; PageNumber) is used instead of the database
    ''' settings.
    ''' </summary>
    Private Sub fp_LoadGroups(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim lb_moveforward As Boolean = True
        Dim lsIndex As String = String.Empty
        Dim iGrid As Integer
        Dim lsGroup As String
        Dim ix As Integer
        Dim lsText As String
        Dim CB As CheckBox
        Try
            If IsSession = True Then
                If Session("ExpGroupPageList") <> "" Then
                    ' IndexOf is a substring test on the whole list. For example, PageNumber "1"
                    ' is also found inside a list holding "10".
                    If Session("ExpGroupPageList").IndexOf(PageNumber) >= 0 Then
                        lb_moveforward = False
                    Else
                        lb_moveforward = True
                    End If
                Else
                    lb_moveforward = True
                End If
            Else
                lb_moveforward = True
            End If
            iGrid = Me.gridGroup.Items.Count
            ' check the boxes
            If lb_moveforward = True Then
                ' Settings are looked up for the upper-cased user ID under the "EXP_GROUP" key.
                lsGroup = gf_GetGroupSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")), "EXP_GROUP")
            Else
                lsGroup = Session("ExpGroup_" & PageNumber)
            End If
            If lsGroup <> "" Then
                For ix = 0 To iGrid - 1
                    lsText = gridGroup.Items(ix).Cells(1).Text & ""
                    ' check for null
                    If lsText <> "" Then
                        ' This is also a substring test, so the group ID needs no delimiter around
                        ' it inside lsGroup.
                        If lsGroup.IndexOf(lsText) >= 0 Then
                            ' item is found
                            If ix < 8 Then
                                ' The checkbox's unique name is "gridGroup$ctl" plus (ix + 2),
                                ' padded to two digits. For example, ix = 0 gives "ctl02", ix = 7
                                ' gives "ctl09", and ix = 8 gives "ctl10" with no padding needed.
                                lsIndex = CStr(0) & CStr(ix + 2)
                                CB = CType(FindControl("gridGroup$ctl" & lsIndex & "$chkSel"), CheckBox)
                                ' check group
                            Else
                                CB = CType(FindControl("gridGroup$ctl" & CStr(ix + 2) & "$chkSel"), CheckBox)
                            End If
                            If Not CB Is Nothing Then
                                CB.Checked = True
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            iGrid = Nothing
            ix = Nothing
            lsText = Nothing
            lsGroup = Nothing
            CB = Nothing
        End Try
    End Sub
    Private Sub fp_PopulateCombos()
        Dim lsSQL As String
        ' Populate Expense ID Combo
        lsSQL = "SELECT ExpID, ExpID as myText "
        lsSQL = lsSQL & "FROM Expense WHERE IsInactive<>-1 ORDER BY ExpID;"

        'Load the datatextfield
        ddExpID.DataValueField = "ExpID"
        ddExpID.DataTextField = "myText"
        ' ExpID is used both as the stored value and as the shown text of each dropdown item.
        ddExpID.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 1, 10, Session("MaximumRecords"), True)
        ddExpID.DataBind()
    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveGroup()
    End Sub
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveGroup()
    End Sub
    Private Sub ddExpID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddExpID.SelectedIndexChanged
        fp_DisplaySelectedGroupValues()
    End Sub
    ''' <summary>
    ''' Loads the selected expense's code, sub and description into the text boxes and clears every
    ''' grid tick. The Finally block then calls fp_RefreshGrid, which re-ticks the groups linked to
    ''' that ID.
    ''' </summary>
    Private Sub fp_DisplaySelectedGroupValues()
        Try
            Dim lsSQL As String = String.Empty
            Dim lR_Reader As OleDbDataReader = Nothing
            Dim l_Cmd As OleDbCommand = Nothing
            ' Int16 limits the loop to the grid's current items. A negative value (an empty grid)
            ' makes the For loop run zero times.
            Dim arg_grid As Int16 = gridGroup.Items.Count - 1
            Dim lsId As String = String.Empty
            Dim lsIndex As String = String.Empty
            lsId = ddExpID.SelectedValue
            Dim ix As Int16
            Dim CB As CheckBox
            Try
                lsSQL = "SELECT ExpID, ExpCode, ExpSub, ExpDescription FROM Expense WHERE ExpID = ?;"
                l_Cmd = New OleDbCommand(lsSQL, Session("cnGlobal"))
                l_Cmd.Parameters.AddWithValue("@ExpID", lsId)
                lR_Reader = l_Cmd.ExecuteReader
                While lR_Reader.Read
                    If lR_Reader("ExpCode") <> "" Then
                        txtExpCode.Text = lR_Reader("ExpCode")
                    Else
                        txtExpCode.Text = ""
                    End If
                    ' Only ExpSub is tested for DBNull. ExpCode and ExpDescription are compared
                    ' against an empty string.
                    If Not IsDBNull(lR_Reader("ExpSub")) Then
                        txtExpSub.Text = lR_Reader("ExpSub")
                    Else
                        txtExpSub.Text = ""
                    End If
                    If lR_Reader("ExpDescription") <> "" Then
                        txtExpDesc.Text = lR_Reader("ExpDescription")
                    Else
                        txtExpDesc.Text = ""
                    End If
                    ' Every tick must be cleared here because fp_RefreshGrid only sets matching
                    ' boxes to True. Without this step, ticks from the previously selected expense
                    ' would stay on.
                    For ix = 0 To arg_grid
                        If ix < 8 Then
                            lsIndex = CStr(0) & CStr(ix + 2)
                            CB = CType(FindControl("gridGroup$ctl" & lsIndex & "$chkSel"), CheckBox)
                        Else
                            CB = CType(FindControl("gridGroup$ctl" & CStr(ix + 2) & "$chkSel"), CheckBox)
                        End If
                        If Not CB Is Nothing Then
                            If CB.Checked = True Then
                                CB.Checked = False
                            End If
                        End If
                    Next
                End While
            Catch ex As Exception

            Finally
                lsSQL = Nothing
                l_Cmd.Dispose()
                l_Cmd = Nothing
                ix = Nothing
                arg_grid = Nothing
                CB = Nothing
                lR_Reader.Close()
                lR_Reader = Nothing
                ' Runs after the reader is closed, whether or not the reads succeeded, provided
                ' the Dispose and Close calls above it do not throw.
                Call fp_RefreshGrid(lsId)
                lsId = Nothing
            End Try
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Ticks each grid row whose XGID matches a detail row for pID, or clears every box when there
    ''' is none. Each returned detail row is compared against every grid row. For example, 3 links
    ''' and 10 grid rows make 30 comparisons.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pID As String)
        Dim lsSQL As String = String.Empty
        Dim l_Cmd As OleDbCommand = Nothing
        Dim l_dr As OleDbDataReader = Nothing
        Dim lsIndex As String = String.Empty
        Dim arg_grid As Int16 = gridGroup.Items.Count - 1
        lsSQL = "Select XGID FROM ExpenseGroupDetail WHERE ExpID = ?;"
        Dim ix As Int16
        ' The grid has to be unchecked first - Then look for the groups of this expense code
        Try
            l_Cmd = New OleDbCommand(lsSQL, Session("cnGlobal"))
            l_Cmd.Parameters.AddWithValue("@ExpID", pID)
            l_dr = l_Cmd.ExecuteReader
            If l_dr.HasRows = True Then
                While l_dr.Read
                    For ix = 0 To arg_grid
                        Dim CB As CheckBox
                        If ix < 8 Then
                            lsIndex = CStr(0) & CStr(ix + 2)
                            CB = CType(FindControl("gridGroup$ctl" & lsIndex & "$chkSel"), CheckBox)
                        Else
                            CB = CType(FindControl("gridGroup$ctl" & CStr(ix + 2) & "$chkSel"), CheckBox)
                        End If
                        ' Have to check for the item
                        If Not CB Is Nothing Then
                            ' The database value is compared with the cell text. A group that is
                            ' on another grid page has no row here and is simply not ticked.
                            If l_dr("XGID") = gridGroup.Items(ix).Cells(1).Text Then
                                CB.Checked = True
                            End If
                        End If
                    Next
                End While
            Else
                ' If no rows are found Then Just uncheck all boxes
                For ix = 0 To arg_grid
                    Dim CB As CheckBox
                    If ix < 8 Then
                        lsIndex = CStr(0) & CStr(ix + 2)
                        CB = CType(FindControl("gridGroup$ctl" & lsIndex & "$chkSel"), CheckBox)
                    Else
                        CB = CType(FindControl("gridGroup$ctl" & CStr(ix + 2) & "$chkSel"), CheckBox)
                    End If
                    If Not CB Is Nothing Then
                        CB.Checked = False
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            l_dr.Close()
            l_dr = Nothing
            lsSQL = Nothing
            l_Cmd.Dispose()
            l_Cmd = Nothing
            ix = Nothing
            arg_grid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds comma-ended lists of ticked and unticked group IDs from the grid, deletes the links
    ''' for unticked ones, then inserts the ticked ones that are not stored yet. Each statement runs
    ''' alone, and the empty Catch ends the work silently, so a failure part-way leaves the earlier
    ''' deletes and inserts in place.
    ''' </summary>
    Private Sub fp_SaveGroup()
        Dim lsSelected As String = String.Empty
        Dim lsNonSelected As String = String.Empty
        Dim lsSQL As String = String.Empty
        Dim lsID As String = String.Empty
        Dim lsIndex As String = String.Empty
        ' Get Total No of Groups on Grid
        Dim icount As Int32 = gridGroup.Items.Count
        ' The expense ID that every delete and insert below applies to.
        lsID = ddExpID.SelectedValue
        Dim ix As Int32
        Dim CB As CheckBox
        Dim lsguid As Guid
        Try
            ' Collect the selected and unselected groups of the Expense Code
            For ix = 0 To icount - 1
                ' Find the CheckBox
                If ix < 8 Then
                    lsIndex = CStr(0) & CStr(ix + 2)
                    CB = CType(FindControl("gridGroup$ctl" & lsIndex & "$chkSel"), CheckBox)
                    ' check group
                Else
                    CB = CType(FindControl("gridGroup$ctl" & CStr(ix + 2) & "$chkSel"), CheckBox)
                End If
                If Not CB Is Nothing Then
                    If CB.Checked = True Then
                        lsSelected = lsSelected & gridGroup.Items(ix).Cells(1).Text & ","
                    ElseIf CB.Checked = False Then
                        lsNonSelected = lsNonSelected & gridGroup.Items(ix).Cells(1).Text & ","
                    End If
                End If
            Next
            ' xSelected holds the checked group ids and xNotselected the unchecked ones. Each list
            ' ends with a comma, so Split leaves an empty last element. For example "3,5," gives
            ' {"3","5",""} (length 3), so the loops stop at Length - 2 and skip the empty entry.
            Dim xSelected() As String = Split(lsSelected, ",")
            Dim xNotselected() As String = Split(lsNonSelected, ",")
            ' With nothing unticked, lsNonSelected is empty, so Split gives {""}. Its length is 1,
            ' the test 0 >= 1 fails, and no delete runs.
            If xNotselected.Length - 1 >= 1 Then
                For ix = 0 To (xNotselected.Length - 1) - 1 Step 1
                    lsSQL = "DELETE FROM ExpenseGroupDetail WHERE (ExpID = ? AND XGID = ?);"

                    Dim l_Cmd As New OleDbCommand(lsSQL, Session("cnGlobal"))
                    l_Cmd.Parameters.AddWithValue("@ExpID", lsID)
                    l_Cmd.Parameters.AddWithValue("@XGID", xNotselected(ix))
                    l_Cmd.ExecuteNonQuery()
                    l_Cmd.Dispose()
                Next
                ' Insert only if it doesn't exist !
            End If
            Dim p_strdate As String
            ' The timestamp is built into the SQL text as a literal. It is quoted for the "SQL"
            ' provider and wrapped in # marks otherwise. Both forms use the current UTC time from
            ' MakeUSDATE.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                p_strdate = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
            Else
                p_strdate = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
            End If
            If xSelected.Length - 1 >= 1 Then
                For ix = 0 To (xSelected.Length - 1) - 1 Step 1
                    ' Checking first keeps a group that was already linked from getting a second
                    ' detail row when it is saved again.
                    If fp_CheckDuplicate(lsID, xSelected(ix)) = False Then
                        'Generating the GUID.
                        lsguid = Guid.NewGuid()
                        'GExpGroupDetailAppne GUID to the Emp_GrouID
                        lsSQL = "INSERT INTO ExpenseGroupDetail(XGDetailID, ExpID, XGID, LastUpdated) VALUES(? , ?, ?," & p_strdate & ");"
                        Dim l_Cmd As New OleDbCommand(lsSQL, Session("cnGlobal"))
                        ' Each new link gets a fresh GUID, stored as text, as its XGDetailID.
                        l_Cmd.Parameters.AddWithValue("@XGDetailID", lsguid.ToString())
                        l_Cmd.Parameters.AddWithValue("@ExpID", lsID)
                        l_Cmd.Parameters.AddWithValue("@XGID", xSelected(ix))
                        l_Cmd.ExecuteNonQuery()
                        l_Cmd.Dispose()
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            icount = Nothing
            ix = Nothing
            lsSelected = Nothing
            lsNonSelected = Nothing
            lsSQL = Nothing
            lsID = Nothing
            CB = Nothing
            lsguid = Nothing
        End Try

    End Sub
    ' Added to avoid duplicate in the table
    Private Function fp_CheckDuplicate(ByVal id As String, ByVal group As String) As Boolean
        Dim Sqlcnt As String
        ' Returns True when at least one ExpenseGroupDetail row already links this expense ID to
        ' this group. If the query throws, the Catch falls through and the function returns False,
        ' so fp_SaveGroup goes on to insert.
        Sqlcnt = "Select count(*) from ExpenseGroupDetail where ExpID = ? and XGID = ?"
        Dim l_Cmd As OleDbCommand
        Try
            l_Cmd = New OleDbCommand(Sqlcnt, Session("CnGlobal"))
            l_Cmd.Parameters.AddWithValue("@ExpID", id)
            l_Cmd.Parameters.AddWithValue("@XGID", group)
            If l_Cmd.ExecuteScalar > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

        End Try
    End Function
    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearAll.Click
        fp_clearAll()
    End Sub

    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        fp_clearAll()
    End Sub
    ''' <summary>
    ''' Rebinds the grid from the active-group query without calling fp_LoadGroups, which resets the
    ''' ticks the user had posted back. The database is not touched until the next save.
    ''' </summary>
    Private Sub fp_clearAll()
        'Code is change to maintain the all selected tag after clear.
        Dim dt As New DataTable
        Dim lsSQL As String
        lsSQL = "SELECT XGID,XGName FROM ExpenseGroup WHERE IsInActive<>-1 ORDER BY XGID;"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 100, Session("MaximumRecords"))
        gridGroup.DataSource = dt
        gridGroup.DataBind()
    End Sub
    Protected Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGroup.ItemDataBound
        ' The row whose group ID is "ALL" is ticked and disabled so it cannot be turned off. Its
        ' name cell is replaced with "ALL <custom label> Codes", using non-breaking spaces.
        If e.Item.Cells(1).Text.Trim() = "ALL" Then
            Dim lsIndex As String = String.Empty
            Dim gridID As Int16 = e.Item.ItemIndex
            Dim Checkbox As CheckBox
            ' Uses the same index-to-name rule as the other loops: ItemIndex 3 gives "ctl05" and
            ' ItemIndex 8 gives "ctl10".
            If gridID < 8 Then
                lsIndex = CStr(0) & CStr(gridID + 2)
                Checkbox = CType(FindControl("gridGroup$ctl" & lsIndex & "$chkSel"), CheckBox)
            Else
                Checkbox = CType(FindControl("gridGroup$ctl" & CStr(gridID + 2) & "$chkSel"), CheckBox)
            End If
            If Not Checkbox Is Nothing Then
                Checkbox.Checked = True
                Checkbox.Enabled = False
            End If
            e.Item.Cells(2).Text = "ALL&nbsp;" & Session("EC_CustomLabel") & "&nbsp;Codes"
        End If
    End Sub
    Private Sub gridGroup_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridGroup.PageIndexChanged
        ' Passes the grid's current page index, converted to text, as the page key for
        ' fp_LoadGroups.
        fp_LoadGroups(True, gridGroup.CurrentPageIndex)
    End Sub
    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGroup.SortCommand
        ' Get Data & Bind it to the DataGrid
        ' Changing the Sorting Function
        Dim sSortParam As String
        ' Clicking the same column again flips the stored order. For example, a stored "ASC" gives
        ' DESC and stores "DESC". A different column always sorts ASC and leaves the stored order
        ' as it was.
        If Session("fs_LastSortField") = e.SortExpression.ToString() Then
            If Session("fs_ExpLastSortOrder") = "ASC" Then
                sSortParam = e.SortExpression.ToString() & " DESC"
                Session("fs_ExpLastSortOrder") = "DESC"
            Else
                sSortParam = e.SortExpression.ToString() & " ASC"
                Session("fs_ExpLastSortOrder") = "ASC"
            End If
        Else
            sSortParam = e.SortExpression.ToString() & " ASC"
        End If
        ' Save Last SortField to a Session Variable
        Session("fs_LastSortField") = e.SortExpression.ToString()
        Dim dtgrid As New DataTable
        Dim sSortsql As String
        ' Unlike the other group queries, this one has no IsInActive filter, so inactive groups
        ' appear after sorting.
        sSortsql = "SELECT XGID,XGName FROM ExpenseGroup  ORDER BY " & sSortParam & ";"
        dtgrid = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSortsql, 0, 10, Session("MaximumRecords"), True)
        gridGroup.DataSource = dtgrid
        gridGroup.DataBind()
        ' Re-ticks the user's saved groups on the newly bound rows and resets the page list,
        ' because the row positions changed with the sort.
        fp_LoadGroups()
        Session("ExpGroupPageList") = ""
    End Sub

    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        ' The server-side return path. It turns off scroll restoring and redirects to
        ' ExpenseCode.aspx.
        MaintainScrollPositionOnPostBack = False
        Response.Redirect("ExpenseCode.aspx")
    End Sub
    Private Sub LnkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkReturn.Click
        ' Same redirect as cmdReturn_Click, for the link control.
        MaintainScrollPositionOnPostBack = False
        Response.Redirect("ExpenseCode.aspx")
    End Sub
End Class
End Namespace
