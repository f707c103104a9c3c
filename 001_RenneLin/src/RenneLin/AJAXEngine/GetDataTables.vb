Imports System.Text.RegularExpressions
Imports RenneLin.BQENUMS

Namespace RenneLin.AJAXEngine

    ''' <summary>
    ''' Builds the look-up lists that the time and expense pages keep in Session for the type-ahead
    ''' boxes. Each row carries its display text in the column ID, fields joined by " |. ";
    ''' activities and expenses also carry their key first (ActivityID or ExpID, then ID).
    ''' </summary>
    Public Class GetDataTables

        ''' <summary>
        ''' The connection is shared by every GetDataTable call, and a new command is built on it
        ''' each time.
        ''' </summary>
        Private _Connection As OleDbConnection
        Private _DatabaseType As DORVEDOR_DataBaseType
        ''' <summary>
        ''' The command for the current GetDataTable call. AddParameter appends to it, so the
        ''' parameters must be added in the same order as the ? markers appear in the SQL text.
        ''' </summary>
        Private _Command As OleDbCommand

        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DORVEDOR_DataBaseType)
            _Connection = Connection
            _DatabaseType = DatabaseType
        End Sub

        Public Property ProjectControl As Boolean
        ''' <summary>
        ''' A raw SQL expression that is placed before "AS ID". The default joins the fields with +,
        ''' which is the SQL Server concatenation operator.
        ''' </summary>
        Public Property ProjectFieldNames As String = "ProjectID + ' |. ' + ProjectName"
        ''' <summary>
        ''' This caps the number of rows the adapter loads. It is passed as maxRecords to Fill.
        ''' </summary>
        Public Property MaximumRecords As Integer = 1000
        Public Property SkipEmployeeControl As Boolean
        Public Property CurrentProjectID As String = ""
        Public Property CurrentEmployeeID As String = ""
        Public Property GetAllEmployeeData As Boolean
        Public Property CurrentUserLoggedIn As String = ""
        Public Property FiltersONOFF As Boolean
        Public Property EmployeeManagerSecurity As Boolean
        Public Property EmpFilter As String = ""

        ''' <summary>
        ''' Returns the rows of one list: projects (ProjectFieldNames AS ID; by-name mode sorts by
        ''' name; ControlProject keeps the projects managed by CurrentEmployeeID), activities and
        ''' expenses (with their groups on the ProjectControl page), employees, vendors or both.
        ''' ProjectControl keeps the items the current project controls, when it controls any of
        ''' that kind; employee control keeps the items linked to the employee in EmployeeControl
        ''' unless SkipEmployeeControl; FiltersONOFF applies the user's saved filter list.
        ''' </summary>
        Public Function GetDataTable(ByVal TableName As DORVEDOR_TableName, ByVal Status As DORVEDOR_Status, ByVal CallingPage As DORVEDOR_CallingPage, Optional ByVal Mode As String = "") As DataTable
            ' MSAccess selects the Jet SQL forms (IIf and &). Every other database type uses CASE
            ' and cast.
            Dim jet As Boolean = (_DatabaseType = DORVEDOR_DataBaseType.MSAccess)
            Dim active As Boolean = (Status = DORVEDOR_Status.Active)
            Dim sql As String
            ' A fresh command means parameters from an earlier call are not carried into this
            ' query.
            _Command = New OleDbCommand("", _Connection)

            Select Case TableName
                Case DORVEDOR_TableName.Projects, DORVEDOR_TableName.ControlProject
                    sql = "SELECT " & ProjectFieldNames & " AS ID FROM Project WHERE 1=1"
                    If active Then sql &= " AND ProjectStatus='Active'"
                    ' This parameter is added before the helper conditions are appended, because
                    ' its ? comes first in the SQL.
                    If TableName = DORVEDOR_TableName.ControlProject Then sql &= " AND EmployeeID=?" : AddParameter(CurrentEmployeeID)
                    ' VB evaluates the concatenation left to right. The employee-control parameter
                    ' is therefore added before the filter parameters, which matches the order of
                    ' their markers.
                    sql &= EmployeeControlCondition("ProjectID", 1) & FilterCondition("ProjectID", "PROJ_FILTERS")
                    ' Any Mode other than "ByProjectName", including the empty default, sorts by
                    ' ProjectID.
                    sql &= IIf(Mode = "ByProjectName", " ORDER BY ProjectName", " ORDER BY ProjectID")

                Case DORVEDOR_TableName.Activities, DORVEDOR_TableName.ControlActivity
                    If jet Then
                        sql = "SELECT ActivityID, ActivityID & ' |. ' & ActivityDescription & ' |. ' & (IIf(Activity.ActivityBillable=-1,'B','NB')) & ' |. ' & AC_MinHours AS ID FROM Activity WHERE 1=1"
                    Else
                        sql = "SELECT ActivityID, ActivityID + ' |. ' + ActivityDescription + ' |. ' + (CASE WHEN Activity.ActivityBillable = '-1' THEN 'B' ELSE 'NB' END) + ' |. ' + cast(AC_MinHours as varchar) AS ID FROM Activity WHERE 1=1"
                    End If
                    ' A NULL IsInActive counts as active.
                    If active Then sql &= " AND (IsInActive=0 OR IsInActive IS NULL)"
                    ' ProjectControlCondition is called first, so its two parameters come before
                    ' the EmployeeControl one, matching the marker order.
                    sql &= ProjectControlCondition("ActivityID", 2) & EmployeeControlCondition("ActivityID", 2) & FilterCondition("ActivityID", "ACTIVITY_FILTERS")
                    ' Group rows fill both columns with the group ID and description, and they end
                    ' with "IsGroup" where an activity has its billable flag. ORDER BY then sorts
                    ' the combined rows.
                    If CallingPage = DORVEDOR_CallingPage.ProjectControl Then sql &= " UNION SELECT AGID, AGID + ' |. ' + AGDesc + ' |. IsGroup' FROM ActivityGroup"
                    sql &= " ORDER BY ActivityID"

                Case DORVEDOR_TableName.Expenses, DORVEDOR_TableName.ControlExpenses
                    If jet Then
                        sql = "SELECT ExpID, [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense WHERE 1=1"
                    Else
                        sql = "SELECT ExpID, Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) AS ID FROM Expense WHERE 1=1"
                    End If
                    If active Then sql &= " AND (IsInActive=0 OR IsInActive IS NULL)"
                    ' Expenses pass control type 3, where activities pass 2 and projects and
                    ' employees pass 1.
                    sql &= ProjectControlCondition("ExpID", 3) & EmployeeControlCondition("ExpID", 3) & FilterCondition("ExpID", "EXPENSE_FILTERS")
                    If CallingPage = DORVEDOR_CallingPage.ProjectControl Then sql &= " UNION SELECT XGID, XGID + ' |. ' + XGName + ' |. IsGroup' FROM ExpenseGroup"
                    sql &= " ORDER BY ExpID"

                Case Else
                    ' Employees, Vendors and EmpVen: the same text as SubmitForm's employee list.
                    If jet Then
                        sql = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName) + ' ' +  IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee WHERE 1=1"
                    Else
                        sql = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee WHERE 1=1"
                    End If
                    If active Then sql &= " AND (Status='Active' OR Status IS NULL)"
                    ' Employees drops rows with IsSub=-1 and Vendors keeps only those rows. EmpVen
                    ' adds no IsSub condition, so it returns both.
                    If TableName = DORVEDOR_TableName.Employees Then sql &= " AND (IsSub=0 OR IsSub IS NULL)"
                    If TableName = DORVEDOR_TableName.Vendors Then sql &= " AND IsSub=-1"
                    ' Without GetAllEmployeeData, the list holds only the logged-in user, plus,
                    ' under manager security, the employees whose EmpManager is that user.
                    If Not GetAllEmployeeData Then
                        If EmployeeManagerSecurity Then
                            sql &= " AND (EmployeeID=? OR EmpManager=?)" : AddParameter(CurrentUserLoggedIn) : AddParameter(CurrentUserLoggedIn)
                        Else
                            sql &= " AND EmployeeID=?" : AddParameter(CurrentUserLoggedIn)
                        End If
                    End If
                    ' EmpFilter is inserted as raw SQL text and adds no parameters of its own.
                    sql &= EmpFilter & ProjectControlCondition("EmployeeID", 1) & FilterCondition("EmployeeID", "EMP_FILTERS")
                    sql &= " ORDER BY EmployeeID"
            End Select

            _Command.CommandText = sql
            Dim ds As New DataSet
            Dim adapter As New OleDbDataAdapter(_Command)
            ' Filling from record 0 with MaximumRecords as the limit means at most that many rows
            ' reach the table. With the default, row 1001 onward is not loaded.
            adapter.Fill(ds, 0, MaximumRecords, "Table")
            Return ds.Tables("Table")
        End Function

        Private Sub AddParameter(ByVal value As String)
            ' OleDb binds parameters by position, so the @p0, @p1 names only keep each name
            ' distinct. Appending "" turns Nothing into an empty string.
            _Command.Parameters.AddWithValue("@p" & _Command.Parameters.Count, value & "")
        End Sub

        ' The employee whose items are controlled: the one being edited, else the user.
        Private Function EmployeeControlCondition(ByVal column As String, ByVal controlType As Integer) As String
            ' When employee control is skipped, no parameter is added, which keeps the parameter
            ' list aligned with the markers.
            If SkipEmployeeControl Then Return ""
            ' The employee being edited wins when set. Otherwise the logged-in user's links are
            ' used.
            AddParameter(IIf(CurrentEmployeeID & "" <> "", CurrentEmployeeID, CurrentUserLoggedIn))
            Return " AND " & column & " IN (SELECT ControlID FROM EmployeeControl WHERE ControlType=" & controlType & " AND EmployeeID=?)"
        End Function

        Private Function ProjectControlCondition(ByVal column As String, ByVal controlType As Integer) As String
            ' When ProjectControl is off, no parameters are added, matching the absence of
            ' markers.
            If Not ProjectControl Then Return ""
            ' Two parameters are needed: one for the NOT EXISTS marker and one for the IN marker.
            AddParameter(CurrentProjectID)
            AddParameter(CurrentProjectID)
            ' A project with no controls of this type keeps every item. For example, if project P1
            ' has no type-2 rows, all activities pass. If it lists A1 and A2, only those two pass.
            Return " AND (NOT EXISTS (SELECT ControlID FROM ProjectControl WHERE ControlType=" & controlType & " AND ProjectID=?)" & _
                   " OR " & column & " IN (SELECT ControlID FROM ProjectControl WHERE ControlType=" & controlType & " AND ProjectID=?))"
        End Function

        ' The saved filter is a list such as 'P1','P2', (see ChangeID.aspx.vb); each ID becomes a
        ' parameter, as in DL_ProjectControl.AddGroupParameters.
        Private Function FilterCondition(ByVal column As String, ByVal settingName As String) As String
            If Not FiltersONOFF Then Return ""
            ' The setting is read for the upper-cased user. Trailing commas and spaces are
            ' stripped, so "'P1','P2'," becomes "'P1','P2'".
            Dim filter As String = gf_GetSettings(_Connection, settingName, "", True, UCase(CurrentUserLoggedIn)).Trim.TrimEnd(","c).Trim
            ' An empty saved filter adds no condition and no parameters.
            If filter = "" Then Return ""
            Dim markers As String = ""
            ' The outer quotes are trimmed and the text is split on quote-comma-quote. For
            ' example, "'P1','P2'" becomes P1 and P2, which gives "IN (?,?)".
            For Each id As String In Regex.Split(filter.Trim("'"c), "'\s*,\s*'")
                markers &= IIf(markers = "", "?", ",?")
                ' Doubled quotes in a stored ID are turned back into single quotes, so O''B
                ' becomes O'B.
                AddParameter(Replace(id, "''", "'"))
            Next
            Return " AND " & column & " IN (" & markers & ")"
        End Function

    End Class

End Namespace
