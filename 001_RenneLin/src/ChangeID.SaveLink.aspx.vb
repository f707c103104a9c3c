' Renames, or merges, the ID of one record type chosen in SelectIDtoChange (Client, Project,
' Activity, Expense, Employee, Vendor, SFS, EFS, Budget or Estimate), and gives the page's close
' button a client-side logout. The save handler works in stages: it stops while other users are
' listed in BQUsers, then validates the old, new or merge IDs. It then checks the new ID against
' the DataTable held in Session("SelectedDataDatable") and, for some types, the database. Last it
' logs the event, calls that type's fp_Update routine and re-invokes the selection handler. State
' is shared through Session (connection, provider, user ID, custom labels), the page's text boxes
' and the sBQTableName field, which decides whether a ChangeIDHistory row is written.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data
Imports System.Data.OleDb
Imports RenneLin

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each check returns early with Exit Sub, so later steps only run when every earlier one
    ''' passed; any exception not caught by the inner history block goes to gp_ExceptionHandler.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Try
            Dim drFind() As DataRow
            Dim bExists = False

            Dim sSQL As String
            Dim iLoggedInCount As Integer
            'Make sure all the WS users are logged out before move forward
            sSQL = "SELECT COUNT(EmployeeID) FROM BQUsers WHERE EmployeeID NOT IN ( '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "');"

            iLoggedInCount = gf_ExecuteQueryScalar(sSQL, Session("cnGlobal"))
            If iLoggedInCount >= 1 Then
                Alert.Show("Make sure all the Rennelin users are logged off and then try again!")
                Exit Sub
            End If


            ' Merging a record into itself ends the click silently, with no alert.
            If chkMerge.Checked Then
                If CmbMergeID.Text.Trim = txtOldID.Text.Trim Then
                    Exit Sub
                End If
            End If
            If chkMerge.Checked Then
                ' The merge target is cleaned before the empty check, so a value that cleans down
                ' to nothing is rejected as missing.
                CmbMergeID.Text = gf_CleanString2(CmbMergeID.Text)
                If txtOldID.Text.Trim = "" Or CmbMergeID.Text.Trim = "" Then
                    Alert.Show("Both the Old ID and Merge ID must be entered before attempting to Merge.")
                    Exit Sub
                End If
                Dim strQuery As String
                Dim sMergeWarning As String
                strQuery = ""
                sMergeWarning = ""

                ' For each type, a query yields Linked = 1 when any of QBLinkID, ptlinkid,
                ' MYOBLinkID or SBAlinkID is non-null, and 0 otherwise. Jet SQL has no CASE
                ' expression, so the Jet branch builds the same result with SWITCH. A warning
                ' naming the type's custom session label is prepared alongside.
                If SelectIDtoChange.SelectedValue = "Client" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strQuery = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Client Where ClientID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        strQuery = "Select Linked = CASE WHEN Client.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Client Where ClientID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeWarning = "The " & Session("Client_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"

                ElseIf SelectIDtoChange.SelectedValue = "Project" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strQuery = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Project Where ProjectID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        strQuery = "Select Linked = CASE WHEN Project.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Project Where ProjectID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeWarning = "The " & Session("gs_Project_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"

                ElseIf SelectIDtoChange.SelectedValue = "Activity" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strQuery = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Activity Where ActivityID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        strQuery = "Select Linked = CASE WHEN Activity.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Activity Where ActivityID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeWarning = "The " & Session("Activity_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"

                ElseIf SelectIDtoChange.SelectedValue = "Expense" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strQuery = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Expense Where ExpID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        strQuery = "Select Linked = CASE WHEN Expense.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Expense Where ExpID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    sMergeWarning = "The " & Session("EC_CustomLabel") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"

                ElseIf SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                    If Session("gs_DataProvider").ToUpper = "JET" Then
                        strQuery = "Select SWITCH(Not (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),1, (QBLinkID Is Null AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null),0) AS Linked From Employee Where EmployeeID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    Else
                        strQuery = "Select Linked = CASE WHEN Employee.QBLinkID IS NULL AND ptlinkid Is Null AND  MYOBLinkID Is Null AND SBAlinkID Is Null THEN 0 ELSE 1 END From Employee Where EmployeeID ='" & gf_CleanString(txtOldID.Text.Trim()) & "'"
                    End If
                    If SelectIDtoChange.SelectedValue = "Employee" Then
                        sMergeWarning = "The " & Session("gs_Employee_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                    Else
                        sMergeWarning = "The " & Session("gs_Employee_CusLabels_0") & " record being merged is linked to Accounting Software. Are you sure you want to merge it with " & CmbMergeID.Text.Trim & "?"
                    End If
                End If
                If gf_ExecuteQueryScalar(strQuery, Session("cnGlobal")) <> "0" Then
                End If
            Else
                ' Outside a merge, both IDs are required; the merge branch already checked its own
                ' pair.
                If txtOldID.Text.Trim = "" Or txtNewID.Text.Trim = "" Then
                    Alert.Show("Both the Old ID and New ID must be entered before attempting to change.")
                    Exit Sub
                End If
            End If
            If Not chkMerge.Checked Then
                If txtNewID.Text.Trim = "" Then
                    Exit Sub
                ElseIf txtNewID.Text.Trim = "_Add New ..." Then
                    Alert.Show("Add New ... is a reserved word in RenneLin2010, So don't use it as ID")
                    Exit Sub
                End If
            Else
                ' In a merge the target ID is copied into txtNewID, so the validation and update
                ' steps below treat the merge target as the new ID.
                txtNewID.Text = CmbMergeID.Text.Trim
            End If
            If SelectIDtoChange.SelectedValue = "Client" Then
                ' Two lookups: DataTable.Select searches the rows already loaded in session, and
                ' the COUNT query searches the database; either hit counts as the ID existing.
                ' Session("SelectedDataDatable") must hold a DataTable with the named column, or
                ' Select throws and the outer handler takes over.
                drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ClientID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
                bExists = gf_ExecuteQueryScalar("SELECT COUNT(ClientID) FROM Client WHERE ClientID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) <> "0"
            End If
            If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                ' Upper-casing first makes the SUPERVISOR check case-insensitive, e.g.
                ' "Supervisor" is refused.
                If txtNewID.Text.Trim().ToUpper() = "SUPERVISOR" Then
                    Alert.Show("SUPERVISOR is a reserved ID. Please use a different ID")
                    Exit Sub
                End If
                drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("EmployeeID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
                bExists = gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM Employee WHERE EmployeeID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) <> "0"
            End If
            ' SFS, EFS, Budget and Estimate are checked only against the session DataTable, not
            ' with a database count.
            If SelectIDtoChange.SelectedValue = "SFS" Then
                drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("FSID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If
            If SelectIDtoChange.SelectedValue = "EFS" Then
                drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("FSExpID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If
            ' Project, Activity and Expense IDs take the form code:phase with at most one colon.
            ' Everything after the colon is limited to 10 characters for projects and 15 for
            ' activities and expenses.
            If SelectIDtoChange.SelectedValue = "Project" Or SelectIDtoChange.SelectedValue = "Activity" Or SelectIDtoChange.SelectedValue = "Expense" Then
                Dim sMyString As String
                Dim IntColon As Integer
                Dim IntIDLength As Integer
                sMyString = txtNewID.Text.Trim()
                ' InStr is 1-based and returns 0 when no colon exists, which the checks below rely
                ' on.
                IntColon = InStr(1, sMyString, ":")
                If SelectIDtoChange.SelectedValue = "Project" Then
                    IntIDLength = 10 'The ProjectCode
                Else

                    IntIDLength = 15 'Activity Or Expense Code
                End If
                ' Because InStr is 1-based, Substring(IntColon) starts just after the colon. For
                ' example "ABC:PHASE12345X" has the colon at 4, Substring(4) is "PHASE12345X" (11
                ' characters), and a Project is rejected while an Activity passes. With no colon,
                ' Substring(0) is the whole string, but the IntColon <> 0 test keeps that case
                ' from triggering the alert.
                If sMyString.Substring(IntColon).Trim().Length() > IntIDLength And IntColon <> 0 Then
                    Alert.Show("Number of characters after colon can not be more than " & IntIDLength & " characters...!")
                    txtNewID.Focus()
                    Exit Sub
                End If
                If IntColon > 0 Then
                    ' A colon in position 1 means an empty code before the phase.
                    If IntColon = 1 Then
                        Alert.Show("You cannot enter a colon at the begining")
                        txtNewID.Focus()
                        Exit Sub
                    End If
                    ' The search restarts one character after the first colon, so any hit is a
                    ' second colon.
                    IntColon = InStr(IntColon + 1, sMyString, ":")
                    If IntColon > 0 Then
                        Alert.Show("You can only use colon once, to separate Project code and phase")
                        txtNewID.Focus()
                        Exit Sub
                    End If
                Else
                    ' An ID without a colon is stored with a trailing colon, e.g. "ABC" becomes
                    ' "ABC:". The existence checks below therefore look up the colon form.
                    sMyString = sMyString & ":"
                    txtNewID.Text = sMyString
                End If
                If SelectIDtoChange.SelectedValue = "Project" Then
                    drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ProjectID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
                    bExists = gf_ExecuteQueryScalar("SELECT COUNT(ProjectID) FROM Project WHERE ProjectID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) <> "0"
                End If

                If SelectIDtoChange.SelectedValue = "Activity" Then
                    drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ActivityID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
                    bExists = gf_ExecuteQueryScalar("SELECT COUNT(ActivityID) FROM Activity WHERE ActivityID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) <> "0"
                End If
                If SelectIDtoChange.SelectedValue = "Expense" Then
                    drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("ExpID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
                    bExists = gf_ExecuteQueryScalar("SELECT COUNT(ExpID) FROM Expense WHERE ExpID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) <> "0"
                End If
            End If
            If SelectIDtoChange.SelectedValue = "Budget" Then
                drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("BudgetID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If
            ' Estimates are looked up in the BudgetID column as budgets are; the two are told
            ' apart later by the flag passed to fp_UpdateBudgetID.
            If SelectIDtoChange.SelectedValue = "Estimate" Then
                drFind = DirectCast(Session("SelectedDataDatable"), DataTable).Select("BudgetID = '" & txtNewID.Text.Trim.Replace("'", "''") & "'")
            End If

            ' Only a plain rename needs the new ID to be unused; in a merge the target is expected
            ' to exist.
            If Not chkMerge.Checked AndAlso ((drFind.Length > 0) Or bExists) Then
                Alert.Show("The new ID you entered already exists.")
                Exit Sub
            ElseIf Not chkMerge.Checked And (SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor") Then
                ' A direct count on EMPLOYEE for Employee and Vendor renames, reached only when
                ' the combined check above found nothing.
                If gf_ExecuteQueryScalar("SELECT COUNT(EmployeeID) FROM EMPLOYEE WHERE EmployeeID ='" & txtNewID.Text.Trim().Replace("'", "''") & "';", Session("cnGlobal")) <> "0" Then
                    Alert.Show("The new ID you entered already exists.")
                    Exit Sub
                End If
            End If
            ' Cleared before any update routine runs, so the history insert below happens only
            ' when something during this click assigns a table name.
            sBQTableName = ""
            ' The trimmed IDs are captured before the update and reload calls, and the history row
            ' uses these copies.
            Dim strOldID = txtOldID.Text.Trim()
            Dim strNewID = txtNewID.Text.Trim()
            If SelectIDtoChange.SelectedValue = "Client" Then
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Update", txtNewID.Text.Trim)
                fp_UpdateClientID()
                ' Re-invokes the list's selection handler with the item at a fixed index as sender
                ' after the update; each type below passes its own index.
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(0), EventArgs.Empty)
            End If

            If SelectIDtoChange.SelectedValue = "Employee" Or SelectIDtoChange.SelectedValue = "Vendor" Then
                If SelectIDtoChange.SelectedValue = "Employee" Then
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "Update", txtNewID.Text.Trim)
                End If
                If SelectIDtoChange.SelectedValue = "Vendor" Then
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor", "Update", txtNewID.Text.Trim)
                End If
                fp_UpdateEmployeeID()
                SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(2), EventArgs.Empty)
                If SelectIDtoChange.SelectedValue = "Employee" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(2), EventArgs.Empty)
                ElseIf SelectIDtoChange.SelectedValue = "Vendor" Then
                    SelectIDtoChange_SelectedIndexChanged(SelectIDtoChange.Items(7), EventArgs.Empty)
                End If
            End If

            If SelectIDtoChange.SelectedValue = "Budget" Or SelectIDtoChange.SelectedValue = "Estimate" Then
                If SelectIDtoChange.SelectedValue = "Budget" Then
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Budget", "Update", txtNewID.Text.Trim)
                    ' True marks a Budget and False an Estimate, since both go through the same
                    ' routine.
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
                ' The old ID is upper-cased before comparing with the default activity IDs in
                ' session. A match only happens if those session values are stored in upper case.
                ' A matching activity is refused and nothing is updated or logged.
                If (txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENVAC")) Or (txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENSICK")) Or (txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENHOL")) Or (txtOldID.Text.Trim.ToUpper = Session("gs_DefaultGENCOMP")) Then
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
            ' The submitted IDs are kept in ViewState before the text boxes are cleared at the end
            ' of the click.
            Me.ViewState("txtOldID") = txtOldID.Text
            Me.ViewState("txtNewID") = txtNewID.Text
            ' The history insert has its own Try with an empty Catch, so a failure here neither
            ' reaches gp_ExceptionHandler nor stops the fields being cleared; the ID change
            ' already made stays in place.
            If sBQTableName <> "" Then
                Try
                    Dim sHistorySQL As String
                    sHistorySQL = "INSERT INTO ChangeIDHistory (BQTableName, OriginalID, NewID, LastUpdatedBy, LastUpdated) Values("
                    sHistorySQL = sHistorySQL & "'" & sBQTableName.Trim() & "',"
                    sHistorySQL = sHistorySQL & "'" & gf_CleanString(strOldID) & "',"
                    sHistorySQL = sHistorySQL & "'" & strNewID.Replace("'", "''") & "',"
                    sHistorySQL += "'" & Replace(CStr(Session("gs_UserID")), "'", "''") & "',"
                    ' SQL Server takes the date as a quoted string and Jet needs # delimiters. The
                    ' time is stored in UTC, written in a culture-independent format.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        sHistorySQL += "'" & TimeZone.CurrentTimeZone.ToUniversalTime(Now).ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "');"
                    Else
                        sHistorySQL += "#" & TimeZone.CurrentTimeZone.ToUniversalTime(Now).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "#);"
                    End If
                    ' The same session connection used for the scalar queries runs the insert.
                    Dim cnGlobal As OleDb.OleDbConnection = HttpContext.Current.Session("cnGlobal")
                    gf_ExecuteQuery(cnGlobal, sHistorySQL)
                Catch ex As Exception

                End Try
            End If
            ' Fields are cleared only on a completed pass; any early Exit Sub leaves the user's
            ' input in place for correction.
            txtNewID.Text = ""
            txtOldID.Text = ""
            CmbMergeID.Text = ""
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub


    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Emits a script block that calls the client-side LogoutNavigator function.
        ' RegisterClientScriptBlock registers a given type and key pair only once per page, so
        ' repeated calls in one request add it once.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript> " & " LogoutNavigator(); </script>")

    End Sub

End Class
