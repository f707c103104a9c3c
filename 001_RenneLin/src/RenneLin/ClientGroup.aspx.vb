' Lets the user assign one client to client groups by ticking checkboxes in a data grid. On first
' load, Page_Load checks the session, applies the permission flags and binds the active groups,
' pre-checking rows from the user's stored CLI_GROUP setting. When a client ID is entered,
' fp_DisplaySelectedGroupValues shows that client's name and manager, and fp_RefreshGrid checks
' the groups stored for the client in ClientGroupDetail. Saving turns the checkbox state into
' DELETE and INSERT statements on ClientGroupDetail and writes the checked list back to the
' setting. Every checkbox is found by its generated control ID, so those lookups depend on the
' grid rows matching gridGroup.Items in order. All database work uses the OleDb connection held in
' Session("cnGlobal").
Imports System.Web.UI.WebControls

Namespace RenneLin
''' <summary>
''' The page shares state with others through session keys: cClientID selects a client on first
''' load, FrmGroups holding "yes" asks for a grid rebind, and cClientIDGroupTableAjax holds the
''' permitted client IDs until a return handler removes it.
''' </summary>
Public Class ClientGroup
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "VariableDeclaration"
    ''' <summary>
    ''' Page-level table filled by fp_GridRecords; fp_clearAll and gridGroup_SortCommand declare
    ''' their own local tables of the same name.
    ''' </summary>
    Dim dt As New DataTable
#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing Session("ID") compares as an empty string, so it counts as a mismatch too;
        ' Response.End then stops the request and none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If
        'Read the custom labels for client and company and set them to the text of the labels
        If Session("Client_CustomLabel") & "" <> "" Then
            ' Example: a client label of "Customer" and a company label of "Name" give "Customer
            ' ID:", "Customer Name:", "Customer Manager:" and "Customer Group".
            Label1.Text = Session("Client_CustomLabel") & " ID:"
            Label2.Text = Session("Client_CustomLabel") & " " & Session("CompanyCustomLabel") & ":"
            Label4.Text = Session("Client_CustomLabel") & " Manager:"
            lblTitle.Text = Session("Client_CustomLabel") & " Group"
        End If
        'ending here.

        If (Not Page.IsPostBack) Then
            ' Security is applied before fp_GridRecords because an empty grid disables Save and
            ' Clear All there; in the reverse order the permission flags could enable those
            ' buttons again.
            Session("FrmGroups") = Nothing
            Call fp_ImplementClientSecurity()
            Call fp_GridRecords()
            Session("ClieGroupPageList") = ""
            txtcClientIDGr.Focus()
            Try
                ' The grid is already bound at this point, which matters because
                ' fp_DisplaySelectedGroupValues looks up row checkboxes; any error while
                ' preloading is ignored.
                If Session("cClientID") <> "" Then
                    txtcClientIDGr.Text = Session("cClientID")
                    fp_DisplaySelectedGroupValues()
                End If
            Catch ex As Exception
            End Try
        End If
        'Show Selected values of Groups(From Groups.aspx)
        If Session("FrmGroups") = "yes" Then
            ' This runs on postbacks as well. It rebinds the grid and reapplies the stored
            ' setting, then blanks the flag so the rebind happens only once per request that set
            ' it.
            Call fp_GridRecords()
            Session("FrmGroups") = ""
        End If
        ' Rebuilt on every request, postbacks included, from the permission-filtered query in
        ' fp_FillClientID.
        Session("cClientIDGroupTableAjax") = fp_FillClientID()
        fp_ControlAttributes()
    End Sub
    'Setting for Read Only restrictions
    Private Sub fp_ImplementClientSecurity()
        'PURPOSE: SET OF CLIENT SECURITY BASED ON GLOBAL FLAGS

        With Me

            'Set Delete and Update Permissions
            cmdClearAll.Enabled = Session("AllowGroupDelete_Client")
            ' Each image button and its link share one flag. An unset flag converts from Nothing
            ' to False, which disables the pair.
            lnkClearAll.Enabled = Session("AllowGroupDelete_Client")
            cmdSave.Enabled = Session("AllowGroupUpdate_Client")
            lnkSave.Enabled = Session("AllowGroupUpdate_Client")

        End With

    End Sub

    ''' <summary>
    ''' Returns the client IDs ordered by ID. If the query throws, the Catch returns the variable,
    ''' which is still Nothing.
    ''' </summary>
    Private Function fp_FillClientID() As System.Data.DataTable
        Dim ls_Sql As String
        Dim ds_PopulateClientID As DataTable = Nothing
        Try
            ls_Sql = "SELECT Client.ClientID AS ID "
            ls_Sql = ls_Sql & " FROM Client "
            ' Check Employee Control Setting to restrict Clients based on Permitted Project
            ' If Control Setting is ON and Security is activated
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
                ' The inner subquery takes the ControlID values from the user's ControlType 1 rows
                ' in EmployeeControl and matches them against project IDs. The distinct client IDs
                ' of those projects then limit the outer list, so the user sees only clients with
                ' at least one permitted project.
                ls_Sql = ls_Sql & " INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                ls_Sql = ls_Sql & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                ' Single quotes are doubled before the ID is inlined; for example, ab'c is written
                ' as 'ab''c'.
                ls_Sql += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                ls_Sql = ls_Sql & "ON Project.ProjectID = EC2.ControlID) EC "
                ls_Sql = ls_Sql & "ON Client.ClientID = EC.ClientID "

            End If
            ls_Sql = ls_Sql & " ORDER BY Client.ClientID;"

            ds_PopulateClientID = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, 1, 10, Session("MaximumRecords"), True)
            Return ds_PopulateClientID
        Catch ex As Exception
            Return ds_PopulateClientID
        Finally


        End Try
    End Function

    Private Sub fp_GridRecords()
        Dim ls_Sql As String
        Dim li_RecCount As Integer
        ' Counts rows in ClientGroupDetail, not in ClientGroup; that count becomes the grid's
        ' VirtualItemCount.
        Dim cmd As New OleDb.OleDbCommand("Select COUNT(CGID) FROM ClientGroupDetail;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Try
            'Count the no. of records in the table
            If IsDBNull(cmd.ExecuteScalar) = False Then
                ' ExecuteScalar runs a second time here to read the value. A DBNull result gives a
                ' count of 1 instead.
                li_RecCount = cmd.ExecuteScalar
            Else
                li_RecCount = 1
            End If
            cmd.Dispose()

            gridGroup.VirtualItemCount = li_RecCount
            ' Rows with IsInActive = -1 are left out; fp_SaveSettings writes that value for
            ' selected groups.
            ls_Sql = "SELECT CGID,CGName,IsInActive FROM ClientGroup where IsInActive<>-1 ORDER BY CGID;"

            'fill the Group grid with the records
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, 0, 100, Session("MaximumRecords"), False)

            ' Stored checks are applied only after DataBind, because fp_LoadGroups looks up
            ' checkboxes in the rows that were just bound.
            If dt.Rows.Count > 0 Then
                gridGroup.DataSource = dt
                gridGroup.DataBind()
                Call fp_LoadGroups()
            Else
                ' When no active group exists, only Return stays usable. On first load this runs
                ' after fp_ImplementClientSecurity, so it overrides the permission flags.
                lblNoGroup.Visible = True
                lblNoGroup.Text = "No Group Exists., Please create " & Session("Client_CustomLabel") & " Group(s) using BillQuick."
                cmdReturn.Enabled = True
                LnkReturn.Enabled = True
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                cmdClearAll.Enabled = False
                lnkClearAll.Enabled = False
            End If
        Catch ex As Exception
        Finally
            ls_Sql = Nothing
            li_RecCount = 0
            cmd = Nothing
        End Try
    End Sub
    Private Sub fp_ControlAttributes()

        ' Return and Save set Hidden1 to 1 before posting. txtcClientIDGr_TextChanged reloads from
        ' the database only when Hidden1 is 0, so the user's unsaved checkbox changes survive
        ' those postbacks.
        cmdReturn.Attributes.Add("onclick", "document.getElementById('Hidden1').value=1;" & "javascript:window.close();")
        LnkReturn.Attributes.Add("onclick", "document.getElementById('Hidden1').value=1;" & "javascript:window.close();")
        ' Typing a '[' empties the box before GetItemsClient is called with the key event.
        txtcClientIDGr.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';" & "GetItemsClient(this,event)")
        txtcClientIDGr.Attributes.Add("autocomplete", "off")
        txtcClientIDGr.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientIDGr')")
        ' Opening the list window through imgListCli sets Hidden2 to 1. When focus comes back to
        ' the box, it posts back with the box as the event target so the server reads the new ID.
        txtcClientIDGr.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtcClientIDGr','');")
        cmdSave.Attributes.Add("onclick", "document.getElementById('Hidden1').value=1;")
        lnkSave.Attributes.Add("onclick", "document.getElementById('Hidden1').value=1;")
        ' The list window gets the same skip-employee-control session flag that fp_FillClientID
        ' uses to restrict clients.
        imgListCli.Attributes.Add("onclick", "javascript:var Nwnd=window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&CRul=True&reqtextbxName=txtcClientIDGr&flts=False&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();" & "document.getElementById('Hidden2').value=1;")
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/client/client_group.htm',false);return false;")
        lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/client/client_group.htm',false);")
        ' Opens the group editor window and returns false, so the button itself causes no
        ' postback.
        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Client','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Client','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
    End Sub
    ''' <summary>
    ''' Rebinds the active groups without calling fp_LoadGroups or fp_RefreshGrid. Every checkbox
    ''' therefore returns to its unbound state, except the ALL row handled in
    ''' gridGroup_ItemDataBound. Nothing is written to the database, so only unsaved changes are
    ''' discarded.
    ''' </summary>
    Private Sub fp_clearAll()
        Dim ls_Sql As String
        Dim dt As New DataTable
        ls_Sql = "SELECT CGID,CGName,IsInActive FROM ClientGroup where IsInActive<>-1 ORDER BY CGID;"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, 0, 100, Session("MaximumRecords"), False)
        gridGroup.DataSource = dt
        gridGroup.DataBind()
    End Sub

    Protected Sub gridGroup_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridGroup.ItemDataBound
        'Check and disable the row of the ALL Group
        If e.Item.Cells(1).Text.Trim = "ALL" Then
            ' Cell 1 holds the group ID and cell 2 the name. The ALL row is marked in chkSel,
            ' cleared in ChkGSel and disabled, so neither box can be changed. For example, a label
            ' of "Client" shows "ALL Clients".
            CType(e.Item.FindControl("chkSel"), CheckBox).Checked = True
            CType(e.Item.FindControl("ChkGSel"), CheckBox).Checked = False
            e.Item.Enabled = False
            e.Item.Cells(2).Text = "ALL&nbsp;" & Session("Client_CustomLabel") & "s"
        End If
    End Sub

    Private Sub gridGroup_PageIndexChanged(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridGroup.PageIndexChanged
        ' fp_GridRecords rebinds and reapplies the stored setting, and then the current client's
        ' memberships replace those checks.
        gridGroup.CurrentPageIndex = e.NewPageIndex
        Call fp_GridRecords()
        Call fp_DisplaySelectedGroupValues()

    End Sub
    ''' <summary>
    ''' Picks a comma list of group IDs. It uses Session("CliGroup_" &amp; PageNumber) when
    ''' IsSession is set and ClieGroupPageList contains the page number; otherwise it uses the
    ''' user's CLI_GROUP setting. The only calls in this page pass no arguments, so the setting is
    ''' read.
    ''' </summary>
    Private Sub fp_LoadGroups(Optional ByVal IsSession As Boolean = False, Optional ByVal PageNumber As String = "")
        Dim blnIsNewPage As Boolean = True
        Dim lstrActiveIndex As String = String.Empty
        Dim GridRowCount As Integer
        Dim lintCount As Integer
        Dim lstrGroupID As String
        Dim chksel As CheckBox
        Try
            If IsSession Then
                'to check if page number exists in clieGroupPageList Session
                If Session("ClieGroupPageList") <> "" Then
                    ' IndexOf is a substring test here, so page "1" is found in a list that holds
                    ' "12".
                    If Session("ClieGroupPageList").IndexOf(PageNumber) >= 0 Then
                        blnIsNewPage = False
                    Else
                        blnIsNewPage = True
                    End If
                Else
                    blnIsNewPage = True
                End If
            Else
                blnIsNewPage = True
            End If

            GridRowCount = gridGroup.Items.Count()
            If blnIsNewPage Then
                lstrActiveIndex = gf_GetGroupSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), UCase(Session("gs_UserID")), "CLI_GROUP", "")
            Else
                lstrActiveIndex = Session("CliGroup_" & PageNumber)
            End If

            If lstrActiveIndex <> "" Then
                For lintCount = 0 To (GridRowCount - 1)
                    lstrGroupID = "" & gridGroup.Items(lintCount).Cells(1).Text & ""
                    If lstrGroupID <> "" Then
                        ' Membership is also a substring test, so a row with ID "G1" matches a
                        ' list of "G10," as well as "G1,".
                        If lstrActiveIndex.IndexOf(lstrGroupID) >= 0 Then
                            Dim strID As String
                            ' Each row's checkbox is found by its generated ID, "ctl" plus k+2,
                            ' with a leading zero added while k is below 8. Because + binds
                            ' tighter than &, k = 3 gives "0" & 5 = "05", so the lookup is
                            ' gridGroup$ctl05$chkSel. The same scheme is repeated in
                            ' fp_RefreshGrid, fp_DisplaySelectedGroupValues and fp_SaveGroup.
                            If lintCount < 8 Then
                                strID = "0" & lintCount + 2
                                chksel = CType(FindControl("gridGroup$ctl" & strID & "$chkSel"), CheckBox)
                            Else
                                chksel = CType(FindControl("gridGroup$ctl" & lintCount + 2 & "$chkSel"), CheckBox)
                            End If
                            ' A row whose generated ID does not fit the numbering finds no
                            ' checkbox and is skipped.
                            If Not chksel Is Nothing Then
                                chksel.Checked = True
                            End If
                        End If
                    End If
                Next lintCount

            End If
        Catch ex As Exception
        Finally
            GridRowCount = 0
            lintCount = 0
            lstrGroupID = Nothing
            lstrActiveIndex = Nothing
            chksel = Nothing
        End Try
    End Sub
    Private Sub gridGroup_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridGroup.SortCommand

        Dim sqlorderfld As String
        Dim lb_GridSortField As Boolean = False
        For Each lcol_Column As DataGridColumn In gridGroup.Columns
            ' Only an expression that matches a column's SortExpression, ignoring case, is
            ' accepted. Any other value ends the handler before it reaches the SQL text.
            If lcol_Column.SortExpression <> "" AndAlso String.Equals(lcol_Column.SortExpression, e.SortExpression, StringComparison.OrdinalIgnoreCase) Then
                lb_GridSortField = True
                Exit For
            End If
        Next
        If Not lb_GridSortField Then
            Exit Sub
        End If
        ' Sorting on the last field again flips between ASC and DESC; a new field starts at ASC.
        ' For example, clicking CGName, CGName, then CGID gives CGName ASC, CGName DESC, then CGID
        ' ASC.
        If Session("fs_ClieLastSortField") = e.SortExpression.ToString Then
            If Session("fs_ClieLastSortOrder") = "ASC" Then
                sqlorderfld = e.SortExpression.ToString & " DESC"
                Session("fs_ClieLastSortOrder") = "DESC"
            Else
                sqlorderfld = e.SortExpression.ToString & " ASC"
                Session("fs_ClieLastSortOrder") = "ASC"
            End If
        Else
            sqlorderfld = e.SortExpression.ToString & " ASC"
            Session("fs_ClieLastSortOrder") = "ASC"
        End If
        'save the field name from this sort
        Session("fs_ClieLastSortField") = e.SortExpression.ToString
        Dim dt As New DataTable
        ' Unlike fp_GridRecords, this query has no IsInActive filter, so inactive groups also
        ' appear after sorting. fp_LoadGroups is not called either; the checks come from
        ' fp_DisplaySelectedGroupValues for the current client.
        Dim ls_Sql As String = "SELECT CGID, CGName,IsInActive FROM ClientGroup  ORDER BY " & sqlorderfld & ";"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_Sql, 0, 10, Session("MaximumRecords"), True)
        gridGroup.DataSource = dt
        gridGroup.DataBind()
        fp_DisplaySelectedGroupValues()
        Session("ClieGroupPageList") = ""

    End Sub
    ''' <summary>
    ''' Checks each row whose ID equals a CGID stored for pID in ClientGroupDetail. It only adds
    ''' checks, so the caller must clear the boxes first. If the client has no stored rows, every
    ''' box is unchecked.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pID As String)
        Dim ls_Sql As String = String.Empty
        Dim loledr_Cmd As OleDb.OleDbCommand = Nothing
        Dim oledr_dr As OleDb.OleDbDataReader = Nothing
        ' An empty grid gives -1, so the row loops below do not run.
        Dim i As Short = gridGroup.Items.Count - 1
        Dim llistID As String = String.Empty
        ' The ? is bound by position; the OleDb provider ignores the parameter name.
        ls_Sql = "Select CGID FROM ClientGroupDetail WHERE ClientID = ?;"
        Dim k As Short
        Try
            loledr_Cmd = New OleDb.OleDbCommand(ls_Sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            loledr_Cmd.Parameters.AddWithValue("@ClientID", pID)
            oledr_dr = loledr_Cmd.ExecuteReader()
            If oledr_dr.HasRows = True Then
                While oledr_dr.Read()

                    For k = 0 To i


                        Dim chksel As CheckBox

                        If k < 8 Then
                            llistID = "0" & k + 2
                            chksel = CType(FindControl("gridGroup$ctl" & llistID & "$chkSel"), CheckBox)
                        Else
                            chksel = CType(FindControl("gridGroup$ctl" & k + 2 & "$chkSel"), CheckBox)
                        End If
                        If Not chksel Is Nothing Then
                            ' Each stored CGID is compared against every grid row, so the work is
                            ' the number of stored rows times the number of grid rows.
                            If oledr_dr("CGID") = gridGroup.Items(k).Cells(1).Text Then
                                chksel.Checked = True
                            End If
                        End If

                    Next

                End While
            Else
                For k = 0 To i


                    Dim chksel As CheckBox

                    If k < 8 Then
                        llistID = "0" & k + 2
                        chksel = CType(FindControl("gridGroup$ctl" & llistID & "$chkSel"), CheckBox)
                    Else
                        chksel = CType(FindControl("gridGroup$ctl" & k + 2 & "$chkSel"), CheckBox)
                    End If
                    If Not chksel Is Nothing Then
                        chksel.Checked = False
                    End If

                Next
            End If
        Catch ex As Exception
        Finally
            ls_Sql = Nothing
            loledr_Cmd = Nothing
            oledr_dr.Close()
            oledr_dr = Nothing
            k = 0
            i = 0
        End Try
    End Sub
    ''' <summary>
    ''' Reads the ID typed in txtcClientIDGr, shows that client's company and manager ID, and
    ''' unchecks every row. The call to fp_RefreshGrid in Finally then checks the client's stored
    ''' groups.
    ''' </summary>
    Private Sub fp_DisplaySelectedGroupValues()
        Dim ls_Sql As String = String.Empty
        Dim oledr_dr As OleDb.OleDbDataReader = Nothing
        Dim loledr_Cmd As OleDb.OleDbCommand = Nothing
        Dim i As Short = gridGroup.Items.Count - 1
        Dim pID As String = String.Empty
        Dim llistID As String = String.Empty
        pID = txtcClientIDGr.Text
        ls_Sql = "SELECT ClientCompany, EmployeeID FROM Client WHERE ClientId = ?;"
        Dim k As Short
        Dim chksel As CheckBox
        Try
            loledr_Cmd = New OleDb.OleDbCommand(ls_Sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            loledr_Cmd.Parameters.AddWithValue("@ClientId", pID)
            oledr_dr = loledr_Cmd.ExecuteReader()
            While oledr_dr.Read()
                'Display the Client Name
                If IsDBNull(oledr_dr("ClientCompany")) Then

                Else
                    ' Null columns leave the label's previous text. So does an unknown client ID,
                    ' because the loop body never runs.
                    lblCliName.Text = oledr_dr("ClientCompany")
                End If

                'Display the Client Manager of the respective Employee
                If IsDBNull(oledr_dr("EmployeeID")) Then

                Else
                    lblCliManager.Text = oledr_dr("EmployeeID")
                End If
                ' Clearing happens inside the read loop, so with an unknown ID the boxes keep
                ' their state here. fp_RefreshGrid then finds no rows and unchecks them all.
                For k = 0 To i
                    If k < 8 Then
                        llistID = "0" & k + 2
                        chksel = CType(FindControl("gridGroup$ctl" & llistID & "$chkSel"), CheckBox)
                    Else
                        chksel = CType(FindControl("gridGroup$ctl" & k + 2 & "$chkSel"), CheckBox)
                    End If
                    If Not chksel Is Nothing Then
                        If chksel.Checked = True Then
                            chksel.Checked = False
                        End If
                    End If
                Next
            End While
        Catch ex As Exception
        Finally
            ls_Sql = Nothing
            oledr_dr.Close()
            oledr_dr = Nothing
            loledr_Cmd.Dispose()
            loledr_Cmd = Nothing
            k = 0
            i = 0
            chksel = Nothing
            ' Placed in Finally so the checks are refreshed even when the client query throws.
            Call fp_RefreshGrid(pID)
            pID = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the client's membership for every unchecked row and inserts one row with a new GUID
    ''' for every checked row the client is not in yet. It then stores the checked list as the
    ''' user's CLI_GROUP setting.
    ''' Exceptions are swallowed with no transaction, so statements already run stay applied.
    ''' </summary>
    Private Sub fp_SaveGroup()

        Dim lstr_CheckedIDs As String = String.Empty
        Dim lstr_UncheckedIDs As String = String.Empty
        Dim llst_Insert As String = String.Empty
        Dim pID As String = String.Empty
        Dim lstr_ListID As String = String.Empty
        Dim k As Integer
        Dim GridRowCount = gridGroup.Items.Count
        ' The client ID is taken from the posted form field rather than the control's Text. The
        ' Save handlers check that Text is not blank before calling this.
        pID = Request.Form("txtcClientIDGr")
        Dim chksel As CheckBox
        Dim uniqueID As System.Guid
        Try
            For k = 0 To (GridRowCount - 1)
                If k < 8 Then
                    lstr_ListID = "0" & k + 2
                    chksel = CType(FindControl("gridGroup$ctl" & lstr_ListID & "$chkSel"), CheckBox)
                Else
                    chksel = CType(FindControl("gridGroup$ctl" & k + 2 & "$chkSel"), CheckBox)
                End If
                If Not chksel Is Nothing Then

                    If chksel.Checked = True Then
                        ' IDs are collected with a trailing comma, for example "G1,G2,".
                        lstr_CheckedIDs = lstr_CheckedIDs & Me.gridGroup.Items(k).Cells(1).Text & ","
                    Else
                        If chksel.Checked = False Then
                            lstr_UncheckedIDs = lstr_UncheckedIDs & Me.gridGroup.Items(k).Cells(1).Text & ","
                        End If
                    End If
                End If
            Next k
            ' Split keeps the empty piece after the last comma. "G1,G2," gives three elements, so
            ' Length - 1 is the ID count (2) and the loops run up to count - 1. An empty list
            ' gives one element and a count of 0, so its loop is skipped.
            Dim arr_CheckedArr() As String = Split(lstr_CheckedIDs, ",")
            Dim arr_UncheckdArr() As String = Split(lstr_UncheckedIDs, ",")
            Dim intGrp As Integer = arr_UncheckdArr.Length - 1
            If intGrp >= 1 Then

                For k = 0 To intGrp - 1
                    ' Deleting a pair that is not stored affects no rows, so every unchecked row
                    ' is sent without checking first.
                    llst_Insert = "DELETE FROM ClientGroupDetail WHERE (ClientID = ? AND CGID = ?);"
                    Dim loleCmd_Insert As New OleDb.OleDbCommand(llst_Insert, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                    loleCmd_Insert.Parameters.AddWithValue("@ClientID", pID & "")
                    loleCmd_Insert.Parameters.AddWithValue("@CGID", arr_UncheckdArr(k))
                    loleCmd_Insert.ExecuteNonQuery()
                    loleCmd_Insert.Dispose()
                Next k
            End If
            Dim ls_UpdateDate As String
            ' The timestamp literal is quoted for the SQL provider and wrapped in # delimiters for
            ' any other provider.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_UpdateDate = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
            Else
                ls_UpdateDate = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
            End If
            Dim grp As Integer = arr_CheckedArr.Length - 1
            If grp >= 1 Then

                For k = 0 To grp - 1
                    ' ff_ChechDupe skips pairs already stored, so repeated saves add no duplicate
                    ' rows. Each new row gets a fresh GUID string as its CGDetailID.
                    If ff_ChechDupe(pID & "", arr_CheckedArr(k)) = False Then
                        uniqueID = System.Guid.NewGuid()
                        llst_Insert = "INSERT INTO ClientGroupDetail" & "(CGDetailID, ClientID, CGID, LastUpdated) VALUES(" & "'" & uniqueID.ToString() & "' , " & "?,?," & ls_UpdateDate & ");"
                        Dim loleCmd_Insert As New OleDb.OleDbCommand(llst_Insert, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                        loleCmd_Insert.Parameters.AddWithValue("@ClientID", pID & "")
                        loleCmd_Insert.Parameters.AddWithValue("@CGID", arr_CheckedArr(k))
                        loleCmd_Insert.ExecuteNonQuery()
                        loleCmd_Insert.Dispose()
                    End If
                Next k
            End If
            ' Reached only if nothing above threw. The checked list, trailing comma included,
            ' becomes the CLI_GROUP setting that fp_LoadGroups reads to pre-check rows on later
            ' loads.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "CLI_GROUP", lstr_CheckedIDs, True, UCase(Session("gs_UserID")))
        Catch ex As Exception
        Finally
            GridRowCount = 0
            k = 0
            lstr_CheckedIDs = Nothing
            lstr_UncheckedIDs = Nothing
            llst_Insert = Nothing
            pID = Nothing
            chksel = Nothing
            uniqueID = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the client already belongs to the group; the two values bind to the ?
    ''' marks in the order they are added.
    ''' </summary>
    Private Function ff_ChechDupe(ByVal val1 As String, ByVal val2 As String) As Boolean
        Dim lo_Cmd As New OleDb.OleDbCommand("SELECT Count(*) FROM ClientGroupDetail WHERE ClientID=? AND CGID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
        lo_Cmd.Parameters.AddWithValue("@ClientID", val1)
        lo_Cmd.Parameters.AddWithValue("@CGID", val2)
        Return lo_Cmd.ExecuteScalar > 0
    End Function

#Region "CLICK EVENT HANDLER"
    ''' <summary>
    ''' Change events of the postback run before this handler. Hidden1, set by the Save onclick,
    ''' keeps txtcClientIDGr_TextChanged from reloading checks from the database before they are
    ''' read here. A blank client ID saves nothing.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If (txtcClientIDGr.Text.Trim <> "") Then
            fp_SaveGroup()
            Session("FrmGroups") = Nothing
        End If

    End Sub
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If (txtcClientIDGr.Text.Trim <> "") Then
            fp_SaveGroup()
            Session("FrmGroups") = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Discards unsaved checkbox changes only; see fp_clearAll.
    ''' </summary>
    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearAll.Click
        Call fp_clearAll()
    End Sub
    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        Call fp_clearAll()
    End Sub
    ''' <summary>
    ''' Removing the client ID table before leaving makes Page_Load rebuild it the next time the
    ''' page opens. Response.Redirect ends this request.
    ''' </summary>
    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        MaintainScrollPositionOnPostBack = False
        Session.Remove("cClientIDGroupTableAjax")
        Response.Redirect("Client.aspx")
    End Sub
    Private Sub LnkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkReturn.Click
        MaintainScrollPositionOnPostBack = False
        Session.Remove("cClientIDGroupTableAjax")
        Response.Redirect("Client.aspx")
    End Sub
#End Region
#Region "CHANGE EVENT HANDLER"
    Protected Sub txtcClientIDGr_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtcClientIDGr.TextChanged
        ' Hidden1 is 0 for ordinary postbacks from the box and 1 when Save or Return posted. The
        ' posted text is converted to Double, so "0" and "0.0" both count as 0.
        If CType(Request.Form("Hidden1"), System.Double) = 0 Then

            fp_DisplaySelectedGroupValues()

        End If
    End Sub
#End Region

#Region "PROCEDURES"

    ''' <summary>
    ''' Builds comma lists from the ChkGSel boxes, leaves out the ALL row, trims the final comma and
    ''' passes both lists to fp_SaveSettings. For example, with G1 and G3 checked and G2 unchecked,
    ''' it passes "G1,G3" and "G2".
    ''' </summary>
    Private Sub fp_Save()
        ' Code to check whether any checkboxes were checked or d-checked by the user
        Try
            Dim lstr_CheckedIDs As String = String.Empty
            Dim lstr_UncheckedIDs As String = String.Empty
            Dim GridRowCount = gridGroup.Items.Count
            Dim strID As String = String.Empty
            For i As Integer = 0 To (GridRowCount - 1)
                Dim chksel As CheckBox = CType(gridGroup.Items(i).FindControl("ChkGSel"), CheckBox)
                If Not chksel Is Nothing Then
                    If chksel.Checked = True Then
                        If gridGroup.Items(i).Cells(1).Text <> "ALL" Then
                            lstr_CheckedIDs = lstr_CheckedIDs & gridGroup.Items(i).Cells(1).Text & ","
                        End If
                    Else
                        If gridGroup.Items(i).Cells(1).Text <> "ALL" Then
                            lstr_UncheckedIDs = lstr_UncheckedIDs & gridGroup.Items(i).Cells(1).Text & ","
                        End If
                    End If
                End If
            Next i
            If lstr_CheckedIDs <> "" Then
                lstr_CheckedIDs = lstr_CheckedIDs.TrimEnd(",")
            End If
            If lstr_UncheckedIDs <> "" Then
                lstr_UncheckedIDs = lstr_UncheckedIDs.TrimEnd(",")
            End If

            fp_SaveSettings(lstr_CheckedIDs, lstr_UncheckedIDs)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets IsInActive = 0 for unselected groups and -1 for selected ones; fp_GridRecords filters
    ''' out -1. Each update has its own Try, so a failed first update does not stop the second. A
    ''' list must be longer than one character, so a single one-character ID such as "A" is not
    ''' updated.
    ''' </summary>
    Private Sub fp_SaveSettings(ByVal Slcted_GroupIDs As String, ByVal UnSlcted_GroupIDs As String)
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)
        Dim strSql As String = ""
        Try
            If UnSlcted_GroupIDs.Length > 1 Then
                strSql = "update ClientGroup"
                ' Both statements share cmd. fp_AddInParameters clears its parameters before
                ' binding each list.
                strSql += " SET IsInActive=0 WHERE CGID <> 'All' AND CGID in(" & fp_AddInParameters(cmd, UnSlcted_GroupIDs) & ")"
                cmd.CommandText = strSql
                cmd.ExecuteNonQuery()
            End If
        Catch ex As Exception

        End Try
        Try
            If Slcted_GroupIDs.Length > 1 Then
                strSql = "update ClientGroup"
                strSql += " SET IsInActive=-1 WHERE CGID IN(" & fp_AddInParameters(cmd, Slcted_GroupIDs) & ")"
                cmd.CommandText = strSql
                cmd.ExecuteNonQuery()
            End If

        Catch ex As Exception

        Finally
            cmd = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Returns one ? per comma-separated piece and binds the pieces in the same order; "G1,G2"
    ''' gives "?,?" bound to G1 and G2. The names only get a running number from the current count,
    ''' since OleDb binds by position. Pieces are not trimmed, and an empty piece is bound as an
    ''' empty string.
    ''' </summary>
    Private Function fp_AddInParameters(ByVal pCmd As OleDb.OleDbCommand, ByVal pIDs As String) As String
        Dim ls_Marks As String = String.Empty
        pCmd.Parameters.Clear()
        For Each ls_ID As String In pIDs.Split(","c)
            If ls_Marks <> "" Then ls_Marks &= ","
            ls_Marks &= "?"
            pCmd.Parameters.AddWithValue("@CGID" & pCmd.Parameters.Count, ls_ID)
        Next
        Return ls_Marks
    End Function

#End Region

End Class
End Namespace
