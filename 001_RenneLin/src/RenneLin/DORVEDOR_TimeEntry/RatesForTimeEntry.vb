
Namespace RenneLin.DORVEDOR_TimeEntry

    ''' <summary>
    ''' Bill and cost rate of a time entry. The employee's rates come first (the OT rates for an
    ''' overtime entry, when set). A line of the project's active fee schedule that matches the
    ''' activity (or its group) and the employee (or their group), as fp_getRatesfromSFS in
    ''' frmVendorBills matches them, replaces them and supplies the minimum hours and the memo;
    ''' its bill rate is multiplied by FSOTMulti for overtime. Overtime rates are not used for the
    ''' COMP/VAC/SICK/HOL activities when IGNORE_OTRatesFor_COMP_VAC_SICK_HOL is set.
    ''' </summary>
    Public Class RatesForTimeEntry

        Private _Connection As OleDbConnection

        Public Sub New(ByVal Connection As OleDbConnection)
            _Connection = Connection
        End Sub

        Public Property ActivityTable As DataTable
        Public Property EmployeeTable As DataTable
        Public Property ProjectTable As DataTable
        Public Property IsOverTime As Boolean
        Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean
        Public Property BillRate As Double
        Public Property CostRate As Double
        Public Property FeeSchedMinHrs As String = ""
        Public Property Memo As String = ""

        Public Sub GetRates(ByRef pBillRate As Double, ByRef pCostRate As Double)
            GetRates()
            pBillRate = BillRate
            pCostRate = CostRate
        End Sub

        Public Sub GetRates()
            BillRate = 0 : CostRate = 0 : FeeSchedMinHrs = "" : Memo = ""
            Dim activityID As String = FirstValue(ActivityTable, "ActivityID")
            Dim employeeID As String = FirstValue(EmployeeTable, "EmployeeID")
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            Dim overTime As Boolean = IsOverTime AndAlso Not (IGNORE_OTRatesFor_COMP_VAC_SICK_HOL AndAlso _
                (activityID = session("gs_DefaultGENCOMP") & "" Or activityID = session("gs_DefaultGENVAC") & "" Or _
                 activityID = session("gs_DefaultGENSICK") & "" Or activityID = session("gs_DefaultGENHOL") & ""))

            If employeeID <> "" Then
                Dim employee As DataRow = EmployeeTable.Rows(0)
                BillRate = lf_Number(employee("EmpBillRate"))
                CostRate = lf_Number(employee("EmpCostRate"))
                If overTime AndAlso lf_Number(employee("EmpOTBillRate")) <> 0 Then BillRate = lf_Number(employee("EmpOTBillRate"))
                If overTime AndAlso lf_Number(employee("EmpOTCostRate")) <> 0 Then CostRate = lf_Number(employee("EmpOTCostRate"))
            End If

            Dim fsid As String = gf_GetCorrectFSID(FirstValue(ProjectTable, "ProjectID"))
            If fsid = "" Then Exit Sub
            Dim command As OleDbCommand = lf_Command(_Connection, "SELECT fsd.FSBillRate, fsd.FSCostRate, fsd.FSOTMulti, fsd.FSMinHours, fsd.FSMemo " & _
                "FROM (FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail ON fsd.AGID = ActivityGroupDetail.AGID) " & _
                "LEFT JOIN EmployeeGroupDetail ON fsd.EGID = EmployeeGroupDetail.EGID " & _
                "WHERE fsd.FSID = ? AND (fsd.ActivityID = ? OR ActivityGroupDetail.ActivityID = ?) " & _
                "AND (fsd.EmployeeID = ? OR EmployeeGroupDetail.EmployeeID = ?)", fsid, activityID, activityID, employeeID, employeeID)
            Dim reader As OleDbDataReader = command.ExecuteReader()
            If reader.Read() Then
                If Not IsDBNull(reader("FSBillRate")) Then
                    BillRate = lf_Number(reader("FSBillRate"))
                    If overTime AndAlso lf_Number(reader("FSOTMulti")) <> 0 Then BillRate = BillRate * lf_Number(reader("FSOTMulti"))
                End If
                If Not IsDBNull(reader("FSCostRate")) Then CostRate = lf_Number(reader("FSCostRate"))
                FeeSchedMinHrs = reader("FSMinHours") & ""
                Memo = reader("FSMemo") & ""
            End If
            reader.Close()
        End Sub

        ''' <summary>
        ''' The fee schedule of the project when it is not InActive, else "".
        ''' </summary>
        Public Function gf_GetCorrectFSID(ByVal ProjectID As String) As String
            Return lf_Command(_Connection, "SELECT Project.FSID FROM Project INNER JOIN FeeSchedule ON Project.FSID = FeeSchedule.FSID " & _
                "WHERE Project.ProjectID = ? AND (FeeSchedule.Status <> 'InActive' OR FeeSchedule.Status IS NULL)", ProjectID & "").ExecuteScalar() & ""
        End Function

        Private Shared Function FirstValue(ByVal table As DataTable, ByVal column As String) As String
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return ""
            Return table.Rows(0)(column) & ""
        End Function


    End Class

End Namespace
