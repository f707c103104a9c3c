' Serves a popup picker for invoice template files kept in the Invoices folder one level above the
' page. The first load copies the pInvoiceFolder and pInvoiceFile query values into ViewState. It
' then builds a tree of Invoices and its subfolders, and each folder's .rpc files are added when
' it is first expanded; a requested folder and file are expanded and previewed at once. Selecting
' an .rpc node shows the .jpg of the same name, and OK writes "folder/file" into the opener's text
' box named by pTextBox and closes the window. fs_InvoiceDir is recomputed wherever it is used
' because page fields start over on every request.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO

Partial Class Billing_InvoiceTemplate
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Physical path of the Invoices folder; it is empty at the start of each request, so every
    ''' method that uses it assigns it first.
    ''' </summary>
    Dim fs_InvoiceDir As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The tree is built only once; on postbacks the TreeView keeps its nodes and the saved
        ' query values stay in ViewState.
        If Not IsPostBack Then
            'Save original query string parameters
            ViewState("FolderName") = Request.QueryString("pInvoiceFolder")
            ViewState("FileName") = Request.QueryString("pInvoiceFile")
            fp_subFillReportGrps()
        End If

        ' Visual Basic converts the string to True, so postbacks from tree clicks keep the scroll
        ' position.
        Me.Page.MaintainScrollPositionOnPostBack = "true"

    End Sub

    Private Sub fp_subFillReportGrps()

        fs_InvoiceDir = Server.MapPath("..\Invoices")

        ' The root's value "Invoices" becomes the first segment of every ValuePath, which later
        ' forms image URLs such as ../Invoices/....
        InvoiceTree.Nodes.Clear()
        Dim qParentNode As New TreeNode
        qParentNode.Text = "Invoices"
        qParentNode.Value = "Invoices"
        qParentNode.SelectAction = TreeNodeSelectAction.SelectExpand
        InvoiceTree.Nodes.Add(qParentNode)


        ' Any failure, such as a missing Invoices directory, is caught, and the tree keeps only
        ' the nodes added before it.
        Try
            Dim lsDirectory As String = ""
            Dim lasDirectories() As String = Directory.GetDirectories(fs_InvoiceDir)

            For Each lsDirectory In lasDirectories
                ' Normalising separators lets LastIndexOf("\") find the last segment, so
                ' C:\site\Invoices\Acme gives the text and value Acme.
                lsDirectory = lsDirectory.Replace("/", "\")
                Dim qChildNode As New TreeNode
                qChildNode.SelectAction = TreeNodeSelectAction.SelectExpand
                qChildNode.Text = lsDirectory.Substring(lsDirectory.LastIndexOf("\") + 1, lsDirectory.Length - (lsDirectory.LastIndexOf("\") + 1))
                qChildNode.Value = lsDirectory.Substring(lsDirectory.LastIndexOf("\") + 1, lsDirectory.Length - (lsDirectory.LastIndexOf("\") + 1))
                qChildNode.Expanded = False
                ' Folder nodes list their files through tv_TreeNodePopulate when first expanded.
                qChildNode.PopulateOnDemand = True
                qParentNode.ChildNodes.Add(qChildNode)

                ' Selected must be set before fp_CustomTreeNodePopulate, which reads
                ' InvoiceTree.SelectedNode. PopulateOnDemand is then cleared so a later expansion
                ' does not add the files again.
                If ViewState("FolderName") = lsDirectory.Substring(lsDirectory.LastIndexOf("\") + 1, lsDirectory.Length - (lsDirectory.LastIndexOf("\") + 1)) Then
                    qChildNode.Selected = True
                    fp_CustomTreeNodePopulate()
                    qChildNode.PopulateOnDemand = False
                    qChildNode.Expanded = True
                End If
            Next
        Catch ex As Exception
        End Try

    End Sub

    Protected Sub tv_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles InvoiceTree.SelectedNodeChanged

        ' Root and folder nodes are ignored; only file nodes have .rpc in their path.
        If InvoiceTree.SelectedNode.ValuePath.Contains(".rpc") = False Then
            Exit Sub
        End If
        Dim qCurrentNode As TreeNode = InvoiceTree.SelectedNode
        Dim ls_ImageLocation As String = qCurrentNode.ValuePath
        ' Example: Invoices/Acme/T1.rpc becomes Invoices/Acme/T1.jpg, shown from
        ' ../Invoices/Acme/T1.jpg; every ".rpc" in the path is replaced.
        ls_ImageLocation = ls_ImageLocation.Replace(".rpc", ".jpg")
        ImageButton1.ImageUrl = "../" & ls_ImageLocation
        ImageButton1.Width = "780"
        txtFind.Text = ls_ImageLocation
        ' The preview click opens the image in the window named InvoiceTempalte, the same name the
        ' View controls use, so they share one popup.
        ImageButton1.OnClientClick = "javascript:var Nwnd=window.open('../" & ls_ImageLocation & "','InvoiceTempalte','status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');Nwnd.focus();return false;"

    End Sub

    Protected Sub tv_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles InvoiceTree.TreeNodePopulate


        fs_InvoiceDir = Server.MapPath("..\Invoices")

        Try
            Dim qParentNode As New TreeNode
            qParentNode = e.Node

            ' Only folder nodes are populated on demand, so e.Node.Text is a subfolder name under
            ' the Invoices directory.
            Dim ls_FullPath As String = (fs_InvoiceDir & "\" & e.Node.Text)

            If Directory.Exists(ls_FullPath) = True Then
                Dim lsFileName As String
                For Each lsFileName In Directory.GetFiles(ls_FullPath & "\", "*.rpc")
                    Dim qChildNode As New TreeNode
                    ' File nodes are select-only leaves, so clicking one raises
                    ' SelectedNodeChanged without trying to expand.
                    qChildNode.SelectAction = TreeNodeSelectAction.Select
                    qChildNode.Text = Path.GetFileName(lsFileName)
                    qChildNode.Value = Path.GetFileName(lsFileName)
                    qChildNode.PopulateOnDemand = False
                    qParentNode.ChildNodes.Add(qChildNode)
                Next
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Lists the selected folder's files like tv_TreeNodePopulate, and also selects and previews
    ''' the file named by pInvoiceFile.
    ''' </summary>
    Protected Sub fp_CustomTreeNodePopulate()

        fs_InvoiceDir = Server.MapPath("..\Invoices")

        Try
            Dim qParentNode As New TreeNode
            qParentNode = InvoiceTree.SelectedNode

            Dim ls_FullPath As String = (fs_InvoiceDir & "\" & InvoiceTree.SelectedNode.Text)

            If Directory.Exists(ls_FullPath) = True Then
                Dim lsFileName As String
                For Each lsFileName In Directory.GetFiles(ls_FullPath & "\", "*.rpc")
                    Dim qChildNode As New TreeNode
                    qChildNode.SelectAction = TreeNodeSelectAction.Select
                    qChildNode.Text = Path.GetFileName(lsFileName)
                    qChildNode.Value = Path.GetFileName(lsFileName)
                    qChildNode.PopulateOnDemand = False
                    qParentNode.ChildNodes.Add(qChildNode)

                    If ViewState("FileName") = Path.GetFileName(lsFileName) Then
                        qChildNode.Selected = True
                        ' The preview is set here because selecting a node in code does not raise
                        ' SelectedNodeChanged.
                        ImageButton1.ImageUrl = "../" & qChildNode.ValuePath.Replace(".rpc", ".jpg")
                        ImageButton1.Width = "780"
                        ImageButton1.OnClientClick = "javascript:var Nwnd=window.open('../" & qChildNode.ValuePath.Replace(".rpc", ".jpg") & "','InvoiceTempalte','status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');Nwnd.focus();return false;"
                    End If

                Next
            End If

        Catch ex As Exception
        End Try

    End Sub

    Protected Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click

        ' Needs a selected file node, whose parent is its folder. Example: folder Acme and file
        ' T1.rpc put Acme/T1.rpc into the opener element whose id is pTextBox. The script closes
        ' the window even if the opener is gone.
        If InvoiceTree.SelectedNode IsNot Nothing AndAlso InvoiceTree.SelectedNode.ValuePath.Contains(".rpc") = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript>try{window.opener.document.getElementById('" & (HttpUtility.JavaScriptStringEncode(Request.QueryString("pTextBox")) & "').value = '" & HttpUtility.JavaScriptStringEncode(InvoiceTree.SelectedNode.Parent.Value) & "/" & HttpUtility.JavaScriptStringEncode(InvoiceTree.SelectedNode.Value) & "';window.close();}catch(e){window.close();};</script>"))
        End If

    End Sub

    Protected Sub lnkOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkOk.Click

        ' cmdOk_Click ignores its arguments, so Nothing is passed.
        cmdOk_Click(Nothing, Nothing)

    End Sub

    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click

        ' Only closes the dialog and leaves the opener's text box unchanged.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Billing_InvoiceTemplate), "Alert Message", "<script language=Javascript> window.close(); </script>")

    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        cmdCancel_Click(Nothing, Nothing)

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' The image source is read in the browser at click time, so View opens whatever preview is
        ' current; returning false prevents a postback.
        cmdView.Attributes.Add("onclick", "javascript:var Nwnd=window.open(document.getElementById('ImageButton1').src ,'InvoiceTempalte','status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');Nwnd.focus();return false;")
        lnkView.Attributes.Add("onclick", "javascript:var Nwnd=window.open(document.getElementById('ImageButton1').src ,'InvoiceTempalte','status=0,top=0,left=0,toolbar=0,scrollbars=1,resizable=1');Nwnd.focus();return false;")


    End Sub

End Class
