Imports RenneLin.BQENUMS
Imports System.Text
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions

Namespace RenneLin.BQRenneLin_ProjectControl
''' <summary>
''' Stores links between a project or employee and a control item in PROJECTCONTROL and
''' EmployeeControl, and reads and writes per-module security settings; _ProjectID, _EmployeeID,
''' _Billable, _DatabaseType, oledbConn and GetConnection come from the base class.
''' </summary>
Public Class DL_ProjectControl : Inherits Variables_ProjectControl

    Protected _ProjectControlID As String
    Protected _EmployeeControlID As String
    Protected _ControlType As Integer
    Protected _EControlType As Integer
    Protected _ControlID As String = String.Empty
    ''' <summary>
    ''' Captured once per instance in UTC, so every insert made by the same object stamps the same
    ''' LastUpdated value.
    ''' </summary>
    Protected _LastUpdated As Date = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())

    'Set total security module
    Public Const GI_TOTAL_SEC_MODULES As Int16 = 54

    ''' <summary>
    ''' One command shared by all methods of the instance; each method sets its own CommandText, and
    ''' the insert methods leave the GetConnection connection on it for the delete they call.
    ''' </summary>
    Protected oledbCmd As System.Data.OleDb.OleDbCommand
    Protected str_Query As StringBuilder
    Protected str_QueryDel As StringBuilder

    Public Property ProjectControlID() As String
        Get
            Return _ProjectControlID
        End Get
        Set(ByVal value As String)
            _ProjectControlID = value
        End Set
    End Property
    Public Property EmployeeControlID() As String
        Get
            Return _EmployeeControlID
        End Get
        Set(ByVal value As String)
            _EmployeeControlID = value
        End Set
    End Property
    ''' <summary>
    ''' Only Employee, Activity and Expense are stored; any other value leaves _ControlType as it
    ''' was, 0 on a new instance.
    ''' </summary>
    Public WriteOnly Property ControlType() As RenneLin.BQENUMS.DORVEDOR_ProjectControlType
        Set(ByVal value As RenneLin.BQENUMS.DORVEDOR_ProjectControlType)
            If (value = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Employee) Then
                _ControlType = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Employee
            ElseIf (value = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Activity) Then
                _ControlType = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Activity
            ElseIf (value = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Expense) Then
                _ControlType = RenneLin.BQENUMS.DORVEDOR_ProjectControlType.Expense
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same rule as ControlType: only Project, Activity and Expense change _EControlType.
    ''' </summary>
    Public WriteOnly Property EControlType() As RenneLin.BQENUMS.DORVEDOR_EmployeeControlType
        Set(ByVal value As RenneLin.BQENUMS.DORVEDOR_EmployeeControlType)
            If (value = RenneLin.BQENUMS.DORVEDOR_EmployeeControlType.Project) Then
                _EControlType = RenneLin.BQENUMS.DORVEDOR_EmployeeControlType.Project
            ElseIf (value = RenneLin.BQENUMS.DORVEDOR_EmployeeControlType.Activity) Then
                _EControlType = RenneLin.BQENUMS.DORVEDOR_EmployeeControlType.Activity
            ElseIf (value = RenneLin.BQENUMS.DORVEDOR_EmployeeControlType.Expense) Then
                _EControlType = RenneLin.BQENUMS.DORVEDOR_EmployeeControlType.Expense
            End If
        End Set
    End Property

    Public Property ControlID() As String
        Get
            Return _ControlID
        End Get
        Set(ByVal value As String)
            _ControlID = value
        End Set
    End Property

    Public Sub InsertPCItem()

        str_Query = New StringBuilder

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        str_Query.Append("INSERT INTO PROJECTCONTROL (ProjectControlID,ProjectID,ControlType,ControlID,Billable,LastUpdated) Values (")
        ' A new GUID is generated per call and kept in _ProjectControlID, so
        ' DeletePCItemUsingProjectControlID can afterwards remove exactly this row.
        _ProjectControlID = System.Guid.NewGuid.ToString()
        ' MS Access takes the braced GUID unquoted, as {guid}; other databases receive it as the
        ' quoted text '{guid}'.
        If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(_ProjectControlID)
            str_Query.Append("},'")
        Else
            str_Query.Append("'{")
            str_Query.Append(_ProjectControlID)
            str_Query.Append("}','")
        End If
        str_Query.Append(Replace(_ProjectID, "'", "''"))
        str_Query.Append("',")
        str_Query.Append(_ControlType)
        str_Query.Append(",'")
        str_Query.Append(Replace(_ControlID, "'", "''"))
        str_Query.Append("','")
        str_Query.Append(_Billable)
        str_Query.Append("','")
        str_Query.Append(ControlHoursChecker.MakeUSDATE(_LastUpdated, True))
        str_Query.Append("')")

        oledbCmd.CommandType = System.Data.CommandType.Text
        oledbCmd.Connection = GetConnection()
        ' Before inserting, rows with the same ProjectID, ControlType and ControlID are counted
        ' and, if any exist, deleted, so repeated calls replace the link instead of adding
        ' duplicates.
        Dim s As New System.Text.StringBuilder
        Try
            s.Append("SELECT Count(*) FROM ProjectControl WHERE (")
            s.Append("ProjectID='")
            s.Append(Replace(_ProjectID, "'", "''"))
            s.Append("' AND ControlType=")
            s.Append(_ControlType)
            s.Append(" AND ControlID='")
            s.Append(Replace(_ControlID, "'", "''"))
            s.Append("')")

            oledbCmd.CommandText = s.ToString
            Dim do_we_delete As Integer
            ' ExecuteScalar returns an Object; the count is converted to Integer implicitly.
            do_we_delete = oledbCmd.ExecuteScalar
            If do_we_delete <> 0 Then
                ' DeletePCItem builds its SQL in str_QueryDel, so the INSERT already held in
                ' str_Query survives this call; it reuses oledbCmd with the connection set above.
                DeletePCItem()
            End If

        Catch ex_delpci As Exception
            Throw
        Finally
            s = Nothing
            oledbCmd.CommandText = vbNullString
            If (oledbCmd Is Nothing) Then
                oledbCmd = New System.Data.OleDb.OleDbCommand
            End If
        End Try

        ' The INSERT runs only after the duplicate check; an exception from either step is
        ' rethrown to the caller.
        Try
            oledbCmd.CommandText = str_Query.ToString()
            oledbCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            str_Query = Nothing
            oledbCmd.CommandText = vbNullString
        End Try

    End Sub
    ''' <summary>
    ''' Employee counterpart of InsertPCItem: the same GUID, check-then-delete-then-insert sequence
    ''' against EmployeeControl, keyed by EmployeeID, _EControlType and ControlID.
    ''' </summary>
    Public Sub InsertECItem()

        str_Query = New StringBuilder

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        str_Query.Append("INSERT INTO EmployeeControl (EmployeeControlID,EmployeeID,ControlType,ControlID,Billable,LastUpdated) Values (")
        _EmployeeControlID = System.Guid.NewGuid.ToString()
        If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(_EmployeeControlID)
            str_Query.Append("},'")
        Else
            str_Query.Append("'{")
            str_Query.Append(_EmployeeControlID)
            str_Query.Append("}','")
        End If
        str_Query.Append(Replace(_EmployeeID, "'", "''"))
        str_Query.Append("',")
        str_Query.Append(_EControlType)
        str_Query.Append(",'")
        str_Query.Append(Replace(_ControlID, "'", "''"))
        str_Query.Append("','")
        str_Query.Append(_Billable)
        str_Query.Append("','")
        str_Query.Append(ControlHoursChecker.MakeUSDATE(_LastUpdated, True))
        str_Query.Append("')")

        oledbCmd.CommandType = System.Data.CommandType.Text
        oledbCmd.Connection = GetConnection()
        Dim s As New System.Text.StringBuilder
        Try
            s.Append("SELECT Count(*) FROM EmployeeControl WHERE (")
            s.Append("EmployeeID='")
            s.Append(Replace(_EmployeeID, "'", "''"))
            s.Append("' AND ControlType=")
            s.Append(_EControlType)
            s.Append(" AND ControlID='")
            s.Append(Replace(_ControlID, "'", "''"))
            s.Append("')")

            oledbCmd.CommandText = s.ToString
            Dim do_we_delete As Integer
            do_we_delete = oledbCmd.ExecuteScalar
            If do_we_delete <> 0 Then
                ' Uses str_QueryDel for the same reason as in InsertPCItem, keeping the pending
                ' INSERT intact.
                DeleteECItem()
            End If

        Catch ex_delpci As Exception
            Throw
        Finally
            s = Nothing
            oledbCmd.CommandText = vbNullString
        End Try

        Try
            oledbCmd.CommandText = str_Query.ToString()
            oledbCmd.CommandType = System.Data.CommandType.Text
            oledbCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        Finally
            str_Query = Nothing
            oledbCmd.CommandText = vbNullString
        End Try
    End Sub

    ''' <summary>
    ''' Deletes one row by its id; _ProjectControlID must be the bare GUID without braces, as
    ''' InsertPCItem stores it, because the braces are added here in the same Access or quoted form.
    ''' </summary>
    Public Sub DeletePCItemUsingProjectControlID()

        str_Query = New StringBuilder

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        str_Query.Append("DELETE FROM PROJECTCONTROL WHERE PROJECTCONTROLID=")
        If _DatabaseType = DORVEDOR_DataBaseType.MSAccess Then
            str_Query.Append("{")
            str_Query.Append(Replace(_ProjectControlID, "'", "''"))
            str_Query.Append("}")
        Else
            str_Query.Append("'{")
            str_Query.Append(Replace(_ProjectControlID, "'", "''"))
            str_Query.Append("}'")
        End If

        oledbCmd.CommandText = str_Query.ToString
        oledbCmd.CommandType = CommandType.Text

        Try
            ' A connection left by an earlier insert is kept; oledbConn is used only when the
            ' command has none.
            If oledbCmd.Connection Is Nothing Then
                oledbCmd.Connection = oledbConn
            End If
            Dim obj As Object
            ' ExecuteScalar runs the DELETE; the returned object is not used.
            obj = oledbCmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        Finally
            str_Query = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every row matching the current ProjectID, ControlType and ControlID, the same
    ''' condition InsertPCItem counts with.
    ''' </summary>
    Public Sub DeletePCItem()

        str_QueryDel = New StringBuilder

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        str_QueryDel.Append("DELETE FROM PROJECTCONTROL WHERE ")

        str_QueryDel.Append("(ProjectID='")
        str_QueryDel.Append(Replace(_ProjectID, "'", "''"))
        str_QueryDel.Append("' AND ControlType=")
        str_QueryDel.Append(_ControlType)
        str_QueryDel.Append(" AND ControlID='")
        str_QueryDel.Append(Replace(_ControlID, "'", "''"))
        str_QueryDel.Append("')")

        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text

        Try
            If oledbCmd.Connection Is Nothing Then
                oledbCmd.Connection = oledbConn
            End If
            Dim obj As Object
            obj = oledbCmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        Finally
            str_QueryDel = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every EmployeeControl row matching the current EmployeeID, _EControlType and
    ''' ControlID.
    ''' </summary>
    Public Sub DeleteECItem()

        str_QueryDel = New StringBuilder

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        str_QueryDel.Append("DELETE FROM EmployeeControl WHERE ")

        str_QueryDel.Append("(EmployeeID='")
        str_QueryDel.Append(Replace(_EmployeeID, "'", "''"))
        str_QueryDel.Append("' AND ControlType=")
        str_QueryDel.Append(_EControlType)
        str_QueryDel.Append(" AND ControlID='")
        str_QueryDel.Append(Replace(_ControlID, "'", "''"))
        str_QueryDel.Append("')")

        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text

        Try
            If oledbCmd.Connection Is Nothing Then
                oledbCmd.Connection = oledbConn
            End If
            Dim obj As Object
            obj = oledbCmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        Finally
            str_QueryDel = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fills a table named WS with one page of the query's rows, or all rows when GetAllRows is
    ''' True; any exception yields Nothing.
    ''' </summary>
    Public Function GetDataTable(ByRef pcnGlobal As OleDbConnection, ByVal [SQL] As String, ByVal pCurrentPage As Int16, ByVal pPageSize As Int16, Optional ByVal GetAllRows As Boolean = False) As DataTable
        Dim itucatuDataAdapter As New OleDb.OleDbDataAdapter(SQL, pcnGlobal)

        Dim itucatuDataset As New DataSet()
        Dim itucatuDataTable As New DataTable()
        ' Pages are zero-based: page 2 with size 20 skips 40 rows and returns up to 20; CInt
        ' widens before multiplying, so page 200 with size 200 gives 40000 instead of overflowing
        ' Int16.
        Dim startRow As Integer = (CInt(pCurrentPage) * pPageSize)

        Try
            If GetAllRows Then
                itucatuDataAdapter.Fill(itucatuDataset, "WS")
                itucatuDataTable = itucatuDataset.Tables("WS")
                Return itucatuDataTable
            End If

            itucatuDataAdapter.Fill(itucatuDataset, startRow, pPageSize, "WS")
            itucatuDataTable = itucatuDataset.Tables("WS")
            Return itucatuDataTable

        Catch ex As Exception
            Return Nothing
        Finally
            itucatuDataTable.Dispose()
            itucatuDataset.Dispose()
            itucatuDataAdapter.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Takes a list of quoted ids such as 'A1','B2' and deletes all ProjectControl rows whose
    ''' ProjectID is in it, passing the ids as command parameters.
    ''' </summary>
    Public Sub DeletePCGroupItem(ByVal str_QueryDel As String)

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        ' AddGroupParameters must run before CommandText is set, since it fills
        ' oledbCmd.Parameters and returns the matching ? markers.
        str_QueryDel = "DELETE FROM ProjectControl" & " WHERE ProjectID" & " IN(" & AddGroupParameters(str_QueryDel) & ");"

        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text

        Try
            If oledbCmd.Connection Is Nothing Then
                oledbCmd.Connection = oledbConn
            End If
            Dim obj As Object
            obj = oledbCmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        Finally
            str_QueryDel = Nothing
            ' Parameters are cleared so later commands on the shared oledbCmd don't carry these
            ' values.
            oledbCmd.Parameters.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Turns a quoted, comma-separated id list into positional parameters, e.g. 'A1', 'B''2' is
    ''' trimmed, loses its outer quotes to A1', 'B''2, splits on quote-comma-quote into A1 and B''2,
    ''' and the doubled quote is undone, giving parameters A1 and B'2 with markers ?,?.
    ''' </summary>
    Private Function AddGroupParameters(ByVal pIdList As String) As String
        oledbCmd.Parameters.Clear()
        ' Nothing or an empty list still yields one empty-string parameter and a single ? marker,
        ' because splitting an empty string returns one element.
        If pIdList Is Nothing Then
            pIdList = String.Empty
        End If
        Dim ids() As String = Regex.Split(Regex.Replace(pIdList.Trim(), "^'|'$", ""), "'\s*,\s*'")
        Dim markers As New StringBuilder
        For i As Integer = 0 To ids.Length - 1
            If i > 0 Then
                markers.Append(",")
            End If
            markers.Append("?")
            ' OLE DB binds ? markers by position, so the parameters must be added in id order; the
            ' @p names do not affect binding.
            oledbCmd.Parameters.AddWithValue("@p" & i, Replace(ids(i), "''", "'"))
        Next
        Return markers.ToString
    End Function

    ''' <summary>
    ''' Employee counterpart of DeletePCGroupItem, deleting EmployeeControl rows by EmployeeID with
    ''' the same list format.
    ''' </summary>
    Public Sub DeleteECGroupItem(ByVal str_QueryDel As String)

        If (oledbCmd Is Nothing) Then
            oledbCmd = New System.Data.OleDb.OleDbCommand
        End If

        str_QueryDel = "DELETE FROM EmployeeControl" & " WHERE EmployeeID" & " IN(" & AddGroupParameters(str_QueryDel) & ");"

        oledbCmd.CommandText = str_QueryDel.ToString
        oledbCmd.CommandType = CommandType.Text

        Try
            If oledbCmd.Connection Is Nothing Then
                oledbCmd.Connection = oledbConn
            End If
            Dim obj As Object
            obj = oledbCmd.ExecuteScalar()

        Catch ex As Exception
            Throw
        Finally
            str_QueryDel = Nothing
            oledbCmd.Parameters.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the employee's SecurityTable row for pModuleID, whose Settings is a pipe-delimited
    ''' list where "0" at index pSecurityItem gives True; a missing row, an index past the end or
    ''' any exception gives False.
    ''' </summary>
    Public Function fp_GetSpecificSecurity(ByRef pcnGlobal As OleDbConnection, ByVal pModuleID As Int16, _
ByVal pSecurityItem As Int16, ByVal pValue As Int16, ByVal EmpID As String) As Boolean

        fp_GetSpecificSecurity = False
        Dim strSQL As String = String.Empty

        Try
            Dim dtSecurity As New DataTable
            Dim sql_sec = "SELECT * FROM SecurityTable Where EmployeeID = '" & Replace(EmpID, "'", "''") & "';"
            dtSecurity = ControlHoursChecker.gf_GetDataTable2(pcnGlobal, sql_sec)
            Dim lTotalSecurityModulesAllowed As Int16 = GI_TOTAL_SEC_MODULES

            Dim rows() As DataRow = (dtSecurity.Select("ModuleID=" & pModuleID))
            If rows.Length > 0 Then
                Dim l_sArrayOfSettings As String = rows(0)("Settings")
                ' Settings "0|1|0|" splits into four elements, the last one empty from the
                ' trailing pipe: item 2 gives True, item 3 (the empty element) gives False, and
                ' item 4 is past the end and gives False.
                Dim s_arSec() As String = Split(l_sArrayOfSettings, "|")
                Dim li_secCount As Integer = s_arSec.Length
                If pSecurityItem > li_secCount - 1 Then
                    Return False
                Else
                    If s_arSec(pSecurityItem) = "0" Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            fp_GetSpecificSecurity = False
        End Try
    End Function
    ''' <summary>
    ''' Writes pValue into position pSecurityItem of the employee's Settings for pModuleID and saves
    ''' it through the data adapter; returns True after the update, and False when no row matches or
    ''' any exception occurs.
    ''' </summary>
    Public Function fp_SetSpecificSecurity(ByRef pcnGlobal As OleDbConnection, ByVal pModuleID As Int16, _
ByVal pSecurityItem As Int16, ByVal pValue As Int16, ByVal EmpID As String) As Boolean

        Dim intSecurityItemCount As Int16 = 0
        Dim intTemp As Int16 = 0
        Dim strSQL As String = String.Empty
        Dim iCnt As Integer = 0
        Dim strSecAll As String = String.Empty

        Try

            Dim sql_sec = "SELECT * FROM SecurityTable Where EmployeeID = '" & Replace(EmpID, "'", "''") & "';"

            Dim itucatuDataSet As New DataSet()

            Dim itucatuDbCmd As OleDb.OleDbCommand
            itucatuDbCmd = New OleDb.OleDbCommand(sql_sec, pcnGlobal)

            Dim itucatuDataAdapter As New OleDb.OleDbDataAdapter(itucatuDbCmd)
            ' The command builder derives the UPDATE used by itucatuDataAdapter.Update from the
            ' SELECT, so it has to exist before Update is called.
            Dim itucatuCommandBuilder As New OleDb.OleDbCommandBuilder(itucatuDataAdapter)

            itucatuDataAdapter.Fill(itucatuDataSet, "Security")

            Dim lTotalSecurityModulesAllowed As Int16 = GI_TOTAL_SEC_MODULES

            Dim rows() As DataRow = (itucatuDataSet.Tables("Security").Select("ModuleID=" & pModuleID))
            If rows.Length > 0 Then
                Dim l_sArrayOfSettings As String = rows(0)("Settings")
                Dim s_arSec() As String = Split(l_sArrayOfSettings, "|")
                Dim li_secCount As Integer = s_arSec.Length
                ' A position past the end grows the array, and each new slot up to pSecurityItem
                ' gets "1".
                If pSecurityItem > li_secCount - 1 Then
                    'increase array size
                    ReDim Preserve s_arSec(pSecurityItem)
                    For ii As Integer = li_secCount To pSecurityItem
                        s_arSec(ii) = "1" 'all others are not allowed
                    Next
                End If
                ' pValue is stored as its text, e.g. 0 becomes "0".
                s_arSec(pSecurityItem) = pValue
                ' Rebuilds the string with a pipe after every element, skipping an empty last
                ' element and turning other empty ones into "1"; e.g. "0|1|" with item 4 set to 0
                ' gives elements 0, 1, empty, 1, 0 and is written as "0|1|1|1|0|".
                For iLI As Integer = 0 To s_arSec.Length - 1
                    If iLI = s_arSec.Length - 1 And s_arSec(iLI) = "" Then
                        Continue For
                    End If
                    If s_arSec(iLI) = "" Then
                        s_arSec(iLI) = "1"
                    End If
                    strSecAll = strSecAll & s_arSec(iLI) & "|"
                Next
                ' EndEdit commits the new Settings value on the row so that Update writes it back
                ' to SecurityTable.
                rows(0).BeginEdit()
                rows(0)("Settings") = strSecAll
                rows(0).EndEdit()
                itucatuDataAdapter.Update(itucatuDataSet.Tables("Security"))
                Return True
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
