Imports System.Data.OleDB

Partial Public Class changePwd
    Inherits System.Web.UI.Page

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property



    ''' <summary>
    ''' Session("ID") must match the current SessionID; otherwise the expiry message is written and
    ''' the response ends before any control is used.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessageRoot)

            Response.End()
        End If

        If Not Page.IsPostBack Then
            ' The user ID field is filled only on the first load, so postbacks keep whatever the
            ' control holds.
            txtID.Text = Session("gs_UserID")

            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/settings/change_password.htm',true)")

        End If

    End Sub

    Private Function fp_validatePassword() As Boolean

        ' Parsed as (A = B) = False, so this branch runs when the typed current password,
        ' upper-cased, differs from the session's stored password.
        If txtPW.Text.ToUpper = Session("gs_UserPassword").ToString.ToUpper = False Then
            lblStatus.Text = "You have entered invalid password. Please try again"
            lblStatus.ForeColor = Drawing.Color.Red
            txtPW.Focus()
            fp_validatePassword = False
        Else
            fp_validatePassword = True
        End If

    End Function

    Private Function fp_ValidateNewPassword() As Boolean

        ' New and confirm values are compared in upper case; on a mismatch both fields are
        ' cleared.
        If txtNewPwd.Text.ToUpper <> txtConfirmPwd.Text.ToUpper Then
            lblStatus.Text = "New password did not match. Please try again"
            lblStatus.ForeColor = Drawing.Color.Red
            txtNewPwd.Text = ""
            txtConfirmPwd.Text = ""
            txtNewPwd.Focus()
            fp_ValidateNewPassword = False
        Else
            fp_ValidateNewPassword = True
        End If

    End Function

    Private Sub lp_ChangePassword()

        Dim pSecurity As String = ""
        Dim pEmpID As String = Session("gs_UserID").ToString

        Try
            pSecurity = gf_GetSecuritySettings(0, pEmpID, Session("cnGlobal"), False)
            Dim ipos As Integer
            Dim ilen As Integer
            Dim PSettings As String

            ' Keeps everything from the first "|" onward, pipe included, and drops the part before
            ' it; e.g. "old|1|0" keeps "|1|0", and the new encrypted password then replaces "old".
            If pSecurity.Trim <> "" Then
                ipos = pSecurity.IndexOf("|")

                If ipos <> -1 Then
                    ilen = pSecurity.Length - ipos
                    PSettings = pSecurity.Substring(ipos, ilen)
                Else
                    PSettings = ""
                End If
            Else
                PSettings = ""
            End If

            ' Only the encrypted form of the new password is written into the stored settings.
            Dim lsPwd As String = DoEncrypt(txtNewPwd.Text)


            Dim lsBuffer As String = lsPwd & PSettings

            gf_setSecuritySettings(0, pEmpID, lsBuffer, "")

            lblStatus.Text = "Password changed successfully."
            lblStatus.ForeColor = Drawing.Color.Blue
            ' Any exception from these steps is caught and discarded, so lblStatus keeps its
            ' previous text if a failure happens before the success message.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Password Change")

        Catch exp As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Both save handlers run the same chain: check the current password first, then the new pair,
    ''' and change the password only when both pass.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If (fp_validatePassword()) Then
            If (fp_ValidateNewPassword()) Then
                lp_ChangePassword()
            End If
        End If

    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If (fp_validatePassword()) Then
            If (fp_ValidateNewPassword()) Then
                lp_ChangePassword()
            End If
        End If

    End Sub

    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Both close handlers register the same script under one key, which asks the client to run
        ' LogoutNavigator(false).
        Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(changePwd), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")

    End Sub
End Class
