Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Security
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports Microsoft.VisualBasic.Strings

Imports Jayrock.Json

Partial Public Class ChangeID
    Inherits System.Web.UI.Page

    ''***************************************************
    ' Name:		        Private sBQTableName
    ' Note:	            None
    ''***************************************************

    ''***************************************************
    ' Name:		        fp_UpdateEmployeeID
    ' Purpose:	        to chang employee id to the new value
    ' Note:	            None
    ''***************************************************
    Private Sub fp_UpdateEmployeeID()
        ' Rewrites every stored reference from the ID in txtOldID to the ID in txtNewID, one table
        ' and column at a time, and then fixes saved query rows through fs_UpdateQueryTable. The
        ' same routine is used whether SelectIDtoChange is on "Employee" or "Vendor". The
        ' selection only decides the LinkedFiles entry type and which success message appears. The
        ' VendorID columns and the employee columns are updated in either mode. With chkMerge
        ' checked, the old ID is folded into a new ID that already exists instead of being
        ' renamed, and this changes how Employee and SecurityTable are handled.
        Dim lsSQL As String = ""

        ' Each statement is built as text and run on its own through gf_ExecuteQuery, using the
        ' connection kept in the session under "cnGlobal". If any statement throws, control jumps
        ' to the Catch and no later statement runs. The order below is therefore also the order in
        ' which partial work can stop.
        Try
            ' Both IDs are read from the text boxes again for every statement, trimmed and passed
            ' through gf_CleanString, so one run uses the same old and new values throughout. An
            ' old ID that matches nothing simply makes each UPDATE affect zero rows.
            lsSQL = "UPDATE Budget "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' BudgetActivity and BudgetExpense keep their own EmployeeID column apart from Budget,
            ' so each table needs its own statement. None of these statements reads another's
            ' result.
            lsSQL = "UPDATE BudgetActivity "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE BudgetExpense "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' When renaming, the Employee row itself takes the new ID, and then every employee
            ' whose EmpManager held the old ID is pointed at the new one. In a merge the new ID's
            ' Employee row is left as it is, so neither update runs here, and the old row is
            ' deleted further down.
            If chkMerge.Checked = False Then
                lsSQL = "UPDATE Employee "
                lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

                ' sBQTableName is set just before the manager update; nothing in this method reads
                ' it back.
                sBQTableName = "Employee"
                lsSQL = "UPDATE Employee "
                lsSQL = lsSQL & "SET EmpManager = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSQL = lsSQL & "WHERE (EmpManager = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)
            End If

            ' Group membership rows move to the new ID in both modes. In a merge, the old ID's
            ' groups are added to the groups the new ID already had.
            lsSQL = "UPDATE EmployeeGroupDetail "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' ExpenseLog records the owner and the approver in separate columns, so it is updated
            ' twice. Expenses the old ID approved for other people are reassigned as well as its
            ' own.
            lsSQL = "UPDATE ExpenseLog "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE ExpenseLog "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' The fee schedule detail tables for time and for expenses each carry the ID and are
            ' moved separately.
            lsSQL = "UPDATE FeeScheduleDetail "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE FeeScheduleDetailExp "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' A rename moves the old ID's SecurityTable rows to the new ID. A merge deletes them
            ' instead, so the new ID keeps only the security rows it already had and no second set
            ' is carried over.
            If chkMerge.Checked = False Then
                lsSQL = "UPDATE SecurityTable "
                lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
                lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)
            Else
                lsSQL = "DELETE FROM SecurityTable "
                lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)
            End If

            ' Projects tied to the old ID follow it, in both modes.
            lsSQL = "UPDATE Project "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' TimeEntry stores the owner and the approver separately. The second update reassigns
            ' entries the old ID approved for others.
            lsSQL = "UPDATE TimeEntry "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE TimeEntry "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' Payroll rows in QBPayroll follow the ID so they stay linked to the same person.
            lsSQL = "UPDATE QBPayroll "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' MessageTable keeps the addressee and the sender in different columns, so both
            ' updates are needed for sent and received messages to follow the ID.
            lsSQL = "UPDATE MessageTable "
            lsSQL = lsSQL & "SET MessageTo = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE MessageTo = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE MessageTable "
            lsSQL = lsSQL & "SET MessageFrom = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE MessageFrom = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE AutoComplete "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' Only ProjectControl rows with ControlType 1 have their ControlID changed. Rows of
            ' other control types that hold the same text are left alone.
            lsSQL = "UPDATE ProjectControl "
            lsSQL = lsSQL & "SET ControlID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (ControlID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') AND (ControlType = 1);"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE ProjectJournal "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE EmployeeProjectData "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' WebUsers, Client, TransactionTable and EmployeeControl each carry the ID in an
            ' EmployeeID column and are moved with one statement apiece.
            lsSQL = "UPDATE WebUsers "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE Client "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE TransactionTable "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE EmployeeControl "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' The VendorID columns of VendorBill and PurchaseOrder are rewritten whatever
            ' SelectIDtoChange says. A row changes only if its VendorID equals the old ID text.
            lsSQL = "UPDATE VendorBill "
            lsSQL = lsSQL & "SET VendorID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE VendorID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE PurchaseOrder "
            lsSQL = lsSQL & "SET VendorID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE VendorID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE PurchaseOrder "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE PurchaseOrder "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE ReportControl "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE RetainerHistory "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "';"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' Archived transactions are updated along with the live TransactionTable, so reports
            ' over either table show the new ID.
            lsSQL = "UPDATE TransactionArchive "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' Payment and PaymentArchive each store who entered and who last modified a payment,
            ' so both columns are rewritten in both tables.
            lsSQL = "UPDATE PaymentArchive "
            lsSQL = lsSQL & "SET PayEnteredBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (PayEnteredBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE PaymentArchive "
            lsSQL = lsSQL & "SET PayModifiedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (PayModifiedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE Payment "
            lsSQL = lsSQL & "SET PayEnteredBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (PayEnteredBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"


            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE Payment "
            lsSQL = lsSQL & "SET PayModifiedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (PayModifiedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' LinkedFiles refers to several kinds of record through LinkedRecordID, so the
            ' EntryType filter limits the change to attachments of the kind chosen in
            ' SelectIDtoChange. The choice "Vendor" uses the Vendor type, and any other selection
            ' uses the Employee type. A record of another kind that shares the same ID text keeps
            ' its files.
            lsSQL = "UPDATE LinkedFiles "
            lsSQL = lsSQL & "SET LinkedRecordID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (LinkedRecordID = '" & gf_CleanString(Trim(txtOldID.Text)) & "') "

            If SelectIDtoChange.SelectedValue = "Vendor" Then
                lsSQL = lsSQL & "AND (EntryType = " & FileAttachmentEntryType.Vendor & ");"
            Else
                lsSQL = lsSQL & "AND (EntryType = " & FileAttachmentEntryType.Employee & ");"
            End If

            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' In a merge, the old Employee row is removed only after the references above have
            ' been redirected to the new ID. The new ID's own Employee row is not touched.
            If chkMerge.Checked = True Then
                lsSQL = "DELETE FROM Employee "
                lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
                gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)
            End If

            ' These updates run after the merge delete but only touch other tables, so the delete
            ' does not change what they do.
            lsSQL = "UPDATE PTORequests "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' PTORequests keeps the requester and the approver apart. Requests the old ID approved
            ' are reassigned along with its own.
            lsSQL = "UPDATE PTORequests "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE PTPayroll "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' VendorBill, TransactionTable and PurchaseOrder also record who submitted and who
            ' approved an entry, separately from the owner or vendor columns moved earlier, so
            ' each of these columns gets its own update.
            lsSQL = "UPDATE VendorBill "
            lsSQL = lsSQL & "SET SubmittedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE VendorBill "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE TransactionTable "
            lsSQL = lsSQL & "SET SubmittedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE TransactionTable "
            lsSQL = lsSQL & "SET ApprovedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (ApprovedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE PurchaseOrder "
            lsSQL = lsSQL & "SET SubmittedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (SubmittedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE UserRegistry "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' This second LinkedFiles update goes by the EmployeeID column and has no EntryType
            ' filter, unlike the LinkedRecordID update above. Every row with the old ID in that
            ' column is moved.
            lsSQL = "UPDATE LinkedFiles "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' RecurringSchedules keeps both an owner and a creator ID, and both are moved.
            lsSQL = "UPDATE RecurringSchedules "
            lsSQL = lsSQL & "SET EmployeeID = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (EmployeeID = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE RecurringSchedules "
            lsSQL = lsSQL & "SET CreatedBy = '" & gf_CleanString(Trim(txtNewID.Text)) & "' "
            lsSQL = lsSQL & "WHERE (CreatedBy = '" & gf_CleanString(Trim(txtOldID.Text)) & "');"
            gf_ExecuteQuery(CType(HttpContext.Current.Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), lsSQL)

            ' Saved query rows hold IDs inside text values rather than key columns, so they are
            ' handled last by fs_UpdateQueryTable under the field name "EmployeeID", in both
            ' modes. The old ID goes through gf_CleanString before matching, while the new ID is
            ' only trimmed.
            Call fs_UpdateQueryTable("EmployeeID", gf_CleanString(Trim(txtOldID.Text)), Trim(txtNewID.Text))

            ' The message starts with the custom label kept in the session for that kind of ID. A
            ' selection other than "Employee" or "Vendor" shows no message.
            If SelectIDtoChange.SelectedValue = "Employee" Then
                Alert.Show(Session("gs_Employee_CusLabels_0") & " ID has been changed successfully.")
            End If

            If SelectIDtoChange.SelectedValue = "Vendor" Then
                Alert.Show(Session("VNDRCustonLabel") & " ID has been changed successfully.")
            End If

        Catch ex As Exception
            ' Any failure from a statement, or one rethrown by fs_UpdateQueryTable, ends up here,
            ' and the success alert is skipped.
            gp_ExceptionHandler(ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Maps a field name to the caption that fs_UpdateQueryTable also matches at the end of a
    ''' stored field text, so both naming styles are found. For example, "ProjectID" gives "Project
    ''' ID" and "EmployeeID" gives "Employee ID". A name not listed leaves the result at Nothing,
    ''' which reduces the caller's second pattern to '%'.
    ''' </summary>
    Private Function ff_ReturnID(ByVal ls_Filed As String) As String
        If ls_Filed = "ClientID" Then
            ff_ReturnID = "Clinet ID"
        ElseIf ls_Filed = "FSID" Then
            ff_ReturnID = "Fee Schedule ID"
        ElseIf ls_Filed = "FSExpID" Then
            ff_ReturnID = "FSExpID"
        ElseIf ls_Filed = "BudgetID" Then
            ff_ReturnID = "Budget ID"
        ElseIf ls_Filed = "EmployeeID" Then
            ff_ReturnID = "Employee ID"
        ElseIf ls_Filed = "ProjectID" Then
            ff_ReturnID = "Project ID"
        ElseIf ls_Filed = "ActivityID" Then
            ff_ReturnID = "Activity ID"
        ElseIf ls_Filed = "ExpID" Then
            ff_ReturnID = "Expense ID"
        End If
    End Function

End Class
