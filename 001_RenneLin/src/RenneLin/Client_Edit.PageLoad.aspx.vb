' Loads the client edit page. Page_Load first ends the response unless the stored session ID
' matches the current one and client permission is set. On the first request it then reads
' settings and custom field types and either loads the client named in the query string or starts
' a new one. On every request it runs the general and details loaders. fp_ClientGeneralLoad sets
' focus from a hidden field, locks or unlocks the ID box by mode, and rebuilds the project list,
' which it stores in session for later use.
Imports VB = Microsoft.VisualBasic
Imports System.Web.HttpServerUtility
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls.CheckBox


Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

    'For postback event handling (tab state)
    'Shows the current panel

    'Web Form Designer generated code
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        'Put user code to initialize the page here
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' A second gate: without client rights the user gets only the permission message.
        If Session("MainSecurity_CLIENT") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Me.Page.Title = Session("Client_CustomLabel")
        txtDecPlaces.Value = Session("No_Decimals") 'Pass # of decimals to javascript for numeric functions

        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then
            gf_GetClientSecurity(Session("gs_UserID"), Me)
            ' For example, i = 3 queries cFieldName 'Other3' and stores the result under the
            ' session key Other3Type.
            For i As Integer = 1 To 5
                Session("Other" & i & "Type") = gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='Client' and cFieldName='Other" & i & "'", Session("cnGlobal"))
            Next

            fp_ImplementClientSecurity()

            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"))

            chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_CLIENT", "0", True, Session("gs_UserID").ToUpper)

            Session("fs_ClieLastSortOrder") = "ASC"

            If Session("Client_CustomLabel") & "" <> "" Then
            End If
            If Session("CompanyCustomLabel") & "" <> "" Then
            End If

            ' The clause is kept in session for later grid queries; with the default setting it is
            ' "ORDER BY Client.ClientID".
            Session("fs_ClieOrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "CLIENT_GRID_SORTFLD", "Client.ClientID", True, Session("gs_UserID").ToUpper)
            fp_HideShowControls()

            gp_FillDateDropdowns(cmbMonth, cmbDay, cmbYear)

            ' A ClientID in the query string opens that client, and pRowindex, when present, is
            ' parsed as an integer into ViewState; otherwise the page starts in new mode with the
            ' New controls disabled.
            If Request.QueryString("ClientID") <> Nothing Then
                If Request.Params("pRowindex") <> Nothing Then
                    ViewState("rowIndex") = Integer.Parse(Request.Params("pRowindex"))
                End If

                gridClient_EitIndexChanged("")
                ' Value 3 makes fp_ClientGeneralLoad focus the company box on this first load.
                hdnClientViewFocus.Value = 3
            Else
                fp_ClickNew()
                Session("cClientID") = ""
                cmdNew.Enabled = False
                lnkNew.Enabled = False
            End If

            fp_ClientAccountsLoad()
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            Dim file_count As Integer
            ' The returned text becomes the tooltip of both attach-file controls.
            Dim Result As String = gf_GetLinkFilesCount(FileAttachmentEntryType.Client, txtCliID.Text.Trim, file_count)
            cmdLinkFile.ToolTip = Result
            lnkAttachFiles.ToolTip = Result

        Else
            If Session("NewCCloneID") <> "" Then
            End If

        End If

        Session("MainImageCover") = True

        fp_ClientGeneralLoad()

        fp_ClientDetailsLoad()

        ' This runs after the loaders, so in New mode update and contact stay disabled whatever
        ' the security steps set.
        If (Session("ClientMode") & "") = "New" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdContact.Enabled = False
            LnkContact.Enabled = False
        End If
    End Sub

    Private Sub fp_ClientGeneralLoad()
        ' The posted hidden field is absent on the first load, so focus follows the server value;
        ' on postbacks the posted value decides, and 2 focuses the federal ID box.
        If Request.Form("hdnClientViewFocus") Is Nothing Then
            If hdnClientViewFocus.Value = 3 Then
                txtCliCo.Focus()
            Else
                txtCliID.Focus()
            End If

        Else

            If Request.Form("hdnClientViewFocus") = 1 Then
            End If

            If Request.Form("hdnClientViewFocus") = 2 Then
                txtCliFedId.Focus()
            End If
        End If

        Try
            ' The client ID box is editable only in New mode and locked in Edit mode.
            If Session("ClientMode") & "" = "Edit" Then
                txtCliID.Enabled = False
            ElseIf Session("ClientMode") & "" = "New" Then
                txtCliID.Enabled = True
            End If
        Catch ex As Exception

        End Try

        ' Security, settings and labels are applied once; the project list and show/hide logic
        ' rerun on every request.
        If Not Page.IsPostBack Then
            fp_ImplementClientSecurityClientGeneral()
            fp_MacSettingsClientGeneral()
            fp_DisplayCustomLabelsClientGeneral()
        End If
        fp_FillProjectID()
        fp_FillClientManager()
        fp_HideShowControlsClientGeneral()
    End Sub

    Private Sub fp_ImplementClientSecurityClientGeneral()
        cmdUpdate.Enabled = Session("AllowUpdate_Client")
        lnkUpdate.Enabled = Session("AllowUpdate_Client")
        chkAutoAdd.Enabled = Session("AllowAutoAddProject")
        txtcProjectID.Enabled = Session("AllowAutoAddProject")
        txtProjCode.Enabled = Session("AllowAutoAddProject")
        txtProjPhase.Enabled = Session("AllowAutoAddProject")
        ' New mode overrides the update permission set just above.
        If (Session("ClientMode") & "") = "New" Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
    End Sub

    Private Sub fp_FillProjectID()
        Try
            Dim ls_str As String
            ' Builds the display text "ProjectID |. ProjectName" with + and coalesce for SQL
            ' Server or with & for other providers; project P1 named Roof gives "P1 |. Roof".
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_str = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                ls_str = "SELECT  ProjectID & "" |. "" & ProjectName  as ID "
            End If
            ls_str += " FROM Project "

            ' Limits the list to projects linked to the user in EmployeeControl with ControlType
            ' 1, unless the skip flag is set, security is off, or the user is SUPERVISOR; quotes
            ' in the user ID are doubled.
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_str += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE " & " ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(Session("gs_UserID") & "", "'", "''") & "') EC "
                ls_str += " ON Project.ProjectID = EC.ControlID "
            End If

            ls_str += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "
            Dim lcFilters As String = gf_GetSettings(Session("cnGlobal"), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
            ' One trailing comma is trimmed, so "A,B," becomes "A,B" before it goes into the IN
            ' list.
            If lcFilters.EndsWith(",") Then
                lcFilters = lcFilters.Substring(0, lcFilters.Length - 1)
            End If
            ' The filter applies only when the box is checked and the trimmed list is not empty.
            If chkFilters.Checked = True AndAlso lcFilters <> "" Then
                ls_str &= "AND ProjectID IN(" & lcFilters & ") "
            End If

            ls_str += " ORDER BY ProjectID;"

            Dim lds_DsProjName As DataTable
            ' The MaximumRecords session value is passed to gf_GetDataTable with the query.
            lds_DsProjName = gf_GetDataTable(Session("CnGlobal"), ls_str, , , Session("MaximumRecords"))
            Session("cProjectTableAjax") = lds_DsProjName

        Catch ex As Exception
            ' On any failure the session table is set to Nothing and the error is traced.
            Session("cProjectTableAjax") = Nothing
            System.Diagnostics.Trace.TraceError("fp_FillProjectID: " & ex.ToString())

        Finally


        End Try
    End Sub
End Class
End Namespace
