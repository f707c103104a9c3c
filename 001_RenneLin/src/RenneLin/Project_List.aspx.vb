Option Strict Off

Imports System
Imports System.IO
Imports System.Collections
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Namespace RenneLin
''' <summary>
''' Shows a paged, sortable and searchable DataGrid of projects. On first load it checks the session
''' and screen permission, turns the user's stored security string into Session flags, loads custom
''' captions and per-user settings, then builds and binds the grid query. The query is kept in
''' Session in pieces (pfs_Select, fs_ProjectWhere, pfs_OrderBy and the full pfs_sSQL), so paging,
''' sorting and Find reuse the same security joins and status filter without rebuilding them.
''' Selecting a row copies that project's keys into Session for the edit screens, and delete refuses
''' while dependent rows exist. Every request also refreshes the client, manager and project lookup
''' tables held in Session.
''' </summary>
Public Class Project
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Most recent page of rows bound to gridProject; fp_PopulateProjectGrid, paging, sorting and
    ''' Find each replace it before calling BindGrid.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Set from the MAX_RECORDS setting in fp_GetProjectSettings, which runs only on the first
    ''' load; a new page instance is built for each request, so on postbacks this field is zero when
    ''' fp_PopulateProjectGrid passes it.
    ''' </summary>
    Private fs_MaxRecords As Integer    '//used in GridView paging
    ''' <summary>
    ''' Filled by fp_PopulateProjectDataTable only when it has no rows or a refill is forced.
    ''' </summary>
    Private f_dtProject As New DataTable     '// contains data for the the selected ProjectID
    ''' <summary>
    ''' Created and used to fill f_dtProject in fp_PopulateProjectDataTable, with its own connection
    ''' string rather than the shared Session connection.
    ''' </summary>
    Dim dAdapterDest As OleDb.OleDbDataAdapter

    Dim ls_HierarcyData As String = String.Empty
    ''' <summary>
    ''' Cleared whenever fp_ProcessControlData runs with a reset.
    ''' </summary>
    Dim FSChildNodes As New ArrayList

#Region " Web Form Designer Generated Code "

                     
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private designerPlaceholderDeclaration As System.Object

    ''' <summary>
    ''' Runs before Page_Load; the designer method it calls is empty, so nothing is set up here.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The two guards must come first: Response.End stops the request, so nothing below runs for an
    ''' expired session or a user without access to this screen. On the first load the order
    ''' matters: security flags are read before the grid is built, because the grid queries test
    ''' AllowReadUpdateDeleteAll_Proj and giProject_SkipEmployeeControl, and settings are read
    ''' before the grid because they supply the sort order, the record limit and the Show Active
    ''' state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_PROJECT") = False Then 'Do not allow to open this screen
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        Call gp_AddGlobalClientVar(Page)
        If Not Page.IsPostBack Then
            fp_MacSettings()
            ' Must run before fp_ImplementProjectSecurity, which only copies the flags this sets
            ' onto the New controls.
            Call fp_GetProjectSecurity(Session("gs_UserID").ToString) 'get security preference from the datafile and enforce
            Call fp_GetClientSecurity(Session("gs_UserID").ToString)  '//we need this to show "+" symbol on Project list screen's Client Tab.
            Call fp_ImplementProjectSecurity() 'setup security according to the settings
            Call fp_ControlAttributes() 'add attributes to controls

            ' Starts the toggle that gridProject_SortCommand flips between ASC and DESC on
            ' repeated clicks of one column.
            Session("pfs_LastSortOrder") = "ASC" '// initialize sort option for the datagrid
            ' Clears any Find filter left in the session, so a sort done before a new search does
            ' not carry it over.
            Session("fs_ProjectWhere") = ""

            Call fp_PopulateAjaxTable() 'Populate master client,employee and project data for page and write to session object

            Call fp_GetProjectCustomLabel() 'Get Project related custom label if available


            ' Appending an empty string turns a missing Session value into "", so the ID column
            ' keeps its designer header unless a label 0 caption was stored.
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                gridProject.Columns(1).HeaderText = Session("gs_Project_CusLabels_0") & " ID:"
            End If


            Call fp_GetProjectSettings()    'Acquire the sorting preference
            ' The grid is built again by fp_ClickNew below through fp_CancelCP, which resets it to
            ' page 0.
            Call fp_PopulateProjectGrid(gridProject.CurrentPageIndex) ' populate the grid
            Call fp_HideShowControls()

            ' Leaves ProjectMode set to "New" after the reset done by fp_CancelCP and
            ' fp_ProcessControlData.
            Call fp_ClickNew()

            Call gp_MessageAlert(5, Page, False) 'reset the status bar

            ' Sets the search box prompt; fp_ControlAttributes makes the browser clear it when the
            ' box is clicked.
            txtFind.Text = "Search Item.." 'reset the search text
        Else
            ' A non-empty clone ID means another screen has added a project, so the grid is
            ' rebound once and the marker cleared so later postbacks skip this.
            If Session("NewPCloneID") <> "" Then
                Call fp_PopulateProjectGrid(gridProject.CurrentPageIndex) ' populate the grid
                Session("NewPCloneID") = ""
            End If
        End If

        '//reset the AJAX dataset each time page is loaded 
        Call fp_PopulateAjaxTable()
    End Sub

    ''' <summary>
    ''' Reads four settings in order inside one Try; if one read throws, the later ones are skipped
    ''' and keep their previous or default values. The sort setting is stored as the clause body
    ''' written by gridProject_SortCommand, e.g. "ProjectName DESC", which becomes " ORDER BY
    ''' ProjectName DESC" here; the sort and Show Active settings are keyed by the upper-cased user
    ''' ID.
    ''' </summary>
    Private Sub fp_GetProjectSettings()
        Try
            Session("chk_Auto_Inc_Proj_Code") = CBool(gf_GetSettings(Session("cnGlobal"), "AUTO_PROJECTID", "0", False, "")) 'set the autonumber setting on this screen as session obj
            Session("pfs_OrderBy") = " ORDER BY " & gf_GetSettings(Session("cnGlobal"), "PROJ_GRID_SORTFLD", "ProjectID", True, Session("gs_UserID").ToUpper)
            ' Falls back to Session("MaximumRecords") when no MAX_RECORDS setting exists.
            fs_MaxRecords = CInt(gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, ""))
            chkShowActive.Checked = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, Session("gs_UserID").ToUpper))  'setting memory for Show Active
        Catch Exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts every permission as allowed, and only when security is on and the user is not
    ''' SUPERVISOR replaces them from security group 16. That string is pipe-delimited with one
    ''' digit per slot; empty slots count as 1. Example: "|1|0||1|" becomes "|1|0|1|1|", loses its
    ''' first and last characters to give "1|0|1|1", and the step-2 loop reads 1,0,1,1 into slots 0
    ''' to 3. A non-digit or missing character leaves that slot at 1, and only slots read as 0
    ''' withdraw a permission.
    ''' </summary>
    Private Sub fp_GetProjectSecurity(ByVal UID As String)
        Dim s As String
        Dim i As Short
        Dim iCount As Short
        Dim lCount As Short
        Dim j As Short 'for the addition variable
        ' Sixteen slots, 0 to 15; a string with more values makes the index overflow, which the
        ' inner Try ignores.
        Dim lSecuritySettings(15) As Byte 'upto 16 settings as per getv04.bas

        ' Every slot starts as 1 (allowed), so slots the string does not reach stay allowed.
        For lCount = 0 To lSecuritySettings.Length - 1
            lSecuritySettings(lCount) = CByte("1")
        Next

        'Set the permissions as per existing setings 
        Session("AllowToUse_Proj") = True
        Session("AllowUpdate_Proj") = True
        Session("AllowDelete_Proj") = True
        Session("AllowAddNew_Proj") = True
        Session("AllowReadUpdateDeleteAll_Proj") = True


        Session("AllowGroupToUse_Proj") = True
        Session("AllowGroupUpdate_Proj") = True
        Session("AllowGroupDelete_Proj") = True


        Session("AccessToAccTab_Proj") = True
        Session("AllowSetBillingInfo_Proj") = True
        Session("AccessToDetailTab_Proj") = True
        Session("Show_Proj_History") = True

        Session("giProject_SkipEmployeeControl") = True

        Session("Show_ContractAmount") = True

        ' Any exception leaves the flags as already set; Response.End below aborts the thread, and
        ' that abort is raised again after this Catch, so the request still ends.
        Try
            'Enforce security
            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then
                s = gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True) '//changed from 15 to 16 for adding the emp constrol in getv04.bas
                ' Each Replace pass fills every other empty slot in a run of consecutive empties,
                ' because matches do not overlap, so the call is chained to fill longer runs.
                s = s.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                ' Only when the string starts with a pipe are both the first and the last
                ' character removed, assuming a matching trailing pipe.
                If Left(s, 1) = "|" Then
                    s = Mid(s, 2, s.Length - 2)
                End If

                For iCount = 0 To Len(Trim(s)) - 1 Step 2
                    Try
                        ' Pre-sets the slot so that if the next conversion fails the slot is still
                        ' 1.
                        lSecuritySettings(j) = CByte("1")
                    Catch
                    End Try

                    Try 'we have to wrap this, because Str may not be 16 due to " delimiters
                        ' Reads one character per slot; the loop steps by 2 to skip the pipes
                        ' between values.
                        lSecuritySettings(j) = CByte(s.Substring(iCount, 1))
                    Catch
                    End Try
                    j = CShort(j + 1)
                Next

                If lSecuritySettings(0) = 0 Then
                    Session("AllowToUse_Proj") = False
                End If

                ' Leaves the request here, before the remaining flags are set, when slot 0 is 0.
                If Session("AllowToUse_Proj") = False Then 'Do not allow to open this screen
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If lSecuritySettings(1) = 0 Then
                    Session("AllowUpdate_Proj") = False
                End If

                If lSecuritySettings(2) = 0 Then
                    Session("AllowDelete_Proj") = False
                End If

                If lSecuritySettings(3) = 0 Then
                    Session("AllowAddNew_Proj") = False
                End If

                If lSecuritySettings(4) = 0 Then
                    Session("AllowReadUpdateDeleteAll_Proj") = False
                End If


                If lSecuritySettings(5) = 0 Then
                    Session("AllowGroupToUse_Proj") = False
                End If

                If lSecuritySettings(6) = 0 Then
                    Session("AllowGroupUpdate_Proj") = False
                End If

                If lSecuritySettings(7) = 0 Then
                    Session("AllowGroupDelete_Proj") = False
                End If


                ' Slots 8 and 12 are not read by this method.
                If lSecuritySettings(9) = 0 Then
                    Session("AccessToAccTab_Proj") = False
                End If

                If lSecuritySettings(10) = 0 Then
                    Session("AllowSetBillingInfo_Proj") = False
                End If

                If lSecuritySettings(11) = 0 Then
                    Session("AccessToDetailTab_Proj") = False
                End If
                If lSecuritySettings(13) = 0 Then
                    Session("Show_Proj_History") = False
                End If

                ' With fewer than five paid users the employee-control restriction is always
                ' skipped; otherwise slot 14 decides, where 0 means the grid and lookups only show
                ' projects linked to the user in EmployeeControl.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = CBool(lSecuritySettings(14))
                End If

                If lSecuritySettings(15) = 0 Then
                    Session("Show_ContractAmount") = False
                End If
            End If

        Catch Exc As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Only the New button and link depend on the add permission here; delete is handled per row in
    ''' gridProject_ItemDataBound.
    ''' </summary>
    Private Sub fp_ImplementProjectSecurity()

        cmdNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Proj"))

    End Sub

    ''' <summary>
    ''' Loads captions and types for the seven Other fields and the fixed labels, first storing
    ''' defaults so every Session key exists even when the CustomLabel table has no row or the query
    ''' fails. A row replaces the caption only when cFieldCaption is not null, while a null
    ''' cFieldType is stored as "". Label 0, used for the ID column, is not set here.
    ''' </summary>
    Private Sub fp_GetProjectCustomLabel()
        Dim tmpReader As OleDb.OleDbDataReader = Nothing
        Dim tmpCommand As OleDb.OleDbCommand = Nothing
        Dim sSQL As String = String.Empty

        ' Get custom label if available 
        Session("gs_Project_CusLabels_1") = "Custom 1"
        Session("gs_Project_CusLabels_2") = "Custom 2"
        Session("gs_Project_CusLabels_3") = "Custom 3"
        Session("gs_Project_CusLabels_4") = "Custom 4"
        Session("gs_Project_CusLabels_5") = "Custom 5"
        Session("gs_Project_CusLabels_6") = "Custom 6"
        Session("gs_Project_CusLabels_7") = "Custom 7"

        Session("gs_Project_CusLabels_8") = "State"
        Session("gs_Project_CusLabels_9") = "Zip"

        Session("gs_Project_CusLabels_10") = "Main Service Tax"
        Session("gs_Project_CusLabels_11") = "Main Expense Tax"

        Session("gs_Project_CusLabels_12") = "Code"
        Session("gs_Project_CusLabels_13") = "Phase"

        Session("gs_Project_CusLabels_14") = "Due Date"

        'ffGetInitialCustFldType
        Session("ProjOther1Type") = ""
        Session("ProjOther2Type") = ""
        Session("ProjOther3Type") = ""
        Session("ProjOther4Type") = ""
        Session("ProjOther5Type") = ""
        Session("ProjOther6Type") = ""
        Session("ProjOther7Type") = ""

        ' Reads only the Project rows of CustomLabel; other tables' labels are not touched.
        sSQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType " & "FROM CustomLabel WHERE cTableName = 'Project'"
        tmpCommand = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))

        Try
            tmpReader = tmpCommand.ExecuteReader
            While tmpReader.Read

                ' Field names are upper-cased first, so "Other1" and "OTHER1" match the same case;
                ' unknown names are ignored.
                Select Case CStr(tmpReader.Item("cFieldName")).ToUpper
                    Case "OTHER1"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_1") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther1Type") = tmpReader.Item("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_2") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther2Type") = tmpReader.Item("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_3") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther3Type") = tmpReader.Item("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_4") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther4Type") = tmpReader.Item("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_5") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther5Type") = tmpReader.Item("cFieldType") & ""
                    Case "OTHER6"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_6") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther6Type") = tmpReader.Item("cFieldType") & ""
                    Case "OTHER7"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_7") = tmpReader.Item("cFieldCaption")
                        End If
                        Session("ProjOther7Type") = tmpReader.Item("cFieldType") & ""
                    Case "STATE LABEL"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_8") = tmpReader.Item("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_9") = tmpReader.Item("cFieldCaption")
                        End If
                    Case "MAIN SERVICE TAX (MST)"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_10") = tmpReader.Item("cFieldCaption")
                        End If
                    Case "MAIN EXPENSE TAX (MET)"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_11") = tmpReader.Item("cFieldCaption")
                        End If
                    Case "CODE"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_12") = tmpReader.Item("cFieldCaption")
                        End If
                    Case "PHASE"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_13") = tmpReader.Item("cFieldCaption")
                        End If
                    Case "DUE DATE"
                        If Not IsDBNull(tmpReader.Item("cFieldCaption")) Then
                            Session("gs_Project_CusLabels_14") = tmpReader.Item("cFieldCaption")
                        End If
                End Select ' select

            End While

        Catch Exc As Exception
        Finally
            tmpReader.Close()
            tmpReader = Nothing
            tmpCommand.Dispose()
            tmpCommand = Nothing
            sSQL = Nothing
        End Try

    End Sub

    Private Sub fp_HideShowControls()

    End Sub

    ''' <summary>
    ''' Help opens client-side and returns false, so the browser does not post back for it; the Find
    ''' box is cleared on click, cleaned on blur, and on keypress the script's return value can
    ''' cancel the keystroke.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        'add the help call
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/project/project_list.htm',false);return false;")

        'add the filter fire for Find and Client sort fields
        txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

    End Sub

    ''' <summary>
    ''' Builds the grid in two steps: a COUNT query gives VirtualItemCount so the pager knows the
    ''' total, then the row query is paged through gf_GetDataTable. Users with read-all rights see
    ''' all projects, optionally only Active or Main ones; others see only projects whose EmployeeID
    ''' is theirs. Both branches add an INNER JOIN to EmployeeControl rows of ControlType 1 when the
    ''' employee restriction applies. The SELECT without ORDER BY is stored as pfs_Select, so sort
    ''' and Find can add a filter and an order.
    ''' </summary>
    Private Sub fp_PopulateProjectGrid(Optional ByVal PageNumber As Integer = 0)
        Dim sSQL As String
        Dim tmpCommand As OleDb.OleDbCommand
        Dim fl_TempMaxRecords As Integer

        ' Either branch ends with CurrentPageIndex equal to PageNumber.
        If PageNumber = 0 Then
            gridProject.CurrentPageIndex = 0
        Else
            gridProject.CurrentPageIndex = PageNumber
        End If

        ' The page size comes from the rows dropdown and is also passed to every gf_GetDataTable
        ' call for the grid.
        gridProject.PageSize = CInt(ddRows.SelectedValue)

        '//need to get maxrecords number of records and just show 
        '//first get the record count

        If Session("AllowReadUpdateDeleteAll_Proj") = True Then ' Allow Select * in SQL
            sSQL = "SELECT COUNT(*) FROM Project "
            ' The restriction needs all three conditions; SUPERVISOR and users with security off
            ' are never joined to EmployeeControl.
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSQL = sSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sSQL = sSQL + "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                sSQL = sSQL + " WHERE ProjectStatus = 'Active' or ProjectStatus = 'Main';"
            Else
                sSQL = sSQL + ";"
            End If
        Else
            sSQL = "SELECT COUNT(*) FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSQL = sSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sSQL = sSQL + "ON Project.ProjectID = EC.ControlID "
            End If
            ' The restricted branch always ends in a WHERE clause, and the Show Active box is not
            ' applied here.
            sSQL = sSQL + " WHERE EmployeeID= '" & Session("gs_UserID") & "';"
        End If

        Try
            tmpCommand = New OleDb.OleDbCommand(sSQL, Session("cnGlobal"))
            ' ExecuteScalar runs twice, once to test for DBNull and once for the value; a null
            ' count gives 1, and a failed query leaves the count at 0.
            If Not IsDBNull(tmpCommand.ExecuteScalar) Then
                fl_TempMaxRecords = CInt(tmpCommand.ExecuteScalar)
            Else
                fl_TempMaxRecords = 1
            End If
            tmpCommand.Dispose()
            tmpCommand = Nothing
        Catch Exc As Exception
        End Try

        gridProject.VirtualItemCount = fl_TempMaxRecords

        ' The grid is only ever made visible here, never hidden, when the count is zero.
        If fl_TempMaxRecords > 0 Then
            gridProject.Visible = True
        End If


        If Session("AllowReadUpdateDeleteAll_Proj") = True Then ' 'Allow Select * in SQL
            sSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSQL = sSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sSQL = sSQL + "ON Project.ProjectID = EC.ControlID "
            End If
            If chkShowActive.Checked = True Then
                ' Because this leaves a WHERE in pfs_Select, cmdFind_Click adds its search with
                ' AND when Show Active is checked.
                sSQL = sSQL + " WHERE (ProjectStatus = 'Active' or ProjectStatus = 'Main') " 'filter for the ShowActive checkbox
            Else
                sSQL = sSQL + ""
            End If
        Else
            sSQL = "SELECT Project.ProjectID,Project.ProjectName,Project.EmployeeID,Project.ClientID,Project.LastUpdated,Project.ProjectStatus FROM Project "
            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                sSQL = sSQL + "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                sSQL = sSQL + "ON Project.ProjectID = EC.ControlID "
            End If
            sSQL = sSQL + " WHERE EmployeeID= '" & Session("gs_UserID") & "'"
        End If

        ' Stored without an ORDER BY so sort and Find can put their filter between it and the
        ' order clause.
        Session("pfs_Select") = sSQL
        Dim sOrderBy As String
        ' With no saved sort, rows come newest-updated first.
        If Session("pfs_OrderBy") <> "" Then
            sOrderBy = Session("pfs_OrderBy")
        Else
            'Default
            sOrderBy = " ORDER BY Project.LastUpdated DESC"
        End If
        Session("pfs_sSQL") = sSQL + sOrderBy + ";"
        dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, True)

        BindGrid(gridProject, dt)
        '// Copy Projectid in our Table
        Call fp_CopyProjectIDToTempTable(dt)
    End Sub

    ''' <summary>
    ''' Copies only the IDs of the rows in the given table, i.e. the current page, into a one-column
    ''' table stored as Session("TempTableProjectID"); rows whose ProjectID is null or empty are
    ''' skipped. Closing the screen removes the entry.
    ''' </summary>
    Private Sub fp_CopyProjectIDToTempTable(ByVal pdt As DataTable)
        ' Create our new tempTable
        Dim tmpTable As New DataTable
        tmpTable.Columns.Add("ProjectID", Type.GetType("System.String"))
        Dim iCnt As Integer

        For iCnt = 0 To pdt.Rows.Count - 1
            If pdt.Rows(iCnt).Item("ProjectID") & "" <> "" Then
                tmpTable.Rows.Add(New Object() {pdt.Rows(iCnt).Item("ProjectID")})
            End If
        Next

        Session("TempTableProjectID") = tmpTable
        tmpTable = Nothing
    End Sub
    ''' <summary>
    ''' Takes the ID from cell 1 of the clicked row and passes it to fp_DeleteCP through
    ''' Session("ProjectID"), which that method reads.
    ''' </summary>
    Protected Sub gridProject_DeleteCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridProject.DeleteCommand
        Session("ProjectID") = e.Item.Cells(1).Text
        Call fp_DeleteCP()
    End Sub

    ''' <summary>
    ''' Greys out rows whose cell 5 text is exactly "Inactive" and wires the delete button of each
    ''' data row. The type test keeps header, footer and pager rows out, since they have no
    ''' imgDeleteButton and the cast would fail. The confirm dialog returns false on Cancel, which
    ''' stops the postback in the browser; without delete permission the button is disabled.
    ''' </summary>
    Protected Sub gridProject_ItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridProject.ItemDataBound
        If e.Item.Cells(5).Text = "Inactive" Then
            e.Item.ToolTip = "InActive"
            e.Item.ForeColor = Color.FromArgb(0, 128, 128, 128)
        End If

        'Make sure that no delete button shows up if the delete permission is not there
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("imgDeleteButton"), Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")
            If Not Session("AllowDelete_Proj") Then
                CType(e.Item.FindControl("imgDeleteButton"), Web.UI.WebControls.ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), Web.UI.WebControls.ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reuses the stored pfs_sSQL, so the current sort and Find filter carry over to the new page;
    ''' afterwards the selection and the project keys in Session are cleared.
    ''' </summary>
    Private Sub gridProject_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridProject.PageIndexChanged
        gridProject.CurrentPageIndex = e.NewPageIndex
        Session("pPageNumber") = e.NewPageIndex
        dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), e.NewPageIndex, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
        BindGrid(gridProject, dt)
        gridProject.SelectedIndex = -1
        fp_ProcessControlData(True)
    End Sub

    ''' <summary>
    ''' Only sort expressions defined on a grid column reach the ORDER BY. Clicking the same column
    ''' again flips the direction, and a new column starts ascending: ProjectName gives "ProjectName
    ''' ASC", a second click "ProjectName DESC", then ClientID gives "ClientID ASC". The chosen
    ''' field also becomes the column cmdFind_Click searches, and the order is saved per user so
    ''' fp_GetProjectSettings restores it on the next visit.
    ''' </summary>
    Private Sub gridProject_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridProject.SortCommand
        Dim sOrderBy As String
        If Not ff_IsGridSortExpression(e.SortExpression) Then
            Exit Sub
        End If
        ' pfs_LastSortField is unset before the first sort, so the first click always sorts
        ' ascending.
        If Session("pfs_LastSortField") = e.SortExpression.ToString Then
            If Session("pfs_LastSortOrder") = "ASC" Then
                sOrderBy = e.SortExpression.ToString & " DESC"
                Session("pfs_LastSortOrder") = "DESC"
            Else
                sOrderBy = e.SortExpression.ToString & " ASC"
                Session("pfs_LastSortOrder") = "ASC"
            End If
        Else
            'new search
            sOrderBy = e.SortExpression.ToString & " ASC"
            Session("pfs_LastSortOrder") = "ASC"
        End If

        Session("ProjectSortField") = e.SortExpression.ToString
        ' Sets the search box prompt to name the field that Find will now search.
        Select Case CStr(Session("ProjectSortField"))
            Case "ProjectID"
                txtFind.Text = "Search Project ID"
            Case "ProjectName"
                txtFind.Text = "Search Project Name"
            Case "ClientID"
                txtFind.Text = "Search Client ID"
            Case "EmployeeID"
                txtFind.Text = "Search Manager"
            Case Else
                txtFind.Text = "Search ID"
        End Select

        Session("pfs_OrderBy") = " ORDER BY " & sOrderBy
        ' The query is rebuilt from its stored parts, so an active Find filter is kept; the
        ' current page index is kept too.
        Session("pfs_sSQL") = Session("pfs_Select") & Session("fs_ProjectWhere") & Session("pfs_OrderBy") & ";"
        dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), gridProject.CurrentPageIndex, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
        BindGrid(gridProject, dt)

        Session("pfs_LastSortField") = e.SortExpression.ToString
        gridProject.SelectedIndex = -1

        Call gf_WriteSettings(Session("cnGlobal"), "PROJ_GRID_SORTFLD", sOrderBy, True, Session("gs_UserID").ToUpper)
    End Sub

    ''' <summary>
    ''' Returns True only when some grid column has a non-empty SortExpression equal to the value
    ''' given; empty expressions never match.
    ''' </summary>
    Private Function ff_IsGridSortExpression(ByVal pSortExpression As String) As Boolean
        Dim col As DataGridColumn
        For Each col In gridProject.Columns
            If col.SortExpression <> "" AndAlso col.SortExpression = pSortExpression Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Loads the clicked project into Session through fp_ProcessControlData, which first clears the
    ''' previous project's keys and then sets ProjectMode to "Edit" if the row is found.
    ''' </summary>
    Private Sub gridProject_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridProject.SelectedIndexChanged
        Dim pProjectID As String

        cmdPrint.Enabled = True
        cmdNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        pProjectID = gridProject.SelectedItem.Cells(1).Text  ' store our selected ID
        Call fp_ProcessControlData(True, True, pProjectID)
    End Sub

    ''' <summary>
    ''' Response.Redirect ends this request, so nothing after it would run.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        'Instead Of calling the function, just redirect here as in VB to automatically navigate to new page.
        Response.Redirect("ProjectEdit.aspx")
    End Sub

    ''' <summary>
    ''' Clears the current project keys and the page's ID table before the browser is sent away by
    ''' fp_NavigateToHome; lnkClose_Click does the same.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session.Remove("TempTableProjectID")
        Call fp_NavigateToHome()

    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Session("ProjectID") = ""
        Session("ProjectName") = ""
        Session("ViewBYAssign") = ""
        Session.Remove("TempTableProjectID")
        Call fp_NavigateToHome()

    End Sub

    ''' <summary>
    ''' Navigation happens in the browser: the registered script calls LogoutNavigator when the page
    ''' renders. RegisterClientScriptBlock emits only the first block per type and key, and the
    ''' alerts in this class use the same "Alert Message" key, so only one of them reaches the page
    ''' in a request.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next

        dt = Nothing
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub


    ''' <summary>
    ''' Puts the screen back to its neutral state: New enabled per permission, the grid rebuilt from
    ''' page 0 with no selection, and the project keys and mode cleared. fp_ClickNew, fp_DeleteCP
    ''' and chkShowActive_CheckedChanged rely on it for the refresh.
    ''' </summary>
    Public Sub fp_CancelCP()
        cmdNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        lnkNew.Enabled = CBool(Session("AllowAddNew_Proj"))
        gridProject.Enabled = True
        Call fp_PopulateProjectGrid(0)
        gridProject.SelectedIndex = -1
        Call fp_ProcessControlData(True)
        Session("ProjectMode") = ""
    End Sub

    ''' <summary>
    ''' Refuses to delete while the project still has rows in TimeEntry, ExpenseLog or
    ''' TransactionTable, or child phases; each test shows an alert, clears ProjectMode and exits.
    ''' Only then are the rows in Project and ProjectGroupDetail deleted, the screen reset and the
    ''' delete written to the event log.
    ''' </summary>
    Private Sub fp_DeleteCP()
        Dim tmpExecute As Short
        Dim pSQL As String
        Dim tmpCommand As Data.OleDb.OleDbCommand
        Dim pProject As String

        pSQL = "SELECT TimeEntry.ProjectID"
        pSQL = pSQL & " FROM TimeEntry"
        pSQL = pSQL & " WHERE TimeEntry.ProjectID = ?;"

        tmpCommand = New Data.OleDb.OleDbCommand(pSQL, Session("cnGlobal"))
        tmpCommand.Parameters.AddWithValue("?", Trim(Session("ProjectID")))

        Try
            ' ExecuteScalar returns the first ProjectID found, or Nothing when there is none; with
            ' late binding Nothing compares equal to "", so only a matching row stops the delete.
            ' Example: a time entry for "P100" returns "P100", which is not "", so the alert is
            ' shown.
            If tmpCommand.ExecuteScalar <> "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because possible time entries, expense entries or Invoices are associated with this project. It is recommended to delete the associated data first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If
            tmpCommand.Dispose()

            pSQL = "SELECT ExpenseLog.ProjectID"
            pSQL = pSQL & " FROM ExpenseLog"
            pSQL = pSQL & " WHERE ExpenseLog.ProjectID = ?;"

            tmpCommand = New Data.OleDb.OleDbCommand(pSQL, Session("cnGlobal"))
            tmpCommand.Parameters.AddWithValue("?", Trim(Session("ProjectID")))


            If tmpCommand.ExecuteScalar <> "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because possible Expense entries or entries or Invoices are associated with this" & Session("gs_Project_CusLabels_0") & ". It is recommended to use the Archive module or delete the associated data first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If
            tmpCommand.Dispose()

            pSQL = "SELECT TransactionTable.ProjectID"
            pSQL = pSQL & " FROM TransactionTable"
            pSQL = pSQL & " WHERE TransactionTable.ProjectID = ?;"

            tmpCommand = New Data.OleDb.OleDbCommand(pSQL, Session("cnGlobal"))
            tmpCommand.Parameters.AddWithValue("?", Trim(Session("ProjectID")))
            If tmpCommand.ExecuteScalar <> "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because possible Expense entries or entries or Invoices are associated with this " & Session("gs_Project_CusLabels_0") & ".It is recommended to use the Archive module or delete the associated Transactions first.'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If
            tmpCommand.Dispose()

            ' Counts only child rows flagged -1 in ProjectIsPhase; other children do not block the
            ' delete.
            pSQL = "SELECT Count(ProjectID) FROM Project WHERE ParentProjectID = ? AND ProjectIsPhase = -1;"
            tmpCommand = New Data.OleDb.OleDbCommand(pSQL, Session("cnGlobal"))
            tmpCommand.Parameters.AddWithValue("?", Trim(Session("ProjectID")))

            If tmpCommand.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Status: Cannot Delete, because It is recommended to first delete the phases for this " & Session("gs_Project_CusLabels_0") & ".'); </script>")
                Session("ProjectMode") = ""
                Exit Sub
            End If
            tmpCommand.Dispose()

            tmpExecute = gf_DeleteRecord(Session("ProjectID"), "ProjectID", "Project", Session("gs_DataProvider"), Session("cnGlobal"))

            ' tmpExecute holds the ProjectGroupDetail result when it is tested below.
            tmpExecute = gf_DeleteRecord(Session("ProjectID"), "ProjectID", "ProjectGroupDetail", Session("gs_DataProvider"), Session("cnGlobal"))

            If tmpExecute = 0 Then
                Call fp_PopulateProjectGrid(0)
                gridProject.SelectedIndex = -1
            End If

            ' Captured before fp_CancelCP, which clears Session("ProjectID") through
            ' fp_ProcessControlData, so the log entry still names the deleted project.
            pProject = Session("ProjectID").ToString
            Call Me.fp_CancelCP()
            Try
                ' A logging failure is ignored, so the delete is not undone.
                Call WriteToEventLogFile(Session("gs_UserID").ToString, "Project", "Delete", (pProject.Trim) & " ")
            Catch Exc As Exception
            End Try
        Catch Exc As Exception
        Finally
            tmpCommand = Nothing
            tmpExecute = Nothing
            pSQL = Nothing
            pProject = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns to page 0 because the old page index may not exist with the new page size.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridProject.CurrentPageIndex = 0
        Call fp_PopulateProjectGrid(gridProject.CurrentPageIndex)
        Call fp_ProcessControlData(True)
        Session("ProjectMode") = ""
    End Sub

   
    ''' <summary>
    ''' Ends the request with a message unless at least one employee and one client have a null or
    ''' Active status. Or does not short-circuit, so both parts run; the second query reuses the
    ''' same command with new text.
    ''' </summary>
    Private Sub ff_Emp_Cli_Exists()
        Dim tmpCommand As OleDb.OleDbCommand

        tmpCommand = New OleDb.OleDbCommand("SELECT COUNT(EmployeeID) FROM Employee WHERE Status Is NULL OR Status='Active';", Session("cnGlobal"))
        If IsDBNull(tmpCommand.ExecuteScalar) Or tmpCommand.ExecuteScalar < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Employees in your Web Suite data file.</B></FONT><br><P><P>If Employee(s) exist then make sure at least one Employee is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            tmpCommand.Dispose()
            Response.End()
        End If
        tmpCommand.CommandText = "SELECT COUNT(ClientID) FROM Client WHERE Status IS Null OR Status='Active';"
        If IsDBNull(tmpCommand.ExecuteScalar) Or tmpCommand.ExecuteScalar < 1 Then
            Response.Write("<P><P><B><CENTER><FONT Face= 'Arial' color ='Blue'>There are no Clients in your Web Suite data file.</B></FONT><br><P><P>If Client(s) exist then make sure at least one Client is having Status: Active prior to using Webi Project<BR> <P><A href ='wbfrmMain.aspx'>Try Again</A></CENTER>")
            tmpCommand.Dispose()
            Response.End()
        End If
        tmpCommand.Dispose()

    End Sub


    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        'Instead Of calling the function, just redirect here as in VB to automatically navigate to new page.
        Response.Redirect("ProjectEdit.aspx")
    End Sub

    ''' <summary>
    ''' Counts matching projects over the whole Project table, without the security join or status
    ''' filter, to decide whether the search finds anything. With no match it alerts and rebinds the
    ''' unfiltered query. Otherwise it joins the filter to pfs_Select with WHERE or AND, depending
    ''' on whether pfs_Select already has a WHERE. Example: read-all user, Show Active off, text
    ''' "ab" on ProjectName gives " WHERE (ProjectName Like '%ab%') ".
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim tmpCommand As OleDb.OleDbCommand
        Dim tmpValue As Integer

        ' Without a prior sort, Find searches ProjectID.
        If Session("ProjectSortField") = "" Then
            Session("ProjectSortField") = "ProjectID"
        End If
        Session("ProjectMode") = ""

        If txtFind.Text <> "" Then
            ' Doubling quotes keeps the text inside the SQL literal: O'Neil becomes O''Neil.
            Session("fs_ProjectWhere") = " WHERE (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
        Else
            Session("fs_ProjectWhere") = ""
        End If
        tmpCommand = New OleDb.OleDbCommand("SELECT COUNT(*) FROM Project " & Session("fs_ProjectWhere"), Session("cnGlobal"))
        Try
            If Not IsDBNull(tmpCommand.ExecuteScalar) Then
                tmpValue = CInt(tmpCommand.ExecuteScalar)
                If tmpValue = 0 Then
                    tmpCommand.Dispose()
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please search again for an item in Code:Sub format. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                    ' Rebinds without any Find filter so the grid shows the full list again.
                    Session("pfs_sSQL") = Session("pfs_Select") & Session("pfs_OrderBy") & ";"
                    gridProject.CurrentPageIndex = 0
                    dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                    BindGrid(gridProject, dt)

                    gridProject.SelectedIndex = -1
                    txtFind.Text = ""
                    Session("fs_ProjectWhere") = ""

                    Exit Sub
                End If
                ' Reset our virtual itemcount
                gridProject.VirtualItemCount = tmpValue
                ' Add Active where condition
                If txtFind.Text <> "" And chkShowActive.Checked = False And Session("AllowReadUpdateDeleteAll_Proj") = True Then
                    ' pfs_Select has no WHERE in this case, so the filter starts one.
                    Session("fs_ProjectWhere") = " WHERE (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
                ElseIf chkShowActive.Checked = True Or Session("AllowReadUpdateDeleteAll_Proj") = False Then
                    ' pfs_Select already ends in a WHERE here, so the filter is joined with AND;
                    ' with an empty search this gives Like '%%', which matches every non-null
                    ' value.
                    Session("fs_ProjectWhere") = " AND (" & Session("ProjectSortField") & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "

                Else
                    Session("fs_ProjectWhere") = ""
                End If
                Session("pfs_sSQL") = Session("pfs_Select") & Session("fs_ProjectWhere") & Session("pfs_OrderBy") & ";"
                gridProject.CurrentPageIndex = 0
                dt = gf_GetDataTable(Session("cnGlobal"), Session("pfs_sSQL"), 0, CShort(ddRows.SelectedValue), Session("MaximumRecords"), False)
                BindGrid(gridProject, dt)
                gridProject.SelectedIndex = -1
            Else
                ' A null count shows one pager item and an alert, and the grid keeps its previous
                ' rows.
                tmpValue = 1
                gridProject.VirtualItemCount = tmpValue
                gridProject.SelectedIndex = -1
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If
            tmpCommand.Dispose()
            tmpCommand = Nothing
        Catch exc As Exception
        End Try


    End Sub

    ''' <summary>
    ''' With pDoReset, clears the child node list and the current project keys. With pDoFlood and an
    ''' ID, loads that project and sets ProjectMode to "Edit", ProjectName, ProjectID, pClientID and
    ''' CheckSameAsClient; when no row matches, the keys stay as the reset left them. Session keys
    ''' are case-insensitive, so "CnGlobal" is the same connection as "cnGlobal".
    ''' </summary>
    Private Sub fp_ProcessControlData(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")

        If pDoReset = True Then
            Try
                FSChildNodes.Clear()

                Session("ProjectMode") = ""
                Session("ProjectID") = ""
                Session("pClientID") = ""
            Catch Exc As Exception
            End Try
        End If


        If pDoFlood = True Then
            Dim tmpReader As OleDb.OleDbDataReader = Nothing
            Dim tmpCommand As OleDb.OleDbCommand = Nothing
            Dim sSQL As String = String.Empty
            Dim tmp As DateTime
            Dim tmpString As String = String.Empty


            If pID <> "" Then
                'For a special ID/record
                sSQL = "SELECT * FROM Project WHERE ProjectID = ?;"
                Try
                    tmpCommand = New OleDb.OleDbCommand(sSQL, Session("CnGlobal"))
                    tmpCommand.Parameters.AddWithValue("?", pID)
                    tmpReader = tmpCommand.ExecuteReader
                    While tmpReader.Read
                        Session("ProjectMode") = "Edit"
                        Session("ProjectName") = tmpReader.Item("ProjectName")
                        Session("ProjectID") = tmpReader.Item("ProjectID") & ""
                        Session("pClientID") = tmpReader.Item("ClientID")
                        Session("CheckSameAsClient") = "0"
                    End While
                    tmpReader.Close()
                    tmpReader = Nothing
                Catch Exc As Exception
                Finally
                    tmpCommand.Dispose()
                    tmpCommand = Nothing
                    sSQL = Nothing
                    tmp = Nothing
                    tmpString = Nothing
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' fp_CancelCP already resets the project keys; the mode is then set to "New" last, so the
    ''' reset does not clear it.
    ''' </summary>
    Private Sub fp_ClickNew()

        Call fp_CancelCP()
        fp_ProcessControlData(True)
        ' Set our Project mode to New
        Session("ProjectMode") = "New"

    End Sub

    ''' <summary>
    ''' The report is opened through gp_OpenReport with the page and session; unlike lnkPrint_Click,
    ''' this button also clears ProjectMode.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("ProjectMode") = ""
        gp_OpenReport("Project Master File (Details)", Session, Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Project Master File (Details)", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' The onclick added in fp_ControlAttributes returns false, so the browser does not normally
    ''' post back for this button.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session("ProjectMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session("ProjectMode") = ""
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender

    End Sub

    ''' <summary>
    ''' Returns True and shows an alert when a project with the trimmed ID already exists. If the
    ''' query throws, the function ends without a Return and yields False.
    ''' </summary>
    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean
        Dim tmpCommand As OleDb.OleDbCommand

        tmpCommand = New OleDb.OleDbCommand("SELECT Count(*) FROM Project WHERE ProjectID=?", Session("cnGlobal"))
        tmpCommand.Parameters.AddWithValue("?", Trim(ProjID))
        Try
            If tmpCommand.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("gs_Project_CusLabels_0") & " ID. Code and phase combination must be unique.'); </script>")
                Return True
            Else
                Return False
            End If

        Catch Exc As Exception
        Finally
            tmpCommand.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills f_dtProject with the row for Session("ProjectID") when the table is empty or FillTable
    ''' is True. Fill opens and closes its own connection. A forced fill adds rows to those already
    ''' in the table instead of clearing it first.
    ''' </summary>
    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)

        If f_dtProject.Rows.Count < 1 Or FillTable Then
            Dim tmpSQL As String
            tmpSQL = "SELECT Project.* FROM Project WHERE ProjectID=?"
            dAdapterDest = New OleDb.OleDbDataAdapter(tmpSQL, CStr(Session("gs_ConnectString")))
            dAdapterDest.SelectCommand.Parameters.AddWithValue("?", CStr(Session("ProjectID")) & "")
            dAdapterDest.Fill(f_dtProject)
        End If

    End Sub

    ''' <summary>
    ''' True marks the project's unbilled time entries as billable (-1), but only those whose
    ''' activity is flagged billable; False clears the flag on every flagged entry of the project.
    ''' The project ID comes from Session, and errors are ignored.
    ''' </summary>
    Private Sub fp_MarkTEasBillable(ByVal blnBillable As Boolean)
        Dim tmpSQL As String = String.Empty

        If blnBillable Then
            tmpSQL = "UPDATE TimeEntry SET TEBill = -1 WHERE ((ProjectID = ?"
            tmpSQL = tmpSQL & ") AND (TEBill = 0)  AND (ActivityID IN (SELECT ActivityID FROM "
            tmpSQL = tmpSQL & "Activity WHERE ActivityBillable = -1)));"
        ElseIf blnBillable = False Then
            tmpSQL = "UPDATE TimeEntry SET TEBill = 0 WHERE ((ProjectID = ?"
            tmpSQL = tmpSQL & ") AND (TEBill = -1));"
        End If

        Try
            Dim tmpCommand As OleDb.OleDbCommand = New OleDb.OleDbCommand(tmpSQL, Session("cnGlobal"))
            tmpCommand.Parameters.AddWithValue("?", Session("ProjectID") & "")
            tmpCommand.ExecuteNonQuery()
            tmpCommand.Dispose()
        Catch Exc As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds three Session lookup tables, ClientData, ManagerData and ProjPhaseData, each in its
    ''' own Try, so one failing query does not stop the others. FloodClientOnly stops after the
    ''' client table. Each row's text joins several fields with " |. " into one ID column for the
    ''' lookups.
    ''' </summary>
    Private Sub fp_PopulateAjaxTable(Optional ByVal FloodClientOnly As Boolean = False)

        '// Note: make sure that most recent data is inserted on the top
        Dim dt As DataTable

        Try
            Dim S As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' On SQL Server, + with a NULL gives NULL, so each field is wrapped in coalesce;
                ' the Access form uses &, which treats Null as an empty string.
                S = "SELECT Client.ClientID, Client.ClientID + ' |. ' + coalesce(ClientLName,'') + ' |. ' + coalesce(ClientFName,'') + ' |. ' +  coalesce(ClientCompany,'') + ' |. ' + coalesce(EmployeeID,'') as ID FROM Client "
            Else
                S = "SELECT Client.ClientID, Client.ClientID & "" |. ""  & ClientLName & "" |. ""   & ClientFName & "" |. ""  & ClientCompany & "" |. ""  & EmployeeID  as ID " & _
                    " FROM Client "
            End If

            If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' Limits clients to those owning at least one project assigned to the user in
                ' EmployeeControl, under the same three conditions as the grid.
                S = S & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN " & _
                        "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND " & _
                        "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 " & _
                        "ON Project.ProjectID = EC2.ControlID) EC " & _
                        "ON Client.ClientID = EC.ClientID "
            End If

            ' '-- Take only active clients when loading the dropdown
            S = S & " WHERE (Status = 'Active'  OR Status Is Null) "

            Dim pClientFilters As String = gf_GetSettings(Session("cnGlobal"), "CLIENT_FILTERS", "", True, UCase(Session("gs_UserID")))

            S = S & " ORDER BY Client.ClientID;"
            dt = gf_GetDataTable(Session("cnGlobal"), S, 0, 10, Session("MaximumRecords"), True)
            ' A blank first row gives the client lookup an empty choice at the top.
            Dim tmpRow As DataRow = dt.NewRow()
            tmpRow(0) = ""
            dt.Rows.InsertAt(tmpRow, 0)
            Session("ClientData") = dt

        Catch Exc As Exception
        End Try

        If FloodClientOnly = True Then
            Exit Sub
        End If

        Try

            Dim S As String

            If UCase(Session("gs_DataProvider")) = "SQL" Then
                S = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                S = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If

            S = S & " FROM Employee WHERE (  (Status IS NULL OR Status='Active')) "
            Dim pEmpFilters As String = gf_GetSettings(Session("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))

            ' to avoid ", " in the ending
            If pEmpFilters.EndsWith(",") Then
                pEmpFilters = pEmpFilters.Substring(0, pEmpFilters.Length - 1)
            End If

            S = S & " ORDER BY EmployeeID;"
            ' Employees with a null or Active status only, ordered by ID.
            dt = gf_GetDataTable(Session("CnGlobal"), S, 1, 100, Session("MaximumRecords"), True)
            Session("ManagerData") = dt
            dt.Dispose()
        Catch Exc As Exception
        End Try

        Try
            Dim S As String
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                S = "SELECT ProjectID  AS ID FROM Project "
            Else
                S = "SELECT ProjectID  AS ID   FROM Project "

            End If

            ' Unlike the client query, this join depends only on giProject_SkipEmployeeControl,
            ' not on security being on or on the SUPERVISOR user.
            If Session("giProject_SkipEmployeeControl") = False Then
                ' '-- Take only projects in which employee is assigned when loading the dropdown
                S = S & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC "
                S = S & " ON Project.ProjectID = EC.ControlID "
            End If

            S = S & " WHERE ( ProjectStatus <> 'Inactive')"

            ' Users without read-all rights, except SUPERVISOR, only get projects they manage.
            If Session("AllowReadUpdateDeleteAll_Proj") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                S = S & " AND EmployeeID='" & Session("gs_UserID") & "'"
            End If

            S = S & "  ORDER BY ProjectID;"

            dt = gf_GetDataTable(Session("CnGlobal"), S, 1, 100, Session("MaximumRecords"), True)

            Session("ProjPhaseData") = dt
            dt.Dispose()
        Catch Exc As Exception
        End Try

    End Sub

    Private Sub fp_MacSettings()
    End Sub

    ''' <summary>
    ''' Parses security group 6 the same way as fp_GetProjectSecurity, but keeps only slot 3, which
    ''' decides AllowAddNew_ClientProjScreen; all other slots are read and then ignored. Without
    ''' security, or for SUPERVISOR, the flag stays True.
    ''' </summary>
    Private Sub fp_GetClientSecurity(ByVal UID As String)
        '//this sub is used for showing + sign on Projectlist/controldata screen, client tab
        Dim s As String
        Dim i As Short
        Dim iCount As Short
        Dim j As Short 'for the addition variable
        Dim lSecuritySettings(16) As Byte

        Try
            Session("AllowAddNew_ClientProjScreen") = True


            For iCount = 0 To lSecuritySettings.Length - 1
                lSecuritySettings(iCount) = CByte("1")
            Next
            'Enforce security
            If Session("gb_SecurityOn") = True And Not (Session("gs_UserID").ToString.ToUpper = "SUPERVISOR") Then

                s = gf_GetSecuritySettings(6, UID, Session("cnGlobal"), True)
                s = s.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                If Left(s, 1) = "|" Then
                    s = Mid(s, 2, s.Length - 2)
                End If

                For iCount = 0 To Len(Trim(s)) - 1 Step 2
                    Try
                        lSecuritySettings(j) = CByte("1")
                    Catch
                    End Try

                    Try 'we have to wrap this, because Str may not be 16 due to " delimiters
                        lSecuritySettings(j) = CByte(s.Substring(iCount, 1))
                    Catch
                    End Try
                    j = CShort(j + 1)
                Next


                If lSecuritySettings(3) = 0 Then
                    Session("AllowAddNew_ClientProjScreen") = False
                End If

            End If

        Catch Exc As Exception
        End Try

    End Sub

    Protected Sub txtFind_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFind.TextChanged

    End Sub
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload

    End Sub

    Protected Sub gridProject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridProject.Load
    End Sub
    ''' <summary>
    ''' The box already holds its new state when this event runs, so fp_CancelCP rebuilds the grid
    ''' with the new status filter; the choice is then saved per user for fp_GetProjectSettings to
    ''' restore.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged
        Call fp_CancelCP()
        If chkShowActive.Checked = True Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "1", True, UCase(Session("gs_UserID")))  'settng entered to show active check mark
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_PROJECT", "0", True, UCase(Session("gs_UserID")))  'settng entered to show active check mark
        End If

    End Sub
    ''' <summary>
    ''' Returns False when the project has any time entry with TEBillStatus 'L' or null, or any
    ''' expense with ELBilled 'L' or null, and True when neither exists. The second query keeps the
    ''' same command and parameter, so the same ID is bound. If either query throws, the function
    ''' yields False.
    ''' </summary>
    Private Function cmdChageStatus(ByVal sProjectID As String) As Boolean
        Try
            Dim pSQL As String
            pSQL = "SELECT TimeEntry.ProjectID"
            pSQL = pSQL & " FROM TimeEntry"
            pSQL = pSQL & " WHERE TimeEntry.ProjectID = ? AND (TimeEntry.TEBillStatus='L' OR TimeEntry.TEBillStatus is NULL);"

            Dim tmpCommand As OleDb.OleDbCommand
            tmpCommand = New OleDb.OleDbCommand
            tmpCommand = New OleDb.OleDbCommand(pSQL, Session("cnGlobal"))
            tmpCommand.Parameters.AddWithValue("?", sProjectID)
            If tmpCommand.ExecuteScalar <> "" Then
                Return False
            End If
            pSQL = "SELECT ExpenseLog.ProjectID"
            pSQL = pSQL & " FROM ExpenseLog"
            pSQL = pSQL & " WHERE ExpenseLog.ProjectID = ? AND (ExpenseLog.ELBilled='L' OR ExpenseLog.ELBilled is NULL);"
            tmpCommand.CommandText = pSQL
            If tmpCommand.ExecuteScalar <> "" Then
                Return False
            End If
            Return True


        Catch Exc As Exception
        End Try


    End Function


#Region " Navigation to Other Screens "

    ''' <summary>
    ''' Walks the project hierarchy breadth-first: datamemory is the queue and index points,
    ''' 1-based, at the next parent to expand, so the loop ends once every found ID has been queried
    ''' for children. Example: P1 with children P2 and P3, and P2 with child P4, returns
    ''' "'P2','P3','P4'". The starting ID is not included, no children gives "", and an exception
    ''' gives Nothing.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedProjectID As String) As String
        Dim pSQL As String = String.Empty
        Dim tmpReader As OleDb.OleDbDataReader = Nothing
        Dim tmpCommand As New OleDb.OleDbCommand
        Dim pParentID As String = pSelectedProjectID.Trim
        Dim sAppendData As New System.Text.StringBuilder
        Dim index As Integer = 1
        Dim datamemory As New ArrayList
        datamemory.Add(pParentID)
        Try
            While datamemory.Count >= index
                pSQL = "SELECT ProjectID from Project WHERE ParentProjectID = ?;"
                tmpCommand.CommandText = pSQL
                tmpCommand = New OleDb.OleDbCommand(pSQL, Session("cnGlobal"))
                tmpCommand.Parameters.AddWithValue("?", datamemory(index - 1) & "")
                tmpReader = tmpCommand.ExecuteReader
                While tmpReader.Read = True
                    datamemory.Add(tmpReader.Item("ProjectID"))
                    sAppendData.Append("'" & tmpReader.Item("ProjectID") & "',")
                End While
                index = index + 1
                ' The reader must be closed before the next loop pass runs a new command.
                tmpReader.Close()
            End While

            If sAppendData.Length <> 0 Then
                ' Drops the trailing comma so the quoted list can go straight into an IN (...)
                ' clause.
                sAppendData = sAppendData.Remove(sAppendData.Length - 1, 1)
            End If
            Return sAppendData.ToString
        Catch Exc As Exception
        Finally
            If (Not (tmpReader Is Nothing) AndAlso Not (tmpReader.IsClosed)) Then
                tmpReader.Close()
            End If
            tmpCommand = Nothing
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Checks the Other text boxes against their types from the parallel othertype array; empty
    ''' boxes and types other than NUMERIC, DATE and CURRENCY are not checked. The first bad value
    ''' is cleared, an alert is shown and False returned; True means all passed. Currency input such
    ''' as "1,234.50" is parsed to 1234.5 and written back formatted as currency.
    ''' </summary>
    Private Function fp_ValidateProjectOther(ByVal txtOther() As System.Web.UI.WebControls.TextBox, ByVal othertype() As String) As Boolean
        Try
            Dim i As Short
            Dim j As Short
            Dim tmpType As String
            For i = 0 To txtOther.Length - 1
                If txtOther(i).Text <> "" Then
                    tmpType = othertype(i).ToUpper
                    If tmpType = "NUMERIC" Then
                        If Not IsNumeric(txtOther(i).Text.Trim) Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                            txtOther(i).Text = ""
                            Return False
                        End If
                    ElseIf tmpType = "DATE" Then
                        If Not IsDate(txtOther(i).Text.Trim) Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                            txtOther(i).Text = ""
                            Return False
                        End If
                    ElseIf tmpType = "CURRENCY" Then
                        Try
                            txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, System.Globalization.NumberStyles.Currency))
                            txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                        Catch Exc As Exception
                            Page.ClientScript.RegisterClientScriptBlock(GetType(Project), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                            txtOther(i).Text = ""
                            Return False
                        End Try

                    End If
                End If
            Next
            Return True
        Catch Exc As Exception
            ' Errors here, such as a type array shorter than the box array, go back to the caller
            ' instead of being ignored.
            Throw Exc
        End Try
    End Function

End Class
End Namespace
