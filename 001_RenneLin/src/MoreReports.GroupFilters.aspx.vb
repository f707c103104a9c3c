' Builds report filter data for the MoreReports page. fp_MakeGroupDiscreteDataTable turns a group
' filter, given either as a range or as a set of chosen groups, into a table of member IDs. It
' gets that table from fp_GetGroupDetailTable, which runs a positional-parameter OLE DB query over
' the session connection Session("cnGlobal"). The result is stored in the session DataSet
' Session("ds_Filters") under a fixed table name per filter slot. ff_CheckFilterStringParam
' produces one Crystal Reports selection fragment of the form "(field IN {?PARAMn})" for filter
' slots 3 to 6, joined with AND or OR onto earlier fragments. Both methods read the page's filter
' controls directly.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Math
Imports System.DBNull
Imports System.Web.UI
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web
Imports System.Web.UI.WebControls
Imports CrystalDecisions.ReportAppServer
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileLog
Imports System.Web.Mail
Imports System.Diagnostics

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Rebuilds the ID table for group filter slot 7 or 8. When pFilterType is "Range" it selects
    ''' group IDs between the From and To boxes. Any other value uses the rows marked as selected in
    ''' the slot's pick-list table. The result replaces any earlier table of the same name in
    ''' Session("ds_Filters").
    ''' </summary>
    Private Sub fp_MakeGroupDiscreteDataTable(ByRef pFilterType As String, ByRef pFilterNum As String)
        Dim FilterTablename As String
        Dim FilterValueTable As String
        Dim FilterName As String
        Dim From As String
        Dim MyTo As String
        Dim Discrete As String
        ' Each slot has its own controls and two session table names. FilterTablename holds the
        ' pick list for the discrete path, and FilterValueTable receives the result. Any
        ' pFilterNum other than "7" or "8" leaves all of these variables unset.
        Select Case pFilterNum
            Case Is = "7"
                FilterTablename = "_SelectItem5"
                FilterValueTable = "_SelectItem10"
                FilterName = cmbField7.SelectedItem.Text
                From = TxtFrom5.Text
                MyTo = TxtTo5.Text
                Discrete = txtDiscrete5.Text
            Case Is = "8"
                FilterTablename = "_SelectItem6"
                FilterValueTable = "_SelectItem11"
                FilterName = cmbField8.SelectedItem.Text
                From = TxtFrom6.Text
                MyTo = TxtTo6.Text
                Discrete = txtDiscrete6.Text
        End Select
        Dim qstrDB As String
        Dim tblDB As DataTable
        If pFilterType = "Range" Then
            ' A range needs both ends. If either box is blank, nothing is queried and any earlier
            ' result table for the slot stays as it was.
            If From = "" Or MyTo = "" Then Exit Sub
            ' The filter name in the combo is matched against a session custom label followed by "
            ' Group", so matching depends on those session labels being set. A name that matches
            ' none falls through to Case Else and nothing is stored.
            Select Case FilterName
                Case Is = Session("gs_Project_CusLabels_0") & " Group"
                    ' Each returned row carries the member ID, SEL = -1, the slot number as
                    ' ComboOrder, and zero for CustomValue and IsNumericValue, so every case
                    ' yields the same columns. For slot 7 with From = 10 and To = 20, the two ?
                    ' placeholders receive "10" and "20", and projects whose PGID lies in that
                    ' range are returned.
                    qstrDB = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ProjectGroupDetail " & "WHERE " & "PGID >= ?" & " And PGID <= ?;"
                    tblDB = fp_GetGroupDetailTable(qstrDB, New String() {From, MyTo})

                    ' Naming the table lets later code find it in the shared DataSet. The
                    ' remove-then-add below keeps one table per name, because DataSet.Tables.Add
                    ' throws when a table with that name already exists.
                    tblDB.TableName = FilterValueTable
                    ' Creates the shared filter DataSet the first time it is needed in the
                    ' session.
                    If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                    If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                    Else
                        Session("ds_Filters").Tables.Remove(FilterValueTable)
                    End If
                    Session("ds_Filters").Tables.Add(tblDB)
                ' The remaining cases repeat the same query-and-store steps. Only the entity ID
                ' column, the group detail table and its group key column change.
                Case Is = Session("Client_CustomLabel") & " Group"
                    qstrDB = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ClientGroupDetail " & "WHERE " & "CGID >= ?" & " And CGID <= ?;"
                    tblDB = fp_GetGroupDetailTable(qstrDB, New String() {From, MyTo})

                    tblDB.TableName = FilterValueTable
                    If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                    If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                    Else
                        Session("ds_Filters").Tables.Remove(FilterValueTable)
                    End If
                    Session("ds_Filters").Tables.Add(tblDB)
                Case Is = Session("Activity_CustomLabel") & " Group"
                    qstrDB = "SELECT ActivityID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ActivityGroupDetail " & "WHERE " & "AGID >= ?" & " And AGID <= ?;"
                    tblDB = fp_GetGroupDetailTable(qstrDB, New String() {From, MyTo})
                    tblDB.TableName = FilterValueTable
                    If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                    If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                    Else
                        Session("ds_Filters").Tables.Remove(FilterValueTable)
                    End If
                    Session("ds_Filters").Tables.Add(tblDB)
                Case Is = Session("EC_CustomLabel") & " Group"
                    qstrDB = "SELECT ExpID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ExpenseGroupDetail " & "WHERE " & "XGID >= ?" & " And XGID <= ?;"
                    tblDB = fp_GetGroupDetailTable(qstrDB, New String() {From, MyTo})

                    tblDB.TableName = FilterValueTable
                    If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                    If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                    Else
                        Session("ds_Filters").Tables.Remove(FilterValueTable)
                    End If
                    Session("ds_Filters").Tables.Add(tblDB)
                Case Is = Session("gs_Employee_CusLabels_0") & " Group"
                    qstrDB = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM EmployeeGroupDetail " & "WHERE " & "EGID >= ?" & " And EGID <= ?;"
                    tblDB = fp_GetGroupDetailTable(qstrDB, New String() {From, MyTo})
                    tblDB.TableName = FilterValueTable
                    If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                    If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                    Else
                        Session("ds_Filters").Tables.Remove(FilterValueTable)
                    End If
                    Session("ds_Filters").Tables.Add(tblDB)
                Case Is = Session("VNDRCustonLabel") & " Group"
                    qstrDB = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM EmployeeGroupDetail " & "WHERE " & "EGID >= ?" & " And EGID <= ?;"
                    tblDB = fp_GetGroupDetailTable(qstrDB, New String() {From, MyTo})
                    tblDB.TableName = FilterValueTable
                    If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                    If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                    Else
                        Session("ds_Filters").Tables.Remove(FilterValueTable)
                    End If
                    Session("ds_Filters").Tables.Add(tblDB)
                Case Else

            End Select

        Else
            ' The placeholder text "Select Items" in the discrete box means no groups were chosen,
            ' so nothing is rebuilt.
            If Discrete = "Select Items" Then
            Else
                'Fill temporary GroupValues dataset and GroupDiscrete
                'dataset with all group items selected in filter
                Dim ds_Filters_Copy As New DataSet
                ' Works on a copy so that setting RowFilter below does not change the default view
                ' of the session's own pick-list table.
                ds_Filters_Copy = Session("ds_Filters").Copy
                Dim GroupDetailView As DataView
                GroupDetailView = ds_Filters_Copy.Tables(FilterTablename).DefaultView
                ' Only rows whose Sel column is nonzero, the groups marked as selected, remain
                ' visible in the view.
                GroupDetailView.RowFilter = "Sel <> 0"
                Select Case FilterName
                    Case Is = Session("gs_Project_CusLabels_0") & " Group"

                        qstrDB = "SELECT ProjectID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ProjectGroupDetail " & "WHERE "
                        Dim i As Integer
                        Dim Group As String
                        Dim GroupValues As New System.Collections.Generic.List(Of String)
                        ' Builds one equality test per selected group and collects the group IDs
                        ' from each row's first column in the same order, because OLE DB binds ?
                        ' placeholders by position. With selected IDs 2, 5 and 9 the clause
                        ' becomes "PGID = ? OR PGID = ? OR PGID = ? " with values "2", "5" and
                        ' "9".
                        For i = 0 To GroupDetailView.Count - 1
                            If i = 0 Then
                                Group = "PGID = ? "
                            Else
                                Group += "OR PGID = ? "
                            End If
                            GroupValues.Add(Convert.ToString(GroupDetailView(i).Item(0)))
                        Next i
                        qstrDB += Group

                        ' The result is stored under the slot's result name exactly as in the
                        ' range path, replacing any earlier result.
                        tblDB = fp_GetGroupDetailTable(qstrDB, GroupValues)
                        tblDB.TableName = FilterValueTable
                        If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                        If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                        Else
                            Session("ds_Filters").Tables.Remove(FilterValueTable)
                        End If
                        Session("ds_Filters").Tables.Add(tblDB)
                    ' Each remaining case repeats this loop with the group key column of its own
                    ' detail table.
                    Case Is = Session("Client_CustomLabel") & " Group"
                        qstrDB = "SELECT ClientID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ClientGroupDetail " & "WHERE "
                        Dim i As Integer
                        Dim Group As String
                        Dim GroupValues As New System.Collections.Generic.List(Of String)
                        For i = 0 To GroupDetailView.Count - 1
                            If i = 0 Then
                                Group = "CGID = ? "
                            Else
                                Group += "OR CGID = ? "
                            End If
                            GroupValues.Add(Convert.ToString(GroupDetailView(i).Item(0)))
                        Next i
                        qstrDB += Group

                        tblDB = fp_GetGroupDetailTable(qstrDB, GroupValues)
                        tblDB.TableName = FilterValueTable
                        If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                        If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                        Else
                            Session("ds_Filters").Tables.Remove(FilterValueTable)
                        End If
                        Session("ds_Filters").Tables.Add(tblDB)
                    Case Is = Session("Activity_CustomLabel") & " Group"
                        qstrDB = "SELECT ActivityID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ActivityGroupDetail " & "WHERE "
                        Dim i As Integer
                        Dim Group As String
                        Dim GroupValues As New System.Collections.Generic.List(Of String)
                        For i = 0 To GroupDetailView.Count - 1
                            If i = 0 Then
                                Group = "AGID = ? "
                            Else
                                Group += "OR AGID = ? "
                            End If
                            GroupValues.Add(Convert.ToString(GroupDetailView(i).Item(0)))
                        Next i
                        qstrDB += Group

                        tblDB = fp_GetGroupDetailTable(qstrDB, GroupValues)
                        tblDB.TableName = FilterValueTable
                        If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                        If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                        Else
                            Session("ds_Filters").Tables.Remove(FilterValueTable)
                        End If
                        Session("ds_Filters").Tables.Add(tblDB)

                    Case Is = Session("EC_CustomLabel") & " Group"
                        qstrDB = "SELECT ExpID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM ExpenseGroupDetail " & "WHERE "
                        Dim i As Integer
                        Dim Group As String
                        Dim GroupValues As New System.Collections.Generic.List(Of String)
                        For i = 0 To GroupDetailView.Count - 1
                            If i = 0 Then
                                Group = "XGID = ? "
                            Else
                                Group += "OR XGID = ? "
                            End If
                            GroupValues.Add(Convert.ToString(GroupDetailView(i).Item(0)))
                        Next i
                        qstrDB += Group

                        tblDB = fp_GetGroupDetailTable(qstrDB, GroupValues)
                        tblDB.TableName = FilterValueTable
                        If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                        If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                        Else
                            Session("ds_Filters").Tables.Remove(FilterValueTable)
                        End If
                        Session("ds_Filters").Tables.Add(tblDB)
                    Case Is = Session("gs_Employee_CusLabels_0") & " Group"
                        qstrDB = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM EmployeeGroupDetail " & "WHERE "
                        Dim i As Integer
                        Dim Group As String
                        Dim GroupValues As New System.Collections.Generic.List(Of String)
                        For i = 0 To GroupDetailView.Count - 1
                            If i = 0 Then
                                Group = "EGID = ? "
                            Else
                                Group += "OR EGID = ? "
                            End If
                            GroupValues.Add(Convert.ToString(GroupDetailView(i).Item(0)))
                        Next i
                        qstrDB += Group
                        tblDB = fp_GetGroupDetailTable(qstrDB, GroupValues)
                        tblDB.TableName = FilterValueTable
                        If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                        If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                        Else
                            Session("ds_Filters").Tables.Remove(FilterValueTable)
                        End If
                        Session("ds_Filters").Tables.Add(tblDB)
                    Case Is = Session("VNDRCustonLabel") & " Group"
                        qstrDB = "SELECT EmployeeID,-1 AS SEL," & pFilterNum & " AS ComboOrder," & "0 AS CustomValue,0 As IsNumericValue " & "FROM EmployeeGroupDetail " & "WHERE "
                        Dim i As Integer
                        Dim Group As String
                        Dim GroupValues As New System.Collections.Generic.List(Of String)
                        For i = 0 To GroupDetailView.Count - 1
                            If i = 0 Then
                                Group = "EGID = ? "
                            Else
                                Group += "OR EGID = ? "
                            End If
                            GroupValues.Add(Convert.ToString(GroupDetailView(i).Item(0)))
                        Next i
                        qstrDB += Group
                        tblDB = fp_GetGroupDetailTable(qstrDB, GroupValues)
                        tblDB.TableName = FilterValueTable
                        If Session("ds_Filters") Is Nothing Then Session("ds_Filters") = New DataSet
                        If Session("ds_Filters").Tables(FilterValueTable) Is Nothing Then
                        Else
                            Session("ds_Filters").Tables.Remove(FilterValueTable)
                        End If
                        Session("ds_Filters").Tables.Add(tblDB)
                    Case Else

                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs pQuery on the session's shared OleDbConnection and returns all rows in a new DataTable.
    ''' Each value becomes one string parameter. OLE DB binds by order, not by name, so pValues must
    ''' list values in the order their ? placeholders appear. Query errors are not caught here and
    ''' propagate to the caller.
    ''' </summary>
    Private Function fp_GetGroupDetailTable(ByVal pQuery As String, ByVal pValues As System.Collections.Generic.IList(Of String)) As DataTable
        Dim cmd As New OleDbCommand(pQuery, CType(Session("cnGlobal"), OleDbConnection))
        For Each value As String In pValues
            ' The name comes from the current parameter count, so the first value is @p0, the
            ' second @p1, and so on.
            cmd.Parameters.AddWithValue("@p" & cmd.Parameters.Count.ToString, value)
        Next
        Dim tbl As New DataTable
        Using da As New OleDbDataAdapter(cmd)
            ' Fill opens the connection if it is closed and closes it again afterwards. A
            ' connection that is already open is left open.
            da.Fill(tbl)
        End Using
        Return tbl
    End Function
    ''' <summary>
    ''' Returns the Crystal selection fragment for filter slots 3 to 6. It returns an empty string
    ''' when the slot is unused, has no items chosen, or its field is rejected by
    ''' ff_CheckFilterCrystalNET for ReportFile. When firstfilled is -1, the fragment is prefixed
    ''' with a join operator.
    ''' </summary>
    Private Function ff_CheckFilterStringParam(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String) As String
        Try
            Dim bolBoolean As Short
            Dim bolNum As Short
            Dim FilterString As String
            Dim FilterField As String
            Dim FilterFieldName As String
            Dim SubFilterString As String
            Dim SubFilterField As String
            Dim BooleanType As Short

            bolBoolean = 0
            bolNum = 0
            ' Assigned first so that each early Exit Function, and any exception swallowed by the
            ' empty Catch, returns an empty string.
            ff_CheckFilterStringParam = ""
            SubFilterField = ""
            FilterField = ""
            ' Holds forty fixed field labels, sorted in place with the default string comparer.
            Dim typestring(39) As String
            typestring(0) = "Payment Method"
            typestring(1) = "Activity Billable"
            typestring(2) = "Exp Log Billable"
            typestring(3) = "Exp Log Billed"
            typestring(4) = "Time Entry Bill Status"
            typestring(5) = "Time Entry Extra Work"
            typestring(6) = "Time Entry Bill"
            typestring(7) = "Time Entry OT"
            typestring(8) = "Time Entry Posted"
            typestring(9) = "Time Expense Overtime"
            typestring(10) = "Time Expense Billable"
            typestring(11) = "Time Expense is Vendor"
            typestring(12) = "Time Expense Extra"
            typestring(13) = "Time Expense Flag 1"
            typestring(14) = "Time Expense Flag 2"
            typestring(15) = "Time Expense Flag 3"
            typestring(16) = "Time Expense Memo Exists"
            typestring(17) = "Time Expense Reimbursable"
            typestring(18) = "Expense Paid to Employee"
            typestring(19) = "Expense is Product"
            typestring(20) = "Time Expense Approved"
            typestring(21) = "Time Expense Billable"
            typestring(22) = "Time Expense Bill Status"
            typestring(23) = "Time Expense Approved"
            typestring(24) = "Time Expense Overtime"
            typestring(25) = "Time Expense is Vendor"
            typestring(26) = "Time Expense Extra"
            typestring(27) = "Time Expense Flag 1"
            typestring(28) = "Time Expense Flag 2"
            typestring(29) = "Time Expense Flag 3"
            typestring(30) = "Time Expense Approval Status"
            typestring(31) = "Time Expense Memo Exists"
            typestring(32) = "Time Expense Reimbursable"
            typestring(33) = "Expense Paid to Employee"
            typestring(34) = "Expense is Product"
            typestring(35) = "Activity Is Inactive"
            typestring(36) = "Expense Billable"
            typestring(37) = "Expense Is Inactive"
            typestring(38) = "Time Expense Item"
            typestring(39) = "Exp Log Posted"
            System.Array.Sort(typestring)
            ' Slots 3 to 6 each read their own combo, option button and discrete box. The discrete
            ' box number is two lower than the slot, so slot 3 uses txtDiscrete1, and the same
            ' lower number is passed to fp_RemoveDataTbl. Converting Checked to Short gives -1 for
            ' True and 0 for False.
            Select Case FilterNum
                Case 3
                    FilterFieldName = Trim(cmbField3.SelectedItem.Text) & ""
                    BooleanType = CType(Opt3a.Checked, Short)
                    ' A blank field name or the "Select Items" placeholder means the slot is
                    ' unused. Its stored table is removed via fp_RemoveDataTbl before an empty
                    ' string is returned.
                    If FilterFieldName = "" Or txtDiscrete1.Text.Trim = "Select Items" Then
                        fp_RemoveDataTbl("1")
                        Exit Function
                    End If
                Case 4
                    FilterFieldName = Trim(cmbField4.SelectedItem.Text) & ""
                    BooleanType = CType(Opt4a.Checked, Short)
                    If FilterFieldName = "" Or txtDiscrete2.Text.Trim = "Select Items" Then
                        fp_RemoveDataTbl("2")
                        Exit Function
                    End If
                Case 5
                    FilterFieldName = Trim(cmbField5.SelectedItem.Text) & ""
                    BooleanType = CType(Opt5a.Checked, Short)
                    If FilterFieldName = "" Or txtDiscrete3.Text.Trim = "Select Items" Then
                        fp_RemoveDataTbl("3")
                        Exit Function
                    End If
                Case 6
                    FilterFieldName = Trim(cmbField6.SelectedItem.Text) & ""
                    BooleanType = CType(Opt6a.Checked, Short)
                    If FilterFieldName = "" Or txtDiscrete4.Text.Trim = "Select Items" Then
                        fp_RemoveDataTbl("4")
                        Exit Function
                    End If
                ' Any other slot number returns an empty string.
                Case Else
                    Exit Function
            End Select
            Dim FilterFieldstr As String
            FilterFieldstr = ""
            FilterField = ""
            ' Maps the on-screen field label to the report's field name. FilterFieldstr is then
            ' treated as the field's type and compared with "Boolean" and "Integer" below.
            FilterField = RenneLin.mdlReports.gf_GetReportFieldName(FilterFieldName, FilterFieldstr)
            ' Refers to this slot's report parameter in Crystal's {?name} syntax; slot 5, for
            ' example, gives {?PARAM5}.
            SubFilterField = "{?PARAM" + FilterNum.ToString + "}"
            If FilterFieldstr = "Boolean" Then
                bolBoolean = -1
            End If
            If FilterFieldstr = "Integer" Then
                bolNum = -1
            End If
            ' For slot 4 and report field F this gives "(F IN {?PARAM4})", which matches records
            ' whose field equals any of the parameter's values.
            SubFilterString = "(" + FilterField + " IN " + SubFilterField + ")"
            ' The fragment is kept only when ff_CheckFilterCrystalNET accepts this field for
            ' ReportFile. Otherwise the slot contributes an empty string.
            If ff_CheckFilterCrystalNET(ReportFile, FilterField, FilterFieldName) Then
                If firstfilled = -1 And SubFilterString <> "" Then
                    ' When the slot's option button is checked (-1), the fragment gets " AND " in
                    ' front, and when it is unchecked (0) it gets " OR ", so the caller can append
                    ' it directly after earlier fragments. When firstfilled is anything other than
                    ' -1, the fragment is returned without a prefix.
                    Select Case BooleanType
                        Case -1
                            SubFilterString = " AND " + SubFilterString
                            Exit Select
                        Case 0
                            SubFilterString = " OR " + SubFilterString
                        Case Else
                    End Select
                End If
            Else
                SubFilterString = ""
            End If
            ff_CheckFilterStringParam = SubFilterString
        Catch
        End Try
    End Function
End Class
