' Handles the client edit page's toolbar buttons, record paging and two checkboxes. Most actions
' come as an image button (cmd...) and a link button (lnk...) that make the same call, so either
' control behaves the same. Session supplies the shared OleDb connection (cnGlobal), the
' permission flags (AllowAddNew_Client, AllowUpdate_Client, AllowGroupToUse_Client,
' AllowAutoAddProject) and the paging list hashtblCliIDS, while ViewState keeps the current
' rowIndex between postbacks. Page_PreRender runs after the click handlers in each postback, so it
' turns the Enabled states they set into button visibility and the contact popup script.
Imports System.IO
Imports CRVS = CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI

Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Checks txtOther(i) against othertype(i), matching NUMERIC, DATE and CURRENCY in any letter
    ''' case. Blank boxes and other type names pass. At the first bad value it registers an alert,
    ''' clears that box and returns False, so later boxes are not checked. othertype needs at least
    ''' as many entries as txtOther, or the index error reaches the outer Catch and is rethrown.
    ''' </summary>
    Private Function fp_ValidateClientOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim i As Int16
        Try
            For i = 0 To txtOther.Length - 1
                If txtOther(i).Text <> "" Then
                    Select Case othertype(i).ToUpper
                        Case "NUMERIC"
                            If Not (IsNumeric(txtOther(i).Text.Trim)) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "DATE"
                            If Not (IsDate(txtOther(i).Text.Trim)) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End If
                        Case "CURRENCY"
                            Try
                                ' Currency input is rewritten as well as checked. With
                                ' NumberStyles.Currency in an en-US culture, "$1,234.5" parses to
                                ' 1234.5 and is stored as "1234.5". The next line then formats it
                                ' as currency. Text that cannot be parsed drops to the Catch.
                                txtOther(i).Text = Convert.ToString(Double.Parse(txtOther(i).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(i).Text = Format(txtOther(i).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(i).Text = ""
                                Return False
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch ex As Exception
            ' Only unexpected errors arrive here; invalid values have already returned False.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Opens the "Client Master File(Details)" report through gp_OpenReport; lnkPrint_Click makes
    ''' the identical call.
    ''' </summary>
    Private Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ControlHoursChecker.gp_OpenReport("Client Master File(Details)", Session, Page, True, False)
    End Sub

    Private Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ControlHoursChecker.gp_OpenReport("Client Master File(Details)", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' The help buttons only clear the ClientMode session value; nothing else happens on the
    ''' server.
    ''' </summary>
    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session.Item("ClientMode") = ""
    End Sub

    Private Sub lnkHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session.Item("ClientMode") = ""
    End Sub

    ''' <summary>
    ''' After fp_SaveRecord, Clone and New follow AllowAddNew_Client. CBool of a missing session
    ''' value gives False, so an absent flag leaves them disabled.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveRecord()

        txtBufferState.Value = "0"

        cmdClone.Enabled = CBool(Session.Item("AllowAddNew_Client"))
        lnkClone.Enabled = CBool(Session.Item("AllowAddNew_Client"))
        cmdNew.Enabled = CBool(Session.Item("AllowAddNew_Client"))
        lnkNew.Enabled = CBool(Session.Item("AllowAddNew_Client"))
    End Sub

    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_Update()

        txtBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' Unlike cmdSave_Click, this also locks the client ID box whenever it holds a value and
    ''' unlocks it when empty.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveRecord()
        If txtCliID.Text = "" Then
            txtCliID.Enabled = True
        Else
            txtCliID.Enabled = False
        End If

        txtBufferState.Value = "0"

        cmdClone.Enabled = CBool(Session.Item("AllowAddNew_Client"))
        lnkClone.Enabled = CBool(Session.Item("AllowAddNew_Client"))
        cmdNew.Enabled = CBool(Session.Item("AllowAddNew_Client"))
        lnkNew.Enabled = CBool(Session.Item("AllowAddNew_Client"))
    End Sub

    ''' <summary>
    ''' Puts the form into the state for editing an existing record. The ID is locked and focus
    ''' moves to txtCliCo. Save is off, Cancel and Contact are on, and Clone, Group and Update
    ''' follow their session permission flags. Any error is swallowed, so the method never throws.
    ''' </summary>
    Private Sub SetGridEditMode()
        Try
            txtCliID.Enabled = False
            txtCliCo.Focus()
            Session.Item("MainImageCover") = False
            cmdClone.Enabled = CBool(Session.Item("AllowAddNew_Client"))
            lnkClone.Enabled = CBool(Session.Item("AllowAddNew_Client"))
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdGroup.Enabled = CBool(Session.Item("AllowGroupToUse_Client"))
            lnkGroup.Enabled = CBool(Session.Item("AllowGroupToUse_Client"))
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdContact.Enabled = True
            LnkContact.Enabled = True
            cmdUpdate.Enabled = CBool(Session.Item("AllowUpdate_Client"))
            lnkUpdate.Enabled = CBool(Session.Item("AllowUpdate_Client"))
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub cmdClone_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClone.Click
    End Sub

    Protected Sub cmdGroup_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdGroup.Click
    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so the Enabled values checked here are the final ones for
    ''' this request. The contact popup script is attached only while Update is enabled. Otherwise
    ''' the onclick is removed and a click posts back normally.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        fp_ControlAttributes()
        fp_ControlAttributesClientGeneral()
        fp_ControlAttributesClientDetails()
        If cmdUpdate.Enabled = True Then
            ' The ID is URL-escaped first, so it is a valid query value, then JavaScript-escaped
            ' so it stays inside the single-quoted script string. For example, "A&B" becomes
            ' "A%26B".
            Dim strCliIDParam As String = System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(txtCliID.Text))
            cmdContact.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContact.aspx?cliID=" + strCliIDParam + "','ClientContact','status=0,top=70,left=70,toolbar=0,height=560,scrollbars=1,resizable=1,width=950');Nwnd.focus();return false;")
            LnkContact.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientContact.aspx?cliID=" + strCliIDParam + "','ClientContact','status=0,top=70,left=70,toolbar=0,height=560,scrollbars=1,resizable=1,width=950');Nwnd.focus();return false;")
        Else
            cmdContact.Attributes.Remove("onclick")
            LnkContact.Attributes.Remove("onclick")
        End If

        ' Only the active one of Save and Update is shown, and each link follows its image
        ' button's state. When both are disabled, Save is shown anyway, so one of the pair is
        ' always visible.
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled
        If cmdSave.Enabled = False And cmdUpdate.Enabled = False Then
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Ticking moves the checkbox up and shows the new-project panel. Unticking moves the checkbox
    ''' down and hides the panel.
    ''' </summary>
    Protected Sub chkAutoAdd_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAutoAdd.CheckedChanged
        If chkAutoAdd.Checked = True Then
            chkAutoAdd.Style.Add("top", "19px")
            pnlAddNewProj.Style.Add("top", "42px")
            pnlAddNewProj.Visible = True
        Else
            chkAutoAdd.Style.Add("top", "61px")
            pnlAddNewProj.Visible = False
        End If

        ' Runs after the panel has been shown or hidden. A refusal unticks the box and puts the
        ' layout back as the unticked branch above leaves it.
        If Session.Item("AllowAutoAddProject") = False Then
            ' This alert uses RegisterStartupScript, unlike the validation alerts, which use
            ' RegisterClientScriptBlock.
            Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", "<script language=Javascript>alert('You do not have Permission to Add new project'); </script>")
            chkAutoAdd.Checked = False
            chkAutoAdd.Style.Add("top", "61px")
            pnlAddNewProj.Visible = False
            Exit Sub
        End If

        Dim strProjCode As String
        Try
            ' When the box is ticked, a client ID is present and no project code has been typed, a
            ' project code is proposed from the client ID and made unique by
            ' fp_CheckDuplicateProject. Example: ID "ACME", phase "01". If "ACME:01" exists but
            ' "ACME1:01" does not, the box gets "ACME1".
            If chkAutoAdd.Checked = True Then
                If txtCliID.Text.Trim.Length > 0 Then
                    If txtProjCode.Text.Trim.Length = 0 Then
                        strProjCode = txtCliID.Text.Trim()
                        txtProjCode.Text = ""
                        fp_CheckDuplicateProject(strProjCode, txtProjPhase.Text.Trim)
                        txtProjCode.Text = strProjCode
                    End If
                    txtProjCode.Focus()
                Else
                    ' Without a client ID no code can be proposed, so the project fields are
                    ' cleared and focus goes back to the ID box.
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                    txtCliID.Focus()
                End If
            Else
                ' Unticking discards any proposed project code and phase.
                txtProjCode.Text = ""
                txtProjPhase.Text = ""
                If txtCliID.Text = "" Then
                    txtCliID.Focus()
                Else
                    chkAutoAdd.Focus()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Takes strProjectCode by reference and writes back the first base code whose "code:phase" ID
    ''' has no rows in Project. The number is appended to the original base each time, so candidates
    ''' run ACME, ACME1, ACME2 rather than ACME12. Any database error is swallowed before the last
    ''' assignment, so the caller keeps the code it passed in. The method uses the session's shared
    ''' connection and neither opens nor closes it.
    ''' </summary>
    Private Sub fp_CheckDuplicateProject(ByRef strProjectCode As String, ByVal strProjPhase As String)
        Dim strProjCode, strProjIDTemp As String
        Dim i As Integer

        Try
            strProjCode = strProjectCode
            Do
                strProjIDTemp = strProjCode & ":" & strProjPhase
                Dim cmdProjCheck = New OleDbCommand("SELECT Count(ProjectID) FROM Project WHERE projectID=?", CType(Session.Item("cnGlobal"), OleDbConnection))
                ' OleDb binds "?" placeholders by position, so the parameter name given here has
                ' no effect.
                cmdProjCheck.Parameters.AddWithValue("?", Trim(strProjIDTemp))

                Dim iProjCount As Int16 = cmdProjCheck.ExecuteScalar
                cmdProjCheck = Nothing
                If iProjCount <= 0 Then
                    Exit Do
                Else
                    ' i starts at 0, so the first suffix tried is 1.
                    i = i + 1
                    strProjCode = strProjectCode & i.ToString
                End If
            Loop
            strProjectCode = strProjCode
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the "Client Account Summary" report.
    ''' </summary>
    Protected Sub Linkbutton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Linkbutton1.Click
        ControlHoursChecker.gp_OpenReport("Client Account Summary", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' Same steps as cmdUpdate_Click.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_Update()

        txtBufferState.Value = "0"
    End Sub

    ''' <summary>
    ''' When the PreRender popup script is attached it returns false and cancels the postback. This
    ''' redirect therefore runs only when that script was removed, and it passes no cliID.
    ''' </summary>
    Protected Sub LnkContact_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkContact.Click
        Response.Redirect("ClientContact.aspx")

    End Sub
    ''' <summary>
    ''' Calls fp_CancelCP first, then stores the checkbox state as SHOW_ACTIVE_CLIENT ("1" or "0")
    ''' for the upper-cased user ID through gf_WriteSettings.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        fp_CancelCP()
        If chk_Status.Checked = True Then
            ControlHoursChecker.gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "1", True, UCase(Session.Item("gs_UserID")))
        Else
            ControlHoursChecker.gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_CLIENT", "0", True, UCase(Session.Item("gs_UserID")))
        End If
    End Sub
    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub
    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub
    ''' <summary>
    ''' Builds a popup for FileAttach.aspx with the trimmed client ID, escaped as in Page_PreRender,
    ''' and the client attach type. With a blank ID nothing is registered and no window opens.
    ''' </summary>
    Private Sub fp_AttachFiles()
        Dim strID As String = txtCliID.Text.Trim
        Dim strTemp As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" + System.Web.HttpUtility.JavaScriptStringEncode(Uri.EscapeDataString(strID))
        strTemp = strTemp & "&Type=" & ControlHoursChecker.FileAttachType.Client & "'"
        If strID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "MyWin", strTemp & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    ''' <summary>
    ''' Clears ReturnURL, then opens the employee filter window aimed at the txtcClientManager
    ''' field.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterEmpVen.Click
        Session.Item("ReturnURL") = ""
        ControlHoursChecker.gp_OpenFilterWindow("Employee", Page, "txtcClientManager")
    End Sub
    ''' <summary>
    ''' Same as FilterEmpVen_Click, but for projects, aimed at txtcProjectID.
    ''' </summary>
    Protected Sub FilterProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterProject.Click
        Session.Item("ReturnURL") = ""
        ControlHoursChecker.gp_OpenFilterWindow("Project", Page, "txtcProjectID")
    End Sub


    ''' <summary>
    ''' hashtblCliIDS holds client IDs under keys "CliID0", "CliID1", and so on. rowIndex in
    ''' ViewState is the position of the record shown. The index is raised before the bounds check.
    ''' Example: with Count 5 and rowIndex 3, it becomes 4, loads "CliID4", and Next is disabled
    ''' because 4 &gt;= 4. If the new index is out of range, the increment is undone instead. An
    ''' empty-string session value means there is no list, and nothing is loaded.
    ''' </summary>
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        lnkPrevious.Enabled = True
        cmdPrevious.Enabled = True

        Me.ViewState.Item("rowIndex") = Me.ViewState.Item("rowIndex") + 1

        Try
            If Session.Item("hashtblCliIDS").ToString <> "" Then
                If Me.ViewState.Item("rowIndex") < (CType(Session.Item("hashtblCliIDS"), Hashtable).Count) Then
                    gridClient_EitIndexChanged(CType(Session.Item("hashtblCliIDS"), Hashtable).Item("CliID" & Me.ViewState.Item("rowIndex")))

                    If Me.ViewState.Item("rowIndex") >= CType(Session.Item("hashtblCliIDS"), Hashtable).Count - 1 Then
                        lnkNext.Enabled = False
                        cmdNext.Enabled = False
                    End If
                Else
                    lnkNext.Enabled = False
                    cmdNext.Enabled = False

                    Me.ViewState.Item("rowIndex") = Me.ViewState.Item("rowIndex") - 1
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of lnkNext_Click: the index is lowered first. Reaching 0 loads the first entry and
    ''' disables Previous. Going below 0 loads nothing and puts the index back to 0.
    ''' </summary>
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        lnkNext.Enabled = True
        cmdNext.Enabled = True

        Me.ViewState.Item("rowIndex") = Me.ViewState.Item("rowIndex") - 1
        Try
            If Session.Item("hashtblCliIDS").ToString <> "" Then
                If Me.ViewState.Item("rowIndex") >= 0 Then
                    gridClient_EitIndexChanged(CType(Session.Item("hashtblCliIDS"), Hashtable).Item("CliID" & Me.ViewState.Item("rowIndex")))

                    If Me.ViewState.Item("rowIndex") = 0 Then
                        lnkPrevious.Enabled = False
                        cmdPrevious.Enabled = False
                    End If
                Else
                    lnkPrevious.Enabled = False
                    cmdPrevious.Enabled = False
                    Me.ViewState.Item("rowIndex") = 0
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The link handlers ignore their arguments, so passing Nothing gives the image buttons the
    ''' same behaviour.
    ''' </summary>
    Protected Sub cmdNext_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        lnkNext_Click(Nothing, Nothing)
    End Sub

    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        lnkPrevious_Click(Nothing, Nothing)
    End Sub

End Class
End Namespace
