Imports RenneLin

Partial Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Click handler for the save image button, which changes or merges one ID of the type chosen
    ''' in SelectIDtoChange. The steps run in a fixed order: the other-users check, the input
    ''' checks, the reserved-ID and colon rules, the existence check, the event log entry, the
    ''' update routine, the list reload and finally the history row. Each failed check shows an
    ''' alert and leaves the sub before anything is logged or updated.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, _
     ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        Try
            Dim isIDExists As Boolean = False
            Dim sSQL As String
            ' Counts BQUsers rows whose EmployeeID differs from the current session user. Single
            ' quotes in the user ID are doubled so the value stays one SQL string literal.
            sSQL = "SELECT COUNT(EmployeeID) FROM BQUsers WHERE EmployeeID NOT IN ( '" & _
                                        Replace(CStr(Session("gs_UserID")), "'", "''") & "');"

            Dim iUserCount As Integer = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            ' A count of one or more means someone else is listed, so the change runs only when
            ' the current user is the only one in BQUsers.
            If iUserCount >= 1 Then
                Alert.Show("Make sure all the Rennelin users are logged off and then try again!")

                Exit Sub
            End If
            If chkMerge.Checked Then
                ' Choosing the old ID itself as the merge target ends the handler silently, with
                ' no alert.
                If CmbMergeID.Text.Trim = txtOldID.Text.Trim Then Exit Sub
            End If

            If chkMerge.Checked Then
                ' The cleaned merge ID is written back into the combo before the blank test, so
                ' both the test and every later use see the cleaned value.
                CmbMergeID.Text = gf_CleanString2(CmbMergeID.Text)

                If txtOldID.Text.Trim = "" Or CmbMergeID.Text.Trim = "" Then
                    Alert.Show("Both the Old ID and Merge ID must be entered before attempting to Merge.")
                    Exit Sub
                End If

                Dim strSQL As String = ""
                Dim strMsg As String = ""
                ' Each branch builds a query that returns 1 when any of the four link columns on
                ' the old record holds a value and 0 when all four are null. Jet uses SWITCH
                ' because Access SQL has no CASE expression.
                If SelectIDtoChange.SelectedValue = "Client" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Client Where ClientID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    Else
                        strSQL = "Select Linked = CASE WHEN Client.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Client Where ClientID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    End If
                    strMsg = "The " & Session("Client_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                ElseIf SelectIDtoChange.SelectedValue = "Project" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Project Where ProjectID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    Else
                        strSQL = "Select Linked = CASE WHEN Project.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Project Where ProjectID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    End If
                    strMsg = "The " & Session("gs_Project_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                ElseIf SelectIDtoChange.SelectedValue = "Activity" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Activity Where ActivityID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    Else
                        strSQL = "Select Linked = CASE WHEN Activity.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Activity Where ActivityID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    End If
                    strMsg = "The " & Session("Activity_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                ElseIf SelectIDtoChange.SelectedValue = "Expense" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Expense Where ExpID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    Else
                        strSQL = "Select Linked = CASE WHEN Expense.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Expense Where ExpID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    End If
                    strMsg = "The " & Session("EC_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                ElseIf SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strSQL = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Employee Where EmployeeID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    Else
                        strSQL = "Select Linked = CASE WHEN Employee.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Employee Where EmployeeID ='" & gf_CleanString(txtOldID.Text.Trim) & "'"
                    End If
                    If SelectIDtoChange.SelectedValue = "Employee" Then
                        strMsg = "The " & Session("gs_Employee_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                    Else
                        strMsg = "The " & Session("gs_Employee_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                    End If
                End If

                If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) <> "0" Then
                End If
            ElseIf txtOldID.Text.Trim = "" Or txtNewID.Text.Trim = "" Then
                Alert.Show("Both the Old ID and New ID must be entered before attempting to change.")
                Exit Sub
            End If

            If Not (chkMerge.Checked) Then


                If txtNewID.Text.Trim = "" Then Exit Sub


                ' Only the exact trimmed text "_Add New ..." is refused here, so that value can
                ' never be saved as a new ID.
                If txtNewID.Text.Trim = "_Add New ..." Then
                    Alert.Show("Add New ... is a reserved word in RenneLin2010, So don't use it as ID")
                    Exit Sub
                End If

            Else



                ' In merge mode the merge target replaces the new ID. The existence checks, update
                ' routines and history row below then all work with the merge target.
                txtNewID.Text = CmbMergeID.Text.Trim


            End If

            ' drSelect holds the matches found in the cached DataTable kept in
            ' Session("SelectedDataDatable"). isIDExists holds the database count test. SFS, EFS,
            ' Budget and Estimate set only drSelect.
            Dim drSelect() As DataRow
            If SelectIDtoChange.SelectedValue = "Client" Then
                ' DataTable.Select takes a filter expression, so the ID is wrapped in single
                ' quotes with any embedded quotes doubled, the same as in the SQL.
                drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ClientID = '" & _
                       txtNewID.Text.Trim.Replace("'", "''") & "'")
                isIDExists = gf_ExecuteQueryScalar("SELECT COUNT(ClientID) FROM Client WHERE ClientID ='" & _
                            txtNewID.Text.Trim.Replace("'", "''") + "';", Session("cnGlobal")) <> "0"


            End If
            If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then


                ' The ID is upper-cased before the test, so "supervisor" or "Supervisor" is
                ' refused as well.
                If txtNewID.Text.Trim.ToUpper = "SUPERVISOR" Then
                    Alert.Show("SUPERVISOR is a reserved ID. Please use a different ID")
                    Exit Sub
                End If
                drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("EmployeeID = '" & _
                       txtNewID.Text.Trim.Replace("'", "''") & "'")
                isIDExists = gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID ='" & _
                        txtNewID.Text.Trim.Replace("'", "''") + "';", Session("cnGlobal")) <> "0"

            End If
            If SelectIDtoChange.SelectedValue = "SFS" Then
                drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("FSID = '" & _
                       txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If
            If SelectIDtoChange.SelectedValue = "EFS" Then
                drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("FSExpID = '" & _
                       txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If
            If SelectIDtoChange.SelectedValue = "Project" Or _
            SelectIDtoChange.SelectedValue = "Activity" Or _
            SelectIDtoChange.SelectedValue = "Expense" Then
                Dim strTemp As String = txtNewID.Text.Trim
                Dim iColonPos As Integer
                Dim iMaxCharsAfterColon As Integer
                ' InStr is 1-based and returns 0 when the text has no colon.
                iColonPos = InStr(1, strTemp, ":")
                If SelectIDtoChange.SelectedValue = "Project" Then
                    ' Only the part after the colon is limited. It may hold up to 10 characters
                    ' for a Project and up to 15 for an Activity or an Expense.
                    iMaxCharsAfterColon = 10
                Else
                    iMaxCharsAfterColon = 15
                End If
                ' Because InStr is 1-based, Substring(iColonPos) starts just after the colon.
                ' Example: "ABC:PHASE1" has its colon at 4, and Substring(4) is "PHASE1", 6
                ' characters, within the Project limit of 10. With no colon the iColonPos <> 0
                ' term makes the whole test false. A trailing colon, as in "ABC:", gives an empty
                ' tail of length 0.
                If strTemp.Substring(iColonPos).Trim.Length > iMaxCharsAfterColon And iColonPos <> 0 Then
                    Alert.Show("Number of characters after colon can not be more than " & iMaxCharsAfterColon & " characters...!")
                    txtNewID.Focus()
                    Exit Sub
                End If
                If iColonPos > 0 Then
                    ' A colon in position 1 would leave nothing before the separator, so it is
                    ' refused.
                    If iColonPos = 1 Then
                        Alert.Show("You cannot enter a colon at the begining")
                        txtNewID.Focus()
                        Exit Sub
                    End If
                    ' The search restarts one character after the first colon, so finding any
                    ' second colon rejects the ID.
                    iColonPos = InStr(iColonPos + 1, strTemp, ":")
                    If iColonPos > 0 Then
                        Alert.Show("You can only use colon once, to separate Project code and phase")
                        txtNewID.Focus()
                        Exit Sub
                    End If
                Else
                    ' An ID with no colon gets one appended, and the box is updated too. For
                    ' example "ABC" is checked, updated and logged as "ABC:".
                    strTemp = strTemp & ":"
                    txtNewID.Text = strTemp

                End If
                ' This lookup runs after the colon is appended, so it searches for the final form
                ' of the ID, such as "ABC:".
                If SelectIDtoChange.SelectedValue = "Project" Then


                    drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ProjectID = '" & _
                           txtNewID.Text.Trim.Replace("'", "''") & "'")
                    isIDExists = gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ProjectID ='" & _
                               txtNewID.Text.Trim.Replace("'", "''") + "';", Session("cnGlobal")) <> "0"

                End If
                If SelectIDtoChange.SelectedValue = "Activity" Then


                    drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ActivityID = '" & _
                           txtNewID.Text.Trim.Replace("'", "''") & "'")
                    isIDExists = gf_ExecuteQueryScalar("SELECT COUNT(ActivityID) FROM Activity WHERE ActivityID ='" & _
                        txtNewID.Text.Trim.Replace("'", "''") + "';", Session("cnGlobal")) <> "0"

                End If
                If SelectIDtoChange.SelectedValue = "Expense" Then


                    drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ExpID = '" & _
                           txtNewID.Text.Trim.Replace("'", "''") & "'")
                    isIDExists = gf_ExecuteQueryScalar("SELECT COUNT(ExpID) FROM Expense WHERE ExpID ='" & _
                    txtNewID.Text.Trim.Replace("'", "''") + "';", Session("cnGlobal")) <> "0"

                End If
            End If
            If SelectIDtoChange.SelectedValue = "Budget" Then
                drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("BudgetID = '" & _
                       txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If
            If SelectIDtoChange.SelectedValue = "Estimate" Then
                ' Estimates are looked up by the BudgetID column, the same column used for
                ' budgets.
                drSelect = DirectCast(Session("SelectedDataDatable"), DataTable).Select("BudgetID = '" & _
                       txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If

            ' The duplicate check applies only to a plain change. A merge target is expected to
            ' exist already, so a match does not stop a merge.
            If Not (chkMerge.Checked) Then
                If drSelect.Length > 0 Or isIDExists Then
                    Alert.Show("The new ID you entered already exists.")
                    Exit Sub
                End If
                If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                    If gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM EMPLOYEE WHERE EmployeeID ='" & _
                        txtNewID.Text.Trim.Replace("'", "''") + "';", Session("cnGlobal")) <> "0" Then
                        Alert.Show("The new ID you entered already exists.")
                        Exit Sub
                    End If
                End If
            End If

            ' The history insert near the end runs only if this is non-empty once the update calls
            ' have finished.
            sBQTableName = ""


            ' The trimmed IDs are captured before the update and reload calls. The history row
            ' therefore records the values checked above, even if those calls change the text
            ' boxes.
            Dim sOldID As String = Me.txtOldID.Text.Trim
            Dim sNewID As String = Me.txtNewID.Text.Trim
            If SelectIDtoChange.SelectedValue = "Client" Then
                ' The event log entry is written before the update, so it is recorded even when
                ' the update throws.
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Update", txtNewID.Text.Trim)
                fp_UpdateClientID()
                ' The index passed must match the radio list order. The branches pair the types
                ' with these indexes: 0 Client, 1 Activity, 2 Employee, 3 SFS, 4 Budget, 5
                ' Project, 6 Expense, 7 Vendor, 8 EFS, 9 Estimate.
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(0), EventArgs.Empty)

            End If
            If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                If SelectIDtoChange.SelectedValue = "Employee" Then
                    ' Employee and Vendor share fp_UpdateEmployeeID. Only the event log category
                    ' tells the two apart.
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "Update", txtNewID.Text.Trim)
                End If
                If SelectIDtoChange.SelectedValue = "Vendor" Then
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Update", txtNewID.Text.Trim)
                End If

                fp_UpdateEmployeeID()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(2), EventArgs.Empty)

                ' The final reload uses item 7 for a vendor, so the list ends up showing the
                ' vendor entries after a vendor change.
                If SelectIDtoChange.SelectedValue = "Employee" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(2), EventArgs.Empty)
                ElseIf SelectIDtoChange.SelectedValue = "Vendor" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(7), EventArgs.Empty)
                End If
            End If


            If SelectIDtoChange.SelectedValue = "Budget" Or SelectIDtoChange.SelectedValue = "Estimate" Then
                If SelectIDtoChange.SelectedValue = "Budget" Then
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "Update", txtNewID.Text.Trim)
                    ' The one budget routine serves both types. It is passed True for a Budget and
                    ' False for an Estimate.
                    fp_UpdateBudgetID(True)
                End If
                If SelectIDtoChange.SelectedValue = "Estimate" Then
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Estimate", "Update", txtNewID.Text.Trim)
                    fp_UpdateBudgetID(False)
                End If
                If SelectIDtoChange.SelectedValue = "Budget" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(4), EventArgs.Empty)
                End If
                If SelectIDtoChange.SelectedValue = "Estimate" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(9), EventArgs.Empty)
                End If
            End If

            If SelectIDtoChange.SelectedValue = "Project" Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Project", "Update", txtNewID.Text.Trim)
                fp_UpdateProjectID()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(5), EventArgs.Empty)
            End If
            If SelectIDtoChange.SelectedValue = "Activity" Then
                ' The old ID is upper-cased before it is compared with the four session values, so
                ' a match happens only where the session value is itself upper-case. A matching ID
                ' gets the alert and is not logged, updated or reloaded. Control still goes on to
                ' the ViewState step and the box clearing below.
                If txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENVAC") Or _
                    txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENSICK") Or _
                    txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENHOL") Or _
                    txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENCOMP") Then
                    Alert.Show(txtOldID.Text.Trim.ToUpper & " is reserved ActivityID. You cannot change it.")
                Else
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Activity", "Update", txtNewID.Text.Trim)
                    fp_UpdateActivityID()
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(1), EventArgs.Empty)
                End If
            End If
            If SelectIDtoChange.SelectedValue = "Expense" Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Expense", "Update", txtNewID.Text.Trim)
                fp_UpdateExpenseID()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(6), EventArgs.Empty)
            End If
            If SelectIDtoChange.SelectedValue = "SFS" Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "SFS", "Update", txtNewID.Text.Trim)
                fp_UpdateSFS()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(3), EventArgs.Empty)
            End If


            If SelectIDtoChange.SelectedValue = "EFS" Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "EFS", "Update", txtNewID.Text.Trim)
                fp_UpdateEFS()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(8), EventArgs.Empty)
            End If

            ' The entered IDs are kept in ViewState before the boxes are cleared further down.
            ViewState("txtOldID") = Me.txtOldID.Text
            ViewState("txtNewID") = Me.txtNewID.Text

            If sBQTableName <> "" Then
                ' Any failure while building or running the history insert is caught and ignored.
                ' The ID change already made stays in place, and no message is shown.
                Try
                    Dim sChangeIDText As String = "INSERT INTO ChangeIDHistory (BQTableName, OriginalID, NewID, LastUpdatedBy, LastUpdated) Values("
                    sChangeIDText &= "'" & sBQTableName.Trim & "',"
                    ' The old ID goes through gf_CleanString, the same call used in the link
                    ' queries. The new ID and the user ID only have their quotes doubled.
                    sChangeIDText &= "'" & gf_CleanString(sOldID) & "',"
                    sChangeIDText &= "'" & sNewID.Replace("'", "''") & "',"
                    sChangeIDText &= "'" & Replace(CStr(Session("gs_UserID")), "'", "''") & "',"
                    ' SQL Server takes the date as a quoted ISO-style string, while Jet needs #
                    ' delimiters in month/day/year order. Both forms use UTC and the invariant
                    ' culture, so the server's regional settings do not change the text.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        sChangeIDText &= "'" & TimeZone.CurrentTimeZone.ToUniversalTime(Now).ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "');"
                    Else
                        sChangeIDText &= "#" & TimeZone.CurrentTimeZone.ToUniversalTime(Now).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#);"
                    End If

                    ' The shared connection stored in the session is cast to an OleDbConnection
                    ' for gf_ExecuteQuery.
                    gf_ExecuteQuery(CType(System.Web.HttpContext.Current.Session("cnGlobal"), System.Data.OleDb.OleDbConnection), sChangeIDText)
                Catch ex As Exception
                End Try
            End If
            ' The boxes are cleared only when the handler reaches this point without an exception.
            ' That includes the case where the reserved-activity alert was shown.
            txtNewID.Text = ""
            txtOldID.Text = ""
            CmbMergeID.Text = ""

        Catch ex As Exception
            ' Any exception outside the history block is passed to gp_ExceptionHandler. In that
            ' case the text boxes keep what the user entered.
            gp_ExceptionHandler(ex)
        End Try

    End Sub


End Class
