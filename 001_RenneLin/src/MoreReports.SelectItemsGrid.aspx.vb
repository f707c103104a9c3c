' Lets a user pick discrete filter values for up to six filter slots from a paged grid of
' checkboxes. A select-items button calls fp_ShowFilterGrid, which toggles the shared panel. On
' first opening it loads a table through fp_SetSQL and gf_GetDataTable_NoDataSet, caches it in the
' session DataSet "ds_Filters" as "_SelectItemN" and binds gridSI. A second click on the same
' button closes the panel, and fp_FinalizeSelection writes the ticks back and counts them.
' Session("CurrentCombo") records which slot the grid shows, and both paging and finalizing map
' grid items to table rows by page offset.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Jayrock.Json
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports RenneLin

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Fills a new DataTable from pSQL over pConn. Notifications, index upkeep and constraints are
    ''' suspended between BeginLoadData and EndLoadData. Any exception is swallowed, so the function
    ''' then returns Nothing and the caller sees no error. The adapter is disposed in Finally on
    ''' both paths.
    ''' </summary>
    Function gf_GetDataTable_NoDataSet(ByVal pSQL As String, ByRef pConn As OleDbConnection) As DataTable
        Dim da As OleDbDataAdapter

        Try
            Dim dt As New DataTable
            da = New OleDbDataAdapter(pSQL, pConn)
            dt.BeginLoadData()
            da.Fill(dt)
            dt.EndLoadData()

            Return dt
        Catch ex As Exception
        Finally
            da.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Only header rows are handled. The text of each header cell that is not Nothing is passed to
    ''' fp_CustomLabelFieldHeadings, one call per cell.
    ''' </summary>
    Protected Sub gridSI_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridSI.ItemDataBound

        If e.Item.ItemType = ListItemType.Header Then
            For x As Integer = 0 To e.Item.Cells.Count - 1
                If Not (e.Item.Cells(x).Text Is Nothing) Then
                    fp_CustomLabelFieldHeadings(e.Item.Cells(x).Text)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Turns the page for whichever slot gridSI is showing, as recorded in Session("CurrentCombo").
    ''' </summary>
    Protected Sub Grid_SelectItems_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridSI.PageIndexChanged

        ' With On Error Resume Next, a failing statement is skipped and the next one runs. If
        ' CurrentCombo is missing or not "1" to "6", TableName stays Nothing and every table
        ' lookup below fails this way without an error reaching the user.
        On Error Resume Next

        Dim Val As String = Session("CurrentCombo").ToString
        Dim TableName As String

        ' Slot number maps straight to a table name, e.g. "3" gives "_SelectItem3".
        Select Case Val


            Case Is = "1"
                TableName = "_SelectItem1"
            Case Is = "2"
                TableName = "_SelectItem2"
            Case Is = "3"
                TableName = "_SelectItem3"
            Case Is = "4"
                TableName = "_SelectItem4"
            Case Is = "5"
                TableName = "_SelectItem5"
            Case Is = "6"
                TableName = "_SelectItem6"

        End Select

        ' The ticks of the page being left are kept before the grid turns the page.
        For li_Item As Integer = 0 To gridSI.Items.Count - 1
            ' The row index is page offset plus item position: on page index 2 with PageSize 10,
            ' item 3 writes row 2*10+3 = 23.
            Session("ds_Filters").Tables(TableName).Rows(gridSI.CurrentPageIndex * gridSI.PageSize + li_Item).Item("Sel") = CType(gridSI.Items(li_Item).Cells(0).Controls(1), CheckBox).Checked
        Next
        ' Columns are rebuilt from the cached table before binding. SelectedIndex -1 leaves no
        ' item selected on the new page.
        gridSI.CurrentPageIndex = e.NewPageIndex
        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables(TableName))

        BindGrid(gridSI, Session("ds_Filters").Tables(TableName))
        gridSI.SelectedIndex = -1
    End Sub
    ''' <summary>
    ''' Each select-items button passes itself, so fp_ShowFilterGrid can read its slot from the last
    ''' character of its ID.
    ''' </summary>
    Protected Sub btnSelectItems1_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnSelectItems1.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Opens, closes or switches the shared item grid for the slot whose button was clicked.
    ''' </summary>
    Sub fp_ShowFilterGrid(ByVal Sender As Object)
        Dim p_VisibleFalse As Boolean
        Dim p_CurrentCombo As String
        Dim p_SQLDisplay As String
        Dim p_SQLData As String
        Dim p_SetNoText As Boolean
        Dim p_SetNoSelect As Boolean
        Dim p_Column As String
        Dim TableName As String
        Dim p_From As DropDownList
        Dim p_To As DropDownList

        Dim Val As String

        ' The slot is the ID's last character, e.g. "btnSelectItems4" gives "4"; only
        ' one-character suffixes are told apart.
        Val = Sender.ID.Substring(Sender.ID.Length - 1, 1)

        ' Slot N depends on field combo N+2 (slot 1 on cmbField3). If that combo is empty or
        ' "None", nothing happens. Any other suffix falls through unchecked.
        Select Case Val
            Case Is = "1"
                If cmbField3.Text = "" Or cmbField3.Text = "None" Then Exit Sub
            Case Is = "2"
                If cmbField4.Text = "" Or cmbField4.Text = "None" Then Exit Sub
            Case Is = "3"
                If cmbField5.Text = "" Or cmbField5.Text = "None" Then Exit Sub
            Case Is = "4"
                If cmbField6.Text = "" Or cmbField6.Text = "None" Then Exit Sub
            Case Is = "5"
                If cmbField7.Text = "" Or cmbField7.Text = "None" Then Exit Sub
            Case Is = "6"
                If cmbField8.Text = "" Or cmbField8.Text = "None" Then Exit Sub
            Case Else

        End Select

        ' p_VisibleFalse is True when the clicked button is not the slot already recorded. With no
        ' CurrentCombo in the session it stays False.
        If Not (Session("CurrentCombo")) Is Nothing Then
            p_VisibleFalse = Sender.ID.ToString.EndsWith(Session("CurrentCombo").ToString) = False
        End If


        ' A click on the recorded slot's button while the panel is open closes the panel and
        ' commits the ticks. A click on another slot's button keeps or makes the panel visible and
        ' switches it to that slot.
        If pnlgrid.Visible = True And p_VisibleFalse = False Then
            pnlgrid.Visible = False
            fp_FinalizeSelection(Sender.ID)
            Exit Sub
        Else
            pnlgrid.Visible = True
        End If

        ' The panel's top position follows the button. Slots 5 and 6 use a lower offset when
        ' morefilters holds 1.
        Select Case Sender.ClientID
            Case Is = "btnSelectItems1"
                pnlgrid.Style.Add("Top", "220px")
            Case Is = "btnSelectItems2"
                pnlgrid.Style.Add("Top", "253px")
            Case Is = "btnSelectItems3"
                pnlgrid.Style.Add("Top", "330px")
            Case Is = "btnSelectItems4"
                pnlgrid.Style.Add("Top", "365px")
            Case Is = "btnSelectItems5"
                If morefilters.Value = 1 Then
                    pnlgrid.Style.Add("Top", "442px")
                Else
                    pnlgrid.Style.Add("Top", "356px")
                End If
            Case Is = "btnSelectItems6"
                If morefilters.Value = 1 Then
                    pnlgrid.Style.Add("Top", "477px")
                Else
                    pnlgrid.Style.Add("Top", "391px")
                End If
        End Select

        ' Only Internet Explorer below major version 7 gets an explicit left offset.
        If Request.Browser.Browser.ToUpper = "IE" Then
            If Request.Browser.MajorVersion < 7 Then
                pnlgrid.Style.Add("Left", "610px")
            End If
        End If

        gridSI.DataSource = Nothing

        ' Ret is later replaced by the array fp_SetSQL returns, so its declared size does not
        ' limit that result.
        Dim Ret(4) As String
        Select Case Val
            Case Is = "1"
                ' In each case Val is rewritten from slot to field number (slot 1 becomes "3"),
                ' and that is what fp_SetSQL receives. CurrentCombo is set to the slot for paging
                ' and the next toggle. If the slot's table is already cached in ds_Filters, it is
                ' rebound as it stands, keeping earlier ticks, and no query runs.
                Val = "3"
                p_Column = cmbField3.SelectedItem.Text.Trim
                p_CurrentCombo = cmbField3.ID
                TableName = "_SelectItem1"
                Session("CurrentCombo") = 1
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1"))

                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case Is = "2"
                Val = "4"
                p_Column = cmbField4.SelectedItem.Text.Trim
                p_CurrentCombo = cmbField4.ID
                TableName = "_SelectItem2"
                Session("CurrentCombo") = 2
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2"))

                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case Is = "3"
                Val = "5"
                p_Column = cmbField5.SelectedItem.Text.Trim
                p_CurrentCombo = cmbField5.ID
                TableName = "_SelectItem3"
                Session("CurrentCombo") = 3
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3"))

                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case Is = "4"
                Val = "6"
                p_Column = cmbField6.SelectedItem.Text.Trim
                p_CurrentCombo = cmbField6.ID
                TableName = "_SelectItem4"
                Session("CurrentCombo") = 4
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4"))

                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case Is = "5"
                Val = "7"
                p_Column = cmbField7.SelectedItem.Text.Trim
                p_CurrentCombo = cmbField7.ID
                TableName = "_SelectItem5"
                Session("CurrentCombo") = 5
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5"))

                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If
            Case Is = "6"
                Val = "8"
                p_Column = cmbField8.SelectedItem.Text.Trim
                p_CurrentCombo = cmbField8.ID
                TableName = "_SelectItem6"
                Session("CurrentCombo") = 6
                If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") Is Nothing Then
                        fp_MakeGridColumns(CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6"))
                        gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6")
                        gridSI.DataBind()
                        Exit Sub
                    End If
                End If

        End Select

        ' Reached only when no cached table exists. Any exception in this block is swallowed,
        ' which leaves the panel visible with whatever the grid last held.
        Try


            If p_Column = "" Then Exit Sub
            ' Index 0 of fp_SetSQL's array is the data query and index 1 a display value. Indexes
            ' 2 and 3 are flags, converted from text to Boolean on assignment.
            Ret = fp_SetSQL(p_Column, Val)
            p_SQLData = Ret(0)
            p_SQLDisplay = Ret(1)
            p_SetNoText = Ret(2)
            p_SetNoSelect = Ret(3)
            Dim dt As DataTable

            ' The From/To dropdowns of the chosen field are disabled while discrete items are
            ' picked. CMBFIELD7 and CMBFIELD8 use cmbFrom6 and cmbTo6.
            Select Case p_CurrentCombo.ToUpper
                Case Is = "CMBFIELD3"
                    p_From = cmbFrom3
                    p_To = cmbTo3
                Case Is = "CMBFIELD4"
                    p_From = cmbFrom4
                    p_To = cmbTo4
                Case Is = "CMBFIELD5"
                    p_From = cmbFrom5
                    p_To = cmbTo5
                Case Is = "CMBFIELD6"
                    p_From = cmbFrom6
                    p_To = cmbTo6
                Case Is = "CMBFIELD7"
                    p_From = cmbFrom6
                    p_To = cmbTo6
                Case Is = "CMBFIELD8"
                    p_From = cmbFrom6
                    p_To = cmbTo6
            End Select

            p_From.Enabled = False
            p_To.Enabled = False

            Dim p_field As String = cmbField3.Text.Trim
            Dim p2 As String = "NA"

            Dim p_field2 As String = gf_GetReportFieldName(p_field, p2)

            ' The table loads over the session connection "cnGlobal" and is named after the slot,
            ' so later lookups in ds_Filters find it. ds_Filters is created on first use.
            dt = gf_GetDataTable_NoDataSet(p_SQLData, CType(Session("cnGlobal"), OleDbConnection))
            dt.TableName = TableName

            If CType(Session("ds_Filters"), DataSet) Is Nothing Then
                Session("ds_Filters") = New DataSet
            End If

            ' The cache check above returns early when a table of this name exists, so each slot's
            ' table is added once until fp_FinalizeSelection removes it.
            Call CType(Session("ds_Filters"), DataSet).Tables.Add(dt)

            ' Does the same work as fp_MakeGridColumns: one bound column per table column except
            ' the one captioned "Sel", with ComboOrder, CustomValues and IsNumericValue hidden.
            For i As Integer = 0 To dt.Columns.Count - 1
                If Not dt.Columns(i).Caption = "Sel" Then
                    Dim b As New BoundColumn
                    b.HeaderText = dt.Columns(i).Caption
                    b.DataField = dt.Columns(i).ColumnName
                    If dt.Columns(i).ColumnName = "ComboOrder" Or dt.Columns(i).ColumnName = "CustomValues" Or dt.Columns(i).ColumnName = "IsNumericValue" Then
                        b.Visible = False
                    Else
                        b.Visible = True
                    End If
                    gridSI.Columns.Add(b)
                End If
            Next

            gridSI.DataSource = CType(Session("ds_Filters"), DataSet).Tables(TableName)
            gridSI.DataBind()
            ' When the third flag from fp_SetSQL is True, grid column 2 is hidden. That index
            ' counts every column gridSI holds, including those added above.
            If p_SetNoText = True Then
                gridSI.Columns(2).Visible = False
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Commits the ticks of the shown page for the slot named in Sender and updates that slot's
    ''' summary. Slot N writes txtDiscreteN and FilterCheck N+2.
    ''' </summary>
    Sub fp_FinalizeSelection(ByVal Sender As String)

        Dim p_idx As Integer
        Dim p_SelRows() As DataRow
        Dim ItemChecked As Boolean

        Select Case Sender
            Case Is = "btnSelectItems1"
                If Not Session("ds_Filters") Is Nothing Then
                    For p_idx = 0 To gridSI.Items.Count - 1
                        ' The checkbox is taken from the first cell as its second control. Grid
                        ' items are matched to table rows by position, after the rows of the
                        ' pages before the shown one.
                        ItemChecked = CType(gridSI.Items(p_idx).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            ' A row index past the table's end, or a missing table, raises an
                            ' error that the empty Catch absorbs, so the rest of the items are
                            ' still written.
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + p_idx).Item("Sel") = ItemChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                        ' The count covers the whole table, so ticks kept from other pages during
                        ' paging are included. For example, 3 ticks on page 0 and 2 on page 1 show
                        ' "5 Items Selected".
                        p_SelRows = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1").Select("Sel <> 0")
                        If p_SelRows.Length > 0 Then
                            txtDiscrete1.Text = p_SelRows.Length & " Items Selected"
                            FilterCheck3.Checked = True
                        Else
                            txtDiscrete1.Text = "Select Items"
                            ' With nothing ticked the table is dropped, so the next opening of
                            ' this slot queries the database instead of using the cache.
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        End If
                    End If


                End If
            ' Same steps as slot 1, against _SelectItem2, txtDiscrete2 and FilterCheck4.
            Case Is = "btnSelectItems2"
                If Not Session("ds_Filters") Is Nothing Then
                    For p_idx = 0 To gridSI.Items.Count - 1
                        ItemChecked = CType(gridSI.Items(p_idx).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + p_idx).Item("Sel") = ItemChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                        p_SelRows = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2").Select("Sel <> 0")
                        If p_SelRows.Length > 0 Then
                            txtDiscrete2.Text = p_SelRows.Length & " Items Selected"
                            FilterCheck4.Checked = True
                        Else
                            txtDiscrete2.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        End If
                    End If


                End If
            ' Same steps for slot 3: _SelectItem3, txtDiscrete3, FilterCheck5.
            Case Is = "btnSelectItems3"
                If Not Session("ds_Filters") Is Nothing Then
                    For p_idx = 0 To gridSI.Items.Count - 1
                        ItemChecked = CType(gridSI.Items(p_idx).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + p_idx).Item("Sel") = ItemChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                        p_SelRows = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3").Select("Sel <> 0")
                        If p_SelRows.Length > 0 Then
                            txtDiscrete3.Text = p_SelRows.Length & " Items Selected"
                            FilterCheck5.Checked = True
                        Else
                            txtDiscrete3.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        End If
                    End If


                End If
            ' Same steps for slot 4: _SelectItem4, txtDiscrete4, FilterCheck6.
            Case Is = "btnSelectItems4"
                If Not Session("ds_Filters") Is Nothing Then
                    For p_idx = 0 To gridSI.Items.Count - 1
                        ItemChecked = CType(gridSI.Items(p_idx).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + p_idx).Item("Sel") = ItemChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                        p_SelRows = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4").Select("Sel <> 0")
                        If p_SelRows.Length > 0 Then
                            txtDiscrete4.Text = p_SelRows.Length & " Items Selected"
                            FilterCheck6.Checked = True
                        Else
                            txtDiscrete4.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        End If
                    End If


                End If
            ' Same steps for slot 5: _SelectItem5, txtDiscrete5, FilterCheck7.
            Case Is = "btnSelectItems5"
                If Not Session("ds_Filters") Is Nothing Then
                    For p_idx = 0 To gridSI.Items.Count - 1
                        ItemChecked = CType(gridSI.Items(p_idx).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + p_idx).Item("Sel") = ItemChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") Is Nothing Then
                        p_SelRows = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5").Select("Sel <> 0")
                        If p_SelRows.Length > 0 Then
                            txtDiscrete5.Text = p_SelRows.Length & " Items Selected"
                            FilterCheck7.Checked = True
                        Else
                            txtDiscrete5.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem5")
                        End If
                    End If


                End If
            ' Same steps for slot 6: _SelectItem6, txtDiscrete6, FilterCheck8.
            Case Is = "btnSelectItems6"
                If Not Session("ds_Filters") Is Nothing Then
                    For p_idx = 0 To gridSI.Items.Count - 1
                        ItemChecked = CType(gridSI.Items(p_idx).Cells(0).Controls(1), CheckBox).Checked
                        Try
                            CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6").Rows(gridSI.CurrentPageIndex * gridSI.PageSize + p_idx).Item("Sel") = ItemChecked
                        Catch ex As Exception
                        End Try
                    Next
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") Is Nothing Then
                        p_SelRows = CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6").Select("Sel <> 0")
                        If p_SelRows.Length > 0 Then
                            txtDiscrete6.Text = p_SelRows.Length & " Items Selected"
                            FilterCheck8.Checked = True
                        Else
                            txtDiscrete6.Text = "Select Items"
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem6")
                        End If
                    End If


                End If
        End Select
    End Sub
    ''' <summary>
    ''' Adds one BoundColumn to gridSI for each table column except the one captioned "Sel"; ticks
    ''' are read from the checkbox in cell 0 instead. Columns are appended to what gridSI already
    ''' holds and never cleared here.
    ''' </summary>
    Sub fp_MakeGridColumns(ByVal dt As DataTable)
        For i As Integer = 0 To dt.Columns.Count - 1
            If Not dt.Columns(i).Caption = "Sel" Then
                Dim b As New BoundColumn
                b.HeaderText = dt.Columns(i).Caption
                b.DataField = dt.Columns(i).ColumnName
                ' These three columns are bound but hidden, so their values are in the grid
                ' without being shown. They are matched by ColumnName, while "Sel" is matched by
                ' Caption.
                If dt.Columns(i).ColumnName = "ComboOrder" Or dt.Columns(i).ColumnName = "CustomValues" Or dt.Columns(i).ColumnName = "IsNumericValue" Then
                    b.Visible = False
                Else
                    b.Visible = True
                End If
                gridSI.Columns.Add(b)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Buttons 2 to 4 hand themselves to fp_ShowFilterGrid the same way as button 1.
    ''' </summary>
    Protected Sub btnSelectItems2_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnSelectItems2.Click
        fp_ShowFilterGrid(sender)
    End Sub
    Protected Sub btnSelectItems3_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnSelectItems3.Click
        fp_ShowFilterGrid(sender)
    End Sub
    Protected Sub btnSelectItems4_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles btnSelectItems4.Click
        fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Discrete and range entry are exclusive for slot 1. Ticking OptDiscrete1 disables the From/To
    ''' text boxes, unticks OptRange1 and enables the discrete text box and select-items button;
    ''' unticking does the reverse. The list image buttons are disabled either way.
    ''' </summary>
    Protected Sub OptDiscrete1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptDiscrete1.CheckedChanged
        TxtFrom1.Enabled = Not OptDiscrete1.Checked
        TxtTo1.Enabled = Not OptDiscrete1.Checked

        ImgListFrom1.Enabled = False
        ImgListTo1.Enabled = False

        OptRange1.Checked = Not OptDiscrete1.Checked
        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
    End Sub

    ''' <summary>
    ''' Same switch between discrete and range entry for slot 2.
    ''' </summary>
    Protected Sub OptDiscrete2_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptDiscrete2.CheckedChanged
        TxtFrom2.Enabled = Not OptDiscrete2.Checked
        TxtTo2.Enabled = Not OptDiscrete2.Checked

        ImgListFrom2.Enabled = False
        ImgListTo2.Enabled = False

        OptRange2.Checked = Not OptDiscrete2.Checked
        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
    End Sub

    ''' <summary>
    ''' Same switch between discrete and range entry for slot 3.
    ''' </summary>
    Protected Sub OptDiscrete3_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles OptDiscrete3.CheckedChanged
        TxtFrom3.Enabled = Not OptDiscrete3.Checked
        TxtTo3.Enabled = Not OptDiscrete3.Checked

        ImgListFrom3.Enabled = False
        ImgListTo3.Enabled = False

        OptRange3.Checked = Not OptDiscrete3.Checked
        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
    End Sub

End Class
