' Handles a paged list of time entries. fp_Refresh turns the selected view, the typed ID and a
' date period into a WHERE clause and keeps the SELECT, WHERE and full SQL in Session. It then
' counts the matching rows to size the grid pager, loads one page and, if totals are allowed, sums
' total, billable and non-billable hours using that same WHERE text. fp_GetLastUserInfo fills the
' view, ID, period, date and row controls from a saved comma-separated settings string.
' fp_NavigateToHome clears cached tables and permission keys, saves the settings and hands control
' to a browser script. fp_ControlStylesforMAC shows or hides the custom-field controls.
Imports System
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportAppServer.DataDefModel


Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

    '----------------------------------------------------------------------------------
    Private Sub fp_Refresh(Optional ByVal PageNumber As Integer = 0)
        ' Marks the page as not busy through a hidden value; it is set first, so even the early
        ' exit below leaves it reset.
        txtBufferState.Value = "0"  ' initialize we are NOT Busy
        ' The default PageNumber of 0 starts at the first page, and any other value is used
        ' directly as the zero-based page index.
        If PageNumber = 0 Then
            gridTE.CurrentPageIndex = 0
        Else
            gridTE.CurrentPageIndex = PageNumber
        End If
        ' Page size comes from the rows drop-down value, and the same value later limits the rows
        ' fetched per page.
        gridTE.PageSize = CInt(ddRows.SelectedValue)

        ' With no ID entered, no query runs: the grid is hidden, the message is shown, the totals
        ' panel is hidden through both visibility and display, and the Session filters keep their
        ' earlier values.
        If txtEmpProj.Text.Trim.Equals(String.Empty) Then
            gridTE.Visible = False
            MessageText.Visible = True
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            chkShowTotals.Checked = False
            Exit Sub
        End If
        Dim sPassedID As String = txtEmpProj.Text
        ' For view indexes 0 and 2 the text may carry a label after "|. ", and only the part
        ' before it is kept, so "E100|. Smith" becomes "E100". For the project view the text is
        ' used whole.
        If cmbViewBy.SelectedIndex = 0 OrElse cmbViewBy.SelectedIndex = 2 Then
            If sPassedID.Length > 0 Then
                If sPassedID.IndexOf("|. ") > -1 Then
                    sPassedID = sPassedID.Substring(0, sPassedID.IndexOf("|. "))
                End If
            End If
        End If
        ' Session("ItemID") keeps the raw ID, while sSqlID doubles each single quote so the value
        ' fits inside a quoted SQL literal, for example O'Neil becomes O''Neil.
        Session("ItemID") = sPassedID
        Dim sSqlID As String = sPassedID.Replace("'", "''")
        Dim sDateFilter, sDate As String
        ' The day, month and year drop-downs are joined into a date string, converted with CDate
        ' and combined with the period text into a condition placed after "AND".
        sDate = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        sDateFilter = GetDateFilter(cmbPeriod.SelectedItem.Text, CDate(sDate), False, "", "")

        ' Set Common Variable for this Page - TimeSheet Detail
        Session("TCSV_Select") = "SELECT TEID, TEDate, ProjectID, EmployeeID, ActivityID, aHours, TEHours, TEDescription, ProjectName, TEBill, TEPosted, TEBillStatus, TEMemoExists,VendorBillID,CreatedOn  FROM TimeEntry "
        ' The three branches differ only in the column filtered (EmployeeID for 0 and 2, ProjectID
        ' for 1), the label stored in Session("ViewBy") and which of grid columns 4 and 5 is
        ' shown; the billable check logic is the same in each.
        If cmbViewBy.SelectedIndex = 0 Then
            Session("TCSV_Where") = " WHERE EmployeeID = '" & sSqlID & "' AND " & sDateFilter & " "
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
            gridTE.Columns(5).Visible = False
            gridTE.Columns(4).Visible = True
            ' fp_GetCurrentIDs runs before the comparison below so that the current project and
            ' employee IDs in Session are up to date when compared with the last ones.
            fp_GetCurrentIDs()
            ' The billable box is reset only when a refill is requested or either ID has changed;
            ' Or, unlike OrElse, evaluates all three comparisons.
            If Session("TCSV_ReFillDDs") = True Or Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then
                Select Case UCase(txtActivity.Text)
                    Case Is = "" ' do nothing: no current filter string
                    Case Else
                        ' The activity text is split on " |. ", and a third part ending in "NB"
                        ' clears the billable box while any other third part sets it, so "A1 |.
                        ' Design |. NB" leaves it unchecked. With fewer than three parts the box
                        ' is left as it was.
                        Dim sActStr As String() = Split(txtActivity.Text, " |. ")
                        If sActStr.Length >= 3 Then ' ensure that Proper value is set w/o raising error
                            If sActStr(2).Trim.EndsWith("NB") Then
                                chkBillable.Checked = False
                            Else
                                chkBillable.Checked = True
                            End If
                        End If
                End Select
                ' Clearing the flag means a later refresh with unchanged IDs skips this block.
                Session("TCSV_ReFillDDs") = False
            End If

        ElseIf cmbViewBy.SelectedIndex = 1 Then
            Session("TCSV_Where") = " WHERE ProjectID = '" & sSqlID & "' AND " & sDateFilter & " "
            Session("ViewBy") = Session("gs_Project_CusLabels_0")
            gridTE.Columns(4).Visible = False
            gridTE.Columns(5).Visible = True
            fp_GetCurrentIDs()
            If Session("TCSV_ReFillDDs") = True Or Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then
                Select Case UCase(txtActivity.Text)
                    Case Is = "" ' do nothing: no current filter string
                    Case Else
                        Dim sActStr As String() = Split(txtActivity.Text, " |. ")
                        If sActStr.Length >= 3 Then ' ensure that Proper value is set w/o raising error
                            If sActStr(2).Trim.EndsWith("NB") Then
                                chkBillable.Checked = False
                            Else
                                chkBillable.Checked = True
                            End If
                        End If
                End Select
                Session("TCSV_ReFillDDs") = False
            End If
        ElseIf cmbViewBy.SelectedIndex = 2 Then
            Session("TCSV_Where") = " WHERE EmployeeID = '" & sSqlID & "' AND " & sDateFilter & " "
            Session("ViewBy") = Session("VNDRCustonLabel")
            gridTE.Columns(4).Visible = True
            gridTE.Columns(5).Visible = False
            fp_GetCurrentIDs()
            If Session("TCSV_ReFillDDs") = True Or Session("TCSV_CurrentProjectID") <> Session("TCSV_LastProjectID") Or Session("TCSV_CurrentEmployeeID") <> Session("TCSV_LastEmployeeID") Then
                Select Case UCase(txtActivity.Text)
                    Case Is = "" ' do nothing: no current filter string
                    Case Else
                        Dim sActStr As String() = Split(txtActivity.Text, " |. ")
                        If sActStr.Length >= 3 Then ' ensure that Proper value is set w/o raising error
                            If sActStr(2).Trim.EndsWith("NB") Then
                                chkBillable.Checked = False
                            Else
                                chkBillable.Checked = True
                            End If
                        End If
                End Select
                Session("TCSV_ReFillDDs") = False
            End If
        End If
        ' Approval conditions from fp_ApplyApprovalFilters are appended after the ID and date
        ' conditions.
        Session("TCSV_Where") = Session("TCSV_Where") & fp_ApplyApprovalFilters()
        ' The submitted-entry filters apply to this query only: the four keys are cleared at the
        ' end of this block, so the next refresh drops them unless they are set again.
        If Session("ShowSubmitted") = True Then
            ' Session("ApprovedBy") holds a ready SQL fragment, which is added unless the user is
            ' SUPERVISOR or the filter is "Rejected".
            If Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" And Session("SelectSubmittedFilter") <> "Rejected" Then
                Session("TCSV_Where") += Session("ApprovedBy")
            End If
            If Session("ShowOnlyEmployee") <> "" Then
                Session("TCSV_Where") += " AND (EmployeeID = '" & Session("ShowOnlyEmployee").ToString.Replace("'", "''") & "') "
            End If
            Session("ShowSubmitted") = False
            Session("ApprovedBy") = ""
            Session("ShowOnlyEmployee") = ""
            Session("SelectSubmittedFilter") = Nothing
        End If

        ' The count and sum queries below reuse the same WHERE text and employee filter without
        ' the ordering, so they cover exactly the rows the grid pages through.
        Session("TCSV_sSQL") = Session("TCSV_Select") & Session("TCSV_Where") & Session("gs_EmpFilter") & Session("TCSV_OrderBy") & ";"
        Dim cmdCount As New OleDbCommand("Select COUNT(*) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
        Dim iRowCount As Integer
        ' When the count comes back as DBNull, iRowCount is set to 1, so the grid stays visible.
        If Not IsDBNull(cmdCount.ExecuteScalar) Then
            iRowCount = CInt(cmdCount.ExecuteScalar)
        Else
            iRowCount = 1
        End If
        cmdCount.Dispose()
        ' VirtualItemCount gives the grid the full row count, so its pager can offer pages beyond
        ' the single page of data loaded below.
        gridTE.VirtualItemCount = iRowCount
        If iRowCount > 0 Then
            gridTE.Visible = True
            MessageText.Visible = False
        Else
            gridTE.Visible = False
            MessageText.Visible = True
            pnlTotal.Style("visibility") = "hidden"
            pnlTotal.Style("display") = "none"
            chkShowTotals.Checked = False
        End If
        ' Only one page is fetched: the page number, rows per page and the MaximumRecords cap go
        ' to gf_GetDataTable, and the result stays in _timeEntryTable for binding and for the
        ' color coding after it.
        _timeEntryTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), CStr(Session("TCSV_sSQL")), CShort(PageNumber), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)
        BindGrid(gridTE, _timeEntryTable)
        fp_Bind_VendorBillImage()
        ' Grid columns 7 and 8 follow the visibility of the two hours text boxes.
        If txtaHours.Visible = False Then
            gridTE.Columns(7).Visible = False
        Else
            gridTE.Columns(7).Visible = True
        End If
        If txtTEHours.Visible = False Then
            gridTE.Columns(8).Visible = False
        Else
            gridTE.Columns(8).Visible = True
        End If
        If _timeEntryTable.Rows.Count <= 0 Then
        End If
        fp_ColorCoding()
        ' From here on, a runtime error, such as a non-numeric sum passed to CDbl or FormatNumber,
        ' skips only the failing statement, so a label can keep its old text instead of the page
        ' failing.
        On Error Resume Next
        ' Totals are computed only when neither the system nor the user setting turns them off.
        If (Session("DoNotShowTotalsSys") = False) And Session("DoNotShowTotalsUser") = False Then
            Dim sHrs As String = gf_ExecuteQueryScalar("SELECT SUM(aHours) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & ";", Session("cnGlobal"))
            ' A SUM over no rows comes back as an empty string, which is shown as 0.
            If sHrs = "" Then
                sHrs = "0"
            End If
            lblTotHrs.Visible = True
            lblTotHrs.Text = "Total Hours = " & FormatNumber(sHrs, CInt(Session("No_Decimals")))
            Dim sSQL As String = ""
            Dim sBHrs As String = ""
            sSQL = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & " "
            ' Rows with TEBill = -1 are summed as billable, and below rows with TEBill = 0 as
            ' non-billable; rows with any other value are in neither figure.
            sSQL = sSQL & "AND (TEBill = -1);"
            sBHrs = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If sBHrs = "" Then
                sBHrs = "0"
            End If
            lblBillablePercentage.Visible = True
            lblBillableHours.Visible = True
            lblNonBillableHours.Visible = True
            If (sHrs = "0") Then
                lblBillablePercentage.Text = "Billable Percentage = 0%"
                lblBillableHours.Text = "Billable Hours = 0 "
            Else
                ' For example, 40 total and 30 billable hours give 100*30/40 = 75, shown as
                ' "75.00%" with two decimals. The sHrs = "0" test above guards the division but
                ' matches only the exact text "0".
                lblBillablePercentage.Text = "Billable Percentage = " & FormatNumber(100 * CDbl(sBHrs) / CDbl(sHrs), CInt(Session("No_Decimals"))) & "%"
                lblBillableHours.Text = "Billable Hours = " & sBHrs
            End If
            sSQL = "SELECT SUM(aHours) FROM TimeEntry " & Session("TCSV_Where") & Session("gs_EmpFilter") & " "
            sSQL = sSQL & "AND (TEBill = 0);"
            sBHrs = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If sBHrs = "0" Or sBHrs = "" Then
                lblNonBillableHours.Text = "Non-Billable Hours = 0 "
            Else
                lblNonBillableHours.Text = "Non-Billable Hours = " & sBHrs
            End If
        Else
            lblTotHrs.Visible = False
            lblBillablePercentage.Visible = False
            lblNonBillableHours.Visible = False
            lblBillableHours.Visible = False
            pnlTotal.Visible = False
        End If
        ' Both calls run on every path that reaches the end, but the empty-ID exit above skips
        ' them.
        setSecurity()
        fp_HideEditPanel(True)
    End Sub

    ''' <summary>
    ''' Drops the page's cached tables before leaving.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        _timeEntryTable = Nothing
        dt_Emp = Nothing
        dt_Proj = Nothing
        dt_Activity = Nothing
        dt_Vendor = Nothing

        ' Permission and default keys are removed only when all three other loaded flags are
        ' absent from Session; if any one is set, these keys stay.
        If Session("IS_FRMTC2_LOADED") Is Nothing And Session("IS_FRMST_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
            Session.Remove("giTEAllowUpdate")
            Session.Remove("giTEAllowDelete")
            Session.Remove("giTERUDNUrTEs")
            Session.Remove("giTEAccesTopEval")
            Session.Remove("giAllowPostTEs")
            Session.Remove("giAllowBN_NB")
            Session.Remove("giTEAllowPrint")
            Session.Remove("giTEAllowMemo")
            Session.Remove("giTEAllowAddNew")
            Session.Remove("gi_TEAllowPostedEdit")
            Session.Remove("gi_TEAllowBilledEdit")
            Session.Remove("gi_TEShowBill_CostRates")
            Session.Remove("gi_TEAllowDescriptionEdit")
            Session.Remove("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL")
            Session.Remove("HideTaxFieldforTE")
            Session.Remove("gs_DefaultGENVAC")
            Session.Remove("gs_DefaultGENSICK")
            Session.Remove("gs_DefaultGENHOL")
            Session.Remove("gs_DefaultGENCOMP")
            Session.Remove("DATE_ENT_OLDER")
            Session.Remove("DATE_ENT_GREATER")
            Session.Remove("SHOW_START_STOP")
            Session.Remove("gi_allow_RUD_EmpMNGR")
            Session.Remove("gi_TEAllow_OT")
        End If
        Session.Remove("gs_TC1FocusID")
        ' Display settings are saved before the loaded flag is removed, and then LogoutNavigator()
        ' is run in the browser.
        fp_SaveDisplaySettings()
        MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMTC1_LOADED")
        ' The script is registered under the key "Alert Message", so a second registration with
        ' the same type and key in one request is ignored.
        Page.ClientScript.RegisterClientScriptBlock(GetType(TC1_AJAX), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' Settings are read by upper-cased user ID as a comma-separated list: view index, ID, period
    ''' index, month, day and year indexes, rows index, filters flag and, optionally at index 9, the
    ''' totals flag.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Dim sPrefs As String

        ' With errors resumed, a missing or non-numeric entry skips only its own assignment and
        ' leaves that control unchanged.
        On Error Resume Next
        sPrefs = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TCSV_DisplaySettings", "0", True, UCase(Session("gs_UserID")))
        Dim sPref As String() = Split(sPrefs, ",")
        ' Fewer than four entries (UBound of 2 or less) count as no saved settings: today's date
        ' is selected and nothing else is set, with month and day selected by index minus one and
        ' the year by value.
        If Not UBound(sPref) > 2 Then
            ddMonth.SelectedIndex = DateTime.Now.Month - 1
            ddDay.SelectedIndex = DateTime.Now.Day - 1
            ddYear.SelectedValue = DateTime.Now.Year
            Exit Sub
        End If
        ' The view list captions come from the custom labels before the saved index is applied.
        cmbViewBy.Items(0).Text = Session("gs_Employee_CusLabels_0")
        cmbViewBy.Items(1).Text = Session("gs_Project_CusLabels_0")
        cmbViewBy.Items(2).Text = Session("VNDRCustonLabel")
        cmbViewBy.SelectedIndex = CInt(sPref(0))
        ' The second label names the other side of the view; in project view it shows both the
        ' employee and vendor captions.
        If cmbViewBy.SelectedIndex = 0 Then
            lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
        ElseIf cmbViewBy.SelectedIndex = 1 Then
            lblEmpProj.Text = Session("gs_Project_CusLabels_0")
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"
        Else
            lblEmpProj.Text = Session("VNDRCustonLabel")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"
        End If
        ' ******************** PREVENT THE EMPLOYEE / PROJECT Selection Box from being RESET ******************
        ' ************** WHEN IN SUPERVISOR MODE AND BACK ARROW OR RETURN HAS BEEN SELECTED *****************
        If Session("giTERUDNUrTEs") = False Then
            ' this prevents users form clicking the BACK button and returning to the first record
            '     instead of the record they were on prior to drilling down to edit and view details.
        Else
            ' Get the Employee or Project or Vendor ID
            txtEmpProj.Text = sPref(1)
        End If

        ' For a non-supervisor who lacks giTERUDNUrTEs and the RUD manager flag, the employee and
        ' vendor views force the user's own ID and lock that box, while the project view restores
        ' the saved ID and locks the second box instead.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            If Session("giTERUDNUrTEs") = False Then
                ' this prevents users form clicking the BACK button and returning to the first record
                '     instead of the record they were on prior to drilling down to edit and view details.
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    ' DO NOTHING - EMPLOYEE CAN SEE OTHER EMPLOYEE TEs
                ElseIf cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                    txtEmpProj.Text = Session("gs_UserID")
                    txtEmpProj.ReadOnly = True
                    txtEmpProj2.ReadOnly = False
                Else
                    txtEmpProj.Text = sPref(1)
                    txtEmpProj2.ReadOnly = True
                    txtEmpProj.ReadOnly = False
                End If
            Else
                ' Get the Employee or Project or Vendor ID
                txtEmpProj.Text = sPref(1)
            End If
        End If
        ' ********************************************* END PREVENTION BLOCK ***************************************


        cmbPeriod.SelectedIndex = CInt(sPref(2))
        ' The saved month, day, year and row entries are list indexes, not values.
        ddMonth.SelectedIndex = CInt(sPref(3))
        ddDay.SelectedIndex = CInt(sPref(4))
        ddYear.SelectedIndex = CInt(sPref(5))
        ddRows.SelectedIndex = CInt(sPref(6))
        chkFilters.Checked = CBool(sPref(7))
        ' Index 9 exists only when UBound is above 8, and index 8 is never read here; a nine-entry
        ' string (UBound 8) leaves totals unchecked.
        If UBound(sPref) > 8 Then
            chkShowTotals.Checked = CBool(sPref(9))
        Else
            chkShowTotals.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' The custom field pair is shown only when Session("HasCustomField1") equals "True", and a
    ''' non-empty label replaces its caption. The three Other pairs are always shown.
    ''' </summary>
    Private Sub fp_ControlStylesforMAC()
        If Session("HasCustomField1") = "True" Then
            lblTEOther1.Visible = True
            txtTEOther1.Visible = True
            If Session("LabelCustomField1") <> "" Then
                lblTEOther1.Text = Session("LabelCustomField1")
            End If
        Else
            lblTEOther1.Visible = False
            txtTEOther1.Visible = False
        End If

        lblOther1.Visible = True
        txtOther1.Visible = True
        lblOther2.Visible = True
        txtOther2.Visible = True
        lblOther3.Visible = True
        txtOther3.Visible = True

    End Sub

End Class
End Namespace
