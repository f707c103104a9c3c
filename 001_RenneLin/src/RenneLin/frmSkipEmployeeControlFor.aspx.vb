Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Class Project_frmSkipEmployeeControlFor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Loads and saves a panel of checkbox settings for the employee whose ID is in
    ''' Session("ProjIdSelecte"). On the first request, fp_GetSecurity turns the security string for
    ''' screen 28 into read, update and self-only flags in session, and it ends the response if
    ''' reading is denied. fp_ReadForSecurityTab then ticks each checkbox in pnlMiddle from
    ''' fp_GetSpecificSecurity. Saving walks the same checkboxes and writes one value per box, gated
    ''' by the session flags set at load. Each box's SkinID holds two comma-separated numbers used
    ''' as the two short keys, and each loop puts a new DL_ProjectControl into the shared obj field.
    ''' </summary>
    Dim obj As BQRenneLin_ProjectControl.DL_ProjectControl

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        MaintainScrollPositionOnPostBack = False
        ' The script resubmits the opener's first form so the parent page refreshes, then closes
        ' this window; the try/catch hides the error when there is no opener.
        ClientScript.RegisterClientScriptBlock(GetType(Project_frmSkipEmployeeControlFor), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' A mismatch between the stored ID and the current SessionID writes the expiry message,
        ' and Response.End stops the rest of the page.
        If Not Session("ID") = Session.SessionID Then
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' The checkboxes are filled only on the first request; on postbacks they keep the posted
        ' states, so reloading here would overwrite the user's edits before cmdSave_Click reads
        ' them.
        If Page.IsPostBack = False Then
            fp_GetSecurity(Session("gs_UserID").ToString)
            fp_ReadForSecurityTab()
        End If
    End Sub

    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        ' SUPERVISOR, compared case-insensitively, skips both permission checks; everyone else
        ' depends on the flags that fp_GetSecurity stored at first load.
        If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" And Session("AllowUpdate_Sec") = False Then
            ClientScript.RegisterStartupScript(Page.GetType, "Alert1Message", "<script language=Javascript>alert('You don\'t have permissions to Update this setting.'); </script>")
            Exit Sub
        End If

        ' With the self-only flag set, a non-supervisor may save only when the selected employee
        ' ID equals their own user ID.
        If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" And Session("AllowForSelfOnly_Sec") = True Then
            If Not Session("gs_UserID").ToString.ToUpper = Session("ProjIdSelecte").ToString.ToUpper Then
                ClientScript.RegisterStartupScript(Page.GetType, "Alert1Message", "<script language=Javascript>alert('You don\'t have permissions to Update setting for other Employees.'); </script>")
                Exit Sub
            End If
        End If
        Try

            Dim ctrl As Control
            ctrl = FindControl("pnlMiddle")
            obj = New BQRenneLin_ProjectControl.DL_ProjectControl
            For Each con As Control In ctrl.Controls
                If TypeOf con Is CheckBox Then
                    Dim chk As CheckBox
                    chk = DirectCast(con, CheckBox)
                    If chk Is Nothing Then Continue For


                    ' A SkinID of "3,7" gives the keys 3 and 7; a SkinID without a comma makes
                    ' ArrOption(1) throw, which the outer Catch handles.
                    Dim ArrAllOptions As String = chk.SkinID.ToString
                    Dim ArrOption As String() = ArrAllOptions.Split(","c)
                    If Session("ProjIdSelecte") <> "" And Not Session("ProjIdSelecte") Is Nothing Then
                        ' The stored value is inverted: a checked box writes 0 and an unchecked
                        ' box writes 1. A failed write only registers an alert, so the remaining
                        ' boxes are still written, and the repeated key shows the alert once.
                        If obj.fp_SetSpecificSecurity(CType(Session("cnGlobal"), OleDbConnection), CShort(ArrOption(0)), CShort(ArrOption(1)), CShort(If(chk.Checked = True, 0, 1)), Session("ProjIdSelecte").ToString) = False Then
                            ClientScript.RegisterStartupScript(Page.GetType, "SaveFailMessage", "<script language=Javascript>alert('Unable to save one or more settings.'); </script>")
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' An exception stops the loop at the failing box; boxes handled earlier have already
            ' been passed to fp_SetSpecificSecurity.
            ClientScript.RegisterStartupScript(Page.GetType, "SaveErrorMessage", "<script language=Javascript>alert('An error occurred while saving the settings. The settings were not saved.'); </script>")
        End Try
    End Sub

    Public Sub fp_ReadForSecurityTab()

        Try

            Dim ctrl As Control
            ctrl = FindControl("pnlMiddle")

            obj = New BQRenneLin_ProjectControl.DL_ProjectControl
            For Each con As Control In ctrl.Controls
                If TypeOf con Is CheckBox Then
                    Dim chk As CheckBox
                    chk = DirectCast(con, CheckBox)
                    If chk Is Nothing Then Continue For


                    Dim ArrAllOptions As String = chk.SkinID.ToString
                    Dim ArrOption As String() = ArrAllOptions.Split(","c)
                    If Session("ProjIdSelecte") <> "" And Not Session("ProjIdSelecte") Is Nothing Then

                        ' The third argument is fixed at 1, and the box is ticked only when the
                        ' call returns True.
                        If obj.fp_GetSpecificSecurity(CType(Session("cnGlobal"), OleDbConnection), CShort(ArrOption(0)), CShort(ArrOption(1)), 1, Session("ProjIdSelecte").ToString) = True Then
                            chk.Checked = True
                        Else
                            chk.Checked = False
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
            ' Both save controls are disabled after a load failure, so a partly loaded panel can't
            ' be posted back as a save.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            ClientScript.RegisterStartupScript(Page.GetType, "LoadErrorMessage", "<script language=Javascript>alert('An error occurred while loading the settings.'); </script>")
        End Try
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/enable_employee_control_for_screens.htm');")
        lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/enable_employee_control_for_screens.htm');")

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        MaintainScrollPositionOnPostBack = False
        ClientScript.RegisterClientScriptBlock(GetType(Project_frmSkipEmployeeControlFor), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' cmdSave_Click never reads sender or e, so passing Nothing is harmless.
        cmdSave_Click(Nothing, Nothing)
    End Sub

    Private Sub fp_GetSecurity(ByVal UID As String)
        ' Six slots, indices 0 to 5, all default to "1" (allowed), and the session flags start
        ' True, so with security off or for SUPERVISOR every right stays granted.
        Dim AllowUPArray() As Byte = New Byte(5) {}
        For intCount As Integer = 0 To AllowUPArray.Length - 1
            AllowUPArray(intCount) = CByte("1")
        Next
        Session("AllowRead_Sec") = True
        Session("AllowUpdate_Sec") = True
        Session("AllowForSelfOnly_Sec") = True
        Try
            If Session("gb_SecurityOn") = True Then
                ' If the user is SUPERVISOR then don't check the security
                If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                    Dim sa_Settings As String = ControlHoursChecker.gf_GetSecuritySettings(28, UID, CType(Session("cnGlobal"), OleDbConnection), True)

                    ' Empty fields become 1. The Replace is repeated because matches don't
                    ' overlap: "|0|||1|" becomes "|0|1||1|" and then "|0|1|1|1|".
                    sa_Settings = sa_Settings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

                    If Left(sa_Settings, 1) = "|" Then
                        ' Drops the leading pipe and the last character, e.g. "|0|1|1|" becomes
                        ' "0|1|1".
                        sa_Settings = Mid(sa_Settings, 2, sa_Settings.Length - 2)
                    End If

                    Dim intUB2 As Short = CShort((Len(Trim(sa_Settings)) - 1))
                    Dim intJ2 As Short
                    ' Digits sit at even positions with pipes between them, so "0|1|1" fills slots
                    ' 0, 1 and 2 with 0, 1 and 1. Fields beyond slot 5 throw, and the empty Catch
                    ' ignores them.
                    For i As Short = 0 To intUB2 Step 2
                        Try
                            AllowUPArray(intJ2) = CByte("1")
                        Catch : End Try
                        Try
                            AllowUPArray(intJ2) = CByte(sa_Settings.Substring(i, 1))
                        Catch : End Try
                        intJ2 += 1S
                    Next

                    'Screen-level Read Permission - Byte 1
                    If AllowUPArray(0) = CByte("0") Then Session("AllowRead_Sec") = False
                    If Session("AllowRead_Sec") = False Then
                        MaintainScrollPositionOnPostBack = False
                        Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
                        Response.End()
                    End If
                    'Screen-level Update Permission - Byte 2
                    If AllowUPArray(1) = CByte("0") Then Session("AllowUpdate_Sec") = False
                    ' A 0 in the fifth slot clears the self-only restriction that cmdSave_Click
                    ' enforces.
                    If AllowUPArray(4) = CByte("0") Then Session("AllowForSelfOnly_Sec") = False
                End If
            End If
        Catch ex As Exception
            ' Any failure while reading settings denies read and update, so the check below ends
            ' the response.
            Session("AllowRead_Sec") = False
            Session("AllowUpdate_Sec") = False
        End Try
        If Session("AllowRead_Sec") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
            Response.End()
        End If
    End Sub
End Class
End Namespace
