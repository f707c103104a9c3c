#Region "Imports..."
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region

Partial Class ChangeID
	Inherits System.Web.UI.Page

	''' <summary>
	''' Registers a client script block that calls LogoutNavigator() in the browser when the
	''' response loads.
	''' </summary>
	Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
		Page.ClientScript.RegisterClientScriptBlock(GetType(ChangeID), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
	End Sub
	''' <summary>
	''' Renames a client ID in Client and in each table that holds ClientID. When chkMerge is
	''' checked, it instead moves those tables to the target ID and then deletes the old Client row.
	''' The return value of gf_ExecuteQuery is not checked here, so only an exception ends the
	''' sequence early, and later statements are then skipped.
	''' </summary>
	Private Sub fp_UpdateClientID()
		'------------------------------------------------------------------------
		' UPDATES CLIENT RECORDS WITH NEW CLIENT ID
		'------------------------------------------------------------------------
		Dim sSQL As String = ""

		Try
			If chkMerge.Checked = False Then
				'----------------------------------------
				' Update Client Table
				'----------------------------------------
				sSQL = "UPDATE Client "
				' On the rename path, the Client row gets the new key first, and sBQTableName
				' records the table.
				sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
				sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"

				Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
				sBQTableName = "Client"
			End If

			'----------------------------------------
			' UPDATE ClientContact TABLE
			'----------------------------------------
			sSQL = "UPDATE ClientContact "
			' From here on, every statement runs on both paths, moving rows from the old ClientID
			' to the new one table by table.
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE ClientGroupDetail TABLE
			'----------------------------------------
			sSQL = "UPDATE ClientGroupDetail "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)


			'----------------------------------------
			' UPDATE Payment TABLE
			'----------------------------------------
			sSQL = "UPDATE Payment "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)



			'----------------------------------------
			' UPDATE TransactionTable TABLE
			'----------------------------------------
			sSQL = "UPDATE TransactionTable "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
			'----------------------------------------
			' UPDATE Project TABLE
			'----------------------------------------
			sSQL = "UPDATE Project "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			' Projects move to the new client ID, so the old client's projects follow a merge.
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE PurchaseOrder TABLE
			'----------------------------------------
			sSQL = "UPDATE PurchaseOrder "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE PurchaseOrderDetail TABLE
			'----------------------------------------
			sSQL = "UPDATE PurchaseOrderDetail "
			' PurchaseOrderDetail carries its own ClientID, which is updated separately from the
			' PurchaseOrder header above.
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE TransactionArchive TABLE
			'----------------------------------------
			sSQL = "UPDATE TransactionArchive "
			' The archive tables are updated along with the live ones, so archived transactions
			' and payments also follow the new ID.
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE RetainerHistory TABLE
			'----------------------------------------
			sSQL = "UPDATE RetainerHistory "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE PaymentArchive TABLE
			'----------------------------------------
			sSQL = "UPDATE PaymentArchive "
			sSQL = sSQL & "SET ClientID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			sSQL = "UPDATE LinkedFiles "
			' LinkedFiles stores record IDs of several kinds in LinkedRecordID. The EntryType
			' filter limits the change to rows of the ControlHoursChecker.EnumLFEntryType.EnmCI
			' entry type.
			sSQL = sSQL & "SET LinkedRecordID = '" & ControlHoursChecker.gf_CleanString(Trim(txtNewID.Text)) & "' "
			sSQL = sSQL & "WHERE (LinkedRecordID = '" & ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)) & "') "
			' The & operator turns the enum member into its numeric value within the SQL text.
			sSQL = sSQL & "AND (EntryType = " & ControlHoursChecker.EnumLFEntryType.EnmCI & ");"

			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)


			If chkMerge.Checked = True Then
				' The old Client row is removed only after the dependent tables have been moved to
				' the merge target.
				sSQL = "DELETE FROM Client "
				sSQL = sSQL & "WHERE ClientID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
				Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
			End If

			' Runs on both paths, passing the ClientID column name with the old and new IDs to
			' fs_UpdateQueryTable.
			Call fs_UpdateQueryTable("ClientID", ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))
			Alert.Show(Session("Client_CustomLabel") & " ID has been changed successfully.")

		Catch excp As Exception
			' Unlike the activity and expense methods, no alert is shown here; the exception goes
			' only to gp_ExceptionHandler.
			Call ControlHoursChecker.gp_ExceptionHandler(excp)
		Finally
		End Try

	End Sub
	''' <summary>
	''' Renames a service fee schedule ID in FeeSchedule, and in FeeScheduleDetail, Budget and
	''' Project. There is no merge branch, and chkMerge_CheckedChanged forces merge off for the
	''' "SFS" selection.
	''' </summary>
	Private Sub fp_UpdateSFS()
		'------------------------------------------------------------------------
		' UPDATES SERVICE FEE SCHEDULE ID
		'------------------------------------------------------------------------
		Dim sSQL As String = ""

		Try

			'----------------------------------------
			' Update FeeSchedule Table
			'----------------------------------------
			sSQL = "UPDATE FeeSchedule "
			' The FeeSchedule row is renamed before the tables that refer to it, and sBQTableName
			' is set to that table.
			sSQL = sSQL & "SET FSID= '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE FSID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
			sBQTableName = "FeeSchedule"

			'----------------------------------------
			' UPDATE FeeScheduleDetail TABLE
			'----------------------------------------
			sSQL = "UPDATE FeeScheduleDetail "
			sSQL = sSQL & "SET FSID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE fsid = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE Budget 
			'----------------------------------------
			sSQL = "UPDATE Budget "
			' Budgets and projects both hold an FSID, so both are moved to stay on the renamed
			' schedule.
			sSQL = sSQL & "SET FSID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE FSID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE Project TABLE
			'----------------------------------------
			sSQL = "UPDATE Project "
			sSQL = sSQL & "SET FSID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE FSID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			' fs_UpdateQueryTable receives the FSID column name with the old and new IDs.
			Call fs_UpdateQueryTable("FSID", ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))

			Alert.Show("Service Fee Schedule ID has been changed successfully.")

		Catch excp As Exception
			Call ControlHoursChecker.gp_ExceptionHandler(excp)
		Finally
		End Try

	End Sub
	''' <summary>
	''' Expense fee schedule counterpart of fp_UpdateSFS, keyed by FSExpID across FeeScheduleExp,
	''' FeeScheduleDetailExp, Budget and Project. It also has no merge branch, and "EFS" is among
	''' the selections for which merge is forced off.
	''' </summary>
	Private Sub fp_UpdateEFS()
		'------------------------------------------------------------------------
		' UPDATES EXPENSE FEE SCHEDULE ID
		'------------------------------------------------------------------------
		Dim sSQL As String = ""

		Try

			'----------------------------------------
			' Update FeeScheduleExp Table
			'----------------------------------------
			sSQL = "UPDATE FeeScheduleExp "
			sSQL = sSQL & "SET FSExpID= '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "'"
			sSQL = sSQL & "WHERE FSExpID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			' Return values are not checked; only an exception ends the sequence and reaches
			' gp_ExceptionHandler.
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
			sBQTableName = "FeeScheduleExp"

			'----------------------------------------
			' UPDATE FeeScheduleDetailExp TABLE
			'----------------------------------------
			sSQL = "UPDATE FeeScheduleDetailExp "
			sSQL = sSQL & "SET FSExpID= '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE FSExpID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE Budget TABLE
			'----------------------------------------
			sSQL = "UPDATE Budget "
			sSQL = sSQL & "SET FSExpID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE FSExpID = '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE Project TABLE
			'----------------------------------------
			sSQL = "UPDATE Project "
			sSQL = sSQL & "SET FSExpID = '" & ControlHoursChecker.gf_CleanString(txtNewID.Text.Trim) & "' "
			sSQL = sSQL & "WHERE FSExpID= '" & ControlHoursChecker.gf_CleanString(txtOldID.Text.Trim) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			Call fs_UpdateQueryTable("FSExpID", ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))

			Alert.Show("Expense Fee Schedule ID has been changed successfully.")

		Catch excp As Exception
			Call ControlHoursChecker.gp_ExceptionHandler(excp)
		Finally
		End Try

	End Sub
	''' <summary>
	''' Renames a Budget ID, with blnBudget choosing between two cases. The budget case also moves
	''' Project.BudgetID and uses the budget label; the estimate case leaves Project alone and uses
	''' the estimate label. Both cases share the Budget, BudgetActivity and BudgetExpense updates.
	''' </summary>
	Private Sub fp_UpdateBudgetID(ByVal blnBudget As Boolean)
		'------------------------------------------------------------------------
		' UPDATES ENGAGEMENT/ENGAGEMENT RECORDS WITH NEW Engagement ID
		'------------------------------------------------------------------------
		Dim sSQL As String = ""

		Try
			' On the rename path the Budget row is rekeyed first. In merge mode it is left in
			' place and deleted at the end.
			If chkMerge.Checked = False Then
				'----------------------------------------
				' Update ENGAGEMENT Table
				'----------------------------------------
				sSQL = "UPDATE Budget "
				sSQL = sSQL & "SET BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtNewID.Text)) & "' "
				sSQL = sSQL & "WHERE BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)) & "';"

				Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
				sBQTableName = "Budget"
			End If
			' Example: with blnBudget False, only Budget, BudgetActivity and BudgetExpense change,
			' and Project rows keep pointing at the old ID.
			If blnBudget = True Then
				'----------------------------------------
				' Update Project Table
				'----------------------------------------
				sSQL = "UPDATE Project "
				sSQL = sSQL & "SET BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtNewID.Text)) & "' "
				sSQL = sSQL & "WHERE BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)) & "';"
				Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
			End If

			'----------------------------------------
			' UPDATE BudgetActivity TABLE
			'----------------------------------------
			sSQL = "UPDATE BudgetActivity "
			' BudgetActivity and BudgetExpense are moved on both paths, so after a merge their
			' rows sit under the target ID.
			sSQL = sSQL & "SET BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtNewID.Text)) & "' "
			sSQL = sSQL & "WHERE BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			'----------------------------------------
			' UPDATE BudgetExpense TABLE
			'----------------------------------------
			sSQL = "UPDATE BudgetExpense "
			sSQL = sSQL & "SET BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtNewID.Text)) & "' "
			sSQL = sSQL & "WHERE BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)) & "';"
			Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)

			If chkMerge.Checked = True Then
				' Deletes the old Budget row after its activity and expense lines have been moved.
				sSQL = "DELETE FROM Budget "
				sSQL = sSQL & "WHERE BudgetID = '" & ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)) & "';"
				Call ControlHoursChecker.gf_ExecuteQuery(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), sSQL)
			End If

			' Runs for both budgets and estimates, with the BudgetID column name.
			Call fs_UpdateQueryTable("BudgetID", ControlHoursChecker.gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))

			If blnBudget = True Then
				Alert.Show(Session("Budget_CustomLabel") & " ID has been changed successfully.")
			Else
				Alert.Show(Session("Estimate_CustomLabel") & " ID has been changed successfully.")
			End If

		Catch excp As Exception
			' Errors go to gp_ExceptionHandler without an alert, and statements after the failing
			' one are skipped.
			Call ControlHoursChecker.gp_ExceptionHandler(excp)
		Finally
		End Try

	End Sub
End Class
