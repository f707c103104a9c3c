Imports System
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class FolderList
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Concatenating with "" turns a missing query value into an empty string. These session
        ' values are what the populate and selection handlers read on later postbacks.
        Session("srcForm") = Request("frm") & ""
        Session("srcTextBox") = Request("txtBox") & ""
        Session("pRootFolder") = Request("RootFolder") & ""
        Session("pFileType") = Request("FileType") & ""
        Session("pSelMode") = Request("SelMode") & ""
        Session("pSelFolder") = Request("SelFolder") & ""
        ' IsAbsolutePath is only updated when the request supplies it, so otherwise the session's
        ' earlier value stays in force. A value CBool cannot parse falls back to False.
        If Request("IsAbsolutePath") <> "" Then
            Try
                Session("pIsAbsolutePath") = CBool(Request("IsAbsolutePath"))
            Catch ex As Exception
                Session("pIsAbsolutePath") = False
            End Try
        End If

        'RootFolder
        If Session("pIsAbsolutePath") = True Then
            ' Absolute mode anchors the root at the drive of the page's physical folder. For
            ' example, "C:\site" gives root "C:\" trimmed to "C:", and RootFolder "site\Reports"
            ' then becomes "C:\site\Reports".
            Dim strTempRT As String = Server.MapPath(".")
            strTempRT = Path.GetPathRoot(strTempRT).TrimEnd("\"c, "/"c)

            Session("pRootFolder") = Path.Combine(strTempRT & Path.DirectorySeparatorChar, Session("pRootFolder"))
        Else
            ' Relative mode resolves the root against the physical folder of this page.
            Session("pRootFolder") = Server.MapPath(".\" & Session("pRootFolder"))
        End If
        ' The pickers browse this site's folder: a root outside it gives way to the site's folder.
        If Not (Path.GetFullPath(CStr(Session("pRootFolder")).Replace("\"c, Path.DirectorySeparatorChar)) & Path.DirectorySeparatorChar).StartsWith(Request.PhysicalApplicationPath, StringComparison.OrdinalIgnoreCase) Then
            Session("pRootFolder") = Request.PhysicalApplicationPath.TrimEnd("\"c, "/"c)
        End If

        ' The tree is only built on the first request. Postbacks rely on the TreeView's view
        ' state.
        If Not Page.IsPostBack Then
            'Set bg ReportGroups
            fp_subFillReportGrps(CStr(Session("pRootFolder")))

            If Session("pSelFolder") <> "" Then
                Try
                    ' The drive part of the root, up to its first backslash, is joined with
                    ' SelFolder and compared with node ValuePaths. A missing backslash makes
                    ' Substring throw, and no match leaves Select called on Nothing. Both
                    ' exceptions are caught and the tree stays unselected.
                    GetNode((Session("pRootFolder").Substring(0, Session("pRootFolder").IndexOf("\")) & "\" & Session("pSelFolder")), tv.Nodes).Select()
                Catch ex As Exception

                Finally

                End Try
            End If

        End If
    End Sub

    ''' <summary>
    ''' Depth-first search by ValuePath. Each visited node is expanded, and branches without the
    ''' match are collapsed again. Returning before CollapseAll leaves the matched node's ancestors
    ''' open.
    ''' </summary>
    Private Function GetNode(text As String, parentCollection As TreeNodeCollection) As TreeNode
        For Each tempNode As TreeNode In parentCollection
            tempNode.Expand()

            If tempNode.ValuePath = text Then
                Return tempNode
            Else
                If tempNode.ChildNodes.Count > 0 Then
                    Dim rtnVal = GetNode(text, tempNode.ChildNodes)
                    If rtnVal IsNot Nothing Then
                        Return rtnVal
                    End If
                End If
            End If

            tempNode.CollapseAll()
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a single root node for the resolved root folder. Each immediate subfolder becomes a
    ''' collapsed child whose contents are filled later by tv_TreeNodePopulate.
    ''' </summary>
    Private Sub fp_subFillReportGrps(ByVal strReportDir As String)

        tv.Nodes.Clear()

        Dim root0 As New TreeNode

        ' Value is left unset, so the root's ValuePath starts with the full root path. Both
        ' handlers below depend on this to rebuild a disk path from a node.
        root0.Text = Session("pRootFolder")
        root0.SelectAction = TreeNodeSelectAction.SelectExpand

        tv.Nodes.Add(root0)

        Try
            Dim groupfolders As String() = System.IO.Directory.GetDirectories(strReportDir)

            For Each grp As String In groupfolders
                Dim group0 As New TreeNode()
                group0.SelectAction = TreeNodeSelectAction.SelectExpand
                group0.Text = System.IO.Path.GetFileName(grp)
                group0.Value = System.IO.Path.GetFileName(grp)
                group0.Expanded = False
                group0.PopulateOnDemand = True
                root0.ChildNodes.Add(group0)
            Next
        Catch ex As Exception
            ' A directory read failure appears as an unselectable child showing the encoded
            ' message, not as a page error.
            Dim errNd As New TreeNode(HttpUtility.HtmlEncode(ex.Message))
            errNd.SelectAction = TreeNodeSelectAction.None
            root0.ChildNodes.Add(errNd)
        End Try

    End Sub

    Protected Sub tv_PreRender(sender As Object, e As EventArgs) Handles tv.PreRender

    End Sub

    ''' <summary>
    ''' Turns the chosen node into a path. It then emits a script that passes that path and the
    ''' target textbox name to updateWin and closes the window.
    ''' </summary>
    Protected Sub tv_SelectedNodeChanged(sender As Object, e As EventArgs) Handles tv.SelectedNodeChanged
        Dim inode As TreeNode = tv.SelectedNode

        If Session("pIsAbsolutePath") = True Then
            Dim nFn As String = inode.ValuePath

            ' ValuePath joins levels with "/". For example, root "C:\" gives "C:\/Sales", which
            ' becomes "C:\\Sales" and then "C:\Sales".
            nFn = nFn.Replace("/", "\")
            nFn = nFn.Replace("\\", "\")
            ' Encoding keeps quotes and backslashes in the path inside the single-quoted script
            ' literal.
            nFn = HttpUtility.JavaScriptStringEncode(nFn)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & nFn & "','" & HttpUtility.JavaScriptStringEncode(CStr(Session("srcTextBox"))) & "');window.close(); </script>")
        Else
            Dim nFn As String = inode.ValuePath

            ' Strips the root's parent folder, then the root name. Root "C:\site\Reports" and
            ' ValuePath "C:\site\Reports/Sales/2020" give "Reports/Sales/2020", then "Sales\2020".
            ' Selecting the root itself finds no "/", so IndexOf is -1 and "Reports" is kept.
            nFn = nFn.Substring(Path.GetDirectoryName(Session("pRootFolder")).Length + 1)
            nFn = nFn.Substring(nFn.IndexOf("/") + 1)
            nFn = nFn.Replace("/", "\")
            nFn = HttpUtility.JavaScriptStringEncode(nFn)
            Page.ClientScript.RegisterClientScriptBlock(GetType(FolderList), "Close Window", "<script language=Javascript> updateWin('" & nFn & "','" & HttpUtility.JavaScriptStringEncode(CStr(Session("srcTextBox"))) & "');window.close(); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Fills a node's children when it is first expanded. File mode adds files of the requested
    ''' type followed by drillable subfolders. Folder mode adds subfolders only.
    ''' </summary>
    Protected Sub tv_TreeNodePopulate(sender As Object, e As TreeNodeEventArgs) Handles tv.TreeNodePopulate
        Try
            Dim root1 As New TreeNode

            root1 = e.Node

            If Session("pSelMode") = "File" Then


                Dim liststr As String()
                Dim item As String

                Dim Tmp As String

                If Session("pIsAbsolutePath") = False Then
                    Tmp = e.Node.ValuePath
                    Tmp = Tmp.Replace("/", "\")
                    Tmp = Tmp.Replace("\\", "\")
                Else
                    Tmp = e.Node.ValuePath
                    Tmp = Tmp.Replace("/", "\")
                    Tmp = Tmp.Replace("\\", "\")
                End If

                If System.IO.Directory.Exists(Tmp) = True Then
                    ' The pattern is built from the extension, so FileType "rpt" lists "*.rpt"
                    ' files in this folder only.
                    liststr = System.IO.Directory.GetFiles(Tmp & "\", "*." & Session("pFileType"))
                    For Each item In liststr
                        Dim fs As New TreeNode

                        fs.SelectAction = TreeNodeSelectAction.Select
                        fs.Text = System.IO.Path.GetFileName(item)
                        fs.Value = System.IO.Path.GetFileName(item)

                        root1.ChildNodes.Add(fs)
                    Next

                    Dim liststrd As String()
                    liststrd = System.IO.Directory.GetDirectories(Tmp)
                    For Each item In liststrd
                        Dim fs0 As New TreeNode

                        fs0.SelectAction = TreeNodeSelectAction.Select
                        fs0.Text = System.IO.Path.GetFileName(item)
                        fs0.Value = System.IO.Path.GetFileName(item)
                        ' Subfolders also populate on demand, so nested levels load one at a time
                        ' as they are expanded.
                        fs0.PopulateOnDemand = True
                        root1.ChildNodes.Add(fs0)
                    Next
                End If

            ElseIf Session("pSelMode") = "Folder" Then

                Dim liststrd As String()
                Dim item As String
                Dim Tmp As String

                Tmp = e.Node.ValuePath
                Tmp = Tmp.Replace("/", "\")
                Tmp = Tmp.Replace("\\", "\")
                ' A path that no longer exists on disk simply leaves the node without children.
                If System.IO.Directory.Exists(Tmp) = True Then
                    liststrd = System.IO.Directory.GetDirectories(Tmp)
                    For Each item In liststrd
                        Dim fs0 As New TreeNode

                        fs0.SelectAction = TreeNodeSelectAction.SelectExpand
                        fs0.Text = System.IO.Path.GetFileName(item)
                        fs0.Value = System.IO.Path.GetFileName(item)
                        fs0.PopulateOnDemand = True
                        root1.ChildNodes.Add(fs0)
                    Next
                End If
            End If

        Catch ex As Exception
            ' Any failure while listing is shown under the expanded node as an unselectable,
            ' HTML-encoded message.
            Dim errNd As New TreeNode(HttpUtility.HtmlEncode(ex.Message))
            errNd.SelectAction = TreeNodeSelectAction.None
            e.Node.ChildNodes.Add(errNd)
        End Try
    End Sub
End Class
