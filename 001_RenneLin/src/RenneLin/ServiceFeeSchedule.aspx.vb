Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Configuration
Imports System.Drawing.Color
Imports System.Collections.Generic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace RenneLin
Partial Public Class ServiceFeeSchedule
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Maintains service fee schedules: a header list from FeeSchedule and the selected schedule's
    ''' rate rows from FeeScheduleDetail, shown in SFSGrid with a panel for adding or editing one
    ''' row. Page_Load checks the session, applies permissions and binds the list and grid on first
    ''' load. Later postbacks run handlers that write through the connection in Session("cnGlobal")
    ''' and rebind through fp_UpdateGrid. Shared state lives in Session keys such as FSTable,
    ''' FSCounter, CurrentFSID, UpdateSFSDetail, OrgBR and OrgCR, which fp_ResetSessionVars clears
    ''' on close. A grid row must be selected before an update or panel delete, and CurrentFSID must
    ''' be set before a save.
    ''' </summary>
    Dim con As New OleDb.OleDbConnection
    ''' <summary>
    ''' Permission flags for this request, filled by fp_CheckSecurity: all start True and are
    ''' cleared one by one from the user's security string when global security is on. They last
    ''' only for the current request, so the values later postbacks need are copied into Session
    ''' keys such as SFS_AddNew, SFS_AllowUpdate and SFS_AllowSFSRowDelete.
    ''' </summary>
    Private b_AllowRead As Boolean
    Private b_AllowUpdate As Boolean
    Private b_AllowDeleteSFS As Boolean
    Private b_AllowDeleteSFS_Row As Boolean
    Private b_AllowAddNew As Boolean
    Private b_AllowPrint As Boolean
    Private b_AllowAssign As Boolean
    Protected UserResponse As String
    ''' <summary>
    ''' Date literal for the LastUpdated column, built by UpdateSFSTable as a quoted string for the
    ''' SQL provider or a #-delimited literal otherwise. UpdateSFSDetail appends it without building
    ''' it, so within a request UpdateSFSTable has to run first, which fp_UpdateRecord does.
    ''' </summary>
    Dim strLastUpdated As String = ""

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
    ''' Runs on every request before any control event handler. First load handles security, custom
    ''' labels, lookup tables, client script wiring, the header list and the grid for the first
    ''' schedule. A postback handles the linked-file answer from a schedule delete, re-enabling
    ''' controls once schedules exist, showing a newly added schedule, and report list
    ''' double-clicks.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session is accepted only while Session("ID") matches the current session ID; otherwise
        ' the expiry message is written and Response.End stops the request, so no code below runs
        ' for that session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Every query on the page uses the connection held in Session("cnGlobal"); the connection
        ' created with the field is replaced here before anything uses it.
        con = Session("cnGlobal")
        ' Keeps Session("SortField") from the previous request only when that request left
        ' FindMode True through a grid sort; otherwise it falls back to EmployeeID. Because
        ' FindMode is cleared again at the end of this method, a sort column survives into the
        ' next request only, which is when a cmdFind click reads it.
        CheckFindMode()
        gp_AddGlobalClientVar(Page)

        ' Security must be applied before the client script below, because the add-new link is
        ' wired only when fp_CheckSecurity has left cmdAddNewSFS enabled.
        If Not Page.IsPostBack Then
            'FeeSchedule Security
            fp_CheckSecurity(Session("gs_UserID"))

            'Get the Security for FeeSchedule_Assign
            Call fp_GetSecurityForAssignModule(52, "SFS", ViewState("SFS_Assign"))

            'Change Employee Column and Activity Column Name

            fp_AssignCustomLabels()
            'This would speed the filling up of the pages
            Call fp_BuildAJAXDataTables()
            ' Client handlers tie each group combo to its free-text field: employee group against
            ' txtEmp and its rates, activity group against txtActivity. On the server the same
            ' pairs are kept exclusive, since saving or updating one side writes NULL to the
            ' other.
            cboNewEmpGID.Attributes.Add("OnChange", "JavaScript:Disable(2,'txtEmp','txtNewBillRate','txtNewCostRate')")
            txtActivity.Attributes.Add("OnChange", "JavaScript:Disable(1,'cboNewActivityGID')")
            txtActivity.Attributes.Add("Onfocus", "JavaScript:Change(this,'cboNewActivityGID')")
            cboNewActivityGID.Attributes.Add("OnChange", "JavaScript:Disable(1,'txtActivity')")

            ' The add-new popup opens entirely on the client; returning false from onclick cancels
            ' the image button's own submit, so no postback happens.
            cmdAddNewSFS.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();return false;")


            ' The link gets the same popup only when the button is enabled, which fp_CheckSecurity
            ' has just set from the add-new permission.
            If cmdAddNewSFS.Enabled = True Then
                lnkAddNewSFS.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();")
            End If

            ' Row delete asks for confirmation in the browser; returning false from confirm
            ' cancels the postback that would reach fp_DeleteRecord.
            If cmdDelete.Enabled = True Then
                cmdDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
                lnkDelete.Attributes.Add("onclick", "JavaScript:return confirm('Are you sure you want to delete the selected row?');")
            End If

            ' Employee lookup as the user types: every key release calls the client GetItemsFS
            ' with the 'Emp' kind, the browser's own autocomplete is turned off, and leaving the
            ' box hides the lstMatch list. The activity box below is wired the same way with the
            ' 'Act' kind.
            txtEmp.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Emp',event)")
            txtEmp.Attributes.Add("autocomplete", "off")
            txtEmp.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtEmp')")

            txtActivity.Attributes.Add("onkeyup", "javascript:GetItemsFS(this,'Act',event)")
            txtActivity.Attributes.Add("autocomplete", "off")
            txtActivity.Attributes.Add("onblur", "javascript:hideListboxFS('lstMatch','txtActivity')")

            ' Opening the employee list sets the hidden field Hidden1 to 1; the onfocus handler
            ' added to txtEmp further down posts the page back when it finds that 1, so the server
            ' sees the employee picked from the list.
            imgListEmp.Attributes.Add("onclick", "javascript:SetList('txtEmp');document.getElementById('Hidden1').value=1;")
            ' The skip-employee-control flag that fp_CheckSecurity stored in Session is
            ' concatenated into the script, so the client receives the Boolean as the text True or
            ' False.
            ImgListActivity.Attributes.Add("onclick", "javascript:SetList('txtActivity','" & Session("giSFS_SkipEmployeeControl") & "')")
            imgListEmp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListEmp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            ImgListActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            txtEmp.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtEmp','');")


            'Validation Text Box Attributes
            txtNewBillRate.Attributes.Add("onfocus", "javascript:Focused(this)")
            ' Each numeric box is checked on the client when it loses focus; only the two
            ' multiplier boxes pass a second argument, 'BRMULT' and 'PRMULT'. The server repeats
            ' the check in fp_CheckNonNumericValues before any save or update.
            txtNewBillRate.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewBillRate')")

            txtNewBRMult.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewBRMult.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewBRMult','BRMULT')")

            txtNewCostRate.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewCostRate.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewCostRate')")

            txtNewCostRateMult.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewCostRateMult.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewCostRateMult','PRMULT')")

            txtNewOTMul.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewOTMul.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewOTMul')")

            txtNewMinHrs.Attributes.Add("onfocus", "javascript:Focused(this)")
            txtNewMinHrs.Attributes.Add("onblur", "javascript:CheckDecimalChar('txtNewMinHrs')")

            Dim keys(1) As DataColumn
            Dim values(0) As Object
            'Template From Project.aspx
            Dim strSQL As String
            Dim dt As DataTable

            ' The header list comes from Session("FSTable") when a cached copy exists, so it can
            ' lag the database until UpdatePage, UpdateSFSinfo, the ShowNewInfo branch or
            ' fp_ResetSessionVars replaces or clears it.
            strSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
            If Not Session("FSTable") Is Nothing Then
                dt = Session("FSTable")
            Else
                dt = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
                Session("FSTable") = dt
            End If


            ' With no schedules, fp_NoRecordsFound disables the header controls, and a user
            ' allowed to add one gets the add-new popup opened by a registered script block.
            If dt.Rows.Count = 0 Then
                fp_NoRecordsFound()
                If Session("SFS_AddNew") = True Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Open Window", "<script language=Javascript>var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();</script>")
                End If
            Else
                '=================================================================
                ' ***************************************************************
                'Bind the SFS ID And SFS Name
                ' ***************************************************************
                '=================================================================
                keys(0) = dt.Columns("FSID")
                ' With FSID as the primary key, Rows.Find below can fetch the selected schedule's
                ' row directly.
                dt.PrimaryKey = keys


                ' Only a value field is set, so each list item's text falls back to its value;
                ' that is why the page uses SelectedItem.Text and SelectedValue interchangeably as
                ' the schedule ID.
                FSID.DataValueField = "FSID"
                FSID.DataSource = dt
                FSID.DataBind()
                FSID.SelectedIndex = 0

                values(0) = FSID.SelectedItem

                TxtSFSName.Text = dt.Rows.Find(values)("FSName").ToString
                Dim vSFSID As String = FSID.SelectedValue
                Dim vstatus As String = dt.Rows.Find(values)("Status").ToString

                ' Only the exact text Active selects the first status entry; every other stored
                ' status, including an empty one, selects the second.
                If vstatus = "Active" Then
                    SFSStatus.SelectedIndex = 0
                Else
                    SFSStatus.SelectedIndex = 1
                End If

                '=================================================================
                ' ***************************************************************
                'Populate The Data Grid
                ' ***************************************************************
                '=================================================================
                Dim OrderBy As String = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)
                Dim strSQLgrid As String
                Dim dtSFS As DataTable

                ' Detail rows of the chosen schedule only; fp_SqlText doubles any single quote in
                ' the ID before it is placed inside the literal.
                strSQLgrid = "Select FScounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo from FeeScheduledetail where FSID='" & fp_SqlText(vSFSID) & "' " & OrderBy
                dtSFS = gf_GetDataTable(con, strSQLgrid, 0, 10, 0, True)
                SFSGrid.DataSource = dtSFS
                SFSGrid.DataBind()

                '=================================================================
                ' ***************************************************************
                'Store Orginal Variables
                ' ***************************************************************
                '=================================================================
                Session("OrgDesc") = TxtSFSName.Text.Trim
                ' Name, status and ID of the schedule as loaded are kept as a baseline;
                ' CheckNameStatusChange compares the edited values against OrgDesc and OrgStatus
                ' to decide which header fields to write.
                Session("OrgStatus") = SFSStatus.SelectedItem.Text.Trim
                Session("FSID") = FSID.SelectedItem.Text.Trim
                ' Sets TxtFSAssigned to True or False depending on whether any project uses this
                ' schedule.
                fp_CheckifSFSAssigned()
                'Hide Panel TO remove Add New Excess white space
                fp_AddNewMode()

                ' First load always ends in the grid view with the edit panel hidden.
                HideControls("Hide Edit Panel")
                ' Double-clicking a report posts back with LstReports as the event source and the
                ' selected value as the argument; the postback branch below turns that into a call
                ' to fp_PrintReport.
                LstReports.Attributes.Add("ondblclick", "__doPostBack('LstReports',this.value);")
            End If

        Else
            ' JSPromptReturnFlag_f is the field name fp_DeleteSFS passes on when linked files
            ' exist; when it comes back as 1, the attachments of the schedule ID kept in
            ' ViewState("sfsid") are removed. Exit Sub leaves only Page_Load, so FindMode is
            ' cleared here by hand, and control event handlers still run afterwards.
            If Request.Form("JSPromptReturnFlag_f") <> Nothing Then
                If Request.Form("JSPromptReturnFlag_f") = "1" Then
                    gp_DeleteAttachedFiles(ViewState("sfsid"), "Service Fee Schedule", FileAttachmentEntryType.ServiceFeeSchedule)
                    Session("FindMode") = False
                    Exit Sub
                End If
            End If

            ' Re-enables the header controls once records exist again after fp_NoRecordsFound;
            ' fp_ReverseNoRecordsFound clears AlternateCheck, so this runs once per such change.
            If Session("NoRecords") = False And Session("AlternateCheck") = True Then
                fp_ReverseNoRecordsFound()
            End If
            ' When ShowNewInfo is set, NewSFSID names the schedule to show. The list is reloaded
            ' from the database, bypassing the cached table, and that ID is selected together with
            ' its grid. Setting SelectedValue throws if the ID is not among the freshly bound
            ' items.
            If Session("ShowNewInfo") = True Then
                Dim keys(1) As DataColumn
                Dim values(0) As Object

                Dim vStr As String = (Session("NewSFSID"))
                Dim vSFSID As String
                Dim strSQL As String

                strSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
                Dim dt As DataTable
                dt = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
                Session("FSTable") = dt


                keys(0) = dt.Columns("FSID")
                dt.PrimaryKey = keys
                FSID.DataValueField = "FSID"

                FSID.DataSource = dt
                FSID.DataBind()

                FSID.SelectedValue = vStr
                values(0) = FSID.SelectedItem

                TxtSFSName.Text = dt.Rows.Find(values)("FSName").ToString
                vSFSID = FSID.SelectedValue
                Dim vstatus As String = dt.Rows.Find(values)("Status").ToString

                If vstatus = "Active" Then
                    SFSStatus.SelectedIndex = 0
                Else
                    SFSStatus.SelectedIndex = 1
                End If


                Dim OrderBy As String = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)
                Dim strSQLgrid As String
                Dim dtSFS As DataTable

                strSQLgrid = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo from FeeScheduledetail where FSID='" & fp_SqlText(vSFSID) & "'" & OrderBy
                dtSFS = gf_GetDataTable(con, strSQLgrid, 0, 10, 0, True)
                SFSGrid.DataSource = dtSFS
                SFSGrid.DataBind()

                Session("ShowNewInfo") = False
                fp_CheckifSFSAssigned()
                ' Switches to add mode only when the grid carries an explicit display style other
                ' than block, which is what HideControls("Hide Grid") sets; in the grid view the
                ' edit fields are left alone.
                If SFSGrid.Style("display") <> Nothing AndAlso SFSGrid.Style("display") <> "block" Then ' Hide Panel TO remove Add New Excess white space
                    fp_AddNewMode()
                End If

            End If
            ' postEventSourceID is the page's __EVENTTARGET field name and postEventArgumentID its
            ' __EVENTARGUMENT, so this reacts only to the LstReports double-click wired on first
            ' load.
            If Request.Form(postEventSourceID).Equals("LstReports") Then
                fp_PrintReport(CInt(Request.Form(postEventArgumentID)))
            End If
        End If
        ' Clearing FindMode on every request means a sort column is kept for exactly one following
        ' request; see CheckFindMode.
        Session("FindMode") = False
    End Sub
    ''' <summary>
    ''' Rebinds the header list and its name and status the same way as first load, from the cached
    ''' FSTable when present, but leaves the grid untouched.
    ''' </summary>
    Sub Refresh_SFSDT()
        Dim keys(1) As DataColumn
        Dim values(0) As Object

        Dim strSQL As String

        strSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        Dim dt As DataTable
        If Not Session("FSTable") Is Nothing Then
            dt = Session("FSTable")
        Else
            dt = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSTable") = dt
        End If


        If dt.Rows.Count = 0 Then
            fp_NoRecordsFound()
            If Session("SFS_AddNew") = True Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Open Window", "<script language=Javascript>var Nwnd= window.open('../FeeSchedule/AddNewSFS.aspx','AddNew','status=0,top=300,left=250,toolbar=0,height=210,scrollbars=0,resizable=0, width=454');Nwnd.focus();</script>")
            End If
        Else
            keys(0) = dt.Columns("FSID")
            dt.PrimaryKey = keys


            FSID.DataValueField = "FSID"
            FSID.DataSource = dt
            FSID.DataBind()
            FSID.SelectedIndex = 0

            values(0) = FSID.SelectedItem

            TxtSFSName.Text = dt.Rows.Find(values)("FSName").ToString
            Dim vSFSID As String = FSID.SelectedValue
            Dim vstatus As String = dt.Rows.Find(values)("Status").ToString


            If vstatus = "Active" Then
                SFSStatus.SelectedIndex = 0
            Else
                SFSStatus.SelectedIndex = 1
            End If

        End If
    End Sub
    Sub fp_AllowImageGlowOnButtons()
    End Sub
    ''' <summary>
    ''' Changing the schedule reads its name and status through direct queries rather than from
    ''' FSTable, so the header reflects the database. It then reloads the grid, records the new
    ''' baseline, refreshes the assigned flag, and leaves the panel empty with the group combos
    ''' rebound and CurrentFSID pointing at the new schedule.
    ''' </summary>
    Private Sub FSID_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles FSID.SelectedIndexChanged
        Dim keys(1) As DataColumn
        Dim values(0) As Object


        TxtSFSName.Text = gf_ExecuteQueryScalar("SELECT FSName FROM FeeSchedule where FSID='" & fp_SqlText(FSID.SelectedValue) & "'", Session("cnGlobal"))
        Dim vSFSID As String = FSID.SelectedValue
        ' The raw Status value is selected directly, so it has to match one of SFSStatus's item
        ' values, or setting SelectedValue throws.
        SFSStatus.SelectedValue = gf_ExecuteQueryScalar("SELECT Status from FeeSchedule where FSID='" & fp_SqlText(FSID.SelectedValue) & "'", Session("cnGlobal"))

        Dim OrderBy As String = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)
        Dim strSQLgrid As String
        Dim dtSFS As DataTable

        strSQLgrid = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo from FeeScheduledetail where FSID='" & fp_SqlText(vSFSID) & "'" & OrderBy
        dtSFS = gf_GetDataTable(con, strSQLgrid, 0, 10, 0, True)
        SFSGrid.DataSource = dtSFS
        SFSGrid.DataBind()
        ' Assignvals stores the baseline for CheckNameStatusChange and re-gates New on the update
        ' permission.
        Call Assignvals()
        fp_CheckifSFSAssigned()
        Session("SFSDeleted") = False 'Session("SFSDeleted")When new record Added in SFS Other than Detail Add
        fp_Reset_Add_Edit_Record_Controls()
        fp_FillEmployeeActivityDropDDS()
    End Sub

    ''' <summary>
    ''' For a new detail row, the panel is cleared and prepared, then the grid is swapped for the
    ''' edit panel.
    ''' </summary>
    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_NewRecord()
        HideControls("Hide Grid")
    End Sub
    ''' <summary>
    ''' Cell 12 holds the row's FSCounter, passed directly so the delete does not depend on a row
    ''' having been selected first.
    ''' </summary>
    Protected Sub SFSGrid_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles SFSGrid.DeleteCommand
        fp_DeleteRecord(e.Item.Cells(12).Text.Trim)

    End Sub
    ''' <summary>
    ''' Only data rows carry the delete image; header, footer and pager items are skipped. A row
    ''' whose FSCounter cell is blank, rendered as &amp;nbsp;, cannot be deleted. Without the
    ''' row-delete permission every delete image is disabled with an explanatory tooltip, whatever
    ''' the counter.
    ''' </summary>
    Protected Sub SFSGrid_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles SFSGrid.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or _
           e.Item.ItemType = ListItemType.EditItem Or _
           e.Item.ItemType = ListItemType.SelectedItem Or _
           e.Item.ItemType = ListItemType.AlternatingItem Then
            If e.Item.Cells(12).Text.Replace("&nbsp;", "").Trim <> "" Then
                DirectCast(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected record?');")
            Else
                DirectCast(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).Enabled = False
            End If
            If Not Session("SFS_AllowSFSRowDelete") Then
                DirectCast(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).Enabled = False
                DirectCast(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If

    End Sub
    ''' <summary>
    ''' Loads the selected grid row into the edit panel for updating. fp_MoveNext and
    ''' fp_MovePrevious also call it directly with Nothing for both arguments, so it must not use
    ''' sender or e. Cell positions read here: 1 employee, 2 employee group, 3 activity, 4 activity
    ''' group, 5 bill rate, 6 bill rate multiplier, 7 cost rate, 8 cost rate multiplier, 9 overtime
    ''' multiplier, 10 minimum hours, 11 memo, 12 FSCounter.
    ''' </summary>
    Private Sub SFSGrid_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SFSGrid.SelectedIndexChanged
        HideControls("Hide Grid")

        pnlSchedule.Style.Add("display", "block")
        PanelAdEditSFSdetail.Style.Add("top", "140px")

        fp_Reset_Add_Edit_Record_Controls()
        fp_Hide_UnHideCombos(True)

        ' Editing an existing row goes through Update, so Save is switched off; UpdateSFSDetail =
        ' True tells fp_UpdateRecord to write the detail row as well as the header.
        lnkSave.Enabled = False
        cmdSave.Enabled = False
        Session("UpdateSFSDetail") = True

        Dim keys(1) As DataColumn
        Dim values(0) As Object
        ' FSCounter identifies the row for UpdateSFSDetail, and for fp_DeleteRecord when no
        ' counter is passed to it.
        Session("FSCounter") = SFSGrid.SelectedItem.Cells(12).Text.Trim

        Dim strSQL As String
        strSQL = "Select EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor as CostRatewithOHF from Employee  ORDER By EmployeeID;"

        Dim dtEmp As DataTable

        ' The employee rate table is cached in FSEmp_Table for txtEmp_TextChanged, which looks
        ' employees up in it; dtEmp is then reused for the other tables below.
        If Not Session("FSEmp_Table") Is Nothing Then
            dtEmp = Session("FSEmp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSEmp_Table") = dtEmp
        End If


        Dim cmbEmpID As String = SFSGrid.SelectedItem.Cells(1).Text.Trim
        ' Bound DataGrid cells render empty values as &nbsp;, so each cell is compared against
        ' that text and blank cells leave their box empty.
        If cmbEmpID <> "&nbsp;" Then
            txtEmp.Text = cmbEmpID
        End If

        strSQL = "Select EGID from EmployeeGroup where IsInActive <> -1;"
        If Not Session("FSEmpGrp_Table") Is Nothing Then
            dtEmp = Session("FSEmpGrp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSEmpGrp_Table") = dtEmp
        End If
        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = dtEmp
        cboNewEmpGID.DataBind()
        ' A blank item at index 0 stands for no group; save and update treat SelectedIndex 0 as
        ' nothing chosen.
        cboNewEmpGID.Items.Insert(0, "")

        cboNewEmpGID.SelectedIndex = 0

        Dim cmbEGID As String = SFSGrid.SelectedItem.Cells(2).Text.Trim
        If cmbEGID <> "&nbsp;" Then
            ' Only groups whose IsInActive is not -1 are listed, so the row's EGID may be missing
            ' from the list; selecting it is left to gf_HandleMissingComboItem.
            gf_HandleMissingComboItem(cboNewEmpGID, cmbEGID)
        End If

        strSQL = "Select AGID from ActivityGroup where IsInActive <> -1;"
        If Not Session("FSActivityGrp_Table") Is Nothing Then
            dtEmp = Session("FSActivityGrp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSActivityGrp_Table") = dtEmp
        End If
        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = dtEmp
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")

        cboNewActivityGID.SelectedIndex = 0

        Dim cmbAGID As String = SFSGrid.SelectedItem.Cells(4).Text.Trim

        If cmbAGID <> "&nbsp;" Then
            gf_HandleMissingComboItem(cboNewActivityGID, cmbAGID)

        End If

        strSQL = "Select ActivityId from Activity WHERE IsInActive=0 ORDER By ActivityID;"
        If Not Session("FSActivity_Table") Is Nothing Then
            dtEmp = Session("FSActivity_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSActivity_Table") = dtEmp
        End If

        Dim cmbActivityID As String = SFSGrid.SelectedItem.Cells(3).Text.Trim
        If cmbActivityID <> "&nbsp;" Then
            txtActivity.Text = cmbActivityID
        End If


        ' Numeric cells are copied as the grid rendered them, so the boxes show the grid's
        ' formatting; fp_CheckNonNumericValues parses them again before any write.
        If SFSGrid.SelectedItem.Cells(5).Text <> "&nbsp;" Then
            txtNewBillRate.Text = SFSGrid.SelectedItem.Cells(5).Text
        End If


        If SFSGrid.SelectedItem.Cells(6).Text <> "&nbsp;" Then
            txtNewBRMult.Text = SFSGrid.SelectedItem.Cells(6).Text
        End If

        If SFSGrid.SelectedItem.Cells(7).Text <> "&nbsp;" Then
            txtNewCostRate.Text = SFSGrid.SelectedItem.Cells(7).Text
        End If

        If SFSGrid.SelectedItem.Cells(8).Text <> "&nbsp;" Then
            txtNewCostRateMult.Text = SFSGrid.SelectedItem.Cells(8).Text
        End If

        If SFSGrid.SelectedItem.Cells(9).Text <> "&nbsp;" Then
            txtNewOTMul.Text = SFSGrid.SelectedItem.Cells(9).Text
        End If

        If SFSGrid.SelectedItem.Cells(10).Text <> "&nbsp;" Then
            txtNewMinHrs.Text = SFSGrid.SelectedItem.Cells(10).Text
        End If

        If SFSGrid.SelectedItem.Cells(11).Text <> "&nbsp;" Then
            txtNewMemo.Text = SFSGrid.SelectedItem.Cells(11).Text
        End If


        Session("RecallIndex") = txtEmp.Text
        Session("BRvalue") = txtNewBillRate.Text
        Session("CRvalue") = txtNewCostRate.Text


        ' The standard bill and cost rates of the row's employee become the bases for multiplier
        ' updates in UpdateSFSDetail. Session keys are case-insensitive, so orgCR here and OrgCR
        ' there are the same entry. For a group row txtEmp stays empty and the previous values
        ' remain.
        If txtEmp.Text <> "" Then
            Session("OrgBR") = fp_GetRateforEmp(cmbEmpID, "BR")
            Session("orgCR") = fp_GetRateforEmp(cmbEmpID, "CR")
        End If

    End Sub
    ''' <summary>
    ''' Link and image Update buttons share fp_UpdateRecord.
    ''' </summary>
    Private Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateRecord()
    End Sub


    Private Sub fp_ResetControls()
        cboNewEmpGID.Items.Clear()
        txtEmp.Text = ""

    End Sub


    ''' <summary>
    ''' Reloads the grid for the selected schedule from the database, using the same per-user sort
    ''' as Page_Load; every write on the page calls it so the grid matches what was stored.
    ''' </summary>
    Private Sub fp_UpdateGrid()

        Dim vstrSFSID As String
        vstrSFSID = FSID.SelectedValue
        'Will Reload Data Grid again from DB
        Dim OrderBy As String = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)
        Dim strSQLgrid As String
        Dim dtSFS As DataTable


        strSQLgrid = "Select FSCounter,EmployeeID,EGID,ActivityID,AGID,FSBillRate,FSCostRate,FSOTMulti,FSDirectMulti,FSBRMarkup,FSMinHours,FSMemo from FeeScheduledetail where FSID='" & fp_SqlText(vstrSFSID) & "'" & OrderBy
        dtSFS = gf_GetDataTable(con, strSQLgrid, 0, 10, 0, True)
        SFSGrid.DataSource = dtSFS
        SFSGrid.DataBind()

    End Sub

    ''' <summary>
    ''' Writes the row chosen in SFSGrid_SelectedIndexChanged, found through Session FSCounter. The
    ''' SET list is built field by field. Text values go in as ? placeholders, with cmdParams filled
    ''' in the same order because OLE DB parameters are positional. Numbers are inlined through
    ''' gf_ConvertNumToUSDecimal. Blank boxes write NULL.
    ''' </summary>
    Private Sub UpdateSFSDetail()

        Dim vstrSFSCounter As String = Session("FSCounter")
        Dim cmd As String = "UPDATE FeeScheduledetail SET "
        Dim cmdParams As New List(Of Object)
        Try
            ' Naming an individual employee writes NULL to EGID, and choosing a group writes NULL
            ' to EmployeeId, so a row points at one or the other; the activity pair below works
            ' the same way.
            If txtEmp.Text <> "" Then
                cmd += "EmployeeId=?,"
                cmdParams.Add(txtEmp.Text.Trim)
                cmd += "EGID=NULL,"
            End If
            If cboNewEmpGID.SelectedIndex <> 0 Then
                cmd += "EGID=?,"
                cmdParams.Add(cboNewEmpGID.SelectedValue.Trim)
                cmd += "EmployeeId=NULL,"
            End If
            If txtActivity.Text <> "" Then
                cmd += "ActivityID=?,"
                cmdParams.Add(txtActivity.Text.Trim)
                cmd += "AGID=NULL,"
            End If
            If cboNewActivityGID.SelectedIndex <> 0 Then
                cmd += "AGID=?,"
                cmdParams.Add(cboNewActivityGID.SelectedValue.Trim)
                cmd += "ActivityID=NULL,"
            End If

            ' The bill rate rules apply only when a bill rate is entered. For an individual
            ' employee, a cost multiplier wins and gives OrgCR × multiplier. Otherwise a bill
            ' multiplier gives OrgBR × multiplier, or else the typed rate is used. Example: OrgBR
            ' 80 with multiplier 1.5 stores 120 whatever the typed rate; OrgCR 40 with cost
            ' multiplier 2 stores 80. Group rows store the typed rate, and a blank bill rate
            ' stores NULL even when multipliers are filled.
            Dim iTmpVal As Double
            '+=================================================================
            ' ******************************************************************
            ' Bill Rate Calculations and Updates...
            ' Calculations based off of whether EmpBR or Direct Percent is updated
            ' then the other two are update based off of that value. Final value saved
            ' is BillRate.
            ' ******************************************************************
            '=================================================================
            If txtNewBillRate.Text.Trim <> "" Then
                If txtEmp.Text <> "" Then
                    If txtNewCostRateMult.Text.Trim = "" Then
                        If txtNewBRMult.Text.Trim <> "" Then
                            iTmpVal = CDbl(Session("OrgBR")) * CDbl(txtNewBRMult.Text.Trim)
                            cmd += "FSBillRate=" & gf_ConvertNumToUSDecimal(iTmpVal) & ","
                        Else
                            cmd += "FSBillRate=" & gf_ConvertNumToUSDecimal(txtNewBillRate.Text.Trim) & ","
                        End If
                    Else
                        iTmpVal = CDbl(Session("OrgCR")) * CDbl(txtNewCostRateMult.Text.Trim)
                        cmd += "FSBillRate=" & gf_ConvertNumToUSDecimal(iTmpVal) & ","
                    End If
                Else
                    cmd += "FSBillRate=" & gf_ConvertNumToUSDecimal(txtNewBillRate.Text.Trim) & ","
                End If
            Else
                cmd += "FSBillRate= NULL ,"
            End If

            '+=================================================================
            ' ******************************************************************
            'BR Markup Multiplier
            ' ******************************************************************
            '=================================================================
            If txtNewBRMult.Text.Trim <> "" And txtNewCostRateMult.Text.Trim = "" Then
                ' The markup is stored only when no cost multiplier is present, matching the bill
                ' rate rule above, where the cost multiplier takes precedence.
                cmd += "FSBRMarkup=" & gf_ConvertNumToUSDecimal(txtNewBRMult.Text.Trim) & ","
            Else
                cmd += "FSBRMarkup= NULL ,"
            End If

            '+=================================================================
            ' ******************************************************************
            'Cost Rate
            ' ******************************************************************
            '=================================================================
            If txtNewCostRate.Text.Trim <> "" Then
                cmd += "FSCostRate=" & gf_ConvertNumToUSDecimal(txtNewCostRate.Text.Trim) & ","
            Else
                cmd += "FSCostRate= NULL ,"
            End If

            '+=================================================================
            ' ******************************************************************
            'Cost Rate Multiplier
            ' ******************************************************************
            '=================================================================
            If txtNewCostRateMult.Text.Trim <> "" Then
                cmd += "FSDirectMulti=" & gf_ConvertNumToUSDecimal(txtNewCostRateMult.Text.Trim) & ","

            Else
                cmd += "FSDirectMulti= NULL ,"
            End If


            '+=================================================================
            ' ******************************************************************
            'OT Multiplier
            ' ******************************************************************
            '=================================================================
            If txtNewOTMul.Text.Trim <> "" Then
                cmd += "FSOTMulti=" & gf_ConvertNumToUSDecimal(txtNewOTMul.Text.Trim) & ","
            Else
                cmd += "FSOTMulti= NULL ,"
            End If

            '+=================================================================
            ' ******************************************************************
            'Min Hours
            ' ******************************************************************
            '=================================================================
            If txtNewMinHrs.Text.Trim <> "" Then
                cmd += "FSMinHours=" & gf_ConvertNumToUSDecimal(txtNewMinHrs.Text.Trim) & ","
            Else
                cmd += "FSMinHours= NULL ,"
            End If
            '+=================================================================
            ' ******************************************************************
            'FSMemo
            ' ******************************************************************
            '=================================================================

            If txtNewMemo.Text.Trim <> "" Then
                ' The memo is free text, so it goes in as a parameter, appended to cmdParams after
                ' any employee and activity values in the same order as its ? appears.
                cmd += "FSMemo=?,"
                cmdParams.Add(txtNewMemo.Text.Trim)
            Else
                cmd += "FSMemo= NULL ,"
            End If

            ' ******************************************************************
            ' LastUpdated
            ' ******************************************************************

            cmd += "LastUpdated=" & strLastUpdated & ""
            ' Restricts the update to the single row whose FSCounter was stored when the row was
            ' selected; the counter is wrapped in braces inside the quoted literal.
            cmd += " WHERE FSCounter= '{" & fp_SqlText(vstrSFSCounter) & "}';"
            '** ******************************************************************
            ' Execute UPDATE Command
            '** ******************************************************************

            Dim objCmd1 As New OleDb.OleDbCommand(cmd.ToString(), Session("cnGlobal"))
            ' Placeholders are filled in list order; OLE DB ignores their names, and only position
            ' counts.
            For Each paramValue As Object In cmdParams
                objCmd1.Parameters.AddWithValue("?", paramValue)
            Next
            objCmd1.ExecuteNonQuery()


            '=================================================================
            ' ******************************************************************
            ' Update the data grid after update
            ' ******************************************************************
            '=================================================================
            fp_UpdateGrid()
            ' Cleared only after a successful write; on an exception the flag stays True and the
            ' panel still targets the same row.
            Session("UpdateSFSDetail") = False

        Catch ex As Exception
            ' Any failure, including a CDbl conversion of OrgBR or OrgCR, ends in the same generic
            ' alert, and the grid is not reloaded.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
        End Try
    End Sub


    ''' <summary>
    ''' Toggles the per-user grid order. Clicking the column already sorted flips its direction; any
    ''' other column starts ascending. Example: a stored EmployeeID ASC plus a click on EmployeeID
    ''' gives EmployeeID DESC, while a click on FSBillRate gives FSBillRate ASC. The result is
    ''' written back to GRIDSORTFIELD_SFS, so fp_UpdateGrid and Page_Load use it too.
    ''' </summary>
    Private Sub GridSFS_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles SFSGrid.SortCommand
        Dim CurSortFld As String
        Dim NewSortFld As String

        'First find out which Column to sort.  Always from GRIDSORTFIELD_SFS setting
        CurSortFld = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GRIDSORTFIELD_SFS", "EmployeeID", True, Session("gs_UserID").ToUpper)

        'Retrieve Last Sort Order, defined by SQL order
        If Right(CurSortFld, 4) = "DESC" Then
            ' Anything not ending in DESC, including a bare field name, counts as ascending.
            Session("SFS_LastSortOrder") = "DESC"
        Else
            Session("SFS_LastSortOrder") = "ASC"
        End If
        ' Strips a trailing DESC or ASC to get the field. Right(...,4) of FSBillRate ASC is '
        ' ASC', which trims to ASC; Replace then removes that four-character text, leaving
        ' FSBillRate. A bare name such as EmployeeID ends in eeID and is kept as it is.
        Session("SFS_LastSortField") = If(Right(CurSortFld, 4) = "DESC" OrElse Right(CurSortFld, 4).Trim = "ASC", Replace(CurSortFld, Right(CurSortFld, 4), ""), CurSortFld).Trim

        'by default, every new column defaults to ASC
        If Session("SFS_LastSortField") = e.SortExpression.ToString Then
            If Session("SFS_LastSortOrder") = "ASC" Then
                NewSortFld = e.SortExpression.ToString + " DESC"
            Else
                NewSortFld = e.SortExpression.ToString + " ASC"
            End If
        Else
            NewSortFld = e.SortExpression.ToString + " ASC"
        End If
        Dim vFindSFSID As String
        vFindSFSID = FSID.SelectedValue
        Session("SFS_OrderBySFS") = ("ORDER BY " & NewSortFld)
        ' The sorted query is kept in Session, and the grid is rebound from it at once with the
        ' new order applied.
        Session("SFS_sSQL") = "SELECT * FROM FeeScheduleDetail where FSID='" & fp_SqlText(vFindSFSID) & "' " & Session("SFS_OrderBySFS") & ";"
        ' Currently CrossTab does not support sorting.  Therefore he DataGrid is the
        ' best/only way to sort until the CrossTab is fixed.
        BindGrid(SFSGrid, gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("SFS_sSQL"), SFSGrid.CurrentPageIndex, CInt(Session("MaximumRecords_AC")), 0, False))

        'Save new sort settings
        gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "GRIDSORTFIELD_SFS", NewSortFld, True, Session("gs_UserID").ToUpper)
        ' SortField is the column cmdFind searches; fp_ChangeFindCaption then sets FindMode, so
        ' CheckFindMode keeps the column through the next request.
        Session("SortField") = e.SortExpression

        fp_ChangeFindCaption(e.SortExpression.ToString)
    End Sub

    ''' <summary>
    ''' Deletes the whole selected schedule, then returns to the grid view.
    ''' </summary>
    Private Sub lnkDeleteSFS_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDeleteSFS.Click
        fp_DeleteSFS()
        HideControls("Hide Edit Panel")
    End Sub

    ''' <summary>
    ''' Deletes the detail row last selected in the grid, identified by Session FSCounter.
    ''' </summary>
    Private Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeleteRecord()
    End Sub
    ''' <summary>
    ''' Reloads the header list after a schedule delete and selects a neighbour. The position is
    ''' taken from the old list before it is rebound: the same index when the deleted schedule was
    ''' not last, otherwise one back. Example: of five schedules, deleting index 2 selects index 2
    ''' again, now the next schedule, and deleting index 4 selects index 3. Deleting the only
    ''' schedule leaves an empty table, and fp_NoRecordsFound runs instead.
    ''' </summary>
    Private Sub UpdatePage()
        '=================================================================
        ' ***************************************************************
        ' Template From ServiceFeeSchedule.aspx
        ' ***************************************************************
        '=================================================================
        Dim keys(1) As DataColumn
        Dim values(0) As Object
        Dim newPosition As Integer
        If FSID.SelectedIndex + 1 <> FSID.Items.Count Then
            newPosition = FSID.SelectedIndex
        Else
            newPosition = FSID.SelectedIndex - 1
        End If
        Dim vStr As String = Session("NewSFSID")
        Dim vSFSID As String
        Dim strSQL As String

        strSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        Dim dt As DataTable

        ' Read from the database, not the cache, and stored back into FSTable so later requests
        ' see the list without the deleted schedule.
        dt = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
        Session("FSTable") = dt

        If dt.Rows.Count = 0 Then
            fp_NoRecordsFound()
        Else
            keys(0) = dt.Columns("FSID")
            dt.PrimaryKey = keys

            FSID.DataValueField = "FSID"
            FSID.DataSource = dt
            FSID.DataBind()
            FSID.SelectedIndex = newPosition

            values(0) = FSID.SelectedItem

            TxtSFSName.Text = dt.Rows.Find(values)("FSName").ToString
            vSFSID = FSID.SelectedValue
            Dim vstatus As String = dt.Rows.Find(values)("Status").ToString

            If vstatus = "Active" Then
                SFSStatus.SelectedIndex = 0
            Else
                SFSStatus.SelectedIndex = 1
            End If
            fp_UpdateGrid()
            fp_CheckifSFSAssigned()
        End If
    End Sub
    ''' <summary>
    ''' SelectedIndex -1 clears both combo selections, and every detail box is blanked.
    ''' </summary>
    Private Sub fp_Reset_Add_Edit_Record_Controls()
        cboNewEmpGID.SelectedIndex = -1
        cboNewActivityGID.SelectedIndex = -1
        txtEmp.Text = ""
        txtActivity.Text = ""
        txtNewBillRate.Text = ""
        txtNewBRMult.Text = ""
        txtNewCostRate.Text = ""
        txtNewCostRateMult.Text = ""
        txtNewOTMul.Text = ""
        txtNewMinHrs.Text = ""
        txtNewMemo.Text = ""
    End Sub

    '=================================================================
    ' ***************************************************************
    'Shows Combo boxes and Employye Code Text Box
    ' ***************************************************************
    '=================================================================

    Private Sub fp_Hide_UnHideCombos(ByVal value As Boolean)
        ' With True, shows the employee and activity inputs and gates the delete, update and save
        ' buttons on the row-delete and update permissions that fp_CheckSecurity stored in
        ' Session; with False nothing changes.
        If value = True Then
            cboNewEmpGID.Visible = True

            cboNewActivityGID.Visible = True

            lnkCancel.Enabled = True
            cmdCancel.Enabled = True
            txtEmp.Visible = True
            txtActivity.Visible = True
            If Session("SFS_AllowSFSRowDelete") = True Then
                lnkDelete.Enabled = True
            Else
                lnkDelete.Enabled = False
            End If


            If Session("SFS_AllowSFSRowDelete") = True Then
                cmdDelete.Enabled = True
            Else
                cmdDelete.Enabled = False
            End If


            If Session("SFS_AllowUpdate") = True Then
                lnkUpdate.Enabled = True
            Else
                lnkUpdate.Enabled = False
            End If

            If Session("SFS_AllowUpdate") = True Then
                lnkSave.Enabled = True
            Else
                lnkSave.Enabled = False
            End If


            If Session("SFS_AllowUpdate") = True Then
                cmdUpdate.Enabled = True
            Else
                cmdUpdate.Enabled = False
            End If


            If Session("SFS_AllowUpdate") = True Then
                cmdSave.Enabled = True
            Else
                cmdSave.Enabled = False
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resets the baseline used by CheckNameStatusChange to the schedule now shown, and enables New
    ''' only for users with update permission.
    ''' </summary>
    Private Sub Assignvals()
        Session("OrgDesc") = TxtSFSName.Text.Trim
        Session("OrgStatus") = SFSStatus.SelectedItem.Text.Trim
        Session("FSID") = FSID.SelectedItem.Text.Trim
        If Session("SFS_AllowUpdate") = True Then
            lnkNew.Enabled = True
        Else
            lnkNew.Enabled = False
        End If
        If Session("SFS_AllowUpdate") = True Then
            cmdNew.Enabled = True
        Else
            cmdNew.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Writes header fields of FeeSchedule, doing nothing for users without update permission. With
    ''' UpdateAll and an empty FieldName, both name and status are written for the schedule in
    ''' FSID.SelectedValue. With Desc or Status, only that field is written, for the ID in
    ''' Session("FSID"). The name is user text, so it goes in as the ? parameter, while status and
    ''' ID are escaped with fp_SqlText.
    ''' </summary>
    Private Sub UpdateSFSTable(ByVal FieldName As String, Optional ByVal UpdateAll As Boolean = False)
        Dim strUpdate As String
        Dim strCurrentSFSID As String
        Dim objCmd As OleDb.OleDbCommand
        If Session("SFS_AllowUpdate") = False Then

        Else
            ' The LastUpdated literal depends on the provider: SQL gets a quoted string, any other
            ' provider #...# date delimiters. The value is the current UTC time and stays in
            ' strLastUpdated for UpdateSFSDetail.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                strLastUpdated = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
            Else
                strLastUpdated = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
            End If
            strCurrentSFSID = Session("FSID")
            strUpdate = "UPDATE FeeSchedule SET "

            Try

                If UpdateAll = True And FieldName = "" Then
                    strUpdate = strUpdate & "FSName=?,Status='" & fp_SqlText(SFSStatus.SelectedItem.Text.Trim) & "'," & "LastUpdated=" & strLastUpdated & " WHERE FSID=  '" & fp_SqlText(FSID.SelectedValue) & " '; "

                Else
                    If FieldName = "Desc" Then
                        strUpdate = strUpdate & "FSName=? "
                    ElseIf FieldName = "Status" Then
                        strUpdate = strUpdate & "Status='" & fp_SqlText(SFSStatus.SelectedItem.Text.Trim) & "' "
                    End If
                    strUpdate = strUpdate & ",LastUpdated=" & strLastUpdated & ""
                    strUpdate = strUpdate & " WHERE FSID=  '" & fp_SqlText(strCurrentSFSID) & " ';"

                End If
                objCmd = New OleDb.OleDbCommand(strUpdate.ToString(), Session("cnGlobal"))
                ' The parameter is added only when the statement contains the name placeholder, so
                ' a status-only update has no parameters.
                If strUpdate.Contains("FSName=?") Then
                    objCmd.Parameters.AddWithValue("?", TxtSFSName.Text.Trim)
                End If
                objCmd.ExecuteNonQuery()
            Catch ex As Exception
                ' Failures are reported through the generic alert only.
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Reloads the header list from the database and restores the previous selection by position,
    ''' not by ID, so it assumes the reload keeps the order and length of the list.
    ''' </summary>
    Private Sub UpdateSFSinfo()
        '=================================================================
        ' ***************************************************************
        'Template From ServiceFeeSchedule.aspx
        ' ***************************************************************
        '=================================================================
        Dim keys(1) As DataColumn
        Dim values(0) As Object


        Dim Position As Integer = FSID.SelectedIndex
        Dim strSQL As String
        strSQL = "SELECT FSID,FSName,Status FROM FeeSchedule ;"
        Dim dt As DataTable

        dt = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
        Session("FSTable") = dt

        keys(0) = dt.Columns("FSID")
        dt.PrimaryKey = keys

        FSID.DataValueField = "FSID"
        FSID.DataSource = dt
        FSID.DataBind()
        FSID.SelectedIndex = Position

        values(0) = FSID.SelectedItem

        TxtSFSName.Text = dt.Rows.Find(values)("FSName").ToString
        Dim vSFSID As String = FSID.SelectedValue
        Dim vstatus As String = dt.Rows.Find(values)("Status").ToString


        If vstatus = "Active" Then
            SFSStatus.SelectedIndex = 0
        Else
            SFSStatus.SelectedIndex = 1
        End If


    End Sub


    ''' <summary>
    ''' Opens the basic report directly, without the report list.
    ''' </summary>
    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Service Fee Schedule Report", Session, Page, True, False)
    End Sub
    ''' <summary>
    ''' Each call flips the report list's visibility. When the list was hidden, it is shown and
    ''' nothing opens. When it was visible, the report for the current selection opens, index 0 the
    ''' basic report and any other the one with cost, and the list is hidden again.
    ''' </summary>
    Private Sub fp_PrintReport(Optional ByVal ls_report As Integer = -1)
        If ls_report = -1 Then ls_report = LstReports.SelectedIndex

        If LstReports.Visible = True Then
            If LstReports.SelectedIndex = 0 Then
                ' OpenReport(Report Name, Session variable)  Session("PrintReport")
                gp_OpenReport("Service Fee Schedule Report", Session, Page, True, False)

            Else
                ' OpenReport(Report Name, Session variable)  Session("PrintReport")
                gp_OpenReport("Service Fee Schedule with cost", Session, Page, True, False)
            End If
        End If

        LstReports.Visible = Not LstReports.Visible
    End Sub

    ''' <summary>
    ''' Close behaves as Return while the edit panel is showing, that is while the grid is styled
    ''' display:none: it goes back to the grid and switches Update off. From the grid view, or when
    ''' the grid is invisible because no records exist, it clears the page's Session keys and calls
    ''' the client LogoutNavigator function.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        'Added this for Infragistics 2012 Release
        If SFSGrid.Visible = True Then
            If SFSGrid.Style("display") <> Nothing AndAlso SFSGrid.Style("display").ToLower = "none" Then
                HideControls("Hide Edit Panel")
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            Else
                fp_ResetSessionVars()
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
            End If
        Else
            fp_ResetSessionVars()
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
        End If

    End Sub

    Private Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub
    ''' <summary>
    ''' Same logic as lnkClose_Click, for the image button.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        'Added this for Infragistics 2012 Release
        If SFSGrid.Visible = True Then
            If SFSGrid.Style("display") <> Nothing AndAlso SFSGrid.Style("display").ToLower = "none" Then
                HideControls("Hide Edit Panel")
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
            Else
                fp_ResetSessionVars()
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")
            End If
        Else
            fp_ResetSessionVars()
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Close Window", "<script language=Javascript> LogoutNavigator();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Puts the page into the no-schedules state: header, print, find and delete controls disabled,
    ''' grid hidden, warning shown, and Session NoRecords set for the check in Page_Load.
    ''' </summary>
    Private Sub fp_NoRecordsFound()
        lnkNew.Enabled = False
        cmdNew.Enabled = False

        lnkDeleteSFS.Enabled = False
        cmdDeleteSFS.Enabled = False

        FSID.Enabled = False
        TxtSFSName.Enabled = False
        SFSStatus.Enabled = False

        lblScheduleID.Enabled = False
        lblScheduleDesc.Enabled = False
        lblScheduleStatus.Enabled = False

        lnkPrint.Enabled = False
        cmdPrint.Enabled = False
        FSID.Items.Clear()
        TxtSFSName.Text = ""

        SFSGrid.Visible = False
        lblWarning.Visible = True
        lblWarning.Text = "There are no existing Service Fee Schedule records in your datafile"
        Session("NoRecords") = True
        txtFind.Enabled = False
        cmdFind.Enabled = False
    End Sub

    ''' <summary>
    ''' Undoes fp_NoRecordsFound and clears both NoRecords and AlternateCheck, so Page_Load does not
    ''' call it again.
    ''' </summary>
    Private Sub fp_ReverseNoRecordsFound()
        lnkNew.Enabled = True
        cmdNew.Enabled = True
        lnkDeleteSFS.Enabled = True
        cmdDeleteSFS.Enabled = True
        FSID.Enabled = True
        TxtSFSName.Enabled = True
        SFSStatus.Enabled = True

        lblScheduleID.Enabled = True
        lblScheduleDesc.Enabled = True
        lblScheduleStatus.Enabled = True

        lnkPrint.Enabled = True
        cmdPrint.Enabled = True
        lblWarning.Visible = False
        lblWarning.Text = ""
        SFSGrid.Visible = True
        Session("NoRecords") = False
        Session("AlternateCheck") = False
        txtFind.Enabled = True
        cmdFind.Enabled = True
    End Sub

    ''' <summary>
    ''' After a sort, sets FindMode so the sort column stays the search column for the next request,
    ''' and leaves Save off and New on.
    ''' </summary>
    Private Sub fp_ChangeFindCaption(ByVal setText As String)
        Select Case setText
            Case "EmployeeID"
            Case "EGID"
            Case "ActivityID"
            Case "AGID"
            Case "AC_CostRate"
            Case "FSBillRate"
            Case "FSBRMarkup"
            Case "FSCostRate"
            Case "FSDirectMulti"
            Case "FSOTMulti"
            Case "FSMinHours"
        End Select

        Session("FindMode") = True
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdNew.Enabled = True
        lnkNew.Enabled = True
    End Sub

    ''' <summary>
    ''' Filters the grid's rows of the selected schedule by the find text. An empty box clears the
    ''' filter. Otherwise the text is matched with LIKE '%...%' against the last sort column when
    ''' fp_IsGridSortField accepts it, else against EmployeeID. Single quotes are doubled, so O'Neil
    ''' becomes like '%O''Neil%'. The schedule ID is a positional parameter, and no ORDER BY is
    ''' added.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Try
            Dim dt_fs As New DataTable

            If txtFind.Text = "" Then
                Session("WhereClause") = ""
            ElseIf Session("SortField") <> "" AndAlso fp_IsGridSortField(Session("SortField")) Then
                Session("WhereClause") = " AND " & Session("SortField") & " like '%" & txtFind.Text.Trim.Replace("'", "''") & "%'"
            Else
                Session("WhereClause") = " AND EmployeeID like '%" & txtFind.Text.Trim.Replace("'", "''") & "%'"
            End If
            Dim dafs As New OleDb.OleDbDataAdapter("Select * from FeeScheduleDetail where FSID=?" & Session("WhereClause"), CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dafs.SelectCommand.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)

            dafs.Fill(dt_fs)
            SFSGrid.DataSource = dt_fs
            ' With no match the alert is shown and DataBind is skipped, so the grid keeps its
            ' previous rows. Any exception is swallowed and also leaves the grid as it was.
            If dt_fs.Rows.Count = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            Else
                SFSGrid.DataBind()
            End If
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Outside find mode the search column falls back to EmployeeID; Page_Load clears FindMode at
    ''' the end of each request.
    ''' </summary>
    Private Sub CheckFindMode()
        If Session("FindMode") = True Then
        Else
            Session("SortField") = "EmployeeID"
        End If
    End Sub

    '*************************************************************
    '
    ' Procedure:    
    '       fp_CheckSecurity
    ' Description:  
    '       If the module security setting is ON (gb_SecurityOn is TRUE),
    '       check security to see if the current user has rights to see this
    '       module.  If so, check how: full control, read-only etc.
    '       and enable/disable controls accordingly
    '       Otherwise (gb_SecurityOn is FALSE), enable all controls for full
    '       control.
    ' Parameters:
    '       UID - currently logged on user ID
    ' Returns: None
    ' Created: 02/08/2002
    ' Modified: 
    '*************************************************************
    Private Sub fp_CheckSecurity(ByVal UID As String)
        ' Beyond the header description: the module gate MainSecurity_SFS is checked first. Then
        ' temp holds one byte per option, preset to 1 so that options missing from the stored
        ' string mean full control.
        Dim sSecure As String
        Dim Count As Int16
        Dim Pntr As Int16
        Dim temp() As Byte
        If Session("MainSecurity_SFS") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        Try
            ' Eight slots, indexes 0 to 7; assigning the text 1 converts it to the byte 1.
            ReDim temp(7)

            b_AllowRead = True
            b_AllowUpdate = True
            b_AllowDeleteSFS = True
            b_AllowDeleteSFS_Row = True
            b_AllowAddNew = True
            b_AllowPrint = True
            Session("giSFS_SkipEmployeeControl") = True

            ' Set everything to FULL control by default.  
            ' This handles the case of a new module/feature added, and the corresponding
            ' security code does not exist for this user in the db.  Since the new record
            ' is not there, has to assign something as the default, might as well set it
            ' to the HIGHEST level (FULL control) instead of the lowest.
            For Count = 0 To 7

                temp(Count) = "1"


            Next Count

            ' The security string is read as single-character options separated by |. Empty
            ' options are filled with 1. Each Replace pass handles non-overlapping pairs only, so
            ' runs of empties need several passes. Example: 0|||1 becomes 0|1||1 after one pass
            ' and 0|1|1|1 after two.
            sSecure = gf_GetSecuritySettings(11, Session("gs_UserID"), Session("cnGlobal"), True)

            ' Needed to add additional zero since the number of options
            ' increased in security
            sSecure = sSecure.Replace("||", "|1|")
            sSecure = sSecure.Replace("||", "|1|")
            sSecure = sSecure.Replace("||", "|1|")

            'Error checking with sSecure
            For Count = 0 To Len(Trim(sSecure)) - 1 Step 2
                Try
                    temp(Pntr) = "1"
                Catch ex As Exception
                End Try

                'To avoid error checking with InStr() followed by Mid(),
                'combine to one step.  If error, don't do anything
                Try
                    ' Count steps by 2 over the string, so every even position is taken as the
                    ' next option; with 1|0|1|1|0|1|1, temp becomes 1,0,1,1,0,1,1. A Pntr past 7
                    ' raises an exception that is caught and ignored, so extra options are
                    ' dropped.
                    temp(Pntr) = sSecure.Substring(Count, 1)
                Catch ex As Exception
                End Try
                Pntr += 1
            Next Count

            ' The options count only when the global security switch is on; otherwise every
            ' permission stays True. Index mapping: 0 read, 1 update, 2 delete schedule, 3 add
            ' new, 4 delete row, 5 print, 6 skip employee control.
            If Session("gb_SecurityOn") = True Then 'Global setting.
                'Evaluate each bit of the security setting.
                If temp(0) = 0 Then : b_AllowRead = False : End If          '1 
                If temp(1) = 0 Then : b_AllowUpdate = False : End If        '2 
                If temp(2) = 0 Then : b_AllowDeleteSFS = False : End If     '3
                If temp(3) = 0 Then : b_AllowAddNew = False : End If        '4 
                If temp(4) = 0 Then : b_AllowDeleteSFS_Row = False : End If  '5
                If temp(5) = 0 Then : b_AllowPrint = False : End If         '6 
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then 'if less than 5 paid users, don't show "skip" control
                    Session("giSFS_SkipEmployeeControl") = True
                Else
                    Session("giSFS_SkipEmployeeControl") = CBool(temp(6))
                End If

            End If
            ' Without read rights the response ends with the permission message before any control
            ' is bound.
            If b_AllowRead = False Then
                ''''''''No Securiy Permission Message Added 06/26/2008
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' The add-new permission is copied to Session as SFS_AddNew, so Page_Load can decide,
            ' when the list is empty, whether to open the add-new popup.
            If b_AllowAddNew Then
                lnkAddNewSFS.Enabled = True
                Session("SFS_AddNew") = True
            Else
                lnkAddNewSFS.Enabled = False
                Session("SFS_AddNew") = False
            End If
            If b_AllowAddNew Then
                cmdAddNewSFS.Enabled = True

            Else
                cmdAddNewSFS.Enabled = False

            End If

            If b_AllowUpdate = True Then
                lnkNew.Enabled = True
            Else
                lnkNew.Enabled = False
            End If

            If b_AllowUpdate = True Then
                cmdNew.Enabled = True
            Else
                cmdNew.Enabled = False
            End If

            ' SFS_AllowUpdate is the copy later postbacks read: it gates New, Save and Update in
            ' fp_Hide_UnHideCombos, fp_AddNewMode, Assignvals and fp_Cancel, and all writes in
            ' UpdateSFSTable.
            If b_AllowUpdate Then
                Session("SFS_AllowUpdate") = True
            Else
                Session("SFS_AllowUpdate") = False
            End If


            If b_AllowDeleteSFS = True Then
                lnkDeleteSFS.Enabled = True
            Else
                lnkDeleteSFS.Enabled = False
            End If
            If b_AllowDeleteSFS = True Then
                cmdDeleteSFS.Enabled = True
            Else
                cmdDeleteSFS.Enabled = False
            End If

            If b_AllowPrint = True Then
                lnkPrint.Enabled = True
            Else
                lnkPrint.Enabled = False
            End If

            If b_AllowPrint = True Then
                cmdPrint.Enabled = True
            Else
                cmdPrint.Enabled = False
            End If

            ' SFS_AllowSFSRowDelete is read by SFSGrid_ItemDataBound and fp_Hide_UnHideCombos to
            ' disable row deletes.
            If b_AllowDeleteSFS_Row = True Then
                Session("SFS_AllowSFSRowDelete") = True
            Else
                Session("SFS_AllowSFSRowDelete") = False
            End If

        Catch ex As Exception

        End Try

    End Sub

    '*************************************************************
    '
    ' Procedure:    
    '       fp_AssignCustomLabels
    ' Description:  
    '       Custom labels that have been created are assigned to
    '       labels in the WebForm. Since these validators do not inheritly
    '       have any Database interface the values are stored in a global Var
    '       accross all modules.  This function is to pick up custom labels that
    '       have been entered in the application and assign those names to
    '       appropriate validator messages
    ' Parameters:
    '
    ' Returns: None
    ' Created: 04/24/2007
    ' Modified: 
    '*************************************************************
    Private Sub fp_AssignCustomLabels()
        'Do not display Employee
        If Session("gs_Employee_CusLabels_0") <> "Employee" Then
            ' Grid columns 1 and 3 and the panel labels take the custom names only when these
            ' differ from the default words; the labels get a trailing colon.
            SFSGrid.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0")
            LblEmp.Text = Session("gs_Employee_CusLabels_0") & ":"
        End If

        'Activity
        If Session("Activity_CustomLabel") <> "Activity" Then
            SFSGrid.Columns(3).HeaderText = Session("Activity_CustomLabel")
            lblActivity.Text = Session("Activity_CustomLabel") & ":"
        End If

    End Sub

    Private Sub fp_HardCodeControlwidth()
    End Sub

    ''' <summary>
    ''' The image buttons below mirror the link buttons and call the same helpers.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_NewRecord()
        HideControls("Hide Grid")
    End Sub

    Private Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateRecord()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeleteRecord()
    End Sub

    Private Sub cmdDeleteSFS_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDeleteSFS.Click
        fp_DeleteSFS()
        HideControls("Hide Edit Panel")
    End Sub

    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Service Fee Schedule Report", Session, Page, True, False)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        fp_Cancel()
    End Sub

    ''' <summary>
    ''' Clears every Session key this page keeps, including cached lookup tables, permission copies
    ''' and sort state, so reopening the page reloads them; fp_CheckSecurity sets the permission
    ''' keys again on the next first load.
    ''' </summary>
    Private Sub fp_ResetSessionVars()
        Session("FSTable") = Nothing
        Session("OrgDesc") = Nothing
        Session("OrgStatus") = Nothing
        Session("FSID") = Nothing
        Session("NoRecords") = Nothing
        Session("AlternateCheck") = Nothing
        Session("ShowNewInfo") = Nothing
        Session("NewSFSID") = Nothing
        Session("FSTable") = Nothing
        Session("FindMode") = Nothing
        Session("SFSDeleted") = Nothing 'Session("SFSDeleted")When new record Added in SFS Other than Detail Add 
        Session("UpdateSFSDetail") = Nothing
        Session("CurrentFSID") = Nothing
        Session("FSEmp_Table") = Nothing
        Session("FSEmpGrp_Table") = Nothing
        Session("FSActivityGrp_Table") = Nothing
        Session("FSActivityGrp_Table") = Nothing
        Session("FSActivity_Table") = Nothing
        Session("FSCounter") = Nothing
        Session("FSEmp_Table") = Nothing
        Session("FSEmpGrp_Table") = Nothing

        'Find Serach Feature
        Session("SFS_LastSortField") = Nothing
        Session("SFS_OrderBySFS") = Nothing
        Session("SortField") = Nothing
        Session("SFS_AllowSFSRowDelete") = Nothing
        Session("SFS_AllowUpdate") = Nothing
        Session("OrgBR") = Nothing
        Session("OrgCR") = Nothing

        'Proper clean-up of Combo Tables for AJAX
        Session("FeeSchSEmpTable") = Nothing
        Session("FeeSch_EmployeeFilterList") = Nothing
        Session("FeeSchActivityTable") = Nothing
        Session("FeeSch_ACTFilterList") = Nothing
    End Sub

    '************************************************************************************
    'Function is used to check if values other than Numeric values are entered 
    'for the data type text box fields.
    ' 'Input parameters : None
    ' 'Return type : String '
    '************************************************************************************

    Private Function fp_CheckNonNumericValues() As String
        ' Returns an empty string when every filled numeric box converts to Decimal, otherwise the
        ' label of the first box that fails. The label is set before each conversion, so the catch
        ' returns whichever box threw. Example: bill rate 12a returns Bill Rate even if later
        ' boxes are also wrong. Blank boxes and the memo are not checked, and conversion follows
        ' the current culture.
        Dim strErrorMessage As String = String.Empty
        Dim strMessage As String = String.Empty
        'Check to see if Billingrate is Numeric
        Try
            If txtNewBillRate.Text.Trim <> "" Then
                strErrorMessage = "Bill Rate"
                Dim value As Decimal = Convert.ToDecimal(txtNewBillRate.Text.Trim)
            End If
            'Check to see if BR Multiplier is Numeric
            If txtNewBRMult.Text.Trim <> "" Then
                strErrorMessage = "Bill Rate Multiplier"
                Dim value As Decimal = Convert.ToDecimal(txtNewBRMult.Text.Trim)
            End If
            'Check to see if Cost Rate Multiplier is Numeric
            If txtNewCostRateMult.Text.Trim <> "" Then
                strErrorMessage = "Cost Rate Multiplier"
                Dim value As Decimal = Convert.ToDecimal(txtNewCostRateMult.Text.Trim)
            End If
            'Check to see if Cost Rate is Numeric
            If txtNewCostRate.Text.Trim <> "" Then
                strErrorMessage = "Cost Rate"
                Dim value As Decimal = Convert.ToDecimal(txtNewCostRate.Text.Trim)
            End If
            'Check to see if Min Hours is Numeric
            If txtNewMinHrs.Text.Trim <> "" Then
                strErrorMessage = "Minimum Hours"
                Dim value As Decimal = Convert.ToDecimal(txtNewMinHrs.Text.Trim)
            End If
            'Check to see if OT Multiplier is Numeric
            If txtNewOTMul.Text.Trim <> "" Then
                strErrorMessage = "Over Time Multiplier"
                Dim value As Decimal = Convert.ToDecimal(txtNewOTMul.Text.Trim)
            End If
        Catch ex As Exception
            Return strErrorMessage
        End Try
        Return strMessage
    End Function
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveRecord()
    End Sub
    Private Sub LnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
    End Sub
    ''' <summary>
    ''' Returns the employee's standard bill rate for RateType BR, and the standard cost rate
    ''' without overhead for any other value. Values are turned into text and then converted to
    ''' Double. An unknown employee or a failed query is caught, and the function then returns the
    ''' Double default 0.
    ''' </summary>
    Private Function fp_GetRateforEmp(ByVal Emp As String, ByVal RateType As String) As Double
        Dim strEmpID As String
        Dim vBR As Double
        Dim vCR As Double

        strEmpID = Emp.Trim

        Dim strSQL As String = "Select EmpBillRate,EmpCostRate from Employee where EmployeeID='" & fp_SqlText(strEmpID) & "';"

        Try
            Dim dtEmp As DataTable = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            vBR = dtEmp.Rows(0).Item("EmpBillRate").ToString
            vCR = dtEmp.Rows(0).Item("EmpCostRate").ToString

            If RateType = "BR" Then
                Return vBR
            Else
                Return vCR
            End If

        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Compares the current name and status with the OrgDesc and OrgStatus baseline and writes only
    ''' the changed header fields, skipping the writes while SFSDeleted is True. Either way the
    ''' baseline moves to the current values.
    ''' </summary>
    Private Sub CheckNameStatusChange()
        Dim strOrgDesc As String
        Dim strOrgstatus As String
        Dim strNewDesc As String
        Dim strNewstatus As String

        strOrgDesc = Session("OrgDesc")
        strOrgstatus = Session("OrgStatus")
        strNewDesc = TxtSFSName.Text.Trim()
        strNewstatus = SFSStatus.SelectedItem.Text.Trim()

        If strNewDesc = strOrgDesc And strNewstatus = strOrgstatus Then
            'Do Nothing
        Else
            'There was a change in the Desc or Status field
            If Session("SFSDeleted") = False Then   'Session("SFSDeleted")Checking between Updating Name then Delete New Row/Record in Detail wUpdated for New Info at the time of Add New Schedule ID when TXT Box have some data to be entered.
                If strNewDesc <> strOrgDesc Or strNewstatus <> strOrgstatus Then
                    If strNewDesc <> strOrgDesc Then
                        UpdateSFSTable("Desc")
                        If strNewstatus <> strOrgstatus Then
                            UpdateSFSTable("Status")
                        End If
                    Else
                        UpdateSFSTable("Status")
                    End If
                End If
            End If
            ' SFSStatus.Text returns the selected value, so the new status baseline is the item's
            ' value rather than its display text.
            Session("OrgDesc") = TxtSFSName.Text
            Session("OrgStatus") = SFSStatus.Text
        End If

    End Sub
    ''' <summary>
    ''' This Fucntion will build the AJAX Data Table object in Session Variables which will be used ahead to act as the DropDown Combo box
    ''' hence relieving the burden of querying the database and filling the combos.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub fp_BuildAJAXDataTables()
        ' Builds the two lookup tables kept in Session for the type-ahead boxes. Each employee
        ' becomes one ID string such as E01 |. Ann |. Lee. The SQL provider joins with + and turns
        ' missing names into empty text through coalesce, while the other provider joins with &.
        ' Only Active employees are listed, narrowed to the user's EMP_FILTERS setting when
        ' chkFilters is checked and that setting is not empty.
        Dim strSQL As String = String.Empty
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            strSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpFName,'') + ' |. '  + coalesce(EmpLName,'') as ID"
        Else
            strSQL = "SELECT EmployeeID & "" |. "" & EmpFName & "" |. ""  & EmpLName as ID"
        End If

        strSQL = strSQL & " from Employee WHERE Status='Active'"

        If chkFilters.Checked = True Then
            Session("FeeSch_EmployeeFilterList") = gf_GetSettings(con, "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
            If Session("FeeSch_EmployeeFilterList") <> "" Then
                strSQL = strSQL + "AND (EmployeeID IN(" & Session("FeeSch_EmployeeFilterList") & ")) "
            End If
        End If

        Dim dtEmp As DataTable = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
        Session("FeeSchSEmpTable") = dtEmp
        dtEmp = Nothing

        ''Load the Template of ActivityID only if security value="0" or Global Security is off or user is Supervizor
        strSQL = "SELECT ActivityID + ' |. ' + ActivityDescription as ID FROM Activity "

        ' Activities are restricted to the user's EmployeeControl entries only when the skip flag
        ' is off, global security is on and the user is not SUPERVISOR; otherwise all active
        ' activities are listed.
        If Session("giSFS_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            strSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & fp_SqlText(Session("gs_UserID")) & "') EC "
            strSQL += " ON Activity.ActivityID = EC.ControlID "
        End If

        strSQL = strSQL & " WHERE IsInActive=0 "
        ' The activity filter setting is always read into Session, but it is applied only while
        ' chkFilters is checked.
        Session("FeeSch_ACTFilterList") = gf_GetSettings(con, "ACTIVITY_FILTERS", "", True, UCase(Session("gs_UserID")))
        If chkFilters.Checked = True Then
            If Session("FeeSch_ACTFilterList") <> "" Then
                strSQL = strSQL + "AND (ActivityID IN(" & Session("FeeSch_ACTFilterList") & ")) "
            End If
        End If
        dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
        Session("FeeSchActivityTable") = dtEmp
        dtEmp = Nothing

    End Sub
    ''' <summary>
    ''' Fills the rate boxes from the employee typed or picked in txtEmp. The button that does not
    ''' match the current mode is switched off: Update in add mode, Save in edit mode. An unknown
    ''' employee ID clears the box.
    ''' </summary>
    Protected Sub txtEmp_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEmp.TextChanged
        fp_Hide_UnHideCombos(True)
        lnkDelete.Enabled = False
        cmdDelete.Enabled = False

        If Session("UpdateSFSDetail") = False Then
            lnkUpdate.Enabled = False
            cmdUpdate.Enabled = False
        Else
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        ' Clearing the employee also clears the bill rate.
        If txtEmp.Text = "" Then
            txtNewBillRate.Text = ""
        Else
            Dim values(0) As Object
            Dim keys(1) As DataColumn


            Dim strSQL As String
            strSQL = "Select EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor as CostRatewithOHF from Employee ORDER By EmployeeID;"
            Dim dtEmp As DataTable
            If Not Session("FSEmp_Table") Is Nothing Then
                dtEmp = Session("FSEmp_Table")
            Else
                dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
                Session("FSEmp_Table") = dtEmp
            End If
            ' With EmployeeID as the primary key, Rows.Find matches the typed ID directly, which
            ' also accepts an ID pasted from elsewhere.
            keys(0) = dtEmp.Columns("EmployeeID")
            dtEmp.PrimaryKey = keys

            'this allow user to copy data directly from Cross tab.
            values(0) = txtEmp.Text
            Dim dr As DataRow = dtEmp.Rows.Find(values)
            If dr Is Nothing Then
                txtEmp.Text = ""
            Else
                txtNewBillRate.Text = dr("EmpBillRate").ToString
                ' The cost rate box gets the rate with overhead, while OrgCR keeps the raw cost
                ' rate as the base for cost multipliers. Example: EmpCostRate 40 and
                ' OverheadFactor 1.25 give 50 in the box and 40 in OrgCR. Both multipliers are
                ' blanked because they referred to the previous entry.
                txtNewCostRate.Text = dr("CostRatewithOHF").ToString
                Session("OrgBR") = txtNewBillRate.Text
                Session("OrgCR") = dr("EmpCostRate").ToString
                txtNewBRMult.Text = ""
                txtNewCostRateMult.Text = ""
                'Reset EmpGID
                If cboNewEmpGID.Items.Count > 0 Then
                    ' Resetting the group combo to its blank entry keeps employee and group
                    ' exclusive.
                    cboNewEmpGID.SelectedIndex = 0
                    If Session("NewRecord") = True Then
                        Session("RecallIndex") = txtEmp.Text
                        Session("BRvalue") = txtNewBillRate.Text
                        Session("CRvalue") = txtNewCostRate.Text
                    End If
                End If
                cboNewEmpGID.Focus()
            End If

        End If

    End Sub
    ''' <summary>
    ''' Adds a detail row to the schedule in Session CurrentFSID. Validation runs first, in this
    ''' order: non-numeric input, a missing employee-or-group, then a missing activity-or-group.
    ''' Each failure shows an alert and keeps the panel open with Update off. Only after validation
    ''' passes is the header written by UpdateSFSTable and the row inserted.
    ''' </summary>
    Private Sub fp_SaveRecord()
        Dim strCheckNumericvalues As String = fp_CheckNonNumericValues()
        '' Code added to check if Other than Numeric Values  are Entered
        If strCheckNumericvalues <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please enter a Numeric value for'+' " & strCheckNumericvalues & "')</script>")
            fp_Hide_UnHideCombos(True)
            lnkUpdate.Enabled = False
            cmdUpdate.Enabled = False
        ElseIf (txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0) Or (txtActivity.Text = "" And cboNewActivityGID.SelectedIndex = 0) Then
            ' The employee check comes first, so when both pairs are missing only the employee
            ' message appears; the messages use the custom employee and activity labels.
            If txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an " & Session("gs_Employee_CusLabels_0") & " or " & Session("gs_Employee_CusLabels_0") & " Group')</script>")
                fp_Hide_UnHideCombos(True)
                lnkUpdate.Enabled = False
                cmdUpdate.Enabled = False
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an  " & Session("Activity_CustomLabel") & " or " & Session("Activity_CustomLabel") & " Group')</script>")
                fp_Hide_UnHideCombos(True)
                lnkUpdate.Enabled = False
                cmdUpdate.Enabled = False
            End If
        Else
            UpdateSFSTable("", True)
            Try
                ' The 1=2 condition returns no rows but gives the adapter the table's columns, and
                ' OleDbCommandBuilder derives the INSERT that da.Update runs.
                Dim cmd As String = "Select * from FeeScheduledetail where 1=2 ;"
                Dim da As New OleDb.OleDbDataAdapter(cmd, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                Dim dt As New DataTable
                Dim cb As New OleDb.OleDbCommandBuilder(da)
                da.Fill(dt)
                Dim dr As DataRow = dt.NewRow()
                ' An employee ID wins over a group when both are given; otherwise the selected
                ' group is stored. Activity follows the same rule.
                If txtEmp.Text <> "" Then
                    dr("EmployeeId") = txtEmp.Text.Trim
                    dr("EGID") = DBNull.Value
                Else
                    dr("EGID") = cboNewEmpGID.SelectedValue.Trim
                    dr("EmployeeId") = DBNull.Value
                End If
                If txtActivity.Text <> "" Then
                    dr("ActivityId") = txtActivity.Text.Trim
                    dr("AGID") = DBNull.Value
                Else
                    dr("AGID") = cboNewActivityGID.SelectedValue.Trim
                    dr("ActivityId") = DBNull.Value
                End If
                ' Same precedence as UpdateSFSDetail, but here the bill multiplier applies to the
                ' typed bill rate: typed 100 with multiplier 1.1 stores 110. A cost multiplier
                ' wins and gives orgCR × multiplier, for example 40 × 2 = 80, with orgCR set by
                ' txtEmp_TextChanged.
                Dim iTmpVal As Double
                '+=================================================================
                ' ******************************************************************
                ' Bill Rate Calculations and Updates...
                ' Calculations based off of whether EmpBR or Direct Percent is updated
                ' then the other two are update based off of that value. Final value saved
                ' is BillRate.
                ' ******************************************************************
                '=================================================================
                If txtNewBillRate.Text.Trim <> "" Then
                    If txtEmp.Text <> "" Then
                        If txtNewCostRateMult.Text.Trim = "" Then
                            If txtNewBRMult.Text.Trim <> "" Then
                                ' Visual Basic converts both texts to Double before multiplying.
                                iTmpVal = txtNewBillRate.Text.Trim * txtNewBRMult.Text.Trim
                                dr("FSBillRate") = iTmpVal

                            Else
                                dr("FSBillRate") = CDbl(txtNewBillRate.Text.Trim)

                            End If
                        Else
                            iTmpVal = CDbl(Session("orgCR")) * CDbl(txtNewCostRateMult.Text.Trim)
                            dr("FSBillRate") = iTmpVal
                        End If
                    Else
                        dr("FSBillRate") = CDbl(txtNewBillRate.Text.Trim)
                    End If
                Else
                    dr("FSBillRate") = DBNull.Value
                End If

                '+=================================================================
                ' ******************************************************************
                'BR Markup Multiplier
                ' ******************************************************************
                '=================================================================
                If txtNewBRMult.Text.Trim <> "" And txtNewCostRateMult.Text.Trim = "" Then
                    dr("FSBRMarkup") = CDbl(txtNewBRMult.Text.Trim)
                Else
                    dr("FSBRMarkup") = DBNull.Value
                End If

                '+=================================================================
                ' ******************************************************************
                'Cost Rate
                ' ******************************************************************
                '=================================================================
                If txtNewCostRate.Text.Trim <> "" Then
                    dr("FSCostRate") = CDbl(txtNewCostRate.Text.Trim)
                Else
                    dr("FSCostRate") = DBNull.Value
                End If

                '+=================================================================
                ' ******************************************************************
                'OT Multiplier
                ' ******************************************************************
                '=================================================================
                If txtNewOTMul.Text.Trim <> "" Then
                    dr("FSOTMulti") = CDbl(txtNewOTMul.Text.Trim)
                Else
                    dr("FSOTMulti") = DBNull.Value
                End If

                '+=================================================================
                ' ******************************************************************
                'Min Hours
                ' ******************************************************************
                '=================================================================
                If txtNewMinHrs.Text.Trim <> "" Then
                    dr("FSMinHours") = CDbl(txtNewMinHrs.Text.Trim)
                Else
                    dr("FSMinHours") = DBNull.Value
                End If
                ' CurrentFSID was set by fp_NewRecord or fp_FillEmployeeActivityDropDDS from the
                ' schedule selected at that time.
                dr("FSID") = Session("CurrentFSID")


                ' Stored as UTC, like the LastUpdated written by UpdateSFSTable.
                dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                If txtNewMemo.Text.Trim <> "" Then
                    dr("FSMemo") = txtNewMemo.Text.Trim
                Else
                    dr("FSMemo") = DBNull.Value
                End If
                If txtNewCostRateMult.Text.Trim <> "" Then
                    dr("FSDirectMulti") = CDbl(txtNewCostRateMult.Text.Trim)
                Else
                    dr("FSDirectMulti") = DBNull.Value
                End If

                ' A fresh Guid becomes the row's FSCounter, the key later read from grid cell 12
                ' for updates and deletes.
                Dim newGUID As Guid = Guid.NewGuid()
                dr("FSCounter") = newGUID
                dt.Rows.Add(dr)


                da.Update(dt)

                fp_UpdateGrid()
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Service Fee Schedule", "New", FSID.SelectedItem.Text.Trim)
                'To take care of Add Details after Add New SFS Scenario
                fp_AddNewMode()
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
            End Try
            ' These run after fp_AddNewMode, so Save stays off after any save attempt until New,
            ' Cancel or another mode change enables it.
            cmdSave.Enabled = False
            lnkSave.Enabled = False

            lnkNew.Enabled = True
            cmdNew.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Same validation as fp_SaveRecord, with fixed wording. The header is written first, which
    ''' also builds strLastUpdated, and the detail row only when a grid row was selected for
    ''' editing.
    ''' </summary>
    Private Sub fp_UpdateRecord()
        Dim strSQL As String
        Dim strCheckNumericvalues As String = fp_CheckNonNumericValues()
        '' Code added to check if Other than Numeric Values  are Entered
        If strCheckNumericvalues <> "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please enter a Numeric value for'+' " & strCheckNumericvalues & "')</script>")
            fp_Hide_UnHideCombos(True)
            lnkSave.Enabled = False
            cmdSave.Enabled = False
        ElseIf (txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0) Or (txtActivity.Text = "" And cboNewActivityGID.SelectedIndex = 0) Then
            If txtEmp.Text = "" And cboNewEmpGID.SelectedIndex = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an Employee or Employee Group ' )</script>")
                fp_Hide_UnHideCombos(True)
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", "<script language=Javascript>alert ('Please choose an Activity or Activity Group  ')</script>")
                fp_Hide_UnHideCombos(True)
            End If
        Else
            UpdateSFSTable("", True)
            If Session("UpdateSFSDetail") = True Then
                UpdateSFSDetail()
            End If

            lnkNew.Enabled = True
            cmdNew.Enabled = True
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Service Fee Schedule", "Modify", FSID.SelectedItem.Text.Trim)
        End If
    End Sub


    ''' <summary>
    ''' Starts a new detail row for the selected schedule. UpdateSFSDetail False keeps
    ''' fp_UpdateRecord from writing a detail row, CurrentFSID fixes the target schedule, the
    ''' employee table is cached for txtEmp_TextChanged, and both group combos are rebound with a
    ''' blank first item. NewRecord = True lets txtEmp_TextChanged record RecallIndex, BRvalue and
    ''' CRvalue.
    ''' </summary>
    Private Sub fp_NewRecord()
        Session("UpdateSFSDetail") = False
        fp_Reset_Add_Edit_Record_Controls()
        fp_Hide_UnHideCombos(True)
        lnkDelete.Enabled = False
        cmdDelete.Enabled = False
        lnkUpdate.Enabled = False
        cmdUpdate.Enabled = False
        Session("CurrentFSID") = FSID.SelectedValue.Trim
        Dim strSQL As String


        strSQL = "Select EmployeeID,EmpBillRate,EmpCostRate,EmpCostRate*OverheadFactor as CostRatewithOHF from Employee  ORDER By EmployeeID;"

        Dim dtEmp As DataTable
        If Not Session("FSEmp_Table") Is Nothing Then
            dtEmp = Session("FSEmp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSEmp_Table") = dtEmp
        End If
        strSQL = "Select EGID from EmployeeGroup where IsInActive <> -1;"
        If Not Session("FSEmpGrp_Table") Is Nothing Then
            dtEmp = Session("FSEmpGrp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSEmpGrp_Table") = dtEmp
        End If

        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = dtEmp
        cboNewEmpGID.DataBind()
        cboNewEmpGID.Items.Insert(0, "")

        strSQL = "Select AGID from ActivityGroup where IsInActive <>-1;"

        If Not Session("FSActivityGrp_Table") Is Nothing Then
            dtEmp = Session("FSActivityGrp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSActivityGrp_Table") = dtEmp
        End If
        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = dtEmp
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")

        cmdSave.Enabled = True
        lnkSave.Enabled = True
        fp_Reset_Add_Edit_Record_Controls()
        Session("NewRecord") = True
    End Sub

    ''' <summary>
    ''' Deletes one detail row: the counter passed from the grid's delete command, or the FSCounter
    ''' of the last selected row when none is passed. It then reloads the grid, logs the delete and
    ''' returns the panel to add mode.
    ''' </summary>
    Private Sub fp_DeleteRecord(Optional ByVal pItemID As String = "")
        Dim strSQL As String
        Dim vstrSFSCounter As String = pItemID
        If vstrSFSCounter = "" Then vstrSFSCounter = Session("FSCounter")
        strSQL = "DELETE FROM FeeScheduleDetail WHERE FSCounter='" & fp_SqlText(vstrSFSCounter) & "';"
        con = Session("cnGlobal")
        Dim objCmd As New OleDb.OleDbCommand(strSQL, con)
        objCmd.ExecuteNonQuery()
        fp_UpdateGrid()
        lnkNew.Enabled = True
        cmdNew.Enabled = True
        WriteToEventLogFile(Session("gs_UserID").ToString(), "Service Fee Schedule", "Delete", FSID.SelectedItem.Text.Trim)
        fp_AddNewMode()
    End Sub

    ''' <summary>
    ''' Deletes the selected schedule in three statements run in order on the shared connection: the
    ''' header, then its detail rows, then clearing FSID on projects that used it. An exception
    ''' stops the remaining statements and shows the generic alert.
    ''' </summary>
    Private Sub fp_DeleteSFS()
        Dim strSQLSFS As String
        Dim strSQLSFSDetail As String
        Dim strSQLProject As String = String.Empty
        Dim objCmdSFS As OleDb.OleDbCommand
        Dim objCmdSFSDetail As OleDb.OleDbCommand
        Dim objCmdProject As OleDb.OleDbCommand
        strSQLSFS = "DELETE FROM FeeSchedule WHERE FSID=?;"

        strSQLSFSDetail = "DELETE FROM FeeScheduleDetail WHERE FSID=?;"
        strSQLProject = "UPDATE Project "
        strSQLProject = strSQLProject & "SET FSID = '' "
        strSQLProject = strSQLProject & "WHERE FSID = ?;"

        Try
            'Get connection from global var.
            con = Session("cnGlobal")
            objCmdSFS = New OleDb.OleDbCommand(strSQLSFS, con)
            objCmdSFSDetail = New OleDb.OleDbCommand(strSQLSFSDetail, con)
            objCmdProject = New OleDb.OleDbCommand(strSQLProject, con)
            objCmdSFS.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)
            objCmdSFSDetail.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)
            objCmdProject.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)

            objCmdSFS.ExecuteNonQuery()
            objCmdSFSDetail.ExecuteNonQuery()
            objCmdProject.ExecuteNonQuery()
            ' The ID is kept in ViewState for the attachment clean-up in Page_Load. When files are
            ' linked, the field name JSPromptReturnFlag_f is passed on, and Page_Load deletes the
            ' attachments when that field returns 1 on the next postback.
            ViewState("sfsid") = FSID.SelectedItem.Text.Trim
            Dim lnkFilesCount As Integer
            Call gf_GetLinkFilesCount(FileAttachmentEntryType.ServiceFeeSchedule, ViewState("sfsid"), lnkFilesCount)
            If lnkFilesCount > 0 Then
                JS.Confirm("There are one or more files linked.\nThe links to the file(s) will be removed. ", "JSPromptReturnFlag_f")
            End If
            ' UpdatePage selects a neighbouring schedule; SFSDeleted then stops
            ' CheckNameStatusChange from writing the header until FSID_SelectedIndexChanged clears
            ' it.
            UpdatePage()
            Session("SFSDeleted") = True 'Session("SFSDeleted")When new record Added in SFS Other than Detail Add 
            fp_AddNewMode()

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "Alert Message", "<script language=Javascript> alert('Data Save / Update Error' ); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' Drops the edit in progress: New is restored according to the update permission,
    ''' UpdateSFSDetail is cleared so no detail row is targeted, and the panel is reset to add mode.
    ''' </summary>
    Private Sub fp_Cancel()
        If Session("SFS_AllowUpdate") = True Then
            lnkNew.Enabled = True
        Else
            lnkNew.Enabled = False
        End If

        If Session("SFS_AllowUpdate") = True Then
            cmdNew.Enabled = True
        Else
            cmdNew.Enabled = False
        End If
        Session("UpdateSFSDetail") = False
        fp_AddNewMode()
    End Sub

    ''' <summary>
    ''' Counts projects that use the selected schedule; TxtFSAssigned receives the Boolean as the
    ''' text True or False. On a query error the previous text stays.
    ''' </summary>
    Private Sub fp_CheckifSFSAssigned()
        Dim strSQL As String
        strSQL = "select count(*) from Project where FSID=?;"
        Try
            con = Session("cnGlobal")
            Dim objCmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, con)
            objCmd.Parameters.AddWithValue("?", FSID.SelectedItem.Text.Trim)

            If objCmd.ExecuteScalar > 0 Then
                TxtFSAssigned.Text = True

            Else
                TxtFSAssigned.Text = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the lookup tables so the filter checkbox takes effect at once.
    ''' </summary>
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_BuildAJAXDataTables()
        fp_Hide_UnHideCombos(True)
        fp_AddNewMode()
    End Sub

    ''' <summary>
    ''' Blank add mode for the edit panel: inputs shown and cleared, Save enabled per the update
    ''' permission, Delete and Update off, group combos rebound, and CurrentFSID set to the selected
    ''' schedule by fp_FillEmployeeActivityDropDDS.
    ''' </summary>
    Private Sub fp_AddNewMode()
        txtEmp.Visible = True
        txtActivity.Visible = True
        cboNewEmpGID.Visible = True
        cboNewActivityGID.Visible = True

        txtEmp.Text = ""
        txtActivity.Text = ""
        cboNewEmpGID.SelectedIndex = -1
        cboNewActivityGID.SelectedIndex = -1
        txtNewBillRate.Text = ""
        txtNewBRMult.Text = ""
        txtNewCostRate.Text = ""
        txtNewCostRateMult.Text = ""
        txtNewOTMul.Text = ""
        txtNewMinHrs.Text = ""
        txtNewMemo.Text = ""

        If Session("SFS_AllowUpdate") = True Then
            lnkSave.Enabled = True
        Else
            lnkSave.Enabled = False
        End If
        If Session("SFS_AllowUpdate") = True Then
            cmdSave.Enabled = True
        Else
            cmdSave.Enabled = False
        End If

        cmdDelete.Enabled = False
        lnkDelete.Enabled = False

        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False

        fp_FillEmployeeActivityDropDDS()
    End Sub
    ''' <summary>
    ''' Binds both group combos from the cached tables, loading them on first use, with the blank
    ''' item at index 0 selected.
    ''' </summary>
    Private Sub fp_FillEmployeeActivityDropDDS()
        Dim strSQL As String = String.Empty
        strSQL = "Select EGID from EmployeeGroup where IsInActive <> -1;"
        Dim dtEmp As DataTable
        If Not Session("FSEmpGrp_Table") Is Nothing Then
            dtEmp = Session("FSEmpGrp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSEmpGrp_Table") = dtEmp
        End If
        cboNewEmpGID.DataValueField = "EGID"
        cboNewEmpGID.DataSource = dtEmp
        cboNewEmpGID.DataBind()
        cboNewEmpGID.Items.Insert(0, "")
        cboNewEmpGID.SelectedIndex = 0
        strSQL = "Select AGID from ActivityGroup where IsInActive <> -1;"
        If Not Session("FSActivityGrp_Table") Is Nothing Then
            dtEmp = Session("FSActivityGrp_Table")
        Else
            dtEmp = gf_GetDataTable(con, strSQL, 0, 10, 0, True)
            Session("FSActivityGrp_Table") = dtEmp
        End If

        cboNewActivityGID.DataValueField = "AGID"
        cboNewActivityGID.DataSource = dtEmp
        cboNewActivityGID.DataBind()
        cboNewActivityGID.Items.Insert(0, "")
        cboNewActivityGID.SelectedIndex = 0
        ' New rows are aimed at the schedule selected now.
        Session("CurrentFSID") = FSID.SelectedValue
    End Sub

    ''' <summary>
    ''' Runs after every event handler, so the final state of Assign, schedule delete, Save and
    ''' Update is settled here.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Try
            If FSID.SelectedIndex <> -1 Then
                'check FSID is in active  
                If ff_CheckInActiveScheduleID() = False Then
                    ' Assign is available only for active schedules, and only with the assign
                    ' permission stored in ViewState on first load.
                    cmdAssign.Enabled = CBool(ViewState("SFS_Assign"))
                    LnkAssign.Enabled = CBool(ViewState("SFS_Assign"))
                    ' The ID is URL-encoded for the query string and then JavaScript-encoded,
                    ' because it sits inside a single-quoted script string.
                    cmdAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=SFS&SchdlID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(FSID.SelectedItem.Text)) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    If cmdAssign.Enabled = True Then
                        LnkAssign.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Project/Assign.aspx?VWBY=SFS&SchdlID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(FSID.SelectedItem.Text)) & "','Assign','status=0,top=70,left=70,toolbar=0,height=410,scrollbars=1,resizable=1,width=840');Nwnd.focus();return false;")
                    End If

                    cmdAssign.ToolTip = "Assign Service Fee Schedule"

                Else
                    cmdAssign.Attributes.Remove("onclick")
                    LnkAssign.Attributes.Remove("onclick")
                    cmdAssign.ToolTip = "Cannot Assign InActive Service Fee Schedule"
                    cmdAssign.Enabled = False
                    LnkAssign.Enabled = False
                End If
            End If

            ' The schedule delete confirmation is attached only when ViewState LnkFileCount equals
            ' 0, and it is removed when the list is empty.
            If FSID.Items.Count > 0 Then
                If ViewState("LnkFileCount") = 0 Then
                    cmdDeleteSFS.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Service Fee Schedule?');return false;")
                    lnkDeleteSFS.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to delete the selected Service Fee Schedule?');return false;")
                End If
            Else
                cmdDeleteSFS.Attributes.Remove("onclick")
                lnkDeleteSFS.Attributes.Remove("onclick")
            End If

            ' Both buttons are forced off while the grid is invisible, and Save and Update are
            ' hidden whenever they are disabled.
            If SFSGrid.Visible = False Then
                cmdSave.Enabled = False
                cmdUpdate.Enabled = False
            End If
            cmdSave.Visible = cmdSave.Enabled
            lnkSave.Visible = cmdSave.Enabled
            cmdUpdate.Visible = cmdUpdate.Enabled
            lnkUpdate.Visible = cmdUpdate.Enabled
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' True when the selected schedule exists with a status other than Active. A query error is
    ''' caught, and the function then returns False.
    ''' </summary>
    Private Function ff_CheckInActiveScheduleID() As Boolean
        'Will search against the InActive Template 
        Dim objCmd As OleDb.OleDbCommand = Nothing
        Try
            objCmd = New OleDb.OleDbCommand("SELECT Count(*) FROM FeeSchedule WHERE FSID=? AND status<>'Active'", Session("cnGlobal"))
            objCmd.Parameters.AddWithValue("?", FSID.SelectedItem.Text)
            If objCmd.ExecuteScalar > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            objCmd.Dispose()
            objCmd = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Opens the attachment window for the selected schedule, passing its ID and the
    ''' ServiceFeeSchedule entry type in the query string; nothing happens without a selection or
    ''' with an empty ID.
    ''' </summary>
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        If FSID.SelectedIndex = -1 Then Exit Sub
        Dim strID As String = FSID.SelectedItem.Text
        Dim Str As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & strID
        Str += "&Type=" & FileAttachmentEntryType.ServiceFeeSchedule & "'"
        If Not strID = "" Then
            ClientScript.RegisterClientScriptBlock(GetType(ServiceFeeSchedule), "MyWin", Str & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    ''' <summary>
    ''' Switches between the two views. Both the mode and the case labels are trimmed and
    ''' upper-cased, so matching ignores case and outer spaces, and any other mode does nothing.
    ''' Hide Edit Panel shows the header panel, grid and find box, points help at the schedule page,
    ''' labels the close button Close and hides Next and Previous. Hide Grid shows the edit panel,
    ''' disables FSID so the schedule cannot change mid-edit, points help at the add-item page and
    ''' labels the button Return.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                pnlSchedule.Style.Add("display", "block")
                FSID.Enabled = True
                SFSGrid.Style.Add("display", "block")
                SFSGrid.Style.Add("top", "100px")
                PanelAdEditSFSdetail.Style.Add("display", "none")
                txtFind.Style.Add("display", "block")
                cmdFind.Style.Add("display", "block")
                cmdSave.Enabled = False
                lnkSave.Enabled = False
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/service_fee_schedule/service_fee_schedule.htm','false')")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/service_fee_schedule/service_fee_schedule.htm','false');return false;")
                'Added this for Infragistics 2012 Release
                lnkClose.Text = "Close"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/cancel.png"
                cmdNext.Visible = False
                cmdPrevious.Visible = False
                lnkNext.Visible = False
                lnkPrevious.Visible = False
            Case "Hide Grid".Trim.ToUpper
                FSID.Enabled = False
                pnlSchedule.Style.Add("display", "none")
                SFSGrid.Style.Add("display", "none")
                PanelAdEditSFSdetail.Style.Add("display", "block")
                PanelAdEditSFSdetail.Style.Add("top", "50px")
                txtFind.Style.Add("display", "none")
                cmdFind.Style.Add("display", "none")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/service_fee_schedule/add_sfs_item.htm','false')")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/service_fee_schedule/add_sfs_item.htm','false');return false;")
                'Added this for Infragistics 2012 Release
                lnkClose.Text = "Return"
                cmdClose.ImageUrl = "~/imagescss/icons_Small/arrow_undo.png"

        End Select

    End Sub

    ''' <summary>
    ''' Added to follow the recent change with all the pages which will redirect user to Filters.asp page to select employees if they want.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub lnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEmpProjFilters.Click
        ' ReturnURL is cleared before the filter window opens; the activity filter link below does
        ' the same.
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Page, "txtEmp")
    End Sub
    ''' <summary>
    ''' Added to follow the recent change with all the pages which will redirect user to Filters.asp page to select employees if they want.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Sub lnkActivityFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkActivityFilters.Click
        Session("ReturnURL") = ""
        gp_OpenFilterWindow("ACTIVITY", Page, "txtActivity")
    End Sub

    ''' <summary>
    ''' Image and link buttons share one handler each for moving through grid rows.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNext.Click, lnkNext.Click
        fp_MoveNext()
    End Sub
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdPrevious.Click, lnkPrevious.Click
        fp_MovePrevious()
    End Sub
    ''' <summary>
    ''' Moves the selection one row up and reloads the panel through SFSGrid_SelectedIndexChanged.
    ''' Nothing happens at the first row or without a selection: with three rows, index 2 moves to 1
    ''' and index 0 stays.
    ''' </summary>
    Private Sub fp_MovePrevious()
        Dim lvGridRows As Integer
        lvGridRows = SFSGrid.Items.Count
        If lvGridRows > 0 And SFSGrid.SelectedIndex > 0 Then
            SFSGrid.SelectedIndex = SFSGrid.SelectedIndex - 1
            SFSGrid_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub
    Private Sub fp_MoveNext()
        Dim lvGridRows As Integer
        lvGridRows = SFSGrid.Items.Count
        ' Moves one row down while not on the last row. With no selection, index -1, the first row
        ' is selected; with three rows, index 2 stays.
        If lvGridRows > 0 And SFSGrid.SelectedIndex < lvGridRows - 1 Then
            SFSGrid.SelectedIndex = SFSGrid.SelectedIndex + 1
            SFSGrid_SelectedIndexChanged(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Keeps focus in the activity box after its postback.
    ''' </summary>
    Protected Sub txtActivity_TextChanged(sender As Object, e As EventArgs) Handles txtActivity.TextChanged
        txtActivity.Focus()
    End Sub

    ''' <summary>
    ''' Turns Nothing into an empty string and doubles single quotes for use inside a single-quoted
    ''' SQL literal: O'Brien becomes O''Brien.
    ''' </summary>
    Private Shared Function fp_SqlText(ByVal value As String) As String
        Return If(value, "").Replace("'", "''")
    End Function

    ''' <summary>
    ''' Accepts EmployeeID and any non-empty SortExpression of the grid's columns, ignoring case;
    ''' cmdFind uses it to decide which column name goes into its LIKE clause.
    ''' </summary>
    Private Function fp_IsGridSortField(ByVal fieldName As String) As Boolean
        If String.Equals(fieldName, "EmployeeID", StringComparison.OrdinalIgnoreCase) Then Return True
        For Each col As DataGridColumn In SFSGrid.Columns
            If col.SortExpression <> "" AndAlso String.Equals(col.SortExpression, fieldName, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
End Namespace
