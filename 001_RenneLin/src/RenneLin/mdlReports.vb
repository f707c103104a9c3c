Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace RenneLin
Public Module mdlReports

    ''' <summary>
    ''' Prepares a report for WebiReports/Report_View.aspx: loads the file, logs its tables on to the
    ''' current database, sets the selection formula (added to the report's own when pAppend is set),
    ''' gives each picked-item table of pFilters to its {?PARAMn}, and keeps the report in
    ''' Session("RptInEmail"). Returns "" when the report is ready, otherwise the error text.
    ''' </summary>
    Public Function gp_PrintReportNET(ByVal pMode As String, ByVal pReportFile As String, ByVal pSelectionFormula As String, ByVal pCopies As Short, ByVal pFormulaFields() As String, ByVal pFormulaValues() As String, ByVal pPrinter As String, ByVal pAppend As Boolean, Optional ByVal pEmailType As String = "", Optional ByVal pEmail As Boolean = False, Optional ByVal pFilters As DataSet = Nothing) As String
        Dim lo_Report As New ReportDocument
        Try
            lo_Report.Load(pReportFile)
        Catch ex As Exception
            Return "Could not locate the report file " & pReportFile.Replace("\", "/")
        End Try
        Try
            If HttpContext.Current.Session("gs_DataProvider") <> "JET" Then
                Use_in_proc_RAS(lo_Report, "")
            Else
                Dim lo_ConnectionInfo As New ConnectionInfo
                lo_ConnectionInfo.ServerName = HttpContext.Current.Session("DBName")
                lo_ConnectionInfo.Password = ControlChars.Lf + HttpContext.Current.Session("Password")
                For Each lo_Table As Table In lo_Report.Database.Tables
                    Dim lo_LogOnInfo As TableLogOnInfo = lo_Table.LogOnInfo
                    lo_LogOnInfo.ConnectionInfo = lo_ConnectionInfo
                    lo_Table.ApplyLogOnInfo(lo_LogOnInfo)
                Next
            End If

            If pSelectionFormula <> "" Then
                If pAppend And lo_Report.DataDefinition.RecordSelectionFormula <> "" Then
                    pSelectionFormula = "(" & lo_Report.DataDefinition.RecordSelectionFormula & ") AND (" & pSelectionFormula & ")"
                End If
                lo_Report.DataDefinition.RecordSelectionFormula = pSelectionFormula
            End If

            If pFilters IsNot Nothing Then
                ' _SelectItem1 to _SelectItem6 feed {?PARAM3} to {?PARAM8}; the group members in
                ' _SelectItem10 and _SelectItem11 feed {?PARAM7} and {?PARAM8}.
                For Each lo_Table As DataTable In pFilters.Tables
                    Dim li_Item As Integer = Val(lo_Table.TableName.Replace("_SelectItem", ""))
                    Dim lo_Values As New List(Of Object)
                    For Each lo_Row As DataRow In lo_Table.Rows
                        ' Yes/No lists (CustomValues -1) show a caption first and hold the value second.
                        lo_Values.Add(lo_Row(If(lo_Table.Columns.Contains("CustomValues") AndAlso Val(lo_Row("CustomValues") & "") <> 0, 1, 0)))
                    Next
                    lo_Report.SetParameterValue("PARAM" & If(li_Item >= 10, li_Item - 3, li_Item + 2), lo_Values.ToArray)
                Next
            End If
        Catch ex As Exception
            Return ex.Message
        End Try

        HttpContext.Current.Session("RptInEmail") = lo_Report
        Return ""
    End Function

    ''' <summary>
    ''' The report field "{Table.Field}" of a filter caption of the More Reports page, as its field
    ''' lists hold it, and in pDataType "Boolean" or "Integer" for such database columns.
    ''' </summary>
    Public Function gf_GetReportFieldName(ByVal pFieldCaption As String, ByRef pDataType As String) As String
        Dim lo_Page As Page = CType(HttpContext.Current.Handler, Page)
        Dim lo_Item As ListItem = CType(lo_Page.FindControl("cmbField3"), DropDownList).Items.FindByText(pFieldCaption)
        If lo_Item Is Nothing Then lo_Item = CType(lo_Page.FindControl("cmbField1"), DropDownList).Items.FindByText(pFieldCaption)
        If lo_Item Is Nothing Then Return ""

        Dim ls_Field() As String = lo_Item.Value.Trim.Trim("{"c, "}"c).Split("."c)
        Dim lo_Column As New DataTable
        Try
            Dim lo_Adapter As New OleDbDataAdapter("SELECT [" & ls_Field(1) & "] FROM [" & ls_Field(0) & "] WHERE 1=0", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            lo_Adapter.Fill(lo_Column)
            Select Case Type.GetTypeCode(lo_Column.Columns(0).DataType)
                Case TypeCode.Boolean
                    pDataType = "Boolean"
                Case TypeCode.Byte, TypeCode.Int16, TypeCode.Int32, TypeCode.Int64
                    pDataType = "Integer"
            End Select
        Catch
        End Try
        Return "{" & ls_Field(0) & "." & ls_Field(1) & "}"
    End Function

    ''' <summary>
    ''' The ReqObj that TimeExpense/frmList.aspx gets for a report field "{Table.Field}": "Table.Field".
    ''' </summary>
    Public Function gf_GetReportFieldAjaxName(ByVal pFieldFormula As String) As String
        Return pFieldFormula.Trim.Trim("{"c, "}"c)
    End Function

    ''' <summary>
    ''' The first and last day of a named period, in any letter case. Weeks begin on
    ''' Session("FirstDayOfWeek") (1 = Sunday); "All Dates" and any other name run from 1 January
    ''' 1980 to 1 January 2099, where the sheet view's "All" ends.
    ''' </summary>
    Public Sub gp_selStaticDate(ByVal pPeriod As String, ByRef pStartDate As Date, ByRef pEndDate As Date)
        Dim li_FirstDay As Integer = Val(HttpContext.Current.Session("FirstDayOfWeek") & "")
        If li_FirstDay = 0 Then li_FirstDay = 1
        Dim ldt_WeekStart As Date = Today.AddDays(-((Weekday(Today) - li_FirstDay + 7) Mod 7))
        Select Case UCase(pPeriod)
            Case "TODAY"
                pStartDate = Today : pEndDate = Today
            Case "THIS WEEK"
                pStartDate = ldt_WeekStart : pEndDate = ldt_WeekStart.AddDays(6)
            Case "LAST WEEK"
                pStartDate = ldt_WeekStart.AddDays(-7) : pEndDate = ldt_WeekStart.AddDays(-1)
            Case "THIS MONTH"
                pStartDate = DateSerial(Today.Year, Today.Month, 1) : pEndDate = pStartDate.AddMonths(1).AddDays(-1)
            Case "LAST MONTH"
                pStartDate = DateSerial(Today.Year, Today.Month - 1, 1) : pEndDate = pStartDate.AddMonths(1).AddDays(-1)
            Case "THIS YEAR"
                pStartDate = DateSerial(Today.Year, 1, 1) : pEndDate = DateSerial(Today.Year, 12, 31)
            Case "LAST YEAR"
                pStartDate = DateSerial(Today.Year - 1, 1, 1) : pEndDate = DateSerial(Today.Year - 1, 12, 31)
            Case "THIS YEAR TO DATE"
                pStartDate = DateSerial(Today.Year, 1, 1) : pEndDate = Today
            Case Else
                pStartDate = DateSerial(1980, 1, 1) : pEndDate = DateSerial(2099, 1, 1)
        End Select
    End Sub

End Module
End Namespace
