Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Namespace RenneLin
Public Class ProjectGroup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Client-side flag: Save sets it to 1 in the browser and every server render writes 0 back, so
    ''' its value tells the text box's onfocus script whether to post back.
    ''' </summary>
    Protected WithEvents HiddenField1 As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Each row's cell 1 holds the group's PGID and cell 2 its name; a checkbox named chkSel marks
    ''' membership of the project typed in txtProjGrp.
    ''' </summary>
    Protected WithEvents gridProject As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblNoGroup As Global.System.Web.UI.WebControls.Label
    Protected WithEvents hiddenTest As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents cmdNewHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkNewHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClearAll As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents cmdReturn As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClearAll As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReturn As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkNew As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdNew As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Panel4 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents imgList As Global.System.Web.UI.WebControls.Image
    Protected WithEvents txtProjGrp As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents lblProjId As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjectName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjManager As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblProjMan As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlClientGroup As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Private designerPlaceholderDeclaration As System.Object
    ''' <summary>
    ''' Shared by fp_PopulateCombos and fp_GridRecords; Page_Load calls them in that order, so the
    ''' project list is stored in session before this field is overwritten with the group rows.
    ''' </summary>
    Dim dt As New DataTable
    Dim fb_ClearAll As Boolean 'Clear All leaves the boxes unticked until the next request

    ''' <summary>
    ''' Typed access to the request's profile, cast to the default profile class.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

#Region " Web Form Designer Generated Code "
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
#End Region

#Region "  Code Scope  "
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' Rejects requests whose session check fails. It builds the screen only on the first request
    ''' and rebinds the grid on later requests only when the FrmGroups flag asks for it.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, _
                        ByVal e As System.EventArgs) Handles MyBase.Load

        ' Session("ID") must hold this session's own ID; otherwise the expiry message is written
        ' and Response.End stops the rest of the page from running.
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Security runs before the grid is filled because fp_GridRecords may disable Save and
        ' Clear All again when no groups exist.
        If Not Page.IsPostBack Then
            fp_ImplementProjectSecurity()
            fp_ControlAttributes()
            'Display the labels in the screen based on the entries in the preference settings
            fp_DisplayCustomLabels()
            'Populate the combos
            fp_PopulateCombos()
            'Setting for Macintosh interface
            fp_MacSettings()
            'To populate grid with existing records
            fp_GridRecords()
            ' Empties the list of pages whose selections were kept in session, so fp_LoadGroups
            ' reads the stored group settings again.
            Session.Item("ProjGroupPageList") = ""
            txtProjGrp.Focus()
            ' Prefills the project picked on the calling screen; during PreRender
            ' fp_DisplaySelectedGroupValues uses this text to tick its groups.
            txtProjGrp.Text = CType(Session.Item("ProjectID"), String)
            lblProjName.Text = CType(Session.Item("ProjectName"), String)
            lblProjMan.Text = CType(Session.Item("PMGR"), String)
        End If
        ' Set in session from outside this page; the grid is rebound once and the flag cleared, so
        ' later postbacks do not reload it again.
        If Session.Item("FrmGroups") = "yes" Then
            fp_GridRecords()
            Session.Item("FrmGroups") = ""
        End If

    End Sub
#End Region
    ''' ________________________________________________
    ''' <summary>
    ''' Following code is used to display the labels in the screen based on the entries in the preference settings
    ''' </summary>
    ''' ________________________________________________
    Private Sub fp_DisplayCustomLabels()
        Try
            ' With a custom label such as "Job", the three captions become "Job ID", "Job Name"
            ' and "Job Manager"; any exception leaves the design-time captions in place.
            lblProjId.Text = CType(Session.Item("gs_Project_CusLabels_0") & " ID", String)
            lblProjectName.Text = CType(Session.Item("gs_Project_CusLabels_0") & " Name", String)
            lblProjManager.Text = CType(Session.Item("gs_Project_CusLabels_0") & " Manager", String)
        Catch objExcept As Exception
            ' do nothing
        End Try
    End Sub
    ''' ________________________________________________
    '''<summary>    
    ''' To handle record level security    
    ''' Immediate Updations of record level and object level security changes    
    ''' Allow user based on their login access.    
    ''' </summary>    
    ''' ________________________________________________
    Private Sub fp_ImplementProjectSecurity()

        'Immediate Updations of record level and object level security changes
        'Allow user based on their login access.  

        Me.cmdClearAll.Enabled = CType(Session.Item("AllowGroupDelete_Proj"), Boolean)
        ' CType of a missing session value to Boolean gives False, so a permission that was never
        ' set leaves Clear All and Save disabled.
        Me.lnkClearAll.Enabled = CType(Session.Item("AllowGroupDelete_Proj"), Boolean)
        Me.cmdSave.Enabled = CType(Session.Item("AllowGroupUpdate_Proj"), Boolean)
        Me.lnkSave.Enabled = CType(Session.Item("AllowGroupUpdate_Proj"), Boolean)
    End Sub

    ''' <summary>
    ''' To populate grid with existing records
    ''' </summary>
    Private Sub fp_GridRecords()
        ' Without the AllowGroupToUse_Proj permission the method returns before binding, so the
        ' grid stays empty and no saved groups are ticked.
        Dim iRecordCount As Integer
        Dim GrpCommand As OleDbCommand
        'Immediate Updations of record level and object level security changes
        'Allow user based on their login access.
        If Session.Item("AllowGroupToUse_Proj") = False Then
            Exit Sub
        End If

        ' The number of project-to-group links becomes the grid's virtual item count; a DBNull
        ' result is replaced by 1.
        GrpCommand = New OleDbCommand("Select COUNT(PGID) FROM ProjectGroupDetail;", CType(Session.Item("cnGlobal"), OleDbConnection))
        If Not IsDBNull(GrpCommand.ExecuteScalar) Then
            iRecordCount = CType(GrpCommand.ExecuteScalar(), Integer)
        Else
            iRecordCount = 1
        End If
        GrpCommand.Dispose()

        Me.gridProject.VirtualItemCount = iRecordCount

        ' Only groups with IsInActive = 0 are listed, ordered by PGID.
        Dim strsql As String = "SELECT PGID,PGName FROM ProjectGroup where IsInActive=0 ORDER BY PGID;"
        dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), strsql, 0, 100, CType(Session.Item("MaximumRecords"), Integer), False)

        ' When groups exist they are bound and then ticked from the user's saved settings.
        ' Otherwise a message replaces the grid, and only Return stays usable.
        If dt.Rows.Count > 0 Then
            Me.gridProject.DataSource = dt
            Me.gridProject.DataBind()
            fp_LoadGroups()
        Else
            lblNoGroup.Visible = True
            lblNoGroup.Text = "No Group Exist. Please create new Project groups using BillQuick application."
            Me.cmdReturn.Enabled = True
            Me.lnkReturn.Enabled = True
            Me.cmdSave.Enabled = False
            Me.lnkSave.Enabled = False
            Me.cmdClearAll.Enabled = False
            Me.lnkClearAll.Enabled = False
        End If

    End Sub
    ''' ________________________________________________
    ''' <summary>
    ''' MAC logic for coordination + custom setting
    ''' </summary>
    ''' ________________________________________________
    Private Sub fp_MacSettings()
        ' Fixes the project name and manager labels at 260 pixels wide.
        Me.lblProjMan.Style.Add("width", "260px")
        Me.lblProjName.Style.Add("width", "260px")
    End Sub
    ''' ________________________________________________
    ''' <summary>
    ''' Add the attributes for view objects like HTML controls.
    ''' </summary>    
    '''______________________________________________________
    Private Sub fp_ControlAttributes()
        ' Return closes the pop-up window in the browser; the server-side click handlers redirect
        ' to Project.aspx instead.
        Me.cmdReturn.Attributes.Add("onclick", "javascript:window.close();")
        Me.lnkReturn.Attributes.Add("onclick", "javascript:window.close();")
        ' The image button's script ends with return false so the click does not also post back;
        ' the link uses its href instead.
        Me.cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/project/project_group.htm',false);return false;")
        Me.lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/project/project_group.htm',false);")
        ' New opens the shared Groups page in project mode in a separate window and cancels the
        ' postback.
        Me.cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Project','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        Me.lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Project','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
    End Sub
    ''' ________________________________________________
    ''' <summary>
    ''' To populate the combo. Here it is Project ID.
    ''' </summary>
    ''' ________________________________________________
    Private Sub fp_PopulateCombos()
        Dim commandstring As String
        ' Builds the list of project IDs offered for the txtProjGrp text box.
        commandstring = "SELECT ProjectID AS ID  "
        commandstring += " FROM Project "

        ' Add Employee Control    
        If Session.Item("giProject_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' Employee control applies only when it is not skipped, security is on and the user is
            ' not SUPERVISOR. It then joins in the rows of EmployeeControl with ControlType 1 for
            ' this user. Quotes in the user ID are doubled, so O'Neil becomes O''Neil inside the
            ' literal.
            commandstring += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') EC "
            commandstring += " ON Project.ProjectID = EC.ControlID  "
        End If

        ' Projects with no status, or with status Active or Main, are listed, sorted by ID.
        commandstring += " WHERE (ProjectStatus IS NULL OR ProjectStatus ='Active' OR ProjectStatus = 'Main') ORDER BY ProjectID ;"
        dt = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), commandstring, 0, 10, CType(Session.Item("MaximumRecords"), Integer), True)
        ' Kept in session under ProjGroupData, the name that the text box's onkeyup script passes
        ' to GetItems.
        Session.Item("ProjGroupData") = dt
    End Sub
#Region "  Methods utilized in form  "
    'Item Bound Event of Grid 
    Protected Sub gridProject_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        ' A group whose PGID is ALL is always shown ticked and cannot be unticked, and its name is
        ' replaced by a plural of the custom label.
        Dim strIndx As String = String.Empty
        If e.Item.Cells(1).Text.Trim = "ALL" Then
            Dim index As Short = CType(e.Item.ItemIndex, Short)
            ' Rows are created as ctl02, ctl03 and so on, two digits wide: item 0 gives "02", item
            ' 7 gives "09" and item 8 gives "10". The same numbering is rebuilt wherever a row
            ' checkbox is looked up.
            If index < 8 Then
                strIndx = CStr(0) & CStr(index + 2)
            Else
                strIndx = CStr(index + 2)
            End If

            ' The checkbox is found through its unique ID path, grid name, row control and chkSel
            ' joined by "$".
            Dim str As String = "gridProject$ctl" & strIndx & "$chkSel"
            Dim chk As CheckBox

            chk = CType(FindControl(str), CheckBox)
            If chk IsNot Nothing Then
                chk.Checked = True
                chk.Enabled = False
            End If

            ' With the label "Project" the name cell shows "ALL Projects", the two words joined by
            ' a non-breaking space.
            e.Item.Cells(2).Text = "ALL&nbsp;" & Session.Item("gs_Project_CusLabels_0") & "s"
        End If
    End Sub

    'Page Index Changed Event of Grid 
    Private Sub gridProject_PageIndexChanged(ByVal sender As Object, _
            ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) _
            Handles gridProject.PageIndexChanged
        ' Reloads the selections for the grid's current page index and asks for the session copy
        ' of that page when one was recorded.
        fp_LoadGroups(True, CType(gridProject.CurrentPageIndex, String))
    End Sub

    ''' <summary>
    ''' Ticks the rows whose PGID appears in a comma-joined settings string. With default arguments
    ''' the string always comes from gf_GetGroupSettings for the upper-cased user and PROJ_GROUP.
    ''' The session copy ProjGroup_&lt;page&gt; is used only when paging and the page number is
    ''' found in ProjGroupPageList.
    ''' </summary>
    Private Sub fp_LoadGroups(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim blnLoadSettings As Boolean = True
        Dim strIndex As String = String.Empty
        Dim intI As Integer
        Dim gs_Groups As String
        If IsSession = True Then
            If Session.Item("ProjGroupPageList") <> "" Then
                ' This is a substring search on the page list text, not a comparison of whole
                ' entries.
                If Session.Item("ProjGroupPageList").IndexOf(PageNumber) >= 0 Then
                    blnLoadSettings = False
                Else
                    blnLoadSettings = True
                End If
            Else
                blnLoadSettings = True
            End If
        Else
            blnLoadSettings = True
        End If
        If blnLoadSettings Then
            gs_Groups = gf_GetGroupSettings(CType(Session.Item("cnGlobal"), OleDbConnection), UCase(Session.Item("gs_UserID")), "PROJ_GROUP", "")
        Else
            gs_Groups = CType(Session.Item("ProjGroup_" & PageNumber), String)
        End If
        ' With no saved settings nothing is ticked, and the boxes keep their current state.
        If gs_Groups = "" Then Exit Sub
        ' The loop starts at the second grid row, and the two-digit control name is built from the
        ' row index as in ItemDataBound.
        For intI = 1 To Me.gridProject.Items.Count - 1
            If intI < 8 Then
                strIndex = CStr(0) & CStr(intI + 2)
            Else
                strIndex = CStr(intI + 2)
            End If
            ' Concatenating with "" turns a Nothing cell text into an empty string, so empty PGIDs
            ' are skipped.
            Dim str As String = String.Concat(gridProject.Items(intI).Cells(1).Text, "")
            If str <> "" Then
                ' Also a substring test: PGID "G1" is found in the settings "G1,G2,".
                If gs_Groups.IndexOf(str) >= 0 Then
                    Dim chk As CheckBox
                    chk = CType(FindControl("gridProject$ctl" & strIndex & "$chkSel"), CheckBox)
                    If chk IsNot Nothing Then
                        chk.Checked = True
                    End If
                End If
            End If
        Next
    End Sub

    'Grid Sort Command
    Private Sub gridProject_SortCommand(ByVal source As Object, _
                ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) _
                Handles gridProject.SortCommand
        Dim strSortString As String
        ' Clicking the same column again flips the order. Clicking PGName twice gives "PGName ASC"
        ' and then "PGName DESC", and a different column always starts at ASC.
        If Session.Item("fs_LastSortField") = e.SortExpression.ToString() Then
            If Session.Item("fs_LastSortOrder") = "ASC" Then
                strSortString = e.SortExpression.ToString() + " DESC"
                Session.Item("fs_LastSortOrder") = "DESC"
            Else
                strSortString = e.SortExpression.ToString() + " ASC"
                Session.Item("fs_LastSortOrder") = "ASC"
            End If
        Else
            strSortString = e.SortExpression.ToString() + " ASC"
            Session.Item("fs_LastSortOrder") = "ASC"
        End If
        ' The field and order are kept in session, so the toggle works across postbacks.
        Session.Item("fs_LastSortField") = e.SortExpression.ToString()


        Dim dtGrid As New DataTable
        ' This query lists every group whose IsInActive is not -1, with the sort text appended
        ' after ORDER BY.
        Dim strsql As String = "SELECT PGID, PGName FROM ProjectGroup where IsInActive <>-1  ORDER BY " + strSortString + ";"
        dtGrid = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), strsql, 0, 10, CType(Session.Item("MaximumRecords"), Integer), True)

        Me.gridProject.DataSource = dtGrid
        Me.gridProject.DataBind()
        ' Rebinding clears the checkboxes, so the saved settings are applied again and the
        ' per-page list is reset.
        fp_LoadGroups()
        Session.Item("ProjGroupPageList") = ""
    End Sub

    'If the Groups existing on click of ID link This function 
    'will fill the corresponding check box 
    Private Sub fp_RefreshGrid(ByVal pID As String)
        ' Ticks the grid rows whose PGID is linked to the project pID in ProjectGroupDetail. When
        ' the project has no links, every checkbox is cleared instead.
        Dim strSearch As String = String.Empty
        Dim intCount As Short = CType(gridProject.Items.Count - 1, Short)
        Dim strIndex As String = String.Empty
        strSearch = "Select PGID FROM ProjectGroupDetail WHERE ProjectID = ?;"
        Dim cmdGroup As New OleDbCommand(strSearch, CType(Session.Item("cnGlobal"), OleDbConnection))
        cmdGroup.Parameters.AddWithValue("?", pID)
        Dim readerGroup As OleDbDataReader = cmdGroup.ExecuteReader()

        Dim intI As Short
        ' Each detail row is compared with every grid row, so a project with 3 links in a grid of
        ' 10 rows makes 30 comparisons. Matching rows are ticked and others are left as they are.
        If readerGroup.HasRows Then
            While readerGroup.Read()
                For intI = 0 To intCount
                    If intI < 8 Then
                        strIndex = CStr(0) & CStr(intI + 2)
                    Else
                        strIndex = CStr(intI + 2)
                    End If
                    Dim chk As CheckBox
                    chk = CType(FindControl("gridProject$ctl" & strIndex & "$chkSel"), CheckBox)
                    If chk IsNot Nothing Then
                        ' The PGID from the database is compared with the text shown in the row's
                        ' cell 1.
                        If readerGroup.Item("PGID") = gridProject.Items.Item(intI).Cells(1).Text Then
                            chk.Checked = True
                        End If
                    End If
                Next
            End While
        Else
            For intI = 0 To intCount
                If intI < 8 Then
                    strIndex = CStr(0) & CStr(intI + 2)
                Else
                    strIndex = CStr(intI + 2)
                End If
                Dim chk As CheckBox
                chk = CType(FindControl("gridProject$ctl" & strIndex & "$chkSel"), CheckBox)
                If chk IsNot Nothing Then
                    chk.Checked = False
                End If
            Next
        End If
        ' The reader must be closed before another command uses the shared session connection.
        readerGroup.Close()
        cmdGroup.Dispose()

    End Sub
    ''' <summary>
    ''' Rebinds the groups, which recreates the checkboxes unticked. The flag set at the end stops
    ''' lblProjName's PreRender from ticking them again from the database in this request.
    ''' </summary>
    Private Sub fp_clearAll()

        Dim dtGrid As New DataTable

        Dim strsql As String = "SELECT PGID,PGName FROM ProjectGroup where IsInActive <>-1 ORDER BY PGID;"
        dtGrid = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), strsql, 0, 10, CType(Session.Item("MaximumRecords"), Integer), False)

        Me.gridProject.DataSource = dtGrid
        Me.gridProject.DataBind()
        ' Nothing is deleted here; the links change only if Save is pressed with the boxes left
        ' unticked.
        fb_ClearAll = True
    End Sub
    Private Sub cmdClearAll_Click(ByVal sender As Object, _
            ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles cmdClearAll.Click
        fp_clearAll()
    End Sub
    Private Sub lnkClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        fp_clearAll()
    End Sub
    'Save the changes in the groups of the particular ID 
    Private Sub cmdSave_Click(ByVal sender As Object, _
            ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles cmdSave.Click
        fp_SaveGroup()
    End Sub
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveGroup()
    End Sub
    'Display the Of chosen ID so that user can select the 
    'different groups membership and save it. 
    Public Sub fp_DisplaySelectedGroupValues()
        ' Runs on every request from lblProjName's PreRender unless Clear All ran. It looks up the
        ' project typed in txtProjGrp, refreshes its name and manager labels, unticks all rows and
        ' then ticks the project's stored groups through fp_RefreshGrid.
        Dim intCount As Short = CType(gridProject.Items.Count - 1, Short)
        Dim strIndex As String = String.Empty
        Dim strProjectID As String = txtProjGrp.Text
        Dim strSearch As String = "SELECT ProjectName, EmployeeID FROM Project WHERE ProjectId = ?;"
        Dim cmdGrp As New OleDbCommand(strSearch, CType(Session.Item("cnGlobal"), OleDbConnection))
        cmdGrp.Parameters.AddWithValue("?", strProjectID)
        Dim readerGrp As OleDbDataReader = cmdGrp.ExecuteReader()
        ' For a project ID that is not found the loop body never runs: the labels and checkboxes
        ' keep their state, and fp_RefreshGrid then clears every box.
        While readerGrp.Read()
            If IsDBNull(readerGrp.Item("ProjectName")) Then

            Else
                lblProjName.Text = readerGrp.Item("ProjectName")
            End If
            If IsDBNull(readerGrp.Item("EmployeeID")) Then

            Else
                lblProjMan.Text = readerGrp.Item("EmployeeID")
            End If
            Dim intI As Short
            For intI = 0 To intCount
                If intI < 8 Then
                    strIndex = CStr(0) & CStr(intI + 2)
                Else
                    strIndex = CStr(intI + 2)
                End If
                Dim chk As CheckBox
                chk = CType(FindControl("gridProject$ctl" & strIndex & "$chkSel"), CheckBox)
                ' Unticking before fp_RefreshGrid is needed because that method only ticks when
                ' links exist and never clears boxes for other groups.
                If chk IsNot Nothing Then
                    If chk.Checked = True Then
                        chk.Checked = False
                    End If
                End If
            Next
        End While
        ' Closed before fp_RefreshGrid opens a reader on the same connection.
        readerGrp.Close()
        fp_RefreshGrid(strProjectID)
    End Sub

    ''' <summary>
    ''' Makes the stored links of the project in txtProjGrp match the checkboxes. Each unticked
    ''' group's link is deleted, and each ticked group gets a new link unless one already exists.
    ''' </summary>
    Private Sub fp_SaveGroup()
        Dim strRemoveGroups As String = String.Empty
        Dim strAddGroups As String = String.Empty
        Dim strDel As String = String.Empty
        Dim strIns As String = String.Empty
        Dim strIndex As String = String.Empty
        Dim intCount As Integer = gridProject.Items.Count
        Dim strProjectID As String = txtProjGrp.Text
        Dim intI As Integer
        ' Each checked row adds "PGID," to the add list and each unchecked row adds it to the
        ' remove list; rows whose checkbox is not found go in neither.
        For intI = 0 To intCount - 1
            If intI < 8 Then
                strIndex = CStr(0) & CStr(intI + 2)
            Else
                strIndex = CStr(intI + 2)
            End If
            Dim chk As CheckBox
            chk = CType(FindControl("gridProject$ctl" & strIndex & "$chkSel"), CheckBox)
            If chk IsNot Nothing Then
                If chk.Checked = True Then
                    strAddGroups = strAddGroups + gridProject.Items(intI).Cells(1).Text + ","
                Else
                    If chk.Checked = False Then
                        strRemoveGroups = strRemoveGroups + gridProject.Items(intI).Cells(1).Text + ","
                    End If
                End If
            End If
        Next
        ' Because of the trailing comma, Split yields one extra empty element: "G1,G2," gives
        ' "G1", "G2" and "".
        Dim gs_AddGroup() As String = Split(strAddGroups, ",")
        Dim gs_RemoveGroup() As String = Split(strRemoveGroups, ",")
        ' The last index therefore points at the empty element. With 3 elements intLast is 2, the
        ' loop runs over indexes 0 and 1, and a list with no entries (one empty element, intLast
        ' 0) is skipped.
        Dim intLast As Integer = gs_RemoveGroup.Length - 1

        ' Deleting a pair that is not stored affects no rows, so unticked groups can always be
        ' sent.
        If intLast >= 1 Then
            For intI = 0 To intLast - 1
                strDel = "DELETE FROM ProjectGroupDetail WHERE (ProjectID = ? AND PGID = ?);"
                Dim cmdDel As New OleDbCommand(strDel, CType(Session.Item("cnGlobal"), OleDbConnection))
                cmdDel.Parameters.AddWithValue("?", strProjectID)
                cmdDel.Parameters.AddWithValue("?", gs_RemoveGroup(intI))
                cmdDel.ExecuteNonQuery()
                cmdDel.Dispose()
            Next
        End If

        Dim sDateTime As String
        ' The UTC time is written as a date literal: quoted for the SQL provider, otherwise
        ' wrapped in # as Access-style SQL expects.
        If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
            sDateTime = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
        Else
            sDateTime = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
        End If

        ' The add list uses the same trailing-comma rule as the remove list.
        intLast = gs_AddGroup.Length - 1
        If intLast >= 1 Then
            For intI = 0 To intLast - 1
                ' Pairs that already exist are skipped, so saving twice with the same boxes ticked
                ' adds no second row.
                If ff_ChechDupe(strProjectID, gs_AddGroup(intI)) = False Then
                    strIns = "INSERT INTO ProjectGroupDetail(PGDetailID,ProjectID, PGID,LastUpdated) VALUES(?,?,?," & sDateTime & ");"
                    Dim cmdIns As New OleDbCommand(strIns, CType(Session.Item("cnGlobal"), OleDbConnection))
                    ' Each new link row gets a fresh GUID string as its PGDetailID.
                    cmdIns.Parameters.AddWithValue("?", System.Guid.NewGuid().ToString)
                    cmdIns.Parameters.AddWithValue("?", strProjectID)
                    cmdIns.Parameters.AddWithValue("?", gs_AddGroup(intI))
                    cmdIns.ExecuteNonQuery()
                    cmdIns.Dispose()
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns True when ProjectGroupDetail already holds at least one row linking project val1 to
    ''' group val2.
    ''' </summary>
    Private Function ff_ChechDupe(ByVal val1 As String, ByVal val2 As String) As Boolean
        Dim cmdDupe As New OleDbCommand("SELECT Count(*) FROM ProjectGroupDetail WHERE ProjectID=? AND PGID=?", CType(Session.Item("cnGlobal"), OleDbConnection))
        cmdDupe.Parameters.AddWithValue("?", val1)
        cmdDupe.Parameters.AddWithValue("?", val2)
        Return cmdDupe.ExecuteScalar > 0
    End Function

    Private Sub cmdReturn_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        ' Scroll restore is turned off before leaving for the project screen.
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Project.aspx")
    End Sub
    Private Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Project.aspx")
    End Sub

    ''' <summary>
    ''' Client scripts are attached on every request, after the postback events have run.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The list window fills txtProjGrp and receives the same employee-control skip flag that
        ' fp_PopulateCombos uses.
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProjGrp&flts=True&SkipEmployeeControl=" & Session.Item("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        ' Typing filters the project list kept in session under ProjGroupData, and leaving the box
        ' hides the match list.
        txtProjGrp.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjGroupData',true)")
        txtProjGrp.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjGrp')")
        txtProjGrp.Attributes.Add("autocomplete", "off")
        ' When the hidden flag is 1, focusing the box posts back with txtProjGrp as the event
        ' target.
        txtProjGrp.Attributes.Add("onfocus", "if( document.getElementById('HiddenField1').value==1) __doPostBack('txtProjGrp','');")
        ' Save marks the flag before its postback.
        cmdSave.Attributes.Add("onclick", "document.getElementById('HiddenField1').value=1;")
        lnkSave.Attributes.Add("onclick", "document.getElementById('HiddenField1').value=1;")
        ' The flag goes back to 0 on every render.
        HiddenField1.Value = CType(0, String)
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
    End Sub

#End Region

    Protected Sub lblProjName_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblProjName.Load


    End Sub

    Protected Sub lblProjName_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblProjName.PreRender
        ' Clear All sets the flag in the same request, so this skips reloading the ticks from the
        ' database only then.
        If Not fb_ClearAll Then fp_DisplaySelectedGroupValues()
    End Sub
End Class
End Namespace
