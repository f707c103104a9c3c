' Drives a report filter page whose six filter rows each switch between a range mode (From and To
' text boxes with picker images) and a discrete mode (a summary text box and a select-items
' button). The option-button handlers keep each row's pair of modes mutually exclusive. Returning
' a row to range mode calls fp_RemoveDataTbl, which drops that row's chosen items from the DataSet
' held in Session("ds_Filters"). fp_ResetAll restores every row and discards that DataSet,
' PreRender attaches client-side lookup script to the twelve range text boxes, and
' fp_GetCustomLabel caches custom field captions in session.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.HttpContext
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.OleDb
Imports System.Net.Mail
Imports System.Web.UI.HtmlControls.HtmlTableRow
Imports AjaxControlToolkit
Imports AjaxControlToolkit.Calendar
Imports Crystaldecisions.ReportSource
Imports CrystalDecisions.Web

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Discrete mode for row 4: the range text boxes are enabled only when discrete is cleared, and
    ''' the picker images are disabled in both cases. OptRange4 is set to the opposite of
    ''' OptDiscrete4, so one of the pair stays checked; each IIf here evaluates to Not
    ''' OptDiscrete4.Checked.
    ''' </summary>
    Protected Sub OptDiscrete4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete4.CheckedChanged
        TxtFrom4.Enabled = IIf(OptDiscrete4.Checked = True, False, True)
        TxtTo4.Enabled = IIf(OptDiscrete4.Checked = True, False, True)
        ImgListFrom4.Enabled = False
        ImgListTo4.Enabled = False
        ' Setting Checked from code does not raise CheckedChanged in ASP.NET, so
        ' OptRange4_CheckedChanged does not run here and row 4's discrete table in the session is
        ' left in place.
        OptRange4.Checked = IIf(OptDiscrete4.Checked = True, False, True)
        ' The summary box and select-items button follow the discrete option, so they are usable
        ' only in discrete mode.
        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
    End Sub
    ''' <summary>
    ''' Range mode for row 1: the From/To boxes follow the option's state, the discrete controls
    ''' take the opposite state, and any discrete selection table for the row is dropped. Row n
    ''' ticks FilterCheck n+2 and enables cmbFrom and cmbTo n+2, so row 1 pairs with FilterCheck3,
    ''' cmbFrom3 and cmbTo3.
    ''' </summary>
    Protected Sub OptRange1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange1.CheckedChanged
        TxtFrom1.Enabled = OptRange1.Checked
        TxtTo1.Enabled = OptRange1.Checked
        ' The picker images are enabled whether OptRange1 was checked or cleared.
        ImgListFrom1.Enabled = True
        ImgListTo1.Enabled = True
        ' OptDiscrete1 ends up the opposite of OptRange1, and the next two lines copy that value
        ' to the discrete controls.
        OptDiscrete1.Checked = IIf(OptRange1.Checked = True, False, True)
        txtDiscrete1.Enabled = OptDiscrete1.Checked
        btnSelectItems1.Enabled = OptDiscrete1.Checked
        ' Runs on every change of the option, including when it is cleared; if row 1 has no table,
        ' the call only hides the grid panel.
        fp_RemoveDataTbl("1")
        ' The paired filter check is ticked and its combos enabled unconditionally, even when
        ' OptRange1 was cleared.
        FilterCheck3.Checked = True
        cmbFrom3.Enabled = True
        cmbTo3.Enabled = True
    End Sub

    ''' <summary>
    ''' Same steps as OptRange1_CheckedChanged for row 2, paired with FilterCheck4, cmbFrom4 and
    ''' cmbTo4.
    ''' </summary>
    Protected Sub OptRange2_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange2.CheckedChanged
        TxtFrom2.Enabled = OptRange2.Checked
        TxtTo2.Enabled = OptRange2.Checked
        ImgListFrom2.Enabled = True
        ImgListTo2.Enabled = True
        OptDiscrete2.Checked = IIf(OptRange2.Checked = True, False, True)
        txtDiscrete2.Enabled = OptDiscrete2.Checked
        btnSelectItems2.Enabled = OptDiscrete2.Checked
        fp_RemoveDataTbl("2")
        FilterCheck4.Checked = True
        cmbFrom4.Enabled = True
        cmbTo4.Enabled = True
    End Sub

    ''' <summary>
    ''' Same steps for row 3, paired with FilterCheck5, cmbFrom5 and cmbTo5.
    ''' </summary>
    Protected Sub OptRange3_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange3.CheckedChanged
        TxtFrom3.Enabled = OptRange3.Checked
        TxtTo3.Enabled = OptRange3.Checked
        ImgListFrom3.Enabled = True
        ImgListTo3.Enabled = True
        OptDiscrete3.Checked = IIf(OptRange3.Checked = True, False, True)
        txtDiscrete3.Enabled = OptDiscrete3.Checked
        btnSelectItems3.Enabled = OptDiscrete3.Checked
        fp_RemoveDataTbl("3")
        FilterCheck5.Checked = True
        cmbFrom5.Enabled = True
        cmbTo5.Enabled = True
    End Sub
    ''' <summary>
    ''' Same steps for row 4, paired with FilterCheck6, cmbFrom6 and cmbTo6.
    ''' </summary>
    Protected Sub OptRange4_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange4.CheckedChanged
        TxtFrom4.Enabled = OptRange4.Checked
        TxtTo4.Enabled = OptRange4.Checked
        ImgListFrom4.Enabled = True
        ImgListTo4.Enabled = True
        OptDiscrete4.Checked = IIf(OptRange4.Checked = True, False, True)
        txtDiscrete4.Enabled = OptDiscrete4.Checked
        btnSelectItems4.Enabled = OptDiscrete4.Checked
        fp_RemoveDataTbl("4")
        FilterCheck6.Checked = True
        cmbFrom6.Enabled = True
        cmbTo6.Enabled = True
    End Sub
    ''' <summary>
    ''' Removes one filter row's discrete-item table from the session DataSet and sets the row's
    ''' summary text back to "Select Items". Tables are named _SelectItem plus the row id, and rows
    ''' 5 and 6 also drop _SelectItem10 and _SelectItem11. Nothing happens when
    ''' Session("ds_Filters") is absent, and an id outside 1 to 6 only hides the grid panel.
    ''' </summary>
    Sub fp_RemoveDataTbl(ByRef pTblId As String)

        If Not Session("ds_Filters") Is Nothing Then

            Select Case pTblId

                Case "1"
                    ' DataTableCollection's name indexer returns Nothing for an absent table,
                    ' while Tables.Remove by name throws ArgumentException, so each removal is
                    ' guarded by this lookup.
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem1") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem1")
                        ' The summary text is reset only when a table was actually removed.
                        txtDiscrete1.Text = "Select Items"
                    End If
                Case "2"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem2") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem2")
                        txtDiscrete2.Text = "Select Items"
                    End If
                Case "3"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem3") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem3")
                        txtDiscrete3.Text = "Select Items"
                    End If
                Case "4"
                    If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem4") Is Nothing Then
                        CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem4")
                        txtDiscrete4.Text = "Select Items"
                    End If
                Case "5"
                    If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem5") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem5")
                            txtDiscrete5.Text = "Select Items"
                        End If
                        ' _SelectItem10 is removed whether or not _SelectItem5 existed. Example:
                        ' if only _SelectItem10 is present, it goes and txtDiscrete5 keeps its
                        ' text; if both are present, both go and the text becomes "Select Items".
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem10") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem10")
                        End If
                    End If
                Case "6"
                    If Not CType(Session("ds_Filters"), DataSet) Is Nothing Then
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem6") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem6")
                            txtDiscrete6.Text = "Select Items"
                        End If
                        ' Row 6 likewise drops _SelectItem11 along with _SelectItem6.
                        If Not CType(Session("ds_Filters"), DataSet).Tables("_SelectItem11") Is Nothing Then
                            CType(Session("ds_Filters"), DataSet).Tables.Remove("_SelectItem11")
                        End If
                    End If

            End Select
            ' The selection grid is hidden whenever a session DataSet exists, even if no table
            ' matched, so it does not keep showing items that were just removed.
            pnlgrid.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Returns every filter to its starting state: selections and lists are cleared, all six rows
    ''' are put in range mode with empty, disabled From/To boxes, the combos are hidden, and the
    ''' session DataSet is discarded. Option and check states are set from code, so no
    ''' CheckedChanged handler runs and the FilterChecks stay cleared even though OptRange1 to 6 end
    ''' up checked.
    ''' </summary>
    Sub fp_ResetAll()

        ' Selections are cleared before the lists are emptied below, and nothing is reselected
        ' afterwards.
        cmbFrom3.SelectedValue = Nothing
        cmbFrom4.SelectedValue = Nothing
        cmbFrom5.SelectedValue = Nothing
        cmbFrom6.SelectedValue = Nothing
        cmbTo3.SelectedValue = Nothing
        cmbTo4.SelectedValue = Nothing
        cmbTo5.SelectedValue = Nothing
        cmbTo6.SelectedValue = Nothing

        FilterCheck1.Checked = False
        FilterCheck2.Checked = False
        FilterCheck3.Checked = False
        FilterCheck4.Checked = False
        FilterCheck5.Checked = False
        FilterCheck6.Checked = False
        FilterCheck7.Checked = False
        FilterCheck8.Checked = False

        ' Setting SelectedValue to a value that is not among the list's items throws
        ' ArgumentOutOfRangeException, so both date lists must contain an "All Dates" item by this
        ' point.
        cmbDate1.SelectedValue = "All Dates"
        cmbDate2.SelectedValue = "All Dates"
        ' With the DataSet gone, fp_RemoveDataTbl does nothing and no longer hides the grid until
        ' a new DataSet is stored, which is why pnlgrid is hidden explicitly below.
        Session("ds_Filters") = Nothing
        cmbFrom3.Items.Clear()
        cmbFrom3.Enabled = False
        cmbFrom4.Items.Clear()
        cmbFrom4.Enabled = False
        cmbFrom5.Items.Clear()
        cmbFrom5.Enabled = False
        cmbFrom6.Items.Clear()
        cmbFrom6.Enabled = False
        cmbTo3.Items.Clear()
        cmbTo3.Enabled = False
        cmbTo4.Items.Clear()
        cmbTo4.Enabled = False
        cmbTo5.Items.Clear()
        cmbTo5.Enabled = False
        cmbTo6.Items.Clear()
        cmbTo6.Enabled = False
        txtDiscrete1.Text = "Select Items"
        txtDiscrete1.Enabled = False
        txtDiscrete2.Text = "Select Items"
        txtDiscrete2.Enabled = False
        txtDiscrete3.Text = "Select Items"
        txtDiscrete3.Enabled = False
        txtDiscrete4.Text = "Select Items"
        txtDiscrete4.Enabled = False
        txtDiscrete5.Text = "Select Items"
        txtDiscrete5.Enabled = False
        txtDiscrete6.Text = "Select Items"
        txtDiscrete6.Enabled = False
        btnSelectItems1.Enabled = False
        btnSelectItems2.Enabled = False
        btnSelectItems3.Enabled = False
        btnSelectItems4.Enabled = False
        btnSelectItems5.Enabled = False
        btnSelectItems6.Enabled = False
        OptRange1.Checked = True
        OptRange2.Checked = True
        OptRange3.Checked = True
        OptRange4.Checked = True
        OptRange5.Checked = True
        OptRange6.Checked = True

        OptDiscrete1.Checked = False
        OptDiscrete2.Checked = False
        OptDiscrete3.Checked = False
        OptDiscrete4.Checked = False
        OptDiscrete5.Checked = False
        OptDiscrete6.Checked = False
        ' Only the data source reference is dropped; DataBind is not called here, and the grid is
        ' kept out of view by hiding pnlgrid.
        gridSI.DataSource = Nothing

        TxtFrom1.Text = Nothing
        TxtFrom2.Text = Nothing
        TxtFrom3.Text = Nothing
        TxtFrom4.Text = Nothing
        TxtFrom5.Text = Nothing
        TxtFrom6.Text = Nothing
        TxtTo1.Text = Nothing
        TxtTo2.Text = Nothing
        TxtTo3.Text = Nothing
        TxtTo4.Text = Nothing
        TxtTo5.Text = Nothing
        TxtTo6.Text = Nothing
        pnlgrid.Visible = False

        ' After a reset the range inputs are the text boxes: the combos are hidden, and the text
        ' boxes and picker images are visible but disabled until a row's option handler enables
        ' them.
        cmbFrom3.Visible = False
        cmbFrom4.Visible = False
        cmbFrom5.Visible = False
        cmbFrom6.Visible = False
        cmbTo3.Visible = False
        cmbTo4.Visible = False
        cmbTo5.Visible = False
        cmbTo6.Visible = False

        TxtFrom1.Visible = True
        TxtFrom2.Visible = True
        TxtFrom3.Visible = True
        TxtFrom4.Visible = True
        TxtFrom5.Visible = True
        TxtFrom6.Visible = True
        TxtTo1.Visible = True
        TxtTo2.Visible = True
        TxtTo3.Visible = True
        TxtTo4.Visible = True
        TxtTo5.Visible = True
        TxtTo6.Visible = True
        ImgListFrom1.Visible = True
        ImgListFrom2.Visible = True
        ImgListFrom3.Visible = True
        ImgListFrom4.Visible = True
        ImgListFrom5.Visible = True
        ImgListFrom6.Visible = True
        ImgListTo1.Visible = True
        ImgListTo2.Visible = True
        ImgListTo3.Visible = True
        ImgListTo4.Visible = True
        ImgListTo5.Visible = True
        ImgListTo6.Visible = True
        TxtFrom1.Enabled = False
        TxtFrom2.Enabled = False
        TxtFrom3.Enabled = False
        TxtFrom4.Enabled = False
        TxtFrom5.Enabled = False
        TxtFrom6.Enabled = False
        TxtTo1.Enabled = False
        TxtTo2.Enabled = False
        TxtTo3.Enabled = False
        TxtTo4.Enabled = False
        TxtTo5.Enabled = False
        TxtTo6.Enabled = False
        ImgListFrom1.Enabled = False
        ImgListFrom2.Enabled = False
        ImgListFrom3.Enabled = False
        ImgListFrom4.Enabled = False
        ImgListFrom5.Enabled = False
        ImgListFrom6.Enabled = False
        ImgListTo1.Enabled = False
        ImgListTo2.Enabled = False
        ImgListTo3.Enabled = False
        ImgListTo4.Enabled = False
        ImgListTo5.Enabled = False
        ImgListTo6.Enabled = False

    End Sub
    ''' <summary>
    ''' Runs on every request just before rendering, so the client handlers are attached after any
    ''' postback logic, whatever the control state. Each of the twelve range boxes calls GetItems
    ''' with 'FilterComboTableAjax' on key up and, on blur, hides the shared 'lstMatch' list box,
    ''' passing its own id.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        TxtFrom1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom1')")
        ' Turning off browser autocomplete keeps the browser's own suggestion list from appearing
        ' alongside lstMatch.
        TxtFrom1.Attributes.Add("autocomplete", "off")

        TxtTo1.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo1.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo1')")
        TxtTo1.Attributes.Add("autocomplete", "off")

        TxtFrom2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom2')")
        TxtFrom2.Attributes.Add("autocomplete", "off")

        TxtTo2.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo2.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo2')")
        TxtTo2.Attributes.Add("autocomplete", "off")

        TxtFrom3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom3')")
        TxtFrom3.Attributes.Add("autocomplete", "off")

        TxtTo3.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo3.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo3')")
        TxtTo3.Attributes.Add("autocomplete", "off")

        TxtFrom4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom4')")
        TxtFrom4.Attributes.Add("autocomplete", "off")

        TxtTo4.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo4.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo4')")
        TxtTo4.Attributes.Add("autocomplete", "off")

        TxtFrom5.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom5.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom5')")
        TxtFrom5.Attributes.Add("autocomplete", "off")

        TxtFrom6.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtFrom6.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtFrom6')")
        TxtFrom6.Attributes.Add("autocomplete", "off")

        TxtTo5.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo5.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo5')")
        TxtTo5.Attributes.Add("autocomplete", "off")

        TxtTo6.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'FilterComboTableAjax',false)")
        TxtTo6.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtTo6')")
        TxtTo6.Attributes.Add("autocomplete", "off")

        ' Returning false from onclick cancels the button's postback, so closing runs only through
        ' LogoutNavigator on the client.
        cmdClose.Attributes.Add("onclick", "javascript:LogoutNavigator();return false;")
        ' The link gets the same script as its href, so clicking it runs LogoutNavigator instead
        ' of navigating.
        lnkClose.Attributes.Add("href", "javascript:LogoutNavigator();")

    End Sub

    ''' <summary>
    ''' Loads the captions for one group of custom fields from the CustomLabel table into session
    ''' keys: 3 Expense Log flags, or 5 Employee, 7 Project or 5 Client fields. Each key first gets
    ''' its default caption and is overwritten only by a non-blank stored caption, so readers of a
    ''' loaded group always find a value. An unknown group name sets nothing.
    ''' </summary>
    Private Sub fp_GetCustomLabel(ByRef pLabelName As String)

        Dim lcmd_profile As OleDbCommand
        Dim lstr_value As String
        lcmd_profile = New OleDbCommand
        Try
        ' The command borrows the OleDb connection stored in Session("cnGlobal"), which must
        ' already be open for ExecuteScalar. Only the command is disposed in Finally, so the
        ' connection stays with the session.
        lcmd_profile.Connection = Session("cnGlobal")

        Select Case pLabelName
            Case "ELCustomLabelFlag"
                Session("ELCustomLabelFlag1") = "Flag1"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag1'"
                ' With no matching row, ExecuteScalar returns Nothing, and concatenating "" turns
                ' it into an empty string so Trim can be called. For example, a missing Flag1
                ' caption leaves the key at "Flag1".
                lstr_value = lcmd_profile.ExecuteScalar() & ""

                ' Whitespace-only captions count as blank: a stored "   " trims to "" and the
                ' default is kept.
                If lstr_value.Trim <> "" Then
                    Session("ELCustomLabelFlag1") = lstr_value
                End If

                Session("ELCustomLabelFlag2") = "Flag2"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag2'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("ELCustomLabelFlag2") = lstr_value
                End If

                Session("ELCustomLabelFlag3") = "Flag3"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='Flag3'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("ELCustomLabelFlag3") = lstr_value
                End If

            ' Employee maps fields Other1 to Other5 onto keys gs_Employee_CusLabels_1 to _5, with
            ' defaults "Custom 1" to "Custom 5".
            Case "gs_Employee_CusLabels"
                Session("gs_Employee_CusLabels_1") = "Custom 1"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other1'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Employee_CusLabels_1") = lstr_value
                End If

                Session("gs_Employee_CusLabels_2") = "Custom 2"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other2'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Employee_CusLabels_2") = lstr_value
                End If

                Session("gs_Employee_CusLabels_3") = "Custom 3"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other3'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Employee_CusLabels_3") = lstr_value
                End If

                Session("gs_Employee_CusLabels_4") = "Custom 4"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other4'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Employee_CusLabels_4") = lstr_value
                End If

                Session("gs_Employee_CusLabels_5") = "Custom 5"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='Other5'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Employee_CusLabels_5") = lstr_value
                End If

            ' Project uses the same pattern with seven fields, Other1 to Other7.
            Case "gs_Project_CusLabels"
                Session("gs_Project_CusLabels_1") = "Custom 1"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other1'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_1") = lstr_value
                End If

                Session("gs_Project_CusLabels_2") = "Custom 2"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other2'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_2") = lstr_value
                End If

                Session("gs_Project_CusLabels_3") = "Custom 3"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other3'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_3") = lstr_value
                End If

                Session("gs_Project_CusLabels_4") = "Custom 4"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other4'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_4") = lstr_value
                End If

                Session("gs_Project_CusLabels_5") = "Custom 5"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other5'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_5") = lstr_value
                End If

                Session("gs_Project_CusLabels_6") = "Custom 6"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other6'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_6") = lstr_value
                End If

                Session("gs_Project_CusLabels_7") = "Custom 7"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='Other7'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("gs_Project_CusLabels_7") = lstr_value
                End If

            ' Client uses five fields, Other1 to Other5, under Client_CustomLabel_1 to _5.
            Case "Client_CustomLabel"
                Session("Client_CustomLabel_1") = "Custom 1"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other1'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("Client_CustomLabel_1") = lstr_value
                End If

                Session("Client_CustomLabel_2") = "Custom 2"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other2'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("Client_CustomLabel_2") = lstr_value
                End If

                Session("Client_CustomLabel_3") = "Custom 3"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other3'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("Client_CustomLabel_3") = lstr_value
                End If

                Session("Client_CustomLabel_4") = "Custom 4"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other4'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("Client_CustomLabel_4") = lstr_value
                End If

                Session("Client_CustomLabel_5") = "Custom 5"
                lcmd_profile.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='Other5'"
                lstr_value = lcmd_profile.ExecuteScalar() & ""
                If lstr_value.Trim <> "" Then
                    Session("Client_CustomLabel_5") = lstr_value
                End If

        End Select
        Finally
            ' Runs even if a query throws, so the command is released while the exception still
            ' reaches the caller; session keys set before the failure keep their values.
            lcmd_profile.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Field lists 7 and 8 both pass the changed list itself to fp_FillCombos, so one routine
    ''' serves both, told apart by the sender.
    ''' </summary>
    Protected Sub cmbField7_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField7.SelectedIndexChanged
        If CType(sender, DropDownList).SelectedValue IsNot Nothing Then
            fp_FillCombos(sender)
        End If
    End Sub

    Protected Sub cmbField8_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbField8.SelectedIndexChanged
        If CType(sender, DropDownList).SelectedValue IsNot Nothing Then
            fp_FillCombos(sender)
        End If
    End Sub

    ''' <summary>
    ''' Rows 5 and 6 open the selection grid through fp_ShowFilterGrid, passing the clicked button
    ''' so one routine serves both rows.
    ''' </summary>
    Protected Sub btnSelectItems5_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems5.Click
            fp_ShowFilterGrid(sender)
    End Sub
    Protected Sub btnSelectItems6_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSelectItems6.Click
            fp_ShowFilterGrid(sender)
    End Sub

    ''' <summary>
    ''' Range mode for row 5 follows the pattern of rows 1 to 4, but it only ticks FilterCheck7 and
    ''' leaves the combos' enabled state unchanged; row 6 does the same with FilterCheck8.
    ''' </summary>
    Protected Sub OptRange5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange5.CheckedChanged
        TxtFrom5.Enabled = OptRange5.Checked
        TxtTo5.Enabled = OptRange5.Checked
        ImgListFrom5.Enabled = True
        ImgListTo5.Enabled = True
        OptDiscrete5.Checked = IIf(OptRange5.Checked = True, False, True)
        txtDiscrete5.Enabled = OptDiscrete5.Checked
        btnSelectItems5.Enabled = OptDiscrete5.Checked

        ' For row 5 this also drops the _SelectItem10 table, because fp_RemoveDataTbl handles the
        ' two together.
        fp_RemoveDataTbl("5")
        FilterCheck7.Checked = True
    End Sub

    Protected Sub OptRange6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptRange6.CheckedChanged
        TxtFrom6.Enabled = OptRange6.Checked
        TxtTo6.Enabled = OptRange6.Checked
        ImgListFrom6.Enabled = True
        ImgListTo6.Enabled = True
        OptDiscrete6.Checked = IIf(OptRange6.Checked = True, False, True)
        txtDiscrete6.Enabled = OptDiscrete6.Checked
        btnSelectItems6.Enabled = OptDiscrete6.Checked

        ' Drops both _SelectItem6 and _SelectItem11.
        fp_RemoveDataTbl("6")
        FilterCheck8.Checked = True
    End Sub
    ''' <summary>
    ''' Mirror of OptDiscrete4_CheckedChanged for row 5: the range boxes are enabled only when
    ''' discrete is cleared, the picker images are always disabled, and OptRange5 is set to the
    ''' opposite. No session table is touched, since setting OptRange5.Checked in code raises no
    ''' event.
    ''' </summary>
    Protected Sub OptDiscrete5_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete5.CheckedChanged
        TxtFrom5.Enabled = IIf(OptDiscrete5.Checked = True, False, True)
        TxtTo5.Enabled = IIf(OptDiscrete5.Checked = True, False, True)
        ImgListFrom5.Enabled = False
        ImgListTo5.Enabled = False
        OptRange5.Checked = IIf(OptDiscrete5.Checked = True, False, True)
        txtDiscrete5.Enabled = OptDiscrete5.Checked
        btnSelectItems5.Enabled = OptDiscrete5.Checked
    End Sub
End Class
