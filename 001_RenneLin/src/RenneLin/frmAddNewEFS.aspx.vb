' Runs a popup page that creates a new fee schedule row in FeeScheduleExp and can copy the detail
' rows of an existing schedule into it. On the first request, the page fills the dropdown from
' FeeScheduleExp and keeps the filled DataTable and its adapter in session. Saving adds a row to
' that session table and writes it through the same adapter, so a save depends on that first fill
' having run in the current session. Both save controls call one method, which validates, checks
' for duplicates, inserts and optionally copies details. It then sets session flags and emits
' script that closes the window and refreshes the opener.
Imports System.Data.OleDb
Imports System.Web.UI
Namespace RenneLin
Public Class AddNewEFS
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents img_NHelp As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnk_NHelp As System.Web.UI.WebControls.LinkButton
    Protected WithEvents img_Nsave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnk_Nsave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents img_NCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnk_NCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel2 As System.Web.UI.WebControls.Panel
    Protected WithEvents lblSchedID As System.Web.UI.WebControls.Label
    Protected WithEvents lblSchedDesc As System.Web.UI.WebControls.Label
    Protected WithEvents chkBasedOn As System.Web.UI.WebControls.CheckBox
    Protected WithEvents ddbasedOn As System.Web.UI.WebControls.DropDownList
    Protected WithEvents txtNewScheduleDesc As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewScheduleID As System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlNewScheduleID As System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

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
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' An unset EFS_NoRecords compares as False here, so EFS_AlternateCheck becomes False.
        If Session("EFS_NoRecords") = True Then
            Session("EFS_AlternateCheck") = True
        Else
            Session("EFS_AlternateCheck") = False
        End If
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Only the first request loads the dropdown and attaches client script; postbacks keep the
        ' list from view state and the table and adapter from session.
        If IsPostBack = False Then
            fp_floodScheduleIdsDropDown()
            fp_setAttributes()
        End If


    End Sub
    ''' <summary>
    ''' The help and cancel controls act only in the browser: "return false" stops the help image
    ''' from posting back, and cancel closes the popup.
    ''' </summary>
    Private Sub fp_setAttributes()
        lnk_NHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_efs.htm','false')")
        img_NHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/how_do_i/how_do_i_create_efs.htm','false');return false;")
        img_NCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnk_NCancel.Attributes.Add("onclick", "javascript:window.close()")

    End Sub
    Private Sub fp_getBrowsercompatability()
        txtNewScheduleID.Style.Add("width", "266")
        txtNewScheduleDesc.Style.Add("width", "266")


    End Sub
    Private Sub fp_floodScheduleIdsDropDown()

        Try
            Dim dt_expDropDown As New DataTable
            Dim da_expdropDown As New OleDb.OleDbDataAdapter("Select FSExpID,FSNAME,Status,LastUpDated from FeeScheduleExp", CType(Session("cnGlobal"), OleDbConnection))
            da_expdropDown.Fill(dt_expDropDown)
            ' The command builder derives the INSERT that Update uses later from this SELECT,
            ' which needs the table's key column among the selected fields.
            Dim cbFD As New OleDb.OleDbCommandBuilder(da_expdropDown)
            ddbasedOn.DataValueField = "FSExpID"
            ' With no DataTextField set, each item's text falls back to its FSExpID value, and
            ' fp_FillDetails reads the base schedule ID from that text.
            ddbasedOn.DataSource = dt_expDropDown
            ddbasedOn.DataBind()

            ddbasedOn.DataValueField = "FSExpID"
            ddbasedOn.DataSource = dt_expDropDown
            ddbasedOn.DataBind()

            ' fp_saveNewScheduleID reuses this table and adapter for the insert.
            Session("dt_ExpSchedule") = dt_expDropDown
            Session("da_ExpSchedule") = da_expdropDown
        Catch ex As Exception
          
        End Try

    End Sub

    Private Sub img_Nsave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles img_Nsave.Click
        fp_saveNewScheduleID()
    End Sub
    Private Sub fp_saveNewScheduleID()

        ' Rejects a blank ID, a leading space, commas and single quotes; for example " A1" and
        ' "A,1" both fail.
        If (txtNewScheduleID.Text.Trim = "" Or txtNewScheduleID.Text.StartsWith(" ") Or txtNewScheduleID.Text.IndexOf(",") >= 0 Or txtNewScheduleID.Text.IndexOf("'") >= 0) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.AddNewEFS), "Alert Message", "<script language=Javascript> var Msg='Please enter a valid EFS ID" + "\n" + "';Msg+='Try removing leading spaces and comma/single quotes from Fee Schedule ID';alert(Msg); </script>")
            Exit Sub
        End If
        Dim Status As String = Nothing
        Dim drSchedule As DataRow
        If txtNewScheduleID.Text.Trim = "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.AddNewEFS), "Message", "<script language=Javascript> alert('ScheduleID is Required.'); </script>")
            Exit Sub
        End If
        ' The duplicate test queries the database, not the session table, so IDs added by other
        ' users are caught too.
        If ff_chechkDupeID(txtNewScheduleID.Text.Trim) Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.AddNewEFS), "Message", "<script language=Javascript> alert('Duplicate Schedule ID.'); </script>")
            Exit Sub
        End If
        ' The row is created from the session table so its columns match what the adapter's
        ' generated INSERT expects.
        drSchedule = CType(Session("dt_ExpSchedule"), DataTable).NewRow
        drSchedule("FSExpID") = txtNewScheduleID.Text.Trim
        drSchedule("FSName") = txtNewScheduleDesc.Text.Trim
        If chkBasedOn.Checked Then
            ' The new schedule takes its status from the base schedule; in VB a Nothing string
            ' equals "", so a missing row also gives "Active".
            Status = gf_ExecuteQueryScalar("Select status from FeeScheduleExp where FSExpID='" + ddbasedOn.SelectedValue.Trim.Replace("'", "''") + "'", Session("CnGlobal"))
            If Status = "" Then Status = "Active"
        Else
            Status = "Active"
        End If

        drSchedule("Status") = Status
        drSchedule("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
        CType(Session("dt_ExpSchedule"), DataTable).Rows.Add(drSchedule)
        ' Update sends only rows in the Added state, so the previously filled rows are not written
        ' again.
        CType(Session("da_ExpSchedule"), OleDbDataAdapter).Update(CType(Session("dt_ExpSchedule"), DataTable))



        ' Details are copied only after the header row is committed, and the dropdown is then
        ' reloaded so the session table and adapter include the new schedule.
        If chkBasedOn.Checked = True And ddbasedOn.SelectedItem Is Nothing = False Then
            fp_FillDetails()
            fp_floodScheduleIdsDropDown()

        End If
        ' The opener reads these flags after RefreshOpener runs; if that call throws, the catch
        ' closes the window anyway.
        Session("NewRecordAdded") = True
        Session("EFS_NoRecords") = False
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.AddNewEFS), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
        Session("NewEFSID") = txtNewScheduleID.Text.Trim

        txtNewScheduleID.Text = ""
        txtNewScheduleDesc.Text = ""
        chkBasedOn.Checked = False
    End Sub
    ''' <summary>
    ''' Copies every detail row of the selected base schedule. Each copy gets a fresh GUID
    ''' FSCounter, the current UTC time and the new schedule's ID, and the adapter then inserts all
    ''' copies in one Update.
    ''' </summary>
    Private Sub fp_FillDetails()
        Try

            Dim da_ExpScheduleDetails As New OleDb.OleDbDataAdapter("select * from FeeScheduleDetailExp where FSExpID='" + ddbasedOn.SelectedItem.Text.Trim.Replace("'", "''") + "'", CType(Session("CnGlobal"), OleDbConnection))
            Dim dt_ExpScheduleDetails As New DataTable
            Dim cb1 As New OleDb.OleDbCommandBuilder(da_ExpScheduleDetails)
            da_ExpScheduleDetails.Fill(dt_ExpScheduleDetails)
            Dim intCtr As Integer
            ' The For limit is evaluated once, so with 3 source rows only indices 0 to 2 are
            ' copied while the table grows to 6.
            For intCtr = 0 To dt_ExpScheduleDetails.Rows.Count - 1
                Dim drScheduleDetails As DataRow
                drScheduleDetails = dt_ExpScheduleDetails.NewRow
                ' The copy is a new row of the same table, holding the source row's values.
                drScheduleDetails.ItemArray = dt_ExpScheduleDetails.Rows.Item(intCtr).ItemArray
                drScheduleDetails("FSCounter") = System.Guid.NewGuid
                drScheduleDetails("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                drScheduleDetails("FSExpID") = txtNewScheduleID.Text.Trim
                dt_ExpScheduleDetails.Rows.Add(drScheduleDetails)
            Next
            da_ExpScheduleDetails.Update(dt_ExpScheduleDetails)
        Catch ex As Exception
            ' The header row was already saved by the caller, so a failure here affects only the
            ' copied rates.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.AddNewEFS), "Message", "<script language=Javascript> alert('The schedule was saved, but the rates of the schedule it is based on could not be copied.'); </script>")
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when any FeeScheduleExp row already has this ID; quotes are doubled, so O'Neil
    ''' is sent as 'O''Neil'.
    ''' </summary>
    Private Function ff_chechkDupeID(ByVal id As String) As Boolean
        Dim comdC As OleDbCommand
        comdC = New OleDbCommand("Select count(*) from FeeScheduleExp where FSExpID='" + id.Replace("'", "''") + "'", Session("cnGlobal"))
        If comdC.ExecuteScalar() > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' The link does the same save as the image button.
    ''' </summary>
    Private Sub lnk_Nsave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnk_Nsave.Click
        fp_saveNewScheduleID()

    End Sub
End Class
End Namespace
