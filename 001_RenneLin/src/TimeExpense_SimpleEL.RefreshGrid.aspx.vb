Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Drawing
Imports ControlHoursChecker

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page

#Region "FormStuff"

    Private Sub fp_Refresh()
        Dim ls_NumberOfColumns As Short 'Holds the number of columns that will be displayed based on the date range selected by the user
        Dim li_Count As Integer 'Holds the count for the header fields loop to add names to fields in the 'FROM header
        Dim li_LoopCounter As Integer 'Holds the value of the number of for loops that have occured (used for control of the loop)
        Dim ls_SQL As String 'Holds SQL
        Dim ldt As DataTable 'Holds the table from the database
        Dim ls_SaveType As String 'Holds whether this record has been Added,Updated, or is disabled
        Dim ls_GroupField As String 'Holds the field used for the group by function
        Dim ls_CurrGrp As String 'Holds the current value of the ls_GroupField
        Dim ls_PrevGrp As String 'Holds the last value of ls_GroupField
        Dim ls_CurrDate As String 'Holds the current value of the DateField
        Dim ls_PrevDate As String 'Holds the last value of DateField
        Dim lr_Row As DataRow 'Holds the DataRow to add to the table
        Dim ls_TransDateDayOfWeek As String 'Used as a reference to confirm that the correct data is entered in the correct time(day) slot
        Dim lds_UnitsTotals As Double() 'Holds each for total for each day of the week
        Dim lds_CostTotals As Double() 'Holds each for total for each day of the week
        Dim ldte_ColHeader As Date 'Holds a date for the creation of the column data
        Dim li_MaxRowCount As Short 'Holds the maximum row count that will be displayed
        Dim lt_DtSource As DataTable   'expense type for dropwdown
        Dim ls_Uninvoiced As String 'holds the sql for the suninvoiced amt
        Dim ls_Invoiced As String 'holds the sql for the invoiced amt
        Dim ls_InvoicedPerc As String ' holds the billed % amt
        Dim ls_Units As String 'holds the sql for units
        Dim ldec_TotalUnits As Decimal 'holds the total units for the given filters
        Dim ldec_TotalBillableUnits As Decimal 'holds the total billable units
        Dim ldec_TotalNonBillableUnits As Decimal
        Const ls_FirstColIndex As Short = 4
        Dim strSqlInsert As String
        Dim dtTemp As DataTable = New DataTable

        li_MaxRowCount = CType(Session("AUTOFILL_SIMPLE_ROWCOUNT"), Short)

        txtBufferState.Value = "0"

        ls_SQL = ""
        Dim ls_EmpFilter As String
        Dim ls_Temp As String

        '****************************
        '  ADD DATE TO COLUMN HEADERS
        '****************************

        'CONDITION:
        'ADD DATE TO EACH COLUMN HEADER IF THE USER IS USING THE WEEKOF OPTION
        'Based on todays date add the days of the week

        Dim dtDateFilterStart As Date
        ls_EmpFilter = Me.txtEmpProj.Text
        ls_Temp = gf_ConvertDateToString(Me.ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

        Dim strRetValInvoiceDates As String = ""
        Dim strSql1 As String = GetDateFilter(ls_EmpFilter, CDate(ls_Temp), False, strRetValInvoiceDates, "")
        Try
            If strRetValInvoiceDates <> "" Then
                dtDateFilterStart = CDate(strRetValInvoiceDates) 'monday
                Dim li_DayOffset As Integer = 0
                For i As Short = 0 To 12 Step 2
                    Dim dt As Date = DateAdd(Microsoft.VisualBasic.DateInterval.Day, li_DayOffset, dtDateFilterStart)
                    ' Add formatted dates to header of data grid
                    gridELSimple.Columns(i + ls_FirstColIndex).HeaderText = Format(dt, "ddd") & "<BR>" & DateAdd(Microsoft.VisualBasic.DateInterval.Day, li_DayOffset, dtDateFilterStart).Day
                    gridELSimple.Columns(i + 1 + ls_FirstColIndex).HeaderText = gridELSimple.Columns(i + ls_FirstColIndex).HeaderText

                    'Format saturday and sunday red
                    If (dt.DayOfWeek = 6) Or (dt.DayOfWeek = 0) Then
                        gridELSimple.Columns(i + ls_FirstColIndex).HeaderStyle.ForeColor = Color.Firebrick
                        gridELSimple.Columns(i + ls_FirstColIndex + 1).HeaderStyle.ForeColor = Color.Firebrick
                    Else
                        gridELSimple.Columns(i + ls_FirstColIndex).HeaderStyle.ForeColor = Color.Empty
                        gridELSimple.Columns(i + ls_FirstColIndex + 1).HeaderStyle.ForeColor = Color.Empty
                    End If
                    li_DayOffset = li_DayOffset + 1
                Next
            End If
        Catch ex As Exception

        End Try

        'Exclude the deleted timeLogRecords from the Dataset  setup filter
        'Then build the data from the database

        ls_SQL = "" & _
           "SELECT ExpenseLog.ProjectID + ExpID + ELDescription AS GrpFld, ExpenseLog.ELDate, " & _
           "ExpenseLog.ProjectID, Project.ProjectName As ProjectName, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
           "ExpenseLog.ELID, ExpenseLog.ELUnits, ExpenseLog.ELCost, ExpenseLog.ELBillable, " & _
           "ExpenseLog.ELBilled, ExpenseLog.ELPosted, ExpenseLog.ELMemo, "


        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            ls_SQL = ls_SQL & "ExpenseLog.Reimbursable & '|'& ExpenseLog.ELPaid & '|' & ExpenseLog.ELxtra & '|' & " & _
                "ExpenseLog.ApprovalStatus & '|'& ExpenseLog.ELBillable & '|'& ExpenseLog.ELBilled as ELMoreOptions "

        Else
            ls_SQL = ls_SQL & "cast(ExpenseLog.Reimbursable as varchar) + '|' + cast(ExpenseLog.ELPaid as varchar) + '|' + cast(ExpenseLog.ELxtra as varchar) + '|' + " & _
            "cast(ExpenseLog.ApprovalStatus as varchar)  + '|' + cast(ExpenseLog.ELBillable as varchar) + '|' + cast(isnull(ExpenseLog.ELBilled,'N') as varchar) as ELMoreOptions "

        End If

        ls_SQL = ls_SQL & "FROM ExpenseLog LEFT JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID "

        ls_SQL = ls_SQL & "WHERE " & strSql1 & " "
        ls_SQL = ls_SQL & "AND (ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "
        ls_SQL = ls_SQL & "ORDER BY ExpenseLog.ProjectID + ExpID + ELDescription,ExpenseLog.ELDate;"
        Session("ELST_Where") = "WHERE " & strSql1 & " AND (ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text, "'", "''") & "') "
        Session("ItemID") = Me.txtEmpProj.Text

        ' Perform initial select from the 'Group Field'
        ldt = New DataTable
        ldt.BeginLoadData()

        ldt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 0, 1000, CType(Session("MaximumRecords"), Integer), True)

        ldt.EndLoadData()

        Dim ls_DateReset As String
        Dim ls_GrpFldReset As String
        Dim ls_CurrDateGrp As String
        Dim ls_PrevDateGrp As String
        Dim lr_PrevGrpRow As DataRow
        Dim lfs_deletedGUIDArray As String
        Dim li_NewTotalRow As Integer
        Dim li_day As Integer


        ''''''''''''''''''''''''''
        ' Initialize the controls
        ''''''''''''''''''''''''''


        ls_DateReset = "01/01/1920"
        ls_GrpFldReset = ""
        ls_CurrDateGrp = ""
        ls_PrevDateGrp = ""
        lr_PrevGrpRow = Nothing
        ReDim lds_UnitsTotals(6)
        ReDim lds_CostTotals(6)

        If dtNew IsNot Nothing Then
            If dtNew.Rows.Count > 0 Then
                dtNew.Clear()
            End If
        End If

        If Not ldt Is Nothing Then
            ''''''''''''''''''''''''''''''''''''
            ' LOOP THROUGH THE DATASET
            ''''''''''''''''''''''''''''''''''''
            For li_LoopCounter = 0 To ldt.Rows.Count - 1

                ls_CurrDateGrp = ldt.Rows(li_LoopCounter).Item("ELDate") & ""
                ls_CurrGrp = ldt.Rows(li_LoopCounter).Item("GrpFld") & ""
                '
                'CONDITION:
                'TEST TO SEE IF THE GROUP BY HAS CHANGED
                '
                If lr_Row IsNot Nothing AndAlso Not IsDBNull(ldt.Rows(li_LoopCounter).Item("GrpFld")) AndAlso ls_CurrGrp = ls_GrpFldReset And CDate(ls_CurrDateGrp) > CDate(ls_DateReset) Then

                    ' the locator is right so add to total
                    'add to total due to locator, not to just group by
                    lr_Row.Item("RowTotal") = CDec(lr_Row.Item("RowTotal")) + ldt.Rows(li_LoopCounter).Item("ELUnits")
                    lr_Row.Item("RowTotalCost") = CDec(lr_Row.Item("RowTotalCost")) + ldt.Rows(li_LoopCounter).Item("ELCost")

                    'Grab the day of week
                    ls_TransDateDayOfWeek = (CDate(ldt.Rows(li_LoopCounter).Item("ELDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1)
                    If ls_TransDateDayOfWeek < 0 Then
                        ls_TransDateDayOfWeek = ls_TransDateDayOfWeek + 7
                    End If

                    'add unit value for transaction
                    lr_Row.Item("H" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELUnits")

                    'add amount value for transaction
                    lr_Row.Item("A" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELCost") * ldt.Rows(li_LoopCounter).Item("ELUnits")

                    'put the hidden fields
                    lr_Row.Item("ELID" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELID")

                    lr_Row.Item("ELBillable" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELBillable")
                    lr_Row.Item("ELBilled" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELBilled")
                    lr_Row.Item("ELPosted" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELPosted")

                    If Not IsDBNull(ldt.Rows(li_LoopCounter).Item("ELMemo")) Then
                        lr_Row.Item("ELMemo" & ls_TransDateDayOfWeek) = CRTF2Text(ldt.Rows(li_LoopCounter).Item("ELMemo"))
                    Else
                        lr_Row.Item("ELMemo" & ls_TransDateDayOfWeek) = ""
                    End If

                    ls_DateReset = ldt.Rows(li_LoopCounter).Item("ELDate") & ""

                    ls_GrpFldReset = ldt.Rows(li_LoopCounter).Item("GrpFld") & ""

                    lds_UnitsTotals(ls_TransDateDayOfWeek) = lds_UnitsTotals(ls_TransDateDayOfWeek) + ldt.Rows(li_LoopCounter).Item("ELUnits")
                    lds_CostTotals(ls_TransDateDayOfWeek) = lds_CostTotals(ls_TransDateDayOfWeek) + ldt.Rows(li_LoopCounter).Item("ELCost") * ldt.Rows(li_LoopCounter).Item("ELUnits")

                    'EXPENSE PROJECT FIELDS
                    lr_Row.Item("ELMoreOptions" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELMoreOptions")

                    ' If last record then dtNew.rows.add (lr_Row)CAN BREAK CODE IF 2 REPS FOR SAME PROJ/CODE (EXCLUDED ON QRY
                    If li_LoopCounter = ldt.Rows.Count - 1 Then dtNew.Rows.Add(lr_Row)
                    'CONDITION:
                    'GROUP BY HAS CHANGED
                Else

                    ' new group by (either by group field or date)  save previous group row and
                    ' initialize a new one - add to table

                    If lr_Row IsNot Nothing Then
                        dtNew.Rows.Add(lr_Row)
                    End If

                    lr_Row = dtNew.NewRow
                    ls_DateReset = ldt.Rows(li_LoopCounter).Item("ELDate") & ""
                    ls_GrpFldReset = ldt.Rows(li_LoopCounter).Item("GrpFld") & ""

                    ''''''''''''''''''''''''''''''''''''''''''''''''''''
                    ' INITIALIZE THE COLUMNS, ROWTOTAL, ROWTOTALCOST  '
                    ''''''''''''''''''''''''''''''''''''''''''''''''''''
                    lr_Row.Item("ProjectID") = ldt.Rows(li_LoopCounter).Item("ProjectID") & ""
                    lr_Row.Item("ProjectName") = ldt.Rows(li_LoopCounter).Item("ProjectName") & ""
                    lr_Row.Item("ExpID") = ldt.Rows(li_LoopCounter).Item("ExpID") & ""
                    lr_Row.Item("ELDescription") = ldt.Rows(li_LoopCounter).Item("ELDescription") & ""
                    lr_Row.Item("RowTotal") = ldt.Rows(li_LoopCounter).Item("ELUnits") & ""
                    lr_Row.Item("RowTotalCost") = ldt.Rows(li_LoopCounter).Item("ELCost") & ""
                    ''''''''''''''''''''''''''''''''''''''''''
                    ' ADD THE FIELD TO THE COLUMN         '
                    '''''''''''''''''''''''''''''''''''''''''''

                    'Enter Field Names of Columns 
                    'Grab the day of the week to determine which column (Sun - Sat) information will be held in

                    ls_TransDateDayOfWeek = (CDate(ldt.Rows(li_LoopCounter).Item("ELDate")).DayOfWeek - CInt(Session("FirstDayOfWeek")) + 1)

                    If ls_TransDateDayOfWeek < 0 Then
                        ls_TransDateDayOfWeek = ls_TransDateDayOfWeek + 7
                    End If

                    'add unit value for transaction
                    lr_Row.Item("H" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELUnits")

                    'add amount value for transaction
                    lr_Row.Item("A" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELCost") * ldt.Rows(li_LoopCounter).Item("ELUnits")

                    'put the hidden fields
                    lr_Row.Item("ELID" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELID")

                    lr_Row.Item("ELBillable" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELBillable")
                    lr_Row.Item("ELBilled" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELBilled")
                    lr_Row.Item("ELPosted" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELPosted")

                    'need to convert memo to text so the user sees the plain text not the RTF 
                    If Not IsDBNull(ldt.Rows(li_LoopCounter).Item("ELMemo")) Then
                        lr_Row.Item("ELMemo" & ls_TransDateDayOfWeek) = CRTF2Text(ldt.Rows(li_LoopCounter).Item("ELMemo"))
                    Else
                        lr_Row.Item("ELMemo" & ls_TransDateDayOfWeek) = ""
                    End If


                    lds_UnitsTotals(ls_TransDateDayOfWeek) = lds_UnitsTotals(ls_TransDateDayOfWeek) + ldt.Rows(li_LoopCounter).Item("ELUnits")
                    lds_CostTotals(ls_TransDateDayOfWeek) = lds_CostTotals(ls_TransDateDayOfWeek) + ldt.Rows(li_LoopCounter).Item("ELCost") * ldt.Rows(li_LoopCounter).Item("ELUnits")

                    'EXPENSE PROJECT FIELDS
                    lr_Row.Item("ELMoreOptions" & ls_TransDateDayOfWeek) = ldt.Rows(li_LoopCounter).Item("ELMoreOptions")


                    If li_LoopCounter = ldt.Rows.Count - 1 Then dtNew.Rows.Add(lr_Row)
                End If
            Next

            '
            'LOOP:
            'FOR TOTAL UNITS AND COST.
            'SET THE FOOTER
            '
            Dim li_day2 As Integer

            '''''''''''''''''''''''''''''''''''''''
            '  Totals the HOUR FOOTER VALUE      '
            '''''''''''''''''''''''''''''''''''''''
            Dim fdbl_TotalRowCost As Double = 0
            Dim fdbl_TotalRowUnits As Double = 0

            li_day = 0
            For li_day2 = 0 To 12 Step 2

                'Count by 2's and add the Units
                gridELSimple.Columns(li_day2 + ls_FirstColIndex).FooterText = Format(lds_UnitsTotals(li_day), "###0.##")
                gridELSimple.Columns(li_day2 + ls_FirstColIndex + 1).FooterText = Format(lds_CostTotals(li_day), "###0.##")
                fdbl_TotalRowUnits = fdbl_TotalRowUnits + lds_UnitsTotals(li_day)
                fdbl_TotalRowCost = fdbl_TotalRowCost + lds_CostTotals(li_day)
                li_day = li_day + 1

            Next

            'SET THE TOTAL FOOTER VALUES
            If Me.optUnits.Checked = True Then 'show value based on which field user clicked on
                gridELSimple.Columns(18).FooterText = Format(fdbl_TotalRowUnits, "###0.00")
            Else
                gridELSimple.Columns(18).FooterText = Format(fdbl_TotalRowCost, "###0.00")
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '    CHECK TO MAKE SURE THE DEFAULT NUMBER OF LINES IS SHOWING
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            If ldt Is Nothing Then
                li_Count = 0
            Else
                li_Count = dtNew.Rows.Count
            End If

            If li_Count < CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT")) Then

                Dim lintPos As Integer
                Dim ls_Where1 As String
                Dim lds_FoundRows As DataRow()
                Dim lintCounter As Int16
                Dim lrowNewRow As DataRow
                Dim blnFound As Boolean


                If li_Count > 0 Then


                    If Session("AUTOFILL_SIMPLE_TC") = True Then

                        'SELECT TOP 15 user to set number of rows
                        strSqlInsert = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        strSqlInsert = strSqlInsert & " Max(Project.ProjectName) as MaxofProjectName, Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription , MAX(ExpenseLog.ELDate) AS MaxOfELDate"

                        strSqlInsert = strSqlInsert & " FROM (ExpenseLog"
                        strSqlInsert = strSqlInsert & " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        strSqlInsert = strSqlInsert & " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"

                        strSqlInsert = strSqlInsert & " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "

                        strSqlInsert = strSqlInsert & " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"

                        strSqlInsert = strSqlInsert & " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        strSqlInsert = strSqlInsert & " ORDER BY MAX(ExpenseLog.ELDate) DESC;"
                        Session("ItemID") = Me.txtEmpProj.Text
                        'Perform a regular query to query the data table

                        ldt.BeginLoadData()
                        ldt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSqlInsert, 0, 1000, CType(Session("MaximumRecords"), Integer), True)

                        ldt.EndLoadData()

                        If Not ldt Is Nothing Then
                            'Add rows that do not already exist in grid in memory  'build the data rows from the database

                            If ldt.Rows.Count > 0 Then

                                li_MaxRowCount = li_MaxRowCount - ldt.Rows.Count - 1

                                For li_LoopCounter = 0 To ldt.Rows.Count - 1
                                    Dim dr10 As DataRow
                                    dr10 = dtNew.NewRow()
                                    dr10.Item("ProjectID") = ldt.Rows(li_LoopCounter).Item("MaxofProjectID") & ""
                                    dr10.Item("ProjectName") = ldt.Rows(li_LoopCounter).Item("MaxofProjectName") & ""
                                    dr10.Item("ExpID") = ldt.Rows(li_LoopCounter).Item("MaxofExpID") & ""

                                    dr10.Item("ELDescription") = ldt.Rows(li_LoopCounter).Item("MaxofELDescription") & ""

                                    'only load line items from db if it is in system and new grid
                                    If IsExpenseIDValid(dr10.Item("ExpID")) = True And IsProjectIDValid(dr10.Item("ProjectID")) = True Then
                                        'Check to see if the record already exists

                                        lds_FoundRows = dtNew.Select("ProjectID = '" & CStr(dr10.Item("ProjectID")).Replace("'", "''") & "' AND ExpID = '" & CStr(dr10.Item("ExpID")).Replace("'", "''") & "' AND ELDescription = '" & gf_CleanString(dr10.Item("ELDescription")) & "'")


                                        If lds_FoundRows.Length = 0 Then
                                            dtNew.Rows.Add(dr10)

                                            li_MaxRowCount = li_MaxRowCount - ldt.Rows.Count - 1

                                        End If
                                    Else
                                        'no matching proj and or exp id
                                    End If
                                Next

                            Else
                                For li_LoopCounter = li_Count + 1 To li_MaxRowCount
                                    Dim dr10 As DataRow
                                    dr10 = dtNew.NewRow()

                                    dtNew.Rows.Add(dr10)

                                    li_MaxRowCount = li_MaxRowCount - 1

                                Next

                            End If
                        End If

                    Else

                        For li_LoopCounter = li_Count + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                            Dim dr1 As DataRow
                            dr1 = Nothing

                            dr1 = dtNew.NewRow()
                            dtNew.Rows.Add(dr1)
                        Next

                    End If
                Else
                    If Session("AUTOFILL_SIMPLE_TC") = True Then

                        'SELECT TOP 15 user to set number of rows
                        strSqlInsert = " SELECT TOP " & Session("AUTOFILL_SIMPLE_ROWCOUNT") & " (ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription) AS GrpFld, Max(ExpenseLog.ProjectID) as MaxofProjectID, "
                        strSqlInsert = strSqlInsert & " Max(Project.ProjectName) as MaxofProjectName, Max(ExpenseLog.ExpID)  as MaxofExpID , Max(ExpenseLog.ELDescription) as MaxofELDescription , MAX(ExpenseLog.ELDate) AS MaxOfELDate"

                        strSqlInsert = strSqlInsert & " FROM (ExpenseLog"
                        strSqlInsert = strSqlInsert & " INNER JOIN Expense ON ExpenseLog.ExpID = Expense.ExpID)"
                        strSqlInsert = strSqlInsert & " INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID"

                        strSqlInsert = strSqlInsert & " WHERE ExpenseLog.EmployeeID = '" & Replace(txtEmpProj.Text.Trim, "'", "''") & "' "

                        strSqlInsert = strSqlInsert & " AND (Expense.IsInActive IS NULL OR Expense.IsInActive = 0) AND (Project.ProjectStatus = 'Active')"

                        strSqlInsert = strSqlInsert & " GROUP BY ExpenseLog.ProjectID + ExpenseLog.ExpID + ExpenseLog.ELDescription "
                        strSqlInsert = strSqlInsert & " ORDER BY MAX(ExpenseLog.ELDate) DESC;"
                        Session("ItemID") = Me.txtEmpProj.Text
                        'Perform a regular query to query the data table

                        dtTemp.BeginLoadData()
                        dtTemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSqlInsert, 0, 1000, CType(Session("MaximumRecords"), Integer), True)

                        dtTemp.EndLoadData()

                        'Add rows that do not already exist in grid in memory  'build the data rows from the database

                        For li_LoopCounter = 0 To dtTemp.Rows.Count - 1


                            'only load line items from db if it is in system and new grid
                            If IsExpenseIDValid(dtTemp.Rows(li_LoopCounter).Item("MaxofExpID")) = True And IsProjectIDValid(dtTemp.Rows(li_LoopCounter).Item("MaxofProjectID")) = True Then
                                Dim dr As DataRow
                                dr = dtNew.NewRow()
                                dr.Item("ProjectID") = dtTemp.Rows(li_LoopCounter).Item("MaxofProjectID") & ""
                                dr.Item("ProjectName") = dtTemp.Rows(li_LoopCounter).Item("MaxofProjectName") & ""
                                dr.Item("ExpID") = dtTemp.Rows(li_LoopCounter).Item("MaxofExpID") & ""

                                dr.Item("ELDescription") = dtTemp.Rows(li_LoopCounter).Item("MaxofELDescription") & ""
                                dtNew.Rows.Add(dr)

                            Else
                                'no matching proj and or exp id
                            End If

                        Next


                    Else
                    End If
                End If
            End If


            For li_LoopCounter = dtNew.Rows.Count + 1 To CInt(Session("AUTOFILL_SIMPLE_ROWCOUNT"))
                Dim dr1 As DataRow
                dr1 = dtNew.NewRow()
                dtNew.Rows.Add(dr1)
            Next
            gridELSimple.DataSource = dtNew
            gridELSimple.DataBind()
        End If

        '''''''''''''''''''''''''''''
        ' DESTROY THE OBJECTS
        '''''''''''''''''''''''''''''
        ldt = Nothing
        fp_SaveDisplaySettings()
        'GET BILLABLE/NON BILLABLE AMT AND NOT BILLABLE AND SHOW ON PG IF NO TOTALS IS FALSE
        fs_InsertedGUIDArray = ""
        fs_deletedGUIDArray = ""
        fs_notdeletedGUIDArray = ""
        fs_updatedGUIDArray = ""
        fs_notupdatedGUIDArray = ""
        If Session("DoNotShowTotalsSys") = False And Session("DoNotShowTotalsUser") = False Then
            'get the billable amt for expense items
            ls_Invoiced = "SELECT SUM (ELCost*ELUnits) as Amount FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            ls_Invoiced = ls_Invoiced & "AND (ELBillable = -1);"
            Dim ls_tProjAmount As String
            ls_tProjAmount = gf_ExecuteQueryScalar(ls_Invoiced, Session("cnGlobal"))

            If ls_tProjAmount = "0" Or ls_tProjAmount = "" Then
                Me.lblTotalBillableAmt.Text = FormatCurrency("0", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                Me.lblTotalBillableAmt.Text = FormatCurrency(ls_tProjAmount, Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            End If
            'get the non billable amt for expense items
            ls_Invoiced = "SELECT SUM (ELCost*ELUnits) as Amount FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            ls_Invoiced = ls_Invoiced & "AND (ELBillable = 0);"
            ls_tProjAmount = gf_ExecuteQueryScalar(ls_Invoiced, Session("cnGlobal"))
            If ls_tProjAmount = "0" Or ls_tProjAmount = "" Then
                Me.lblTotalNonBillableAmt.Text = FormatCurrency("0", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                Me.lblTotalNonBillableAmt.Text = FormatCurrency(ls_tProjAmount, Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)

            End If
            ls_Invoiced = "SELECT SUM (ELCost*ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & ";"
            ls_tProjAmount = gf_ExecuteQueryScalar(ls_Invoiced, Session("cnGlobal"))
            If ls_tProjAmount = "0" Or ls_tProjAmount = "" Then
                Me.lblTotalCostAmt.Text = FormatCurrency("0", Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)
            Else
                Me.lblTotalCostAmt.Text = FormatCurrency(ls_tProjAmount, Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits)

            End If

            Dim ls_ExpTotalUnits As String
            'get total units for expense items
            ls_Units = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & ";"
            ls_ExpTotalUnits = gf_ExecuteQueryScalar(ls_Units, Session("cnGlobal"))


            If ls_ExpTotalUnits = "" Then ls_ExpTotalUnits = "0"
            Me.lblTotalUnits.Visible = True
            Me.lblTotalUnits.Text = FormatNumber(ls_ExpTotalUnits, Session("No_Decimals"))

            'get billable units for expense items
            ls_Units = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            ls_Units = ls_Units & "AND (ELBillable = -1);"
            Dim ls_ExpTotalUnitsBillable As String
            ls_ExpTotalUnitsBillable = gf_ExecuteQueryScalar(ls_Units, Session("cnGlobal"))


            If ls_ExpTotalUnitsBillable = "" Then ls_ExpTotalUnitsBillable = "0"
            Me.lblTotalUnits.Visible = True
            Me.lblTotalBillablePerc.Visible = True
            Me.lblBillableUnits.Visible = True
            Me.lblNonBillableUnits.Visible = True

            If ls_ExpTotalUnits = "0" Or ls_ExpTotalUnits = "" Then
                Me.lblTotalBillablePerc.Text = 0
                Me.lblBillableUnits.Text = 0
            Else
                Me.lblTotalBillablePerc.Text = FormatNumber((100 * ls_ExpTotalUnitsBillable / ls_ExpTotalUnits), Session("No_Decimals")) & "%"
                Me.lblBillableUnits.Text = ls_ExpTotalUnitsBillable
            End If

            'get non billable units for expense items
            ls_Units = "SELECT SUM(ELUnits) FROM ExpenseLog " & Session("ELST_Where") & Session("gs_EmpFilter") & " "
            ls_Units = ls_Units & "AND (ELBillable = 0);"
            Dim ls_ExpTotalUnitsNonBillable As String
            ls_ExpTotalUnitsNonBillable = gf_ExecuteQueryScalar(ls_Units, Session("cnGlobal"))
            If ls_ExpTotalUnitsNonBillable = "0" Or ls_ExpTotalUnitsNonBillable = "" Then
                Me.lblNonBillableUnits.Text = 0
            Else
                Me.lblNonBillableUnits.Text = ls_ExpTotalUnitsNonBillable
            End If
        Else
            Me.lblTotalUnits.Visible = False
            Me.lblTotalBillablePerc.Visible = False
            Me.lblBillableUnits.Visible = False
            Me.lblNonBillableUnits.Visible = False

        End If

        ' Add attachments popup script and button  
        Me.lnkAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")
        Me.cmdAttachFiles.Attributes.Add("onclick", "javascript:openFileAttachment(1);return false;")

    End Sub



#End Region


End Class
