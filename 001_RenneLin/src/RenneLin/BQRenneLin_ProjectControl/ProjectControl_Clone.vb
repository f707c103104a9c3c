' Copies the control items of one source project or employee (its linked employees or projects,
' its activities and its expenses) onto a set of target projects or employees. Clone and EClone
' drive the work. Each saves the source ID from the inherited _ProjectID or _EmployeeID and fills
' m_ProjectGroupItems with target IDs, taken from a group table or from one ID. Then, for each
' control type, it reads the source rows into a shared array and inserts one copy per target and
' item. The inherited insert and delete helpers read the inherited fields, so each loop sets the
' target ID and control values before every call and puts the source ID back before the next type
' is counted. All queries share one inherited command whose CommandText is rewritten at each step,
' and each reader is closed before the command is reused.
Imports System.Data.OleDb

Namespace RenneLin.BQRenneLin_ProjectControl
'------------------------------------------------------------------------------------------------------------------------------------
'	Description		     : Class that allows the user to clone all the project control items
'                        for a group of projects or employees
'------------------------------------------------------------------------------------------------------------------------------------

Public Class ProjectControl_Clone
    Inherits DL_ProjectControl

    ''' <summary>
    ''' Scratch text for the query being built; the reader methods set it to Nothing in their
    ''' Finally blocks.
    ''' </summary>
    Private m_Query As String = String.Empty
    ''' <summary>
    ''' Group key matched against PGID in group mode; in single mode Clone uses this value itself as
    ''' the one target project ID.
    ''' </summary>
    Private m_ProjectGroupID As String = String.Empty
    ''' <summary>
    ''' Group key matched against EGID in group mode; in single mode EClone uses this value itself
    ''' as the one target employee ID.
    ''' </summary>
    Private _EmployeeGroupID As String = String.Empty
    ''' <summary>
    ''' Source project ID saved by Clone, because the insert loops overwrite _ProjectID with each
    ''' target and it must be restored before the next control type is read.
    ''' </summary>
    Private m_ProjID As String = String.Empty
    ''' <summary>
    ''' Source employee ID saved by EClone for the same restore step between control types.
    ''' </summary>
    Private m_EmployeeID As String = String.Empty
    ''' <summary>
    ''' One ControlID per element: employee IDs linked to the source project in Clone, project IDs
    ''' linked to the source employee in EClone.
    ''' </summary>
    Private m_PcEmployees() As String
    ''' <summary>
    ''' Activity rows with column 0 holding the ControlID and column 1 the Billable value as text;
    ''' sized (n-1, 1), so Length is twice the row count.
    ''' </summary>
    Private m_PcActivities(,) As String
    ''' <summary>
    ''' Expense rows in the same two-column layout as m_PcActivities.
    ''' </summary>
    Private m_PcExpences(,) As String
    ''' <summary>
    ''' Target IDs for the current run: projects in Clone, employees in EClone.
    ''' </summary>
    Private m_ProjectGroupItems() As String

    Public Property ProjectGroupID() As String
        Get
            Return m_ProjectGroupID
        End Get
        Set(ByVal value As String)
            m_ProjectGroupID = value
        End Set
    End Property

    Public Property EmployeeGroupID() As String
        Get
            Return _EmployeeGroupID
        End Get
        Set(ByVal value As String)
            _EmployeeGroupID = value
        End Set
    End Property

    ''' <summary>
    ''' The connection string goes onto the inherited connection before GetConnection is called, and
    ''' the command is then bound to whatever connection GetConnection returns.
    ''' </summary>
    Public Sub New(ByVal ConnectionString As String)
        oledbCmd = New OleDbCommand()
        oledbCmd.CommandType = CommandType.Text
        oledbConn.ConnectionString = ConnectionString
        oledbConn = Me.GetConnection
        oledbCmd.Connection = oledbConn
    End Sub

    Public Sub New(ByVal ConnectionString As String, ByVal DatabaseType As BQENUMS.DORVEDOR_DataBaseType)
        oledbCmd = New OleDbCommand()
        oledbCmd.CommandType = CommandType.Text
        oledbConn.ConnectionString = ConnectionString
        oledbConn = Me.GetConnection
        oledbCmd.Connection = oledbConn
        ' Only this constructor sets DatabaseType; the other leaves the inherited value as it is.
        Me.DatabaseType = DatabaseType
    End Sub

    ''' <summary>
    ''' Fills m_ProjectGroupItems with the projects of ProjectGroupID other than the source and
    ''' returns how many were stored. For example, a group of P1, P2 and P3 with source P2 sizes the
    ''' array to 3, stores P1 and P3, trims it to 2 and returns 2.
    ''' </summary>
    Private Function GetProjectsFromProjectGroup() As Integer

        Dim lb_result As Integer
        Dim li_num As Integer

        Dim li_count As Integer

        'Get number of projects that are in the selected project group
        m_Query = "SELECT DISTINCT Count(ProjectID) FROM ProjectGroupDetail WHERE PGID='" & Replace(m_ProjectGroupID, "'", "''") & "'"
        oledbCmd.CommandText = m_Query

        ' Count(ProjectID) counts every detail row of the group, duplicates included, because
        ' DISTINCT applies only to the single count value; it is an upper bound on the distinct
        ' IDs read next.
        li_num = oledbCmd.ExecuteScalar

        ' An empty or unknown group returns 0, the Integer default, and Clone stops.
        If li_num <= 0 Then Exit Function
        ' The array is sized from the count before the reader runs, and is trimmed to the
        ' stored rows after the read loop.
        ReDim m_ProjectGroupItems(li_num - 1)

        li_count = 0

        'Select all the Projects within the group
        m_Query = "SELECT DISTINCT ProjectID FROM ProjectGroupDetail WHERE PGID='" & Replace(m_ProjectGroupID, "'", "''") & "'"
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        ' Errors from the read loop are caught and dropped, so the result stays 0 and Clone treats
        ' the group as empty; the Finally block closes the reader and clears the command text
        ' either way.
        Try
            Do While objReader.Read()
                ' Rows for the source project (_ProjectID) are not stored, and li_count
                ' advances only for stored rows.
                If objReader("ProjectID") <> _ProjectID Then
                    m_ProjectGroupItems(li_count) = objReader("ProjectID")
                    li_count += 1
                End If
            Loop

            ' Trimming drops the slot reserved for the source and any slots left by duplicate
            ' rows; with only the source in the group, li_count is 0 and the array becomes empty.
            ReDim Preserve m_ProjectGroupItems(li_count - 1)
            lb_result = li_count
        Catch ex As Exception

        Finally
            m_Query = Nothing
            li_count = 0
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            oledbCmd.CommandText = Nothing
        End Try

        Return lb_result

    End Function

    ''' <summary>
    ''' Fills m_ProjectGroupItems with the employee IDs of EmployeeGroupID and returns the count
    ''' from the first query, not the number of rows read. Unlike the project version, the source
    ''' employee is not skipped and the array is not trimmed.
    ''' </summary>
    Private Function GetEmployeeFromEmployeeGroup() As Integer

        Dim lb_result As Integer
        Dim li_num As Integer

        Dim li_count As Integer

        'Get number of Employees that are in the selected Employees group
        m_Query = "SELECT DISTINCT Count(EmployeeID) FROM EmployeeGroupDetail WHERE EGID='" & Replace(_EmployeeGroupID, "'", "''") & "'"
        oledbCmd.CommandText = m_Query

        li_num = oledbCmd.ExecuteScalar

        ' A group with no rows returns 0 and EClone exits.
        If li_num <= 0 Then Exit Function
        ReDim m_ProjectGroupItems(li_num - 1)

        li_count = 0

        'Select all the Employees within the group
        m_Query = "SELECT DISTINCT EmployeeID FROM EmployeeGroupDetail WHERE EGID='" & Replace(_EmployeeGroupID, "'", "''") & "'"
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        ' Read errors are dropped as in the project version, leaving 0 as the result.
        Try
            Do While objReader.Read()

                m_ProjectGroupItems(li_count) = objReader("EmployeeID")

                li_count += 1
            Loop

            lb_result = li_num
        Catch ex As Exception

        Finally
            m_Query = Nothing
            li_count = 0
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            oledbCmd.CommandText = Nothing
        End Try

        Return lb_result

    End Function

    ''' <summary>
    ''' Returns the number of EmployeeControl rows for _EmployeeID whose ControlType equals
    ''' _EControlType, or 0 when there are none; callers set both fields first.
    ''' </summary>
    Private Function EmployeeHasEmployeeControlItems() As Integer

        Dim li_Count As Integer
        Dim lb_result As Integer

        m_Query = "Select Count(*) FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")"
        oledbCmd.CommandText = m_Query
        li_Count = oledbCmd.ExecuteScalar
        If li_Count <= 0 Then Exit Function
        lb_result = li_Count

        Return lb_result

    End Function

    ''' <summary>
    ''' Sets _EControlType to Project, sizes m_PcEmployees from the count and fills it with the
    ''' ControlIDs. With no rows it returns False and leaves the array holding its previous
    ''' contents; read errors are rethrown after the reader is closed.
    ''' </summary>
    Private Function GetEmployeeControlProjects() As Boolean

        Dim li_Count As Integer

        Dim lb_result As Boolean

        _EControlType = BQENUMS.DORVEDOR_EmployeeControlType.Project
        Dim li_num As Integer = EmployeeHasEmployeeControlItems()
        If li_num <= 0 Then Exit Function

        ReDim m_PcEmployees(li_num - 1)

        m_Query = "SELECT ControlID FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")"    'Projects
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        Try
            Do While objReader.Read()
                m_PcEmployees(li_Count) = objReader("ControlID")
                li_Count += 1
            Loop

            lb_result = True
        Catch ex As Exception
            Throw
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            m_Query = Nothing
            li_num = 0
            li_Count = 0
        End Try

        Return lb_result

    End Function


    ''' <summary>
    ''' Returns the number of ProjectControl rows for _ProjectID whose ControlType equals
    ''' _ControlType, or 0 when there are none.
    ''' </summary>
    Private Function ProjectHasProjectControlItems() As Integer

        Dim li_Count As Integer
        Dim lb_result As Integer

        m_Query = "Select Count(*) FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")"
        oledbCmd.CommandText = m_Query
        li_Count = oledbCmd.ExecuteScalar
        If li_Count <= 0 Then Exit Function
        lb_result = li_Count

        Return lb_result

    End Function


    ''' <summary>
    ''' Sets _ControlType to Employee and loads the source project's employee ControlIDs into
    ''' m_PcEmployees. It returns False with the array untouched when there are none.
    ''' </summary>
    Private Function GetProjectControlEmployees() As Boolean

        Dim li_Count As Integer

        Dim lb_result As Boolean

        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Employee
        Dim li_num As Integer = ProjectHasProjectControlItems()
        If li_num <= 0 Then Exit Function

        ReDim m_PcEmployees(li_num - 1)

        m_Query = "SELECT ControlID FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")"    'Employees
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        Try
            Do While objReader.Read()
                m_PcEmployees(li_Count) = objReader("ControlID")
                li_Count += 1
            Loop

            lb_result = True
        Catch ex As Exception
            Throw
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            m_Query = Nothing
            li_num = 0
            li_Count = 0
        End Try

        Return lb_result

    End Function

    ''' <summary>
    ''' Reads the activity items of _ProjectID into m_PcActivities as (ControlID, Billable) pairs.
    ''' For example, three rows give a 3 by 2 array whose Length of 6 Clone halves back to 3.
    ''' </summary>
    Private Function GetProjectControlActivities() As Boolean

        Dim li_Count As Integer

        Dim lb_result As Boolean

        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Activity
        Dim li_num As Integer = ProjectHasProjectControlItems()
        If li_num <= 0 Then Exit Function

        ' The second bound of 1 gives two columns per row.
        ReDim m_PcActivities(li_num - 1, 1)

        m_Query = "SELECT ControlID,Billable FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")" 'Activities
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        Try
            Do While objReader.Read()

                m_PcActivities(li_Count, 0) = objReader("ControlID")
                m_PcActivities(li_Count, 1) = objReader("Billable")
                li_Count += 1
            Loop

            lb_result = True
        Catch ex As Exception
            Throw
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            m_Query = Nothing
            li_Count = 0

        End Try

        Return lb_result

    End Function

    ''' <summary>
    ''' Employee counterpart of GetProjectControlActivities: sets _EControlType to Activity,
    ''' recounts, and loads the pairs from EmployeeControl into the same shared array.
    ''' </summary>
    Private Function GetEmployeeControlActivities() As Boolean

        Dim li_Count As Integer

        Dim lb_result As Boolean

        _EControlType = BQENUMS.DORVEDOR_EmployeeControlType.Activity
        Dim li_num As Integer = EmployeeHasEmployeeControlItems()
        If li_num <= 0 Then Exit Function

        ReDim m_PcActivities(li_num - 1, 1)

        m_Query = "SELECT ControlID,Billable FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")" 'Activities
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        Try
            Do While objReader.Read()

                m_PcActivities(li_Count, 0) = objReader("ControlID")
                m_PcActivities(li_Count, 1) = objReader("Billable")
                li_Count += 1
            Loop

            lb_result = True
        Catch ex As Exception
            Throw
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            m_Query = Nothing
            li_Count = 0

        End Try

        Return lb_result

    End Function


    ''' <summary>
    ''' Loads the source project's expense pairs into m_PcExpences and also clears CommandText when
    ''' done.
    ''' </summary>
    Private Function GetProjectControlExpenses() As Boolean

        Dim li_Count As Integer

        Dim lb_result As Boolean

        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Expense
        Dim li_num As Integer = ProjectHasProjectControlItems()
        If li_num <= 0 Then Exit Function

        ReDim m_PcExpences(li_num - 1, 1)

        m_Query = "SELECT ControlID,Billable FROM ProjectControl WHERE (ProjectID='" & Replace(_ProjectID, "'", "''") & "' AND ControlType=" & _ControlType & ")" 'Expenses
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        Try
            Do While objReader.Read()

                m_PcExpences(li_Count, 0) = objReader("ControlID")
                m_PcExpences(li_Count, 1) = objReader("Billable")
                li_Count += 1
            Loop

            lb_result = True
        Catch ex As Exception
            Throw
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            m_Query = Nothing
            li_num = 0
            li_Count = 0
            oledbCmd.CommandText = Nothing
        End Try

        Return lb_result

    End Function

    ''' <summary>
    ''' Employee counterpart of GetProjectControlExpenses, filling the same m_PcExpences array.
    ''' </summary>
    Private Function GetEmployeeControlExpenses() As Boolean

        Dim li_Count As Integer

        Dim lb_result As Boolean

        _EControlType = BQENUMS.DORVEDOR_EmployeeControlType.Expense
        Dim li_num As Integer = EmployeeHasEmployeeControlItems()
        If li_num <= 0 Then Exit Function

        ReDim m_PcExpences(li_num - 1, 1)

        m_Query = "SELECT ControlID,Billable FROM EmployeeControl WHERE (EmployeeID='" & Replace(_EmployeeID, "'", "''") & "' AND ControlType=" & _EControlType & ")" 'Expenses
        oledbCmd.CommandText = m_Query

        Dim objReader As OleDbDataReader
        objReader = oledbCmd.ExecuteReader

        Try
            Do While objReader.Read()

                m_PcExpences(li_Count, 0) = objReader("ControlID")
                m_PcExpences(li_Count, 1) = objReader("Billable")
                li_Count += 1
            Loop

            lb_result = True
        Catch ex As Exception
            Throw
        Finally
            If objReader IsNot Nothing Then
                objReader.Close()
            End If
            m_Query = Nothing
            li_num = 0
            li_Count = 0
            oledbCmd.CommandText = Nothing
        End Try

        Return lb_result

    End Function

    ''' <summary>
    ''' Copies the source project's employee, activity and expense items onto the targets. With
    ''' lb_IsGroup set, the targets are the other projects of ProjectGroupID; otherwise the single
    ''' target is the ProjectGroupID value. With lb_IsOverwrite set, DeletePCGroupItem runs on each
    ''' target before anything is inserted.
    ''' </summary>
    Public Sub Clone(Optional ByVal lb_IsGroup As Boolean = True, Optional ByVal lb_IsOverwrite As Boolean = False)

        'Select all the employees with the project
        Dim li_Count As Integer
        Dim li_TotalProjctsInGroup As Integer
        Dim li_ProjCounter As Integer

        ' Saved because every insert loop overwrites _ProjectID with a target.
        m_ProjID = _ProjectID

        If lb_IsGroup Then
            li_TotalProjctsInGroup = GetProjectsFromProjectGroup()
            ' With no targets (an empty group, or only the source in it), nothing is deleted or
            ' copied.
            If li_TotalProjctsInGroup <= 0 Then Exit Sub
        Else
            li_TotalProjctsInGroup = 1
            ReDim m_ProjectGroupItems(0)
            m_ProjectGroupItems(0) = m_ProjectGroupID.ToString()
        End If


        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Employee
        Dim li_num As Integer = ProjectHasProjectControlItems()
        Dim li_TotalItems As Integer

        If li_num >= 0 Then
            'Delete all project items for the group
            Dim li_Current As Integer
            ' The overwrite delete sits inside the employees branch, which always runs, so
            ' existing items on the targets are removed even without source employee items (type 1).
            If lb_IsOverwrite Then
                For li_Current = 0 To m_ProjectGroupItems.Length - 1
                    Me.DeletePCGroupItem(m_ProjectGroupItems(li_Current))
                Next
            End If

            ' Only _ProjectID and _ControlID are set per insert in this section; _Billable keeps
            ' whatever value it already holds.
            If Me.GetProjectControlEmployees Then
                li_TotalItems = m_PcEmployees.Length

                Dim li_TotalItemsCurrent As Integer


                ' Outer loop over targets, inner loop over items: two targets and three employees
                ' give six InsertPCItem calls.
                For li_ProjCounter = 0 To li_TotalProjctsInGroup - 1
                    For li_TotalItemsCurrent = 0 To li_TotalItems - 1
                        _ProjectID = m_ProjectGroupItems(li_ProjCounter)
                        _ControlID = m_PcEmployees(li_TotalItemsCurrent)
                        InsertPCItem()
                    Next

                Next
            End If


        End If

        ' Restore the source so the activity count and read query the source project, not the last
        ' target.
        _ProjectID = m_ProjID
        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Activity
        li_num = ProjectHasProjectControlItems()
        If li_num > 0 Then
            If Me.GetProjectControlActivities Then
                ' Length counts both columns, so halving gives the row count: 4 rows give a Length
                ' of 8 and 4 items.
                li_TotalItems = m_PcActivities.Length / 2

                For li_ProjCounter = 0 To li_TotalProjctsInGroup - 1
                    For li_Count = 0 To li_TotalItems - 1
                        _ProjectID = m_ProjectGroupItems(li_ProjCounter)
                        _ControlID = m_PcActivities(li_Count, 0)
                        ' The Billable text saved from the reader is converted back to Short for
                        ' the insert.
                        _Billable = CShort(m_PcActivities(li_Count, 1))
                        InsertPCItem()
                    Next
                Next

            End If
        End If

        _ProjectID = m_ProjID
        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Expense
        li_num = ProjectHasProjectControlItems()
        ' When the source has no expense items the method ends here, with _ProjectID still holding
        ' the source.
        If li_num <= 0 Then Exit Sub
        ' After these loops _ProjectID is left at the last target, not restored to the source.
        If Me.GetProjectControlExpenses Then
            li_TotalItems = m_PcExpences.Length / 2
            For li_ProjCounter = 0 To li_TotalProjctsInGroup - 1
                For li_Count = 0 To li_TotalItems - 1
                    _ProjectID = m_ProjectGroupItems(li_ProjCounter)
                    _ControlID = m_PcExpences(li_Count, 0)
                    _Billable = CShort(m_PcExpences(li_Count, 1))
                    InsertPCItem()
                Next
            Next

        End If

    End Sub

    ''' <summary>
    ''' Applies the same steps as Clone to an employee: copies its project, activity and expense
    ''' items from EmployeeControl onto the employees of EmployeeGroupID, or onto the single ID held
    ''' in EmployeeGroupID when lb_IsGroup is False. Inserts go through InsertECItem, and
    ''' DeleteECGroupItem clears the targets on overwrite. In group mode the source employee is also
    ''' a target when it belongs to the group.
    ''' </summary>
    Public Sub EClone(Optional ByVal lb_IsGroup As Boolean = True, Optional ByVal lb_IsOverwrite As Boolean = False)

        'Select all the employees with the project
        Dim li_Count As Integer
        Dim li_TotalProjctsInGroup As Integer
        Dim li_ProjCounter As Integer

        ' Saved because the insert loops overwrite _EmployeeID with each target.
        m_EmployeeID = _EmployeeID

        If lb_IsGroup Then
            li_TotalProjctsInGroup = GetEmployeeFromEmployeeGroup()
            ' With an empty group, nothing is deleted or copied.
            If li_TotalProjctsInGroup <= 0 Then Exit Sub
        Else
            li_TotalProjctsInGroup = 1
            ReDim m_ProjectGroupItems(0)
            m_ProjectGroupItems(0) = _EmployeeGroupID.ToString()
        End If


        _EControlType = BQENUMS.DORVEDOR_EmployeeControlType.Project
        Dim li_num As Integer = EmployeeHasEmployeeControlItems()
        Dim li_TotalItems As Integer

        ' EmployeeHasEmployeeControlItems never returns a negative value, so this block always
        ' runs. A requested overwrite delete therefore happens even when the source has no
        ' project items. In that case GetEmployeeControlProjects returns False and nothing is
        ' inserted.
        If li_num >= 0 Then
            'Delete all project items for this group
            Dim li_Current As Integer
            If lb_IsOverwrite Then
                For li_Current = 0 To m_ProjectGroupItems.Length - 1
                    Me.DeleteECGroupItem(m_ProjectGroupItems(li_Current))
                Next
            End If

            ' Only _EmployeeID and _ControlID are set per insert here; _Billable is left as it is.
            If Me.GetEmployeeControlProjects Then
                li_TotalItems = m_PcEmployees.Length

                Dim li_TotalItemsCurrent As Integer


                For li_ProjCounter = 0 To li_TotalProjctsInGroup - 1
                    For li_TotalItemsCurrent = 0 To li_TotalItems - 1
                        _EmployeeID = m_ProjectGroupItems(li_ProjCounter)
                        _ControlID = m_PcEmployees(li_TotalItemsCurrent)
                        InsertECItem()
                    Next

                Next
            End If
        End If

        _EmployeeID = m_EmployeeID
        ' _ControlType is set here, but the employee count reads _EControlType, which still holds
        ' Project from the section above. Whether activities are copied is decided by
        ' GetEmployeeControlActivities, which sets the activity type and counts again.
        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Activity
        li_num = EmployeeHasEmployeeControlItems()
        ' The count is never negative, so this branch is always entered.
        If li_num >= 0 Then
            If Me.GetEmployeeControlActivities Then
                li_TotalItems = m_PcActivities.Length / 2

                For li_ProjCounter = 0 To li_TotalProjctsInGroup - 1
                    For li_Count = 0 To li_TotalItems - 1
                        _EmployeeID = m_ProjectGroupItems(li_ProjCounter)
                        _ControlID = m_PcActivities(li_Count, 0)
                        _Billable = CShort(m_PcActivities(li_Count, 1))
                        InsertECItem()
                    Next
                Next
            End If
        End If

        _EmployeeID = m_EmployeeID
        _ControlType = BQENUMS.DORVEDOR_ProjectControlType.Expense
        ' Both type fields are set, so this count covers expense items and the branch is skipped
        ' when the source has none.
        _EControlType = BQENUMS.DORVEDOR_EmployeeControlType.Expense
        li_num = EmployeeHasEmployeeControlItems()
        If li_num > 0 Then
            If Me.GetEmployeeControlExpenses Then
                ' Halving the two-column Length gives the number of expense rows to copy to each
                ' target.
                li_TotalItems = m_PcExpences.Length / 2
                For li_ProjCounter = 0 To li_TotalProjctsInGroup - 1
                    For li_Count = 0 To li_TotalItems - 1
                        _EmployeeID = m_ProjectGroupItems(li_ProjCounter)
                        _ControlID = m_PcExpences(li_Count, 0)
                        _Billable = CShort(m_PcExpences(li_Count, 1))
                        InsertECItem()
                    Next
                Next
            End If
        End If


    End Sub

End Class
End Namespace
