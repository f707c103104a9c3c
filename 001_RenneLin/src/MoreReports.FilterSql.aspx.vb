' Builds the SQL that fills a report filter combo box. fp_SetSQL takes the caption of the chosen
' filter field, picks one query from a long Select Case, and returns that query with a few
' settings that say how its rows should be read. Most captions are assembled at run time from
' custom labels in session state, so one field is matched under whatever names the site has
' configured. Every query ends with the same trailing columns (Sel, ComboOrder, CustomValues,
' IsNumericValue), so all result sets share one tail. Session state also picks the SQL dialect,
' Jet or not, and decides whether lists are narrowed to rows linked to the current user through
' EmployeeControl.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.data.OleDb
Imports System.Web
Imports Microsoft.VisualBasic
Imports System.IO.Compression
Imports Jayrock.Json
Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Procedures"
    ''' <summary>
    ''' Returns a string array. Slot 0 holds the query. Slot 1 holds a table name, set only by the
    ''' Activity ID, Client ID, Employee ID, expense-log ID and Project ID cases. Slots 2 and 3 hold
    ''' the CustomValues and IsNumericValue flags as Integer text, "0" or "-1". When pCombo matches
    ''' no case, slot 0 stays Nothing and both flags read "0". An exception inside the Try is
    ''' swallowed, and the function then returns Nothing rather than an array.
    ''' </summary>
    Private Function fp_SetSQL(ByVal pCombo As String, Optional ByVal pComboOrder As String = "") As String()
        'pComboOrder   Is used to sort the combo value in the combo box
        Dim lb_IsJet = False
        ' ls_ComboTable stays Nothing unless a case names a table. The three OtherField variables
        ' receive a fixed column name chosen by the nested Select Case blocks for custom employee,
        ' client and project fields.
        Dim ls_SQLString, ls_ComboTable, ls_EmpOtherField, ls_ClientOtherField, ls_ProjectOtherField As String
        ' Both flags start at 0 and are concatenated into the query text as numbers. A case must
        ' therefore set them before building its string. Setting them afterwards would change
        ' slots 2 and 3 of the result but not the CustomValues and IsNumericValue columns the
        ' query returns.
        Dim li_CustomValues, li_IsNumericValue As Integer
        ' Declared with upper bound 4, so the array has five elements; indexes 0 to 3 are written
        ' before it is returned.
        Dim lsa_Temp(4) As String

        ' Runs outside the Try, so a missing gs_DataProvider session value makes ToString throw
        ' out of the function instead of being swallowed. ToUpper makes the test case-insensitive:
        ' "Jet" and "jet" both select the Jet dialect, and any other provider name selects the
        ' CASE-based one.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then lb_IsJet = True

        ' Everything from here on is covered by the empty Catch, including the session reads
        ' inside the Case expressions. A failure anywhere below ends with the function returning
        ' Nothing.
        Try

            ' Case expressions are evaluated top to bottom at run time, many of them from session
            ' labels, and the first one equal to pCombo wins. If two configured labels produce the
            ' same caption, only the earlier case can be reached for it. A session label that is
            ' Nothing concatenates as an empty string, so a missing Activity_CustomLabel turns the
            ' activity case into the bare caption " ID".
            Select Case pCombo

                ' Combined activity-and-expense list. When the employee-control rule applies, it
                ' lists only items the user is linked to through control types 2 and 3; otherwise
                ' it lists every active item from both tables.
                Case "Time Expense Item"
                    'EctrType=0 - OR 1 - OR 2 are based on enumEcontrolType
                    'EctrType=0 Employee Control
                    'EctrType=1 Project Control
                    'EctrType=2 Activity Control
                    'EctrType=3 Other Control
                    If (Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ' The condition uses And, not AndAlso, so gs_UserID is read and converted
                        ' even when security is off; a missing user ID then throws and the
                        ' function returns Nothing. The restricted query is used only when
                        ' employee control is not skipped, security is on, and the user ID is not
                        ' SUPERVISOR in any letter case.
                        ls_SQLString = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID ,TimeExpenseID.Description "
                        ' pComboOrder is pasted in unquoted, so a value such as 3 yields the
                        ' constant column "3 as ComboOrder" on every row. The flags are still 0
                        ' here, giving "0 as CustomValues, 0 as IsNumericValue". The same tail
                        ' appears in every case.
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ' The derived table renames both sources to ActivityID, Description and
                        ' InActive so the two SELECTs line up for the UNION. It carries the
                        ' EmployeeControl columns along as EctrID and EctrType so the outer WHERE
                        ' can filter on them.
                        ls_SQLString = ls_SQLString & " FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Activity "
                        ls_SQLString = ls_SQLString & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        ' UNION drops only rows that match in every column. The outer SELECT
                        ' DISTINCT keeps just ID and Description, so an item linked by several
                        ' control rows is listed once.
                        ls_SQLString = ls_SQLString & " UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive,EmployeeControl.EmployeeID AS EctrID,EmployeeControl.ControlType AS EctrType FROM Expense "
                        ls_SQLString = ls_SQLString & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID) "
                        ' Each single quote in the user ID is doubled so the value stays inside
                        ' the SQL literal: an ID of AB'C becomes 'AB''C'. The inactive test uses
                        ' the InActive name given inside the derived table.
                        ls_SQLString = ls_SQLString & " TimeExpenseID WHERE Inactive=0 AND EctrID='" & Session("gs_UserID").ToString.Replace("'", "''") & "' AND (EctrType=2 OR EctrType=3 )"

                    Else
                        ' Unrestricted path: the same two-table union without EmployeeControl.
                        ' Each distinct ID and description pair appears once, and with no ORDER BY
                        ' the row order is left to the database.
                        ls_SQLString = "SELECT DISTINCT TimeExpenseID.ActivityID AS ID ,TimeExpenseID.Description"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM (Select Activity.ActivityID AS ActivityID,ActivityDescription AS Description,Isinactive as InActive FROM Activity "
                        ls_SQLString = ls_SQLString & "UNION Select ExpID as ActivityID,ExpDescription as Description,IsInactive as InActive FROM Expense) TimeExpenseID "
                        ls_SQLString = ls_SQLString & "WHERE Inactive=0 "
                    End If

                ' Matches either the plain activity ID caption or the time-entry variant built
                ' from TECustomLabel, so both filter fields share one list. Slot 1 of the result
                ' becomes Activity.
                Case Session("Activity_CustomLabel") & " ID", Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " " & "ID"

                    ls_ComboTable = "Activity"
                    ' The restricted query keeps activities joined to the user with control type 2
                    ' and counts a null isInActive as active.
                    If (Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ls_SQLString = "SELECT ActivityID AS [Activity ID], ActivityDescription AS [Activity Description]"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Activity "
                        ls_SQLString = ls_SQLString & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                        ls_SQLString = ls_SQLString & " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=2)) "   'Filters inactive activities.
                        ls_SQLString = ls_SQLString & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_SQLString = ls_SQLString & " ORDER BY ActivityID "
                    Else
                        ' Unrestricted activities require isInActive = 0 exactly, so a row with a
                        ' null isInActive is left out here, while the restricted query keeps it.
                        ls_SQLString = "SELECT ActivityID AS [Activity ID], ActivityDescription AS [Activity Description]"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Activity WHERE isInActive=0 ORDER BY ActivityID;"
                    End If

                ' Yes/no cases like this one set both flags to -1 before building the string, so
                ' the query returns "-1 as CustomValues, -1 as IsNumericValue". Every case in this
                ' method that sets CustomValues to -1 returns a readable label first and the raw
                ' stored value second.
                Case Session("Activity_CustomLabel") & " Billable"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ' DISTINCT covers the whole row, label and raw value together. If
                        ' ActivityBillable held -1, 0 and 1, the list would show Yes/-1, No/0 and
                        ' No/1: three rows, two with the same label. Ordering by the raw value
                        ' puts -1 (Yes) before 0 (No).
                        ls_SQLString = "SELECT DISTINCT IIF(ActivityBillable=-1,'Yes (Billable Activities Only)','No (Non-Billable Activities Only)') AS [Activity Is Billable],ActivityBillable"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"
                    Else
                        ' Non-Jet form of the same query. Its ELSE branch, like a false IIF in the
                        ' Jet form, gives every value other than -1, null included, the No label.
                        ls_SQLString = "SELECT DISTINCT CASE ActivityBillable WHEN -1 THEN 'Yes (Billable Activities Only)' ELSE 'No (Non-Billable Activities Only)' END AS [Activity Is Billable],ActivityBillable"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Activity WHERE isInActive=0 ORDER BY ActivityBillable;"
                    End If

                Case Session("Activity_CustomLabel") & " Group"

                    ' Group lists return the group key and its name with both flags at 0. Without
                    ' DISTINCT, each ActivityGroup record is one row.
                    ls_SQLString = "SELECT AGID AS [Activity Group ID], AGDesc AS Description"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM ActivityGroup ORDER BY AGID;"

                ' Reached by either the plain budget caption or the project-prefixed one; both
                ' give the same Budget list, and slot 1 stays unset.
                Case Session("Budget_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"

                    ls_SQLString = "SELECT BudgetID AS [Budget ID], BudgetGroupDesc AS Description"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Budget ORDER BY BudgetID;"

                ' Three captions (plain, payment and project-prefixed) map to one client list
                ' ordered by ClientID, and slot 1 becomes Client.
                Case Session("Client_CustomLabel") & " ID", "Payment " & Session("Client_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"

                    ls_ComboTable = "Client"
                    ls_SQLString = "SELECT ClientID AS [Client ID], ClientCompany AS [Client Company]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Client ORDER BY ClientID;"

                Case Session("Client_CustomLabel") & " Zip Code"

                    ' DISTINCT gives one row per zip code shared by many clients. The Sel,
                    ' ComboOrder and flag columns are constants, so they never split rows.
                    ls_SQLString = "SELECT DISTINCT ClientZip AS [Client Zip Code]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"     'Filters out empty zip codes.

                Case Session("Client_CustomLabel") & " Group"

                    ls_SQLString = "SELECT CGID AS [Client Group ID], CGName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM ClientGroup ORDER BY CGID;"

                ' Eight captions all resolve to the same employee list: employee, time entry,
                ' expense log, time expense, project and client manager, journal, and employee
                ' manager. Slot 1 becomes Employee. Because this case comes early, a later case
                ' whose caption evaluates to one of these strings is never reached for that
                ' caption.
                Case Session("gs_Employee_CusLabels_0") & " ID", Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Manager", Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID",
                "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID", Session("Client_CustomLabel") & " Manager", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Employee_CusLabels_0") & " Manager"

                    ls_ComboTable = "Employee"
                    ls_SQLString = "SELECT EmployeeID AS [Employee ID], EmpLName AS [Last Name]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Employee ORDER BY EmployeeID;"

                Case Session("gs_Employee_CusLabels_0") & " Department"

                    ' Unlike the zip-code case, only nulls are filtered out, so an empty-string
                    ' department is listed as its own row.
                    ls_SQLString = "SELECT DISTINCT EmpDepartment AS [Employee Department]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"

                Case Session("gs_Employee_CusLabels_0") & " Title"

                    ' Distinct non-null titles in ascending order; both flags stay 0 because the
                    ' values are shown as stored.
                    ls_SQLString = "SELECT DISTINCT EmpTitle AS [Employee Title]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"

                Case Session("gs_Employee_CusLabels_0") & " Group"

                    ' Employee groups by key with their names, one row per EmployeeGroup record.
                    ls_SQLString = "SELECT EGID AS [Employee Group ID], EGName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM EmployeeGroup ORDER BY EGID;"

                ' Expense ID list for the expense caption and its expense-log variant. Its queries
                ' match those of the ELCustomLabel ID case further down, but this case leaves slot
                ' 1 unset.
                Case Session("EC_CustomLabel") & " ID", Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"

                    If (Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ' Restricted expenses use control type 3 and count a null isInActive as
                        ' active; the unrestricted query lists every expense regardless of
                        ' isInActive.
                        ls_SQLString = "SELECT ExpID AS [Expense ID], ExpDescription As Description"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Expense "
                        ls_SQLString = ls_SQLString & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        ls_SQLString = ls_SQLString & " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=3)) "          'Filters inactive expenses.
                        ls_SQLString = ls_SQLString & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_SQLString = ls_SQLString & " ORDER BY ExpID "
                    Else
                        ls_SQLString = "SELECT ExpID AS [Expense ID], ExpDescription AS Description"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Expense ORDER BY ExpID;"
                    End If

                Case Session("EC_CustomLabel") & " Group"

                    ' Expense groups keyed by XGID with their names; flags stay 0.
                    ls_SQLString = "SELECT XGID AS [Expense Group ID], XGName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM ExpenseGroup ORDER BY XGID;"

                ' Values come from ExpenseLog rows, so only billable states that actually occur in
                ' logged expenses are offered, ordered -1 (Yes) before 0 (No).
                Case Session("ELCustomLabel") & " Billable"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(ELBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ELBillable"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY ELBillable;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ELBillable"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY ELBillable;"
                    End If

                ' Only CustomValues is set. IsNumericValue stays 0 because ELBilled is compared
                ' with the text 'P', giving "-1 as CustomValues, 0 as IsNumericValue". Null
                ' ELBilled rows are dropped, so a log holding 'P' and 'N' yields two rows, and
                ' ORDER BY ELBilled DESC lists 'P' (Yes) before 'N' (No).
                Case Session("ELCustomLabel") & " Billed"

                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ' Jet's ISNULL takes one argument and tests for null, hence NOT
                        ' ISNULL(...). The non-Jet query uses IS NOT NULL because SQL Server's
                        ' ISNULL substitutes a value instead of testing.
                        ls_SQLString = "SELECT DISTINCT IIF(ELBilled='P','Yes (Billed Expenses Only)','No (Un-billed Expenses Only)') AS [Expense Items Billed],ELBilled"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog WHERE NOT ISNULL(ELBilled) ORDER BY ELBilled Desc;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELBilled WHEN 'P' THEN 'Yes (Billed Expenses Only)' ELSE 'No (Un-billed Expenses Only)' END AS [Expense Items_Billed],ELBilled"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog WHERE ELBilled IS NOT NULL ORDER BY ELBilled Desc;"
                    End If

                ' Same expense lists as the expense ID case, but reached through the expense-log
                ' caption, and slot 1 becomes Expense.
                Case Session("ELCustomLabel") & " ID"

                    ls_ComboTable = "Expense"
                    If (Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ls_SQLString = "SELECT ExpID AS [Expense ID], ExpDescription AS Description"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Expense "
                        ls_SQLString = ls_SQLString & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                        ls_SQLString = ls_SQLString & " WHERE ((EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=3)) "          'Filters inactive expenses.
                        ls_SQLString = ls_SQLString & " AND (isInActive = 0 OR isInActive IS NULL) "
                        ls_SQLString = ls_SQLString & " ORDER BY ExpID "
                    Else
                        ls_SQLString = "SELECT ExpID AS [Expense ID], ExpDescription AS Description"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Expense ORDER BY ExpID;"
                    End If

                ' Matches either a fixed caption or one built from the custom flag label, so both
                ' spellings reach the ELFlag1 list. Null flags are excluded; with stored values -1
                ' and 0 the rows come out Yes, then No.
                Case "Exp Log Flag 1", Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(ELFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],ELFlag1"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog  WHERE ELFlag1 IS NOT NULL ORDER BY ELFlag1;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],ELFlag1"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog  WHERE ELFlag1 IS NOT NULL ORDER BY ELFlag1;"
                    End If

                ' Flag 2 follows the Flag 1 pattern on its own column but is reached only through
                ' the custom-label caption, with no fixed-text alternative.
                Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(ELFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],ELFlag2"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog  WHERE ELFlag2 IS NOT NULL ORDER BY ELFlag2;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],ELFlag2"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog  WHERE ELFlag2 IS NOT NULL ORDER BY ELFlag2;"
                    End If

                ' Flag 3 likewise has only the custom-label caption; its queries differ from Flag
                ' 2 only in the column tested.
                Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(ELFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],ELFlag3"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog  WHERE ELFlag3 IS NOT NULL ORDER BY ELFlag3;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],ELFlag3"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog WHERE ELFlag3 IS NOT NULL ORDER BY ELFlag3;"
                    End If

                ' Approval is read from ELPosted, and nulls are not filtered. DISTINCT treats
                ' nulls as equal, so a null ELPosted shows as one extra No row beside ELPosted =
                ' 0.
                Case Session("ELCustomLabel") & " Approved"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ' IIF with a null comparison takes the false part, which is why a null
                        ' ELPosted reads as No in the Jet form as well.
                        ls_SQLString = "SELECT DISTINCT IIF(ELPosted=-1,'Yes (Approved Expenses Only)','No (Unapproved Expenses Only)') AS [Expense Is Posted],ELPosted"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY ELPosted;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELPosted WHEN -1 THEN 'Yes (Approved Expenses Only)' ELSE 'No (Unapproved Expenses Only)' END AS [Expense Is Posted],ELPosted"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY ELPosted;"
                    End If

                ' Eight captions share one project list and set slot 1 to Project. The restricted
                ' query keeps projects joined to the user with control type 1 and has no ORDER BY
                ' or inactive filter. The unrestricted query lists all projects by ID.
                Case Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " " & "ID", Session("gs_Project_CusLabels_0") & " ID", Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "Transaction " & Session("gs_Project_CusLabels_0") & " ID",
                Session("gs_Project_CusLabels_0") & " ID (PC)", "Time Expense " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"

                    ls_ComboTable = "Project"
                    If (Session("fb_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True) And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then
                        ls_SQLString = "SELECT ProjectID AS [Project ID], ProjectName AS [Project Name]"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                        ls_SQLString = ls_SQLString & " WHERE (EmployeeControl.EmployeeID='" & Session("gs_UserID").ToString.Replace("'", "''") & "') AND (EmployeeControl.ControlType=1) "
                    Else
                        ls_SQLString = "SELECT ProjectID AS [Project ID], ProjectName AS [Project Name]"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Project ORDER BY ProjectID;"
                    End If

                Case "Parent " & Session("gs_Project_CusLabels_0") & " ID"

                    ' Lists projects that are the parent of some project. The second copy of
                    ' Project, Q, supplies each parent's name through ParentProjectID =
                    ' Q.ProjectID, and DISTINCT collapses a parent with several children to one
                    ' row. Projects with no parent find no match in the join and never appear as
                    ' parents.
                    ls_SQLString = "Select DISTINCT ParentProjectID AS [Parent Project ID],Q.ProjectName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NOT NULL OR ProjectIsPhase = 0 ;"

                ' Reached by the plain fee schedule caption or the project-prefixed one. Schedules
                ' with a null status are listed together with those marked 'Active'.
                Case "Fee Schedule ID", Session("gs_Project_CusLabels_0") & " Fee Schedule"

                    ls_SQLString = "SELECT FSID AS [Fee Schedule ID], FSName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM FeeSchedule  WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"                     'Lists only active fee schedules.

                Case "Payment ID"

                    ' Returns PayID with its ClientID as the second column, neither aliased, so
                    ' the headers are the table's column names.
                    ls_SQLString = "SELECT PayID, ClientID"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Payment ORDER BY PayID;"

                ' Retainer flag from Payment. Nulls are not filtered, so a null PayRetainer
                ' appears as its own No row.
                Case "Payment Retainer"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(PayRetainer=-1,'Yes (Retainer Payments Only)','No (Non-Retainer Payments Only)') AS [Payment Is Retainer],PayRetainer"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Payment ORDER BY PayRetainer;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE PayRetainer WHEN -1 THEN 'Yes (Retainer Payments Only)' ELSE 'No (Non-Retainer Payments Only)' END AS [Payment Is Retainer],PayRetainer"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Payment ORDER BY PayRetainer;"
                    End If

                Case Session("gs_Project_CusLabels_0") & " Contract Type"

                    ' Distinct non-null contract types; an empty string would still be listed as a
                    ' value.
                    ls_SQLString = "SELECT DISTINCT ProjectConType AS [Project Contract Type]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"

                Case Session("gs_Project_CusLabels_0") & " Status"

                    ' Distinct non-null project statuses in ascending order, flags left at 0.
                    ls_SQLString = "SELECT DISTINCT ProjectStatus AS [Project Status]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"

                Case Session("gs_Project_CusLabels_0") & " Group"

                    ' Project groups keyed by PGID with their names.
                    ls_SQLString = "SELECT PGID AS [Project Group ID], PGName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM ProjectGroup ORDER BY PGID;"

                ' Reimbursable values come from ExpenseLog; nulls are not filtered, so a null
                ' Reimbursable shows under the No label as a separate row.
                Case "Time Expense Reimbursable"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(Reimbursable=-1,'Yes (Reimbursable Expenses Only)','No (Non-Reimbursable Expenses Only)') AS [Expense Is Reimbursable],Reimbursable"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY Reimbursable;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE Reimbursable WHEN -1 THEN 'Yes (Reimbursable Expenses Only)' ELSE 'No (Non-Reimbursable Expenses Only)' END AS [Expense Is Reimbursable],Reimbursable"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY Reimbursable;"
                    End If

                ' Reads TimeEntry.TEBill. The Time Expense Billable case that follows reads the
                ' same column name from TimeExpense, with different label wording.
                Case Session("TECustomLabel") & " Bill"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Entries Only)','No (Non-Billable Time Entries Only)') AS [TimeEntries Billable],TEBill"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry ORDER BY TEBill;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Entries Only)' ELSE 'No (Non-Billable Time Entries Only)' END AS [TimeEntries Billable],TEBill"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry ORDER BY TEBill;"
                    End If

                ' TimeExpense version of the billable flag; -1 sorts first, so Yes precedes No.
                Case "Time Expense Billable"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEBill=-1,'Yes (Billable Time Expense Only)','No (Non-Billable Time Expense Only)') AS [TimeExpense Billable],TEBill"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense ORDER BY TEBill;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEBill WHEN -1 THEN 'Yes (Billable Time Expense Only)' ELSE 'No (Non-Billable Time Expense Only)' END AS [TimeExpense Billable],TEBill"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense ORDER BY TEBill;"
                    End If

                ' ELPaid from ExpenseLog with no null filter; as in the other unfiltered flag
                ' lists, a null shows under the No label.
                Case Session("EC_CustomLabel") & " Paid to Employee"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(ELPaid=-1,'Yes (Expenses Paid)','No (Expenses Not Paid)') AS [Expense Paid],ELPaid"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY ELPaid;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ELPaid WHEN -1 THEN 'Yes (Expenses Paid)' ELSE 'No (Expenses Not Paid)' END AS [Expense Paid],ELPaid"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog ORDER BY ELPaid;"
                    End If

                ' IsProduct gets plain Yes/No labels, and null rows are excluded in both dialects.
                Case Session("EC_CustomLabel") & " is Product"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(IsProduct=-1,'Yes','No') AS [Expense Is Product],IsProduct"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog WHERE NOT ISNULL(IsProduct) ORDER BY IsProduct"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE IsProduct WHEN -1 THEN 'Yes' ELSE 'No' END AS [Expense Is Product],IsProduct"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM ExpenseLog WHERE IsProduct IS NOT NULL ORDER BY IsProduct"
                    End If

                ' Only active expenses (isInActive = 0) contribute billable values here, so a
                ' state found only on inactive expenses is not offered.
                Case Session("EC_CustomLabel") & " Billable"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(ExpBillable=-1,'Yes (Billable Expenses Only)','No (Non-Billable Expenses Only)') AS [Expense Is Billable],ExpBillable"       'Reads the Expense table, not the Expense Log table.
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE ExpBillable WHEN -1 THEN 'Yes (Billable Expenses Only)' ELSE 'No (Non-Billable Expenses Only)' END AS [Expense Is Billable],ExpBillable"      'Reads the Expense table, not the Expense Log table.
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Expense WHERE isInActive=0 ORDER BY ExpBillable;"
                    End If

                ' Same scheme as the expense-log billed case: CustomValues alone is -1,
                ' IsNumericValue stays 0 for the text 'P', and descending order puts 'P' (billed)
                ' ahead of 'N'. Any other non-null code also reads as un-billed but forms its own
                ' row.
                Case Session("TECustomLabel") & " Bill Status"

                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time Entries Only','Un-Billed Time Entries Only') AS [TimeEntries Bill Status],TEBillStatus"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time Entries Only' ELSE 'Un-Billed Time Entries Only' END AS [TimeEntries Bill Status],TEBillStatus"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"
                    End If

                ' TimeExpense copy of the bill-status list, with labels that name Time&Expense.
                Case "Time Expense Bill Status"

                    li_CustomValues = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEBillStatus='P','Billed Time&Expense Only','Un-Billed Time&Expense Only') AS [TimeExpense Bill Status],TEBillStatus"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE NOT ISNULL(TEBillStatus) ORDER BY TEBillStatus DESC;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEBillStatus WHEN 'P' THEN 'Billed Time&Expense Only' ELSE 'Un-Billed Time&Expense Only' END AS [TimeExpense Bill Status],TEBillStatus"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE TEBillStatus IS NOT NULL ORDER BY TEBillStatus DESC;"

                    End If

                ' Extra-work flag from TimeEntry, nulls excluded; -1 (extra time) is listed before
                ' 0 (regular time).
                Case Session("TECustomLabel") & " Extra Work"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Time Entry Extra Time Only)','No (Time Entry Regular Time Only)') AS [Time Entry Type],TExtraWork"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Time Entry Extra Time Only)' ELSE 'No (Time Entry Regular Time Only)' END AS [Time Entry Type],TExtraWork"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"
                    End If

                ' IsSub = -1 labels an entry as coming from a vendor. Every other non-null value
                ' reads as an employee entry, each distinct raw value giving its own row.
                Case "Time Expense is Vendor"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(IsSub=-1,'Yes (Vendor Entries Only)','No (Employee Entries Only)') AS [TimeExpense Type],IsSub"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE NOT ISNULL(IsSub) ORDER BY IsSub;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (Vendor Entries Only)' ELSE 'No (Employee Entries Only)' END AS [TimeExpense Type],IsSub"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    End If

                ' TimeExpense counterpart of the extra-work flag, with its own label text and
                ' alias.
                Case "Time Expense Extra"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEXtraWork=-1,'Yes (Extra Time Only)','No (Regular Time Only)') AS [Time Expense Type],TExtraWork"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE NOT ISNULL(TEXtraWork) ORDER BY TExtrawork;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEXtraWork WHEN -1 THEN 'Yes (Extra Time Only)' ELSE 'No (Regular Time Only)' END AS [Time Expense Type],TExtraWork"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE TEXtraWork IS NOT NULL ORDER BY TExtrawork;"
                    End If

                ' Despite the Time Expense caption, memo existence is read from
                ' TimeEntry.TEMemoExists.
                Case "Time Expense Memo Exists"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEMemoExists=-1,'Yes (Entries with memo Only)','No (Entries without memo Only)') AS [TimeEntry Memo],TEMemoExists"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE NOT ISNULL(TEMemoExists) ORDER BY TEMemoExists;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEMemoExists WHEN -1 THEN 'Yes (Entries with memo Only)' ELSE 'No (Entries without memo Only)' END  AS [TimeEntry Memo],TEMemoExists"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE TEMemoExists IS NOT NULL ORDER BY TEMemoExists;"
                    End If

                ' Both dialects keep only non-null IsInActive values, so -1 and 0 give the rows
                ' Yes (inactive) then No (active).
                Case Session("EC_CustomLabel") & " Is Inactive"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Expenses Only)','No (Active Expenses Only)') AS [Expense Status],IsInActive"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Expense WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE IsInActive WHEN -1 THEN 'Yes (Inactive Expenses Only)' ELSE 'No (Active Expenses Only)' END AS [Expense Status],IsInActive"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Expense WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If

                ' Activity counterpart of the inactive list, reading Activity.IsInActive.
                Case Session("Activity_CustomLabel") & " Is Inactive"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Activities Only)','No (Active Activities Only)') AS [Activity Status],IsInActive"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Activity WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        ls_SQLString = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Activities Only)' ELSE 'No (Active Activities Only)' END AS [Activity Status],IsInActive"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM Activity WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If

                ' Time-entry custom flags map TECustomLabelFlag1 to TEFlag1, and likewise for
                ' flags 2 and 3 below, all excluding nulls.
                Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag1")

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],TEFlag1"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],TEFlag1"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    End If

                Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag2")

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],TEFlag2"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],TEFlag2"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    End If

                Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag3")

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],TEFlag3"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],TEFlag3"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    End If

                ' The fixed-caption Time Expense flags read TEFlag1 to TEFlag3 from TimeExpense
                ' rather than TimeEntry.
                Case "Time Expense Flag 1"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEFlag1=-1,'Yes (Flag1 Checked)','No (Flag1 Unchecked)') AS [Flag1 Status],TEFlag1"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEFlag1 WHEN -1 THEN 'Yes (Flag1 Checked)' ELSE 'No (Flag1 Unchecked)' END AS [Flag1 Status],TEFlag1"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense  WHERE TEFlag1 IS NOT NULL ORDER BY TEFlag1;"
                    End If

                Case "Time Expense Flag 2"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEFlag2=-1,'Yes (Flag2 Checked)','No (Flag2 Unchecked)') AS [Flag2 Status],TEFlag2"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEFlag2 WHEN -1 THEN 'Yes (Flag2 Checked)' ELSE 'No (Flag2 Unchecked)' END AS [Flag2 Status],TEFlag2"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense  WHERE TEFlag2 IS NOT NULL ORDER BY TEFlag2;"
                    End If

                Case "Time Expense Flag 3"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEFlag3=-1,'Yes (Flag3 Checked)','No (Flag3 Unchecked)') AS [Flag3 Status],TEFlag3"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEFlag3 WHEN -1 THEN 'Yes (Flag3 Checked)' ELSE 'No (Flag3 Unchecked)' END AS [Flag3 Status],TEFlag3"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense  WHERE TEFlag3 IS NOT NULL ORDER BY TEFlag3;"
                    End If

                ' Both dialects map statuses 0 to 4 to text. A status outside that range gets a
                ' null label, because Switch with no true condition and CASE without ELSE both
                ' return null. The Jet query is ordered by ApprovalStatus; the non-Jet query has
                ' no ORDER BY.
                Case "Time Expense Approval Status"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ' Switch takes condition and value pairs and returns the value of the
                        ' first true condition.
                        ls_SQLString = "SELECT DISTINCT Switch(ApprovalStatus=0,'No Status',ApprovalStatus=1,'Submitted',ApprovalStatus=2,'Approved',ApprovalStatus=3,'Forwaded',ApprovalStatus=4,'Rejected')"
                        ls_SQLString = ls_SQLString & " AS [TimeExpense Approval Status],ApprovalStatus"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL) "
                        ls_SQLString = ls_SQLString & "ORDER BY ApprovalStatus;"
                    Else
                        ls_SQLString = "Select DISTINCT CASE ApprovalStatus "
                        ls_SQLString = ls_SQLString & "WHEN 0 THEN 'No Status' "
                        ls_SQLString = ls_SQLString & "WHEN 1 THEN 'Submitted' "
                        ls_SQLString = ls_SQLString & "WHEN 2 THEN 'Approved' "
                        ls_SQLString = ls_SQLString & "WHEN 3 THEN 'Forwaded' "
                        ls_SQLString = ls_SQLString & "WHEN 4 THEN 'Rejected' "
                        ls_SQLString = ls_SQLString & "END "
                        ls_SQLString = ls_SQLString & "AS [TimeExpense Approval Status],ApprovalStatus"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE (ApprovalStatus Is Not NULL)"
                    End If

                ' Overtime flag from TimeEntry with nulls excluded, giving Yes/-1 then No/0.
                Case Session("TECustomLabel") & " OT"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeEntry Type],TEOT"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeEntry Type],TEOT"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeEntry WHERE TEOT IS NOT NULL ORDER BY TEOT;"
                    End If

                ' TimeExpense copy of the overtime list.
                Case "Time Expense Overtime"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEOT=-1,'Yes (Over Time Only)','No (Regular Time Only)') AS [TimeExpense Type],TEOT"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE NOT ISNULL(TEOT) ORDER BY TEOT;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEOT WHEN -1 THEN 'Yes (Over Time Only)' ELSE 'No (Regular Time Only)' END AS [TimeExpense Type],TEOT"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TimeExpense WHERE TEOT IS NOT NULL ORDER BY TEOT;"
                    End If

                ' Approval for time entries is read from TEPosted; rows come out Yes (-1) before
                ' No (0).
                Case Session("TECustomLabel") & " Approved"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time Entries Only)','No (Unapproved Time Entries Only)') AS [Time Entries Posted Status],TEPosted"       'Filters out null posted statuses.
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time Entries Only)' ELSE 'No (Unapproved Time Entries Only)' END AS [Time Entries Approval Status],TEPosted"       'Filters out null posted statuses.
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "  FROM TimeEntry WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    End If

                ' TimeExpense version of the approval list, again from TEPosted with nulls
                ' excluded.
                Case "Time Expense Approved"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(TEPosted=-1,'Yes (Approved Time & Expense Only)','No (Un-Approved Time & Expense Only)') AS [TimeExpense Approved Status],TEPosted"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE TEPosted WHEN -1 THEN 'Yes (Approved Time & Expense Only)' ELSE 'No (Un-Approved Time & Expense Only)' END AS [TimeExpense Approved Status],TEPosted"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "  FROM TimeExpense WHERE TEPosted IS NOT NULL ORDER BY TEPOSTED;"
                    End If

                Case "Transaction Inv Num"

                    ' Distinct non-null invoice numbers from TransactionTable, shown as stored
                    ' with both flags at 0.
                    ls_SQLString = "SELECT DISTINCT TransactionInvNum AS [Invoice Number]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"

                Case "Transaction Pay ID"

                    ' Distinct non-null PayID values from TransactionTable, unaliased.
                    ls_SQLString = "SELECT DISTINCT PayID"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"

                ' Five captions share this branch, each the employee label plus one custom field
                ' label. The nested Select Case compares pCombo with the same five expressions
                ' again to pick the matching EmpOther column.
                Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"),
                Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")

                    ' The captions are re-evaluated in the same order. With label 0 = "Employee"
                    ' and label 2 = "Region", pCombo "Employee Region" selects EmpOther2. If two
                    ' custom labels are equal, the lower-numbered column is always chosen.
                    Select Case pCombo
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1")
                            ls_EmpOtherField = "EmpOther1"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2")
                            ls_EmpOtherField = "EmpOther2"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3")
                            ls_EmpOtherField = "EmpOther3"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4")
                            ls_EmpOtherField = "EmpOther4"
                        Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
                            ls_EmpOtherField = "EmpOther5"
                    End Select

                    ' The column name comes from the fixed set EmpOther1 to EmpOther5, never from
                    ' pCombo text. Null and empty values are dropped, DISTINCT gives one row per
                    ' value, and the flags stay 0.
                    ls_SQLString = "SELECT DISTINCT " & ls_EmpOtherField & " "
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Employee "
                    ls_SQLString = ls_SQLString & "WHERE (" & ls_EmpOtherField & " IS NOT NULL) "
                    ls_SQLString = ls_SQLString & "AND (" & ls_EmpOtherField & " <> '');"

                ' Client custom fields follow the employee pattern with five ClientOther columns,
                ' keyed on Client_CustomLabel plus Client_CustomLabel_1 to _5.
                Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")

                    Select Case pCombo
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1")
                            ls_ClientOtherField = "ClientOther1"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2")
                            ls_ClientOtherField = "ClientOther2"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3")
                            ls_ClientOtherField = "ClientOther3"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4")
                            ls_ClientOtherField = "ClientOther4"
                        Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
                            ls_ClientOtherField = "ClientOther5"
                    End Select

                    ' Builds the distinct, non-empty value list for the chosen ClientOther column;
                    ' no ORDER BY is added.
                    ls_SQLString = "SELECT DISTINCT " & ls_ClientOtherField & ""
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Client "
                    ls_SQLString = ls_SQLString & "WHERE (" & ls_ClientOtherField & " IS NOT NULL) "
                    ls_SQLString = ls_SQLString & "AND (" & ls_ClientOtherField & " <> '');"

                ' Project custom fields use seven labels, gs_Project_CusLabels_1 to _7, mapped to
                ' ProjectOther1 to ProjectOther7 in the same first-match order.
                Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"),
                Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")

                    Select Case pCombo
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1")
                            ls_ProjectOtherField = "ProjectOther1"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2")
                            ls_ProjectOtherField = "ProjectOther2"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3")
                            ls_ProjectOtherField = "ProjectOther3"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4")
                            ls_ProjectOtherField = "ProjectOther4"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5")
                            ls_ProjectOtherField = "ProjectOther5"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6")
                            ls_ProjectOtherField = "ProjectOther6"
                        Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")
                            ls_ProjectOtherField = "ProjectOther7"
                    End Select

                    ' Same shape as the employee and client custom lists, applied to Project.
                    ls_SQLString = "SELECT DISTINCT " & ls_ProjectOtherField & " "
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Project "
                    ls_SQLString = ls_SQLString & "WHERE (" & ls_ProjectOtherField & " IS NOT NULL) "
                    ls_SQLString = ls_SQLString & "AND (" & ls_ProjectOtherField & " <> '');"

                ' Only CustomValues is set, because PayMethod holds character codes '1' to '9' and
                ' 'A' that are compared as text. A code outside that set gets a null label in both
                ' dialects.
                Case "Payment Method"

                    li_CustomValues = -1
                    If lb_IsJet = True Then                                                        'JET uses a SWITCH statement to capture all methods of payment
                        ' Switch pairs each PayMethod code with its display name; the query
                        ' continues across the next string.
                        ls_SQLString = "Select DISTINCT SWITCH(PayMethod='1','Check',PayMethod='2','Cash',PayMethod='3','Credit ',PayMethod='4','Write-Off',PayMethod='5','Other',"
                        ls_SQLString = ls_SQLString & "PayMethod='6','Debit',PayMethod='7','Credit-Card',PayMethod='8','EFT',PayMethod='9','Money-Order',PayMethod='A','Used-Retainer') As  [Payment Method],PayMethod "
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Payment "
                    Else
                        ' The non-Jet CASE maps the same codes. Neither dialect has a WHERE or
                        ' ORDER BY here, so a null PayMethod also appears, as a row with a null
                        ' label.
                        ls_SQLString = "Select DISTINCT CASE PayMethod "
                        ls_SQLString = ls_SQLString & "WHEN '1' THEN 'Check' "
                        ls_SQLString = ls_SQLString & "WHEN '2' THEN 'Cash' "
                        ls_SQLString = ls_SQLString & "WHEN '3' THEN 'Credit' "
                        ls_SQLString = ls_SQLString & "WHEN '4' THEN 'Write-Off' "
                        ls_SQLString = ls_SQLString & "WHEN '5' THEN 'Other' "
                        ls_SQLString = ls_SQLString & "WHEN '6' THEN 'Debit' "
                        ls_SQLString = ls_SQLString & "WHEN '7' THEN 'Credit-Card' "
                        ls_SQLString = ls_SQLString & "WHEN '8' THEN 'EFT' "
                        ls_SQLString = ls_SQLString & "WHEN '9' THEN 'Money-Order' "
                        ls_SQLString = ls_SQLString & "WHEN 'A' THEN 'Used-Retainer' "
                        ls_SQLString = ls_SQLString & "END "
                        ls_SQLString = ls_SQLString & "As  [Payment Method],PayMethod "
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "FROM Payment"
                    End If

                Case "Time Expense Bill Rate"

                    ' Only IsNumericValue is set. Rates are numbers but are shown as stored, with
                    ' no separate label column, so CustomValues stays 0. Each distinct non-null
                    ' rate is one row in ascending order, for example 75 before 120.
                    li_IsNumericValue = -1
                    ls_SQLString = "SELECT DISTINCT TEBillRate AS [Bill Rate] "
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY TEBillRate;"

                Case "Time Expense Cost Rate"

                    ' Cost rates work the same way as bill rates, read from TECostRate.
                    li_IsNumericValue = -1
                    ls_SQLString = "SELECT DISTINCT TECostRate  AS [Cost Rate]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY TECostRate;"

                Case "Fee Schedule Status"

                    ' Fee schedule statuses with no null filter, so a null status can appear as an
                    ' empty entry.
                    ls_SQLString = "SELECT DISTINCT Status "
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM FeeSchedule ORDER BY Status"

                Case "Expense Fee Schedule Status"

                    ' Status list for expense fee schedules from FeeScheduleExp, with the same
                    ' null handling.
                    ls_SQLString = "SELECT DISTINCT Status "
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM FeeScheduleExp ORDER BY Status"

                Case "Expense Fee Schedule ID"

                    ' As with project fee schedules, a null status counts as active alongside
                    ' 'Active'.
                    ls_SQLString = "SELECT FSExpID AS [Expense Fee Schedule ID], FSName AS Name"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM FeeScheduleExp  WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"      'Lists only active expense fee schedules.

                Case Session("Client_CustomLabel") & " Status"

                    ' Distinct non-null client statuses, flags at 0.
                    ls_SQLString = "SELECT DISTINCT Status"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Client WHERE Status IS NOT NULL ORDER BY Status"

                Case "Journal Type"

                    ' Journal types show Description with the JType key as the raw column and both
                    ' flags at -1; rows are ordered by the description text, not by the key.
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    ls_SQLString = "SELECT DISTINCT Description AS [Journal Type],JType"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM  ProjectJournaltype ORDER BY Description"

                Case Session("gs_Employee_CusLabels_0") & " Status"

                    ' Distinct non-null employee statuses.
                    ls_SQLString = "SELECT DISTINCT Status"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & " FROM Employee WHERE Status IS NOT NULL ORDER BY Status;"

                Case Session("VNDRCustonLabel") & " Records"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ' The vendor and employee labels are built into the text. With
                        ' VNDRCustonLabel "Vendor" and employee label "Staff", the rows read 'Yes
                        ' (Vendor Records Only)' and 'No (Staff Records Only)', and the alias
                        ' becomes [VendorRecords] because no space is added before Records.
                        ls_SQLString = "SELECT DISTINCT IIF(IsSub=-1,'Yes (" & Session("VNDRCustonLabel") & " Records Only)','No (" & Session("gs_Employee_CusLabels_0") & " Records Only)') AS [" & Session("VNDRCustonLabel") & "Records],IsSub"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "  FROM Employee WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    Else
                        ls_SQLString = "SELECT DISTINCT CASE IsSub WHEN -1 THEN 'Yes (" & Session("VNDRCustonLabel") & " Records Only)' ELSE 'No (" & Session("gs_Employee_CusLabels_0") & " Records Only)' END AS [" & Session("VNDRCustonLabel") & "Records],IsSub"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & "  FROM Employee WHERE IsSub IS NOT NULL ORDER BY IsSub;"
                    End If

                Case "Account ID"

                    ' Account list by ID with account names, flags at 0.
                    ls_SQLString = "SELECT AccountID AS [Account ID],AccountName AS [Account Name]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM AccountList ORDER BY AccountID;"

                Case "Account Type"

                    ' Account types show the name with AccountTypeID as the raw column; rows are
                    ' ordered by name.
                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    ls_SQLString = "SELECT DISTINCT AccountTypeName AS [Account Type],AccountTypeID"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM  AccountTypeList ORDER BY AccountTypeName"

                ' Inactive accounts flag from AccountList, nulls excluded, Yes/-1 before No/0.
                Case "Account Is Inactive"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(IsInActive=-1,'Yes (Inactive Accounts Only)','No (Active Accounts Only)') AS [Account Status],IsInActive"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM AccountList WHERE NOT ISNULL(IsInActive) ORDER BY IsInActive;"
                    Else
                        ls_SQLString = "SELECT DISTINCT  CASE IsInActive WHEN -1 THEN 'Yes (Inactive Accounts Only)' ELSE 'No (Active Accounts Only)' END AS [Account Status],IsInActive"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM AccountList WHERE IsInActive IS NOT NULL ORDER BY IsInActive;"
                    End If

                Case Session("PurchaseOrder_CustomLabel") & " Number"

                    ' Distinct non-null purchase order numbers.
                    ls_SQLString = "SELECT DISTINCT PONumber AS [Purchase Order Number] "
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM PurchaseOrder WHERE PONumber IS NOT NULL ORDER BY PONumber;"

                Case Session("VNDRCustonLabel") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID"

                    ' Vendors are Employee rows with any nonzero IsSub; a null IsSub fails the
                    ' comparison and is left out.
                    ls_SQLString = "SELECT EmployeeID AS [Vendor ID], EmpLName AS [Last Name]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"

                Case Session("VNDRCustonLabel") & " Bill Number"

                    ' Distinct non-null bill numbers from VendorBill.
                    ls_SQLString = "SELECT DISTINCT BillNumber As [Vendor Bill Number]"
                    ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                    ls_SQLString = ls_SQLString & "FROM VendorBill WHERE BillNumber IS NOT NULL ORDER BY BillNumber;"

                ' Late-fee flag from TransactionTable with nulls excluded, so -1 (late fee) is
                ' listed before 0 (regular).
                Case "Late Fee Invoices"

                    li_CustomValues = -1
                    li_IsNumericValue = -1
                    If lb_IsJet = True Then
                        ls_SQLString = "SELECT DISTINCT IIF(IsLateFeeInvoice=-1,'Yes (Late Fee Invoices Only)','No (Regular Invoices Only)') AS [Show Late Fee Invoices],isLateFeeInvoice"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TransactionTable WHERE NOT ISNULL(IsLateFeeInvoice) ORDER BY IsLateFeeInvoice;"
                    Else
                        ls_SQLString = "SELECT DISTINCT  CASE IsLateFeeInvoice WHEN -1 THEN 'Yes (Late Fee Invoices Only)' ELSE 'No (Regular Invoices Only)' END AS [Show Late Fee Invoices],isLateFeeInvoice"
                        ls_SQLString = ls_SQLString & ",0 As Sel, " & pComboOrder & " as ComboOrder, " & li_CustomValues & " as CustomValues, " & li_IsNumericValue & " as IsNumericValue "
                        ls_SQLString = ls_SQLString & " FROM TransactionTable WHERE IsLateFeeInvoice IS NOT NULL ORDER BY IsLateFeeInvoice;"
                    End If

            End Select

            ' Slot 0 is Nothing when no case matched, and slot 1 is Nothing for every case that
            ' did not name a table.
            lsa_Temp(0) = ls_SQLString
            lsa_Temp(1) = ls_ComboTable
            ' The Integer flags are stored as their text, so slots 2 and 3 hold "-1" or "0".
            lsa_Temp(2) = li_CustomValues
            lsa_Temp(3) = li_IsNumericValue
            ' Assigning to the function name sets the return value. When no exception occurs, the
            ' function returns this array after End Try.
            fp_SetSQL = lsa_Temp

        Catch
        End Try

    End Function

#End Region

End Class
