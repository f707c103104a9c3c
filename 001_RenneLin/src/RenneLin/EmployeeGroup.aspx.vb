Option Strict Off
Imports System.data
Imports System.data.OleDb



Namespace RenneLin
Partial Class EmployeeGroup
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Holds the group list that fp_GridRecords binds to gridGroup; each call replaces it rather
    ''' than adding to it.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Page-level command reused by fp_GridRecords and fp_clearAll. fp_DisplaySelectedGroupValues,
    ''' fp_RefreshGrid and fp_SaveGroup declare a local l_Cmd, which hides this field inside them.
    ''' </summary>
    Dim l_Cmd As OleDbCommand
    ''' <summary>
    ''' Only fp_GridRecords writes this field; fp_DisplaySelectedGroupValues and fp_RefreshGrid use
    ''' local variables of the same name.
    ''' </summary>
    Dim sSQL As String

#Region " Web Form Designer Generated Code "

    Private designerPlaceholderDeclaration As System.Object

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request before the click handlers. The name, manager and ticked groups set
    ''' here are not final, because lblEmpId_PreRender reloads them from the database later in the
    ''' same request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here

        If Session("ID") <> Session.SessionID Then
            ' A request whose session ID does not match the one stored in Session("ID") gets only
            ' the expiry message. Response.End stops the page, so nothing below runs for it.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' First load only. Security must be applied before fp_GridRecords: when no groups exist,
        ' that method disables the save and clear buttons, and running security afterwards would
        ' switch them back on from the session rights.
        If Not Page.IsPostBack Then
            
            '<--  Implement the security  -->
            fp_ImplementEmployeeSecurity()

            '<--  Controls Attribute -->
            fp_ControlAttributes()

            '<-- Custom Display Eamployee Label -->
            fp_DisplayEmployeeCustomLabel()

            '<--  Populate Combos -->
            fp_PopulateCombos()

            '<--  MAC Settings -->
            fp_MacSettings()

            '<--  Display the  Records -->
            fp_GridRecords()

            'reset the grid page list
            Session("EmpGroupPageList") = ""

            'get EmpID
            txtEmpGrp.Text = Session("txtEmpID")
            ' Name and manager from session are only a first fill; fp_DisplaySelectedGroupValues
            ' overwrites them with the database values for the ID in txtEmpGrp when that employee
            ' exists.
            txtEmpName.Text = Session("txtEmpFName")
            txtEmpManager.Text = Session("txtEmpManager")
            
        End If

        ' Reset on every request. Client script sets this flag to 1 when the list popup or save is
        ' clicked, and the onfocus handler of txtEmpGrp posts back only while it is 1, so the page
        ' returned by that postback carries the flag at 0 again.
        HiddenField1.Value = 0
        ' A "yes" in Session("FrmGroups") rebinds the grid on this request, and the flag is then
        ' cleared so later postbacks do not rebind again.
        If Session("FrmGroups") = "yes" Then
            fp_GridRecords()
            Session("FrmGroups") = ""
        End If
    End Sub
    ''' <summary>
    ''' All four labels use the same custom employee label from session. The empty Catch swallows
    ''' any error, and the labels not yet set keep their markup text.
    ''' </summary>
    Private Sub fp_DisplayEmployeeCustomLabel()
        Try
            lblEmpId.Text = Session("gs_Employee_CusLabels_0") & " ID:"
            lblEmpName.Text = Session("gs_Employee_CusLabels_0") & " Name:"
            lblNewGroupID.Text = Session("gs_Employee_CusLabels_0") & " Manager:"
            lblTitle.Text = Session("gs_Employee_CusLabels_0") & " Groups"
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Image buttons and link buttons come in pairs, and each pair gets the same right: update for
    ''' save, delete for clear-all. fp_SaveGroup and fp_clearAll still check ff_MayEditEmployee on
    ''' their own.
    ''' </summary>
    Private Sub fp_ImplementEmployeeSecurity()
        cmdSave.enabled = Session("AllowGroupUpdate_Emp")
        lnkSave.enabled = Session("AllowGroupUpdate_Emp")
        cmdClearAll.enabled = Session("AllowGroupDelete_Emp")
        lnkClearAll.enabled = Session("AllowGroupDelete_Emp")
    End Sub
    ''' <summary>
    ''' Fixed inline widths for the three employee text boxes, set once on first load.
    ''' </summary>
    Private Sub fp_MacSettings()

        txtEmpGrp.Style.Add("width", "245")
        txtEmpName.Style.Add("width", "244")
        txtEmpManager.Style.Add("width", "246")
    End Sub
    

    Private Sub fp_GridRecords()

        ' Without the group-use right the grid is never bound, so fp_LoadGroups and the save loop
        ' find no rows to work on.
        If Session("AllowGroupToUse_Emp") = False Then
            Exit Sub
        End If

        Dim TotalRecords As Integer

        l_Cmd = New OleDbCommand("Select COUNT(EGID) FROM EmployeeGroup where IsVendorGroup=0 ;", Session("cnGlobal"))
        If IsDBNull(l_Cmd.ExecuteScalar) = False Then
            TotalRecords = l_Cmd.ExecuteScalar
        Else
            TotalRecords = 1
        End If
        l_Cmd.Dispose()
        l_Cmd = Nothing

        ' Lists only active (IsInActive=0) non-vendor groups, ordered by EGID. fp_clearAll and
        ' gridGroup_SortCommand filter on IsInActive <> -1 instead.
        sSQL = "SELECT EGID,EGName FROM EmployeeGroup where IsVendorGroup=0 and IsInActive=0 ORDER BY EGID;"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSQL, 0, 100, Session("MaximumRecords"))


        ' When groups exist, binding is followed by fp_LoadGroups(False, ""), so the ticks come
        ' from the stored group settings and not from a per-page session copy. When there are
        ' none, only the return buttons stay usable.
        If dt.Rows.Count > 0 Then
            gridGroup.DataSource = dt
            gridGroup.DataBind()
            fp_LoadGroups(False, "")
        Else
            lblNoGroup.Visible = True
            lblNoGroup.Text = "No Group Exist., Please create Employee Groups."
            cmdReturn.Enabled = True
            LnkReturn.Enabled = True
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdClearAll.Enabled = False
            lnkClearAll.Enabled = False
        End If
    End Sub
    Private Sub fp_ControlAttributes()

        ' Return closes the browser window on the client.
        cmdReturn.Attributes.Add("onclick", "javascript:window.close();")
        LnkReturn.Attributes.Add("onclick", "javascript:window.close();")

        '<--*******   New Help *****-->
        cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/employee/employee_group.htm',false);return false;")
        lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/employee/employee_group.htm',false);")
        ' The new-group buttons open Groups.aspx in employee mode in a separate window. The return
        ' false stops the click from posting this page back.
        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Employee','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Employee','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
    End Sub
    ''' <summary>
    ''' Ticks the checkbox of every grid row whose group ID appears in a settings string. The string
    ''' comes from gf_GetGroupSettings for the upper-cased user ID and "EMP_GROUP". The one
    ''' exception is when IsSession is set and PageNumber is found in Session("EmpGroupPageList");
    ''' then Session("EmpGroup_" &amp; PageNumber) is used. Boxes are only ticked here, never
    ''' cleared.
    ''' </summary>
    Private Sub fp_LoadGroups(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim bLoad As Boolean = True
        Dim GridRowCount As Integer

        Dim sRowNum As String = String.Empty
        Dim sEmpGroups As String

        Dim chk As System.Web.UI.WebControls.CheckBox
        Dim GridIndex As Integer
        Dim sGroup As String

        Try
            If (IsSession) Then
                If (Session("EmpGroupPageList") <> "") Then
                    If (Session("EmpGroupPageList").IndexOf(PageNumber) >= 0) Then
                        bLoad = False
                    Else
                        bLoad = True
                    End If
                Else
                    bLoad = True
                End If
            Else
                bLoad = True
            End If

            GridRowCount = Me.gridGroup.Items.Count

            If (bLoad = True) Then
                sEmpGroups = gf_GetGroupSettings(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")), "EMP_GROUP")
            Else
                sEmpGroups = Session("EmpGroup_" & PageNumber)
            End If

            If (sEmpGroups <> "") Then
                For GridIndex = 0 To GridRowCount - 1
                    ' Row checkbox IDs follow the DataGrid naming, where item index 0 is ctl02.
                    ' Because & binds more loosely than +, 0 & GridIndex + 2 gives "0" & 5 = "05"
                    ' for index 3. Larger indexes are used unpadded, e.g. index 10 gives "12".
                    If (GridIndex < 7) Then
                        sRowNum = 0 & GridIndex + 2
                    Else
                        sRowNum = GridIndex + 2
                    End If
                    sGroup = gridGroup.Items(GridIndex).Cells(1).Text & ""
                   
                    If (sGroup <> "") Then
                        ' This is a substring match: the row is ticked when its EGID text occurs
                        ' anywhere in the settings string, whatever separates the IDs there.
                        If (sEmpGroups.IndexOf(sGroup) >= 0) Then
                            chk = Me.FindControl("gridGroup$ctl" & sRowNum & "$chkSel")
                            If (Not chk Is Nothing) Then
                                chk.Checked = True
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        Finally
            GridRowCount = Nothing
            GridIndex = Nothing
            sGroup = Nothing
            sEmpGroups = Nothing
            chk = Nothing
            bLoad = False

        End Try
    End Sub
    ''' <summary>
    ''' Builds the employee list that the client-side GetItems lookup on txtEmpGrp reads under the
    ''' name EmpGroupData. Without the read/update-all right it holds only the current user, with
    ''' quotes doubled so the ID stays inside its SQL literal. Otherwise it holds every employee
    ''' whose Status is null or 'Active'.
    ''' </summary>
    Private Sub fp_PopulateCombos()

        Dim SQL As String

        If Session("AllowReadUpdateDeleteAll_Emp") = False Then
            SQL = "SELECT EmployeeID, EmployeeID as ID "
            SQL += " FROM Employee WHERE Employee.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "' AND (Status IS NULL OR Status='Active') ORDER BY EmployeeID;"
        Else
            SQL = "SELECT EmployeeID, EmployeeID as ID "
            SQL += " FROM Employee WHERE (Status IS NULL OR Status='Active') ORDER BY EmployeeID;"
        End If
        Session("EmpGroupData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SQL, 1, 10, Session("MaximumRecords"), True)


    End Sub
    ''' <summary>
    ''' The image button and the link button both save through fp_SaveGroup.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveGroup()
    End Sub
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveGroup()
    End Sub
    ''' <summary>
    ''' Called on every request from lblEmpId_PreRender, after the click handlers. It loads name and
    ''' manager for the ID in txtEmpGrp with a parameterized query and clears all row checkboxes
    ''' when the employee is found. In Finally it always calls fp_RefreshGrid, so the ticks end up
    ''' matching EmployeeGroupDetail. If no employee matches, the text boxes keep their previous
    ''' values.
    ''' </summary>
    Private Sub fp_DisplaySelectedGroupValues()
        Dim sSQL As String = String.Empty
        Dim rs As OleDbDataReader = Nothing
        Dim l_Cmd As OleDbCommand = Nothing
        Dim numrows As Int16 = gridGroup.Items.Count - 1
        Dim k As Int16
        Dim sRowNum As String = String.Empty
        Dim CbSelect As WebControls.CheckBox

        Dim sEmpid As String = txtEmpGrp.Text

        sSQL = "SELECT EmpFName, EmpManager FROM Employee WHERE EmployeeID = ?;"


        Try
            l_Cmd = New OleDbCommand(sSQL, Session("cnGlobal"))
            l_Cmd.Parameters.AddWithValue("?", sEmpid)
            rs = l_Cmd.ExecuteReader
            While rs.Read
                ' A null and an empty first name both show as an empty box; AndAlso keeps the
                ' empty-string test from reading a DBNull.
                If IsDBNull(rs("EmpFName")) = False AndAlso rs("EmpFName") <> "" Then
                    txtEmpName.Text = rs("EmpFName")
                Else
                    txtEmpName.Text = ""
                End If

                If IsDBNull((rs("EmpManager"))) = False Then
                    txtEmpManager.Text = rs("EmpManager")
                Else
                    txtEmpManager.Text = ""
                End If


                ' Indexes 0 to 7 are padded to two digits, e.g. k=3 gives "05" and k=7 gives "09";
                ' from k=8 the value is 10 and up.
                For k = 0 To numrows
                    If k < 8 Then
                        sRowNum = 0 & k + 2
                    Else
                        sRowNum = k + 2
                    End If

                    'Uncheck all checked records
                    CbSelect = Me.FindControl("gridGroup$ctl" & sRowNum & "$chkSel")
                    If (Not CbSelect Is Nothing) Then
                        If CbSelect.Checked Then
                            CbSelect.Checked = False
                        End If
                    End If

                Next k
            End While
        Catch ex As Exception
            ' On a database error the form shows blanks and a message instead of the previous
            ' employee's data; Finally still refreshes the grid.
            txtEmpName.Text = ""
            txtEmpManager.Text = ""
            lblNoGroup.Visible = True
            lblNoGroup.Text = "Unable to load the selected record."
        Finally
            If rs IsNot Nothing Then rs.Close()
            rs = Nothing
            sSQL = Nothing
            If l_Cmd IsNot Nothing Then l_Cmd.Dispose()
            l_Cmd = Nothing
            k = Nothing
            numrows = Nothing
            CbSelect = Nothing
            ' Runs in Finally, so the ticks are rebuilt from the database whether or not the
            ' lookup succeeded.
            fp_RefreshGrid(sEmpid)
            sEmpid = Nothing

        End Try
    End Sub
    ''' <summary>
    ''' Re-ticks rows from the EmployeeGroupDetail rows of pID. Each stored EGID is compared with
    ''' the cell 1 text of every grid row. In that branch it only sets ticks and relies on
    ''' fp_DisplaySelectedGroupValues having cleared them first. When pID has no rows at all, it
    ''' unticks every box itself.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pID As String)
        Dim sSQL As String = String.Empty
        Dim l_Cmd As OleDbCommand = Nothing
        Dim rs As OleDbDataReader = Nothing
        Dim numrows As Int16 = gridGroup.Items.Count - 1
        Dim k As Int16
        Dim sRowNum As String = String.Empty
        Dim CbSelect As WebControls.CheckBox

        sSQL = "Select EGID FROM EmployeeGroupDetail WHERE EmployeeID = ?;"


        Try
            l_Cmd = New OleDbCommand(sSQL, Session("cnGlobal"))
            l_Cmd.Parameters.AddWithValue("?", pID)
            rs = l_Cmd.ExecuteReader

            If (rs.HasRows) Then
                While rs.Read
                    For k = 0 To numrows
                        If k < 8 Then
                            sRowNum = 0 & k + 2
                        Else
                            sRowNum = k + 2
                        End If

                        CbSelect = Me.FindControl("gridGroup$ctl" & sRowNum & "$chkSel")

                        If (Not CbSelect Is Nothing) Then
                            ' Under Option Strict Off the reader value and the cell text are
                            ' compared late-bound, so the stored EGID must equal the text shown in
                            ' the grid.
                            If (rs("EGID") = gridGroup.Items(k).Cells(1).Text) Then
                                CbSelect.Checked = True
                            End If
                        End If
                    Next k
                End While

            Else
                For k = 0 To numrows
                    If k < 8 Then
                        sRowNum = 0 & k + 2
                    Else
                        sRowNum = k + 2
                    End If

                    CbSelect = Me.FindControl("gridGroup$ctl" & sRowNum & "$chkSel")

                    If (Not CbSelect Is Nothing) Then
                        CbSelect.Checked = False
                    End If
                Next
            End If

        Catch ex As Exception

        Finally
            If rs IsNot Nothing Then rs.Close()
            rs = Nothing
            If l_Cmd IsNot Nothing Then l_Cmd.Dispose()
            l_Cmd = Nothing
            sSQL = Nothing
            CbSelect = Nothing
            k = Nothing
            numrows = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Writes the ticks on the current grid page into EmployeeGroupDetail for the employee in
    ''' txtEmpGrp, but only if ff_MayEditEmployee allows it. Unticked groups are deleted, and ticked
    ''' groups are inserted when not yet present. Groups on other grid pages are neither read nor
    ''' changed.
    ''' </summary>
    Private Sub fp_SaveGroup()

        Dim sChecked As String = String.Empty
        Dim sUnChecked As String = String.Empty
        Dim sAllSQL As String = String.Empty
        Dim sEmpid As String = String.Empty
        Dim sRowNum As String = String.Empty
        Dim RowsCount As Integer = gridGroup.Items.Count
        Dim i As Integer
        Dim CbSelect As WebControls.CheckBox
        Dim l_Cmd As OleDbCommand
        Dim eguid As System.Guid

        sEmpid = txtEmpGrp.Text
        If Not ff_MayEditEmployee(sEmpid) Then Exit Sub

        Try
            'GetChecked, Non-Checked
            For i = 0 To RowsCount - 1
                ' Same ID scheme as fp_RefreshGrid: i=0 gives ctl02 and i=8 gives ctl10.
                If i < 8 Then
                    sRowNum = 0 & i + 2
                Else
                    sRowNum = i + 2
                End If
                CbSelect = Me.FindControl("gridGroup$ctl" & sRowNum & "$chkSel")

                If (Not CbSelect Is Nothing) Then
                    If CbSelect.Checked Then
                        ' Each ID is followed by a comma, so two ticked groups A and B give
                        ' "A,B,". Split then returns three elements, the last one empty.
                        sChecked = sChecked & gridGroup.Items(i).Cells(1).Text & ","
                    ElseIf CbSelect.Checked = False Then
                        sUnChecked = sUnChecked & gridGroup.Items(i).Cells(1).Text & ","
                    End If
                End If
            Next i

            'Save checkedRecords
            Dim StringArr() As String = Split(sChecked, ",")
            Dim StringArrNon() As String = Split(sUnChecked, ",")
            Dim arrLength As Integer = StringArrNon.Length

            ' A length above 1 means at least one unticked group was collected. One parameterized
            ' DELETE runs per element of the split list.
            If arrLength > 1 Then

                For i = 0 To arrLength - 1
                    sAllSQL = "DELETE FROM EmployeeGroupDetail WHERE (EmployeeID = ? AND EGID = ?);"
                    l_Cmd = New OleDbCommand(sAllSQL, Session("cnGlobal"))
                    l_Cmd.Parameters.AddWithValue("?", sEmpid)
                    l_Cmd.Parameters.AddWithValue("?", StringArrNon(i))
                    l_Cmd.ExecuteNonQuery()
                    l_Cmd.Dispose()
                Next
            End If
            Dim sDATE As String

            ' The timestamp is UTC, and its delimiter depends on the provider: single quotes for
            ' SQL, # (the Access-style date literal) for any other provider.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sDATE = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
            Else
                sDATE = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
            End If

            arrLength = StringArr.Length
            ' The loop stops at Length - 2 to skip the empty element left by the trailing comma.
            ' ff_ChechDupe prevents a second row for the same employee and group, and each new row
            ' gets a fresh GUID as EGDetailID.
            If arrLength > 1 Then

                For i = 0 To arrLength - 2
                    If StringArr(i) <> "" AndAlso ff_ChechDupe(sEmpid, StringArr(i)) = False Then
                        eguid = System.Guid.NewGuid
                        sAllSQL = "INSERT INTO EmployeeGroupDetail(EGDetailID, EmployeeID, EGID,LastUpdated) " & _
                        "VALUES('" & eguid.ToString & "' , ?,?," & sDATE & ");"
                        l_Cmd = New OleDbCommand(sAllSQL, Session("cnGlobal"))
                        l_Cmd.Parameters.AddWithValue("?", sEmpid)
                        l_Cmd.Parameters.AddWithValue("?", StringArr(i))
                        l_Cmd.ExecuteNonQuery()
                        l_Cmd.Dispose()
                    End If
                Next
            End If
        Catch ex As Exception
            ' Errors are rethrown with their original stack trace; commands already executed
            ' before the failure are not undone here.
            Throw
        Finally
            l_Cmd = Nothing
            RowsCount = Nothing
            i = Nothing
            sChecked = Nothing
            sUnChecked = Nothing
            sAllSQL = Nothing
            sEmpid = Nothing
            CbSelect = Nothing
            eguid = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Returns True when EmployeeGroupDetail already has at least one row for employee val1 and
    ''' group val2. fp_SaveGroup inserts only when this is False.
    ''' </summary>
    Private Function ff_ChechDupe(ByVal val1 As String, ByVal val2 As String) As Boolean
        Dim l_Cmd1 As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM EmployeeGroupDetail WHERE EmployeeID=? AND EGID=?", Session("cnGlobal"))
        l_Cmd1.Parameters.AddWithValue("?", val1)
        l_Cmd1.Parameters.AddWithValue("?", val2)

        If (l_Cmd1.ExecuteScalar > 0) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Gate used by fp_SaveGroup and fp_clearAll before they change anything. The comparison of
    ''' pEmpID with the current user ignores case.
    ''' </summary>
    Private Function ff_MayEditEmployee(ByVal pEmpID As String) As Boolean
        ' The employees the Employee list offers: all with the read/update-all right, otherwise the
        ' user and, with the whom-I-manage right, the employees the user manages.
        If Session("AllowReadUpdateDeleteAll_Emp") = True OrElse UCase(pEmpID) = UCase(Session("gs_UserID") & "") Then Return True
        If Session("AllowReadUpdate_Emp_whomIManage") = False Then Return False
        ' With the whom-I-manage right, access needs an Employee row for pEmpID whose EmpManager
        ' equals the current user ID.
        Dim l_Cmd1 As OleDbCommand = New OleDbCommand("SELECT Count(*) FROM Employee WHERE EmployeeID=? AND EmpManager=?", Session("cnGlobal"))
        l_Cmd1.Parameters.AddWithValue("?", pEmpID)
        l_Cmd1.Parameters.AddWithValue("?", Session("gs_UserID") & "")
        Return l_Cmd1.ExecuteScalar > 0
    End Function
    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearAll.Click
        fp_clearAll()
    End Sub
    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        fp_clearAll()
    End Sub
    ''' <summary>
    ''' Removes every group of the employee except ALL, then rebinds gridGroup, which recreates the
    ''' checkboxes unticked. gridGroup_ItemDataBound re-ticks the ALL row, and lblEmpId_PreRender
    ''' later re-ticks rows from the database.
    ''' </summary>
    Private Sub fp_clearAll()

        Dim gobjds As DataTable = New DataTable
        Dim SQL As String
        Dim sEmpid As String = txtEmpGrp.Text
        If Not ff_MayEditEmployee(sEmpid) Then Exit Sub
        ' The ALL group stays: its box is always ticked and cannot be cleared.
        l_Cmd = New OleDbCommand("DELETE FROM EmployeeGroupDetail WHERE EmployeeID = ? AND EGID <> ?;", Session("cnGlobal"))
        l_Cmd.Parameters.AddWithValue("?", sEmpid)
        l_Cmd.Parameters.AddWithValue("?", "ALL")
        l_Cmd.ExecuteNonQuery()
        l_Cmd.Dispose()
        l_Cmd = Nothing
        SQL = "SELECT EGID,EGName FROM EmployeeGroup where IsVendorGroup=0 AND IsInActive <>-1  ORDER BY EGID;"

        gobjds = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SQL, 0, 100, Session("MaximumRecords"))
        gridGroup.DataSource = gobjds
        gridGroup.DataBind()

    End Sub
    ''' <summary>
    ''' For the ALL row the checkbox is forced on and disabled. The name cell shows ALL plus the
    ''' custom label with an s, e.g. a label of Employee gives "ALL Employees"; the &amp;nbsp; keeps
    ''' the words on one line.
    ''' </summary>
    Protected Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGroup.ItemDataBound
        
        If e.Item.Cells(1).Text.Trim = "ALL" Then
            Dim sId As String = String.Empty
            Dim i As Int16 = e.Item.ItemIndex
            Dim chk As System.Web.UI.WebControls.CheckBox

            ' Here i=7 is padded to "09" and i=8 gives 10, the same as the refresh and save loops.
            If i < 8 Then
                sId = 0 & (i + 2)
                chk = Me.FindControl("gridGroup$ctl" & sId & "$chkSel")
            Else
                chk = Me.FindControl("gridGroup$ctl" & (i + 2) & "$chkSel")
            End If

            If (Not chk Is Nothing) Then
                chk.Checked = True
                chk.Enabled = False
            End If

            e.Item.Cells(2).Text = "ALL&nbsp;" & Session("gs_Employee_CusLabels_0") & "s"

        End If
        
    End Sub
    ''' <summary>
    ''' Sets the new page and rebinds through fp_GridRecords, which already ticks from stored
    ''' settings. It then calls fp_LoadGroups again with the page index, converted to text under
    ''' Option Strict Off, so a per-page session copy is used when the page list names that page.
    ''' </summary>
    Private Sub gridGroup_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridGroup.PageIndexChanged
        gridGroup.CurrentPageIndex = e.NewPageIndex
        fp_GridRecords()
        fp_LoadGroups(True, gridGroup.CurrentPageIndex)
    End Sub
    ''' <summary>
    ''' Clicking the same column again flips between ASC and DESC; a different column starts at ASC.
    ''' For example, clicking EGName twice gives "EGName ASC" and then "EGName DESC". The last field
    ''' and order are kept in session across postbacks.
    ''' </summary>
    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGroup.SortCommand


        Dim sSortString As String
        'Prepare the Sort String as Each time user clicks on Ascending/Descending Sort
        If Session("fs_EmpLastSortField") = e.SortExpression.ToString() Then
            If Session("fs_EmpLastSortOrder") = "ASC" Then
                sSortString = e.SortExpression.ToString() & " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else

                sSortString = e.SortExpression.ToString() & " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            sSortString = e.SortExpression.ToString() & " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If
        Session("fs_EmpLastSortField") = e.SortExpression.ToString()

        Dim gobjds As DataTable = New DataTable
        Dim SQL As String
        ' The chosen column and direction replace the fixed EGID order used by fp_GridRecords.
        SQL = "SELECT EGID,EGName FROM EmployeeGroup where IsVendorGroup=0  AND IsInActive <>-1     ORDER BY " & sSortString & ";"
        gobjds = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SQL, 0, 10, Session("MaximumRecords"), True)
        gridGroup.DataSource = gobjds
        gridGroup.DataBind()
        fp_LoadGroups()

        ' Clearing the page list makes later fp_LoadGroups calls read stored settings again
        ' instead of any per-page session copy.
        Session("EmpGroupPageList") = ""
    End Sub
    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        'server redirect
        Me.MaintainScrollPositionOnPostBack = False
        ' Response.Redirect ends this response, so nothing after it runs.
        Response.Redirect("Employee.aspx")
    End Sub
    Private Sub LnkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkReturn.Click
        'server redirect
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Employee.aspx")

    End Sub
    ''' <summary>
    ''' Client handlers are added on every request before rendering. The list popup is given
    ''' txtEmpGrp as its target box, and both list controls set HiddenField1 to 1. When focus then
    ''' returns to txtEmpGrp, that flag triggers a postback, and its lblEmpId_PreRender loads the
    ''' employee now in the box.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

        '<-- Links -->
        listlink.Attributes.Add("href", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtEmpGrp&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtEmpGrp&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;")
        
        listlink.Attributes.Add("onclick", "document.getElementById('HiddenField1').value=1;")
                
        ' Typing filters the EmpGroupData list that fp_PopulateCombos stored, and leaving the box
        ' hides the lstMatch list. Autocomplete off keeps the browser's own suggestions from
        ' appearing over it.
        txtEmpGrp.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'EmpGroupData',true)")
        
        txtEmpGrp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpGrp')")

        txtEmpGrp.Attributes.Add("autocomplete", "off")

        txtEmpGrp.Attributes.Add("onfocus", "if( document.getElementById('HiddenField1').value==1) __doPostBack('txtEmpGrp','');")
        
        ' Save also sets the flag, so the next focus on txtEmpGrp after a save posts back as well.
        cmdSave.Attributes.Add("onclick", "document.getElementById('HiddenField1').value=1;")
        lnkSave.Attributes.Add("onclick", "document.getElementById('HiddenField1').value=1;")
        ' list button
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")


    End Sub
    ''' <summary>
    ''' Hooked to the label's PreRender so that the employee lookup and the ticks run after every
    ''' click handler on each request. This way the page shows the state just saved or cleared.
    ''' </summary>
    Protected Sub lblEmpId_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblEmpId.PreRender
        fp_DisplaySelectedGroupValues()
    End Sub

End Class
End Namespace
