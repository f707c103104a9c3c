' Loads the IDs of one chosen record type into the shared DataSet f_dsCommon and prepares the
' change-ID controls for that type. Each branch of the selection handler builds a query, which for
' some types can be restricted to records the current user controls. It then fills a named table,
' stores that table in session state and sizes txtNewID from the ID column's schema.
' lp_AddUserIDParameters binds the user's ID to every placeholder, so it has to run after the
' query text is set and before Fill. Unless a branch exits early, fp_FillSelectedID runs next, and
' the merge checkbox decides the caption of Label3.
Imports System.Data.OleDb
Imports RenneLin.ControlHoursChecker
Namespace Global
Partial Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Select Case on SelectedIndex picks the branch, and each branch then checks SelectedValue
    ''' against its expected text, so if the list order and values disagree the branch loads
    ''' nothing. Exit Sub anywhere skips fp_FillSelectedID and the Label3 update at the end. An
    ''' exception inside a branch's Try goes to gp_ExceptionHandler and then falls through to
    ''' fp_FillSelectedID, so a failed load still runs the selection refresh.
    ''' </summary>
    Protected Sub SelectIDtoChange_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SelectIDtoChange.SelectedIndexChanged

        'Disable the check Merge, set it to false, when a file is selected, if the file type does not 
        'permit an ID to be merged.
        Select Case SelectIDtoChange.SelectedIndex

                'TRANSACTION TYPE IS CLIENT
            Case 0

                Dim rsADO As OleDbDataAdapter = Nothing

                ' Client IDs cannot be merged, so the checkbox is cleared and locked before any
                ' early exit can happen.
                chkMerge.Checked = False
                chkMerge.Enabled = False

                ' This check sits outside the Try, so a mismatch exits without the Finally block
                ' clearing and focusing txtOldID.
                If SelectIDtoChange.SelectedValue <> "Client" Then
                    Exit Sub
                End If

                Try

                    ' With fewer than five paid users the employee-control filter is always
                    ' skipped. Otherwise the security setting decides, and the If/Else below
                    ' stores a plain True or False, so anything not equal to True is kept as
                    ' False. The value lives in ViewState and so persists across postbacks of this
                    ' page.
                    If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                        ViewState.Item("giClient_SkipEmployeeControl") = True
                    Else
                        ViewState.Item("giClient_SkipEmployeeControl") = gf_GetSingleSecuritySetting(6, 15, 16)
                        If ViewState.Item("giClient_SkipEmployeeControl") = True Then
                            ViewState.Item("giClient_SkipEmployeeControl") = True
                        Else
                            ViewState.Item("giClient_SkipEmployeeControl") = False
                        End If
                    End If

                    ' The restricted query is used only when the skip flag is False, security is
                    ' on and the user is not SUPERVISOR. The name is compared in upper case, so
                    ' any casing of it bypasses the filter. All three operands are evaluated
                    ' because And does not short-circuit.
                    If ViewState.Item("giClient_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        ' EmployeeControl rows of ControlType 1 pair the user with project IDs.
                        ' The inner join keeps clients that own at least one such project,
                        ' DISTINCT lists each client once however many of its projects match, and
                        ' the single ? receives the user ID.
                        fs_SQL = "SELECT Client.ClientID, ClientCompany, ClientLName, ClientFName "
                        fs_SQL += "FROM Client "
                        fs_SQL += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                        fs_SQL += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                        fs_SQL += "EmployeeControl.EmployeeID = ?) EC2 "
                        fs_SQL += "ON Project.ProjectID = EC2.ControlID) EC "
                        fs_SQL += "ON Client.ClientID = EC.ClientID "
                        fs_SQL += "ORDER BY Client.ClientID;"

                    Else

                        fs_SQL = "SELECT ClientID, ClientCompany, ClientLName, ClientFName FROM Client ORDER BY ClientID;"

                    End If
                    ' The adapter uses the connection kept in session, and lp_AddUserIDParameters
                    ' adds nothing when the unrestricted query has no placeholder.
                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    lp_AddUserIDParameters(rsADO)
                    ' Fill adds rows to an existing table, so the previous load of this type is
                    ' cleared first. Without this, rows that no longer match the current query
                    ' could stay in the list.
                    If Not f_dsCommon.Tables("Client") Is Nothing Then
                        f_dsCommon.Tables("Client").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "Client")
                    ' FillSchema runs after Fill to give the columns their database schema,
                    ' including the MaxLength read below for txtNewID.
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "Client")
                    rsADO.Dispose()
                    ' Every branch stores its table under this one session key, so it holds
                    ' whichever type was loaded last.
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("Client")
                    ' With no rows the branch alerts and exits; Finally still runs, but
                    ' fp_FillSelectedID and the Label3 update are skipped.
                    If f_dsCommon.Tables("Client").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session.Item("Client_CustomLabel") & " records on file")
                        Exit Sub
                    Else
                        ' Ties the entry limit to the ClientID column width, so the browser stops
                        ' a new ID longer than the column can hold.
                        txtNewID.MaxLength = f_dsCommon.Tables("Client").Columns("ClientID").MaxLength
                        CmbMergeID.Text = ""
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    ' Releases the adapter when an exception skipped the Dispose inside the Try.
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    ' txtOldID is cleared and focused on success, on an empty result and after an
                    ' exception alike.
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try

                fp_FillSelectedID()

                'TRANSACTION TYPE IS ACTIVITY
            Case 1

                ' Activity IDs may be merged, so the checkbox is enabled, and whatever checked
                ' state the user left is kept.
                chkMerge.Enabled = True

                Dim rsADO As OleDbDataAdapter = Nothing

                Try

                    ' Unlike the Client branch, this check is inside the Try, so a mismatch still
                    ' runs the Finally block.
                    If SelectIDtoChange.SelectedValue <> "Activity" Then

                        Exit Sub

                    End If

                    ' Same paid-user and setting decision as for Client, using the Activity
                    ' setting and its own ViewState key.
                    If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                        ViewState.Item("giActivity_SkipEmployeeControl") = True
                    Else
                        ViewState.Item("giActivity_SkipEmployeeControl") = gf_GetSingleSecuritySetting(1, 11, 12)
                        If ViewState.Item("giActivity_SkipEmployeeControl") = True Then
                            ViewState.Item("giActivity_SkipEmployeeControl") = True
                        Else
                            ViewState.Item("giActivity_SkipEmployeeControl") = False
                        End If
                    End If

                    If ViewState.Item("giActivity_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        fs_SQL = "SELECT Activity.ActivityID, Activity.ActivityDescription "
                        fs_SQL += " FROM Activity "
                        ' ControlType 2 rows hold activity IDs, so the join keeps only activities
                        ' assigned to the current user.
                        fs_SQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE ControlType = 2 AND EmployeeID = ?) EC "
                        fs_SQL += " ON Activity.ActivityID = EC.ControlID "
                        fs_SQL += " ORDER BY ActivityID;"

                    Else

                        fs_SQL = "SELECT ActivityID, ActivityDescription FROM Activity ORDER BY ActivityID;"

                    End If
                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    lp_AddUserIDParameters(rsADO)
                    If Not f_dsCommon.Tables("Activity") Is Nothing Then
                        f_dsCommon.Tables("Activity").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "Activity")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "Activity")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("Activity")
                    If f_dsCommon.Tables("Activity").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session.Item("Activity_CustomLabel") & " records on file")
                        Exit Sub
                    Else
                        ' Sizes the new-ID box from the ActivityID column width, as the other
                        ' branches do with their own ID columns.
                        txtNewID.MaxLength = f_dsCommon.Tables("Activity").Columns("ActivityID").MaxLength
                        CmbMergeID.Text = ""
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS EMPLOYEE
            Case 2

                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    ' Employee IDs cannot be merged, so the checkbox is locked as for Client.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False

                    If SelectIDtoChange.SelectedValue <> "Employee" Then

                        Exit Sub

                    End If
                    ' Employee rows with IsSub null or 0 are listed here, and rows with IsSub = -1
                    ' are listed by the Vendor branch from the same table.
                    fs_SQL = "SELECT EmployeeID, EmpLName, EmpFName, IsSub FROM Employee WHERE (IsSub IS NULL OR IsSub = 0)"

                    ' This branch has no paid-user, security-on or SUPERVISOR test. The first
                    ' setting alone decides whether the list is cut down to the user's own row.
                    ViewState.Item("giEmployee_SkipEmployeeControl") = gf_GetSingleSecuritySetting(9, 4, 13)
                    If ViewState.Item("giEmployee_SkipEmployeeControl") = False Then
                        fs_SQL += " AND EmployeeID = ?"
                    End If

                    ' The flag is overwritten by a second setting that, when not False, also
                    ' admits employees whose EmpManager is the current user. With both conditions
                    ' the WHERE reads (IsSub IS NULL OR IsSub = 0) AND EmployeeID = ? OR
                    ' (EmpManager = ? AND ...). AND binds before OR, so the result is the user's
                    ' own row plus the employees they manage, and both ? marks receive the same
                    ' user ID.
                    ViewState.Item("giEmployee_SkipEmployeeControl") = gf_GetSingleSecuritySetting(9, 12, 13)
                    If ViewState.Item("giEmployee_SkipEmployeeControl") <> False Then
                        fs_SQL += " OR (EmpManager = ? AND (IsSub IS NULL OR IsSub = 0))"
                    End If

                    fs_SQL += " ORDER BY EmployeeID;"


                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    lp_AddUserIDParameters(rsADO)
                    ' The Emp table is shared with the Vendor branch, so clearing it keeps vendors
                    ' out of the employee list and employees out of the vendor list.
                    If Not f_dsCommon.Tables("Emp") Is Nothing Then
                        f_dsCommon.Tables("Emp").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "Emp")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "Emp")
                    rsADO.Dispose()

                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("Emp")
                    If f_dsCommon.Tables("Emp").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session.Item("gs_Employee_CusLabels_0") & " records on file")
                        Exit Sub
                    Else
                        txtNewID.MaxLength = f_dsCommon.Tables("Emp").Columns("EmployeeID").MaxLength
                        CmbMergeID.Text = ""
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    ' Here focus goes to txtNewID before txtOldID is cleared, unlike the other
                    ' branches.
                    txtNewID.Focus()
                    txtOldID.Text = ""
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS SFS
            Case 3

                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    ' Service fee schedule IDs cannot be merged.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False

                    If SelectIDtoChange.SelectedValue <> "SFS" Then

                        Exit Sub

                    End If
                    ' Fee schedules are never restricted by employee control, so no parameters are
                    ' bound to this query.
                    fs_SQL = "SELECT FSID, FSName FROM FeeSchedule ORDER BY FSID;"
                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("SFS") Is Nothing Then
                        f_dsCommon.Tables("SFS").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "SFS")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "SFS")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("SFS")
                    If f_dsCommon.Tables("SFS").Rows.Count <= 0 Then
                        Alert.Show("There is no Service Fee Schedule on file")
                        Exit Sub
                    Else
                        ' Sizes the new-ID box from FSID; CmbMergeID is left untouched in this
                        ' branch.
                        txtNewID.MaxLength = f_dsCommon.Tables("SFS").Columns("FSID").MaxLength
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS BUDGET
            Case 4

                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    ' Budget IDs cannot be merged.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False

                    If SelectIDtoChange.SelectedValue <> "Budget" Then

                        Exit Sub

                    End If
                    ' Budgets and estimates share the Budget table. IsEstimate = 0 selects budgets
                    ' here, and -1 selects estimates in the Estimate branch.
                    fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget WHERE IsEstimate=0 ORDER BY BudgetID;"
                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("BUDGET") Is Nothing Then
                        f_dsCommon.Tables("BUDGET").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "BUDGET")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "BUDGET")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("BUDGET")
                    If f_dsCommon.Tables("BUDGET").Rows.Count <= 0 Then
                        ' The empty-result path also blanks txtNewID, as the Estimate branch does.
                        txtNewID.Text = ""
                        Alert.Show("There are no " & Session.Item("Budget_CustomLabel") & " records on file")
                        Exit Sub
                    Else
                        txtNewID.MaxLength = f_dsCommon.Tables("BUDGET").Columns("BudgetID").MaxLength
                        ' The Finally block focuses txtOldID afterwards, and that later focus call
                        ' is the one that takes effect.
                        txtNewID.Focus()
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()
                ' Runs after fp_FillSelectedID only when the branch did not exit early, exactly as
                ' in the Estimate branch.
                lp_BudgetEstimateCommonData()

                'TRANSACTION TYPE IS PROJECT
            Case 5

                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False

                    If SelectIDtoChange.SelectedValue <> "Project" Then

                        Exit Sub

                    End If

                    ' Same paid-user and setting decision as for Client, using the Project
                    ' setting.
                    If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                        ViewState.Item("giProject_SkipEmployeeControl") = True
                    Else
                        ViewState.Item("giProject_SkipEmployeeControl") = gf_GetSingleSecuritySetting(16, 14, 16)
                        If ViewState.Item("giProject_SkipEmployeeControl") = True Then
                            ViewState.Item("giProject_SkipEmployeeControl") = True
                        Else
                            ViewState.Item("giProject_SkipEmployeeControl") = False
                        End If
                    End If

                    If ViewState.Item("giProject_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        ' Joins Project directly to ControlType 1 rows for the user, so a project
                        ' appears once for each matching EmployeeControl row.
                        fs_SQL = "SELECT ProjectID, ProjectName FROM Project "
                        fs_SQL += " INNER JOIN EmployeeControl ON EmployeeControl.ControlID = Project.ProjectID "
                        fs_SQL += " WHERE EmployeeControl.ControlType=1 AND EmployeeControl.EmployeeID=? "
                        fs_SQL += " ORDER BY ProjectID "

                    Else

                        fs_SQL = "SELECT ProjectID, ProjectName FROM Project ORDER BY ProjectID;"

                    End If

                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    lp_AddUserIDParameters(rsADO)
                    If Not f_dsCommon.Tables("Project") Is Nothing Then
                        f_dsCommon.Tables("Project").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "Project")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "Project")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("Project")
                    If f_dsCommon.Tables("Project").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session.Item("gs_Project_CusLabels_0") & " records on file")
                        Exit Sub
                    Else
                        txtNewID.MaxLength = f_dsCommon.Tables("Project").Columns("ProjectID").MaxLength
                        CmbMergeID.Text = ""

                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS EXPENSE

            Case 6
                ' Expense IDs may be merged, like Activity, so the checkbox is enabled and its
                ' checked state kept.
                chkMerge.Enabled = True
                Dim rsADO As OleDbDataAdapter = Nothing
                Try
                    If SelectIDtoChange.SelectedValue <> "Expense" Then

                        Exit Sub

                    End If

                    ' Same paid-user and setting decision as for Client, using the Expense
                    ' setting.
                    If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                        ViewState.Item("giExpense_SkipEmployeeControl") = True
                    Else
                        ViewState.Item("giExpense_SkipEmployeeControl") = gf_GetSingleSecuritySetting(21, 11, 12)
                        If ViewState.Item("giExpense_SkipEmployeeControl") = True Then
                            ViewState.Item("giExpense_SkipEmployeeControl") = True
                        Else
                            ViewState.Item("giExpense_SkipEmployeeControl") = False
                        End If
                    End If

                    If ViewState.Item("giExpense_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                        fs_SQL = "SELECT Expense.ExpID, Expense.ExpDescription "
                        ' ControlType 3 rows link the user to expense IDs, so only expenses
                        ' assigned to the user are listed.
                        fs_SQL += " FROM Expense INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        fs_SQL += " WHERE (EmployeeControl.EmployeeID=?) AND (EmployeeControl.ControlType=3) "
                        fs_SQL += " ORDER BY ExpID;"

                    Else

                        fs_SQL = "SELECT ExpID, ExpDescription FROM Expense ORDER BY ExpID;"

                    End If

                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    lp_AddUserIDParameters(rsADO)
                    If Not f_dsCommon.Tables("Expense") Is Nothing Then
                        f_dsCommon.Tables("Expense").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "Expense")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "Expense")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("Expense")
                    If f_dsCommon.Tables("Expense").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session.Item("EC_CustomLabel") & " records on file")
                        Exit Sub
                    Else
                        txtNewID.MaxLength = f_dsCommon.Tables("Expense").Columns("ExpID").MaxLength
                        CmbMergeID.Text = ""

                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS Vendor
            Case 7
                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    ' Vendor IDs cannot be merged.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False

                    If SelectIDtoChange.SelectedValue <> "Vendor" Then

                        Exit Sub

                    End If
                    ' Vendors are Employee rows with IsSub = -1. The list is not restricted by
                    ' user, so no parameters are bound.
                    fs_SQL = "SELECT EmployeeID, EmpLName, EmpFName, IsSub FROM Employee WHERE IsSub = -1 ORDER BY EmployeeID;"

                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("Emp") Is Nothing Then
                        f_dsCommon.Tables("Emp").Clear()
                    End If
                    ' Loads into the same Emp table the Employee branch uses, which is why it was
                    ' cleared just above.
                    rsADO.Fill(f_dsCommon, "Emp")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "Emp")
                    rsADO.Dispose()

                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("Emp")
                    If f_dsCommon.Tables("Emp").Rows.Count <= 0 Then
                        Alert.Show("There are no " & Session.Item("VNDRCustonLabel") & " records on file")
                        Exit Sub
                    Else
                        txtNewID.MaxLength = f_dsCommon.Tables("Emp").Columns("EmployeeID").MaxLength
                        CmbMergeID.Text = ""

                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS EFS
            Case 8
                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    ' Expense fee schedule IDs cannot be merged.
                    chkMerge.Checked = False
                    chkMerge.Enabled = False
                    If SelectIDtoChange.SelectedValue <> "EFS" Then

                        Exit Sub

                    End If
                    ' Expense fee schedules come from FeeScheduleExp and, like service fee
                    ' schedules, are not restricted by user.
                    fs_SQL = "SELECT FSExpID, FSName FROM FeeScheduleExp ORDER BY  FSExpID;"
                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("EFS") Is Nothing Then
                        f_dsCommon.Tables("EFS").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "EFS")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "EFS")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("EFS")
                    If f_dsCommon.Tables("EFS").Rows.Count <= 0 Then
                        Alert.Show("There is no Expense Fee Schedule on file")
                        Exit Sub
                    Else
                        txtNewID.MaxLength = f_dsCommon.Tables("EFS").Columns("FSExpID").MaxLength
                    End If
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                'TRANSACTION TYPE IS Estimate
            Case 9
                Dim rsADO As OleDbDataAdapter = Nothing

                Try
                    chkMerge.Checked = False
                    chkMerge.Enabled = False

                    If SelectIDtoChange.SelectedValue <> "Estimate" Then

                        Exit Sub

                    End If
                    ' IsEstimate = -1 selects the estimate rows of the Budget table, and the
                    ' ESTIMATE table name keeps them apart from the BUDGET table in f_dsCommon.
                    fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget WHERE IsEstimate=-1 ORDER BY BudgetID;"


                    rsADO = New OleDbDataAdapter(fs_SQL, CType(Session.Item("cnGlobal"), OleDbConnection))
                    If Not f_dsCommon.Tables("ESTIMATE") Is Nothing Then
                        f_dsCommon.Tables("ESTIMATE").Clear()
                    End If
                    rsADO.Fill(f_dsCommon, "ESTIMATE")
                    rsADO.FillSchema(f_dsCommon, SchemaType.Mapped, "ESTIMATE")
                    rsADO.Dispose()
                    Session.Item("SelectedDataDatable") = f_dsCommon.Tables("ESTIMATE")
                    If f_dsCommon.Tables("ESTIMATE").Rows.Count <= 0 Then
                        txtNewID.Text = ""
                        Alert.Show("There are no " & Session.Item("Estimate_CustomLabel") & " records on file")
                        Exit Sub
                    Else
                        ' Uses the same BudgetID column width as the Budget branch, since both
                        ' read the Budget table.
                        txtNewID.MaxLength = f_dsCommon.Tables("ESTIMATE").Columns("BudgetID").MaxLength
                    End If

                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                Finally
                    If rsADO IsNot Nothing Then
                        rsADO.Dispose()
                        rsADO = Nothing
                    End If
                    txtOldID.Text = ""
                    txtOldID.Focus()
                End Try
                fp_FillSelectedID()

                ' Runs after fp_FillSelectedID only when the Estimate load did not exit early.
                lp_BudgetEstimateCommonData()

        End Select

        ' Only the Activity and Expense branches enable the checkbox, so the merge caption can
        ' appear only for those types, and only when the box is ticked. Early exits never reach
        ' this line, so the previous caption stays.
        If chkMerge.Enabled = True And chkMerge.Checked = True Then
            Label3.Text = "Merge To:"
        Else
            Label3.Text = "New ID:"
        End If

    End Sub

    'Supplies the current user's ID for each placeholder in the adapter's query.
    Private Sub lp_AddUserIDParameters(ByVal fo_Adapter As OleDbDataAdapter)
        ' OleDb placeholders are positional and unnamed, so one parameter is added for each ? in
        ' the query text. Every parameter gets the same user ID, which makes their order
        ' irrelevant. For example, the Employee query with both security conditions has two ?
        ' marks and gets two parameters. A ? inside a string literal would be counted too.
        For Each fc_Char As Char In fo_Adapter.SelectCommand.CommandText
            If fc_Char = "?"c Then
                ' The session value is passed through Convert.ToString, so the parameter is always
                ' bound as a string, whatever type the session holds.
                fo_Adapter.SelectCommand.Parameters.AddWithValue("?", Convert.ToString(Session.Item("gs_UserID")))
            End If
        Next
    End Sub

End Class
End Namespace
