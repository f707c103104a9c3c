' Saves an edited timecard entry when the update command is clicked, reading a zero-hour setting
' through the session's shared connection. It validates the edit panel's fields, showing a browser
' alert and returning early on failure. It then calls updateTimeEntry, disables the save controls
' unless the session marks add-new mode, rebinds the grid, restores the selected row from
' ViewState and hides the edit panel.
Option Strict Off
Option Explicit On

Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.ClientDoc
Imports CrystalDecisions.ReportAppServer.Controllers
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportAppServer.Prompting
Imports CrystalDecisions.ReportAppServer.DataDefModel

Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    'Paging

#Region "Variable declarations"

#End Region


#Region "Edit/Update"

    Private Sub fp_cmdUpdateClick(ByVal sender As System.Object)

        ' An empty time-entry ID means no entry is being edited, so the handler does nothing.
        If txtTEID.Text.Trim.Equals(String.Empty) Then
        Else

            ' The setting read here decides which validation branch runs below.
            Dim blnAllowZeroHourEntry As Boolean = ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), _
                                                                  "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", _
                                                                  False, "")

            'Validations
            'Timecard Entries
            If Not txtaHours.Visible Then
                ' When one hours box is hidden, it takes the visible box's text, so the checks
                ' below see the same value in both boxes.
                txtaHours.Text = txtTEHours.Text
            End If
            If Not txtTEHours.Visible Then
                txtTEHours.Text = txtaHours.Text
            End If
            ' A failed check registers an alert script and returns before the refresh and panel
            ' hide at the end, so the panel keeps the user's input.
            If (txtEmpProj.Text.Trim.Equals(String.Empty) Or txtEmpProj2.Text.Trim.Equals(String.Empty) Or txtActivity.Text.Trim.Equals(String.Empty)) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", _
                                    "<script language=Javascript> alert('Please enter required fields.'); </script>")
                Exit Sub
            End If
            If (txtaHours.Text.Trim.Length <= 0 Or txtTEHours.Text.Trim.Length <= 0) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", _
                                    "<script language=Javascript> alert('Hours field cannot be empty.'); </script>")
                Exit Sub
            End If

            If blnAllowZeroHourEntry Then
                If updateTimeEntry() = False Then
                Else
                    ' After a successful update, the save controls stay enabled only while the
                    ' session flag marks add-new mode.
                    If Session("RBAddNewModeTE") = True Then
                    Else
                        cmdSave.Enabled = False
                        lnkSave.Enabled = False
                    End If
                End If
            Else
                ' The comparison is on exact text: "0" or "0.0" in either box disables both save
                ' controls and returns without saving, refreshing or hiding the panel.
                If (txtaHours.Text = "" Or txtaHours.Text = "0" Or txtaHours.Text = "0.0" Or txtTEHours.Text = "" Or txtTEHours.Text = "0" Or txtTEHours.Text = "0.0") Then
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False
                    Exit Sub
                Else

                    If updateTimeEntry() = False Then
                    Else
                        If Session("RBAddNewModeTE") = True Then
                        Else
                            cmdSave.Enabled = False
                            lnkSave.Enabled = False
                        End If
                    End If
                End If
            End If

            ' This runs whether or not updateTimeEntry succeeded, and rebinds the grid on its
            ' current page.
            fp_Refresh(gridTE.CurrentPageIndex)

            ' The ViewState index is restored and its row checkbox ticked, then cleared so a later
            ' click does not reuse it.
            If gridTE.SelectedItem Is Nothing = False Then
                gridTE.SelectedIndex = Me.ViewState("ReturnGridSelectedIndex")
                CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True
                Me.ViewState("ReturnGridSelectedIndex") = Nothing
            End If

            'Hide Panel
            fp_HideEditPanel(False)

        End If

    End Sub

#End Region

End Class
End Namespace
