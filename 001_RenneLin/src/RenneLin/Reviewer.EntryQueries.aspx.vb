Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Namespace RenneLin
Partial Public Class Reviewer
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Get Time SQL Query from Where conditions "

    ''' <summary>
    ''' Builds the SQL SELECT text for time entries and, below, for expense entries, using the same
    ''' column aliases in the same order. Each function adds a WHERE clause taken from the page's
    ''' date dropdowns, filter checkboxes and session permission flags. It stores that WHERE clause
    ''' alone in session and then returns the full query. Session "gs_DataProvider" picks the
    ''' syntax: "SQL" gets quoted dates and ROUND/CAST, and any other value gets #-delimited dates
    ''' and FORMAT. Any exception makes the function return an empty string, so callers must treat
    ''' empty as failure.
    ''' </summary>
    Private Function ff_getTEQuery() As String

        'Purpose : To get SQL string of Time records

        ff_getTEQuery = String.Empty
        ' Errors such as an impossible day/month/year from the dropdowns, which fail in CType to
        ' Date, are caught below and turn into an empty query.
        Try

            Dim ls_sql As String
            Dim ls_filter As String

            ' The literal 'Time' in TYPE marks where each row came from. MU turns the WUD
            ' multiplier into a percentage, so a WUD of 1.25 gives 25.
            ls_sql = "  SELECT 'Time' as TYPE,TimeEntry.TEID as ID, TimeEntry.EmployeeID as EmployeeID, " &
                     " TimeEntry.ProjectID as ProjectID, TimeEntry.ActivityID as ItemID, " &
                     " TimeEntry.TEHours as Units, TimeEntry.TEDescription as Description, " &
                     " TimeEntry.TEDate as dDate, TimeEntry.TEBill as Billed, " &
                     " TimeEntry.TECostRate as CRate, TimeEntry.TEBillRate as BRate, TimeEntry.ApprovalStatus " &
                     " as ApprovalStatus, TimeEntry.ApprovedBy as ApprovedBy, TimeEntry.TEPosted as Approved, " &
                     " TransactionTable.TransactionInvNum as InvNum, TimeEntry.TEBillStatus as BillStatus, TEMemoExists as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal,TimeEntry.VendorBillID as VendorBillID,CreatedOn,TEMemo AS Memo22,  " &
                     " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3, WUD*100-100 as MU,"
            ' The charge amount expression differs by provider, but both forms compute rate ×
            ' hours × WUD plus tax on that amount.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                ' Worked example: BRate 100, TEHours 2 and WUD 1.1 give 220, and taxes of 5+0+0
                ' add 220×0.05 = 11, so ChgAmount is 231. The cast to DECIMAL(14,4) comes before
                ' rounding to Session("No_Decimals") places.
                ls_sql = ls_sql & " ROUND(CAST(((TEBillRate*TEHours*WUD )+"
                ls_sql = ls_sql & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                ls_sql += "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))) AS DECIMAL(14,4))," & Session("No_Decimals") & ") AS ChgAmount "
            Else
                Dim ls_format As String
                ' The format mask uses the current culture's currency decimal separator, so a
                ' comma-decimal culture formats with "0,00" instead of "0.00".
                ls_format = "0.00".Replace(".", System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator)
                ls_sql = ls_sql & " FORMAT(((TEBillRate*TEHours*WUD )+"
                ls_sql = ls_sql & "(TimeEntry.WUD*TimeEntry.TEHours*TimeEntry.TEBillRate*((((TimeEntry.tetax1)+ "
                ls_sql = ls_sql & "(TimeEntry.tetax2)+(TimeEntry.tetax3))/100)))),'" & ls_format & "') AS ChgAmount "

            End If
            ls_sql = ls_sql & " , TimeEntry.TEXtraWork as Xtra, TimeEntry.TEOT as OT, TimeEntry.TECompTime as CT, "
            ' The cost amount multiplies TECostRate by the aHours column, not by TEHours, which
            ' feeds Units.
            ls_sql = ls_sql & " TimeEntry.TEFlag1 as Flag1, TimeEntry.TEFlag2 as Flag2, TimeEntry.TEFlag3 as Flag3, TimeEntry.TECostRate*TimeEntry.aHours as CAmount ,TimeEntry.HasLinkedFiles"

            ' The LEFT JOIN keeps time entries that have no matching transaction, and for those
            ' InvNum comes back NULL.
            ls_sql = ls_sql & " FROM TimeEntry " & _
                                                    " LEFT JOIN TransactionTable ON TimeEntry.TransactionID = " & _
                                                    " TransactionTable.TransactionID "


            ' This opens a parenthesis that the date branch below closes after the second date.
            ls_filter = " WHERE (TimeEntry.TEDate BETWEEN "

            ' Each date is built from the day, month and year dropdowns, then cast to Date and
            ' passed to MakeUSDATE before it goes into the SQL text.
            ls_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            ls_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)

            ' Providers other than SQL need # around date literals, while SQL gets single-quoted
            ' strings.
            If UCase(Session.Item("gs_DataProvider")) <> "SQL" Then
                ls_filter = ls_filter & "#" & MakeUSDATE(CType(ls_tempdatefrom, Date), False) & "# AND #" & MakeUSDATE(CType(ls_tempdateto, Date), False) & "#)"
            Else
                ls_filter = ls_filter & "'" & MakeUSDATE(CType(ls_tempdatefrom, Date), False) & "' AND '" & MakeUSDATE(CType(ls_tempdateto, Date), False) & "')"
            End If

            ' Each checked box adds its own AND. If opposite boxes are both checked, such as
            ' billed-only and unbilled-only, the conditions conflict and no rows match.
            If chkBilledOnly.Checked Then ls_filter = ls_filter & " AND (TimeEntry.TEBillStatus = 'P') "
            If chkUnBilledOnly.Checked Then ls_filter = ls_filter & " AND (TimeEntry.TEBillStatus IS NULL OR TimeEntry.TEBillStatus <> 'P') "
            ' A posted (approved) entry is stored as -1, so unapproved means any other value.
            If chkApprovedOnly.Checked Then ls_filter = ls_filter & " AND (TimeEntry.TEPosted = -1) "
            If chkUnApprovedOnly.Checked Then ls_filter = ls_filter & " AND (TimeEntry.TEPosted <> -1) "

            ' ApprovalStatus 1 matches the submitted filter, NULL or 0 the unsubmitted one, and 4
            ' the rejected one.
            If chkSubmittedOnly.Checked Then
                ls_filter = ls_filter & " AND (TimeEntry.ApprovalStatus = 1 ) "
            End If
            If chkUnSubmittedOnly.Checked Then
                ls_filter = ls_filter & " AND ((TimeEntry.ApprovalStatus IS NULL) OR (TimeEntry.ApprovalStatus = 0)) "
            End If

            If chkRejectedOnly.Checked Then
                ls_filter = ls_filter & " AND (TimeEntry.ApprovalStatus = 4) "
            End If
            If Chck_ShowVendorBills.Checked Then
                ls_filter = ls_filter & " AND (TimeEntry.VendorBillID is not null) "
            End If
            If Chck_ShowBillableOnly.Checked Then
                ls_filter = ls_filter & " AND (TimeEntry.TEBill=-1) "
            End If
            If Chck_ShowNonBillableOnly.Checked Then
                ls_filter = ls_filter & " AND (TimeEntry.TEBill=0) "
            End If
            ' When this session flag is False the user is limited to their own entries, with a
            ' wider scope if the manager permission below is set.
            If Session.Item("giTERUDNUrTEs") = False Then
                If Session.Item("gi_TEAllow_RUD_EmpMNGR") = True Then
                    ' Only when both txtFrom and txtTo hold text is the ff_GetEmpQuery selection
                    ' ANDed with the user-and-reports condition. Rows must pass both, so a chosen
                    ' employee outside that scope shows nothing.
                    If Not (txtFrom.Text.Trim = "") And Not (txtTo.Text.Trim = "") Then
                        'If the user has selected employees or projects, then the time entries for those employees or projects will shown
                        ls_filter = ls_filter & " AND TimeEntry.EmployeeID IN (" & ff_GetEmpQuery() & ") "
                        ' Any single quote in the user ID is doubled before it is placed inside
                        ' the quoted SQL literal.
                        ls_filter = ls_filter & " AND ((TimeEntry.EmployeeID = '" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "') OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "'))) "
                    Else
                        'If the user has not selected employees or projects, then user's and user's employees will be shown
                        ls_filter = ls_filter & " AND ((TimeEntry.EmployeeID = '" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "') OR (TimeEntry.EmployeeID IN (SELECT EmployeeID FROM Employee WHERE EmpManager='" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "'))) "
                    End If
                Else
                    ' Without manager permission, only rows whose EmployeeID equals the current
                    ' user ID are returned.
                    ls_filter = ls_filter & " AND (TimeEntry.EmployeeID = '" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "') "
                End If
            Else
                ' The project label from session decides whether the selection means projects.
                ' With a label "Job", the texts "Jobs" or "Job Groups" filter on ProjectID, and
                ' any other choice filters on EmployeeID.
                If cmbViewBy.Text = Session.Item("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session.Item("gs_Project_CusLabels_0") & " Groups" Then
                    ls_filter = ls_filter & " AND TimeEntry.ProjectID IN (" & ff_GetEmpQuery() & ") "
                Else
                    ls_filter = ls_filter & " AND TimeEntry.EmployeeID IN (" & ff_GetEmpQuery() & ") "
                End If
            End If


            ' Only the WHERE clause, without the SELECT and FROM, is stored under "TERevSqlWhere".
            Session.Item("TERevSqlWhere") = ls_filter

            ls_sql = ls_sql & ls_filter

            Return ls_sql
        Catch ex As Exception
            ' The empty string returned here is the only sign of failure, because the exception is
            ' dropped.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' This mirrors ff_getTEQuery for ExpenseLog. Its columns line up with the time query's, and it
    ''' is gated by the expense session flags instead of the time ones.
    ''' </summary>
    Private Function ff_getELQuery() As String

        'Purpose : To get SQL string of Expense records

        ff_getELQuery = String.Empty

        Try
            Dim ls_sql As String
            Dim ls_filter As String
            Dim ls_tempdatefrom As String
            Dim ls_tempdateto As String

            ' ELChgAmt is returned as BRate here and again as ChgAmount below, so for expenses
            ' both columns hold the stored charge amount instead of a computed one.
            ls_sql = "SELECT 'Expense' as TYPE, ExpenseLog.ELID as ID, ExpenseLog.EmployeeID as EmployeeID, " &
                     "ExpenseLog.ProjectID  as ProjectID, ExpenseLog.ExpID as ItemID, " &
                     "ExpenseLog.ELUnits  as Units, ExpenseLog.ELDescription as Description, " &
                     " ExpenseLog.ELDate as dDate, ExpenseLog.ELBillable as  Billed, ExpenseLog.ELCost as CRate," &
                     "ExpenseLog.ELChgAmt  as BRate, ExpenseLog.ApprovalStatus  as ApprovalStatus, " &
                     "ExpenseLog.ApprovedBy  as ApprovedBy, ExpenseLog.ELPosted as Approved, " &
                     " TransactionTable.TransactionInvNum as InvNum, ExpenseLog.ELBilled as BillStatus, " &
                     "ELMemoFlag as MemoExists, ShowMemoOnInvoice, ShowMemoOnJournal, ExpenseLog.VendorBillID as VendorBillID, CreatedOn,ELMemo AS Memo22, " &
                     " ExpenseLog.Other1, ExpenseLog.Other2, ExpenseLog.Other3 "

            ' Expenses have no overtime or comp time, so OT and CT are constant 0. That keeps the
            ' column list the same as the time query's.
            ls_sql = ls_sql & " ,ExpenseLog.ELMarkup as MU, ExpenseLog.ELChgAmt as ChgAmount, " & _
                    "ExpenseLog.ELXtra as Xtra, 0 as OT, 0 as CT,  "
            ' The cost amount here is ELCost × ELUnits, which matches how the time query uses a
            ' rate × quantity.
            ls_sql = ls_sql & " ExpenseLog.ELFlag1 as Flag1, ExpenseLog.ELFlag2 as Flag2, ExpenseLog.ELFlag3 as Flag3,ExpenseLog.ELCost*ExpenseLog.ELUnits as CAmount,ExpenseLog.HasLinkedFiles "

            ls_sql = ls_sql & " FROM ExpenseLog " & _
                              " LEFT JOIN TransactionTable ON ExpenseLog.TransactionID = " & _
                              " TransactionTable.TransactionID "

            ' The same date-range construction as the time query is used, with the range applied
            ' to ELDate.
            ls_filter = " WHERE (ExpenseLog.ELDate BETWEEN "

            ls_tempdatefrom = gf_ConvertDateToString(ddFromDay.SelectedValue.Trim, ddFromMonth.SelectedValue.Trim, ddFromYear.SelectedValue.Trim)
            ls_tempdateto = gf_ConvertDateToString(ddToDay.SelectedValue.Trim, ddToMonth.SelectedValue.Trim, ddToYear.SelectedValue.Trim)

            If UCase(Session.Item("gs_DataProvider")) <> "SQL" Then
                ls_filter = ls_filter & "#" & MakeUSDATE(CType(ls_tempdatefrom, Date), False) & "# AND #" & MakeUSDATE(CType(ls_tempdateto, Date), False) & "#)"
            Else
                ls_filter = ls_filter & "'" & MakeUSDATE(CType(ls_tempdatefrom, Date), False) & "' AND '" & MakeUSDATE(CType(ls_tempdateto, Date), False) & "')"
            End If

            ' ELBilled plays the part of TEBillStatus: 'P' counts as billed, and NULL or anything
            ' else counts as unbilled.
            If chkBilledOnly.Checked Then ls_filter = ls_filter & " AND (ExpenseLog.ELBilled = 'P') "
            If chkUnBilledOnly.Checked Then ls_filter = ls_filter & " AND (ExpenseLog.ELBilled IS NULL OR ExpenseLog.ELBilled <> 'P') "
            If chkApprovedOnly.Checked Then ls_filter = ls_filter & " AND (ExpenseLog.ELPosted = -1) "
            If chkUnApprovedOnly.Checked Then ls_filter = ls_filter & " AND (ExpenseLog.ELPosted <> -1) "

            If chkSubmittedOnly.Checked Then
                ls_filter = ls_filter & " AND (ExpenseLog.ApprovalStatus = 1) "
            End If
            If chkUnSubmittedOnly.Checked Then
                ls_filter = ls_filter & " AND ((ExpenseLog.ApprovalStatus IS NULL) OR (ExpenseLog.ApprovalStatus = 0)) "
            End If

            If chkRejectedOnly.Checked Then
                ls_filter = ls_filter & " AND (ExpenseLog.ApprovalStatus = 4) "
            End If
            If Chck_ShowVendorBills.Checked Then
                ls_filter = ls_filter & " AND (ExpenseLog.VendorBillID is not null) "
            End If
            If Chck_ShowBillableOnly.Checked Then
                ls_filter = ls_filter & " AND (ExpenseLog.ELBillable=-1) "
            End If
            If Chck_ShowNonBillableOnly.Checked Then
                ls_filter = ls_filter & " AND (ExpenseLog.ELBillable=0) "
            End If
            ' The expense permissions come from different session keys, so a user's scope over
            ' expenses can differ from their scope over time entries.
            If Session.Item("giELReadAllEmpData") = False Then
                If Session.Item("gi_ELAllow_RUD_EmpMNGR") = True Then
                    ' As in the time query, the employee selection applies only when both txtFrom
                    ' and txtTo are non-empty, and it is ANDed with the user's own and managed
                    ' employees.
                    If Not (txtFrom.Text.Trim = "") And Not (txtTo.Text.Trim = "") Then
                        'If the user has selected employees or projects, then the Expense entries for those employees or projects will shown
                        ls_filter = ls_filter & " AND ExpenseLog.EmployeeID IN (" & ff_GetEmpQuery() & ")"
                        ls_filter = ls_filter & " AND ((ExpenseLog.EmployeeID = '" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "') OR (ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "'))) "
                    Else
                        'If the user has not selected employees or projects, then user's and user's employees will be shown
                        ls_filter = ls_filter & " AND ((ExpenseLog.EmployeeID = '" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "') OR (ExpenseLog.EmployeeID in (Select EmployeeID from Employee where EmpManager='" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "'))) "
                    End If
                Else
                    ls_filter = ls_filter & " AND (ExpenseLog.EmployeeID = '" & Session.Item("gs_UserID").ToString().Replace("'", "''") & "') "
                End If
            Else
                ' The same project-label test as the time query decides between filtering on
                ' ProjectID and on EmployeeID.
                If cmbViewBy.Text = Session.Item("gs_Project_CusLabels_0") & "s" Or cmbViewBy.Text = Session.Item("gs_Project_CusLabels_0") & " Groups" Then
                    ls_filter = ls_filter & " AND ExpenseLog.ProjectID IN (" & ff_GetEmpQuery() & ")"
                Else
                    ls_filter = ls_filter & " AND ExpenseLog.EmployeeID IN (" & ff_GetEmpQuery() & ")"
                End If
            End If

            ' The expense WHERE clause is kept in its own session key, separate from the one for
            ' time entries.
            Session.Item("ELRevSqlWhere") = ls_filter

            ls_sql = ls_sql & ls_filter

            Return ls_sql

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

#End Region


End Class
End Namespace
