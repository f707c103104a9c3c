' Copies a project's budget into project control records. It reads the project's budget ID, checks
' that the budget exists, then collects the active employees, activities or expenses the budget
' names directly or through groups, and inserts one project control item for each through the
' inherited insert. All queries share one inherited OleDb command, and each step clears that
' command's text and parameters when it is done. m_BudgetID carries the budget ID from the first
' lookup to the later queries. A private routine writes budgeted units per employee into
' EmployeeProjectData through a DataSet, and a second namespace holds a small class that stores a
' database type and a connection string.
Namespace RenneLin.BQRenneLin_ProjectControl
    Public Class ProjectControl_FromBudget
        Inherits RenneLin.BQRenneLin_ProjectControl.DL_ProjectControl
        ''' <summary>
        ''' Set only by IsBudgetAssigned; every later query in this class binds this value, so that
        ''' lookup must run first.
        ''' </summary>
        Private m_BudgetID As String = String.Empty
        ''' <summary>
        ''' Holds the SQL of the step in progress; steps that read records reset it to empty in
        ''' their cleanup.
        ''' </summary>
        Private m_Query As String = String.Empty
        ''' <summary>
        ''' Row count from the count query of a Get method, used to size the result array and reset
        ''' to zero afterwards.
        ''' </summary>
        Private m_RecordCount As Integer = 0
        Sub New(ByVal ConnectionString As String)
            MyBase.oledbCmd = New OleDb.OleDbCommand
            MyBase.oledbCmd.CommandType = CommandType.Text
            ' The connection string is placed on the inherited connection before GetConnection is
            ' called; the returned connection then replaces it and is bound to the command that
            ' every method here uses.
            MyBase.oledbConn.ConnectionString = ConnectionString
            MyBase.oledbConn = MyBase.GetConnection
            MyBase.oledbCmd.Connection = MyBase.oledbConn
        End Sub
        Sub New(ByVal ConnectionString As String, ByVal DatabaseType As RenneLin.BQENUMS.DORVEDOR_DataBaseType)
            MyBase.oledbCmd = New OleDb.OleDbCommand
            MyBase.oledbCmd.CommandType = CommandType.Text
            MyBase.oledbConn.ConnectionString = ConnectionString
            MyBase.oledbConn = MyBase.GetConnection
            MyBase.oledbCmd.Connection = MyBase.oledbConn
            ' Stored only after the connection and command are wired, so the database type plays
            ' no part in that setup.
            MyBase.DatabaseType = DatabaseType
        End Sub
        ''' <summary>
        ''' Empty until an Assign method has run IsBudgetAssigned, after which it holds the budget
        ''' ID read for the current project.
        ''' </summary>
        Public ReadOnly Property BudgetIDAssignedToProject() As String
            Get
                Return m_BudgetID
            End Get
        End Property
        ''' <summary>
        ''' OleDb binds "?" placeholders by position, so count must equal the number of "?" in the
        ''' command text; the names are labels only. For example, count 4 adds BudgetID1 to
        ''' BudgetID4, all with the same value, and a null ID is bound as an empty string.
        ''' </summary>
        Private Sub AddBudgetIDParameters(ByVal budgetID As String, ByVal count As Integer)
            MyBase.oledbCmd.Parameters.Clear()
            For n As Integer = 1 To count
                MyBase.oledbCmd.Parameters.AddWithValue("BudgetID" & n, If(budgetID, String.Empty))
            Next
        End Sub
        ''' <summary>
        ''' Reads the BudgetID column of the project in _ProjectID into m_BudgetID and reports
        ''' whether it is non-empty. Any error, such as a failed query or a value that cannot
        ''' convert to a string, is caught and gives False, and the Finally block still clears the
        ''' command.
        ''' </summary>
        Private Function IsBudgetAssigned() As Boolean
            Dim bRET As Boolean
            m_Query = "SELECT BudgetID FROM PROJECT WHERE PROJECTID=?"
            MyBase.oledbCmd.CommandText = m_Query
            MyBase.oledbCmd.Parameters.Clear()
            MyBase.oledbCmd.Parameters.AddWithValue("ProjectID", If(MyBase._ProjectID, String.Empty))
            Try
                m_BudgetID = MyBase.oledbCmd.ExecuteScalar
                If m_BudgetID <> String.Empty Then
                    bRET = True
                    ' Exit Try skips the rest of the Try block, but the Finally block still runs
                    ' and clears the command.
                    Exit Try
                End If
            Catch ex As Exception
            Finally
                MyBase.oledbCmd.CommandText = Nothing
                MyBase.oledbCmd.Parameters.Clear()
            End Try
            Return bRET
        End Function
        ''' <summary>
        ''' Checks that the Budget table has a row for the ID in m_BudgetID, so it depends on
        ''' IsBudgetAssigned having filled that field. ExecuteScalar gives the first column of the
        ''' first matching row, and any error is caught and gives False.
        ''' </summary>
        Private Function IsBudgetIDExisting() As Boolean
            Dim bRET As Boolean

            m_Query = "SELECT * FROM Budget WHERE BudgetID=?"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 1)
            Try
                If MyBase.oledbCmd.ExecuteScalar = String.Empty Or MyBase.oledbCmd.ExecuteScalar Is Nothing Then
                    bRET = False
                Else
                    bRET = True
                End If
            Catch ex As Exception
            Finally
                MyBase.oledbCmd.CommandText = Nothing
                MyBase.oledbCmd.Parameters.Clear()
            End Try
            Return bRET
        End Function

        ''' <summary>
        ''' Works in two passes on one command: a count query sizes the array, then the same filter
        ''' is run again to read the IDs. The filter takes active employees named directly, or
        ''' through an employee group, in BudgetActivity or BudgetExpense for the budget. All four
        ''' placeholders take the same budget ID. It returns Nothing when the count is zero or the
        ''' reader fails.
        ''' </summary>
        Private Function GetBudgetEmployees() As String()
            Dim arrEmployees As String()
            m_Query = "SELECT Count(EmployeeID) FROM Employee WHERE Status = 'Active' AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID =?)) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID =?)) OR (EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID =?)) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID =?)))"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 4)
            ' This scalar call is outside the Try block, so an error here reaches the caller
            ' instead of becoming Nothing.
            m_RecordCount = MyBase.oledbCmd.ExecuteScalar
            If m_RecordCount <= 0 Then
                If Not MyBase.oledbCmd Is Nothing Then
                    MyBase.oledbCmd.CommandText = Nothing
                    MyBase.oledbCmd.Parameters.Clear()
                End If
                m_Query = String.Empty
                m_RecordCount = 0
                Return Nothing
            End If
            ' Sized to the count, so a count of 3 gives slots 0 to 2, and the reader loop below
            ' fills them in order.
            ReDim arrEmployees(m_RecordCount - 1)
            m_Query = "SELECT EmployeeID FROM Employee WHERE Status = 'Active' AND ((EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetActivity WHERE BudgetID =?)) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetActivity INNER JOIN EmployeeGroupDetail ON BudgetActivity.EGID = EmployeeGroupDetail.EGID WHERE BudgetActivity.BudgetID =?)) OR (EmployeeID IN(SELECT DISTINCT EmployeeID FROM BudgetExpense WHERE BudgetID =?)) OR (EmployeeID IN(SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE BudgetExpense.BudgetID =?)))"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 4)

            Dim oledbDR As OleDb.OleDbDataReader = Nothing
            Dim i As Integer = 0

            Try
                oledbDR = MyBase.oledbCmd.ExecuteReader
                While oledbDR.Read
                    arrEmployees(i) = oledbDR.Item("EmployeeID")
                    i += 1
                End While
                Return arrEmployees
            Catch ex As Exception
                Return Nothing
            Finally
                If Not oledbDR Is Nothing Then
                    oledbDR.Close()
                End If
                If Not MyBase.oledbCmd Is Nothing Then
                    MyBase.oledbCmd.CommandText = Nothing
                    MyBase.oledbCmd.Parameters.Clear()
                End If
                ' Resetting the shared query text and count leaves no state behind for the next
                ' method that uses them.
                m_Query = String.Empty
                m_RecordCount = 0
            End Try
        End Function

        ''' <summary>
        ''' Follows the same count-then-read pattern as GetBudgetEmployees for activities that are
        ''' not marked inactive (isInActive is 0 or NULL). They are taken from BudgetActivity
        ''' directly or through activity groups, with two placeholders bound to the budget ID. Each
        ''' row of the result holds the ActivityID in column 0 and ActivityBillable in column 1.
        ''' </summary>
        Private Function GetBudgetActivities() As String(,)
            Dim arrActivities As String(,)
            m_Query = "SELECT Count(ActivityID) FROM Activity  WHERE (isInActive = 0 or isInActive Is NULL) AND (" & _
                    "  (ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID =?)) " & _
                      "OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID =?)))"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 2)
            m_RecordCount = MyBase.oledbCmd.ExecuteScalar
            If m_RecordCount <= 0 Then
                If Not MyBase.oledbCmd Is Nothing Then
                    MyBase.oledbCmd.CommandText = Nothing
                    MyBase.oledbCmd.Parameters.Clear()
                End If
                m_Query = String.Empty
                m_RecordCount = 0
                Return Nothing
            End If
            ' A count of 5 gives a 5 by 2 array (upper bounds 4 and 1), or 10 elements in total.
            ReDim arrActivities(m_RecordCount - 1, 1)
            m_Query = "SELECT ActivityID,ActivityBillable FROM Activity  WHERE (isInActive = 0 or isInActive Is NULL) AND (" & _
                    " (ActivityID IN(SELECT DISTINCT ActivityID FROM BudgetActivity WHERE BudgetID =?)) " & _
                      "OR (ActivityID IN(SELECT ActivityGroupDetail.ActivityID FROM BudgetActivity INNER JOIN ActivityGroupDetail ON BudgetActivity.AGID = ActivityGroupDetail.AGID WHERE BudgetActivity.BudgetID =?)))"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 2)

            Dim oledbDR As OleDb.OleDbDataReader = Nothing
            Dim i As Integer = 0

            Try
                oledbDR = MyBase.oledbCmd.ExecuteReader
                While oledbDR.Read
                    arrActivities(i, 0) = oledbDR.Item("ActivityID")
                    arrActivities(i, 1) = oledbDR.Item("ActivityBillable")
                    i += 1
                End While
                Return arrActivities
            Catch ex As Exception
                Return Nothing
            Finally
                If Not oledbDR Is Nothing Then
                    oledbDR.Close()
                End If

                If Not MyBase.oledbCmd Is Nothing Then
                    MyBase.oledbCmd.CommandText = Nothing
                    MyBase.oledbCmd.Parameters.Clear()
                End If
                m_Query = String.Empty
                m_RecordCount = 0
            End Try
        End Function

        ''' <summary>
        ''' Same pattern for expenses that are not inactive, found in BudgetExpense directly or
        ''' through expense groups by XGID. The read query also selects ExpDescription, but only
        ''' ExpID (column 0) and ExpBillable (column 1) are copied into each row.
        ''' </summary>
        Private Function GetBudgetExpenses() As String(,)
            Dim arrExpenses As String(,)
            m_Query = " SELECT Count(ExpID) FROM Expense  WHERE (isInActive = 0 or isInActive Is NULL) AND ((ExpID IN(SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID =?))OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID =?)))"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 2)
            m_RecordCount = MyBase.oledbCmd.ExecuteScalar
            If m_RecordCount <= 0 Then
                If Not MyBase.oledbCmd Is Nothing Then
                    MyBase.oledbCmd.CommandText = Nothing
                    MyBase.oledbCmd.Parameters.Clear()
                End If
                m_Query = String.Empty
                m_RecordCount = 0
                Return Nothing
            End If
            ReDim arrExpenses(m_RecordCount - 1, 1)
            m_Query = " SELECT ExpID, ExpDescription, ExpBillable FROM Expense  WHERE (isInActive = 0 or isInActive Is NULL) AND ((ExpID IN(SELECT DISTINCT ExpID FROM BudgetExpense WHERE BudgetID =?))OR (ExpID IN(SELECT ExpenseGroupDetail.ExpID FROM BudgetExpense INNER JOIN ExpenseGroupDetail ON BudgetExpense.XGID = ExpenseGroupDetail.XGID WHERE BudgetExpense.BudgetID =?)))"
            MyBase.oledbCmd.CommandText = m_Query
            AddBudgetIDParameters(m_BudgetID, 2)

            Dim oledbDR As OleDb.OleDbDataReader = Nothing
            Dim i As Integer = 0

            Try
                oledbDR = MyBase.oledbCmd.ExecuteReader
                While oledbDR.Read
                    arrExpenses(i, 0) = oledbDR.Item("ExpID")
                    arrExpenses(i, 1) = oledbDR.Item("ExpBillable")
                    i += 1
                End While
                Return arrExpenses
            Catch ex As Exception
                Return Nothing
            Finally
                If Not oledbDR Is Nothing Then
                    oledbDR.Close()
                End If

                If Not MyBase.oledbCmd Is Nothing Then
                    MyBase.oledbCmd.CommandText = Nothing
                    MyBase.oledbCmd.Parameters.Clear()
                End If
                m_Query = String.Empty
                m_RecordCount = 0
            End Try
        End Function
        ''' <summary>
        ''' Returns True whenever the project has a budget ID, even when that budget is not found or
        ''' no employees match, and returns False only when no budget ID was read. Each employee ID
        ''' is written to the inherited _ControlID with the Employee control type before each call
        ''' to InsertPCItem, so the inherited fields act as that call's input.
        ''' </summary>
        Public Function AssignEmployeesToProjectControl() As Boolean
            If IsBudgetAssigned() Then
                If IsBudgetIDExisting() Then
                    Dim arrEmployees As String() = GetBudgetEmployees()
                    Dim i As Integer = 0
                    Dim count As Integer = 0
                    If Not arrEmployees Is Nothing Then
                        count = arrEmployees.Length
                    End If
                    For i = 0 To count - 1
                        MyBase._ProjectID = MyBase._ProjectID
                        MyBase._ControlType = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Employee
                        MyBase._ControlID = arrEmployees(i)
                        MyBase.InsertPCItem()
                    Next
                End If
                Return True
            End If
            Return False
        End Function
        Public Function AssignActivitiesToProjectControl() As Boolean
            If IsBudgetAssigned() Then
                If IsBudgetIDExisting() Then
                    Dim arrActivities(,) As String = GetBudgetActivities()
                    Dim i As Integer = 0
                    Dim count As Integer = 0

                    If Not arrActivities Is Nothing Then
                        ' Length on a two-dimensional array counts every element, so dividing by
                        ' the two columns gives the row count; for example, 3 rows give a Length
                        ' of 6 and a count of 3.
                        count = arrActivities.Length / 2
                    End If
                    For i = 0 To count - 1
                        MyBase._ProjectID = MyBase._ProjectID
                        MyBase._ControlType = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Activity
                        MyBase._ControlID = arrActivities(i, 0)
                        ' The billable flag travels as a string from the reader into the inherited
                        ' _Billable field for the insert.
                        MyBase._Billable = arrActivities(i, 1)
                        MyBase.InsertPCItem()
                    Next
                End If
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' Same flow as the activity version, inserting Expense control items with the ExpBillable
        ''' value of each row.
        ''' </summary>
        Public Function AssignExpensesToProjectControl() As Boolean
            If IsBudgetAssigned() Then
                If IsBudgetIDExisting() Then
                    Dim arrExpenses(,) As String = GetBudgetExpenses()
                    Dim i As Integer = 0
                    Dim count As Integer = 0
                    If Not arrExpenses Is Nothing Then
                        count = arrExpenses.Length / 2
                    End If
                    For i = 0 To count - 1
                        MyBase._ProjectID = MyBase._ProjectID
                        MyBase._ControlType = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Expense
                        MyBase._ControlID = arrExpenses(i, 0)
                        MyBase._Billable = arrExpenses(i, 1)
                        MyBase.InsertPCItem()
                    Next
                End If
                Return True
            End If
            Return False
        End Function


        ''' <summary>
        ''' Copies a budget's expense and activity lines into EmployeeProjectData for the given
        ''' project. The UNION query tags expense rows with IsExpense '-1' and activity rows with
        ''' '0', and returns expense units or activity hours as Units. Both placeholders take
        ''' lsBudgetID. Any error is caught and dropped, and the Finally block closes the reader.
        ''' </summary>
        Private Sub fp_getBudgetedHrsToEmpProjData(ByVal strprojectID As String, ByVal lsBudgetID As String)

            Dim objReader As OleDb.OleDbDataReader = Nothing
            Try
                Dim pbEmpGroup As Boolean = False
                Dim pbEmpActivity As Boolean = False
                Dim pbEmpExpense As Boolean = False
                Dim lsError As String = ""

                Dim lsProjCostQuery As String = "SELECT BudgetExpense.BEUnits AS Units, " & _
                            "BudgetExpense.EmployeeID AS EmployeeID, " & _
                            "BudgetExpense.ExpID AS ID, " & _
                            " '-1' AS IsExpense, " & _
                            " BudgetExpense.EGID  as EG, BudgetExpense.XGID as GID " & _
                            "FROM Budget INNER  JOIN BudgetExpense ON Budget.BudgetID = BudgetExpense.BudgetID " & _
                            "where  BudgetExpense.BudgetID=?" & _
                             " UNION SELECT BudgetActivity.BAHours AS Units, " & _
                            "BudgetActivity.EmployeeID AS EmployeeID, " & _
                            "BudgetActivity.ActivityID AS ID, " & _
                            " '0' AS IsExpense, BudgetActivity.EGID as EG, BudgetActivity.AGID as GID " & _
                            " FROM Budget INNER JOIN BudgetActivity ON Budget.BudgetID =  BudgetActivity.BudgetID " & _
                            "where BudgetActivity.BudgetID=?;"

                Dim i As Integer = 0

                Dim EmpProjDS As New DataSet
                ' The whole EmployeeProjectData table is loaded so that NewRow gets its schema,
                ' and the command builder derives the INSERT that Update uses from this SELECT.
                Dim EmpProjAdapter As New System.Data.OleDb.OleDbDataAdapter("SELECT EmployeeProjectData.* FROM EmployeeProjectData", oledbConn)
                Dim cmdBuilder As New System.Data.OleDb.OleDbCommandBuilder(EmpProjAdapter)

                EmpProjAdapter.Fill(EmpProjDS, "EmpProjData")

                oledbCmd.CommandText = lsProjCostQuery
                AddBudgetIDParameters(lsBudgetID, 2)

                objReader = oledbCmd.ExecuteReader
                While objReader.Read

                    ' Lines with no employee are skipped and only set pbEmpGroup, so only lines
                    ' that name one employee are copied.
                    If objReader("EmployeeID").ToString.Trim <> String.Empty Then

                        Dim iRow As System.Data.DataRow = EmpProjDS.Tables("EmpProjData").NewRow()
                        iRow("LineID") = Guid.NewGuid
                        iRow("EmployeeID") = objReader("EmployeeID")
                        iRow("ProjectID") = strprojectID

                        ' Appending an empty string turns DBNull into an empty string for this
                        ' test. When no item ID is present, the line refers to a group: the
                        ' employee group (EG) is used if present, otherwise the item group (GID),
                        ' and IsItemGroup is -1.
                        If (objReader("ID") & "") = "" Then
                            If (objReader("EG") & "") <> "" Then
                                iRow("ID") = objReader("EG")
                            Else
                                iRow("ID") = objReader("GID")
                            End If
                            iRow("IsItemGroup") = -1
                        Else
                            iRow("ID") = objReader("ID")
                            iRow("IsItemGroup") = 0
                        End If

                        iRow("Units") = objReader("Units")
                        iRow("IsExpense") = objReader("IsExpense")

                        EmpProjDS.Tables("EmpProjData").Rows.Add(iRow)
                        ' Only rows in the Added state are passed, so each new row is inserted as
                        ' soon as it is read; after Update those rows are accepted and are not
                        ' sent again on the next pass.
                        EmpProjAdapter.Update(EmpProjDS.Tables("EmpProjData").Select(Nothing, Nothing, DataViewRowState.Added))

                    Else
                        pbEmpGroup = True
                    End If
                End While
                ' The message text is built into lsError whenever at least one line without an
                ' employee was found.
                If pbEmpGroup = True Then
                    lsError = "Budget with Employee groups were found one or more times."
                    lsError &= " Cannot Allocate hours/units to such groups."
                End If
                objReader.Close()

            Catch ex As Exception

            Finally
                If Not objReader Is Nothing Then
                    objReader.Close()
                End If
                ' Clears the two budget parameters from the shared command so that the next query
                ' starts with none.
                oledbCmd.Parameters.Clear()
            End Try

        End Sub

    End Class
End Namespace

Namespace RenneLin.BQExpenseLog
    ''' <summary>
    ''' Stores a database type (default MSAccess) and a connection string (default empty) in
    ''' protected fields for derived classes to read.
    ''' </summary>
    Public Class BQConnection
        Protected _DatabaseType As DataBaseType = DataBaseType.MSAccess
        Protected _ConnectionString As String = String.Empty
        Public Sub New(ByVal DatabaseType As DataBaseType)
            _DatabaseType = DatabaseType
        End Sub
        ''' <summary>
        ''' Use this overload to supply the connection string with the type; the single-argument
        ''' constructor leaves it empty.
        ''' </summary>
        Public Sub New(ByVal DatabaseType As DataBaseType, ByVal ConnectionString As String)
            _DatabaseType = DatabaseType
            _ConnectionString = ConnectionString
        End Sub

    End Class
End Namespace
