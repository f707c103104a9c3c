' Loads the time entry picked in the grid into the edit controls, then decides which edit buttons
' stay usable and saves the user's display settings. FillTimeEntryDetails reads the entry ID from
' the selected row and fetches the record through a TimeEntry object over the session connection.
' It then runs several passes that set the update and delete buttons from the session permission
' flags, the bill status, the approval state and the closing date. A later pass overwrites an
' earlier one, so the order of these passes decides what the user can do. fp_SaveDisplaySettings
' packs the current view choices into one comma-separated string and writes it under the user's
' ID.
Imports Jayrock.Json
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Leaves the controls alone if the grid cell has no ID or the details query returns False. The
    ''' button passes below only run after a record has loaded.
    ''' </summary>
    Public Sub FillTimeEntryDetails()
        'Fills time entry Detail with data from Database

        Dim objTE As DORVEDOR_TimeEntry.TimeEntry

        ' Runs before the empty-ID check, so it happens even when no entry is loaded.
        fp_HideEditPanel(False)


        If gridTE.SelectedItem.Cells(2).Text = String.Empty Then
            Exit Sub
        End If

        txtTEID.Text = gridTE.SelectedItem.Cells(2).Text

        txtActivity.Visible = True
        txtEmpProj2.Visible = True

        ddMonth2.Visible = True
        ddDay2.Visible = True
        ddYear2.Visible = True

        setSecurity()


        ' The provider is matched without regard to case: "JET" selects the MSAccess dialect and
        ' any other value selects SQL. Both use the same session connection.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            objTE = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.MSAccess)
        Else
            objTE = New DORVEDOR_TimeEntry.TimeEntry(CType(Session("cnGlobal"), OleDb.OleDbConnection), BQENUMS.DORVEDOR_DataBaseType.SQL)
        End If

        objTE.TEID = gridTE.SelectedItem.Cells(2).Text

        If objTE.GetTimeEntryDetails("") Then
            ddDay2.SelectedValue = objTE.TEDate.Day
            ddMonth2.SelectedValue = objTE.TEDate.Month
            ddYear2.SelectedValue = objTE.TEDate.Year

            ' View-by index 0 or 2 puts the project in the second box and the employee in the
            ' first; any other index swaps them.
            If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 2) Then
                txtEmpProj2.Text = objTE.ProjectID
                txtEmpProj.Text = objTE.EmployeeID
            Else
                txtEmpProj.Text = objTE.ProjectID
                txtEmpProj2.Text = objTE.EmployeeID
            End If

            txtProjectName.Text = objTE.ProjectName

            txtActivity.Text = objTE.ActivityID
            txtaHours.Text = objTE.aHours
            txtTEHours.Text = objTE.TEHours

            Dim tmpObj As Object = Nothing
            Dim tmpDate As String = ""                  'used for times !
            ' With the invariant culture, 13:05 becomes "1:05 PM". This must match a dropdown
            ' value exactly, or the current selection is kept.
            Const kDateFormat As String = "h:mm tt"

            If Not IsDBNull(objTE.StartTime) Then
                tmpDate = objTE.StartTime.ToString(kDateFormat, System.Globalization.DateTimeFormatInfo.InvariantInfo)
                tmpObj = ddStartTime.Items.FindByValue(tmpDate)
                If Not tmpObj Is Nothing Then
                    ddStartTime.SelectedValue = tmpObj.ToString
                End If
            End If

            If Not IsDBNull(objTE.StopTime) Then
                tmpDate = objTE.StopTime.ToString(kDateFormat, System.Globalization.DateTimeFormatInfo.InvariantInfo)
                tmpObj = ddStopTime.Items.FindByValue(tmpDate)
                If Not tmpObj Is Nothing Then
                    ddStopTime.SelectedValue = tmpObj.ToString
                End If
            End If

            txtTECostRate.Text = objTE.CostRate
            txtTEBillRate.Text = objTE.BillRate
            txtTETax1.Text = objTE.Tax1
            txtTETax2.Text = objTE.Tax2
            txtTETax3.Text = objTE.Tax3
            txtTEMemo.Text = objTE.Memo
            txtTEDescription.Text = objTE.Description

            chkBillable.Checked = objTE.Billable
            chkApproved.Checked = objTE.IsApproved
            OvertimeCheckBox.Checked = objTE.IsOverTime
            chkXtra.Checked = objTE.ExtraWork
            chkComp.Checked = objTE.IsCompTime

            chkSubmit.Checked = objTE.ApprovalStatus


            ' The custom field is copied only when the session flag is the string "True";
            ' otherwise the box keeps its previous text.
            If Session("HasCustomField1") = "True" Then
                txtTEOther1.Text = objTE.TEOther1
            End If

            txtOther1.Text = objTE.Other1
            txtOther2.Text = objTE.Other2
            txtOther3.Text = objTE.Other3

            chkMemoOnJournal.Checked = objTE.ShowMemoOnJournal
            chkMemoOnInvoice.Checked = objTE.ShowMemoOnInvoice
            chkFlag1.Checked = objTE.Flag1
            chkFlag2.Checked = objTE.Flag2
            chkFlag3.Checked = objTE.Flag3

            ' The buttons start enabled and are then narrowed. Several later passes reset them,
            ' and the last pass that touches a button wins.
            cmdUpdate.Enabled = True
            lnkUpdate.Enabled = True
            cmdDelete.Enabled = True
            lnkDelete.Enabled = True

            ' Status "P" marks the entry as billed. A billed entry is fully locked unless
            ' billed-edit is allowed; in that case the per-action update and delete flags decide.
            If objTE.BillStatus = "P" And objTE.BillStatus <> String.Empty Then
                chkBillStatus.Checked = True 'True = already billed, false open to bill
                If Session("gi_TEAllowBilledEdit") = False Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                Else
                    If Session("giTEAllowUpdate") = True Then
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                    Else
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                    End If

                    If Session("giTEAllowDelete") = True Then
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    Else
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                    End If
                End If
            Else
                chkBillStatus.Checked = False
                If Session("giTEAllowUpdate") = True Then
                    cmdUpdate.Enabled = True
                    lnkUpdate.Enabled = True
                Else
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If

                If Session("giTEAllowDelete") = True Then
                    cmdDelete.Enabled = True
                    lnkDelete.Enabled = True
                Else
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If
            End If
            'show submit as checked if posted
            chkApproved.Checked = objTE.IsApproved
            ' An approved (posted) entry overrides the bill-status decision above. For example, an
            ' entry with billed-edit allowed but posted-edit denied ends up with all four buttons
            ' disabled.
            If chkApproved.Checked Then
                If Session("gi_TEAllowPostedEdit") = True Then
                    If Session("giTEAllowUpdate") = True Then
                        cmdUpdate.Enabled = True
                        lnkUpdate.Enabled = True
                    Else
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                    End If

                    If Session("giTEAllowDelete") = True Then
                        cmdDelete.Enabled = True
                        lnkDelete.Enabled = True
                    Else
                        cmdDelete.Enabled = False
                        lnkDelete.Enabled = False
                    End If
                Else
                    lnkUpdate.Enabled = False
                    cmdUpdate.Enabled = False
                    cmdDelete.Enabled = False
                    lnkDelete.Enabled = False
                End If

            End If

            ' An existing entry is being edited, so Save is off and Cancel is on.
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdCancelAll.Enabled = True
            lnkCancelAll.Enabled = True

            ' Any failure in the vendor-bill check is swallowed, and the icon keeps whatever state
            ' it had before.
            Try

                Dim cExceptionNo As Short
                Dim SQLVB As String
                Dim resultVB As String = ""
                Dim teGuid As Guid
                ' The SQL branch wraps the GUID in quotes and braces; the other branch uses braces
                ' alone as the literal.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    SQLVB = "SELECT COUNT(*) FROM TimeEntry WHERE TEID = '{" & gridTE.SelectedItem.Cells(2).Text & "}' And VendorBillID <>''  "
                Else
                    SQLVB = "SELECT COUNT(*) FROM TimeEntry WHERE TEID = {" & gridTE.SelectedItem.Cells(2).Text & "} And VendorBillID <> ''  "
                End If

                ' The query runs only when the cell parses as a GUID; otherwise the count is taken
                ' as "0" and the icon is hidden.
                If Guid.TryParse(gridTE.SelectedItem.Cells(2).Text, teGuid) Then
                    resultVB = ControlHoursChecker.gf_ExecuteQueryScalar(SQLVB, Session("cnGlobal"))
                Else
                    resultVB = "0"
                End If
                ' A count above zero means the entry is tied to a vendor bill. The text is
                ' URL-encoded for the query string and then JavaScript-encoded because it sits
                ' inside a quoted string in the onclick script.
                If CInt(resultVB) > 0 Then
                    cExceptionNo = 1
                    lblVB.Visible = True
                    imgVB.Visible = True
                    imgVB.ImageUrl = "~/Images/Buttons/VendorBills.png"
                    imgVB.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?teVendorID=" & System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(txtEmpProj.Text)) & "');Nwnd.focus();")

                Else
                    imgVB.ImageUrl = ""
                    imgVB.Attributes.Remove("onclick")
                    lblVB.Visible = False
                    imgVB.Visible = False

                End If

            Catch ex As Exception

            End Try

            ' Ticks the selection checkbox in the first cell of the selected row, so the row shows
            ' as chosen.
            CType(gridTE.SelectedItem.Cells(0).FindControl("chkSelected"), CheckBox).Checked = True


            ' Re-applies the billed lock after the approval pass. chkBillStatus is only checked
            ' for status "P", so this covers "P" alone.
            If chkBillStatus.Checked = True And Session("gi_TEAllowBilledEdit") = False Then         'Can not modify a bille time entry
                cmdUpdate.Enabled = False
                lnkUpdate.Enabled = False
                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
            End If

            ' Extends the lock to both "P" and "B", but only for the update buttons; delete keeps
            ' its earlier state. When billed-edit is allowed but the update flag is not True,
            ' update is left as it was.
            If objTE.BillStatus <> "" Then
                If objTE.BillStatus = "P" Or objTE.BillStatus = "B" Then        'With BillStatus (partil or billed) Time Entry can be modidy only if it is set permitted
                    If Session("gi_TEAllowBilledEdit") = False Then
                        cmdUpdate.Enabled = False
                        lnkUpdate.Enabled = False
                    Else
                        If Session("giTEAllowUpdate") = True Then
                            cmdUpdate.Enabled = True
                            lnkUpdate.Enabled = True
                        End If
                    End If
                End If
            End If

            ' An approved entry whose status is non-empty and neither "P" nor "B" counts as posted
            ' only; update then follows the posted-edit flag. An empty status skips this pass.
            If objTE.IsApproved = True Then
                If objTE.BillStatus <> "" Then
                    If Not (objTE.BillStatus = "P") And Not (objTE.BillStatus = "B") Then       'Not billed, just only Posted
                        If Session("gi_TEAllowPostedEdit") = False Then
                            cmdUpdate.Enabled = False
                            lnkUpdate.Enabled = False
                        Else
                            If Session("giTEAllowUpdate") = True Then
                                cmdUpdate.Enabled = True
                                lnkUpdate.Enabled = True
                            End If
                        End If
                    End If
                End If
            End If

            Dim tmpDateC As String = ""
            ' The date is rebuilt from the day, month and year dropdowns that were just set from
            ' the entry.
            tmpDateC = ControlHoursChecker.gf_ConvertDateToString(ddDay2.SelectedValue, ddMonth2.SelectedValue, ddYear2.SelectedValue)
            ' An empty closing date means no period is closed. Otherwise, an entry dated on or
            ' before it cannot be updated, though delete is unaffected.
            If Session("gs_ClosingDate").ToString().Trim() = "" Then
            Else
                If CDate(tmpDateC) <= CDate(Session("gs_ClosingDate")) Then
                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes ten values in the listed order from 1 to 10; the username (item 0) is passed
    ''' separately rather than placed in the string. Checkbox states become -1 for True and 0 for
    ''' False, so a value might read "0,ABC,2,4,10,3,1,-1,0,-1". Any error is swallowed, and the
    ''' settings are then simply not saved.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        'Variables Settings
        '            0. Username Settings
        '            1. cmbView       Index
        '            2. txtEmpProj    Text
        '            3. cmbPeriod     Index
        '            4. ddMonth       Index
        '            5. ddDay         Index
        '            6. ddYear        Index
        '            7. ddRows        Index
        '            8. chkFilters
        '            9. chkMatchByName
        '            10. chkShowTotals
        Try
            ' The user ID is upper-cased so the same user maps to one settings key regardless of
            ' case.
            Dim pUsername As String = Session("gs_UserID").ToUpper
            Dim sValue As String


            sValue = cmbViewBy.SelectedIndex
            sValue = sValue & "," & txtEmpProj.Text
            sValue = sValue & "," & cmbPeriod.SelectedIndex
            sValue = sValue & "," & ddMonth.SelectedIndex
            sValue = sValue & "," & ddDay.SelectedIndex
            sValue = sValue & "," & ddYear.SelectedIndex
            sValue = sValue & "," & ddRows.SelectedIndex
            sValue = sValue & "," & CType(chkFilters.Checked, Integer)
            sValue = sValue & "," & CType(chkMatchByName.Checked, Integer)
            sValue = sValue & "," & CType(chkShowTotals.Checked, Integer)

            ControlHoursChecker.gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "TCSV_DisplaySettings", sValue, True, pUsername)


        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
