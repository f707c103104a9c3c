' Code-behind for a time-entry page that turns a chosen period and date into a date range, used
' either as a TEDate clause or as the bounds of a printed report. Printing runs GetDateFilter in
' its print mode, then stores a selection formula in Session before gp_OpenReport opens the "Sheet
' View" report. Grid rows are coloured by billable and status cells, and ItemDataBound wires
' client-side checkbox scripts through a header ID kept in ViewState. Cancel-all resets the edit
' buttons and links, and a change to either lookup text box reloads five active lookup tables into
' Session.
#Region " Imports "
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports Jayrock.Json
#End Region

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page

#Region " Local Variables "
#End Region

#Region " Controls "
#End Region

    ''' <summary>
    ''' Builds the range as strings from the period case, round-trips both through CDate and
    ''' MakeUSDate, and then either returns a BETWEEN clause on TEDate or hands the two dates back
    ''' through fromDate and toDate.
    ''' </summary>
    Private Function GetDateFilter(ByVal pPeriod As String, ByVal pDate As Date, Optional ByVal RptPrint As Boolean = False, Optional ByRef fromDate As String = "", Optional ByRef toDate As String = "") As String
        Dim pDtFrom As String
        Dim pDtTo As String
        Dim iOffset As Short
        Dim iOffset2 As Short
        Dim iOffset3 As Short
        Dim iOffset4 As Short

        ' These wide defaults stay in force when the period text matches no case below.
        pDtFrom = "01/01/1900"
        pDtTo = "01/01/2099"

        ' The total-hours label is shown only by the day, week, bi-weekly, bi-monthly and
        ' semi-monthly cases; month, year, all and unmatched periods leave it hidden.
        lblTotHrs.Visible = False

        ' The case is chosen from the period combo's trimmed, upper-cased text; pPeriod is not
        ' read.
        Select Case cmbPeriod.SelectedItem.Text.Trim.ToUpper
            Case "DAY"
                lblTotHrs.Visible = True
                pDtFrom = pDate
                pDtTo = pDtFrom
            Case "WEEK"
                lblTotHrs.Visible = True
                pDtFrom = pDate
                ' Weekday with vbSunday numbers Sunday as 1 through Saturday as 7. With
                ' FirstDayOfWeek 2 and a Wednesday (4), the offset is -2, so the start moves back
                ' to Monday.
                If Weekday(CDate(pDtFrom), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then 'FirstDayWeek
                    iOffset = -1 * (Weekday(CDate(pDtFrom), vbSunday) - CInt(Session("FirstDayOfWeek")))
                    pDtFrom = DateAdd(DateInterval.Day, iOffset, CDate(pDtFrom))
                    ' A positive offset means the date falls before the first day in a
                    ' Sunday-based week. For example, with FirstDayOfWeek 2 and a Sunday (1) the
                    ' offset is +1, so the start first lands on the next Monday and then goes back
                    ' 7 days to the Monday on or before the date.
                    If iOffset > 0 Then
                        pDtFrom = DateAdd(DateInterval.Day, -7, CDate(pDtFrom))
                    End If
                End If
                ' Start plus 6 gives a seven-day range, with both ends included.
                pDtTo = DateAdd("d", 6, CDate(pDtFrom))
            Case "BI-WEEKLY"
                lblTotHrs.Visible = True
                pDtFrom = pDate
                If Weekday(CDate(pDtFrom), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then 'FirstDayWeek
                    iOffset2 = -1 * (Weekday(CDate(pDtFrom), vbSunday) - CInt(Session("FirstDayOfWeek")))
                    pDtFrom = DateAdd(DateInterval.Day, iOffset2, CDate(pDtFrom))
                    If iOffset2 > 0 Then
                        pDtFrom = DateAdd(DateInterval.Day, -7, CDate(pDtFrom))
                    End If
                End If
                ' The same week-aligned start as WEEK, plus 13 days, gives a 14-day range.
                pDtTo = DateAdd("d", 13, CDate(pDtFrom))
            Case "MONTH"
                pDtFrom = pDate
                pDtTo = pDate
                ' Going back day minus 1 days reaches the first of the month; adding one month and
                ' taking away one day gives the last. For example, 17 March gives the range 1
                ' March to 31 March.
                iOffset3 = Val(DatePart(DateInterval.Day, CDate(pDtFrom))) - 1
                pDtFrom = DateAdd(DateInterval.Day, -1 * iOffset3, CDate(pDtFrom))
                pDtTo = DateAdd(DateInterval.Month, 1, CDate(pDtFrom))
                pDtTo = DateAdd(DateInterval.Day, -1, CDate(pDtTo))
            Case "BI-MONTHLY"
                lblTotHrs.Visible = True
                pDtFrom = pDate
                If Weekday(CDate(pDtFrom), vbSunday) <> CInt(Session("FirstDayOfWeek")) Then 'FirstDayWeek
                    iOffset4 = -1 * (Weekday(CDate(pDtFrom), vbSunday) - CInt(Session("FirstDayOfWeek")))
                    pDtFrom = DateAdd(DateInterval.Day, iOffset4, CDate(pDtFrom))
                    If iOffset4 > 0 Then
                        pDtFrom = DateAdd(DateInterval.Day, -7, CDate(pDtFrom))
                    End If
                End If
                ' The week-aligned start plus 59 days gives a 60-day range, not calendar months.
                pDtTo = DateAdd("d", 59, CDate(pDtFrom))
            Case "SEMI-MONTHLY"
                lblTotHrs.Visible = True
                pDtFrom = pDate
                pDtTo = pDate
                Dim vDateSep As String = System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator
                Dim vDateType1 As String = "d" + vDateSep + "MM" + vDateSep + "yyyy"
                Dim vDateType2 As String = "dd" + vDateSep + "MM" + vDateSep + "yyyy"
                Dim vDateType3 As String = "d" + vDateSep + "M" + vDateSep + "yyyy"

                ' The strings below are parsed by CDate at the end in the current culture, so day
                ' and month must be written in the order that the culture's short date pattern
                ' uses.
                If System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = vDateType1 Or
                    System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = vDateType2 Or
                    System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern = vDateType3 Then

                    ' Days 1 to 15 fall in the first half. For example, 20 February 2024 gives the
                    ' range 16 to 29, from DaysInMonth.
                    If pDate.Day < 16 Then
                        pDtFrom = "1" & vDateSep & pDate.Month & vDateSep & Year(CDate(pDtFrom))
                        pDtTo = "15" & vDateSep & pDate.Month & vDateSep & Year(CDate(pDtFrom))
                    Else
                        pDtFrom = "16" & vDateSep & pDate.Month & vDateSep & Year(CDate(pDtFrom))
                        pDtTo = System.DateTime.DaysInMonth(pDate.Year, pDate.Month) & vDateSep & pDate.Month & vDateSep & Year(CDate(pDtFrom))
                    End If
                Else
                    If pDate.Day < 16 Then
                        pDtFrom = pDate.Month & vDateSep & "1" & vDateSep & Year(CDate(pDtFrom))
                        pDtTo = pDate.Month & vDateSep & "15" & vDateSep & Year(CDate(pDtFrom))
                    Else
                        pDtFrom = pDate.Month & vDateSep & "16" & vDateSep & Year(CDate(pDtFrom))
                        pDtTo = pDate.Month & vDateSep & System.DateTime.DaysInMonth(pDate.Year, pDate.Month) & vDateSep & Year(CDate(pDtFrom))
                    End If
                End If
            Case "YEAR"
                pDtFrom = pDate
                pDtTo = pDate
                ' These text dates become real dates only at the CDate step after the Select.
                pDtFrom = "Jan 01 " & Year(CDate(pDtFrom))
                pDtTo = "December 31 " & Year(CDate(pDtFrom))
            Case "ALL"
                ' Both branches give the same bounds, 1 January 1900 and 1 January 2099, in a
                ' different text form for each provider.
                If CStr(Session("gs_DataProvider")).ToUpper = "SQL" Then
                    pDtFrom = "Jan 01 1900"
                    pDtTo = "Jan 01 2099"
                Else
                    pDtFrom = "1/1/1900"
                    pDtTo = "1/1/2099"
                End If
        End Select
        ' Assigning the CDate result back to a String writes the date again in the current
        ' culture's format before MakeUSDate converts it.
        pDtFrom = CDate(pDtFrom)
        pDtTo = CDate(pDtTo)

        pDtFrom = MakeUSDate(CDate(pDtFrom), False)
        pDtTo = MakeUSDate(CDate(pDtTo), False)

        ' SQL providers get quoted date literals, and any other provider gets #-delimited
        ' Access-style literals. In print mode the dates go out through the ByRef parameters and
        ' the return value is an empty string.
        If Not RptPrint Then
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    GetDateFilter = " (TEDate BETWEEN '" & pDtFrom & "' AND '" & pDtTo & "') "
                Case Else
                    GetDateFilter = " (TEDate BETWEEN #" & pDtFrom & "# AND #" & pDtTo & "#) "
            End Select
        ElseIf RptPrint Then
            fromDate = pDtFrom
            toDate = pDtTo
            GetDateFilter = ""
        End If
    End Function

    ''' <summary>
    ''' The image button and both links all run the same print routine.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        fp_PrintReport()
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click, lnkPrintTE.Click
        fp_PrintReport()
    End Sub

    ''' <summary>
    ''' Prints the time entries of the shown employee, project or vendor in the shown period.
    ''' </summary>
    Private Sub fp_PrintReport()
        Dim ls_FromDate As String = ""
        Dim ls_ToDate As String = ""
        ' The date comes from the day, month and year dropdowns. With RptPrint True, the only
        ' output used is ls_FromDate and ls_ToDate.
        GetDateFilter(cmbPeriod.SelectedItem.Text, CDate(gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)), True, ls_FromDate, ls_ToDate)
        ' The box holds "ID|. label" in the employee and vendor views.
        Dim ls_ID As String = txtEmpProj.Text
        ' Text from the separator onward is cut off, so only the ID goes into the formula. A box
        ' without the separator is used whole.
        If ls_ID.IndexOf("|. ") > -1 Then ls_ID = ls_ID.Substring(0, ls_ID.IndexOf("|. "))
        ' The print branch gives the dates as MM/dd/yyyy.
        Session("ls_SelFormula") = "{TimeEntry." & IIf(cmbViewBy.SelectedIndex = 1, "ProjectID", "EmployeeID") & "} = '" & Replace(ls_ID, "'", "''") & "' AND " & gf_DateRangeFormula("TimeEntry.TEDate", ls_FromDate, ls_ToDate)
        ' The formula is written to Session before this call, not passed as an argument.
        gp_OpenReport("Sheet View", Session, Page, True, False)
    End Sub

    Private Sub fp_ColorCoding()

        Dim i As Short, j As Integer
        Dim sTemp As String

        ' With no rows, the loop runs from 0 to -1 and does nothing.
        j = gridTE.Items.Count
        For i = 0 To CShort(j - 1)
            ' Cell 11 holding exactly "No" marks the row non-billable, and that takes precedence
            ' over the status in cell 13.
            sTemp = gridTE.Items(i).Cells(11).Text
            If sTemp = "No" Then
                gridTE.Items(i).ForeColor = gColor_NonBillableGridRowTextColor
            Else
                sTemp = gridTE.Items(i).Cells(13).Text
                ' The grid renders an empty cell as "&nbsp;", so an empty status gets the default
                ' colour, as N and L do.
                If sTemp = "N" Or sTemp = "L" Or sTemp = "&nbsp;" Then
                    gridTE.Items(i).ForeColor = gColor_DefaultGridRowTextColor
                Else
                    gridTE.Items(i).ForeColor = gColor_BilledGridRowTextColor
                End If
            End If
        Next

    End Sub

    Private Sub gridTE_ItemDataBound(sender As Object, e As DataGridItemEventArgs) Handles gridTE.ItemDataBound

        Dim chkSelected, chkSelectHeader As System.Web.UI.WebControls.CheckBox
        Dim imgDelete As System.Web.UI.WebControls.ImageButton
        Dim imgEdit As System.Web.UI.WebControls.ImageButton

        Select Case e.Item.ItemType

            Case ListItemType.Header
                ' The header is bound before the rows, so its client ID is in ViewState by the
                ' time the row scripts below read it.
                chkSelectHeader = e.Item.FindControl("chkSelectHeader")
                If chkSelectHeader IsNot Nothing Then
                    chkSelectHeader.Attributes.Add("onclick", "javascript:selectAllChk('" & chkSelectHeader.ClientID & "','" & "chkSelected" & "','" & "gridTE" & "',3)")
                    ViewState("chkSelectHeader") = chkSelectHeader.ClientID
                End If

            Case ListItemType.Item, ListItemType.AlternatingItem, ListItemType.EditItem
                imgDelete = e.Item.FindControl("imgDeleteButton")
                If imgDelete IsNot Nothing Then
                    chkSelected = e.Item.FindControl("chkSelected")
                    ' The onclick returns gfConfirm's result with the row checkbox ID, so a false
                    ' result stops the delete postback.
                    imgDelete.Attributes.Add("onclick", "javascript: return gfConfirm('" & chkSelected.ClientID & "');")
                    imgDelete.Enabled = CBool(Session("giTEAllowDelete"))

                    imgEdit = e.Item.FindControl("imgEdit")
                    ' The edit button is wired only inside the delete-button check, so a row
                    ' without imgDeleteButton gets no edit script either. This script clears the
                    ' header checkbox and then calls selectAllChk with it.
                    imgEdit.Attributes.Add("onclick", "javascript:document.getElementById('" & ViewState("chkSelectHeader") & "').checked=false;selectAllChk('" & ViewState("chkSelectHeader") & "','chkSelected','gridTE',3)")
                End If
        End Select

    End Sub

#Region "Cancel All"
    Private Sub cmdCancelAll_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdCancelAll.Click
        fp_CancelALL(sender)
    End Sub

    Private Sub lnkCancelAll_Click(sender As Object, e As System.EventArgs) Handles lnkCancelAll.Click
        fp_CancelALL(sender)
    End Sub

    Private Sub fp_CancelALL(ByVal sender As Object)
        cmdUpdate.Enabled = False
        cmdDelete.Enabled = False
        cmdSave.Enabled = False

        lnkUpdate.Enabled = False
        lnkDelete.Enabled = False
        lnkSave.Enabled = False

        cmdNew.Enabled = True
        NewLink.Enabled = True

        cmdCancelAll.Enabled = False
        lnkCancelAll.Enabled = False

        ' The buttons and links are set first; setSecurity then runs after them.
        ImgCover.Visible = True
        setSecurity()
        ' cmdNew.Enabled is tested again because setSecurity runs between setting it to True and
        ' this test.
        If cmdNew.Enabled Then
            cmdNew_Click(cmdNew, Nothing)
        End If
        ' The requesting control is recorded just before fp_HideEditPanel runs, and the buffer
        ' state is reset to "0" last.
        _RequestingControl = sender
        fp_HideEditPanel(True)
        txtBufferState.Value = "0"
    End Sub
#End Region

    Protected Sub txtEmpProj_TextChanged(sender As Object, e As EventArgs) Handles txtEmpProj2.TextChanged, txtEmpProj.TextChanged
        ' View indexes 0 and 2 treat txtEmpProj as the employee box and txtEmpProj2 as the project
        ' box; index 1 swaps them. Focus moves from the first box to the second, and from the
        ' second to txtActivity.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then 'employee
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj2.Text
            ' A Nothing sender is allowed in this branch and leaves the focus ID unchanged.
            If sender Is Nothing Then
            ElseIf CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                Session("gs_TC1FocusID") = "txtEmpProj2"
            Else
                Session("gs_TC1FocusID") = "txtActivity"
            End If
        Else
            obj_GetDataTable.CurrentEmployeeID = txtEmpProj2.Text
            obj_GetDataTable.CurrentProjectID = txtEmpProj.Text
            If CType(sender, System.Web.UI.WebControls.TextBox).ID = "txtEmpProj" Then
                Session("gs_TC1FocusID") = "txtEmpProj2"
            Else
                Session("gs_TC1FocusID") = "txtActivity"
            End If
        End If

        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

        ' With no MaximumRecords in Session, the record limit is 1000.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        ' Project control is checked against whichever box holds the project for the current view,
        ' and only when that box is not empty. Otherwise the earlier Session value is kept.
        If cmbViewBy.SelectedIndex = 1 Then 'default project
            If txtEmpProj.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        Else
            If txtEmpProj2.Text <> "" Then
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj2.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))
            End If
        End If

        ' If no check has ever set it, project control defaults to False and that value is stored,
        ' so later postbacks find it set.
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CBool(Session("UseProjectCtrl"))
        Else
            Session("UseProjectCtrl") = False
            obj_GetDataTable.ProjectControl = False
        End If
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        ' All five lookup tables are reloaded as active records for the time-card page, each time
        ' either box changes, and then the display settings are saved.
        Session("TcSVEmpVenTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.EmpVen, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        Session("TcSVEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Employees, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        Session("TcSVVendorTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Vendors, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        Session("TcSVProjectTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Projects, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
        Session("TcSVActivityTableAJAX") = obj_GetDataTable.GetDataTable(BQENUMS.DORVEDOR_TableName.Activities, BQENUMS.DORVEDOR_Status.Active, BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

        fp_SaveDisplaySettings()
    End Sub

End Class
End Namespace
