Imports System.Data
Imports System.Data.OleDb
Imports Microsoft
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports System.Math

Namespace RenneLin
Partial Public Class InvReview
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Two paths set the filter panel. When Session("ShowOpenUnPrinted") is True, the dates are
    ''' reset to today and the open/unprinted box is checked. Otherwise the user's comma-separated
    ''' IR_DisplaySettings string is replayed. Under On Error Resume Next a statement that fails is
    ''' skipped and the next one runs, so that control keeps its current value.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        On Error Resume Next
        If Session("ShowOpenUnPrinted") = True Then
            chkDated.Checked = False
            ddFromMonth.SelectedValue = Month(Now)
            ddFromDay.SelectedValue = Day(Now)
            ddFromYear.SelectedValue = Year(Now)
            ddToMonth.SelectedValue = Month(Now)
            ddToDay.SelectedValue = Day(Now)
            ddToYear.SelectedValue = Year(Now)
            ddLFMonth.SelectedValue = Month(Now)
            ddLFDay.SelectedValue = Day(Now)
            ddLFYear.SelectedValue = Year(Now)
            ddRows.SelectedIndex = 0
            chkFilters.Checked = False
            ' chkFilters is cleared before this call because fp_FloodDropDownCombos reaches
            ' ff_GetDropDownDataTable, which reads chkFilters.Checked to decide whether the saved
            ' filter lists are applied.
            fp_FillInvoiceCombos(chkDraftInv.Checked)
            fp_FloodDropDownCombos()
            ' Only "OPEN" and "UNPRINTED" tick a box. Any other ShowInvoiceType leaves both chkISO
            ' and chkUnprinted as they are.
            If Session("ShowInvoiceType").ToString = "OPEN" Then
                chkISO.Checked = True
            ElseIf Session("ShowInvoiceType").ToString = "UNPRINTED" Then
                chkUnprinted.Checked = True
            End If
        Else

            Dim tmpSettings() As String
            ' Setting positions are fixed. 0–11 are value/mode pairs for the invoice, project,
            ' client, client group, project group and PM filters. 12–17 are the from/to date
            ' indexes and 18–21 the four status boxes. 22 is draft, 23 the row count and 24
            ' filters. 25–27 are the late-fee date and 28 is the late-fee box.
            tmpSettings = Split(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "IR_DisplaySettings", "0", True, UCase(Session("gs_UserID"))), ",")
            ' More than three fields selects the saved-settings path, although indexes up to 28
            ' are read. Under On Error Resume Next, a line whose index falls outside the array is
            ' skipped.
            If UBound(tmpSettings) > 2 Then
                ' The draft flag is set before the invoice combo is filled because
                ' fp_FillInvoiceCombos picks draft or posted invoice numbers from it.
                chkDraftInv.Checked = tmpSettings(22)
                fp_FillInvoiceCombos(chkDraftInv.Checked)
                ' chkFilters is restored before the drop-downs are flooded so the Project, Client
                ' and PM lists come back filtered or unfiltered as saved.
                chkFilters.Checked = tmpSettings(24)
                fp_FloodDropDownCombos()
                ' An "N" mode means the filter was unused and is not replayed. The even index
                ' holds the value and the odd index holds the mode. Only the invoice-number list
                ' passes True as the last argument.
                If tmpSettings(1) <> "N" Then gp_SetFilterSettings(chkInv, lbInvNo, txtInvNo, tmpSettings(0), tmpSettings(1), True)
                If tmpSettings(3) <> "N" Then gp_SetFilterSettings(chkProj, lstMatch, txtProj, tmpSettings(2), tmpSettings(3), False)
                If tmpSettings(5) <> "N" Then gp_SetFilterSettings(chkClient, lbClient, txtClient, tmpSettings(4), tmpSettings(5), False)
                If tmpSettings(7) <> "N" Then gp_SetFilterSettings(chkCG, lbCG, txtCG, tmpSettings(6), tmpSettings(7), False)
                If tmpSettings(9) <> "N" Then gp_SetFilterSettings(chkPG, lbPG, txtPG, tmpSettings(8), tmpSettings(9), False)
                If tmpSettings(11) <> "N" Then gp_SetFilterSettings(chkPM, lbPM, txtPM, tmpSettings(10), tmpSettings(11), False)
                ' These settings are list positions, so they go to SelectedIndex. The default
                ' branch sets SelectedValue from Month/Day/Year(Now) instead.
                ddFromDay.SelectedIndex = tmpSettings(12)
                ddFromMonth.SelectedIndex = tmpSettings(13)
                ddFromYear.SelectedIndex = tmpSettings(14)
                ddToDay.SelectedIndex = tmpSettings(15)
                ddToMonth.SelectedIndex = tmpSettings(16)
                ddToYear.SelectedIndex = tmpSettings(17)
                chkISC.Checked = tmpSettings(18)
                chkISO.Checked = tmpSettings(19)
                chkUnprinted.Checked = tmpSettings(20)
                chkPrinted.Checked = tmpSettings(21)
                ddRows.SelectedIndex = tmpSettings(23)
                ddLFDay.SelectedIndex = tmpSettings(25)
                ddLFMonth.SelectedIndex = tmpSettings(26)
                ddLFYear.SelectedIndex = tmpSettings(27)
                chkLateFee.Checked = tmpSettings(28)
            Else
                ddFromMonth.SelectedValue = Month(Now)
                ddFromDay.SelectedValue = Day(Now)
                ddFromYear.SelectedValue = Year(Now)
                ddToMonth.SelectedValue = Month(Now)
                ddToDay.SelectedValue = Day(Now)
                ddToYear.SelectedValue = Year(Now)
                ddLFMonth.SelectedValue = Month(Now)
                ddLFDay.SelectedValue = Day(Now)
                ddLFYear.SelectedValue = Year(Now)
                ddRows.SelectedIndex = 0
                chkFilters.Checked = False
                fp_FillInvoiceCombos(chkDraftInv.Checked)
                fp_FloodDropDownCombos()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the empty schema of Session("dtIR"), which the grid binds, sorts and pages from and
    ''' which the late-fee handler edits. Columns added without a type hold strings. Handlers select
    ''' and read columns by these names, such as "Row", "Balance" and "Inv#", so renaming one breaks
    ''' them.
    ''' </summary>
    Private Sub fp_CreateGridTable()

        Dim tmpDT As New DataTable("IR")
        With tmpDT.Columns
            .Add("Inv")
            .Add("Sta")
            .Add("Inv#")
            .Add("Date", System.Type.GetType("System.DateTime"))
            .Add("Project ID")
            .Add("Project Name")
            .Add("Net Amount", System.Type.GetType("System.Decimal"))
            .Add("TransactionID")
            .Add("TransactionInvSendBill")
            .Add("TransactionJointInv")
            .Add("Row", System.Type.GetType("System.Decimal"))
            .Add("Memo")
            .Add("Paid", System.Type.GetType("System.Decimal"))
            .Add("Balance", System.Type.GetType("System.Decimal"))
            .Add("Late Fee", System.Type.GetType("System.Decimal"))
            .Add("InvType")
            .Add("InvFile")
            .Add("StatementType")
            .Add("StatementFile")
            .Add("JointInvType")
            .Add("JointInvFile")
            .Add("EmailFlag")
            .Add("Client ID")
            .Add("Emp ID")
            .Add("ProjectIRateDays")
            .Add("ProjectIRate")
            .Add("ProjectConType")
            .Add("LateFeeRecd")
            .Add("ProjIDJoint")
            ' Rows added without ProjIDJoint get "" instead of DBNull. The late-fee code splits
            ' this value on "|" for joint invoices.
            tmpDT.Columns("ProjIDJoint").DefaultValue = ""
            .Add("Amount", System.Type.GetType("System.Decimal"))
            .Add("MST", System.Type.GetType("System.Decimal"))
            .Add("MET", System.Type.GetType("System.Decimal"))
            .Add("Total Tax", System.Type.GetType("System.Decimal"))
            .Add("Due Date", System.Type.GetType("System.DateTime"))
            .Add("OverDue")
            .Add("IsVoid", System.Type.GetType("System.Boolean"))
            .Add("IsManualInv", System.Type.GetType("System.Int32"))
            .Add("ProjectManager")
            .Add("Retainage", System.Type.GetType("System.Decimal"))
            .Add("RetainagePaid", System.Type.GetType("System.Decimal"))
            .Add("FixedFee", System.Type.GetType("System.Decimal"))
            .Add("IsDraft", System.Type.GetType("System.Int32"))
            .Add("ApprovalStatus")
            .Add("SubmittedBy")
            .Add("ApprovedBy")
            .Add("IsLateFeeInvoice", System.Type.GetType("System.Int32"))
        End With
        ' Other handlers cast Session("dtIR") back to a DataTable, so the page needs this call
        ' before they run.
        Session.Item("dtIR") = tmpDT

    End Sub

    Private Sub fp_SetControlSizes()

        lbInvNo.Style.Add("width", "194px")
        lbInvNo.Style.Add("height", "128px")
        lstMatch.Style.Add("width", "257px")
        lstMatch.Style.Add("height", "128px")
        lbClient.Style.Add("width", "257px")
        lbClient.Style.Add("height", "128px")
        lbCG.Style.Add("width", "194px")
        lbCG.Style.Add("height", "128px")
        lbPG.Style.Add("width", "194px")
        lbPG.Style.Add("height", "128px")
        lbPM.Style.Add("width", "194px")
        lbPM.Style.Add("height", "128px")

        txtInvNo.Style.Add("width", "138px")
        txtProj.Style.Add("width", "138px")
        txtClient.Style.Add("width", "138px")
        txtPG.Style.Add("width", "138px")
        txtCG.Style.Add("width", "138px")
        txtPM.Style.Add("width", "138px")
        Exit Sub

    End Sub
    ''' <summary>
    ''' Only the project-group and client-group list boxes are bound here. The client, project, PM
    ''' and both group tables are parked in Session keys for the AJAX extenders. The group tables
    ''' are queried once for each use.
    ''' </summary>
    Private Sub fp_FloodDropDownCombos()

        Me.lbPG.DataSource = Me.ff_GetDropDownDataTable("PG")
        Me.lbPG.DataBind()

        Me.lbCG.DataSource = Me.ff_GetDropDownDataTable("CG")
        Me.lbCG.DataBind()
        Session("InvReviewClientTableAJAX") = Me.ff_GetDropDownDataTable("Client")
        ' The project key is cleared first so a failing query cannot leave the previous project
        ' list in the session.
        Session("InvReviewProjectTableAJAX") = Nothing
        Session("InvReviewProjectTableAJAX") = Me.ff_GetDropDownDataTable("Project")
        Session("InvReviewEmployeeTableAJAX") = Me.ff_GetDropDownDataTable("PM")
        Session("InvReviewClientGrpTableAJAX") = Me.ff_GetDropDownDataTable("CG")
        Session("InvReviewProjGrpTableAJAX") = Me.ff_GetDropDownDataTable("PG")
    End Sub
    ''' <summary>
    ''' Returns a one-column table whose ID values read "key |. name". fp_keepListsAlive keeps only
    ''' posted entries containing " |. ", so this separator must stay. A tableName not matched by
    ''' any case returns Nothing.
    ''' </summary>
    Private Function ff_GetDropDownDataTable(ByVal tableName As String) As DataTable

        Dim tmpSQL As String = String.Empty
        Dim tmpFiltersApplied As Boolean = Me.chkFilters.Checked
        Dim CN As OleDbConnection = CType(Session.Item("cnGlobal"), OleDbConnection)
        Dim UserRowID As String = UCase(Session("gs_UserID"))
        Dim tmpLimit As Integer = CInt(Session.Item("MaximumRecords"))
        Dim tmpDT As DataTable = Nothing

        Select Case tableName
            Case "PM"
                ' Only non-sub employees are listed. gs_EmpFilter is appended directly after
                ' "WHERE IsSub=0 ", so its text has to start with a connector such as AND.
                tmpSQL = "SELECT EmployeeID + ' |. ' + EmpFName + ' ' + EmpLName as ID FROM Employee "
                tmpSQL = tmpSQL & "WHERE IsSub=0 "
                If Session.Item("gs_EmpFilter") <> "" Then
                    tmpSQL = tmpSQL + Session.Item("gs_EmpFilter")
                End If
                ' With filters on, the saved EMP_FILTERS list is cached in Session and pasted
                ' inside IN(...) unchanged. It must already be a comma-separated list of SQL
                ' literals.
                If tmpFiltersApplied = True Then
                    Session.Item("fs_EmployeeFilterList") = gf_GetSettings(CN, "EMP_FILTERS", "", True, UserRowID)

                    If Session.Item("fs_EmployeeFilterList") <> "" Then
                        tmpSQL = tmpSQL & "AND (EmployeeID IN(" & Session.Item("fs_EmployeeFilterList") & ")) "
                    End If
                End If
                ' An empty sort field falls back to EmployeeID, and that default is written back
                ' to Session for later calls.
                If Session.Item("IR_EmployeeListSortField") = "" Then Session.Item("IR_EmployeeListSortField") = "EmployeeID"
                tmpSQL = tmpSQL & "ORDER BY " & Session.Item("IR_EmployeeListSortField") & ";"

                tmpDT = gf_GetDataTable(CN, tmpSQL, 0, 10, tmpLimit, True)


            Case "PG"
                ' Access's ISNULL takes one argument, so JET needs IIF(ISNULL(x),'',x), while
                ' other providers use the two-argument ISNULL(x,''). Either way a null name
                ' becomes '' and the concatenated ID is not null.
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    tmpSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup  "
                Else
                    tmpSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup  "
                End If


                Dim tmpCN As OleDbConnection = CType(Session.Item("cnGlobal"), OleDbConnection)
                tmpDT = gf_GetDataTable(tmpCN, tmpSQL, 0, 10, CInt(Session.Item("MaximumRecords")), True)


            Case "Project"


                ' create a join
                tmpSQL = "SELECT ProjectID + ' |. ' + ProjectName as ID FROM Project  "

                ' With security on, the skip flag off and a user other than SUPERVISOR, projects
                ' are limited to the user's EmployeeControl rows with ControlType 1. Single quotes
                ' in the user ID are doubled to keep it inside the literal.
                If Session.Item("giIR_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    tmpSQL = tmpSQL & " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') EC "

                    tmpSQL = tmpSQL & " ON Project.ProjectID = EC.ControlID "
                End If
                If tmpFiltersApplied = True Then

                    Session.Item("fs_ProjectFilterList") = gf_GetSettings(CN, "PROJ_FILTERS", "", True, UserRowID)
                    ' need to check for a trailing comma here

                    Dim tmpFilter As String = Session("fs_ProjectFilterList")
                    ' A trailing comma would produce IN('P1','P2',), which is invalid SQL. For
                    ' example, "'P1','P2'," becomes "'P1','P2'", and the trimmed list is stored
                    ' back in Session.
                    If tmpFilter.EndsWith(",") Then
                        tmpFilter = tmpFilter.Substring(0, tmpFilter.Length - 1)
                    End If
                    Session("fs_ProjectFilterList") = tmpFilter

                    If Session.Item("fs_ProjectFilterList") <> "" Then

                        ' WHERE is added after the optional security join, so the join must come
                        ' first in the statement.
                        tmpSQL = tmpSQL & " WHERE (ProjectID IN(" & Session.Item("fs_ProjectFilterList") & ")) "
                    End If


                End If
                If Session.Item("IR_ProjectListSortField") = "" Then Session.Item("IR_ProjectListSortField") = "ProjectID"
                tmpSQL = tmpSQL & " ORDER BY " & Session.Item("IR_ProjectListSortField") & ";"

                tmpDT = gf_GetDataTable(CN, tmpSQL, 0, 10, tmpLimit, True)


            Case "Client"
                ' create a join
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    tmpSQL = "SELECT Client.ClientID + ' |. ' + IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client  "
                Else
                    tmpSQL = "SELECT Client.ClientID + ' |. ' + ISNULL(ClientCompany,'') AS ID FROM Client  "
                End If

                ' Security limits clients to those owning at least one project the user controls.
                ' DISTINCT gives one row per client, so the join does not repeat a client.
                If Session.Item("giIR_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    tmpSQL = tmpSQL & "INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                    tmpSQL = tmpSQL & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    tmpSQL = tmpSQL & "EmployeeControl.EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') EC2 "
                    tmpSQL = tmpSQL & "ON Project.ProjectID = EC2.ControlID) EC "
                    tmpSQL = tmpSQL & "ON Client.ClientID = EC.ClientID "
                End If
                If tmpFiltersApplied = True Then

                    Session.Item("fs_ClientFilterList") = gf_GetSettings(CN, "CLIENT_FILTERS", "", True, UserRowID)
                    If Session.Item("fs_ClientFilterList") <> "" Then

                        tmpSQL = tmpSQL & " WHERE (Client.ClientID IN(" & Session.Item("fs_ClientFilterList") & ")) "
                    End If


                End If
                If Session.Item("IR_ClientListSortField") = "" Then Session.Item("IR_ClientListSortField") = "ClientID"
                ' The sort column is qualified with "Client." because the security join also
                ' exposes a ClientID column from EC, which would make an unqualified name
                ' ambiguous.
                tmpSQL = tmpSQL & " ORDER BY Client." & Session.Item("IR_ClientListSortField") & ";"

                tmpDT = gf_GetDataTable(CN, tmpSQL, 0, 10, tmpLimit, True)

            ' Client groups get no security join and no saved filter; every group is listed up to
            ' the record limit.
            Case "CG"
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    tmpSQL = "SELECT CGID + ' |. ' + IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup  "
                Else
                    tmpSQL = "SELECT CGID + ' |. ' + ISNULL(CGName,'') AS ID FROM ClientGroup  "
                End If


                tmpDT = gf_GetDataTable(CN, tmpSQL, 0, 10, tmpLimit, True)
        End Select

        Return tmpDT
    End Function
    ''' <summary>
    ''' Fills the invoice-number source for the AJAX extender. Invoice number '0' is left out.
    ''' </summary>
    Private Sub fp_FillInvoiceCombos(ByVal isDraft As Boolean)

        'Used to make a datatable for the AJAX extenders on the select invoice page.

        Dim tmpSQL As String
        ' Draft mode lists only IsDraft = -1. Otherwise IsDraft 0 or null counts as posted, so
        ' older rows without the flag still appear.
        If isDraft Then
            tmpSQL = " SELECT Distinct(TransactionInvNum) AS ID From TransactionTable WHERE TransactionInvNum <> '0' AND isDraft = -1 ORDER BY TransactionInvNum;"
        Else
            tmpSQL = " SELECT Distinct(TransactionInvNum) AS ID From TransactionTable WHERE TransactionInvNum <> '0'  AND ((IsDraft = 0) Or (IsDraft Is Null)) ORDER BY TransactionInvNum;"
        End If
        Session.Item("InvReviewInvoiceTableAJAX") = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), tmpSQL, 0, 10, CInt(Session.Item("MaximumRecords")), True)
    End Sub

End Class
End Namespace
