Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing.Color
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Namespace RenneLin
Partial Class ActivityGroup
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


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
        ' Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The title and ID captions are rebuilt from the session's custom label on every request,
        ' postbacks included, so they follow any change to that label.
        lblTitle.Text = Session("Activity_CustomLabel") & " Groups"
        Label1.Text = Session("Activity_CustomLabel") & " ID:"

        ' First-load setup only. The grid is bound by fp_FloodGrid before
        ' fp_DisplaySelectedGroupValues runs, because that method walks gridActGrp.Items to find
        ' and set the checkboxes.
        If Not Page.IsPostBack Then

            txtcActivityIDGr.Focus()

            fp_ImplementSecurities()

            fp_setBrowserCompSettings()
            fp_FloodGrid()
            Try
                ' When the session already holds an ActivityID, it is copied into the textbox and
                ' its details and linked groups are shown. Any exception here, such as a failed
                ' query, is shown in lblNoGroup instead of failing the page.
                If Session("ActivityID") <> "" Then
                    txtcActivityIDGr.Text = Session("ActivityID")
                    fp_DisplaySelectedGroupValues()
                End If
            Catch ex As Exception
                lblNoGroup.Visible = True
                lblNoGroup.Text = ex.Message
            End Try
        End If

        ' When the session flag is "yes", the grid is rebound and the flag is cleared, so the
        ' extra rebind happens once per setting of the flag.
        If Session("FrmGroups") = "yes" Then
            fp_FloodGrid()
            Session("FrmGroups") = ""
        End If
        ' The autocomplete lookup table is rebuilt on every request from fp_FillActivityID. It
        ' therefore reflects the current state of chkShowActiveOnly, and it is Nothing if that
        ' query failed.
        Session("cActivityIDGroupTableAjax") = fp_FillActivityID()
        fp_ControlAttributes()
    End Sub
    ''' <summary>
    ''' Gives the activity code, sub and description controls fixed widths through inline styles. It
    ''' is called once, on first load.
    ''' </summary>
    Private Sub fp_setBrowserCompSettings()


        lblActCode.Style.Add("width", "100")
        lblActSub.Style.Add("width", "100")
        txtActivityDesc.Style.Add("width", "246")


    End Sub
    ''' <summary>
    ''' Wires the client-side script for every request. The return buttons close the popup window,
    ''' and the ID textbox gets autocomplete, list-hiding and help behaviour.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdReturn.Attributes.Add("onclick", "javascript:window.close();")
        LnkReturn.Attributes.Add("href", "javascript:window.close();")
        ' Typing any text that contains '[' empties the box before the autocomplete lookup runs.
        txtcActivityIDGr.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsAC(this,event)")
        txtcActivityIDGr.Attributes.Add("autocomplete", "off")
        txtcActivityIDGr.Attributes.Add("onblur", "javascript:hideListboxAC('lstMatch','txtcActivityIDGr')")
        ' Hidden1 is set to 1 by the list-picker button below. When focus comes back to the
        ' textbox after a pick, this forces a postback, so the server reloads the chosen ID
        ' through the TextChanged handler.
        txtcActivityIDGr.Attributes.Add("onfocus", "if( document.getElementById('Hidden1').value==1) __doPostBack('txtcActivityIDGr','');")
        lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/activity_codes/activity_group.htm',false)")
        cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/activity_codes/activity_group.htm',false)")
        ' Opens the list picker aimed at txtcActivityIDGr. The VB False values become the text
        ' "False" in the query string, and the final step sets Hidden1 to 1 to arm the postback on
        ' refocus.
        imgListActID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=3&ReqObj=""&CRul=" & False & "&reqtextbxName=txtcActivityIDGr&flts=" & False & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
        imgListActID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListActID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        ' Opens the group editor in a separate window. Returning false keeps the button and link
        ' from also posting this page back.
        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Activity','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")
        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups.aspx?VWBY=Activity','Groups','status=0,top=230,left=250,toolbar=0,,scrollbars=1,resizable=0,width=470, Height=580'); Nwnd.focus();return false;")

    End Sub
    ''' <summary>
    ''' Disables the save, clear and new controls according to the session permission flags. The
    ''' delete and print flags are read, but they have no effect.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giAC_ActivityGroupUpdate") = False Then
            cmdClearAll.Enabled = False
            lnkClearAll.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        If Session("giAC_AllowGroupDelete") = False Then
            'Not check at this time
        End If
        If Session("giAC_ActivityGroupAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
        End If
        If Session("giAC_AllowGroupPrint") = False Then
            'Not Used form
        End If
    End Sub
    ''' <summary>
    ''' Returns the ActivityID list that feeds the autocomplete session table, limited to rows with
    ''' IsInActive = 0 when chkShowActiveOnly is ticked. Exceptions are swallowed, and then the
    ''' function returns Nothing.
    ''' </summary>
    Private Function fp_FillActivityID() As DataTable
        Dim dt As DataTable = Nothing
        Dim lstrSQL As String
        Dim cnT As OleDb.OleDbConnection

        Try
            lstrSQL = "SELECT ActivityID  AS ID "
            If Me.chkShowActiveOnly.Checked = True Then
                lstrSQL &= " FROM Activity  WHERE IsInActive = 0 ORDER BY ActivityID;"
            Else
                lstrSQL &= " FROM Activity  ORDER BY ActivityID;"
            End If

            ' Every query on this page shares the single connection held in Session("cnGlobal").
            cnT = Session("cnGlobal")
            dt = gf_GetDataTable(cnT, lstrSQL, 1, 10, Session("MaximumRecords"), True)

            fp_FillActivityID = dt
        Catch ex As Exception

        Finally

        End Try
    End Function
    ''' <summary>
    ''' Binds all groups whose IsInactive is not -1, ordered by AGID. If no rows come back, it shows
    ''' a prompt to create groups and disables save and clear, because there would be no checkboxes
    ''' to act on.
    ''' </summary>
    Private Sub fp_FloodGrid()
        Dim lstrSQL As String
        Dim dt As DataTable

        lstrSQL = "SELECT AGID,AGDesc FROM ActivityGroup where IsInactive<>-1 ORDER BY AGID;"

        Dim cnT As OleDbConnection = Session("cnGlobal")
        dt = gf_GetDataTable(cnT, lstrSQL, 0, 100, Session("MaximumRecords"), False)
        If dt.Rows.Count > 0 Then
            gridActGrp.DataSource = dt
            gridActGrp.DataBind()


        Else
            lblNoGroup.Visible = True
            lblNoGroup.Text = "No Group Exists., Please create " & Session("Activity_CustomLabel") & " Group(s)."
            cmdReturn.Enabled = True
            LnkReturn.Enabled = True
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdClearAll.Enabled = False
            lnkClearAll.Enabled = False

        End If
    End Sub
    ''' <summary>
    ''' Loads the code, sub and description for the ID in the textbox, clears every group checkbox,
    ''' then calls fp_RefreshGrid to tick the groups linked to that ID.
    ''' </summary>
    Private Sub fp_DisplaySelectedGroupValues()

        Dim MaxRowIndex As Int16
        ' Int16 limits the loop index, so a grid with more than 32767 rows would overflow.
        MaxRowIndex = gridActGrp.Items.Count - 1

        Dim cnLocal As OleDbConnection
        cnLocal = Session("cnGlobal")
        Dim Name As String = String.Empty
        Dim pID As String

        pID = txtcActivityIDGr.Text
        Dim sSql As String = "SELECT ActivityID, ActivityCode, ActivitySub, ActivityDescription FROM Activity WHERE ActivityID = ?;"
        Dim cmd As New OleDbCommand(sSql, cnLocal)
        cmd.Parameters.AddWithValue("@ActivityID", pID)
        ' The fields are blanked before the query runs, so an unknown ID leaves them empty instead
        ' of showing the previous activity.
        lblActCode.Text = String.Empty
        lblActSub.Text = String.Empty
        txtActivityDesc.Text = String.Empty
        Dim dtrName As OleDbDataReader = cmd.ExecuteReader
        Try
        While dtrName.Read

            If Not IsDBNull(dtrName.Item("ActivityCode")) AndAlso dtrName.Item("ActivityCode") <> "" Then
                lblActCode.Text = dtrName.Item("ActivityCode")
            End If
            If Not IsDBNull(dtrName.Item("ActivitySub")) Then
                lblActSub.Text = dtrName.Item("ActivitySub")
            End If
            If Not IsDBNull(dtrName.Item("ActivityDescription")) AndAlso dtrName.Item("ActivityDescription") <> "" Then
                txtActivityDesc.Text = dtrName.Item("ActivityDescription")
            End If
            ' Row r's checkbox is found by the DataGrid's generated client ID, which the code
            ' takes to be ctl(r+2), zero-padded below 10. For example, r = 0 gives
            ' "gridActGrp$ctl02$chkSel" and r = 8 gives "gridActGrp$ctl10$chkSel". This clearing
            ' runs once for each matching Activity row.
            For r As Int16 = 0 To MaxRowIndex
                Dim sRowNum As String
                Dim ch As CheckBox
                If r < 8 Then
                    sRowNum = CType(0, String) & CType(r + 2, String)
                    ch = CType(FindControl("gridActGrp$ctl" & sRowNum & "$chkSel"), CheckBox)
                Else
                    ch = CType(FindControl("gridActGrp$ctl" & CType(r + 2, String) & "$chkSel"), CheckBox)
                End If
                If Not ch Is Nothing Then
                    If ch.Checked = True Then
                        ch.Checked = False
                    End If
                End If

            Next
        End While
        Finally
            ' The reader is closed before fp_RefreshGrid opens another reader on the same shared
            ' connection.
            dtrName.Close()
        End Try
        fp_RefreshGrid(pID)
    End Sub


    ''' <summary>
    ''' Ticks the checkbox of every grid row whose AGID appears in ActivityGroupDetail for pID. It
    ''' never unticks a row when links exist; it relies on the caller having cleared them. When
    ''' there are no links at all, it clears every checkbox itself.
    ''' </summary>
    Private Sub fp_RefreshGrid(ByVal pID As String)
        Dim MaxRowIndex As Int16
        MaxRowIndex = gridActGrp.Items.Count - 1
        Dim Name As String = String.Empty
        'Diplay checked item
        Dim sSql As String = "Select AGID FROM ActivityGroupDetail WHERE ActivityID = ?;"
        Dim cmd As New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
        cmd.Parameters.AddWithValue("@ActivityID", If(pID, String.Empty))
        Dim dtr As OleDbDataReader = cmd.ExecuteReader

        If dtr.HasRows Then

            While dtr.Read
                For r As Int16 = 0 To MaxRowIndex

                    Dim sRowNum As String
                    Dim ch As CheckBox

                    If r < 8 Then
                        sRowNum = CType(0, String) & CType(r + 2, String)
                        ch = CType(FindControl("gridActGrp$ctl" & sRowNum & "$chkSel"), CheckBox)
                    Else
                        ch = CType(FindControl("gridActGrp$ctl" & CType(r + 2, String) & "$chkSel"), CheckBox)
                    End If
                    If Not ch Is Nothing Then
                        ' Cell 1 of each grid row holds the AGID text, which is compared with each
                        ' linked AGID. This is a nested scan over links times rows.
                        If dtr.Item("AGID") = gridActGrp.Items(r).Cells(1).Text Then
                            ch.Checked = True
                        End If
                    End If
                Next
            End While
        Else
            'clear check box
            For r As Int16 = 0 To MaxRowIndex

                Dim sRowNum As String
                Dim ch As CheckBox

                If r < 8 Then
                    sRowNum = CType(0, String) & CType(r + 2, String)
                    ch = CType(FindControl("gridActGrp$ctl" & sRowNum & "$chkSel"), CheckBox)
                Else
                    ch = CType(FindControl("gridActGrp$ctl" & CType(r + 2, String) & "$chkSel"), CheckBox)
                End If
                If Not ch Is Nothing Then
                    ch.Checked = False
                End If
            Next
        End If
        dtr.Close()
    End Sub


    Private Sub cmdReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdReturn.Click
        ' Scroll restoration is switched off and the autocomplete table is dropped from the
        ' session before redirecting back to ActivityCodes.aspx. LnkReturn_Click repeats the same
        ' steps.
        MaintainScrollPositionOnPostBack = False
        Session.Remove("cActivityIDGroupTableAjax")
        Response.Redirect("ActivityCodes.aspx")

    End Sub

    Private Sub LnkReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LnkReturn.Click
        MaintainScrollPositionOnPostBack = False
        Session.Remove("cActivityIDGroupTableAjax")
        Response.Redirect("ActivityCodes.aspx")

    End Sub
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveGroup()

    End Sub
    ''' <summary>
    ''' Syncs ActivityGroupDetail with the checkbox states for the posted ActivityID. Each unticked
    ''' group gets a DELETE, and each ticked group that is not yet linked gets an INSERT.
    ''' </summary>
    Private Sub fp_SaveGroup()
        Dim strChkGorup As String = String.Empty
        Dim UchkGorup As String = String.Empty
        Dim sSql As String = String.Empty
        Dim strActivityID As String = String.Empty
        Dim sRowNum As String = String.Empty
        Try


            Dim RCount As Integer = gridActGrp.Items.Count
            ' The ID is read from the raw form post, not from the textbox control's Text.
            strActivityID = Request.Form("txtcActivityIDGr")
            For R As Integer = 0 To RCount - 1
                Dim ch As CheckBox
                If R < 8 Then
                    sRowNum = CType(0, String) & CType(R + 2, String)
                    ch = CType(FindControl("gridActGrp$ctl" & sRowNum & "$chkSel"), CheckBox)
                Else
                    ch = CType(FindControl("gridActGrp$ctl" & CType(R + 2, String) & "$chkSel"), CheckBox)

                End If

                If Not ch Is Nothing Then
                    If ch.Checked = True Then
                        ' Each AGID is followed by a comma, so the lists always end in a comma.
                        ' For example, ticking A and B gives "A,B,".
                        strChkGorup = strChkGorup & gridActGrp.Items(R).Cells(1).Text & ","

                    ElseIf ch.Checked = False Then
                        UchkGorup = UchkGorup & gridActGrp.Items(R).Cells(1).Text & ","

                    End If
                End If
            Next
            ' Because of the trailing comma, Split yields one empty last element. "A,B," becomes
            ' ["A","B",""], so Length = 2 and the loop covers indexes 0 to 1. An empty list gives
            ' a single empty element, so Length = 0 and the loop is skipped.
            Dim ChkArray() As String = Split(strChkGorup, ",")
            Dim UChkArray() As String = Split(UchkGorup, ",")
            Dim Length As Integer


            Length = UChkArray.Length - 1
            If Length >= 1 Then

                ' A DELETE is issued for every unticked row, even when no link exists, in which
                ' case it simply affects no rows.
                For R As Integer = 0 To Length - 1
                    sSql = "DELETE FROM ActivityGroupDetail WHERE (ActivityID = ? AND AGID = ?);"
                    Dim cmd As New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                    cmd.Parameters.AddWithValue("@ActivityID", If(strActivityID, String.Empty))
                    cmd.Parameters.AddWithValue("@AGID", UChkArray(R))
                    cmd.ExecuteNonQuery()
                    cmd.Dispose()
                Next
            End If

            Dim rDate As String
            ' The date literal's delimiters depend on the provider: single quotes when
            ' gs_DataProvider is "SQL", and #...# otherwise. LastUpdated is stamped in UTC.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                rDate = "'" & MakeUSDATE(Date.UtcNow, True) & "'"
            Else
                rDate = " #" & MakeUSDATE(Date.UtcNow, True) & "# "
            End If

            Length = ChkArray.Length - 1
            If Length >= 1 Then
                For R As Integer = 0 To Length - 1
                    ' The duplicate check stops an already-linked pair from being inserted again.
                    ' The new row's key is a GUID generated here and embedded in the SQL text.
                    If ff_ChechDupe(strActivityID, ChkArray(R)) = False Then
                        Dim gid As Guid = System.Guid.NewGuid
                        sSql = "INSERT INTO ActivityGroupDetail(AGDetailID, ActivityID, AGID, LastUpdated) VALUES('" & gid.ToString & "' , ?, ?," & rDate & ");"
                        Dim cmd2 As New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
                        cmd2.Parameters.AddWithValue("@ActivityID", If(strActivityID, String.Empty))
                        cmd2.Parameters.AddWithValue("@AGID", ChkArray(R))
                        cmd2.ExecuteNonQuery()
                        cmd2.Dispose()

                    End If
                Next
            End If
        Catch ex As Exception
            ' No transaction is used, so statements that ran before an exception stay applied. The
            ' error is shown in lblNoGroup.
            lblNoGroup.Visible = True
            lblNoGroup.Text = "Unable to save " & Session("Activity_CustomLabel") & " Group(s): " & ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when at least one ActivityGroupDetail row already links val1 (ActivityID) to
    ''' val2 (AGID). A Nothing argument is sent as an empty string.
    ''' </summary>
    Private Function ff_ChechDupe(ByVal val1 As String, ByVal val2 As String) As Boolean
        Dim CmdOledbCmd As New OleDbCommand("Select Count(*) from ActivityGroupDetail where ActivityID=? and AGID=?", CType(Session("cnGlobal"), OleDbConnection))
        CmdOledbCmd.Parameters.AddWithValue("@ActivityID", If(val1, String.Empty))
        CmdOledbCmd.Parameters.AddWithValue("@AGID", If(val2, String.Empty))

        If CmdOledbCmd.ExecuteScalar > 0 Then
            Return True

        Else
            Return False

        End If
    End Function

    Private Sub cmdClearAll_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClearAll.Click
        fp_clearAll()
    End Sub

    ''' <summary>
    ''' Rebinds the grid from the same query as fp_FloodGrid. This recreates the checkboxes
    ''' unticked, apart from the row that ItemDataBound forces, and discards unsaved ticks. It does
    ''' not change the database. The empty-grid handling of fp_FloodGrid is not repeated here.
    ''' </summary>
    Private Sub fp_clearAll()
        Dim dt As DataTable
        dt = New DataTable
        Dim lstrSQL As String

        lstrSQL = "SELECT AGID,AGDesc FROM ActivityGroup where IsInactive<>-1 ORDER BY AGID;"
        Dim cnT As OleDbConnection = Session("cnGlobal")
        dt = gf_GetDataTable(cnT, lstrSQL, 0, 100, Session("MaximumRecords"), False)

        gridActGrp.DataSource = dt
        gridActGrp.DataBind()
    End Sub

    Private Sub lnkClearAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClearAll.Click
        fp_clearAll()

    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveGroup()
    End Sub

    ''' <summary>
    ''' The handler is empty because Page_Load already rebuilds the autocomplete table on each
    ''' request, using the checkbox's current state.
    ''' </summary>
    Protected Sub chkShowActiveOnly_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActiveOnly.CheckedChanged


    End Sub

    ''' <summary>
    ''' Runs after Page_Load. It reloads the details and group ticks whenever the posted ID text
    ''' changes, including the forced postback after a list-picker selection.
    ''' </summary>
    Protected Sub txtcActivityIDGr_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtcActivityIDGr.TextChanged
        fp_DisplaySelectedGroupValues()
    End Sub

    ''' <summary>
    ''' The row whose AGID cell is "ALL" gets a checkbox that is forced on and disabled, and its
    ''' description is replaced with "ALL &lt;label&gt; Codes". Because that box is always ticked,
    ''' fp_SaveGroup always puts that row in the ticked list.
    ''' </summary>
    Protected Sub gridActGrp_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridActGrp.ItemDataBound

        If e.Item.Cells(1).Text.Trim = "ALL" Then
            Dim sRowNum As String = String.Empty
            Dim ch As CheckBox
            ' The ItemIndex is mapped to the control ID with the same ctl(r+2) scheme used
            ' elsewhere. For example, ItemIndex 3 gives "gridActGrp$ctl05$chkSel".
            Dim r As Int16 = e.Item.ItemIndex
            If r < 8 Then
                sRowNum = CType(0, String) & CType(r + 2, String)
                ch = CType(FindControl("gridActGrp$ctl" & sRowNum & "$chkSel"), CheckBox)
            Else
                ch = CType(FindControl("gridActGrp$ctl" & CType(r + 2, String) & "$chkSel"), CheckBox)
            End If
            If Not ch Is Nothing Then

                ch.Checked = True
                ch.Enabled = False
            End If

            e.Item.Cells(2).Text = "ALL&nbsp;" & Session("Activity_CustomLabel") & "&nbsp;Codes"
        End If

    End Sub
End Class
End Namespace
