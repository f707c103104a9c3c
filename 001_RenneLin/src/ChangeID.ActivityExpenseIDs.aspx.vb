Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Imports System.Web
Imports RenneLin.ControlHoursChecker

Partial Public Class ChangeID
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Renames an activity ID in the Activity table and in every table that refers to it. When
    ''' chkMerge is checked, it instead moves those references to the target ID and deletes the old
    ''' Activity row. Each statement that must succeed is checked for a -1 result from
    ''' gf_ExecuteQuery and throws on it. The throw jumps to the Catch and skips every statement
    ''' after it, so the order below decides what has already run when a failure is reported.
    ''' </summary>
    Private Sub fp_UpdateActivityID()
        Dim sSQL As String = ""

        Try
            'If not doing a merge let's just update the table.
            If chkMerge.Checked = False Then

                ' The new ID may be split on its first colon into ActivityCode (the left part) and
                ' ActivitySub (the right part). Each part is limited to 15 characters, and this is
                ' checked below before anything is written.
                Dim fs_Act As String = txtNewID.Text.Trim
                Dim fi_Act As Integer = fs_Act.Length     ' Full Length of Tested Text
                ' InStr is 1-based and returns 0 when there is no colon. So 0 means "no split",
                ' and a value equal to the length means the colon is the last character.
                Dim fi_Pos As Integer = InStr(1, fs_Act, ":")   ' Position of the : in the full length (it doesn't always have to be in the middle).
                Dim fs_Left As String                    ' To the Left of the :
                Dim fs_Right As String                   ' To the Right of the :

                ' If a colon (:) is not found in the string or is the last character, into ActivityID only.
                'Below adds "" to the Null output in Access so combining in SQL returns result instead of Null.
                If fi_Pos <> 0 And fi_Pos <> fi_Act Then
                    ' Example: "ABC:12" has length 6 with the colon at 4, so Left takes 3
                    ' characters ("ABC") and Right takes 6-4=2 ("12"). A leading colon, as in
                    ' ":12", also lands in this branch and stores an empty ActivityCode.
                    fs_Left = Left(fs_Act, fi_Pos - 1) & ""
                    fs_Right = Right(fs_Act, fi_Act - fi_Pos) & ""

                    ' A failed length check leaves the method through Exit Sub before any SQL
                    ' runs, so nothing in the database changes and focus returns to the new ID
                    ' box.
                    If fs_Left.Length > 15 Then
                        Alert.Show("Text to the left of the colon cannot be more than 15 characters")
                        txtNewID.Focus()
                        Exit Sub
                    ElseIf fs_Right.Length > 15 Then
                        Alert.Show("Text to the right of the colon cannot be more than 15 characters")
                        txtNewID.Focus()
                        Exit Sub
                    Else
                        ' The code and sub are written while the row is still keyed by the old ID.
                        ' The rename of ActivityID comes afterwards; if the order were swapped,
                        ' this WHERE would match nothing.
                        sSQL = "UPDATE Activity "
                        sSQL = sSQL & "SET ActivityCode = '" & gf_CleanString(fs_Left) & "', "
                        sSQL = sSQL & "ActivitySub = '" & gf_CleanString(fs_Right) & "' "
                        sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Activity could not be changed")
                    End If
                    'OR if a colon (:) is found and is the last character, put data into ActivityCode only and put BLANK into AcitivitySub to overwrite any info there.
                ElseIf fi_Pos <> 0 And fi_Pos = fi_Act Then
                    ' Example: "ABC:" has length 4 with the colon at 4, so fs_Left is "ABC" and
                    ' fs_Right is Right(...,0), an empty string. ActivitySub is set to Null rather
                    ' than to that empty text.
                    fs_Left = Left(fs_Act, fi_Pos - 1)
                    fs_Right = Right(fs_Act, fi_Act - fi_Pos)
                    If Len(fs_Left) > 15 Then
                        Alert.Show("Text to the left of the colon cannot be more than 15 letters")
                        txtNewID.Focus()
                        Exit Sub
                    Else
                        sSQL = "UPDATE Activity "
                        sSQL = sSQL & "SET ActivityCode = '" & gf_CleanString(fs_Left) & "', "
                        sSQL = sSQL & "ActivitySub = Null "
                        sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Activity could not be changed")
                    End If
                End If

                ' Runs in every non-merge case. With no colon in the new ID, ActivityCode and
                ' ActivitySub keep their values and only the key changes.
                sSQL = "UPDATE Activity "
                sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Activity could not be changed")

                ' sBQTableName records the base table touched by the change. It is set here only
                ' on the rename path, and again below before the merge delete.
                sBQTableName = "Activity"
            End If

            'Update the ActivityGroupDetail table.
            sSQL = "UPDATE ActivityGroupDetail "
            ' From here on, the statements run for both rename and merge: every row pointing at
            ' the old ID is moved to the ID in txtNewID.
            sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ActivityGroupDetail could not be changed")

            'Update the BudgetActivity table.
            sSQL = "UPDATE BudgetActivity "
            sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("BudgetActivity could not be changed")

            'Update the FeeScheduleDetail table.
            sSQL = "UPDATE FeeScheduleDetail "
            sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("FeeScheduleDetail could not be changed")

            'Update the TimeEntry table.
            sSQL = "UPDATE TimeEntry "
            sSQL = sSQL & "SET ActivityID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("TimeEntry could not be changed")

            'Update the ProjectControl table.
            sSQL = "UPDATE ProjectControl "
            ' ProjectControl and EmployeeControl hold rows for more than one kind of ID. The
            ' activity path filters on ControlType = 2 and the expense path on 3, so each pass
            ' moves only its own rows.
            sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 2);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ProjectControl could not be changed")

            'Delete all duplicates in ProjectControl table.
            sSQL = "DELETE FROM ProjectControl WHERE ProjectControlID IN (SELECT "
            ' This cleanup must follow the ProjectControl update. Moving rows to an ID that a
            ' project already had (the merge case) leaves two rows with the same ProjectID and
            ' ControlID. For each such group, the subquery picks the largest ProjectControlID and
            ' the DELETE removes that one row, so a group of three loses only one row per run. On
            ' the "SQL" provider the key is first cast to VARCHAR(100), so MAX compares its text
            ' form.
            If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                sSQL = sSQL & " MAX(CAST(ProjectControlID AS VARCHAR(100))) "
            Else
                sSQL = sSQL & " MAX(ProjectControlID) "
            End If
            sSQL = sSQL & " FROM ProjectControl WHERE ControlType = 2 AND ControlID IS NOT NULL GROUP BY ProjectID, ControlID HAVING COUNT(ControlID) > 1);"
            ' The cleanup result is not checked, so a failed or empty delete does not stop the
            ' remaining updates.
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

            'Update the EmployeeProjectData table.
            sSQL = "UPDATE EmployeeProjectData "
            sSQL = sSQL & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ' Activity rows in EmployeeProjectData are those with IsExpense 0 or NULL. The expense
            ' path moves only IsExpense = -1, so the two kinds sharing the same ID text stay
            ' apart.
            sSQL = sSQL & "WHERE (ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (IsExpense = 0 or IsExpense IS NULL);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("EmployeeProjectData could not be changed")

            'Update the EmployeeControl table.
            sSQL = "UPDATE EmployeeControl "
            sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            sSQL = sSQL & "AND (ControlType = 2);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("EmployeeControl could not be changed")

            'Delete all duplicates in EmployeeControl table.
            sSQL = "DELETE FROM EmployeeControl WHERE EmployeeControlID IN (SELECT "
            ' Same single-row-per-group cleanup as for ProjectControl, grouped by EmployeeID and
            ' ControlID instead of ProjectID.
            If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                sSQL = sSQL & " MAX(CAST(EmployeeControlID AS VARCHAR(100))) "
            Else
                sSQL = sSQL & " MAX(EmployeeControlID) "
            End If
            sSQL = sSQL & " FROM EmployeeControl WHERE ControlType = 2 AND ControlID IS NOT NULL GROUP BY EmployeeID, ControlID HAVING COUNT(ControlID) > 1);"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

            'Update the PurchaseOrderDetail table.
            sSQL = "UPDATE PurchaseOrderDetail "
            sSQL = sSQL & "SET ItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            ' ItemType = 1 here and ManInvItemType = 1 below select the activity lines; the
            ' expense path uses 0 for both.
            sSQL = sSQL & "AND (ItemType = 1);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("PurchaseOrderDetail could not be changed")

            'Update the ManInvDetail table.
            sSQL = "UPDATE ManInvDetail "
            sSQL = sSQL & "SET ManInvItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ManInvItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            sSQL = sSQL & "AND (ManInvItemType = 1);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ManInvDetail could not be changed")

            'Lastly after all the cross tables have been merged, delete the main one in the Activity table.
            If chkMerge.Checked = True Then
                ' The old Activity row is deleted only after every dependent table has been moved
                ' to the merge target without a -1 result.
                sSQL = "DELETE FROM Activity "
                sSQL = sSQL & "WHERE ActivityID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                sBQTableName = "Activity"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Activity could not be changed")
            End If
            ' Runs on both paths after the table updates, passing fs_UpdateQueryTable the column
            ' name with the old and new IDs.
            fs_UpdateQueryTable("ActivityID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))

            ' The message uses whatever name Session("Activity_CustomLabel") holds for activities.
            Alert.Show(Session("Activity_CustomLabel") & " ID has been changed successfully.")

        Catch ex As Exception
            ' Any failure, whether a thrown -1 result or a provider exception, is shown to the
            ' user with its message and then passed to gp_ExceptionHandler.
            Alert.Show("The ID change stopped: " & ex.Message)
            gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Expense counterpart of fp_UpdateActivityID, with the same steps in the same order against
    ''' the Expense table, keyed by ExpID and split into ExpCode and ExpSub. In the shared tables,
    ''' ControlType 3, IsExpense -1 and item types of 0 select the expense rows.
    ''' </summary>
    Private Sub fp_UpdateExpenseID()
        Dim sSQL As String = ""

        Try
            'If not doing a merge let's just update the table.
            If chkMerge.Checked = False Then

                ' Same colon rule as for activities. "TRV:AIR" stores ExpCode "TRV" and ExpSub
                ' "AIR", and "TRV:" stores ExpCode "TRV" with a Null ExpSub. With no colon, both
                ' columns are left alone and only ExpID is renamed.
                Dim fs_Exp As String = txtNewID.Text.Trim
                Dim fi_Exp As Integer = fs_Exp.Length     ' Full Length of Tested Text
                Dim fi_Pos As Integer = InStr(1, fs_Exp, ":")   ' Position of the : in the full length (it doesn't always have to be in the middle).
                Dim fs_Left As String                    ' To the Left of the :
                Dim fs_Right As String                   ' To the Right of the :

                ' If a colon (:) is not found in the string or is the last character, into ExpID only.
                'Below adds "" to the Null output in Access so combining in SQL returns result instead of Null.
                If fi_Pos <> 0 And fi_Pos <> fi_Exp Then
                    fs_Left = (Left(fs_Exp, fi_Pos - 1) & "")
                    fs_Right = (Right(fs_Exp, fi_Exp - fi_Pos) & "")
                    ' If either side is over 15 characters, the method exits before any statement
                    ' runs.
                    If fs_Left.Length > 15 Then
                        Alert.Show("Text to the left of the colon cannot be more than 15 characters")
                        txtNewID.Focus()
                        Exit Sub
                    ElseIf fs_Right.Length > 15 Then
                        Alert.Show("Text to the right of the colon cannot be more than 15 characters")
                        txtNewID.Focus()
                        Exit Sub
                    Else
                        sSQL = "UPDATE Expense "
                        sSQL = sSQL & "SET ExpCode = '" & gf_CleanString(fs_Left) & "', "
                        sSQL = sSQL & "ExpSub = '" & gf_CleanString(fs_Right) & "' "
                        sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Expense could not be changed")
                    End If
                    'OR if a colon (:) is found and is the last character, put data into ExpCode only and put BLANK into ExpSub to overwrite any info there.
                ElseIf fi_Pos <> 0 And fi_Pos = fi_Exp Then
                    fs_Left = (Left(fs_Exp, fi_Pos - 1))
                    fs_Right = (Right(fs_Exp, fi_Exp - fi_Pos))
                    If Len(fs_Left) > 15 Then
                        Alert.Show("Text to the left of the colon cannot be more than 15 letter")
                        txtNewID.Focus()
                        Exit Sub
                    Else
                        sSQL = "UPDATE Expense "
                        sSQL = sSQL & "SET ExpCode = '" & gf_CleanString(fs_Left) & "', "
                        sSQL = sSQL & "ExpSub = Null "
                        sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                        If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Expense could not be changed")
                    End If
                End If

                ' The key is renamed last among the Expense statements, because the ExpCode/ExpSub
                ' updates above still find the row by its old ExpID.
                sSQL = "UPDATE Expense "
                sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Expense could not be changed")

                sBQTableName = "Expense"
            End If

            'Update the ExpenseGroupDetail table.
            sSQL = "UPDATE ExpenseGroupDetail "
            ' The shared part for rename and merge begins here: the expense group, budget, fee
            ' schedule and log tables move from the old ExpID to the new one.
            sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ExpenseGroupDetail could not be changed")

            'Update the BudgetExpense table.
            sSQL = "UPDATE BudgetExpense "
            sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("BudgetExpense could not be changed")

            'Update the FeeScheduleDetailExp table.
            sSQL = "UPDATE FeeScheduleDetailExp "
            sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("FeeScheduleDetailExp could not be changed")

            'Update the ExpenseLog table.
            sSQL = "UPDATE ExpenseLog "
            sSQL = sSQL & "SET ExpID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ExpenseLog could not be changed")

            'Update the ProjectControl table.
            sSQL = "UPDATE ProjectControl "
            ' ControlType = 3 limits this update to expense controls.
            sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 3);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ProjectControl could not be changed")

            'Delete all duplicates in ProjectControl table.
            sSQL = "DELETE FROM ProjectControl WHERE ProjectControlID IN (SELECT "
            ' Removes one row for each ProjectID and ControlID pair that the update left
            ' duplicated, choosing the largest ProjectControlID. The result is ignored.
            If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                sSQL = sSQL & " MAX(CAST(ProjectControlID AS VARCHAR(100))) "
            Else
                sSQL = sSQL & " MAX(ProjectControlID) "
            End If
            sSQL = sSQL & " FROM ProjectControl WHERE ControlType = 3 AND ControlID IS NOT NULL GROUP BY ProjectID, ControlID HAVING COUNT(ControlID) > 1);"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

            'Update the EmployeeProjectData table.
            sSQL = "UPDATE EmployeeProjectData "
            sSQL = sSQL & "SET ID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ' Only rows with IsExpense = -1 are moved; activity rows with the same ID text keep
            ' their old value.
            sSQL = sSQL & "WHERE (ID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (IsExpense = -1);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("EmployeeProjectData could not be changed")

            'Update the EmployeeControl table.
            sSQL = "UPDATE EmployeeControl "
            sSQL = sSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            sSQL = sSQL & "AND (ControlType = 3);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("EmployeeControl could not be changed")

            'Delete all duplicated in EmployeeControl table.
            sSQL = "DELETE FROM EmployeeControl WHERE EmployeeControlID IN (SELECT "
            ' Same single-row-per-group cleanup for EmployeeControl, grouped by EmployeeID and
            ' ControlID.
            If Session("gs_DataProvider").Trim.ToUpper = "SQL" Then
                sSQL = sSQL & " MAX(CAST(EmployeeControlID AS VARCHAR(100))) "
            Else
                sSQL = sSQL & " MAX(EmployeeControlID) "
            End If
            sSQL = sSQL & " FROM EmployeeControl WHERE ControlType = 3 AND ControlID IS NOT NULL GROUP BY EmployeeID, ControlID HAVING COUNT(ControlID) > 1);"
            gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

            'Update the PurchaseOrderDetail table.
            sSQL = "UPDATE PurchaseOrderDetail "
            sSQL = sSQL & "SET ItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            ' ItemType 0 here and ManInvItemType 0 below pick the expense lines.
            sSQL = sSQL & "AND (ItemType = 0);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("PurchaseOrderDetail could not be changed")

            'Update the ManInvDetail table.
            sSQL = "UPDATE ManInvDetail "
            sSQL = sSQL & "SET ManInvItemID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            sSQL = sSQL & "WHERE ManInvItemID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            sSQL = sSQL & "AND (ManInvItemType = 0);"
            If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("ManInvDetail could not be changed")

            'Lastly after all the cross tables have been merged, delete the main one in the Expense table.
            If chkMerge.Checked = True Then
                ' The old Expense row is deleted last, so it happens only after every dependent
                ' update has returned without -1.
                sSQL = "DELETE FROM Expense "
                sSQL = sSQL & "WHERE ExpID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                sBQTableName = "Expense"
                If gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL) = -1 Then Throw New Exception("Expense could not be changed")
            End If
            ' Called on both paths after the table updates, with the ExpID column name and the
            ' trimmed old and new IDs.
            fs_UpdateQueryTable("ExpID", Trim(txtOldID.Text), Trim(txtNewID.Text))

            Alert.Show(Session("EC_CustomLabel") & " ID has been changed successfully.")

        Catch ex As Exception
            ' As in the activity path, a failure shows its message and goes to
            ' gp_ExceptionHandler. Statements after the failing one do not run.
            Alert.Show("The ID change stopped: " & ex.Message)
            gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Loads BudgetID and BudgetGroupDesc from Budget, ordered by ID, into the "BUDGETESTIMATE"
    ''' table of f_dsCommon.
    ''' </summary>
    Private Sub lp_BudgetEstimateCommonData()
        Dim fcmdCommon As OleDbDataAdapter = Nothing
        Try
            fs_SQL = "SELECT BudgetID, BudgetGroupDesc FROM Budget ORDER BY BudgetID;"
            fcmdCommon = New OleDbDataAdapter(fs_SQL, CType(Session("cnGlobal"), OleDbConnection))

            ' Clearing an existing table first stops a second load from appending the same rows
            ' again.
            If Not (f_dsCommon.Tables("BUDGETESTIMATE") Is Nothing) Then f_dsCommon.Tables("BUDGETESTIMATE").Clear()
            fcmdCommon.Fill(f_dsCommon, "BUDGETESTIMATE")
            ' FillSchema after Fill applies the mapped schema, including key information from the
            ' source, to the filled table.
            fcmdCommon.FillSchema(f_dsCommon, SchemaType.Mapped, "BUDGETESTIMATE")
            fcmdCommon.Dispose()


        Catch ex As Exception
            ' Errors go to gp_ExceptionHandler. If Fill fails after the Clear, the table is left
            ' empty.
            gp_ExceptionHandler(ex)
        Finally
            ' This Dispose runs on every outcome; on success it follows the Dispose already called
            ' in the Try block.
            If Not fcmdCommon Is Nothing Then
                fcmdCommon.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the form in step with the merge box. In merge mode the free-text new ID box is swapped
    ''' for the CmbMergeID list, which fp_FillSelectedID fills.
    ''' </summary>
    Protected Sub chkMerge_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkMerge.CheckedChanged
        'This turns off Merge capabilities for the following selections since the screens don't work yet.
        If SelectIDtoChange.SelectedValue = "SFS" Or SelectIDtoChange.SelectedValue = "EFS" Or SelectIDtoChange.SelectedValue = "Budget" Or SelectIDtoChange.SelectedValue = "Estimate" Or SelectIDtoChange.SelectedValue = "Client" Or SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Project" Or SelectIDtoChange.SelectedValue = "Vendor" Then
            ' For the listed selections, merge is forced off and the box is disabled, so the
            ' update for those kinds takes the rename path.
            chkMerge.Checked = False
            chkMerge.Enabled = False
        End If
        If chkMerge.Checked = True Then
            ' The label and the controls switch together; imglistNew is hidden in both modes.
            Label3.Text = "Merge To:"
            CmbMergeID.Visible = True
            imglistNew.Visible = False
            txtNewID.Visible = False
            fp_FillSelectedID()
        Else
            Label3.Text = "New ID:"
            CmbMergeID.Visible = False
            imglistNew.Visible = False
            txtNewID.Visible = True
        End If

    End Sub

End Class
