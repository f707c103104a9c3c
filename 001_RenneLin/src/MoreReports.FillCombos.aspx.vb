' Fills the from/to value pickers of one report-filter row after the user picks which field that
' row filters on. A single page method matches the chosen field's display text against labels
' built from session values. Each match yields a SQL query, a fixed in-memory table, or both,
' along with the column names to bind. A second switch uses the field list's ID to pick that row's
' from/to lists, range/discrete options, text boxes and list images, then resets them. Short fixed
' lists are bound straight into the drop-downs. Query-backed fields switch the row to text boxes
' with pop-up list buttons, and the query result is stored in session.
Imports System.Text.RegularExpressions
Imports System.Web.UI
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.web.HttpContext
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.ReportSource.ReportDocumentBase
Imports System.Data
Imports System.Collections.Generic
Imports System.Data.OleDb
Imports ControlHoursChecker
Imports RenneLin.mdlReports
Imports Jayrock.Json
Imports Jayrock.JsonRpc


Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Entry point for one filter row; comboname must be one of the six field lists cmbField3 to
    ''' cmbField8, since those IDs are the only ones mapped to row controls further down. Apart from
    ''' the early exits, it runs in three stages: pick the data source for the chosen field, pick
    ''' and reset that row's controls, then bind or wire them. The field lists hold no state between
    ''' calls; everything comes from the list, the session and the page controls.
    ''' </summary>
    Private Sub fp_FillCombos(ByRef comboname As WebControls.DropDownList)

        ' For a DropDownList, Text returns the selected value, so a selected item whose value is
        ' blank or spaces leaves the row untouched.
        If comboname.Text.Trim = "" Then
            Exit Sub
        End If

        ' Second guard on the same selection; only a non-Nothing selected value gets past this
        ' point.
        If comboname.SelectedValue Is Nothing Then Exit Sub

        ' Any runtime error from here on, such as a failed query or a missing session value, jumps
        ' to the label at the end, which just returns. The controls then stay in whatever state
        ' the steps before the error left them.
        On Error GoTo SetComboError

        Dim sFirstField As String = ""
        Dim sSecondField As String = ""
        Dim sSQL As String = ""
        ' Only one of these two tables is filled, and only by the cases with a fixed set of
        ' choices or a helper lookup. Their row count decides later whether the row binds
        ' drop-downs or switches to text boxes, so a case that leaves both empty must set sSQL.
        Dim PayMethodDT As New DataTable
        Dim ItemLabelmDT As New DataTable
        ' The match is on the item's display text, not its value. Renaming a list item therefore
        ' changes which Case handles it.
        Dim DropDownLableStr As String = comboname.SelectedItem.Text

        Dim FirstLabel As String
        Dim SecondLabel As String
        Dim iTableDirection As Short
        Dim iDisplayOption As Short

        ' Most Case labels are built at run time from session custom labels. Select Case takes the
        ' first Case whose value equals the text, so when two built labels come out the same, only
        ' the earlier Case is used. Text that matches no Case leaves sSQL empty and both tables
        ' empty.
        Select Case DropDownLableStr
            Case "Time Expense Item"

                ' The list is limited to the user's own entries only when employee control isn't
                ' skipped, security is on, and the user ID in upper case isn't SUPERVISOR. VB's
                ' And evaluates all three parts, so gs_UserID must be set even when security is
                ' off.
                If Session("fb_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True _
                    And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    ' Each row has one column, ID, holding the code and description joined by " |.
                    ' ". For example, code A10 with description Design gives "A10 |. Design".
                    sSQL = "SELECT ActivityID + ' |. ' + ActivityDescription AS ID FROM Activity "

                    sSQL = sSQL & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                    ' Doubling single quotes keeps a user ID such as O'Neil inside the SQL literal
                    ' as O''Neil. EmployeeControl rows of type 2 join to activities here and rows
                    ' of type 3 to expenses below.
                    sSQL += " WHERE ((EmployeeControl.EmployeeID='" & _
                            Replace(Session.Item("gs_UserID"), "'", "''") & _
                                    "') AND (EmployeeControl.ControlType=2)) "
                    sSQL = sSQL & " AND (isInActive = 0 OR isInActive IS NULL) "


                    ' UNION merges the activity and expense lists and drops duplicate rows. The
                    ' final ORDER BY then sorts the combined result by the ID text.
                    sSQL = sSQL & " UNION "
                    sSQL = sSQL & "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense "
                    sSQL = sSQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "
                    sSQL += " WHERE ((EmployeeControl.EmployeeID='" & _
                    Replace(Session.Item("gs_UserID"), "'", "''") & _
                                "') AND (EmployeeControl.ControlType=3)) "
                    sSQL = sSQL & " AND (isInActive = 0 OR isInActive IS NULL) "

                    sSQL = sSQL & " ORDER BY ID;"

                Else
                    ' In the unrestricted branch only rows with isInActive equal to 0 are kept.
                    ' The restricted branch above also keeps rows where the flag is NULL.
                    sSQL = "SELECT ActivityID +' |. ' +  ActivityDescription as ID FROM Activity WHERE isInActive=0 "
                    sSQL = sSQL & "UNION "
                    sSQL = sSQL & "SELECT ExpID +' |. ' + ExpDescription as ID FROM Expense WHERE isInActive=0 ORDER BY ID;"

                End If
                sFirstField = "ID"
                sSecondField = "Description"

                FirstLabel = "ID"
                SecondLabel = "Description"

                iTableDirection = -1

            ' Both the plain activity label and the time-expense-prefixed form of it produce the
            ' same activity list.
            Case Session("Activity_CustomLabel") & " ID", Session("TECustomLabel") & " " & Session("Activity_CustomLabel") & " " & "ID"

                If Session("fb_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True _
                    And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    sSQL = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity "

                    sSQL = sSQL & " INNER JOIN EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                    sSQL += " WHERE ((EmployeeControl.EmployeeID='" & _
                            Replace(Session.Item("gs_UserID"), "'", "''") & _
                                    "') AND (EmployeeControl.ControlType=2)) "
                    sSQL = sSQL & " AND (isInActive = 0 OR isInActive IS NULL) "

                    sSQL = sSQL & " ORDER BY ActivityID "
                Else
                    ' Unrestricted activity list, active rows only, sorted by activity code rather
                    ' than by the combined ID text.
                    sSQL = "SELECT ActivityID +' |. ' + ActivityDescription AS ID FROM Activity WHERE isInActive=0 ORDER BY ActivityID;"
                End If

                sFirstField = "ActivityID"
                sSecondField = "ActivityDescription"
                FirstLabel = "Activity ID"
                SecondLabel = "Activity Description"
                iTableDirection = -1
            Case Session("Activity_CustomLabel") & " Billable"
                ' A two-row Yes/No table is built in memory instead of queried. Yes carries -1 and
                ' No carries 0, which matches VB's numeric value for True and False. The same
                ' shape, with BoolText as display text and BoolDBvalue as value, is reused by
                ' every Yes/No case below.
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Billable"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("Activity_CustomLabel") & " Group"
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    ' Jet has no two-argument ISNULL, so IIF(ISNULL(x),'',x) stands in for it; the
                    ' other branch uses ISNULL(x,''). In both, a missing description becomes an
                    ' empty string, so joining it with + still gives "AG1 |. " rather than a null
                    ' row.
                    sSQL = "SELECT AGID +' |. ' + IIF(ISNULL(AGDesc),'',AGDesc) AS ID FROM ActivityGroup ORDER BY AGID;"
                Else
                    sSQL = "SELECT AGID +' |. ' + ISNULL(AGDesc,'') AS ID FROM ActivityGroup ORDER BY AGID;"
                End If

                sFirstField = "AGID"
                sSecondField = "AGDesc"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1

            ' Budget list, offered for the plain budget label and for the project-prefixed form.
            Case Session("Budget_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Budget_CustomLabel") & " ID"
                sSQL = "SELECT BudgetID +' |. ' + BudgetGroupDesc AS ID FROM Budget ORDER BY BudgetID;"
                sFirstField = "BudgetID"
                sSecondField = "BudgetGroupDesc"
                FirstLabel = "ID"
                SecondLabel = "Desc"
                iTableDirection = -1

            ' Three labels (plain client, payment client and project client) share one client
            ' list, with a null company name turned into an empty string.
            Case Session("Client_CustomLabel") & " ID", "Payment " & Session("Client_CustomLabel") & " ID", Session("gs_Project_CusLabels_0") & " " & Session("Client_CustomLabel") & " ID"
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    sSQL = "SELECT ClientID + ' |. ' +  IIF(ISNULL(ClientCompany),'',ClientCompany) AS ID FROM Client ORDER BY ClientID;"
                Else
                    sSQL = "SELECT ClientID + ' |. ' +  ISNULL(ClientCompany,'') AS ID FROM Client ORDER BY ClientID;"
                End If
                sFirstField = "ClientID"
                sSecondField = "ClientCompany"
                FirstLabel = "ID"
                SecondLabel = "Company"
                iTableDirection = -1

            Case Session("Client_CustomLabel") & " Zip Code"
                ' DISTINCT gives each zip code once. Nulls and empty strings are excluded so the
                ' list never shows a blank entry.
                sSQL = "SELECT DISTINCT ClientZip AS ID FROM Client WHERE ClientZip IS NOT NULL AND ClientZip <> '' ORDER BY ClientZip;"
                sFirstField = "ClientZip"
                FirstLabel = "Zip Code"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("Client_CustomLabel") & " Group"
                If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sSQL = "SELECT CGID + ' |. ' +  IIF(ISNULL(CGName),'',CGName) AS ID FROM ClientGroup ORDER BY CGID;"
                Else
                    sSQL = "SELECT CGID + ' |. ' +  ISNULL(CGName,'') AS ID FROM ClientGroup ORDER BY CGID;"
                End If

                sFirstField = "CGID"
                sSecondField = "CGName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1

            ' Eight different labels, covering manager fields and time, expense and journal
            ' employee fields, all resolve to the same employee list of ID plus last name.
            Case Session("gs_Employee_CusLabels_0") & " ID", Session("ELCustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Manager", Session("TECustomLabel") & " " & Session("gs_Employee_CusLabels_0") & " ID", "Time Expense " & Session("gs_Employee_CusLabels_0") & " ID", Session("Client_CustomLabel") & " Manager", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Employee_CusLabels_0") & " ID", Session("gs_Employee_CusLabels_0") & " Manager"
                If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sSQL = "SELECT EmployeeID + ' |. ' +  IIF(ISNULL(EmpLName),'',EmpLName) AS ID FROM Employee ORDER BY EmployeeID;"
                Else
                    sSQL = "SELECT EmployeeID + ' |. ' +  ISNULL(EmpLName,'') AS ID FROM Employee ORDER BY EmployeeID;"
                End If
                sFirstField = "EmployeeID"
                sSecondField = "EmpLName"
                FirstLabel = "ID"
                SecondLabel = "Last Name"
                iTableDirection = -1

            Case Session("gs_Employee_CusLabels_0") & " Department"
                ' One row per distinct department; null departments are left out.
                sSQL = "SELECT DISTINCT EmpDepartment AS ID FROM Employee WHERE EmpDepartment IS NOT NULL ORDER BY EmpDepartment;"
                sFirstField = "EmpDepartment"
                FirstLabel = "Department"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("gs_Employee_CusLabels_0") & " Title"
                sSQL = "SELECT DISTINCT EmpTitle AS ID FROM Employee EmpTitle WHERE EmpTitle IS NOT NULL ORDER BY EmpTitle"
                sFirstField = "EmpTitle"
                FirstLabel = "Title"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("gs_Employee_CusLabels_0") & " Group"
                If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sSQL = "SELECT EGID + ' |. ' + IIF(ISNULL(EGName),'',EGName) AS ID FROM EmployeeGroup ORDER BY EGID;"
                Else
                    sSQL = "SELECT EGID + ' |. ' + ISNULL(EGName,'') AS ID FROM EmployeeGroup ORDER BY EGID;"
                End If

                sFirstField = "EGID"
                sSecondField = "EGName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1

            ' Expense items are limited through EmployeeControl type 3, the same rule as in the
            ' combined item list. This branch applies no inactive filter.
            Case Session("EC_CustomLabel") & " ID", Session("ELCustomLabel") & " " & Session("EC_CustomLabel") & " ID"
                If Session.Item("fb_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True _
                    And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    sSQL = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense "
                    sSQL = sSQL & " INNER JOIN EmployeeControl ON Expense.ExpID = EmployeeControl.ControlID "

                    sSQL += " WHERE ((EmployeeControl.EmployeeID='" & _
                     Replace(Session.Item("gs_UserID"), "'", "''") & _
                     "') AND (EmployeeControl.ControlType=3)) "
                    sSQL = sSQL & " ORDER BY ExpID "
                Else
                    sSQL = "SELECT ExpID + ' |. ' + ExpDescription AS ID FROM Expense ORDER BY ExpID;"
                End If
                sFirstField = "ExpID"
                sSecondField = "ExpDescription"
                FirstLabel = "ID"
                SecondLabel = "Description"
                iTableDirection = -1

            Case Session("EC_CustomLabel") & " Group"
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    sSQL = "SELECT XGID + ' |. ' + IIF(ISNULL(XGName),'',XGName) AS ID FROM ExpenseGroup ORDER BY XGID;"
                Else
                    sSQL = "SELECT XGID + ' |. ' + ISNULL(XGName,'') AS ID FROM ExpenseGroup ORDER BY XGID;"
                End If

                sFirstField = "XGID"
                sSecondField = "XGName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1

            ' This is the same Yes/No table as the activity billable case, selected here by the
            ' expense-log label.
            Case Session("ELCustomLabel") & " Billable"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Billable"
                iDisplayOption = 0
                iTableDirection = 0

            ' Billed uses character codes instead of -1/0: Yes maps to P and No maps to N, the
            ' same codes used by the time-expense bill-status list.
            Case Session("ELCustomLabel") & " Billed"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "P"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "N"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Billed"
                iDisplayOption = 0
                iTableDirection = 0

            ' The plain expense-log ID label always gets the full expense list. It has no per-user
            ' restriction, unlike the earlier expense Case.
            Case Session("ELCustomLabel") & " ID"
                sSQL = "SELECT ExpID + ' |. ' +  ExpDescription AS ID FROM Expense ORDER BY ExpID;"
                sFirstField = "ExpID"
                sSecondField = "ExpDescription"
                FirstLabel = "ID"
                SecondLabel = "Description"
                iTableDirection = -1

            ' The flag's visible name comes from session, so this Case matches only when the list
            ' item text equals the expense-log label, a space and the current flag name.
            Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)

                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Flag"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Flag"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Flag"
                iDisplayOption = 0
                iTableDirection = 0
            Case Session("ELCustomLabel") & " Approved"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Posted"
                iDisplayOption = 0
                iTableDirection = 0

            ' All of these project labels give the project list. Under restriction,
            ' EmployeeControl rows of type 1 join to projects, using the same quote doubling on
            ' the user ID as the other restricted cases.
            Case Session("ELCustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID", Session("TECustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID", "Transaction " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " ID (PC)", "Time Expense " & Session("gs_Project_CusLabels_0") & " ID", Session("gs_Project_CusLabels_0") & " Journal " & Session("gs_Project_CusLabels_0") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("gs_Project_CusLabels_0") & " ID"
                If Session.Item("fb_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True _
                 And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then

                    sSQL = "SELECT ProjectID  + ' |. ' + ProjectName AS ID "
                    sSQL = sSQL & "FROM Project INNER JOIN EmployeeControl ON Project.ProjectID = EmployeeControl.ControlID "
                    sSQL += " WHERE (EmployeeControl.EmployeeID='" & _
                        Replace(Session("gs_UserID"), "'", "''") & _
                          "') AND (EmployeeControl.ControlType=1) "
                Else
                    sSQL = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project ORDER BY ProjectID;"
                End If

                sFirstField = "ProjectID"
                sSecondField = "ProjectName"
                FirstLabel = "ID"
                SecondLabel = "Name"

                iTableDirection = -1

            Case "Parent " & Session("gs_Project_CusLabels_0") & " ID"
                ' The Project table is joined to itself through the alias Q, so each parent
                ' project ID is shown with its own name taken from the parent row. DISTINCT
                ' collapses children that share a parent.
                sSQL = "Select DISTINCT ParentProjectID + ' |. ' + Q.ProjectName AS ID "
                sSQL = sSQL & " FROM Project INNER JOIN (Select ProjectID,ProjectName FROM Project ) AS Q ON Project.ParentProjectID=Q.ProjectID WHERE ProjectIsPhase IS NOT NULL OR ProjectIsPhase = 0 ;"
                sFirstField = "ParentProjectID"
                sSecondField = "ProjectName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1

            Case "Fee Schedule ID", Session("gs_Project_CusLabels_0") & " Fee Schedule"
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    ' Only fee schedules with no status or with status Active are offered, with
                    ' the name turned into an empty string when it is null.
                    sSQL = "SELECT FSID + ' |. ' + IIF(ISNULL(FSName),'',FSName) AS ID FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID;"
                Else
                    sSQL = "SELECT FSID + ' |. ' + ISNULL(FSName,'') AS ID FROM FeeSchedule WHERE (status IS NULL OR status = 'Active') ORDER BY FSID"
                End If

                sFirstField = "FSID"
                sSecondField = "FSName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1
            Case "Payment ID"
                ' Payment IDs are shown with the client ID as their description, for example "P5
                ' |. C12".
                sSQL = "SELECT PayID + ' |. ' + ClientID AS ID FROM Payment ORDER BY PayID;"

                sFirstField = "PayID"
                sSecondField = "ClientID"
                FirstLabel = "ID"
                SecondLabel = "Client ID"

                iTableDirection = -1
            Case "Payment Retainer"
                ' Same two-row Yes/No table, with -1 and 0 as values.
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Payment Is Retainer"
                iDisplayOption = 0
                iTableDirection = 0
            Case Session("gs_Project_CusLabels_0") & " Contract Type"
                ' Distinct contract types taken from the projects themselves, not from a separate
                ' lookup table.
                sSQL = "SELECT DISTINCT ProjectConType AS ID FROM Project WHERE ProjectConType IS NOT NULL ORDER BY ProjectConType;"
                sFirstField = "ProjectConType"
                FirstLabel = "Contract Type"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("gs_Project_CusLabels_0") & " Status"
                sSQL = "SELECT DISTINCT ProjectStatus AS ID FROM Project WHERE ProjectStatus IS NOT NULL ORDER BY ProjectStatus;"
                sFirstField = "ProjectStatus"
                FirstLabel = "Status"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("gs_Project_CusLabels_0") & " Group"
                If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sSQL = "SELECT PGID + ' |. ' + IIF(ISNULL(PGName),'',PGName) AS ID FROM ProjectGroup ORDER BY PGID;"
                Else
                    sSQL = "SELECT PGID + ' |. ' + ISNULL(PGName,'') AS ID FROM ProjectGroup ORDER BY PGID;"
                End If

                sFirstField = "PGID"
                sSecondField = "PGName"
                FirstLabel = "ID"
                SecondLabel = "Name"

                iTableDirection = -1

            ' Reimbursable choices use the standard Yes/No table.
            Case "Time Expense Reimbursable"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Reimbursable"
                iDisplayOption = 0
                iTableDirection = 0

            ' Five labels share this billable Yes/No table. A label that appears in this list and
            ' also in a later Case is always handled here, because the first match wins.
            Case Session("TECustomLabel") & " Bill", "Time Expense Billable", Session("EC_CustomLabel") & " Paid to Employee", Session("EC_CustomLabel") & " is Product", Session("EC_CustomLabel") & " Billable"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Billable"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("TECustomLabel") & " Bill Status", "Time Expense Bill Status"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Billed"
                BillDR.Item("BoolDBvalue") = "P"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "UnBilled"
                BillDR.Item("BoolDBvalue") = "N"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Status"
                iDisplayOption = 0
                iTableDirection = 0

            ' These labels share one Yes/No table, whatever flag they name. The expense billable
            ' label listed here is already caught by the billable Case above.
            Case Session("TECustomLabel") & " Extra Work", "Time Expense is Vendor", "Time Expense Extra", "Time Expense Memo Exists", Session("Activity_CustomLabel") & " Is Inactive", Session("EC_CustomLabel") & " Is Inactive", Session("EC_CustomLabel") & " Billable"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Extra Work"
                iDisplayOption = 0
                iTableDirection = 0

            ' The first time-expense flag matches either its session-named form or the fixed "Time
            ' Expense Flag 1" text; flags 2 and 3 below follow the same pattern.
            Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag1"), "Time Expense Flag 1"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Flag"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag2"), "Time Expense Flag 2"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Flag"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("TECustomLabel") & " " & Session("TECustomLabelFlag3"), "Time Expense Flag 3"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Flag"
                iDisplayOption = 0
                iTableDirection = 0

            ' Five fixed approval states with values 0 to 4. Columns added without a type are
            ' string columns, so the integers are stored as text such as "2" for Approved.
            Case "Time Expense Approval Status"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No Status"
                BillDR.Item("BoolDBvalue") = 0
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Submitted"
                BillDR.Item("BoolDBvalue") = 1
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Approved"
                BillDR.Item("BoolDBvalue") = 2
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Forwaded"
                BillDR.Item("BoolDBvalue") = 3
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Rejected"
                BillDR.Item("BoolDBvalue") = 4
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Approval Status"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("TECustomLabel") & " OT", "Time Expense Overtime"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Over Time"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("TECustomLabel") & " Approved", "Time Expense Approved"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Approved"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Transaction Inv Num"
                ' One entry per distinct invoice number on transactions; nulls are excluded.
                sSQL = "SELECT DISTINCT TransactionInvNum AS ID FROM TransactionTable WHERE TransactionInvNum IS NOT NULL ORDER BY TransactionInvNum;"
                sFirstField = "TransactionInvNum"
                FirstLabel = "Inv #"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Transaction Pay ID"
                ' Distinct payment IDs found on transactions, unlike the Payment ID case, which
                ' lists the Payment table itself.
                sSQL = "SELECT DISTINCT PayID AS ID FROM TransactionTable WHERE PayID IS NOT NULL ORDER BY PayID;"
                sFirstField = "PayID"
                FirstLabel = "ID"
                iDisplayOption = 0
                iTableDirection = 0

            'FILTER UDFs START
            Case Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"), Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5")
                ' The chosen text is compared again with each built label to find which employee
                ' user-defined column to list. For example, with an employee label of Staff and
                ' label 2 of Region, "Staff Region" selects EmpOther2.
                Dim str1 As String = comboname.SelectedItem.Text
                Dim sUDFField As String
                If str1 = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1") Then
                    sUDFField = "EmpOther1"
                ElseIf str1 = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2") Then
                    sUDFField = "EmpOther2"
                ElseIf str1 = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3") Then
                    sUDFField = "EmpOther3"
                ElseIf str1 = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4") Then
                    sUDFField = "EmpOther4"
                ElseIf str1 = Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5") Then
                    sUDFField = "EmpOther5"
                End If
                ' The chosen column name is written into the SQL. Blank and null values are
                ' excluded so only real entries appear.
                sSQL = "SELECT DISTINCT " & sUDFField & " AS ID FROM Employee "
                sSQL &= "WHERE (" & sUDFField & " IS NOT NULL) "
                sSQL &= "AND (" & sUDFField & " <> '');"
                sFirstField = sUDFField
                FirstLabel = "Value"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"), Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5")
                Dim str1 As String = comboname.SelectedItem.Text
                Dim sUDFField As String
                If str1 = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1") Then
                    sUDFField = "ClientOther1"
                ElseIf str1 = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2") Then
                    sUDFField = "ClientOther2"
                ElseIf str1 = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3") Then
                    sUDFField = "ClientOther3"
                ElseIf str1 = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4") Then
                    sUDFField = "ClientOther4"
                ElseIf str1 = Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5") Then
                    sUDFField = "ClientOther5"
                End If
                ' Unlike the employee form, this query has no AS ID alias, so the result column
                ' keeps the field's own name.
                sSQL = "SELECT DISTINCT " & sUDFField & " FROM Client "
                sSQL &= "WHERE (" & sUDFField & " IS NOT NULL) "
                sSQL &= "AND (" & sUDFField & " <> '');"
                sFirstField = sUDFField
                FirstLabel = "Value"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"), Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7")
                Dim str1 As String = comboname.SelectedItem.Text
                Dim sUDFField As String
                ' Projects have seven user-defined columns, against five for employees and
                ' clients, and each is picked the same way.
                If str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1") Then
                    sUDFField = "Projectother1"
                ElseIf str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2") Then
                    sUDFField = "Projectother2"
                ElseIf str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3") Then
                    sUDFField = "Projectother3"
                ElseIf str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4") Then
                    sUDFField = "Projectother4"
                ElseIf str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5") Then
                    sUDFField = "Projectother5"
                ElseIf str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6") Then
                    sUDFField = "Projectother6"
                ElseIf str1 = Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7") Then
                    sUDFField = "Projectother7"
                End If
                sSQL = "SELECT DISTINCT " & sUDFField & " FROM Project "
                sSQL &= "WHERE (" & sUDFField & " IS NOT NULL) "
                sSQL &= "AND (" & sUDFField & " <> '');"
                sFirstField = sUDFField
                FirstLabel = "Value"
                iDisplayOption = 0
                iTableDirection = 0
            'FILTER UDFs END

            Case "Payment Method"
                ' Ten payment methods with fixed codes are built in memory. The last code is the
                ' letter A, so the value column has to stay text.
                PayMethodDT.Columns.Add("PayMethodText")
                PayMethodDT.Columns.Add("PayMethodValue")
                Dim PayMethodDR As DataRow
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Check"
                PayMethodDR.Item("PayMethodValue") = "1"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Cash"
                PayMethodDR.Item("PayMethodValue") = "2"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Credit"
                PayMethodDR.Item("PayMethodValue") = "3"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Write Off"
                PayMethodDR.Item("PayMethodValue") = "4"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Other"
                PayMethodDR.Item("PayMethodValue") = "5"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Debit"
                PayMethodDR.Item("PayMethodValue") = "6"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Credit Card"
                PayMethodDR.Item("PayMethodValue") = "7"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "EFT"
                PayMethodDR.Item("PayMethodValue") = "8"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "Money Order"
                PayMethodDR.Item("PayMethodValue") = "9"
                PayMethodDT.Rows.Add(PayMethodDR)
                PayMethodDR = PayMethodDT.NewRow
                PayMethodDR.Item("PayMethodText") = "User Retainer"
                PayMethodDR.Item("PayMethodValue") = "A"
                PayMethodDT.Rows.Add(PayMethodDR)
                sFirstField = "PayMethodValue"
                sSecondField = "PayMethodText"
                FirstLabel = "Payment Method"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Time Expense Bill Rate"
                If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
                    ' The bill rate is converted to text (CStr in Jet, CAST to Varchar elsewhere)
                    ' before DISTINCT and ORDER BY, so rates sort as strings; for example 100
                    ' comes before 95.
                    sSQL = "SELECT DISTINCT Cstr(TEBillRate) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY Cstr(TEBillRate);"
                Else
                    sSQL = "SELECT DISTINCT CAST(TEBillRate AS Varchar) AS ID FROM TimeExpense WHERE TEBillRate IS NOT NULL ORDER BY CAST(TEBillRate AS Varchar);"
                End If
                sFirstField = "TEBillRate"
                FirstLabel = "TimeExpenseBillRate"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Time Expense Cost Rate"
                If Session.Item("gs_DataProvider").ToString.ToUpper = "JET" Then
                    sSQL = "SELECT DISTINCT Cstr(TECostRate) AS ID  FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY Cstr(TECostRate);"
                Else
                    sSQL = "SELECT DISTINCT CAST(TECostRate AS Varchar) AS ID FROM TimeExpense WHERE TECostRate IS NOT NULL ORDER BY CAST(TECostRate AS Varchar);"
                End If
                sFirstField = "TECostRate"
                FirstLabel = "TimeExpenseCostRate"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("VNDRCustonLabel") & " Group"
                ' Vendor groups are employee groups whose IsVendorGroup flag is not zero.
                sSQL = "SELECT EGID + ' |. ' + EGName AS ID FROM EmployeeGroup WHERE IsVendorGroup <> 0 ORDER BY EGID;"
                sFirstField = "CGID"
                sSecondField = "CGName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1
            Case "Fee Schedule Status"
                ' Distinct status values of fee schedules, including null if any schedule has no
                ' status.
                sSQL = "SELECT DISTINCT Status AS ID FROM FeeSchedule ORDER BY Status"
                sFirstField = "Status"
                FirstLabel = "Status"
                iTableDirection = 0
            Case ("Expense Fee Schedule Status")
                sSQL = "SELECT DISTINCT Status AS ID FROM FeeScheduleExp ORDER BY Status"
                sFirstField = "Status"
                FirstLabel = "Status"
                iTableDirection = 0

            Case "Expense Fee Schedule ID"

                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    sSQL = "SELECT FSExpID + ' |. ' + IIF(ISNULL(FSName),'',FSName) AS ID FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID;"
                Else
                    sSQL = "SELECT FSExpID + ' |. ' + ISNULL(FSName,'') AS ID FROM FeeScheduleExp WHERE (status IS NULL OR status = 'Active') ORDER BY FSExpID"
                End If

                sFirstField = "FSExpID"
                sSecondField = "FSName"
                FirstLabel = "ID"
                SecondLabel = "Name"
                iTableDirection = -1

            Case Session("Client_CustomLabel") & " Status"
                sSQL = "SELECT DISTINCT Status AS ID FROM Client WHERE Status IS NOT NULL ORDER BY Status;"
                sFirstField = "Status"
                FirstLabel = "Status"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Journal Type"
                sSQL = "SELECT DISTINCT Description,JType "
                sSQL = sSQL & "FROM  ProjectJournaltype ORDER BY Description"
                ' The journal types are read at once into ItemLabelmDT through the shared table
                ' helper. When that returns rows, the row binds them like a fixed list, showing
                ' Description with JType as the value. When it returns none, the same SQL is used
                ' on the query path below.
                ItemLabelmDT = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), sSQL, 1, 50, Session("MaximumRecords"), True)

                sFirstField = "JType"
                sSecondField = "Description"
                FirstLabel = "Journal Type"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("gs_Employee_CusLabels_0") & " Status"
                sSQL = "SELECT DISTINCT Status AS ID FROM Employee WHERE Status IS NOT NULL ORDER BY Status;"
                sFirstField = "Status"
                FirstLabel = "Status"
                iDisplayOption = 0
                iTableDirection = 0

            ' Yes/No choice whose first label repeats the session's vendor label.
            Case Session("VNDRCustonLabel") & " Records"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = Session("VNDRCustonLabel") & " Records"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Account ID"
                ' Accounts are listed as "ID |. Name" on the query path, like the other
                ' combined-ID cases.
                sSQL = "SELECT AccountID + ' |. ' + AccountName AS ID FROM AccountList ORDER BY AccountID;"
                sFirstField = "AccountID"
                sSecondField = "AccountName"
                FirstLabel = "Account ID"
                iDisplayOption = 0
                iTableDirection = -1

            Case "Account Type"
                sSQL = "SELECT DISTINCT AccountTypeName,AccountTypeID  "
                sSQL = sSQL & "FROM  AccountTypeList ORDER BY AccountTypeName"
                ' Account types are loaded the same way as journal types: read into the
                ' fixed-table slot, showing the type name with the type ID as the value.
                ItemLabelmDT = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDb.OleDbConnection), sSQL, 1, 50, Session("MaximumRecords"), True)

                sFirstField = "AccountTypeID"
                sSecondField = "AccountTypeName"
                FirstLabel = "Account Type"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Account Is Inactive"
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Account Is Inactive"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("PurchaseOrder_CustomLabel") & " Number"
                ' Distinct purchase order numbers, with nulls excluded.
                sSQL = "SELECT DISTINCT PONumber AS ID FROM PurchaseOrder WHERE PONumber IS NOT NULL ORDER BY PONumber;"
                sFirstField = "PONumber"
                FirstLabel = Session("PurchaseOrder_CustomLabel") & " Number"
                iDisplayOption = 0
                iTableDirection = 0

            Case Session("VNDRCustonLabel") & " ID", Session("PurchaseOrder_CustomLabel") & " " & Session("VNDRCustonLabel") & " ID"
                ' Vendors are employees whose IsSub flag is not zero; they are listed as ID plus
                ' last name.
                sSQL = "SELECT EmployeeID + ' |. ' +  EmpLName AS ID FROM Employee WHERE IsSub <> 0 ORDER BY EmployeeID;"
                sFirstField = "EmployeeID"
                sSecondField = "EmpLName"
                FirstLabel = Session("VNDRCustonLabel") & " ID"
                SecondLabel = "Last Name"
                iTableDirection = -1

            Case Session("VNDRCustonLabel") & " Bill Number"
                ' Distinct vendor bill numbers, with nulls excluded.
                sSQL = "SELECT DISTINCT BillNumber AS ID FROM VendorBill WHERE BillNumber IS NOT NULL ORDER BY BillNumber;"
                sFirstField = "BillNumber"
                FirstLabel = Session("VNDRCustonLabel") & " Bill Number"
                iDisplayOption = 0
                iTableDirection = 0

            Case "Late Fee Invoices"
                ' Same Yes/No table as the other flags, with -1 and 0 as values.
                ItemLabelmDT.Columns.Add("BoolText")
                ItemLabelmDT.Columns.Add("BoolDBvalue")
                Dim BillDR As DataRow
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "Yes"
                BillDR.Item("BoolDBvalue") = "-1"
                ItemLabelmDT.Rows.Add(BillDR)
                BillDR = ItemLabelmDT.NewRow
                BillDR.Item("BoolText") = "No"
                BillDR.Item("BoolDBvalue") = "0"
                ItemLabelmDT.Rows.Add(BillDR)
                sFirstField = "BoolDBvalue"
                sSecondField = "BoolText"
                FirstLabel = "Show Late Fee Invoices"
                iDisplayOption = 0
                iTableDirection = 0

        End Select


        Dim cmbTo As WebControls.DropDownList = Nothing
        Dim cmbfrom As WebControls.DropDownList = Nothing
        Dim OptRange As WebControls.RadioButton = Nothing
        Dim OptDiscrete As WebControls.RadioButton = Nothing
        Dim txtDiscrete As WebControls.TextBox = Nothing
        Dim cmdbtn As WebControls.ImageButton = Nothing
        Dim chk As WebControls.CheckBox = Nothing
        Dim txtFromBx As WebControls.TextBox = Nothing
        Dim txtToBx As WebControls.TextBox = Nothing
        Dim ImgFrom As WebControls.Image = Nothing
        Dim ImgTo As WebControls.Image = Nothing

        ' The field list's ID, compared in upper case, picks the row's controls. Field lists 3 to
        ' 8 map to filter rows 1 to 6. Any other ID leaves these variables Nothing, and the reset
        ' below then fails into the error label.
        Select Case comboname.ID.ToUpper

            Case "CMBFIELD3"
                cmbfrom = cmbFrom3
                cmbTo = cmbTo3
                OptRange = OptRange1
                OptDiscrete = OptDiscrete1
                txtDiscrete = txtDiscrete1
                cmdbtn = btnSelectItems1
                chk = FilterCheck3
                ' The row number is passed as a string, matching the row numbering of the controls
                ' chosen here.
                Call fp_RemoveDataTbl("1")
                txtFromBx = TxtFrom1
                txtToBx = TxtTo1
                ImgFrom = ImgListFrom1
                ImgTo = ImgListTo1
            Case "CMBFIELD4"
                cmbfrom = cmbFrom4
                cmbTo = cmbTo4
                OptRange = OptRange2
                OptDiscrete = OptDiscrete2
                txtDiscrete = txtDiscrete2
                cmdbtn = btnSelectItems2
                chk = FilterCheck4
                Call fp_RemoveDataTbl("2")
                txtFromBx = TxtFrom2
                txtToBx = TxtTo2
                ImgFrom = ImgListFrom2
                ImgTo = ImgListTo2
            Case "CMBFIELD5"
                cmbfrom = cmbFrom5
                cmbTo = cmbTo5
                OptRange = OptRange3
                OptDiscrete = OptDiscrete3
                txtDiscrete = txtDiscrete3
                cmdbtn = btnSelectItems3
                chk = FilterCheck5
                Call fp_RemoveDataTbl("3")
                txtFromBx = TxtFrom3
                txtToBx = TxtTo3
                ImgFrom = ImgListFrom3
                ImgTo = ImgListTo3
            Case "CMBFIELD6"
                cmbfrom = cmbFrom6
                cmbTo = cmbTo6
                OptRange = OptRange4
                OptDiscrete = OptDiscrete4
                txtDiscrete = txtDiscrete4
                cmdbtn = btnSelectItems4
                chk = FilterCheck6
                Call fp_RemoveDataTbl("4")
                txtFromBx = TxtFrom4
                txtToBx = TxtTo4
                ImgFrom = ImgListFrom4
                ImgTo = ImgListTo4
            Case "CMBFIELD7"
                ' Rows 5 and 6 have no from/to lists on the page, as their group fields are
                ' looked up in the pop-up. Lists of their own take the reset below, so row 4's
                ' lists stay as they are.
                cmbfrom = New WebControls.DropDownList
                cmbTo = New WebControls.DropDownList
                OptRange = OptRange5
                OptDiscrete = OptDiscrete5
                txtDiscrete = txtDiscrete5
                cmdbtn = btnSelectItems5
                chk = FilterCheck7
                Call fp_RemoveDataTbl("5")
                txtFromBx = TxtFrom5
                txtToBx = TxtTo5
                ImgFrom = ImgListFrom5
                ImgTo = ImgListTo5
            ' Row 6 follows row 5: fresh lists take the reset, and the controls of its own row
            ' take everything else.
            Case "CMBFIELD8"
                cmbfrom = New WebControls.DropDownList
                cmbTo = New WebControls.DropDownList
                OptRange = OptRange6
                OptDiscrete = OptDiscrete6
                txtDiscrete = txtDiscrete6
                cmdbtn = btnSelectItems6
                chk = FilterCheck8
                Call fp_RemoveDataTbl("6")
                txtFromBx = TxtFrom6
                txtToBx = TxtTo6
                ImgFrom = ImgListFrom6
                ImgTo = ImgListTo6
        End Select

        'reset controls
        cmbfrom.Enabled = True
        cmbTo.Enabled = True
        ' Each new field starts in range mode: the range option on, the discrete option off, the
        ' discrete text and its button disabled, and the row's filter check box ticked.
        OptRange.Checked = True
        OptDiscrete.Checked = False
        ' The discrete text box returns to its prompt text, so items picked for the previous field
        ' don't carry over.
        txtDiscrete.Text = "Select Items"
        txtDiscrete.Enabled = False
        cmdbtn.Enabled = False
        chk.Checked = True
        txtFromBx.Text = Nothing
        txtToBx.Text = Nothing
        ' The shared grid panel is hidden on every field change, whichever row called.
        pnlgrid.Visible = False

        Dim FilterDT As New DataTable

        Dim IDDataAdapter As OleDbDataAdapter
        ' Source order: the payment table, then the item table, then the SQL. Only the Payment
        ' Method case fills the first table, so at most one of the two fixed tables has rows.
        If PayMethodDT.Rows.Count > 0 Then
            FilterDT = PayMethodDT
        ElseIf ItemLabelmDT.Rows.Count > 0 Then
            FilterDT = ItemLabelmDT
        Else
            ' With no fixed rows, the case's SQL is run on the session connection through an
            ' adapter. An empty sSQL, left when no Case matched, fails here and ends in the error
            ' label.
            IDDataAdapter = New OleDb.OleDbDataAdapter(sSQL, CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
            IDDataAdapter.Fill(FilterDT)
            IDDataAdapter.Dispose()
        End If

        ' Data sources are cleared and the old selection dropped before any rebind, so the new
        ' items start with no selection carried over from the previous field.
        cmbfrom.DataSource = Nothing
        cmbTo.DataSource = Nothing

        cmbfrom.SelectedValue = Nothing
        cmbTo.SelectedValue = Nothing
        Dim DbControl As Boolean
        ' Fixed lists bind into the drop-downs: sSecondField is the shown text and sFirstField the
        ' value. For a Yes/No field that means BoolText is shown and BoolDBvalue is returned. The
        ' free-text boxes and list images are hidden.
        If PayMethodDT.Rows.Count > 0 Or ItemLabelmDT.Rows.Count > 0 Then
            cmbfrom.DataTextField = sSecondField
            cmbfrom.DataValueField = sFirstField
            cmbTo.DataTextField = sSecondField
            cmbTo.DataValueField = sFirstField
            txtFromBx.Visible = False
            txtToBx.Visible = False
            cmbfrom.Visible = True
            cmbTo.Visible = True
            ImgFrom.Visible = False
            ImgTo.Visible = False
            DbControl = True
        Else

            ' Query-backed fields work the other way: the drop-downs are hidden, and the text
            ' boxes and list images are shown and enabled so values can be typed or picked from
            ' the pop-up.
            cmbfrom.Visible = False
            cmbTo.Visible = False
            txtFromBx.Visible = True
            txtToBx.Visible = True
            ImgFrom.Visible = True
            ImgTo.Visible = True
            DbControl = False
            ImgFrom.Enabled = True
            ImgTo.Enabled = True
            txtFromBx.Enabled = True
            txtToBx.Enabled = True
        End If

        ' Both drop-downs bind to the same table, so from and to offer identical choices.
        If DbControl = True Then
            cmbfrom.DataSource = FilterDT
            cmbfrom.DataBind()
            cmbTo.DataSource = FilterDT
            cmbTo.DataBind()
        End If

        If DbControl = False Then
            ' The key is cleared before the helper runs, so if the helper fails, no table from an
            ' earlier field stays in session under this key.
            Session("FilterComboTableAjax") = Nothing
            Session("FilterComboTableAjax") = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), sSQL, 1, 50, Session("MaximumRecords"), True)

            Dim sDetailFieldName As String
            ' For rows 5 and 6 the list value is split on "^" and only the first part is used, so
            ' a value of "A^B" looks up the field name for "A". This comparison is exact-case,
            ' unlike the upper-case row match above.
            If comboname.ID = "cmbField7" OrElse comboname.ID = "cmbField8" Then
                sDetailFieldName = gf_GetReportFieldAjaxName(comboname.Text.Split("^")(0))
            Else
                sDetailFieldName = gf_GetReportFieldAjaxName(comboname.Text)
            End If

            ' Each list image opens the same named pop-up window with the employee-control flag,
            ' the field name and the ID of the text box it serves. Since the window name is
            ' shared, a second click reuses the open window instead of starting another.
            ImgFrom.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & sDetailFieldName & "&reqtextbxName=" & txtFromBx.ID & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ImgTo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=Reports&SkipEmployeeControl=" & Session("fb_SkipEmployeeControl") & "&ReqObj=" & sDetailFieldName & "&reqtextbxName=" & txtToBx.ID & "&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            ' Hover handlers swap the list image between its glow and normal pictures.
            ImgFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ImgTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        End If
        ' The normal path leaves here, so execution never falls into the error label.
        Exit Sub

' The error target does no cleanup and no reporting; control simply leaves the method.
SetComboError:

    End Sub

End Class
