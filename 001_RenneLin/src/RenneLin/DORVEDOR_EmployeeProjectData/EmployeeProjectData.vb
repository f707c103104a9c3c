Imports RenneLin.BQENUMS

Namespace RenneLin.DORVEDOR_EmployeeProjectData

    ''' <summary>
    ''' One allocation line of EmployeeProjectData: the control hours (activity) or units (expense)
    ''' of an employee or employee group on a project, for an item or item group, optionally
    ''' limited to a StartDate..EndDate period ("" leaves the end open). LineID is the row key.
    ''' </summary>
    Public Class EmployeeProjectData

        Private _Connection As OleDbConnection
        Private _DatabaseType As DORVEDOR_DataBaseType

        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DORVEDOR_DataBaseType)
            _Connection = Connection
            _DatabaseType = DatabaseType
        End Sub

        Public Property EmployeeID As String = ""
        Public Property ProjectID As String = ""
        Public Property ActivityID As String = ""
        Public Property ExpenseID As String = ""
        Public Property TEELDate As String = ""
        Public Property StartDate As String = ""
        Public Property EndDate As String = ""
        Public Property LineID As String = ""
        Public Property SortString As String = ""
        Public Property IsEmpGroup As Integer
        Public Property IsGroup As Integer
        Public Property IsExpGroup As Integer
        Public Property ControlHours As Double
        Public Property ControlUnits As Double
        Public Property ConfirmationMessage As String = ""

        ''' <summary>
        ''' Control hours of EmployeeID on ProjectID for the activity (their sum over the lines that
        ''' cover TEELDate when it is set), or Nothing when none are allocated.
        ''' </summary>
        Public Function GetUnits(ByVal pActivityID As String) As Object
            Dim sql As String = "SELECT SUM(Units) FROM EmployeeProjectData WHERE IsExpense=0 AND ProjectID=? AND EmployeeID=? AND ID=?"
            Dim values As New List(Of Object)(New Object() {ProjectID, EmployeeID, pActivityID})
            If TEELDate <> "" Then
                sql &= " AND (StartDate <= ? OR StartDate IS NULL) AND (EndDate >= ? OR EndDate IS NULL)"
                values.Add(CDate(TEELDate).Date)
                values.Add(CDate(TEELDate).Date)
            End If
            Dim result As Object = lf_Command(_Connection, sql, values.ToArray()).ExecuteScalar()
            If IsDBNull(result) Then Return Nothing
            Return result
        End Function

        Public Function InsertRecord() As Boolean
            Try
                lf_Command(_Connection, "INSERT INTO EmployeeProjectData (EmployeeID, ProjectID, ID, Units, IsExpense, IsEmployeeGroup, IsItemGroup, StartDate, EndDate, LineID) VALUES (?,?,?,?,?,?,?,?,?,?)", _
                           RecordValues(Guid.NewGuid)).ExecuteNonQuery()
                ConfirmationMessage = "Record saved successfully."
                Return True
            Catch ex As Exception
                ConfirmationMessage = "Record could not be saved."
                Return False
            End Try
        End Function

        Public Function UpdateRecord() As Boolean
            Try
                lf_Command(_Connection, "UPDATE EmployeeProjectData SET EmployeeID=?, ProjectID=?, ID=?, Units=?, IsExpense=?, IsEmployeeGroup=?, IsItemGroup=?, StartDate=?, EndDate=? WHERE LineID=?", _
                           RecordValues(New Guid(LineID))).ExecuteNonQuery()
                ConfirmationMessage = "Record updated successfully."
                Return True
            Catch ex As Exception
                ConfirmationMessage = "Record could not be updated."
                Return False
            End Try
        End Function

        Public Function DeleteRecord() As Boolean
            Try
                lf_Command(_Connection, "DELETE FROM EmployeeProjectData WHERE LineID=?", New Guid(LineID)).ExecuteNonQuery()
                ConfirmationMessage = "Record deleted successfully."
                Return True
            Catch ex As Exception
                ConfirmationMessage = "Record could not be deleted."
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The allocation lines of ProjectID and/or EmployeeID (all lines when both are empty), in
        ''' the column order of the allocation grid.
        ''' </summary>
        Public Function GetEmployeeProjectData() As DataTable
            Dim sql As String = "SELECT LineID, EmployeeID, ProjectID, ID, Units, IsExpense, IsEmployeeGroup, IsItemGroup, StartDate, EndDate FROM EmployeeProjectData WHERE 1=1"
            Dim values As New List(Of Object)
            If ProjectID <> "" Then sql &= " AND ProjectID=?" : values.Add(ProjectID)
            If EmployeeID <> "" Then sql &= " AND EmployeeID=?" : values.Add(EmployeeID)
            Dim dt As New DataTable
            Dim adapter As New OleDbDataAdapter(lf_Command(_Connection, sql, values.ToArray()))
            adapter.Fill(dt)
            Return dt
        End Function

        ' An activity line takes ControlHours and the activity-group flag, an expense line
        ' ControlUnits and the expense-group flag.
        Private Function RecordValues(ByVal pLineID As Guid) As Object()
            Dim isExpense As Boolean = (ActivityID & "" = "")
            Return New Object() {EmployeeID, ProjectID, IIf(isExpense, ExpenseID, ActivityID), IIf(isExpense, ControlUnits, ControlHours), _
                                 IIf(isExpense, -1, 0), IsEmpGroup, IIf(isExpense, IsExpGroup, IsGroup), _
                                 DateOrNull(StartDate), DateOrNull(EndDate), pLineID}
        End Function

        Private Shared Function DateOrNull(ByVal value As String) As Object
            If value & "" = "" Then Return DBNull.Value
            Return CDate(value)
        End Function


    End Class

End Namespace
