Imports System
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.Security
Imports System.Web.Profile

Partial Public Class FolderList
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Casts the request's profile to DefaultProfile; CType throws if the configured profile is of
    ''' another type.
    ''' </summary>
    Protected Overloads ReadOnly Property Profile() As DefaultProfile
        Get
            Return CType(Context.Profile, DefaultProfile)
        End Get
    End Property
    Protected Overloads ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    ''' <summary>
    ''' Runs on every request, postbacks included, so the session values are overwritten each time;
    ''' appending "" turns a missing parameter (Nothing) into an empty string.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Session("srcForm") = Request("frm") & ""
        Session("srcTextBox") = Request("txtBox") & ""
        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""


        ' The flag changes only when the parameter is supplied, otherwise the earlier session
        ' value is kept; text that CBool cannot read, such as "yes", stores False.
        If Request("IsAbsolutePath") <> "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath"))
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If


        ' Absolute mode keeps only the drive of the page's physical folder, e.g. "C:\site\app"
        ' gives "C:", so RootFolder "Reports" becomes "C:\Reports"; otherwise it maps relative to
        ' the page folder.
        If Session("pIsAbsolutePath") = True Then
            Dim tstr As String = Server.MapPath(".")
            tstr = tstr.Substring(0, tstr.IndexOf("\"))
            Session("pRootFolder") = tstr & "\" & Session("pRootFolder")
        Else
            Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
        End If
        ' The pickers browse this site's folder: a root outside it gives way to the site's folder.
        If Not (Path.GetFullPath(CStr(Session("pRootFolder")).Replace("\"c, Path.DirectorySeparatorChar)) & Path.DirectorySeparatorChar).StartsWith(Request.PhysicalApplicationPath, StringComparison.OrdinalIgnoreCase) Then
            ' The separator appended in the check lets the site folder itself, "C:\site", match
            ' "C:\site\"; the fallback drops the trailing separator so later splits on "\" keep a
            ' clean last segment.
            Session("pRootFolder") = Request.PhysicalApplicationPath.TrimEnd("\"c, "/"c)
        End If

        ' Later postbacks rely on the tree kept in view state, filled further by TreeNodePopulate.
        If Page.IsPostBack = False Then
            Call fp_subFillReportGrps(Session("pRootFolder"))
        End If
    End Sub


    ''' <summary>
    ''' The root node's Value is the full physical path and each child's Value is a bare folder
    ''' name, so a descendant's ValuePath is the root path followed by names joined with "/", which
    ''' the handlers below turn back into a physical path.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)

        tv.Nodes.Clear()

        'Loop thru the strReportDir
        'Add a Treenode under strReportDir
        'Search for Childfolders in strReportDir and add a tree node as a childnode for each

        Dim nodeRYT As New TreeNode
        nodeRYT.Value = Session("pRootFolder")
        ' Text is HTML-encoded because the TreeView renders node text as markup; Value stays raw
        ' for path building.
        nodeRYT.Text = HttpUtility.HtmlEncode(CStr(Session("pRootFolder")))
        nodeRYT.SelectAction = TreeNodeSelectAction.SelectExpand
        tv.Nodes.Add(nodeRYT)


        Try
            For Each s As String In Directory.GetDirectories(strReportDir)
                Dim tmpNd As New TreeNode
                tmpNd.SelectAction = TreeNodeSelectAction.SelectExpand
                ' Keeps the part after the last backslash, e.g. "C:\site\Reports\2020" gives
                ' "2020".
                tmpNd.Text = s.Substring(s.LastIndexOf("\") + 1, s.Length - (s.LastIndexOf("\") + 1))
                tmpNd.Value = s.Substring(s.LastIndexOf("\") + 1, s.Length - (s.LastIndexOf("\") + 1))
                tmpNd.Expanded = False
                ' Expanding the node raises tv_TreeNodePopulate instead of listing the whole tree
                ' now.
                tmpNd.PopulateOnDemand = True
                nodeRYT.ChildNodes.Add(tmpNd)

            Next
        Catch ex As Exception
            ' A failure such as a missing or unreadable folder shows as an unselectable node
            ' carrying the message.
            Dim errNd As New TreeNode(HttpUtility.HtmlEncode(ex.Message))
            errNd.SelectAction = TreeNodeSelectAction.None
            nodeRYT.ChildNodes.Add(errNd)
        End Try



    End Sub

    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles tv.SelectedNodeChanged
        Dim n As TreeNode = tv.SelectedNode
        Dim tPath As String

        If Session("pIsAbsolutePath") = True Then
            ' "C:\site\Reports/2020/Jan" becomes "C:\site\Reports\2020\Jan"; the second Replace
            ' collapses doubled backslashes.
            tPath = n.ValuePath
            tPath = tPath.Replace("/", "\")
            tPath = tPath.Replace("\\", "\")
            tPath = HttpUtility.JavaScriptStringEncode(tPath)
            ' Passes the JavaScript-encoded path and target textbox name to the page's updateWin
            ' script, then closes the window.
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & tPath & "','" & HttpUtility.JavaScriptStringEncode(CStr(Session("srcTextBox"))) & "');window.close(); </script>")
        Else
            tPath = n.ValuePath
            ' Relative mode strips the root's physical prefix, then its first segment:
            ' "C:\site\Reports/2020/Jan" gives "Reports/2020/Jan", then "2020/Jan", then
            ' "2020\Jan". Selecting the root itself yields "Reports", since IndexOf returns -1 and
            ' Substring(0) keeps it all.
            tPath = tPath.Substring(tPath.LastIndexOf("\") + 1)
            tPath = tPath.Substring(tPath.IndexOf("/") + 1)
            tPath = tPath.Replace("/", "\")
            tPath = HttpUtility.JavaScriptStringEncode(tPath)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & tPath & "','" & HttpUtility.JavaScriptStringEncode(CStr(Session("srcTextBox"))) & "');window.close(); </script>")
        End If

    End Sub

    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles tv.TreeNodePopulate
        Try
            Dim pnode As New TreeNode
            Dim tPath As String
            pnode = e.Node

            ' Both branches rebuild the same physical path. Mode "File" lists matching files
            ' first, then subfolders. Mode "Folder" lists subfolders only. Any other mode adds no
            ' children.
            If Session("pSelMode") = "File" Then

                If Session("pIsAbsolutePath") = False Then
                    tPath = e.Node.ValuePath
                    tPath = tPath.Replace("/", "\")
                    tPath = tPath.Replace("\\", "\")
                Else
                    tPath = e.Node.ValuePath
                    tPath = tPath.Replace("/", "\")
                    tPath = tPath.Replace("\\", "\")
                End If

                ' A path that no longer exists simply adds no children.
                If Directory.Exists(tPath) = True Then
                    Dim sf As String

                    For Each sf In Directory.GetFiles(tPath & "\", "*." & Session("pFileType"))
                        Dim tmpNd As New TreeNode
                        tmpNd.SelectAction = TreeNodeSelectAction.Select
                        tmpNd.Text = Path.GetFileName(sf)
                        tmpNd.Value = Path.GetFileName(sf)
                        pnode.ChildNodes.Add(tmpNd)
                    Next

                    For Each sf In Directory.GetDirectories(tPath)
                        Dim tmpNd As New TreeNode
                        ' In File mode subfolders use Select, so clicking one chooses it and
                        ' returns its path; it opens only through its expand icon.
                        tmpNd.SelectAction = TreeNodeSelectAction.Select
                        tmpNd.Text = Path.GetFileName(sf)
                        tmpNd.Value = Path.GetFileName(sf)
                        tmpNd.PopulateOnDemand = True
                        pnode.ChildNodes.Add(tmpNd)
                    Next
                End If
            ElseIf Session("pSelMode") = "Folder" Then
                tPath = e.Node.ValuePath
                tPath = tPath.Replace("/", "\")
                tPath = tPath.Replace("\\", "\")

                If Directory.Exists(tPath) = True Then
                    For Each sf As String In Directory.GetDirectories(tPath)
                        Dim tmpNd As New TreeNode
                        tmpNd.SelectAction = TreeNodeSelectAction.SelectExpand
                        tmpNd.Text = Path.GetFileName(sf)
                        tmpNd.Value = Path.GetFileName(sf)
                        tmpNd.PopulateOnDemand = True
                        pnode.ChildNodes.Add(tmpNd)
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors appear as an unselectable child under the node being expanded.
            Dim errNd As New TreeNode(HttpUtility.HtmlEncode(ex.Message))
            errNd.SelectAction = TreeNodeSelectAction.None
            e.Node.ChildNodes.Add(errNd)
        End Try
    End Sub

End Class
