Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace RenneLin
Partial Public Module ControlHoursChecker

    ''' <summary>
    ''' Prints a report of a list or edit page and opens it in WebiReports/Report_View.aspx. The
    ''' file comes from ReportList by name, except for the invoices, whose template and number the
    ''' caller leaves in the session. A selection formula left in Session("ls_SelFormula") is used
    ''' once; the PTO, project journal, vendor bill, purchase order and client account summary
    ''' prints make theirs from the IDs and numbers that their pages leave in the session.
    ''' </summary>
    Public Sub gp_OpenReport(ByVal pReportName As String, ByVal pSession As HttpSessionState, ByVal pPage As Page, ByVal pAppend As Boolean, ByVal pEmail As Boolean)
        Dim ls_ReportFile As String
        Dim ls_Formula As String = pSession("ls_SelFormula") & ""
        pSession.Remove("ls_SelFormula")
        Select Case pReportName
            Case "IR"
                ls_ReportFile = pSession("IR_ProjectInvoiceFile") & ""
                ls_Formula = "{TransactionTable.TransactionInvNum} = '" & pSession("IR_InvNum") & "'"
            Case "Manual Invoice"
                ls_ReportFile = "Manual Invoices\" & pSession("MI_ProjectInvoiceFile")
                ls_Formula = "{TransactionTable.TransactionInvNum} = '" & pSession("MI_InvNum") & "'"
            Case Else
                Dim lo_Command As New OleDbCommand("SELECT ReportFileName FROM ReportList WHERE ReportName = ?", CType(pSession("cnGlobal"), OleDbConnection))
                lo_Command.Parameters.AddWithValue("@p0", pReportName)
                ls_ReportFile = lo_Command.ExecuteScalar() & ""
                ' The print pages of these reports leave their choice in the session.
                Select Case pReportName
                    Case "PTO Request"
                        If pSession("PTORequest_AppendFormula") Then ls_Formula = "{PTORequests.EmployeeID} = '" & Replace(pSession("PTORequestFromID"), "'", "''") & "'"
                    Case "PTO Review"
                        If pSession("PTOReview_AppendFormula") Then ls_Formula = "{PTORequests.EmployeeID} >= '" & Replace(pSession("PTOReviewFromID"), "'", "''") & "' AND {PTORequests.EmployeeID} <= '" & Replace(pSession("PTOReviewToID"), "'", "''") & "'"
                    Case "Project Journal"
                        If pSession("ProjJour_AppendFormula") Then ls_Formula = "{ProjectJournal.ProjectID} = '" & Replace(pSession("ProjJourProjectID"), "'", "''") & "'"
                    Case "VendorBills"
                        If pSession("BillNumber") <> "" Then ls_Formula = "{VendorBill.BillNumber} = '" & Replace(pSession("BillNumber"), "'", "''") & "'"
                    Case "Purchase Orders History", "Purchase Orders Received Details"
                        If pSession("PONumber") <> "" Then ls_Formula = "{PurchaseOrder.PONumber} = '" & Replace(pSession("PONumber"), "'", "''") & "'"
                    Case "Client Account Summary"
                        If pSession("cClientID") <> "" Then ls_Formula = "{Client.ClientID} = '" & Replace(pSession("cClientID"), "'", "''") & "'"
                End Select
        End Select

        Dim ls_Message As String = mdlReports.gp_PrintReportNET("PV", pPage.Server.MapPath("~/Reports") & "\" & ls_ReportFile, ls_Formula, 0, New String() {""}, New String() {""}, "", pAppend)
        If ls_Message <> "" Then
            pPage.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ls_Message) & "'); </script>")
        Else
            pPage.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & pPage.ResolveUrl("~/WebiReports/Report_View.aspx") & "','" & Text.RegularExpressions.Regex.Replace(pReportName, "\W", "") & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Opens the filter page of an entity (Client, Project, Employee, Activity, Expense) in a popup;
    ''' pTextBoxName is the opener's box that takes the choice.
    ''' </summary>
    Public Sub gp_OpenFilterWindow(ByVal pFilterFor As String, ByVal pPage As Page, ByVal pTextBoxName As String)
        pPage.ClientScript.RegisterStartupScript(GetType(ControlHoursChecker), "FilterWindow", "<script language=Javascript> var Nwnd=window.open('" & pPage.ResolveUrl("~/FilterPage" & StrConv(pFilterFor, VbStrConv.ProperCase) & ".aspx") & "?reqtextbxName=" & pTextBoxName & "','Filter_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();</script>")
    End Sub

    ''' <summary>
    ''' Opens ColumnChooser.aspx for a grid: every titled column with its visibility goes to
    ''' Session("ColumnChooserColumns") as "True,False,|,Name,Date,"; the columns named in the two
    ''' pipe lists keep their visibility.
    ''' </summary>
    Public Sub gp_OpenColumnChooser(ByVal pGrid As DataGrid, ByVal pSession As HttpSessionState, ByVal pPage As Page, ByVal pGridName As String, ByVal pFixedColumns As String, ByVal pMandatoryColumns As String)
        Dim ls_Visible As String = ""
        Dim ls_Names As String = ","
        For Each lo_Column As DataGridColumn In pGrid.Columns
            If lo_Column.HeaderText <> "" Then
                ls_Visible &= lo_Column.Visible & ","
                ls_Names &= lo_Column.HeaderText & ","
            End If
        Next
        pSession("ColumnChooserColumns") = ls_Visible & "|" & ls_Names
        pSession("DontChangeVisibilityStatus") = pFixedColumns & pMandatoryColumns
        pSession("gridName") = pGridName
        pPage.ClientScript.RegisterStartupScript(GetType(ControlHoursChecker), "ColumnChooser", "<script language=Javascript> var Nwnd=window.open('" & pPage.ResolveUrl("~/ColumnChooser.aspx") & "','ColumnChooser','status=0,top=20,left=70,toolbar=0,width=400,height=500,scrollbars=1,resizable=1');Nwnd.focus();</script>")
    End Sub

    ''' <summary>
    ''' Shows and hides a grid's columns as the user saved them in ColumnChooser.aspx, setting
    ''' "CC" + grid name = "True,False,|,Name,Date,$grid name".
    ''' </summary>
    Public Sub gp_SetColumnChooserSettings(ByVal pGrid As DataGrid, ByVal pSession As HttpSessionState, ByVal pGridName As String)
        Dim ls_Setting() As String = gf_GetSettings(CType(pSession("cnGlobal"), OleDbConnection), "CC" & pGridName, "", True, CStr(pSession("gs_UserID")).ToUpper).Split("$"c)(0).Split("|"c)
        If ls_Setting.Length < 2 Then Exit Sub
        Dim ls_Visible() As String = ls_Setting(0).Split(","c)
        Dim ls_Names() As String = ls_Setting(1).Split(","c)
        For Each lo_Column As DataGridColumn In pGrid.Columns
            Dim li_Index As Integer = Array.IndexOf(ls_Names, lo_Column.HeaderText) - 1
            If lo_Column.HeaderText <> "" And li_Index >= 0 And li_Index < ls_Visible.Length - 1 Then lo_Column.Visible = CBool(ls_Visible(li_Index))
        Next
    End Sub

    ''' <summary>
    ''' Logs every table of a report on to the SQL Server database of the settings (pServerName
    ''' when given).
    ''' </summary>
    Public Sub Use_in_proc_RAS(ByRef pRpt As ReportDocument, ByVal pServerName As String)
        Dim lo_ConnectionInfo As New ConnectionInfo
        lo_ConnectionInfo.ServerName = IIf(pServerName = "", HttpContext.Current.Session("gs_ServerName"), pServerName)
        lo_ConnectionInfo.Password = HttpContext.Current.Session("gs_saPWD")
        For Each lo_Table As Table In pRpt.Database.Tables
            Dim lo_LogOnInfo As TableLogOnInfo = lo_Table.LogOnInfo
            lo_LogOnInfo.ConnectionInfo = lo_ConnectionInfo
            lo_Table.ApplyLogOnInfo(lo_LogOnInfo)
        Next
    End Sub

    ''' <summary>
    ''' A report's selection of the records whose date field lies from one MM/dd/yyyy date to another.
    ''' </summary>
    Public Function gf_DateRangeFormula(ByVal pField As String, ByVal pFrom As String, ByVal pTo As String) As String
        Dim ls_From() As String = pFrom.Split("/"c)
        Dim ls_To() As String = pTo.Split("/"c)
        Return "({" & pField & "} >= Date(" & CInt(ls_From(2)) & ", " & CInt(ls_From(0)) & ", " & CInt(ls_From(1)) & ") AND " & _
            "{" & pField & "} <= Date(" & CInt(ls_To(2)) & ", " & CInt(ls_To(0)) & ", " & CInt(ls_To(1)) & "))"
    End Function

End Module
End Namespace
