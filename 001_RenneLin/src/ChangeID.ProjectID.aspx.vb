Imports System.Data.OleDb
Imports System.Web

Partial Public Class ChangeID
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Rewrites the old ID to the new one inside the Query table's column groups Q3 to Q6. Each
    ''' group has a field text (QnField), a list of values (QnFrom) and a single value (QnTo). A row
    ''' is picked when the group's field text ends with "." plus the field name plus "}", or with
    ''' the caption from ff_ReturnID. For example, ".ProjectID}" or "Project ID" both match for the
    ''' field name "ProjectID". Each group goes through the same steps: fill, edit the rows in
    ''' memory, write them back through the adapter, then clear the table.
    ''' </summary>
    Public Sub fs_UpdateQueryTable(ByVal ls_Filed As String, ByVal ls_OldID As String, ByVal ls_NewID As String)
        Try
            Dim ls_SQL As String
            Dim ldg_Query As OleDbDataAdapter
            Dim lds_Query As DataSet
            Dim ls_Link As String
            Dim lbr_CBuilder As OleDbCommandBuilder


            ' This first select can never return a row. It only creates the adapter with a
            ' connection and a SelectCommand, whose text is replaced before every fill.
            ls_SQL = ""
            ls_SQL = "SELECT QueryID, Q3Field as qField, Q3From as qFrom, Q3To as qTo FROM Query " & _
                     "Where 1=2"

            ldg_Query = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            lds_Query = New DataSet
            ' ls_Link is set again for each row before it is used, so this starting value never
            ' decides a row's separator.
            ls_Link = Chr(254)

            ' Each group's columns are aliased to qField, qFrom and qTo so that the same
            ' row-editing code serves all four groups. QueryID is kept in the select so that each
            ' edited row can be located when it is written back.
            ls_SQL = "SELECT QueryID, Q3Field as qField, Q3From as qFrom, Q3To as qTo, IsLegacy FROM Query " & _
                   "Where Q3Field Like '%." & ls_Filed & "}' OR Q3Field Like '%" & ff_ReturnID(ls_Filed) & "'"

            ldg_Query.SelectCommand.CommandText = ls_SQL
            ldg_Query.Fill(lds_Query, "Query")
            ' The command builder gives ldg_Query the UPDATE command that the later Update call
            ' uses for edited rows.
            lbr_CBuilder = New OleDbCommandBuilder(ldg_Query)

            For Each lDRow_Temp As DataRow In lds_Query.Tables("Query").Rows
                ' Rows with IsLegacy "0" separate list items with Chr(254); all other rows use
                ' commas.
                If lDRow_Temp.Item("IsLegacy") = "0" Then
                    ls_Link = Chr(254)
                Else
                    ls_Link = ","
                End If
                ' Only whole items are replaced. A separator is first appended so that the last
                ' item also ends with one. The first item is then matched after its leading "^"
                ' and the others between two separators, and LSet to length minus one cuts the
                ' extra separator off again. Example for a legacy row "^A,B,A2" with old "A" and
                ' new "X": it becomes "^A,B,A2,", then "^X,B,A2,", then "^X,B,A2". "A2" stays
                ' because it is not a whole match.
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom") & ls_Link
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace("^" & ls_OldID & ls_Link, "^" & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace(ls_Link & ls_OldID & ls_Link, ls_Link & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = Microsoft.VisualBasic.LSet(lDRow_Temp.Item("qFrom").ToString, Len(lDRow_Temp.Item("qFrom").ToString) - 1)
                ' qTo holds a single value, so it is replaced only when it equals the old ID
                ' exactly.
                If lDRow_Temp.Item("qTo").ToString = ls_OldID Then lDRow_Temp.Item("qTo") = ls_NewID
            Next
            ' This group's changes are saved before the table is cleared. A pass that edits no row
            ' leads to no writes.
            ldg_Query.Update(lds_Query.Tables("Query"))
            ' Clear removes the rows but keeps the columns. The next fill reuses them, because
            ' every group uses the same aliases.
            lds_Query.Tables("Query").Clear()
            ' Groups Q4, Q5 and Q6 repeat the Q3 steps exactly; only the selected column names
            ' differ.
            ls_SQL = "SELECT QueryID, Q4Field as qField, Q4From as qFrom, Q4To as qTo, IsLegacy FROM Query " & _
                   "Where Q4Field Like '%." & ls_Filed & "}' OR Q4Field Like '%" & ff_ReturnID(ls_Filed) & "'"

            ldg_Query.SelectCommand.CommandText = ls_SQL
            ldg_Query.Fill(lds_Query, "Query")
            lbr_CBuilder = New OleDbCommandBuilder(ldg_Query)

            For Each lDRow_Temp As DataRow In lds_Query.Tables("Query").Rows
                If lDRow_Temp.Item("IsLegacy") = "0" Then
                    ls_Link = Chr(254)
                Else
                    ls_Link = ","
                End If
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom") & ls_Link
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace("^" & ls_OldID & ls_Link, "^" & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace(ls_Link & ls_OldID & ls_Link, ls_Link & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = Microsoft.VisualBasic.LSet(lDRow_Temp.Item("qFrom").ToString, Len(lDRow_Temp.Item("qFrom").ToString) - 1)
                If lDRow_Temp.Item("qTo").ToString = ls_OldID Then lDRow_Temp.Item("qTo") = ls_NewID

            Next

            ldg_Query.Update(lds_Query.Tables("Query"))
            lds_Query.Tables("Query").Clear()

            ls_SQL = "SELECT QueryID, Q5Field as qField, Q5From as qFrom, Q5To as qTo, IsLegacy FROM Query " & _
                   "Where Q5Field Like '%." & ls_Filed & "}' OR Q5Field Like '%" & ff_ReturnID(ls_Filed) & "'"

            ldg_Query.SelectCommand.CommandText = ls_SQL
            ldg_Query.Fill(lds_Query, "Query")
            lbr_CBuilder = New OleDbCommandBuilder(ldg_Query)

            For Each lDRow_Temp As DataRow In lds_Query.Tables("Query").Rows
                If lDRow_Temp.Item("IsLegacy") = "0" Then
                    ls_Link = Chr(254)
                Else
                    ls_Link = ","
                End If
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom") & ls_Link
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace("^" & ls_OldID & ls_Link, "^" & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace(ls_Link & ls_OldID & ls_Link, ls_Link & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = Microsoft.VisualBasic.LSet(lDRow_Temp.Item("qFrom").ToString, Len(lDRow_Temp.Item("qFrom").ToString) - 1)
                If lDRow_Temp.Item("qTo").ToString = ls_OldID Then lDRow_Temp.Item("qTo") = ls_NewID

            Next
            ldg_Query.Update(lds_Query.Tables("Query"))
            lds_Query.Tables("Query").Clear()

            ls_SQL = "SELECT QueryID, Q6Field as qField, Q6From as qFrom, Q6To as qTo, IsLegacy FROM Query " & _
                   "Where Q6Field Like '%." & ls_Filed & "}' OR Q6Field Like '%" & ff_ReturnID(ls_Filed) & "'"

            ldg_Query.SelectCommand.CommandText = ls_SQL
            ldg_Query.Fill(lds_Query, "Query")
            lbr_CBuilder = New OleDbCommandBuilder(ldg_Query)

            For Each lDRow_Temp As DataRow In lds_Query.Tables("Query").Rows
                If lDRow_Temp.Item("IsLegacy") = "0" Then
                    ls_Link = Chr(254)
                Else
                    ls_Link = ","
                End If
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom") & ls_Link
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace("^" & ls_OldID & ls_Link, "^" & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = lDRow_Temp.Item("qFrom").ToString.Replace(ls_Link & ls_OldID & ls_Link, ls_Link & ls_NewID & ls_Link)
                lDRow_Temp.Item("qFrom") = Microsoft.VisualBasic.LSet(lDRow_Temp.Item("qFrom").ToString, Len(lDRow_Temp.Item("qFrom").ToString) - 1)
                If lDRow_Temp.Item("qTo").ToString = ls_OldID Then lDRow_Temp.Item("qTo") = ls_NewID

            Next
            ' The last group is saved without clearing, since the DataSet is not used after this.
            ldg_Query.Update(lds_Query.Tables("Query"))

        Catch ex As Exception
            ' Rethrows with the original stack so that the calling routine's handler deals with
            ' it. Groups already saved by earlier Update calls are not undone here.
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Renames a project ID wherever it is referenced, or, with chkMerge checked, folds the old
    ''' project into an existing one. It then fixes the saved query rows through fs_UpdateQueryTable
    ''' under "ProjectID".
    ''' </summary>
    Private Sub fp_UpdateProjectID()
        Dim ls_ID As String
        Dim ls_SQL As String = ""
        Dim ldcn_Global As OleDbConnection
        Try

            ' Only a rename touches the old Project row itself. The new ID is split at its first
            ' colon into ProjectCode and ProjectPhase. For example, "ABC:01" has length 6 with the
            ' colon at position 4, giving the code "ABC" and the phase Right(ID, 6 - 4 = 2) =
            ' "01". An ID without a colon leaves both fields unchanged.
            If chkMerge.Checked = False Then
                ls_ID = txtNewID.Text.Trim
                Dim ll_Len As Integer = ls_ID.Length
                Dim ll_Colon As Integer
                Dim ls_ProjectPhase As String
                Dim ls_ProjectCode As String

                ll_Colon = InStr(1, ls_ID, ":")
                ' This branch handles a colon anywhere but last; a colon at position 1 gives an
                ' empty code. Each part may have at most 54 characters. A longer part shows an
                ' alert and leaves before any statement has run.
                If (ll_Colon <> 0 And ll_Colon <> ll_Len) Then
                    ls_ProjectCode = Left(ls_ID, ll_Colon - 1) & ""
                    ls_ProjectPhase = Right(ls_ID, ll_Len - ll_Colon) & ""
                    If ls_ProjectCode.Length > 54 Then
                        Alert.Show(("Text to the left of the colon cannot be more than 54 characters"))
                        txtNewID.Focus()
                        Exit Sub
                    ElseIf ls_ProjectPhase.Length > 54 Then
                        Alert.Show(("Text to the right of the colon cannot be more than 54 characters"))
                        txtNewID.Focus()
                        Exit Sub
                    End If

                    ' Code and phase are written while the row still carries the old ProjectID, so
                    ' this step must come before the ProjectID rename below.
                    ls_SQL = "UPDATE Project "
                    ls_SQL = ls_SQL & "SET ProjectCode = '" & gf_CleanString(ls_ProjectCode) & "', "
                    ls_SQL = ls_SQL & "ProjectPhase = '" & gf_CleanString(ls_ProjectPhase) & "' "
                    ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                    ldcn_Global = HttpContext.Current.Session("cnGlobal")
                    gf_ExecuteQuery(ldcn_Global, ls_SQL)

                End If
                ' A colon as the last character, as in "ABC:", gives the code "ABC" and stores the
                ' phase as Null. Only the code length is checked in this case.
                If (ll_Colon <> 0 And ll_Colon = ll_Len) Then
                    ls_ProjectCode = Left(ls_ID, ll_Colon - 1)
                    ls_ProjectPhase = Right(ls_ID, ll_Len - ll_Colon)
                    If (Len(ls_ProjectCode) > 54) Then
                        Alert.Show(("Text to the left of the colon cannot be more than 54 letter"))
                        txtNewID.Focus()
                        Exit Sub
                    End If
                    ls_SQL = "UPDATE Project "
                    ls_SQL = ls_SQL & "SET ProjectCode = '" & gf_CleanString(ls_ProjectCode) & "', "
                    ls_SQL = ls_SQL & "ProjectPhase = Null "
                    ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

                    ldcn_Global = HttpContext.Current.Session("cnGlobal")
                    gf_ExecuteQuery(ldcn_Global, ls_SQL)
                End If
                ' The Project row is renamed first. Then child projects whose ParentProjectID held
                ' the old ID are pointed at the new one.
                ls_SQL = "UPDATE Project "
                ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                ldcn_Global = HttpContext.Current.Session("cnGlobal")
                gf_ExecuteQuery(ldcn_Global, ls_SQL)

                ' sBQTableName is set here; nothing in this method reads it back.
                sBQTableName = "Project"
                ls_SQL = "UPDATE Project "
                ls_SQL = ls_SQL & "SET ParentProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                ls_SQL = ls_SQL & "WHERE ParentProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
                ldcn_Global = HttpContext.Current.Session("cnGlobal")
                gf_ExecuteQuery(ldcn_Global, ls_SQL)

            End If

            ' From here on, the statements run for both rename and merge, moving each reference
            ' column from the old project ID to the new one. Each statement fetches the connection
            ' from the session again before it runs.
            ls_SQL = "UPDATE billingscheduledetail "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE expenselog "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)


            ls_SQL = "UPDATE ProjectGroupDetail "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)


            ls_SQL = "UPDATE TimeEntry "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE TransactionTable "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE ProjectControl "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE ProjectJournal "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE EmployeeProjectData "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)


            ' In EmployeeControl the project ID sits in ControlID. Only rows with ControlType 1
            ' are changed, so rows of other types that hold the same text stay as they are.
            ls_SQL = "UPDATE EmployeeControl "
            ls_SQL = ls_SQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "' "
            ls_SQL = ls_SQL & "AND (ControlType = 1);"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE PurchaseOrder "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE PurchaseOrderDetail "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE RetainerHistory "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE TransactionArchive "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ls_SQL = "UPDATE QBProjectAccounts "
            ls_SQL = ls_SQL & "SET ProjectID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ' Only attachment rows whose EntryType is Project are moved. An employee or vendor
            ' with the same ID text keeps its files.
            ls_SQL = "UPDATE LinkedFiles "
            ls_SQL = ls_SQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            ls_SQL = ls_SQL & "WHERE (LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') "
            ls_SQL = ls_SQL & "AND (EntryType = " & FileAttachmentEntryType.Project & ");"
            ldcn_Global = HttpContext.Current.Session("cnGlobal")
            gf_ExecuteQuery(ldcn_Global, ls_SQL)

            ' In a merge, the old Project row is deleted after all the references above point to
            ' the new ID. The new project's row, code and phase stay as they were, and the colon
            ' checks above are skipped.
            If chkMerge.Checked = True Then
                ls_SQL = "DELETE FROM Project "
                ls_SQL = ls_SQL & "WHERE ProjectID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

                ldcn_Global = HttpContext.Current.Session("cnGlobal")
                gf_ExecuteQuery(ldcn_Global, ls_SQL)
            End If
            ' As in the employee routine, the old ID is passed through gf_CleanString and the new
            ' ID is only trimmed.
            fs_UpdateQueryTable("ProjectID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))


            Alert.Show(Session("gs_Project_CusLabels_0") & " ID has been changed successfully.")
        Catch e As Exception
            ' Reached on any failure, including one rethrown by fs_UpdateQueryTable; the success
            ' alert is then not shown.
            gp_ExceptionHandler(e)
        Finally

        End Try
    End Sub
End Class
