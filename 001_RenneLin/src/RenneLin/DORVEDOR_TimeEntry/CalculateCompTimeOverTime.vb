Imports RenneLin.BQENUMS

Namespace RenneLin.DORVEDOR_TimeEntry

    ''' <summary>
    ''' Splits the hours of a new time entry into the part within the employee's standard hours
    ''' (aHours) and the part beyond them (ExtraHours), as fp_CompOTCheck in TC1.ascx.vb checks
    ''' them. With the employee's AutoOTCheck the day (StandardDayHours) and week (StandardHours)
    ''' totals are checked and the excess is overtime; without it the week total is checked and
    ''' the excess is comp time. The default COMP/VAC/SICK/HOL activities are never split. The
    ''' week starts on Session("FirstDayOfWeek").
    ''' </summary>
    Public Class CalculateCompTimeOverTime

        Private _Connection As OleDbConnection
        Private _DatabaseType As DORVEDOR_DataBaseType

        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DORVEDOR_DataBaseType)
            _Connection = Connection
            _DatabaseType = DatabaseType
        End Sub

        Public Property ActivityCode As String = ""
        Public Property EmployeeDataTable As DataTable
        Public Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean
        Public Property TimeEntryDate As Date
        Public Property aHours As Double
        Public Property ExtraHours As Double
        Public Property IsOTEntry As Integer
        Public Property IsCompTimeEntry As Integer

        ''' <summary>
        ''' Hours already logged by the employee on the project and activity, or Nothing.
        ''' </summary>
        Public Function GetLoggedHours(ByVal EmployeeID As String, ByVal ProjectID As String, ByVal ActivityID As String) As Object
            Dim result As Object = SumOfHours("ProjectID = ? AND ActivityID = ?", EmployeeID, ProjectID, ActivityID)
            If IsDBNull(result) Then Return Nothing
            Return result
        End Function

        Public Sub CalculateOverTimeCompTime()
            Dim hours As Double = aHours
            ExtraHours = 0 : IsOTEntry = 0 : IsCompTimeEntry = 0
            If hours <= 0 OrElse EmployeeDataTable Is Nothing OrElse EmployeeDataTable.Rows.Count = 0 Then Exit Sub
            Dim session As SessionState.HttpSessionState = HttpContext.Current.Session
            If ActivityCode = session("gs_DefaultGENVAC") & "" Or ActivityCode = session("gs_DefaultGENSICK") & "" Or _
               ActivityCode = session("gs_DefaultGENHOL") & "" Or ActivityCode = session("gs_DefaultGENCOMP") & "" Then Exit Sub

            Dim employee As DataRow = EmployeeDataTable.Rows(0)
            Dim employeeID As String = employee("EmployeeID") & ""
            Dim autoOT As String = UCase(employee("AutoOTCheck") & "")
            Dim dayStandard As Double = lf_Number(employee("StandardDayHours"))
            Dim weekStandard As Double = lf_Number(employee("StandardHours"))
            Dim firstDay As Integer = CInt(Val(session("FirstDayOfWeek") & ""))
            If firstDay < 1 Then firstDay = 1
            Dim entryDate As Date = TimeEntryDate.Date
            Dim weekStart As Date = entryDate.AddDays(-((CInt(entryDate.DayOfWeek) + 1 - firstDay + 7) Mod 7))
            Dim regular As Double = hours

            If autoOT = "TRUE" OrElse Val(autoOT) <> 0 Then
                If dayStandard > 0 Then regular = Math.Min(regular, Math.Max(0, dayStandard - lf_Number(SumOfHours("TEDate = ?", employeeID, entryDate))))
                If weekStandard > 0 Then regular = Math.Min(regular, Math.Max(0, weekStandard - lf_Number(SumOfHours("TEDate BETWEEN ? AND ? AND TEOT = 0 AND TECompTime = 0", employeeID, weekStart, weekStart.AddDays(6)))))
                If regular < hours Then IsOTEntry = -1
            ElseIf weekStandard > 0 Then
                regular = Math.Min(regular, Math.Max(0, weekStandard - lf_Number(SumOfHours("TEDate BETWEEN ? AND ? AND TEOT = 0 AND TECompTime = 0", employeeID, weekStart, weekStart.AddDays(6)))))
                If regular < hours Then IsCompTimeEntry = -1
            End If

            ExtraHours = hours - regular
            aHours = regular
        End Sub

        Private Function SumOfHours(ByVal condition As String, ByVal ParamArray values() As Object) As Object
            Return lf_Command(_Connection, "SELECT SUM(aHours) FROM TimeEntry WHERE EmployeeID = ? AND " & condition, values).ExecuteScalar()
        End Function


    End Class

End Namespace
