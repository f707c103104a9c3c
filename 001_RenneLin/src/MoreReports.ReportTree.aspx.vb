' Serves a report-selection page that shows the folders under the site's Reports directory as a
' tree and lists each folder's .rpt files only when that folder is expanded. Page_Load checks the
' session and the module permission on every request. On the first load it builds the folder tree,
' converts the user's stored rights into session flags and sets up the two date ranges. Selecting
' a file node stores its path relative to Reports and hands it to the filter and reset routines.
' Each handler reassigns gs_ReportDir from the server path before using it.
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports Microsoft.VisualBasic
Imports RenneLin
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' When Session("ID") differs from the current session ID, the expiry message is written
        ' and the response ends, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then MaintainScrollPositionOnPostBack = False : Response.Write(gs_SessionExpireMessage) : Response.End()
        If Session("MainSecurity_MOREREPORTS") = False Then MaintainScrollPositionOnPostBack = False : Response.Write(gs_SecurityPermissionMessage) : Response.End()


        gs_ReportDir = Server.MapPath("..\Reports")
        If Not Page.IsPostBack Then
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/reports/report_selection.htm','false')")
            fp_subFillReportGrps(gs_ReportDir)
            fp_MoreReportSecurity(Session("gs_UserID"))
            'Added support for Canadian date format

            gp_SetDDmonthDDdayLocation(ddFromMonth1, ddFromDay1)
            gp_SetDDmonthDDdayLocation(ddToMonth1, ddToDay1)

            gp_SetDDmonthDDdayLocation(ddFromMonth2, ddFromDay2)
            gp_SetDDmonthDDdayLocation(ddToMonth2, ddToDay2)
            gp_MessageAlert(2, Page, False)
        Else
            ' Set only on postbacks, so this field tells a postback apart from the first load.
            postback.Value = 1
        End If
    End Sub
    ''' <summary>
    ''' Starts by granting all four rights and setting all 16 permission slots to 1. Stored settings
    ''' replace them only when security is on and the user is not SUPERVISOR.
    ''' </summary>
    Private Sub fp_MoreReportSecurity(ByVal UID As String)
        Dim Permissions(15) As Byte
        Dim StrPermission As String
        Dim intCount As Int16
        Dim Pos As Int16
        Try
            Session("AllowToUse_MoreReport") = True
            Session("AllowUpdate_MoreReport") = True
            Session("AllowDelete_MoreReport") = True
            Session("AllowAddNew_MoreReport") = True

            For intCount = 0 To Permissions.Length - 1
                Permissions(intCount) = "1"
            Next
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then

                StrPermission = gf_GetSecuritySettings(19, UID, Session("cnGlobal"), True)

                ' Empty fields between pipes default to 1. One pass leaves a gap behind, because
                ' Replace does not match overlapping text: "|0|||1|" becomes "|0|1||1|" after the
                ' first pass and "|0|1|1|1|" after the second.
                StrPermission = (StrPermission.Replace("||", "|1|")).Replace("||", "|1|").Replace("||", "|1|")

                If Microsoft.VisualBasic.Left(StrPermission, 1) = "|" Then
                    ' Drops the first and last characters, so "|0|1|1|" becomes "0|1|1".
                    StrPermission = Mid(StrPermission, 2, StrPermission.Length - 2)
                End If
                ' Stepping by 2 reads only the single-character values between the separators, so
                ' "0|1|1" sets slot 0 to 0 and slots 1 and 2 to 1.
                For intCount = 0 To Microsoft.VisualBasic.Len(Trim(StrPermission)) - 1 Step 2
                    Try
                        ' Each slot is reset to 1 before it is read. If Pos passes 15 or a value
                        ' is not a digit, the exception is swallowed and the slot keeps 1.
                        Permissions(Pos) = "1"
                    Catch
                    End Try
                    Try
                        Permissions(Pos) = StrPermission.Substring(intCount, 1)
                    Catch
                    End Try
                    Pos = Pos + 1
                Next
                If Permissions(0) = 0 Then Session("AllowToUse_MoreReport") = False
                ' Response.End raises a thread abort, so the outer Catch also runs before the
                ' request stops and clears every flag.
                If Session("AllowToUse_MoreReport") = False Then MaintainScrollPositionOnPostBack = False : Response.Write(gs_SecurityPermissionMessage) : Response.End()
                If Permissions(1) = 0 Then Session("AllowUpdate_MoreReport") = False
                If Permissions(2) = 0 Then Session("AllowDelete_MoreReport") = False
                If Permissions(3) = 0 Then Session("AllowAddNew_MoreReport") = False
            End If
            Try
                ' With fewer than 5 paid users, employee control is skipped whatever slot 4 holds.
                ' When security is off, slot 4 stays 1, so control is skipped then as well.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("fb_SkipEmployeeControl") = True
                Else
                    If Permissions(4) = 1 Then
                        Session("fb_SkipEmployeeControl") = True
                    Else
                        Session("fb_SkipEmployeeControl") = False
                    End If
                End If
            Catch
                ' Any failure here leaves employee control skipped.
                Session("fb_SkipEmployeeControl") = True
            End Try
        Catch ex As Exception
            ' A failure in the security lookup or parsing leaves the rights denied and employee control on.
            Session("AllowToUse_MoreReport") = False
            Session("AllowUpdate_MoreReport") = False
            Session("AllowDelete_MoreReport") = False
            Session("AllowAddNew_MoreReport") = False
            Session("fb_SkipEmployeeControl") = False
        End Try
    End Sub
    ''' <summary>
    ''' Adds a "Reports" root with one child per subdirectory, skipping names that end in INVOICES,
    ''' in any letter case. Children load on demand through tv_TreeNodePopulate. Any error, such as
    ''' a missing directory, is swallowed and leaves the nodes added so far.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)
        Dim strDirs As String()
        Dim subDir As String
        Try
            gs_ReportDir = Server.MapPath("..\Reports")
            tv.Nodes.Clear()
            Dim node As New TreeNode

            node.Text = "Reports"
            node.SelectAction = TreeNodeSelectAction.SelectExpand
            tv.Nodes.Add(node)

            strDirs = System.IO.Directory.GetDirectories(strReportDir)
            For Each subDir In strDirs
                Dim SubGrp As New TreeNode
                If subDir.ToUpper.EndsWith("INVOICES") = False Then
                    SubGrp.SelectAction = TreeNodeSelectAction.SelectExpand
                    ' The text and value are the last path segment, so "...\Reports\Sales" gives
                    ' "Sales". That value is appended to the report directory when the folder is
                    ' populated, and it also forms the node's ValuePath.
                    SubGrp.Text = subDir.Substring(subDir.LastIndexOf(Path.DirectorySeparatorChar) + 1, subDir.Length - (subDir.LastIndexOf(Path.DirectorySeparatorChar) + 1))
                    SubGrp.Value = subDir.Substring(subDir.LastIndexOf(Path.DirectorySeparatorChar) + 1, subDir.Length - (subDir.LastIndexOf(Path.DirectorySeparatorChar) + 1))

                    SubGrp.Expanded = False
                    SubGrp.PopulateOnDemand = True
                    node.ChildNodes.Add(SubGrp)
                End If
            Next subDir
        Catch ex As Exception

        End Try
    End Sub
    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tv.SelectedNodeChanged
        Dim NodeThatIsSelected, NodePath As String
        Dim tn As TreeNode
        gs_ReportDir = Server.MapPath("..\Reports")
        tn = tv.SelectedNode
        NodeThatIsSelected = tn.ValuePath
        ' The root's value path is just "Reports" and is ignored, as are the folders (SelectExpand).
        ' "Reports/Sales/x.rpt" becomes "\Sales\x.rpt".
        If NodeThatIsSelected.IndexOf("/") >= 0 AndAlso tn.SelectAction = TreeNodeSelectAction.Select Then
            NodePath = NodeThatIsSelected.Substring(NodeThatIsSelected.IndexOf("/"))
            NodePath = NodePath.Replace("/", "\")
            ' Selecting the report that is already current does not reload its filters or reset
            ' the form.
            If Session("LastSelectedReport") = NodePath Then
                Exit Sub
            End If
            lblReportName.Text = NodePath
            Session("LastSelectedReport") = NodePath
            fp_GetFilterListNET()
            fp_ResetAll()
        End If
    End Sub
    ''' <summary>
    ''' Lists the .rpt files of one folder as leaf nodes with the Select action, which is the action
    ''' tv_SelectedNodeChanged requires. Subfolders are not listed, and errors are swallowed.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles tv.TreeNodePopulate
        gs_ReportDir = Server.MapPath("..\Reports")
        Try
            Dim rptDir As String
            Dim childNode As TreeNode
            Dim TP As New TreeNode
            TP = e.Node
            ' For example, a node value of "Sales" gives "<ReportDir>\Sales".
            rptDir = gs_ReportDir + "\" + e.Node.Value
            If Directory.Exists(rptDir) Then
                Dim files As String()
                files = Directory.GetFiles(rptDir + "\", "*.rpt")
                For Each rptFile As String In files
                    childNode = New TreeNode
                    childNode.SelectAction = TreeNodeSelectAction.Select
                    childNode.Text = Path.GetFileName(rptFile)
                    childNode.Value = Path.GetFileName(rptFile)
                    ' Template files are left out of the list.
                    If childNode.Value.ToUpper = "TEMPLATE.RPT" Then Continue For
                    childNode.PopulateOnDemand = False
                    TP.ChildNodes.Add(childNode)
                Next rptFile
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
