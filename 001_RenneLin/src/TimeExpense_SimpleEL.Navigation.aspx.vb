' Code-behind for an expense-log grid page that keeps lookup tables, focus targets and per-user
' settings in Session between postbacks. gridPostBack loads the employee, vendor, project and
' expense tables into Session, and IsExpenseIDValid and IsProjectIDValid later check typed IDs
' against the expense and ID-first project tables. The navigation handlers (close, next, previous,
' refresh) call fp_Save first when the postback argument is "Save" and then move the view. Focus
' is passed through Session("gs_STFocusID"), which several handlers set to the client ID of the
' next box to focus.
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Drawing
Imports RenneLin
Imports ControlHoursChecker
Imports RenneLin.BQENUMS
Imports RenneLin.AJAXEngine
Imports System.Data.OleDb

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Functions"

#Region "GridPostBack"

    ''' <summary>
    ''' Reloads every lookup table for the chosen project and caches each in Session; the validation
    ''' functions below read these cached tables, so this must run before they are called.
    ''' </summary>
    Private Sub gridPostBack(ByVal pProjectID As String, ByVal pSenderID As String)
        ' Moves focus from the row's project box to the same row's expense box, e.g.
        ' "gridELSimple_ctl02_txtProjectID" becomes "gridELSimple_ctl02_txtExpID".
        Session("gs_STFocusID") = pSenderID.Replace("txtProjectID", "txtExpID")
        obj_GetDataTable.CurrentEmployeeID = txtEmpProj.Text
        obj_GetDataTable.CurrentProjectID = pProjectID
        Session("SEL_TempProjectID_PC") = pProjectID
        ' The project-control flag is looked up only when a project ID was given; with Nothing,
        ' the earlier Session value, if any, stays in place.
        If Session("SEL_TempProjectID_PC") IsNot Nothing Then Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString.Trim, CType(Session("cnGlobal"), Data.OleDb.OleDbConnection))
        obj_GetDataTable.CurrentUserLoggedIn = Session("gs_UserID")
        obj_GetDataTable.EmpFilter = Session("gs_EmpFilter")
        obj_GetDataTable.FiltersONOFF = chkFilters.Checked

        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        ' Without a stored limit, each table load is capped at 1000 records.
        If Session("MaximumRecords") IsNot Nothing Then
            obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
        Else
            obj_GetDataTable.MaximumRecords = 1000
        End If
        If Session("UseProjectCtrl") IsNot Nothing Then
            obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
        Else
            obj_GetDataTable.ProjectControl = False
        End If

        ' A missing Session entry converts to False here and on the next two lines.
        obj_GetDataTable.SkipEmployeeControl = CType(Session("giEL_SkipEmployeeControl"), Boolean)
        obj_GetDataTable.GetAllEmployeeData = CBool(Session("giELReadAllEmpData"))
        obj_GetDataTable.EmployeeManagerSecurity = CBool(Session("gi_ELAllow_RUD_EmpMNGR"))

        Session("ELSTEmployeeTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Employees, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
        Session("ELSTVendorTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Vendors, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
        ' The name-first display format applies only to the "ByProjectName" table; the format is
        ' reset to ID-first before the ID table is built, because IsProjectIDValid matches on "ID
        ' |. Name".
        obj_GetDataTable.ProjectFieldNames = "ProjectName + ' |. ' + ProjectID"
        Session("ELSTProjectNameTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "ByProjectName")

        obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"
        Session("ELSTProjectTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Projects, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")
        Session("ExpenseTableAJAX") = obj_GetDataTable.GetDataTable(DORVEDOR_TableName.Expenses, DORVEDOR_Status.Active, DORVEDOR_CallingPage.TimeCardPage, "")

    End Sub

#End Region

#Region " EVENTS "

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The client sends "Save" as the postback argument when there are edits to keep, so the
        ' save happens before leaving the page.
        If Request(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_NavigateToHome()
        Session.Remove("dtNew")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If Request(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_NavigateToHome()
        Session.Remove("dtNew")
    End Sub

    Private Sub fp_NavigateToHome()
        ' Clears focus and the loaded flag so the page starts fresh the next time it opens.
        Session.Remove("gs_STFocusID")
        fp_SaveDisplaySettings()
        Me.MaintainScrollPositionOnPostBack = False
        Session.Remove("IS_FRMST_LOADED") 'used to load the screen when page is first loaded
        ' The home navigation itself is done in the browser by the LogoutNavigator script
        ' function.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript> LogoutNavigator();</script>")
    End Sub

    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        txtEmpProj.Text = String.Empty
        ' Index 0 shows the employee label; any other index shows the vendor label.
        If (cmbViewBy.SelectedIndex = 0) Then
            Session("ViewBy") = Session("gs_Employee_CusLabels_0")
        Else
            Session("ViewBy") = Session("VNDRCustonLabel")
        End If
        If (txtEmpProj.Text <> "") Then
            Session("gs_STFocusID") = "gridELSimple_ctl02_txtProjectID"
        Else
            Session("gs_STFocusID") = "txtEmpProj"
        End If
    End Sub

    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        If Request(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_NextWeek()
    End Sub

    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        If Request(postEventArgumentID) = "Save" Then
            fp_Save()
        End If
        fp_PreviousWeek()
    End Sub

    Protected Sub LnkEmpProjFilters_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkEmpProjFilters.Click
        Response.Redirect("../FilterPageEmployee.aspx", True)
    End Sub

#End Region

#Region " Flood Date in Grid "

    ''' <summary>
    ''' Does nothing unless lstrFilterDate is non-empty after the GetDateFilter call; any error
    ''' while setting headers is ignored.
    ''' </summary>
    Private Sub fp_FloodDateInGrid()
        Dim lstrFirstDate As String = gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        Dim lstrFilterDate As String = ""
        Dim lstrdayText As String = GetDateFilter("", CDate(lstrFirstDate), False, lstrFilterDate, "")
        Dim lclrDefaultColor As Color
        Try
            If lstrFilterDate <> "" Then
                Dim ldtFirstDate As DateTime = CDate(lstrFilterDate)
                Dim lintIndex As Integer = 0
                Dim lshtcolID As Int16 = 0
                Do
                    Dim ldt As DateTime
                    ldt = DateAdd(DateInterval.Day, lintIndex, ldtFirstDate)
                    ' Each of the seven days fills two adjacent columns with the same "ddd<BR>day"
                    ' header; lshtcolID steps 0, 2, …, 12, so columns 4 through 17 are set.
                    gridELSimple.Columns(lshtcolID + 4).HeaderText = Format(ldt, "ddd") & "<BR>" & CStr(DateAdd(DateInterval.Day, lintIndex, ldtFirstDate).Day)
                    gridELSimple.Columns(lshtcolID + 5).HeaderText = gridELSimple.Columns(lshtcolID + 4).HeaderText
                    If ldt.DayOfWeek = DayOfWeek.Saturday Or ldt.DayOfWeek = DayOfWeek.Sunday Then
                        gridELSimple.Columns(lshtcolID + 4).HeaderStyle.ForeColor = Color.Firebrick
                        gridELSimple.Columns(lshtcolID + 5).HeaderStyle.ForeColor = Color.Firebrick
                    Else
                        ' lclrDefaultColor is never assigned, so it is Color.Empty and weekday
                        ' headers keep the grid's default fore color.
                        gridELSimple.Columns(lshtcolID + 4).HeaderStyle.ForeColor = lclrDefaultColor
                        gridELSimple.Columns(lshtcolID + 5).HeaderStyle.ForeColor = lclrDefaultColor
                    End If
                    lintIndex = lintIndex + 1
                    lshtcolID = CShort(lshtcolID + 2)
                Loop While (lshtcolID <= 12)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Bind Total Field "
    ''' <summary>
    ''' Picks the total field by display mode: "RowTotal" when units are shown, otherwise
    ''' "RowTotalCost".
    ''' </summary>
    Public Function ff_BindTotal() As String
        If optUnits.Checked Then
            Return "RowTotal"
        Else
            Return "RowTotalCost"
        End If
    End Function
#End Region

#Region " Button Refresh"

    ''' <summary>
    ''' IE and other browsers take different paths because of the double postback noted in the
    ''' Session key.
    ''' </summary>
    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        If Request.Browser.Browser.ToString.ToUpper <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
            fp_Refresh()
        Else
            ' In IE the first "Save" postback only refreshes and sets the flag; the second one
            ' saves and clears it, so one save runs per pair of postbacks.
            If Request(postEventArgumentID) = "Save" And Session("SEL_IEDoublePostBackProblem") = True Then
                Session("SEL_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                fp_Refresh()
                Session("SEL_IEDoublePostBackProblem") = True
            ElseIf Request(postEventArgumentID) = "" Then
                fp_Refresh()
            End If
        End If
    End Sub

#End Region

#Region " Validation Functions "

    Protected Sub txtExpID_TextChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim TBID As TextBox = CType(sender, TextBox)
        Dim strTBID = TBID.ClientID
        Dim lstrIDtoSet As String = ""
        ' For grid rows the first 19 characters are the row prefix, e.g. "gridELSimple_ctl02_";
        ' appending "H0" (units mode) or "A0" gives "gridELSimple_ctl02_H0" or
        ' "gridELSimple_ctl02_A0" as the next focus target.
        If strTBID.StartsWith("gridELSimple_ctl") Then
            Dim lstrPartialID As String = strTBID.Substring(0, 19)
            If optUnits.Checked Then
                lstrIDtoSet = lstrPartialID.Insert(19, "H0")
            Else
                lstrIDtoSet = lstrPartialID.Insert(19, "A0")
            End If
            Session("gs_STFocusID") = lstrIDtoSet.ToString
        End If
    End Sub

    ''' <summary>
    ''' The checkboxes are changed only when security is on; otherwise they keep their current
    ''' Enabled state. Each is enabled exactly when its matching permission is not False.
    ''' </summary>
    Private Sub fp_SetExpenseLogUserSecurity()
        If Session("gb_SecurityOn") = True Then
            If Session("giELAllowPost") = False Then
                chkApproved.Enabled = False
            Else
                chkApproved.Enabled = True
            End If

            If Session("giELAccesBillCol") = False Then 'if Users does not have access to the Billable Column
                chkBillable.Enabled = False
            Else
                chkBillable.Enabled = True
            End If

            If Session("giELAllowRemb") = False Then 'if Users does not have access to the Reimburse Column
                chkReimb.Enabled = False
            Else
                chkReimb.Enabled = True
            End If
            If Session("giELAllowMarkPaid") = False Then 'if Users does not have access to the Paid Column
                chkPaid.Enabled = False
            Else
                chkPaid.Enabled = True
            End If
            If Session("giELAllowPost") = True Then
                chkApproved.Enabled = True
            Else
                chkApproved.Enabled = False
            End If
        End If
    End Sub

    Protected Function IsExpenseIDValid(ByVal pExpID As String) As Boolean
        Dim foundRows() As DataRow
        Try
            ' This is an exact match on ExpID, so "E1" is not accepted when only an expense "E10"
            ' exists. Single quotes are doubled so they stay inside the filter string.
            foundRows = CType(Session("ExpenseTableAJAX"), DataTable).Select("ExpID = '" & Replace(pExpID, "'", "''") & "'")
            If Not foundRows Is Nothing AndAlso foundRows.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' If the cached table is missing or the Select fails, the ID is treated as valid
            ' rather than rejected.
            Return True
        Finally
            foundRows = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the ID-first project table that gridPostBack caches, whose ID column has the form
    ''' "ProjectID |. ProjectName".
    ''' </summary>
    Protected Function IsProjectIDValid(ByVal pProjID As String) As Boolean
        Dim foundRows() As DataRow
        Try
            ' This matches the whole ID, either alone or followed by the " |. " name separator, so
            ' "10" is not accepted when only a project "100" exists, in the ID-first project table
            ' loaded in gridPostBack.
            foundRows = CType(Session("ELSTProjectTableAJAX"), DataTable).Select("ID = '" & Replace(pProjID, "'", "''") & "' OR ID LIKE '" & Replace(pProjID, "'", "''") & " |. %'")
            If Not foundRows Is Nothing AndAlso foundRows.Length > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' As with expenses, a missing table or a failed Select counts as valid.
            Return True
        Finally
            foundRows = Nothing
        End Try
    End Function

#End Region

#End Region

End Class
