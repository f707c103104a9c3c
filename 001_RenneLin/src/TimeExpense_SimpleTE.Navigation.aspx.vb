' Runs the simple weekly time-entry page: navigation between weeks, closing, refreshing and filter
' toggles, plus checks of typed project and activity IDs. gridPostBack loads employee, vendor,
' project and activity tables into session, and the two validators later read the project and
' activity tables. Close, next, previous and refresh handlers save first when the posted event
' argument is "Save". Before leaving, fp_NavigateToHome clears this page's session state. Focus
' for the next render is passed through Session("gs_STFocusID").
#Region " Imports "
Imports System.Security.Cryptography
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Color
Imports RenneLin.BQENUMS
Imports ControlHoursChecker
Imports System.Data.OleDb
Imports RenneLin.BQCLSTE
Imports RenneLin.BQWebServices
Imports RenneLin.BQWebServices.dsDORVEDOR
Imports RenneLin.AJAXEngine
#End Region

Partial Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page

#Region " Declaration "

    '-Security
#End Region

#Region " Private Functions "

    Private Sub gridPostBack(ByVal pProjectID As String, ByVal pSenderID As String)
        ' Swapping txtProjectID for txtActivityID in the sender's ID moves focus to the activity
        ' box in the same grid row once a project has been entered.
        Session("gs_STFocusID") = pSenderID.Replace("txtProjectID", "txtActivityID")

        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentProjectID = pProjectID
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' With no session limit, the lookup is capped at 1000 records.
        If Not Session("MaximumRecords") Is Nothing Then
            obj_GetDataTable.MaximumRecords = CInt(Session("MaximumRecords"))
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If

        Session("STC_TempProjectID_PC") = pProjectID
        ' Project control is looked up for the chosen project on the shared session connection.
        ' Its result then decides obj_GetDataTable.ProjectControl on the next line.
        If Session("STC_TempProjectID_PC") IsNot Nothing Then Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), OleDbConnection))
        If Session("UseProjectCtrl") IsNot Nothing Then obj_GetDataTable.ProjectControl = Session("UseProjectCtrl") Else obj_GetDataTable.ProjectControl = Nothing
        obj_GetDataTable.SkipEmployeeControl = Session("giTE_SkipEmployeeControl")
        obj_GetDataTable.GetAllEmployeeData = Session("giTERUDNUrTEs")
        obj_GetDataTable.EmployeeManagerSecurity = Session("gi_TEAllow_RUD_EmpMNGR")

        ' These session tables serve the page's AJAX lookups. IsActivityIDValid and
        ' IsProjectIDValid search the activity and project tables below.
        Session("TcSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Employees, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)
        Session("TcSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Vendors, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

        'Get All Projects
        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        Session("TcSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Projects, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

        'Get Projects Values
        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        ' The same projects are loaded a second time with the name first, keyed "ByProjectName",
        ' so lookup by name has its own table.
        Session("TcSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Projects, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")
        Session("TcSTActivityTableAJAX") = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Activities, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage)

    End Sub

#End Region

#Region " Button Function "

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' A save runs only when the client posted the event argument "Save". Otherwise the page
        ' closes without saving.
        If Request(postEventArgumentID) = "Save" Then fp_Save()
        fp_NavigateToHome()
        Session.Remove("dtTemp")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If Request(postEventArgumentID) = "Save" Then fp_Save()
        fp_NavigateToHome()
        Session.Remove("dtTemp")
    End Sub

    ''' <summary>
    ''' Navigate to the time expense home page
    ''' </summary>
    Private Sub fp_NavigateToHome()
        ' The shared time-card permission and default keys are cleared only when none of the other
        ' three time-entry pages has its loaded flag set. Another open page therefore keeps its
        ' settings.
        If Session("IS_FRMTC2_LOADED") Is Nothing And Session("IS_FRMTC1_LOADED") Is Nothing And Session("IS_FRMTIMER_LOADED") Is Nothing Then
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
        ' The steps below run whether or not the shared keys were cleared.
        Session.Remove("gs_STFocusID")
        fp_SaveDisplaySettings()
        Me.MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMST_LOADED")
        ' The client-side LogoutNavigator function performs the actual navigation once the
        ' response reaches the browser.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

#End Region

#Region " Select Change Event "

    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty

        ' Index 0 takes the employee custom label. Any other index takes the vendor label.
        If cmbViewBy.SelectedIndex = 0 Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If
        If txtEmpProj.Text <> "" Then
            Session("gs_STFocusID") = "gridTESimple_ctl02_txtProjectID"
        Else
            Session("gs_STFocusID") = "txtEmpProj"
        End If
    End Sub

#End Region

#Region " Link Next "
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click

        ' Browsers other than IE save directly on a "Save" postback. Under IE the first "Save"
        ' postback only refreshes and sets the session flag. The next "Save" postback then saves
        ' and clears the flag.
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then fp_Save()
        ElseIf Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
            Session("STC_IEDoublePostBackProblem") = False
            fp_Save()
        ElseIf Request(postEventArgumentID) = "Save" Then
            fp_Refresh()
            Session("STC_IEDoublePostBackProblem") = True
        End If
        ' The week changes on every click, whether or not anything was saved.
        fp_NextWeek()
    End Sub
#End Region

#Region " Link Previous "
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then fp_Save()
        ElseIf Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
            Session("STC_IEDoublePostBackProblem") = False
            fp_Save()
        ElseIf Request(postEventArgumentID) = "Save" Then
            fp_Refresh()
            Session("STC_IEDoublePostBackProblem") = True
        End If
        fp_PreviousWeek()
    End Sub
#End Region

#Region " label Change Event "
    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkEmpProjFilters.Click
        ' Passing True ends the current response right after the redirect.
        Response.Redirect("../FilterPageEmployee.aspx", True)
    End Sub
#End Region

#Region " link Refresh Change Event "
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then fp_Save()
            fp_Refresh()
        ElseIf Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
            Session("STC_IEDoublePostBackProblem") = False
            fp_Save()
        ElseIf Request(postEventArgumentID) = "Save" Then
            fp_Refresh()
            Session("STC_IEDoublePostBackProblem") = True
        ElseIf Request(postEventArgumentID) = "" Then
            fp_Refresh()
        End If
    End Sub

#End Region

#Region " Public Functions "

    Private Sub fp_FloodDateInGrid()
        Dim strFromDate As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        Dim strAdjustedFilterDate As String = ""

        ' The week's first day is read from strAdjustedFilterDate after this call. The headers
        ' change only if that string is non-empty.
        GetDateFilter("", strFromDate, False, strAdjustedFilterDate, "")
        Try
            Dim dteDate As Date
            Dim iCount As Int16

            If strAdjustedFilterDate <> "" Then
                dteDate = CDate(strAdjustedFilterDate)

                ' Grid columns 4 to 10 hold the seven days. A week starting Monday the 14th gives
                ' column 4 the header "Mon<BR>14" and column 9 the header "Sat<BR>19".
                For iCount = 0 To 6
                    Dim objDate As Date = DateAdd(DateInterval.Day, iCount, dteDate)
                    gridTESimple.Columns(iCount + 4).HeaderText = Format(objDate, "ddd") & "<BR>" & DateAdd(DateInterval.Day, iCount, dteDate).Day
                    If objDate.DayOfWeek = DayOfWeek.Saturday Or objDate.DayOfWeek = DayOfWeek.Sunday Then
                        gridTESimple.Columns(iCount + 4).HeaderStyle.ForeColor = Firebrick
                        ' When weekends are hidden, the Saturday and Sunday column indexes are
                        ' kept in ViewState for code that hides those columns.
                        If Not CBool(Session("ShowWeekends")) Then
                            If objDate.DayOfWeek = DayOfWeek.Saturday Then
                                ViewState("tempSaturday") = iCount + 4
                            Else
                                ViewState("tempSunday") = iCount + 4
                            End If
                        End If
                    Else
                        gridTESimple.Columns(iCount + 4).HeaderStyle.ForeColor = Nothing
                    End If
                Next
            End If

        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region " CheckBox Change Event "
    Protected Sub chkFilters_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkFilters.CheckedChanged
        fp_Refresh()
    End Sub

    Protected Sub txtActivityID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim _txtCurrentActivityID As TextBox = CType(sender, TextBox)
        Dim strLastPartOfSearchActID As String = _txtCurrentActivityID.ClientID
        Dim strSearchActIDID As String = ""
        ' Focus goes to the row's H0 control. The ClientID "gridTESimple_ctl02_txtActivityID" is
        ' cut to its first 19 characters, "gridTESimple_ctl02_", then "H0" is appended. An ID
        ' without the grid prefix leaves the focus ID empty.
        If strLastPartOfSearchActID.StartsWith("gridTESimple_ctl") Then
            strSearchActIDID = strLastPartOfSearchActID.Substring(0, 19)
            strSearchActIDID = strSearchActIDID.Insert(19, "H0")
        End If
        Session("gs_STFocusID") = strSearchActIDID.ToString
    End Sub

#End Region

#Region " Security "

    ''' <summary>
    ''' Set time card Security
    ''' </summary>
    Private Sub fp_SetTimeCardUserSecurity()

        '-Check security option
        If Session("gb_SecurityOn") = True Then

            '- Bill Non-Bill
            If Session("giAllowBN_NB") = True Then
                chkBillable.Enabled = True
            Else
                chkBillable.Enabled = False
            End If

            '-Overtime
            If Session("gi_TEAllow_OT") = True Then
                chkOT.Enabled = True
            Else
                chkOT.Enabled = False
            End If
        End If

    End Sub

#End Region

    Protected Function IsActivityIDValid(ByVal pActID As String) As Boolean

        Dim rowFilter() As DataRow
        Try
            ' The ActivityID must match exactly. Single quotes are doubled so that an ID such as
            ' O'Neil builds the filter 'O''Neil'. Any exception, such as a missing session table,
            ' counts as valid.
            rowFilter = CType(Session("TcSTActivityTableAJAX"), DataTable).Select("ActivityID = '" & Replace(pActID, "'", "''") & "'")
            If Not rowFilter Is Nothing AndAlso rowFilter.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        Finally
            rowFilter = Nothing
        End Try
    End Function

    Protected Function IsProjectIDValid(ByVal pProjID As String) As Boolean

        Dim rowFilter() As DataRow
        Try
            ' This matches the whole ID, either alone or followed by the " |. " name separator, so
            ' "10" is not accepted when only a project "100" exists. Any exception, such as a
            ' missing session table, counts as valid.
            rowFilter = CType(Session("TcSTProjectTableAJAX"), DataTable).Select("ID = '" & Replace(pProjID, "'", "''") & "' OR ID LIKE '" & EscapeLikeValue(pProjID) & " |. %'")
            If Not rowFilter Is Nothing AndAlso rowFilter.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return True
        Finally
            rowFilter = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prepares a value for a DataTable LIKE pattern. Each wildcard or bracket is wrapped in
    ''' brackets and single quotes are doubled, so "A%1'" becomes "A[%]1''". A null value gives an
    ''' empty string.
    ''' </summary>
    Private Function EscapeLikeValue(ByVal value As String) As String
        If value Is Nothing Then Return String.Empty
        Dim sb As New System.Text.StringBuilder(value.Length)
        For Each c As Char In value
            Select Case c
                Case "["c, "]"c, "%"c, "*"c
                    sb.Append("["c).Append(c).Append("]"c)
                Case "'"c
                    sb.Append("''")
                Case Else
                    sb.Append(c)
            End Select
        Next
        Return sb.ToString()
    End Function

End Class
