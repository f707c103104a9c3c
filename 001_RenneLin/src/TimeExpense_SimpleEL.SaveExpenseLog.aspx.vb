' Checks and saves one expense log entry for the simple expense page. fp_ValidatebeforeSave
' returns a message when a date breaks the day limits stored in Session, or an empty string when
' it does not. saveExpenseLog runs its rejections in a fixed order before writing anything:
' closing date, day limits, negative values, then whether the expense exists and budget
' membership. It then fills a BQExpenseLog.ExpenseEntry from database lookups, the session AJAX
' table and the memo checkboxes, and calls InsertExpenseLog. The Session holds the shared
' connection cnGlobal and the settings, and the page field fs_InsertedGUIDArray collects the
' inserted GUIDs across saves.
Imports System.Data.OleDb
Imports System.Web.HttpServerUtility
Imports RenneLin


Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

#Region " fp_ValidatebeforeSave "

    ''' <summary>
    ''' Returns an empty string when the date is acceptable. The limits are applied only when
    ''' giELAdjustDateBeyondSystemSettings is set, and a limit of 0 turns that side's check off.
    ''' </summary>
    Private Function fp_ValidatebeforeSave(ByVal pdate As String, ByVal pELUnits As String, ByVal pELAmount As String) As String

        ' lDiff is positive for dates after now and negative for past dates. CDate runs outside
        ' every Try here, so a date that cannot be parsed throws to the caller.
        Dim lDiff As Integer = DateDiff(DateInterval.Day, Now(), CDate(pdate))

        Try
            ' If reading this flag fails, the outer Catch returns "", so the entry counts as
            ' valid.
            If Session("giELAdjustDateBeyondSystemSettings") Then

                Try
                    ' Each limit has its own Try, so a missing or non-numeric session value skips
                    ' only that check.
                    If Session("DATE_ENT_OLDER_EXP") <> 0 Then
                        ' Past dates have a negative lDiff, so it is negated first. Example: a
                        ' limit of 30 and a date 31 days back gives 31 > 30, which is rejected.
                        If lDiff * -1 > CInt(Session("DATE_ENT_OLDER_EXP")) Then
                            Return "You are not allowed to record more than " & Session("DATE_ENT_OLDER_EXP") & " days past."
                        End If
                    End If
                Catch ex As Exception
                    'DO NOTHING
                End Try

                Try
                    If Session("DATE_ENT_GREATER_EXP") <> 0 Then
                        If lDiff > CInt(Session("DATE_ENT_GREATER_EXP")) Then
                            Return "You are not allowed to record more than " & Session("DATE_ENT_GREATER_EXP") & " days ahead."
                        End If
                    End If
                Catch ex As Exception
                    'DO NOTHING
                End Try

            End If
        Catch ex As Exception
            Return ""
        End Try

        Return ""

    End Function

#End Region ' fp_ValidatebeforeSave 

#Region " saveExpenseLog "

    ''' <summary>
    ''' Returns True only when InsertExpenseLog succeeds. Each earlier rejection returns False
    ''' before anything is written, with the reason in the ByRef rtnMessage, except the
    ''' negative units or cost check, which leaves it empty.
    ''' </summary>
    Private Function saveExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByRef rtnMessage As String, ByVal pMemo As String, ByVal pELMoreOptions As String) As Boolean
        Dim lEntryDate As String = pDate
        ' This setting is read from the global connection, and blank units are turned into 1 just
        ' below.
        Dim lAllowZeroHourEntry As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "")) ' If the customization value is set to 1 -> True

        ' Blank units become 1 before any later check; blank cost stays blank.
        If pUnits <> "" Then
            ' Entered values are converted from US number format to the global decimal format
            ' before any numeric comparison.
            pUnits = gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        If pCost <> "" Then
            pCost = gf_ConvertUSNumToGlobalDecimal(pCost)
        Else
            pCost = ""
        End If

        ' CHECK IF ENTRY DATE IS PRIOR TO CLOSE DATE.
        If CDate(lEntryDate) <= Session("gs_ClosingDate") Then
            rtnMessage = "Expense Entries with date prior to the closing date are not permitted."
            Return False
        End If

        Dim lDay As Integer
        ' Today is taken through ToShortDateString so the time of day is dropped, giving whole
        ' days. The result is positive for past entries and negative for future ones.
        lDay = DateDiff(DateInterval.Day, CDate(lEntryDate), CDate(Now.ToShortDateString()))

        ' These limits apply only when the adjust flag is False, which is the opposite case from
        ' fp_ValidatebeforeSave. Here a limit of 0 does not disable the check; it refuses any
        ' entry dated before or after today.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then
            Dim lolderexp As Integer = CInt(Session("DATE_ENT_OLDER_EXP"))
            Dim lgreaterexp As Integer = CInt(Session("DATE_ENT_GREATER_EXP"))
            Select Case lDay

                Case Is > 0
                    ' Example: a limit of 7 with an entry 8 days old gives 8 > 7, so it is
                    ' rejected. An entry exactly 7 days old is allowed.
                    If lDay > lolderexp Then
                        Dim lstring As String = ""

                        lstring = "Your security settings restrict you from recording a expense entry \n"
                        lstring = lstring & "that is more than " & lolderexp & " days old."

                        rtnMessage = lstring
                        Return False

                    End If

                Case Is < 0
                    If lDay * -1 > lgreaterexp Then
                        Dim lstring As String = ""

                        lstring = "Your security settings restrict you from recording a expense entry \n"
                        lstring = lstring & "that is more than " & lgreaterexp & " days in advance."

                        rtnMessage = lstring
                        Return False

                    End If

                Case Else


            End Select

        End If

        ' The units and cost strings are compared with 0 through late-bound numeric conversion.
        ' The cost check is skipped when cost was left blank.
        If Session("AllowNegTE") = False And (pUnits < 0 Or (pCost <> "" AndAlso pCost < 0)) Then
            Return False
        End If

        ' Every earlier failure has already returned, so this stops the save only when the caller
        ' passed in a non-empty message.
        If rtnMessage <> "" Then Return False
        Dim lExpenseID As String

        'SET BQTIME PROPERTIES
        lExpenseID = pExpense

        Dim lsqlstring As String
        Dim lExpense As BQExpenseLog.ExpenseEntry
        ' The JET provider selects the Access dialect and any other provider selects SQL. Both
        ' share the same session connection.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            lExpense = New BQExpenseLog.ExpenseEntry(Session("cnGlobal"), BQExpenseLog.DataBaseType.MSAccess)
        Else
            lExpense = New BQExpenseLog.ExpenseEntry(Session("cnGlobal"), BQExpenseLog.DataBaseType.SQL)
        End If

        lsqlstring = "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'"
        lExpense.ExpenseTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsqlstring, 0, 10, 10, False)

        ' An unknown expense ID stops the save here, before any employee, project or budget
        ' lookup.
        If lExpense.ExpenseTable.Rows.Count = 0 Then
            rtnMessage = "The expense item does not exist in the system. Please enter the approporiate expense item value."
            Return False
        End If

        ' Employee and project rows are loaded only for view modes 0 and 1. The budget restriction
        ' below uses the same condition, so other modes skip both.
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 1 Then
            lsqlstring = "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'"
            lExpense.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsqlstring, 0, 10, 10, False)

            lsqlstring = "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'"
            lExpense.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsqlstring, 0, 10, 10, False)
        End If

        ' code added to evaluate the custom flag - 'Use_EmpfromBudgetOnly', to pickup only allowed employees from the budget.
        If cmbViewBy.SelectedIndex = "0" Or cmbViewBy.SelectedIndex = "1" Then
            Dim lBudgetID As String = lExpense.ProjectTable.Rows(0)("BudgetID") & ""
            ' Concatenating with "" turns the field into a string before it is converted to Short.
            ' The later comparison with True matches only -1, which is how VB converts True to a
            ' number.
            Dim lUseEmpfromBudgetOnly As Short = lExpense.ProjectTable.Rows(0)("Use_EmpfromBudgetOnly") & ""

            If lUseEmpfromBudgetOnly = True And lBudgetID <> "" Then

                Dim lOleDbCommand As OleDbCommand
                Dim lOleDbDataReader As OleDbDataReader
                Dim lBudgetSQL As String


                lBudgetSQL = "SELECT EmployeeID FROM BudgetExpense WHERE "
                lBudgetSQL = lBudgetSQL & "BudgetID = '" & Replace(lBudgetID, "'", "''") & "' AND "
                lBudgetSQL = lBudgetSQL & "EmployeeID = '" & Replace(lExpense.EmployeeID, "'", "''") & "';"

                lOleDbCommand = New OleDbCommand(lBudgetSQL, Session("cnGlobal"))
                lOleDbDataReader = lOleDbCommand.ExecuteReader

                ' First looks for the employee listed directly on the budget. Only if that fails
                ' does it look for the employee through an employee group (EGID) linked to the
                ' budget.
                If Not lOleDbDataReader.Read() Then ' employee does not correspond then see if his egid conform
                    lOleDbDataReader.Close()

                    lBudgetSQL = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                    lBudgetSQL += "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                    lBudgetSQL = lBudgetSQL & "((BudgetExpense.BudgetID = '" & Replace(lBudgetID, "'", "''") & "') AND (EmployeeGroupDetail.EmployeeID = '" & Replace(lExpense.EmployeeID, "'", "''") & "'));"

                    ' The same command object is reused with new text. The first reader is closed
                    ' above because the connection has to be free before ExecuteReader runs again.
                    lOleDbCommand.CommandText = lBudgetSQL
                    lOleDbDataReader = lOleDbCommand.ExecuteReader
                    If Not lOleDbDataReader.Read() Then
                        ' employee or egid does not conform and hence need to display the error message and exit.

                        If Not lOleDbDataReader.IsClosed Then lOleDbDataReader.Close()
                        lOleDbDataReader = Nothing
                        lOleDbCommand = Nothing

                        ' The message is built from the custom labels in Session, so the wording
                        ' follows each installation's names for project, employee and budget.
                        rtnMessage = "You are not allowed to record expenses against this " _
                                        & Session("gs_Project_CusLabels_0") & ". REASON: The " _
                                        & Session("gs_Project_CusLabels_0") & " has a " _
                                        & Session("Budget_CustomLabel") & " associated to it. Also, the " _
                                        & Session("gs_Project_CusLabels_0") & " settings have been restricted to log expenses to the " _
                                        & Session("gs_Employee_CusLabels_0") & " who are listed in the budget. Your " _
                                        & Session("gs_Employee_CusLabels_0") & " id is not a part of that budget and hence restricted."

                        Return False
                    End If
                    lOleDbDataReader.Close()
                End If
                If Not lOleDbDataReader.IsClosed Then lOleDbDataReader.Close()
                lOleDbDataReader = Nothing
                lOleDbCommand = Nothing

            End If
        End If

        ' the description field needs to be put in the database.
        If Session("gi_ELAllowDescriptionEdit") = True Then

            If pELDescription <> String.Empty Then
                ' The description is cut to its first 100 characters. When editing is not allowed,
                ' no description is set here at all.
                If pELDescription.Length > 100 Then
                    pELDescription = pELDescription.Substring(0, 100)

                End If
            End If

            lExpense.Description = pELDescription

        End If

        'update the BQExpense object with the previously extracted form values
        lExpense.Billable = lExpense.ExpenseTable.Rows(0)("ExpBillable")

        Dim ldt As DataTable
        Dim lrarray() As DataRow
        Dim larray As Array

        ' Overrides the expense's default billable flag from the AJAX table kept in Session. The
        ' matching row's ID starts with the expense ID followed by " |. ", and its parts are split
        ' on that separator. "NB" in the third part gives 0, which is non-billable; anything else
        ' gives -1.
        If Not (IsNothing(Session("ExpenseTableAJAX"))) Then
            ldt = Session("ExpenseTableAJAX")

            If Not (IsNothing(ldt)) Then
                lrarray = ldt.Select("ID Like '" & Replace(lExpense.ExpenseID, "'", "''") & " |. %'")

                If Not (lrarray Is Nothing) Then
                    If lrarray.Length > 0 Then

                        ' A two-column table keeps the delimited text in its second column;
                        ' otherwise the text is in the first column.
                        If lrarray(0).ItemArray.Length = 2 Then
                            larray = Split(lrarray(0)(1), " |. ")
                        Else
                            larray = Split(lrarray(0)(0), " |. ")
                        End If

                        If larray.Length > 0 Then

                            If larray(2).ToString.Trim = "NB" Then
                                lExpense.Billable = 0
                            Else
                                lExpense.Billable = -1
                            End If

                        End If
                    End If
                End If

            End If
        End If

        lExpense.Tax1 = 0
        lExpense.Tax2 = 0
        lExpense.Tax3 = 0

        Dim lv_ExpPartofContract As String

        lv_ExpPartofContract = gf_ExecuteQueryScalar("SELECT ExpPartofContract FROM Project WHERE ProjectID ='" & Replace(lExpense.ProjectID, "'", "''") & "';", Session("cnGlobal"))
        ' ELXtra is 0 when the entry is non-billable, or when it is billable and the project marks
        ' expenses as part of its contract ("-1"). Example: Billable -1 with ExpPartofContract "0"
        ' gives -1.
        If lExpense.Billable = 0 Or (lExpense.Billable = -1 And lv_ExpPartofContract = "-1") Then
            lExpense.ELXtra = 0
        Else
            lExpense.ELXtra = -1
        End If


        If pUnits <> "" Then
            lExpense.Units = pUnits

        Else
            lExpense.Units = 1

        End If


        ' A blank cost falls back to the expense item's default ExpCost. A null or zero default is
        ' refused, so a blank cost never turns into zero.
        If pCost <> "" Then
            lExpense.ELCost = pCost
        Else
            If IsDBNull(lExpense.ExpenseTable.Rows(0)("ExpCost")) OrElse lExpense.ExpenseTable.Rows(0)("ExpCost") = 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                Return False
            Else
                lExpense.ELCost = lExpense.ExpenseTable.Rows(0)("ExpCost")
            End If
        End If

        ' The date text is wrapped in # so it is parsed as a VB date literal.
        lExpense.ELDate = CDate("#" & pDate & "#")

        ' Added the ELMemo to incorporate the Show Memo on Invoice and Show Memo on Journals if "memo" value is given.
        lExpense.ShowMemoOnJournal = False
        lExpense.ShowMemoOnInvoice = True
        lExpense.ApprovalStatus = 0
        If pMemo <> "" Then
            lExpense.Memo = pMemo

            If chkMemoOnJournal.Checked = False Then
                lExpense.ShowMemoOnJournal = False
            Else
                lExpense.ShowMemoOnJournal = True
            End If
            If chkMemoOnInvoice.Checked = False Then
                lExpense.ShowMemoOnInvoice = False
            Else
                lExpense.ShowMemoOnInvoice = True
            End If
        End If

        ' Each Other field from the expense item is read with its own scalar query and copied to
        ' the entry.
        lExpense.Other1 = gf_ExecuteQueryScalar("SELECT Expense.Other1 FROM Expense WHERE ExpID = '" & Replace(lExpenseID, "'", "''") & "';", Session("cnGlobal"))
        lExpense.Other2 = gf_ExecuteQueryScalar("SELECT Expense.Other2 FROM Expense WHERE ExpID = '" & Replace(lExpenseID, "'", "''") & "';", Session("cnGlobal"))
        lExpense.Other3 = gf_ExecuteQueryScalar("SELECT Expense.Other3 FROM Expense WHERE ExpID = '" & Replace(lExpenseID, "'", "''") & "';", Session("cnGlobal"))
        ' Get whether to evaluate department and project only based on time entry or not.
        lExpense.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

        ' Marks the object as a new entry so InsertExpenseLog inserts rather than updates.
        lExpense._ELNewEntry = True
        'Call the BQExpense.InsertExpenseLog to save details
        Dim rtnval As Boolean
        rtnval = lExpense.InsertExpenseLog(pELMoreOptions)

        rtnMessage = lExpense.ReturnMessage
        ' GUIDs are joined with commas across repeated saves in the same request. The first save's
        ' GUID list is stored without a leading comma.
        If fs_InsertedGUIDArray = "" Then
            fs_InsertedGUIDArray = lExpense.InsertedGUIDArray
        Else
            fs_InsertedGUIDArray = fs_InsertedGUIDArray & "," & lExpense.InsertedGUIDArray
        End If

        ' A success message goes to the status bar only when alerts are turned off (-1); every
        ' other message becomes an alert. Both use the same key, so only the first block
        ' registered in a request is emitted.
        If lExpense.ReturnMessage.Trim.ToUpper = "DATA SAVED SUCCESSFULLY." And Session("TurnOffSaveUpdateMsgAlerts") = -1 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>window.status='" & lExpense.ReturnMessage & "' </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleEL), "Alert Message", "<script language=Javascript>alert('" & lExpense.ReturnMessage & "') </script>")

        End If

        Return rtnval

    End Function

#End Region ' saveExpenseLog 

#Region "Save Code"

    ''' <summary>
    ''' The Save link hands the whole save flow to fp_Save.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub

#End Region

End Class ' TimeExpense_SimpleEL 
