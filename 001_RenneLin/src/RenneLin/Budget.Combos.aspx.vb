' Fills the Budget page's lookup drop-down lists, and several cached lookup tables, from the OleDb
' connection kept in Session("cnGlobal"). Each query is written in one of two dialects: SQL Server
' syntax with + and coalesce when Session("gs_DataProvider") is "SQL", and & concatenation
' otherwise. fp_FillCombos runs the fills in a fixed order, and several of them share the page
' fields sSql, _dataTable and _dataRow, so each step overwrites what the previous step left there.
' The employee, activity, activity group and expense tables are also stored in session keys ending
' in TableAJAX. HideShowCombos switches the filter controls on imgBudget's visibility, and the
' text-change handler copies the custom Other1 to Other3 values into text boxes.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs sSQL and, for every row read, rewrites TxtOther1 to TxtOther3, so when several rows
    ''' come back the last row wins. For each slot, a type of "String" or empty copies the value
    ''' directly. Numeric, Date and Currency copy it only when CustomLabel records the same
    ''' cFieldType for that table and field, and clear the box otherwise. Any other type string
    ''' leaves the box unchanged. Example: Other2Type "Date" while CustomLabel holds "Numeric" for
    ''' Other2 sets TxtOther2 to "".
    ''' </summary>
    Protected Sub fp_OnTextChangeCheckCustomFieldsFromActivity_Expense(ByVal sSQL As String, ByVal Other1Type As String, ByVal Other2Type As String, ByVal Other3Type As String, ByVal str_cTablename As String)
        Dim dr As OleDbDataReader = Nothing
        Dim sc As OleDbCommand = Nothing
        Try
            ' Single quotes are doubled so the table name can sit inside the quoted literal of the
            ' CustomLabel lookups below.
            str_cTablename = Replace(str_cTablename, "'", "''")

            sc = New OleDbCommand(sSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            dr = sc.ExecuteReader

            ' With no rows, the three text boxes keep whatever text they already held.
            If dr.HasRows Then

                Do While dr.Read()
                    Select Case Other1Type
                        Case "String", ""
                            ' Appending "" turns a DBNull column into an empty string, so the Text
                            ' assignment does not fail on nulls.
                            TxtOther1.Text = dr("Other1") & ""
                        Case "Numeric"

                            ' The CustomLabel lookup runs once per row for each typed slot, and
                            ' both IIf branches are evaluated, so dr("Other1") is read even when
                            ' the types differ.
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Numeric", dr("Other1") & "", "")
                        Case "Date"
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Date", dr("Other1") & "", "")
                        Case "Currency"
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other1'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Currency", dr("Other1") & "", "")
                    End Select
                    Select Case Other2Type
                        Case "String", ""
                            TxtOther2.Text = dr("Other2") & ""
                        Case "Numeric"

                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Numeric", dr("Other2") & "", "")
                        Case "Date"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Date", dr("Other2") & "", "")
                        Case "Currency"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other2'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Currency", dr("Other2") & "", "")
                    End Select
                    Select Case Other3Type
                        Case "String", ""
                            TxtOther3.Text = dr("Other3") & ""
                        Case "Numeric"

                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Numeric", dr("Other3") & "", "")
                        Case "Date"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Date", dr("Other3") & "", "")
                        Case "Currency"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & str_cTablename & "' and cFieldName='Other3'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString() = "Currency", dr("Other3") & "", "")
                    End Select
                Loop
            End If
            ' dr is set to Nothing after closing so the Finally block does not close it a second
            ' time. Any exception is passed to the caller, and the boxes may be left partly filled.
            dr.Close()
            dr = Nothing
        Catch ex As Exception
            Throw
        Finally
            ' This only closes the reader when an exception skipped the close in the Try block.
            If dr IsNot Nothing Then
                dr.Close()
                dr = Nothing
            End If
            sc = Nothing
            sSQL = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Hides all eight employee, activity and expense filter controls when imgBudget is visible,
    ''' and shows them all otherwise. It must run after imgBudget.Visible has been set for the
    ''' request.
    ''' </summary>
    Private Sub HideShowCombos()
        If imgBudget.Visible Then
            txtEmp.Visible = False
            ddEmpGroupId.Visible = False
            txtact.Visible = False
            lnkactList.Visible = False
            ddAGID.Visible = False
            txtExp.Visible = False
            lnkExpList.Visible = False
            ddXGID.Visible = False
        Else
            txtEmp.Visible = True
            ddEmpGroupId.Visible = True
            txtact.Visible = True
            lnkactList.Visible = True
            ddAGID.Visible = True
            txtExp.Visible = True
            lnkExpList.Visible = True
            ddXGID.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' If the query fails, the error is passed to the caller and BudgetEmployeeTableAJAX keeps its
    ''' earlier value.
    ''' </summary>
    Private Sub fp_FillEmpCombo()
        ' Fills the employee combos
        Try
            ' The comparison is done after UCase, so any casing of "sql" picks SQL Server syntax.
            ' Every other value uses the & form.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The ID column joins the key and name parts with " |. ". coalesce swaps a null
                ' part for '' so one null does not blank the whole text. Example: EmployeeID
                ' "E01", EmpLName "Doe", EmpFName null, EmpTitle "Mgr" gives "E01 |. Doe |.  |.
                ' Mgr".
                sSql = "Select EmployeeID,  EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. ' + coalesce(EmpFName,'') + ' |. ' +  coalesce(EmpTitle,'') as ID  "
            Else
                sSql = "SELECT EmployeeID, EmployeeID & "" |. "" & EmpLName & "" |. "" & EmpFName & "" |. "" & EmpTitle as ID  "
            End If
            ' A checked chkShowVendors keeps rows of either IsSub value. Unchecked, only IsSub = 0
            ' employees are listed.
            If chkShowVendors.Checked Then
                sSql = sSql & " from Employee WHERE Status ='Active'"
            Else
                sSql = sSql & " from Employee WHERE Status ='Active'and IsSub = 0"
            End If
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            ' The employee table is bound to no control here. It is only kept in session under
            ' this key.
            Session("BudgetEmployeeTableAJAX") = _dataTable

        Catch ex As Exception
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Every step overwrites the shared sSql and _dataTable fields. A failure leaves the later
    ''' combos unfilled and the error is passed to the caller.
    ''' </summary>
    Private Sub fp_FillCombos()
        '  Fill the combos in the page
        Try

            ' Fill the Budget Combo
            fp_FillBudgetCombo(ddBudgetId)

            ' Fill the Employee combos
            fp_FillEmpCombo()

            ' Fill the Fee Schedule Combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The text is the fee schedule ID followed by its name. Only Active schedules are
                ' listed.
                sSql = "Select FSID,  FSID + ' |. ' + coalesce(FSName,'') as myText  "
            Else
                sSql = "SELECT FSID, FSID & "" |. "" & FSName as myText  "
            End If
            sSql = sSql & " from FeeSchedule WHERE Status ='Active'"
            'make text more userfriendly by adding description
            ddSFS.DataValueField = "FSID"
            ddSFS.DataTextField = "myText"
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            ' A blank row is inserted at index 0 so the list opens on an empty choice. _dataRow(0)
            ' sets only the first column, which is the value field, to "". The same pattern is
            ' used for ddEFS, ddEmpGroupId, ddAGID and ddXGID, but not for the budget list.
            _dataRow = _dataTable.NewRow
            _dataRow(0) = ""
            _dataTable.Rows.InsertAt(_dataRow, 0)
            ddSFS.DataSource = _dataTable
            ddSFS.DataBind()

            'Fill the Fee Schedule Expense Combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' The expense fee schedules take their text from FeeScheduleExp, built the same
                ' way as the fee schedule list above.
                sSql = "Select FSExpID,  FSExpID + ' |. ' + coalesce(FSName,'') as myText  "
            Else
                sSql = "SELECT FSExpID, FSExpID & "" |. "" & FSName as myText  "
            End If
            sSql = sSql & " from FeeScheduleExp WHERE Status ='Active'"
            ddEFS.DataValueField = "FSExpID"
            ddEFS.DataTextField = "myText"
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            _dataRow = _dataTable.NewRow
            _dataRow(0) = ""
            _dataTable.Rows.InsertAt(_dataRow, 0)
            ddEFS.DataSource = _dataTable
            ddEFS.DataBind()

            'Fill the Employee Group Combo
            fp_FillEmployeeCombo()

            'Fill Employee Group Combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Only employee groups with IsInActive = 0 are offered.
                sSql = "Select EGID,  EGID + ' |. ' + coalesce(EGName,'') as ID  "
            Else
                sSql = "SELECT EGID, EGID & "" |. "" & EGName as ID  "
            End If
            sSql = sSql & " from EmployeeGroup"
            sSql = sSql & " WHERE IsInActive = 0 "
            ddEmpGroupId.DataValueField = "EGID"
            ddEmpGroupId.DataTextField = "ID"
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            _dataRow = _dataTable.NewRow
            _dataRow(0) = ""
            _dataTable.Rows.InsertAt(_dataRow, 0)
            ddEmpGroupId.DataSource = _dataTable
            ddEmpGroupId.DataBind()

            'Fill the Activity Combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT ActivityID,  ActivityID + ' |. ' + coalesce(ActivityDescription,'') as ID  "
            Else
                sSql = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription as ID  "
            End If
            sSql = sSql & " FROM Activity "

            ' The EmployeeControl join limits activities to those linked to the current user. It
            ' is added only when the skip flag is False, security is on, and the user ID is not
            ' SUPERVISOR in any casing. Otherwise every active activity is listed.
            If Session("giBudget_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' The user ID has its quotes doubled before being placed inside the quoted
                ' literal.
                sSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                sSql += " ON Activity.ActivityID = EC.ControlID "
            End If
            sSql = sSql & " WHERE IsInActive = 0 "
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            ' Like the employee table, the activity table is cached in session without a blank row
            ' and is bound to no control here.
            Session("BudgetActTableAJAX") = _dataTable

            'Fill the activity group combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select AGID,  AGID + ' |. ' + coalesce(AGDesc,'') as ID  "
            Else
                sSql = "SELECT AGID, AGID & "" |. "" & AGDesc as ID  "
            End If
            sSql = sSql & " from ActivityGroup"
            sSql = sSql & " WHERE IsInActive = 0 "
            ddAGID.DataValueField = "AGID"
            ddAGID.DataTextField = "ID"
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            ' The same DataTable object that is cached here receives the blank row on the next
            ' lines before it is bound to ddAGID.
            Session("BudgetAGTableAJAX") = _dataTable
            _dataRow = _dataTable.NewRow
            _dataRow(0) = ""
            _dataTable.Rows.InsertAt(_dataRow, 0)
            ddAGID.DataSource = _dataTable
            ddAGID.DataBind()

            'Fill the Expense Combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select ExpID,  ExpID + ' |. ' + coalesce(ExpDescription,'') as ID  "
            Else
                sSql = "SELECT ExpID, ExpID & "" |. "" & ExpDescription as ID  "
            End If
            sSql = sSql & " FROM Expense "

            If Session("giBudget_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ' This uses the same restriction as the activity list, but with ControlType 3 and
                ' joined on Expense.ExpID.
                sSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 3 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                sSql += " ON Expense.ExpID = EC.ControlID "
            End If
            sSql = sSql & " WHERE IsInActive=0 "
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            ' The expense table is cached in session only, with no blank row and no binding here.
            Session("BudgetExpTableAJAX") = _dataTable


            'Fill the Expense group combo
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select XGID,  XGID + ' |. ' + coalesce(XGName,'') as ID  "
            Else
                sSql = "SELECT XGID, XGID & "" |. "" & XGName as ID  "
            End If
            sSql = sSql & " from ExpenseGroup"
            sSql = sSql & " WHERE IsInActive = 0 "
            ddXGID.DataValueField = "XGID"
            ddXGID.DataTextField = "ID"
            ' The expense group list gets the blank first row like the other group lists.
            _dataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            _dataRow = _dataTable.NewRow
            _dataRow(0) = ""
            _dataTable.Rows.InsertAt(_dataRow, 0)
            ddXGID.DataSource = _dataTable
            ddXGID.DataBind()

        Catch ex As Exception
            Throw
        End Try


    End Sub
    ''' <summary>
    ''' Binds the given list straight to the query result, with no blank first row, and sets the
    ''' shared sSql on the way. Estimates are always left out, and rows are sorted by BudgetID.
    ''' </summary>
    Private Sub fp_FillBudgetCombo(ByVal budgetCombo As DropDownList)
        ' Fills the Budget Combo
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "Select BudgetID,  BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'') as myText  "
            Else
                sSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
            End If
            ' With ChkApprovedOnly checked, the clause reads " isLocked=-1 AND  IsEstimate=0 ORDER
            ' BY BudgetID;". Unchecked, only the IsEstimate filter remains.
            sSql += " from Budget WHERE " & IIf(ChkApprovedOnly.Checked, " isLocked=-1 AND ", "")
            sSql += " IsEstimate=0 ORDER BY BudgetID;"
            budgetCombo.DataValueField = "BudgetID"
            budgetCombo.DataTextField = "myText"
            budgetCombo.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, CInt(Session("MaximumRecords")), True)
            budgetCombo.DataBind()

        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
End Namespace
