' Handles the project journal page's events. It validates and saves a new or updated journal
' entry, reloads the journal list when filters change, opens a file-attachment popup for a
' selected or newly saved entry, and loads the user's journal security rights into session. Each
' save handler checks the project ID and note, calls fp_SaveRecord and then enables the new-entry
' link-file buttons, so attaching to a new entry becomes possible only after a save.
' fp_GetProjectSecurity turns a security string into a sixteen-slot flag array and copies it into
' session keys. A denied or failed check writes a permission message and ends the response. Filter
' and refresh handlers all go through fp_refresh.
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports System.IO
Imports System.Math
Imports System.Web
Imports System.Web.Mail
Imports RenneLin.TimeLockRegLic
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.Win32
Imports System
Imports System.Web.HttpServerUtility
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RenneLin.Data


Namespace RenneLin
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "


#End Region

#Region "Add/Update Records"

    ''' <summary>
    ''' Save handler for the image button. lnkNewJournalSave_Click repeats the same steps for the
    ''' link button, so any change to validation or messages must be made in both. Validation stops
    ''' at the first missing field and shows an alert before any save is attempted. Whitespace-only
    ''' input counts as empty because of Trim.
    ''' </summary>
    Protected Sub cmdNewJournalSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewJournalSave.Click

        Try

            'check required fields
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.")
                Exit Sub
            ElseIf txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Journal Note is required field")
                Exit Sub
            End If

            'save record
            If fb_isNewUpdate Then
                fp_SaveRecord(True)
            Else
                fp_SaveRecord(False)
            End If

            'enable link file buttons
            cmdNewLinkFile.Enabled = True
            ' Reached only when fp_SaveRecord returns without throwing. An exception skips this
            ' and leaves both new-entry link-file buttons in their previous state.
            lnkNewLinkFile.Enabled = True

            'display message
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
            Exit Sub
        Catch ex As Exception

            ' Both outcomes register under the key "Alert Message". Any error from the save is
            ' reported in the browser status bar and in an alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error occured while trying to save data';</script>")
            Alert.Show("Error occured while trying to save data")

        End Try

    End Sub

    ''' <summary>
    ''' Link-button twin of cmdNewJournalSave_Click, with identical validation, save, button
    ''' enabling and messages.
    ''' </summary>
    Protected Sub lnkNewJournalSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewJournalSave.Click

        Try

            'check required fields
            If txtProjID.Text.Trim = "" Then
                Alert.Show("Please enter " & Session("gs_Project_CusLabels_0") & " ID.")
                Exit Sub
            ElseIf txtNewJournalNote.Text.Trim = "" Then
                Alert.Show("Journal Note is required field")
                Exit Sub
            End If

            'save record
            If fb_isNewUpdate Then
                fp_SaveRecord(True)
            Else
                fp_SaveRecord(False)
            End If

            'enable link file buttons
            cmdNewLinkFile.Enabled = True
            lnkNewLinkFile.Enabled = True

            'display messsage
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Data saved Successfully';</script>")
            Exit Sub
        Catch ex As Exception

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript>window.status='Error occured while trying to save data';</script>")
            Alert.Show("Error occured while trying to save data")

        End Try

    End Sub

    ''' <summary>
    ''' Empty handler: changing the checkbox runs no server code here.
    ''' </summary>
    Protected Sub chkNewJournalActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNewJournalActive.CheckedChanged

    End Sub


#End Region

    ''' <summary>
    ''' A project ID change reloads the list, passing an empty source ID, and puts focus back in the
    ''' box for further typing.
    ''' </summary>
    Protected Sub txtProjectID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjectID.TextChanged
        fp_refresh("")
        txtProjectID.Focus()
    End Sub

    Protected Sub ddJournalType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddJournalType.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' A period change reloads the list the same way and keeps focus on the dropdown.
    ''' </summary>
    Protected Sub ddPeriod_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPeriod.SelectedIndexChanged
        fp_refresh("")
        ddPeriod.Focus()
    End Sub

    ''' <summary>
    ''' Passes the clicked button's ID to fp_refresh, whereas the filter-change handlers pass an
    ''' empty string.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
        fp_refresh(CType(sender, ImageButton).ID.ToString)
    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        fp_refresh(CType(sender, LinkButton).ID.ToString)
    End Sub
    Private Sub fp_GetProjectSecurity(ByVal UID As String)

        ' *********************************************************************************************
        ' Procedure:        fp_GetProjectSecurity()
        ' Purpose:          Check Super  User
        '                   Check Security Rights
        '                   Check Paid Users
        ' Input:            UID
        ' Output:           Nothing
        ' Calls:            1) Web Mehtod -> gf_GetSecuritySettings
        ' *********************************************************************************************

        Dim lsp_SecurityON As SqlClient.SqlParameter              'Parameter of type bit.
        Dim lsp_SecurityInfo As SqlClient.SqlParameter            'Security info, in Binary format or pipe format ( '1|1|1|1' )
        Dim lsp_FieldID As SqlClient.SqlParameter                 'Field ID
        Dim lsp_RowID As SqlClient.SqlParameter                   'Row ID
        Dim lsp_ReturnSecurityInfoAs As SqlClient.SqlParameter    '0 = return security as binary, 1 = return security as pipe; package will init to default if no value passed
        Dim lsp_ReturnValue As SqlClient.SqlParameter             'integer, 0 = normal completion , 1 = error , 2 = user has no access rights
        Dim ls_SecurityInfo As String
        Dim liI As Int16
        Dim liJ As Int16

        ' Sixteen slots (indices 0 to 15), one per right. Every slot starts as 1 (allowed; the
        ' string "1" converts to Byte 1), so any position the security string does not supply
        ' stays allowed.
        Dim larr_SecurityArray(15) As Byte

        For liI = 0 To larr_SecurityArray.Length - 1
            larr_SecurityArray(liI) = "1"
        Next

        'set defaults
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


        Try
            ' Both operands of And are evaluated. A missing gs_UserID makes ToString throw, which
            ' lands in the general Catch and denies access.
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then

                'Table ID for Project Journals Security is 16
                ls_SecurityInfo = ControlHoursChecker.gf_GetSecuritySettings(16, UID, Session("cnGlobal"), True)
                ' Fills empty fields between pipes with 1. One pass leaves every second empty in a
                ' run, e.g. "|||" becomes "|1||" and only "|1|1|" on the next pass, hence the
                ' repeated Replace.
                ls_SecurityInfo = ls_SecurityInfo.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Pipe-formatted input starts with "|". Mid drops the first and last character, so
                ' "|1|0|1|" becomes "1|0|1".
                If Left(ls_SecurityInfo, 1) = "|" Then
                    'If we get pipe formatted security, send back binary security
                    ls_SecurityInfo = Mid(ls_SecurityInfo, 2, ls_SecurityInfo.Length - 2)
                End If

                ' Reads every second character, i.e. the single-character values between
                ' separators: "1|0|1" fills slots 0, 1 and 2 with 1, 0 and 1.
                For liI = 0 To Len(Trim(ls_SecurityInfo)) - 1 Step 2
                    Try
                        ' Each slot is reset to 1 first, so a character that fails the Byte
                        ' conversion leaves the right allowed. Both Try blocks also swallow the
                        ' index error once liJ passes 15, so extra fields are ignored.
                        larr_SecurityArray(liJ) = "1"
                    Catch
                    End Try

                    Try
                        larr_SecurityArray(liJ) = CType(ls_SecurityInfo.Substring(liI, 1), Byte)
                    Catch
                    End Try

                    liJ += 1
                Next

                ' Slot 0 is the right to use the page. Without it the permission message is
                ' written and Response.End stops the request before any later slot is applied.
                If larr_SecurityArray(0) = 0 Then Session("AllowToUse_Proj") = False
                If Session("AllowToUse_Proj") = False Then
                    MaintainScrollPositionOnPostBack = False
                    Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
                    Response.End()
                End If

                If larr_SecurityArray(1) = 0 Then Session("AllowUpdate_Proj") = False
                If larr_SecurityArray(2) = 0 Then Session("AllowDelete_Proj") = False
                If larr_SecurityArray(3) = 0 Then Session("AllowAddNew_Proj") = False
                If larr_SecurityArray(4) = 0 Then Session("AllowReadUpdateDeleteAll_Proj") = False

                If larr_SecurityArray(5) = 0 Then Session("AllowGroupToUse_Proj") = False
                If larr_SecurityArray(6) = 0 Then Session("AllowGroupUpdate_Proj") = False
                If larr_SecurityArray(7) = 0 Then Session("AllowGroupDelete_Proj") = False

                ' Slots 8 and 12 are not read here.
                If larr_SecurityArray(9) = 0 Then Session("AccessToAccTab_Proj") = False
                If larr_SecurityArray(10) = 0 Then Session("AllowSetBillingInfo_Proj") = False
                If larr_SecurityArray(11) = 0 Then Session("AccessToDetailTab_Proj") = False
                If larr_SecurityArray(13) = 0 Then Session("Show_Proj_History") = False

                ' With fewer than five paid users the employee control is skipped whatever slot 14
                ' holds. Otherwise any nonzero value in slot 14 sets the skip flag.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giProject_SkipEmployeeControl") = True
                Else
                    Session("giProject_SkipEmployeeControl") = CBool(larr_SecurityArray(14))
                End If
                If larr_SecurityArray(15) = 0 Then Session("Show_ContractAmount") = False
            End If

        Catch ex As System.Threading.ThreadAbortException
            ' Response.End inside the Try raises ThreadAbortException. Rethrowing keeps the
            ' general handler below from running for a denial that has already been written.
            Throw
        Catch ex As Exception
            ' Any other failure, such as a failed security lookup or a null session value, denies
            ' every right and ends the response with the permission message.
            Session("AllowToUse_Proj") = False
            Session("AllowUpdate_Proj") = False
            Session("AllowDelete_Proj") = False
            Session("AllowAddNew_Proj") = False
            Session("AllowReadUpdateDeleteAll_Proj") = False

            Session("AllowGroupToUse_Proj") = False
            Session("AllowGroupUpdate_Proj") = False
            Session("AllowGroupDelete_Proj") = False

            Session("AccessToAccTab_Proj") = False
            Session("AllowSetBillingInfo_Proj") = False
            Session("AccessToDetailTab_Proj") = False
            Session("Show_Proj_History") = False

            Session("giProject_SkipEmployeeControl") = False
            Session("Show_ContractAmount") = False

            MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
            Response.End()
        End Try

    End Sub
    ''' <summary>
    ''' Both existing-entry link-file controls share fp_AttachFile.
    ''' </summary>
    Protected Sub cmdLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        fp_AttachFile()
    End Sub

    Protected Sub lnkLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        fp_AttachFile()
    End Sub
    ''' <summary>
    ''' Uses the text of the selected grid row's second cell as the entry ID for FileAttach.aspx,
    ''' with the project journal attachment type. The popup script is registered only when the
    ''' page's ID property is non-empty. With no row selected, a client message asks the user to
    ''' pick an entry first.
    ''' </summary>
    Private Sub fp_AttachFile()

        Dim ls_Str As String
        ls_Str = ""

        If grdProjectJournal.SelectedIndex <> -1 Then
            ls_Str = ("<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" + grdProjectJournal.SelectedItem.Cells(1).Text)
            ls_Str = ls_Str + ("&Type=" & FileAttachmentEntryType.ProjectJournal)
            ls_Str = ls_Str + "'"
            If ID <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "MyWin", (ls_Str + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>"))
            End If
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")
        End If

    End Sub

    ''' <summary>
    ''' View index 8 shows the multi-ID panel and hides the single ID box and list. Any other view
    ''' restores them. The ID box is cleared in both cases before fp_FillProjectID rebuilds the
    ''' list.
    ''' </summary>
    Protected Sub ddViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddViewBy.SelectedIndexChanged
        txtProjectID.Text = ""
        If ddViewBy.SelectedIndex = 8 Then 'List
            PanList.Visible = True
            txtProjectID.Visible = False
            lstProjID.Visible = False
            txtMultiProjectIDS.Text = "" 'clear out the textbox
            txtMultiProjectIDS.Focus()
        Else
            PanList.Visible = False
            txtProjectID.Visible = True
            lstProjID.Visible = True

            txtProjectID.Focus()
        End If

        'refill Project ID List
        fp_FillProjectID()
    End Sub
    ''' <summary>
    ''' Toggling child project notes reloads the list with an empty source ID.
    ''' </summary>
    Protected Sub chkShowChildProjectNotes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowChildProjectNotes.CheckedChanged
        fp_refresh("")
    End Sub
    ''' <summary>
    ''' Opens the same popup as fp_AttachFile, but for the entry held in
    ''' ViewState("fo_NewlyAddedUpdatedID"). When that key is unset nothing is registered and no
    ''' window opens.
    ''' </summary>
    Private Sub fp_AttachFileNew()
        Dim ls_Str As String
        If ViewState("fo_NewlyAddedUpdatedID") <> Nothing Then
            ls_Str = ("<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" + ViewState("fo_NewlyAddedUpdatedID").ToString)
            ls_Str = ls_Str + ("&Type=" & FileAttachmentEntryType.ProjectJournal)
            ls_Str = ls_Str + "'"
            If ID <> "" Then
                ClientScript.RegisterClientScriptBlock(GetType(ProjectJournal), "MyWin", (ls_Str + ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>"))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Both new-entry link-file controls share fp_AttachFileNew. They start working once a save
    ''' handler has enabled them.
    ''' </summary>
    Protected Sub lnkNewLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNewLinkFile.Click
        fp_AttachFileNew()
    End Sub
    Protected Sub cmdNewLinkFile_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewLinkFile.Click
        fp_AttachFileNew()
    End Sub

    ''' <summary>
    ''' Only restores focus; unlike txtProjectID, a change here does not reload the list.
    ''' </summary>
    Protected Sub txtProjID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjID.TextChanged

        txtProjID.Focus()

    End Sub

End Class
End Namespace
