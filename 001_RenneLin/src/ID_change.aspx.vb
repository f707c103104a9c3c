' Lets a user change an ID of a chosen kind or merge it into another, with the kind picked from
' the SelectIDtoChange list. Page_Load stops expired sessions, then sets confirm prompts on the
' save controls to match the merge checkbox. On first load only, it disables the ID kinds the user
' may not touch and applies custom labels. Focus is placed on every request by how far the form is
' filled. PreRender adds suggestion-list handlers to the old ID box, and to the merge ID box when
' that box is visible.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    Protected WithEvents confirmstatus As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdSave As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdClose As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkClose As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlTop As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label2 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents Label3 As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtNewID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents chkMerge As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents pnlMiddle As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim ls_msg As String
    Dim fs_SQL As String
    Dim f_dsCommon As New DataSet
    Dim sBQTableName As String

    Public Sub New()
    End Sub

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

#End Region

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' A stored session ID that differs from the current session means the session expired;
        ' Response.End stops the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then MaintainScrollPositionOnPostBack = False : Response.Write(gs_SessionExpireMessage) : Response.End()

        ' Runs on postbacks too, because the prompt text and the target field it checks depend on
        ' chkMerge's state in the posted form.
        fp_setControlAttributes()
        ' Security and labels are set only on the first load; postbacks keep the list as it was
        ' rendered.
        If Not Page.IsPostBack Then
            fp_SetSecurity()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/settings/change_merge_id.htm',false)")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/settings/change_merge_id.htm',false)")
            fp_SetCustomLabels()
        End If
        fp_SetFocus()
    End Sub

    ''' <summary>
    ''' Picks the first empty step in order. With merge checked, old ID "A" and the merge box empty,
    ''' the first test fails and the second focuses CmbMergeID. With merge unchecked and old ID "A",
    ''' only the last branch holds, so txtNewID gets focus. With merge unchecked and both boxes
    ''' filled, focus still goes to txtNewID, not to cmdSave.
    ''' </summary>
    Private Sub fp_SetFocus()
        If txtOldID.Text <> "" And CmbMergeID.Text <> "" And chkMerge.Checked = True Then
            cmdSave.Focus()
        ElseIf chkMerge.Checked = True And txtOldID.Text <> "" Then
            CmbMergeID.Focus()
        ElseIf txtOldID.Text = "" Then
            txtOldID.Focus()
        ElseIf txtOldID.Text <> "" Then
            txtNewID.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Both save controls get the same script. When the old ID and the target box both have values,
    ''' the click goes on only if the user accepts the prompt. The target box is CmbMergeID when
    ''' merging and txtNewID otherwise. If either box is empty, no prompt appears.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        If chkMerge.Checked Then
            cmdSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('CmbMergeID').value!='') {return confirm('Are you sure you want to merge this ID?Since this process makes major changes in the database, make sure everyone else logs out and you close all other RenneLin2010 screens before proceeding.');return false;}")
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('CmbMergeID').value!='') {return confirm('Are you sure you want to merge this ID?Since this process makes major changes in the database, make sure everyone else logs out and you close all other RenneLin2010 screens before proceeding.');return false;}")
        Else
            cmdSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('txtNewID').value!='') {return confirm('Are you sure you want to change this ID?Since this process makes major changes in the database, make sure everyone else logs out and you close all other RenneLin2010 screens before proceeding.');return false;}")
            lnkSave.Attributes.Add("onclick", "javascript:if(document.getElementById('txtOldID').value && document.getElementById('txtNewID').value!='') {return confirm('Are you sure you want to change this ID?Since this process makes major changes in the database, make sure everyone else logs out and you close all other RenneLin2010 screens before proceeding.');return false;}")
        End If
    End Sub
    ''' <summary>
    ''' Each block disables one list item when the matching session flag is False or the single
    ''' security setting check fails, and counts it. The list must have at least ten items in this
    ''' index order: 0 Client, 1 Activity, 2 Employee, 3 SFS, 4 Budget, 5 Project, 6 Expense, 7
    ''' Vendor, 8 EFS, 9 Estimate.
    ''' </summary>
    Private Sub fp_SetSecurity()
        Dim iFSCount As Integer = 0
        ' Or does not short-circuit, so gf_GetSingleSecuritySetting is called even when the
        ' session flag is already False.
        If Session("MainSecurity_AC") = False Or (Not gf_GetSingleSecuritySetting(1, 1, 12)) Then
            SelectIDtoChange.Items(1).Enabled = False '--Activity ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_CLIENT") = False Or (Not gf_GetSingleSecuritySetting(6, 1, 16)) Then
            SelectIDtoChange.Items(0).Enabled = False '--Client ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_PROJECT") = False Or (Not gf_GetSingleSecuritySetting(16, 1, 16)) Then
            SelectIDtoChange.Items(5).Enabled = False
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_EC") = False Or (Not gf_GetSingleSecuritySetting(21, 1, 12)) Then
            SelectIDtoChange.Items(6).Enabled = False '--Expense ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_EMPLOYEE") = False Or (Not gf_GetSingleSecuritySetting(9, 1, 13)) Then
            SelectIDtoChange.Items(2).Enabled = False '--Employee ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_Vendor") = False Or (Not gf_GetSingleSecuritySetting(29, 1, 15)) Then
            SelectIDtoChange.Items(7).Enabled = False '--Vendor ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_SFS") = False Or (Not gf_GetSingleSecuritySetting(11, 1, 8)) Then
            SelectIDtoChange.Items(3).Enabled = False '--SFS ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_EFS") = False Or (Not gf_GetSingleSecuritySetting(10, 1, 8)) Then
            SelectIDtoChange.Items(8).Enabled = False '--EFS ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_BUDGET") = False Or (Not gf_GetSingleSecuritySetting(5, 1, 10)) Then
            SelectIDtoChange.Items(4).Enabled = False '--Budget ID
            iFSCount = iFSCount + 1
        End If
        If Session("MainSecurity_ESTIMATE") = False Or (Not gf_GetSingleSecuritySetting(33, 1, 10)) Then
            SelectIDtoChange.Items(9).Enabled = False '--Estimate ID
            iFSCount = iFSCount + 1
        End If
        ' Ten disabled items means every ID kind is blocked, so the permission message is written
        ' and the request ends.
        If iFSCount = 10 Then MaintainScrollPositionOnPostBack = False : Response.Write(gs_SecurityPermissionMessage) : Response.End()
    End Sub
    ''' <summary>
    ''' A missing session key leaves the item's text as it is. For Employee, Vendor, Budget,
    ''' Estimate, Activity and Expense, a blank label resets the text to the default name. For
    ''' Client and Project, only a non-blank label changes the text.
    ''' </summary>
    Private Sub fp_SetCustomLabels()
        ' AndAlso keeps Trim from being called when the session value is Nothing.
        If (Not Session("Client_CustomLabel") Is Nothing) AndAlso (Not Session("Client_CustomLabel").Trim = "") Then
            SelectIDtoChange.Items(0).Text = Session("Client_CustomLabel") & " ID"
        End If
        If (Not Session("gs_Employee_CusLabels_0") Is Nothing) Then
            If Not Session("gs_Employee_CusLabels_0").Trim = "" Then
                SelectIDtoChange.Items(2).Text = Session("gs_Employee_CusLabels_0") & " ID"
            Else
                SelectIDtoChange.Items(2).Text = "Employee ID"
            End If
        End If
        If (Not Session("VNDRCustonLabel") Is Nothing) Then
            If Not Session("VNDRCustonLabel").Trim = "" Then
                SelectIDtoChange.Items(7).Text = Session("VNDRCustonLabel") & " ID"
            Else
                SelectIDtoChange.Items(7).Text = "Vendor ID"
            End If
        End If
        If (Not Session("gs_Project_CusLabels_0") Is Nothing) AndAlso Not Session("gs_Project_CusLabels_0").Trim = "" Then
            SelectIDtoChange.Items(5).Text = Session("gs_Project_CusLabels_0") & " ID"
        End If
        If (Not Session("Budget_CustomLabel") Is Nothing) Then
            If Not Session("Budget_CustomLabel").Trim = "" Then
                SelectIDtoChange.Items(4).Text = Session("Budget_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(4).Text = "Budget ID"
            End If
        End If
        If (Not Session("Estimate_CustomLabel") Is Nothing) Then
            If Not Session("Estimate_CustomLabel").Trim = "" Then
                SelectIDtoChange.Items(9).Text = Session("Estimate_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(9).Text = "Estimate ID"
            End If
        End If
        If (Not Session("Activity_CustomLabel") Is Nothing) Then
            If Not Session("Activity_CustomLabel").Trim = "" Then
                SelectIDtoChange.Items(1).Text = Session("Activity_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(1).Text = "Activity ID"
            End If
        End If
        If (Not Session("EC_CustomLabel") Is Nothing) Then
            If Not Session("EC_CustomLabel").Trim = "" Then
                SelectIDtoChange.Items(6).Text = Session("EC_CustomLabel") & " ID"
            Else
                SelectIDtoChange.Items(6).Text = "Expense ID"
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs on every request so the handlers are present in each render. On keyup, a value
    ''' containing "[" is cleared before GetItems looks up matches into SelectedID. On blur, the
    ''' lstMatch list is hidden.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        txtOldID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedID',true)")
        ' Turning off browser autocomplete keeps the browser's own suggestions from covering the
        ' lstMatch list.
        txtOldID.Attributes.Add("autocomplete", "off")
        txtOldID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtOldID')")
        ' The merge box gets the same handlers, sharing SelectedID and lstMatch, but only when it
        ' is visible.
        If CmbMergeID.Visible Then
            CmbMergeID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItems(this,event,'SelectedID',true)")
            CmbMergeID.Attributes.Add("autocomplete", "off")
            CmbMergeID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','CmbMergeID')")
        End If
    End Sub
End Class
