Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
''' <summary>
''' Popup page that lets a user show or hide grid columns and saves the choice as a per-user
''' setting; any failure closes the popup.
''' </summary>
Public Class ColumnChooser : Inherits System.Web.UI.Page : Implements System.Web.SessionState.IRequiresSessionState

    Private Property dt() As System.Data.DataTable
        Get
            Return CType(Session("CC_HideShowCols"), System.Data.DataTable)
        End Get
        Set(ByVal value As System.Data.DataTable)
            Session("CC_HideShowCols") = value
        End Set
    End Property

    Protected Sub lnkReturn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkReturn.Click
        Try
            Dim dr As DataRow = Nothing
            For i = 0 To grdShowHideCols.Items.Count - 1
                ' Grid items are written back to table rows by position, so item i must match dt
                ' row i.
                dt.Rows(i)(0) = CType(grdShowHideCols.Items(i).FindControl("chkShowHide"), CheckBox).Checked
                ' A DataGrid cell with empty text renders as "&nbsp;", so a blank name is stored
                ' as a single space.
                dt.Rows(i)(1) = IIf(grdShowHideCols.Items(i).Cells(1).Text.Trim = "&nbsp;", " ", grdShowHideCols.Items(i).Cells(1).Text.Trim)
            Next

            Dim strShowColumns As New Text.StringBuilder
            For i = 0 To dt.Rows.Count - 1
                strShowColumns.Append(dt.Rows(i)(0).ToString)
                strShowColumns.Append(",")
            Next

            If Not Session("DontChangeVisibilityStatus") Is Nothing Then
                Dim strVisibilityStatusDontChange As String = ""
                ' A list such as "A|B|" splits into three parts, so this loop runs twice and adds
                ' "True,True,"; locked columns are always saved as visible.
                For i = 0 To Session("DontChangeVisibilityStatus").ToString.Split("|"c).Length - 2
                    strVisibilityStatusDontChange += "True,"
                Next
                strShowColumns.Append(strVisibilityStatusDontChange)
            End If
            ' The saved value looks like "True,False,|,Name,Date,". Page_Load splits it on "|" and
            ' then on ",", so this separator and the trailing commas must stay in step with it.
            strShowColumns.Append("|")
            strShowColumns.Append(",")

            For i = 0 To dt.Rows.Count - 1
                strShowColumns.Append(dt.Rows(i)(1).ToString)
                strShowColumns.Append(",")
            Next

            If Not Session("DontChangeVisibilityStatus") Is Nothing Then
                ' Locked names come after the editable ones, in the same order as the "True,"
                ' entries added above.
                strShowColumns.Append(Session("DontChangeVisibilityStatus").ToString.Replace("|", ","))
            End If

            ControlHoursChecker.gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "CC" + Session("gridName").ToString, strShowColumns.ToString + "$" + Session("gridName").ToString, True, CStr(Session("gs_UserID").ToUpper))
            ' Clearing this makes the opener supply fresh columns the next time the chooser opens.
            Session("ColumnChooserColumns") = Nothing 'This session is populated in the control CALDAREN_Controls/Grid_Ctrl-V2.ascx.vb
            ' In Save button, with the latest columns.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), _
                "Alert Message", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();}</script>")
        Catch ex As Exception
            Session("ColumnChooserColumns") = Nothing 'This session is populated in the control CALDAREN_Controls/Grid_Ctrl-V2.ascx.vb
            ' In Save button, with the latest columns.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), _
            "Alert Message", "<script language=Javascript> window.close(); </script>")
        End Try
    End Sub

    ''' <summary>
    ''' A missing session value or a visibility text that is not True or False jumps to the label
    ''' below and closes the popup.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'If an invalid situation causes an error then the column chooser page
        'will be closed.
        On Error GoTo CloseColumnChooser
        If Page.IsPostBack = False Then
            dt = Nothing
            dt = New DataTable("HideShowCols")

            dt.Columns.Add("IsVisible", Type.GetType("System.Boolean"))
            dt.Columns.Add("FieldName")

            Dim dr As DataRow = Nothing
            If dt.Rows.Count > 0 Then dt.Clear()

            Dim ColCooserColumns_Visibility() As String = Session("ColumnChooserColumns").ToString.Split("|"c)(0).Split(","c) ' for visibility 
            ' For ",Name,Date," the first element is empty, which is why coll(i + 1) is read
            ' below.
            Dim coll() As String = Session("ColumnChooserColumns").ToString.Split("|"c)(1).Split(","c) ' for visibility 
            'Since a last comma is added to the Session("ColumnChooserColumns")
            'an empty cell is added to the collection array.
            For i = 0 To ColCooserColumns_Visibility.GetUpperBound(0) - 1
                dr = dt.NewRow
                dr(0) = CType(ColCooserColumns_Visibility(i), Boolean) ' for visibility
                dr(1) = coll(i + 1)
                dt.Rows.Add(dr)
            Next
            grdShowHideCols.DataSource = Nothing
            grdShowHideCols.DataSource = dt
            grdShowHideCols.DataBind()

            'This loops to check weather to disable the checkbox associated with
            'the value in the DontChangeVisibilityStatus parameters.
            For Each DontChangeEach As String In Session("DontChangeVisibilityStatus").ToString.Split("|"c)
                For i As Short = 0 To CShort(grdShowHideCols.Items.Count - 1)
                    ' Blank names map to "" here so they compare equal to the empty last element
                    ' of the lock list.
                    Dim strColName As String = CStr(IIf(grdShowHideCols.Items(i).Cells(1).Text.Trim = "&nbsp;", "", grdShowHideCols.Items(i).Cells(1).Text.Trim))
                    If strColName = DontChangeEach.Trim Then CType(grdShowHideCols.Items(i).FindControl("chkShowHide"), System.Web.UI.WebControls.CheckBox).Enabled = False
                Next
            Next
        End If
        Exit Sub
        'Closing the column chooser
CloseColumnChooser:
        Session("ColumnChooserColumns") = Nothing 'This session is populated in the control CALDAREN_Controls/Grid_Ctrl-V2.ascx.vb
        ' In Save button, with the latest columns.

        Page.ClientScript.RegisterClientScriptBlock(GetType(ColumnChooser), _
        "Alert Message", "<script language=Javascript> window.close(); </script>")
    End Sub

#Region "DataGrid"


    Protected Sub grdShowHideCols_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles grdShowHideCols.ItemDataBound
        Select Case e.Item.ItemType
            Case ListItemType.Header
                If Not e.Item.FindControl("chkSelectHeader") Is Nothing Then
                    CType(e.Item.FindControl("chkSelectHeader"), System.Web.UI.WebControls.CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" + CType(e.Item.FindControl("chkSelectHeader"), CheckBox).ClientID + "','chkShowHide','grdShowHideCols',2)")
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem
                'In Column Chooser(Excel Download) if the Display Name is blank that column should not come
                'in the Grid.
                If e.Item.Cells(1).Text.Trim = "" Or e.Item.Cells(1).Text.Trim = "&nbsp;" Then
                    ' The row is hidden but still rendered, so positions stay aligned with dt when
                    ' saving.
                    e.Item.Style("display") = "none"
                End If

        End Select
    End Sub

    Protected Sub grdShowHideCols_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles grdShowHideCols.SortCommand
        Try
            ' The first sort, or a sort after a descending one, is ascending; otherwise the order
            ' flips to descending.
            If Session("CC_LastSortOrder") = "DESC" OrElse Session("CC_LastSortField") = Nothing Then
                dt.DefaultView.Sort = e.SortExpression.ToString & " ASC"
                Session("CC_LastSortOrder") = "ASC"
            Else
                dt.DefaultView.Sort = e.SortExpression.ToString & " DESC"
                Session("CC_LastSortOrder") = "DESC"
            End If
            Session("CC_LastSortField") = e.SortExpression.ToString

            grdShowHideCols.SelectedIndex = -1
            grdShowHideCols.DataSource = dt.DefaultView
            grdShowHideCols.DataBind()
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Class
End Namespace
