Partial Public Class mAddEditEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Data access helper built on the first load only; on a postback it stays Nothing, so event
    ''' handlers must not use it.
    ''' </summary>
    Dim obj_GetDataTable As RenneLin.AJAXEngine.GetDataTables

#Region "Init Procedures"
    '....................................................Form: AddEditEL .................................................
    '   Language: Visual Basic .NET
    '   Date    : 09/09/2004
    '
    '   Purpose : 
    '       This form allows adding/editing/viewing a expense.
    '
    '   Change  : Protection of Negative Unit entries has been added.
    '             Support inserting Memo to Journal Expenses
    '............................................................................................................
#End Region

    ''' <summary>
    ''' Fills both dropdowns, date pickers and the title on the first request, choosing add or
    ''' update mode from the ELID query value; on postbacks it only refreshes the two labels, so
    ''' controls keep their view-state values.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Custom labels come from session; if a label key is missing, concatenation yields just "
        ' Name:" or ":".
        lblProect.Text = Session("gs_Project_CusLabels_0") & " Name:"
        lblExpense.Text = Session("EC_CustomLabel") & ":"
        ' Settings must load before the data helper is configured, because fp_GetOtherSettings
        ' writes Session("UseProjectCtrl"), which is read below.
        If Not Me.Page.IsPostBack Then

            fp_GetOtherSettings()

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '   Everything looks okay.  Proceed with execution.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                ' The provider name "JET" selects the MSAccess dialect; any other value, including
                ' different casing before ToUpper, selects SQL.
                obj_GetDataTable = New RenneLin.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), RenneLin.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
            Else
                obj_GetDataTable = New RenneLin.AJAXEngine.GetDataTables(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), RenneLin.BQENUMS.DORVEDOR_DataBaseType.SQL)
            End If

            ' An empty project ID, empty employee filter and filters off ask the helper for
            ' unfiltered lists.
            obj_GetDataTable.CurrentProjectID = ""
            obj_GetDataTable.CurrentUserLoggedIn = CType(Session("gs_UserID"), String)
            obj_GetDataTable.EmpFilter = ""
            obj_GetDataTable.FiltersONOFF = False
            ' Project items are shaped as "ProjectID |. ProjectName". FillControls rebuilds that
            ' exact string to select a project, so both places must keep the same separator.
            obj_GetDataTable.ProjectFieldNames = "ProjectID + ' |. ' + ProjectName"

            ' When no MaximumRecords is in session, lists are capped at 1000 rows.
            If Not Session("MaximumRecords") Is Nothing Then
                obj_GetDataTable.MaximumRecords = CType(Session("MaximumRecords"), Integer)
            Else
                obj_GetDataTable.MaximumRecords = 1000
            End If

            ' Session("UseProjectCtrl") was just set by fp_GetOtherSettings; the Nothing branch
            ' covers the case where that routine skipped the step on an error.
            If Not Session("UseProjectCtrl") Is Nothing Then
                obj_GetDataTable.ProjectControl = CType(Session("UseProjectCtrl"), Boolean)
            Else
                obj_GetDataTable.ProjectControl = False
            End If

            ' CType of a missing session value yields False for these two flags.
            obj_GetDataTable.SkipEmployeeControl = CType(Session("giEL_SkipEmployeeControl"), Boolean)
            obj_GetDataTable.GetAllEmployeeData = False
            obj_GetDataTable.EmployeeManagerSecurity = CType(Session("gi_ELAllow_RUD_EmpMNGR"), Boolean)

            ' Both lists ask only for active records with the TimeCardPage calling context; a
            ' Nothing result leaves that dropdown empty rather than throwing.
            Dim dt_Projects As DataTable = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Projects, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")
            Dim dt_Expenses As DataTable = obj_GetDataTable.GetDataTable(RenneLin.BQENUMS.DORVEDOR_TableName.Expenses, RenneLin.BQENUMS.DORVEDOR_Status.Active, RenneLin.BQENUMS.DORVEDOR_CallingPage.TimeCardPage, "")

            ' The same "ID" column supplies both text and value, so SelectedValue carries the full
            ' "ID |. ..." string, and fp_Save splits the key back out of it.
            If Not dt_Projects Is Nothing Then
                ddProjID.DataSource = dt_Projects
                ddProjID.DataTextField = "ID"
                ddProjID.DataValueField = "ID"
                ddProjID.DataBind()
            End If

            If Not dt_Expenses Is Nothing Then
                ddExpID.DataSource = dt_Expenses
                ddExpID.DataTextField = "ID"
                ddExpID.DataValueField = "ID"
                ddExpID.DataBind()
            End If

            '~~~~~~~~~~~~~Get Expense Info~~~~~~~~~~~~
            If ddExpID.Text <> "" Then
                ' Splitting on single spaces assumes expense items shaped like the ID built in
                ' FillControls. For "E1 |. Taxi |. B |. 10 |. 5 |. R" the parts are E1, |., Taxi,
                ' |., B, ..., so index 4 is "B" or "NB" and index 8 is the markup "5". A space
                ' inside the ID or description shifts these indexes.
                If ddExpID.SelectedItem.Text.Split(CType(" ", Char))(4) = "B" Then
                    chkBillable.Checked = True
                Else
                    chkBillable.Checked = False
                End If
                ' Markup of the first selected expense seeds the text box.
                txtMU.Text = ddExpID.SelectedItem.Text.Split(CType(" ", Char))(8)
                ' fp_Save compares the submitted markup with this value; if they match, it reloads
                ' the markup from the Expense table instead of parsing the box.
                Session("PreviousMarkUP") = txtMU.Text
            End If

            '~~~~~~~~~~~~~~~~~~~~~~Set Subconstractor~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim subs = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(CType(Session("gs_UserID"), String), "'", "''") & "';", DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
            ' Only the text "-1" from the Employee.isSub query ticks chkSub; any other value,
            ' including empty, clears it. saveExpenseLog later stores the box as -1 or 0.
            If subs.ToString = "-1" Then chkSub.Checked = True Else chkSub.Checked = False

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~fill in form~~~~~~~~~~~~~~~~~~~~~
            AddDays(31S)
            ' The days list starts at 31 entries, and ddMonth_SelectedIndexChanged trims it per
            ' month.
            Addyears()
            ddYear.SelectedValue = DateTime.Now.Year.ToString
            gp_SetDDmonthDDdayLocation(ddMonth, ddDay)
            ' AbbreviatedMonthNames holds 13 entries for 13-month calendars, and the last is empty
            ' for the Gregorian calendar; removing index 12 leaves 12 months, so index 0 is the
            ' first month.
            Dim lMonths As New Generic.List(Of String)(System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames)
            'Disposing 13th Month
            lMonths.RemoveAt(12)
            ' Month items are abbreviated culture names, so the month value is a name, not a
            ' number; gf_ConvertDateToString in fp_Save receives that name.
            ddMonth.DataSource = lMonths
            ddMonth.DataBind()

            ' A missing ELID means add mode. Any ELID, even an empty or malformed one, means
            ' update mode, and FillControls then exits early without filling fields for an
            ' unusable value.
            If Request.QueryString.Get("ELID") Is Nothing Then
                ' Add mode preselects today: day number as text, month by zero-based index (for
                ' example, the fifth month gets index 4), and year as text.
                lblTitle.Text = "Add Expense Log" : ddDay.SelectedValue = Date.Today.Day.ToString() : ddMonth.SelectedIndex = Date.Today.Month - 1 : ddYear.SelectedValue = CType(Date.Today.Year, String)
            Else : lblTitle.Text = "Update Expense Log" : FillControls()
            End If
            ' The browser title mirrors the add/update heading.
            Me.Page.Title = lblTitle.Text
        End If

    End Sub

    ''' <summary>
    ''' Loads one expense log row by ELID and pushes its date, project, expense, amounts, memo and
    ''' flags into the controls. It runs only from Page_Load in update mode, after the dropdowns are
    ''' bound, because it selects items by value.
    ''' </summary>
    Protected Sub FillControls()

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '       The purpose of this procedure is to fill form fields
        '       on the screen.  This procedure is called from the init
        '       procedure.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Retrieve expense log ID from URL;
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim strELID As String = Request.QueryString.Get("ELID")
        ' An empty ELID leaves the form blank; the title still says update.
        If strELID = String.Empty Then Exit Sub
        Dim elGuid As Guid
        ' Parsing as a Guid rejects any text that is not a GUID before it reaches the query
        ' string.
        If Not Guid.TryParse(strELID, elGuid) Then Exit Sub
        ' Re-rendering the parsed Guid gives the canonical lowercase hyphenated form used inside
        ' the braces below.
        strELID = elGuid.ToString

        Dim dt_ExpenseLog As New DataTable
        Dim strOrgMemo As String = String.Empty, strOrgProjectID As String = String.Empty
        Dim strSQL As String = "", strReturnValue As String

        ' UCase on the session provider value picks the literal syntax: Jet takes {guid {...}},
        ' while the other branch compares ELID to the quoted '{...}' text.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ' Both queries join Project, so a log whose ProjectID has no Project row returns no
            ' rows and the form stays empty.
            strSQL = "SELECT Project.ProjectName, ELID, ELDate,ELMarkup,ELMemo,Reimbursable, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID WHERE ExpenseLog.ELID={guid {" & strELID & "}};"
            dt_ExpenseLog = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 10, CType(Session("MaximumRecords"), Integer), False)
        Else
            strSQL = "SELECT Project.ProjectName, ELID, ELDate,ELMarkup,ELMemo,Reimbursable, ExpenseLog.ProjectID, ExpenseLog.EmployeeID, ExpID, ELUnits, ELCost, ELDescription, ELChgAmt, ELBillable, ELPosted, ELBilled, ELMemoFlag FROM ExpenseLog INNER JOIN Project ON ExpenseLog.ProjectID = Project.ProjectID WHERE ExpenseLog.ELID='{" & strELID & "}';"
            dt_ExpenseLog = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), strSQL, 0, 10, CType(Session("MaximumRecords"), Integer), False)
        End If
        '   Only the user's own entries, as the expense list shows them.
        If dt_ExpenseLog Is Nothing OrElse dt_ExpenseLog.Rows.Count = 0 OrElse UCase(dt_ExpenseLog.Rows(0)("EmployeeID") & "") <> UCase(Session("gs_UserID")) Then Exit Sub

        ' ELDate must be a non-null date here, or the cast throws.
        Dim dt_ELDate As DateTime = CType(dt_ExpenseLog.Rows(0)("ELDate"), DateTime)
        ' The month is matched by its name because ddMonth items are culture month names.
        ddMonth.SelectedValue = CType(gf_ConvertMonthNumberToName(dt_ELDate.Month.ToString), String)
        ddDay.SelectedValue = dt_ELDate.Day.ToString
        ddYear.SelectedValue = dt_ELDate.Year.ToString
        ' The stored ProjectID, not the display text, drives the two project lookups below.
        strOrgProjectID = CType(dt_ExpenseLog.Rows(0).Item("ProjectID"), String)

        ' Rebuilds the "ProjectID |. ProjectName" text bound into ddProjID so SelectedValue can
        ' match the item; single quotes are doubled for the literal.
        strSQL = "SELECT ProjectID + ' |. ' + ProjectName AS ID FROM Project WHERE ProjectID='" & Replace(strOrgProjectID, "'", "''") & "';"
        strReturnValue = gf_ExecuteQueryScalar(strSQL, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        ' Setting a value absent from the list throws, so the project must be among the active
        ' projects loaded in Page_Load.
        ddProjID.SelectedValue = strReturnValue

        '~~~~~~~~~~~~~~~~~~~
        '   Fill Project Info
        '~~~~~~~~~~~~~~~~~~~
        strSQL = "SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(strOrgProjectID, "'", "''") & "';"
        ' A second scalar query fetches the plain name for the label.
        strReturnValue = gf_ExecuteQueryScalar(strSQL, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        lblProjectName.Text = strReturnValue

        ' Both branches build "ExpID |. Description |. B/NB |. Cost |. MarkUp |. R/NR", matching
        ' the expense item layout that Page_Load splits by spaces (index 4 is B/NB, index 8 is
        ' markup); Jet uses & and IIf, while SQL uses + with CASE and varchar casts.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            strSQL = "SELECT [Expense].[ExpID]&' |. '&[Expense].[ExpDescription] &' |. ' & (IIf([Expense].[ExpBillable]=-1,'B','NB')) & ' |. ' & [ExpCost] & ' |. ' &  [ExpMarkUp] & ' |. ' & (IIf([Expense].[Reimbursable]=-1,'R','NR')) AS ID FROM Expense  WHERE ExpID='" & Replace(CStr(dt_ExpenseLog.Rows(0)("ExpID") & ""), "'", "''") & "';"
        Else
            strSQL = "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + (CASE WHEN Expense.ExpBillable= '-1' THEN 'B' ELSE 'NB' END)  + ' |. ' + cast(ExpCost as varchar) + ' |. ' + cast(ExpMarkUp as varchar)  + ' |. ' + (CASE WHEN Expense.Reimbursable= '-1' THEN 'R' ELSE 'NR' END) as ID FROM Expense WHERE ExpID='" & Replace(CStr(dt_ExpenseLog.Rows(0).Item("ExpID") & ""), "'", "''") & "';"
        End If

        ' Like the project, the expense must exist in the active list for SelectedValue to
        ' succeed.
        strReturnValue = gf_ExecuteQueryScalar(strSQL, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        ddExpID.SelectedValue = strReturnValue
        txtELDescription.Text = CType(dt_ExpenseLog.Rows(0)("ELDescription"), String)

        ' Numeric columns are shown as their default string form, so fp_Save reads them back
        ' through gf_ConvertUSNumToGlobalDecimal.
        txtUnits.Text = CType(dt_ExpenseLog.Rows(0)("ELUnits"), String)
        txtCost.Text = CType(dt_ExpenseLog.Rows(0)("ELCost"), String)
        txtMU.Text = CType(dt_ExpenseLog.Rows(0)("ELMarkup"), String)
        txtchgAmt.Text = CType(dt_ExpenseLog.Rows(0)("ELChgAmt"), String)
        ' Appending "" turns a DBNull memo into an empty string before the RTF conversion check.
        strOrgMemo = dt_ExpenseLog.Rows(0)("ELMemo") & ""
        ' CRTF2Text runs only on non-empty memos.
        If strOrgMemo <> "" Then strOrgMemo = CRTF2Text(strOrgMemo)
        ' The converted text kept in session is the baseline that fp_Save compares against to
        ' decide whether the memo was edited.
        Session("orgMemo") = strOrgMemo
        txtELMemo.Text = strOrgMemo

        ' Each flag is applied only when its column is not null; otherwise the checkbox keeps its
        ' designer default.
        If Not IsDBNull(dt_ExpenseLog.Rows(0)("ELBillable")) Then
            chkBillable.Checked = CType(dt_ExpenseLog.Rows(0)("ELBillable"), Boolean)
        End If
        If Not IsDBNull(dt_ExpenseLog.Rows(0)("ELPosted")) Then
            chkApproved.Checked = CType(dt_ExpenseLog.Rows(0)("ELPosted"), Boolean)
        End If
        If Not IsDBNull(dt_ExpenseLog.Rows(0)("Reimbursable")) Then
            chkReimb.Checked = CType(dt_ExpenseLog.Rows(0)("Reimbursable"), Boolean)
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Set Security
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        fp_SetSecurity()
        ' After fp_SetSecurity, Billable is reassigned from the row without a DBNull check, so a
        ' null ELBillable throws here.
        chkBillable.Checked = CType(dt_ExpenseLog.Rows(0)("ELBillable"), Boolean)

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Release memory
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        dt_ExpenseLog.Dispose()

    End Sub

    ''' <summary>
    ''' Turns the stored expense-log security string for UID into session permission flags. Every
    ''' flag first gets a default, SUPERVISOR keeps those defaults, and other users get flags turned
    ''' off where their string holds 0, but only when Session("gb_SecurityOn") is True. A user
    ''' without access gets a message and the response ends.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Variable Declaration
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim byPaySec(23) As Byte
        ' byPaySec holds 24 digits, indexes 0 to 23, one per security entry.
        Dim intLoop As Short, strSecure As String

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Bytes in the security string starts from 0 to 23
        '   Loop Variable
        '   
        '   30) Audit Expense Log      <--|The bytes in GetSecure string starts from index 0 (Deference between End.Frm & Proj Mgnt Frm)
        '   30 = 10  = 0     
        '                = 10
        '   Security Layer    Loop Var      GetSecurity String            Order of indexes
        '   (1 to 2)           0             Index 0 to Index 1            1
        '   (2 to 3)           1             Index 1 to Index 2            2
        '   (3 to 4)           2             Index 2 to Index 3            3
        '   (4 to 5)           3             Index 3 to Index 4            4
        '   (5 to 6)           4             Index 4 to Index 5            5
        '   (6 to 7)           5             Index 5 to Index 6            6
        '   (7 to 8)           6             Index 6 to Index 7            7
        '   (8 to 9)           7             Index 7 to Index 8            8
        '   (9 to 10)          8             Index 8 to Index 9            9
        '   (10 to 11)         9             Index 9 to Index 10           10        |This bit is allowed for Employees to see JOURNAL EXPENSES.
        '   (11 to 12)         10            Index 10 to Index 11          11
        '   (12 to 13)         11            Index 11 to Index 12          12
        '   (13 to 14)         12            Index 12 to Index 13          13
        '   (14 to 15)         13            Index 13 to Index 14          14
        '   (15 to 16)         14            Index 14 to Index 15          15
        '   (16 to 17)         15            Index 15 to Index 16          16
        '   (17 to 18)         16            Index 16 to Index 17          17
        '   (17 to 18)         17            Index 17 to Index 18          18
        '   (17 to 18)         18            Index 18 to Index 19          19
        '   (17 to 18)         19            Index 19 to Index 20          20
        '
        '   Entry Stored in DB:             0||||||||||||1||||||||||||||||||||||
        '                                                  
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Default : User Can access Expense Module.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Session("giAllowToUseEL") = CType(True, Object)
        ' These defaults apply to everyone; later steps only turn flags off, except AdjustDate
        ' (set both ways from entry 13) and SkipEmployeeControl (recomputed from the licence
        ' count).
        Session("giELAllowUpdate") = CType(True, Object)
        Session("giELAllowDelete") = CType(True, Object)
        Session("giELReadAllEmpData") = CType(True, Object)
        Session("giELAccesTopEval") = CType(True, Object)
        Session("giELAllowPrint") = CType(True, Object)
        Session("giELAccesBillCol") = CType(True, Object)
        Session("giELAllowRemb") = CType(True, Object)
        Session("giELAllowMarkPaid") = CType(True, Object)
        Session("giELAllowPost") = CType(True, Object)
        Session("giELAllowMemo") = CType(True, Object)
        Session("gi_ELAllowBilledEdit") = CType(True, Object)
        Session("gi_ELAllowPostedEdit") = CType(True, Object)
        Session("giELAllowAddNew") = CType(True, Object)
        ' AdjustDate starts False, so date limits apply unless entry 13 is non-zero with security
        ' on.
        Session("giELAllowAdjustDate") = CType(False, Object)
        Session("giELPostWhenEmpIsMgr") = CType(False, Object)
        Session("gi_ELAllowDescriptionEdit") = CType(True, Object)
        Session("gi_ELAllow_RUD_EmpMNGR") = CType(True, Object)
        Session("giEL_SkipEmployeeControl") = CType(True, Object)

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Expesne Log is open for the users/managers as of today 01/26/2006.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If CType(Session("gs_UserID"), String).ToUpper = "SUPERVISOR" Then
            ' SUPERVISOR leaves before the string is read, keeping every default above.
            Exit Function
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Default Block Security
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        For intLoop = 0 To byPaySec.Length - 1
            ' Every slot starts as 1 (allowed), so entries missing from a short string grant the
            ' right.
            byPaySec(intLoop) = CByte("1")
        Next
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Get Expense Log user security
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        strSecure = gf_GetSecuritySettings(10S, UID, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), True) : strSecure = strSecure.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") : Dim byCounter As Short = 0

        ' The digit sits at every even position of the "|"-separated string after empties were
        ' filled with 1. For example, "0|1||0" becomes "0|1|1|0", and positions 0, 2, 4, 6 give 0,
        ' 1, 1, 0. Three Replace passes are needed because one pass turns "|||" into "|1||",
        ' leaving a gap.
        For intLoop = 0 To Len(Trim(strSecure)) - 1 Step 2

            Try                                                      'Intializes "1" at each string entry.
                ' Re-seeds the slot so a non-numeric character leaves 1. Past slot 23 the index
                ' throws and is swallowed, so extra entries are dropped.
                byPaySec(byCounter) = CByte("1")                                               'Without "1", NOT enable.
            Catch ex As Exception
                'Do nothing
            End Try
            Try
                ' A character that is not a byte digit throws in CType and is ignored, keeping the
                ' 1 set above.
                byPaySec(byCounter) = CType(strSecure.Substring(intLoop, 1), Byte)
            Catch ex As Exception
                'Do nothing
            End Try
            ' One slot per string entry, because each entry takes two characters (digit plus bar).
            byCounter += 1S                                         'depends upon Number of bits (positions) needed for each entry.

        Next


        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Employee though they are allowed view, the program should not allow 
        '   employees to view "EXPENSE LOG" if they are restricted to
        '   to view them as of 01/20/2005.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If Session("gb_SecurityOn") = True Then

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '   Either Restrict or Allow to use EXPENSE LOG to USER.
            '   After Expense Log is OPEN they might allow/restrict.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~


            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '   Create Top Menu item Expense Log: Value 1,3,5,7... for Expense log bits.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If byPaySec(0) = 0 Then Session("giAllowToUseEL") = CType(False, Object)                      'Expense Log Bits:    (1 to 2) 
            ' The slot-to-flag mapping must stay in step with how the security string is written;
            ' slots 8 and 11 are not read here.
            If byPaySec(1) = 0 Then Session("giELAllowUpdate") = CType(False, Object)                 'Expense Log Bits:    (2 to 3) 
            If byPaySec(2) = 0 Then Session("giELAllowDelete") = CType(False, Object)                 'Expense Log Bits:    (3 to 4) 
            If byPaySec(3) = 0 Then Session("giELAllowAddNew") = CType(False, Object)                 'Expense Log Bits:    (4 to 5) 
            If byPaySec(4) = 0 Then Session("giELReadAllEmpData") = CType(False, Object)              'Expense Log Bits:    (5 to 6) 
            If byPaySec(5) = 0 Then Session("giELPostWhenEmpIsMgr") = CType(False, Object)            'Expense Log Bits:    (6 to 7) 
            If byPaySec(6) = 0 Then Session("giELAllowPost") = CType(False, Object)                   'Expense Log Bits:    (7 to 8) 
            If byPaySec(7) = 0 Then Session("giELAccesBillCol") = CType(False, Object)                'Expense Log Bits:    (8 to 9) 
            ' Reimbursable access follows slot 9 and mark-paid follows slot 10.
            If byPaySec(9) = 0 Then Session("giELAllowRemb") = CType(False, Object)                   'Expense Log Bits:    (9 to 11 Bill & Paid) 
            If byPaySec(10) = 0 Then Session("giELAllowMarkPaid") = CType(False, Object)              'Expense Log Bits:    (10 to 11 Paid) 
            If byPaySec(12) = 0 Then Session("giELAccesTopEval") = CType(False, Object)               'Expense Log Bits:    (12 to 13) 
            ' Only this flag is set both ways, because its default is False.
            If byPaySec(13) = 0 Then Session("giELAllowAdjustDate") = CType(False, Object) Else Session("giELAllowAdjustDate") = CType(True, Object)
            If byPaySec(14) = 0 Then Session("gi_ELAllowBilledEdit") = CType(False, Object)
            If byPaySec(15) = 0 Then Session("gi_ELAllowPostedEdit") = CType(False, Object)
            If byPaySec(16) = 0 Then Session("giELAllowMemo") = CType(False, Object)

            If byPaySec(17) = 0 Then Session("giELAllowPrint") = CType(False, Object)                               'Allow to print Expense Log (usupported Feature)

            '────────────────────────────────────────────────────────────────────────────────────────────────────────
            '    Activated in May 2016
            '    The settings in Expense Log should allow employee to change the description of the expense record while adding
            '    the Expense Log. However, it does not happen. So this new feature gives you the flexibility to enable or disable
            '    employees from changing the description of the expense record while adding the Expense Log.
            '────────────────────────────────────────────────────────────────────────────────────────────────────────
            If byPaySec(18) = 0 Then Session("gi_ELAllowDescriptionEdit") = CType(False, Object)
            'Show all projects(Management) or managers project(New Security Bit)
            If byPaySec(19) = 0 Then Session("gi_ELAllow_RUD_EmpMNGR") = CType(False, Object)
            '--- Code Modified and Added (1/28/2010)   '--- GroupID
            '--- Description: Skip Employee control when license is under 5 users.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                ' Fewer than 5 paid licence users forces employee control to be skipped, whatever
                ' slot 22 holds.
                Session("giEL_SkipEmployeeControl") = CType(True, Object)
            Else
                ' Otherwise slot 22 decides: any non-zero digit skips employee control.
                Session("giEL_SkipEmployeeControl") = CType(byPaySec(22) <> 0, Object)
            End If


            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '   Up on enabling security & giAllowToUseEL is FALSE, display Error message.
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            If Session("giAllowToUseEL") = False Then

                ' Response.End stops the page after the message, so no later markup or handler
                ' output follows.
                Response.Write("<center><font face=Arial><b>You do not have permission to access this page.<br>Please contact your System Administrator.<br>Thank You!")
                Response.End()

            End If

        End If

    End Function

    ''' <summary>
    ''' Loads per-user grid sort fields, vendor and return-to-add options, auto-approve, project
    ''' control, the date-entry window and the first weekday into session. Page_Load runs it before
    ''' reading those values.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        ' With On Error Resume Next, any failing statement is skipped and the rest still run, so a
        ' session value may remain unset or stale.
        On Error Resume Next
        ' Settings are keyed per user in upper case; the log sort key adds an "EL" prefix to the
        ' user ID.
        Dim sUser As String = UCase(Session("gs_UserID"))
        'FilterByUser but bases the filter on the first Non-Blank field selected
        '   in the sort section.
        Dim strELOrderBy As String = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "EL_GRID_SORTFLD", "ELDate", True, "EL" & sUser)              ''Expense log sort order
        ' The stored field name is placed into an ORDER BY clause; the fallback is ELDate.
        Session("EL_OrderByEL") = "ORDER BY " & strELOrderBy & " "
        ' Defaults are EmployeeID and ProjectID when the user has no saved sort.
        Session("EL_EmployeeListSortField") = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "EL_EMP_SORTFLD", "EmployeeID", True, sUser)      ''Employee Sort Order
        Session("EL_ProjectListSortField") = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "EL_PROJ_SORTFLD", "ProjectID", True, sUser)      ''Project Sort Order   

        ' v9 - expense log - expense sort order for employee screen change
        Session("EL_ExpenseListSortField") = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "EXPENSE_SORTFLD", "ExpID", True, sUser)      ''Expense Sort Order   
        'vendors
        Session("ShowVendors") = CType(gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "SHOW_VENDORS", "True", True, sUser), Boolean)

        'return to add mode
        Session("RBAddNewModeEE") = CType(gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "RETURN_NEW_MODE_EE", "False", True, sUser), Boolean)

        'Set Chk for Approve
        If (TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AutoApproveExpE", CType(Session("gs_SettingPath"), String)) = -1) And (Session("giELAllowPost") = True) Then
            ' Auto-approve needs both the app setting equal to -1 and post permission in session;
            ' otherwise the approve box is disabled and auto-approve is off.
            chkApproved.Enabled = True
            Session("AutoApproveExpE") = True
        Else
            chkApproved.Enabled = False
            Session("AutoApproveExpE") = False
        End If
        ' Display settings are read as a comma list; the default "0" gives one element.
        Dim sDisplaySetting As String = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "EL_DisplaySettings", "0", True, sUser)
        Dim sArray() As String = Split(sDisplaySetting, ",")
        'Load "Project Control" Flag from registry
        If TimeLockRegLic.ff_GetSettings("APPSETTINGS", "ProjectControl", CType(Session("gs_SettingPath"), String)) = -1 Then
            ' The app setting enables project control; the database setting USE_PROJECT_CONTROL,
            ' defaulting to this True, can still turn it off.
            Session("UseProjectCtrl") = True
            Session("UseProjectCtrl") = CType(gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "USE_PROJECT_CONTROL", CType(Session("UseProjectCtrl"), String), False, ""), Boolean)
        Else : Session("UseProjectCtrl") = False
        End If
        'Get Maximum days back
        Session("DATE_ENT_OLDER_EXP") = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "FRMEXPLOG_ELDATELIMIT", "365", False, "")
        'Get Maximum Advanced date forward
        Session("DATE_ENT_GREATER_EXP") = gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "FRMEXPLOG_ELDATELIMITFORWARD", "365", False, "")
        ' The first weekday defaults to the culture's first day name and is converted to a number
        ' by gf_ConvertWeekDayToNumber.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "WEEK_WEEKBEGINDAY", Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))

    End Sub
    ''' <summary>
    ''' Applies session permissions to the approve, billable, memo, reimbursable and description
    ''' controls in update mode. With security off, only the approve box is touched and enabled.
    ''' </summary>
    Private Sub fp_SetSecurity()

        If Session("gb_SecurityOn") = True Then
            ' Each control is set both ways so a value left from the designer cannot survive.
            If Session("giELAllowPost") = False Then chkApproved.Enabled = False Else chkApproved.Enabled = True
            If Session("giELAccesBillCol") = False Then chkBillable.Enabled = False Else chkBillable.Enabled = True
            If Session("giELAllowMemo") = False Then txtELMemo.Enabled = False Else txtELMemo.Enabled = True
            If Session("giELAllowRemb") = False Then chkReimb.Enabled = False Else chkReimb.Enabled = True
            '06142016
            If Session("gi_ELAllowDescriptionEdit") = False Then txtELDescription.ReadOnly = True Else txtELDescription.ReadOnly = False
        Else : chkApproved.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the day list as 1..days; clearing drops the current selection, so a previously
    ''' chosen day past the new count is lost.
    ''' </summary>
    Private Sub AddDays(ByVal days As Short)

        If ddDay.Items.Count > 0 Then ddDay.Items.Clear()
        For IntCount As Integer = 1 To days
            ddDay.Items.Add(IntCount.ToString)
        Next

    End Sub
    ''' <summary>
    ''' Years run from 1980 to the later of 2020 and next year, so the list always includes next
    ''' year.
    ''' </summary>
    Private Sub Addyears()

        For IntCount As Integer = 1980 To Math.Max(2020, Date.Today.Year + 1)
            ddYear.Items.Add(IntCount.ToString)
        Next

    End Sub

#Region "Buttons"

    Private Sub GetProjectName()
        Dim strProject As String = ddProjID.SelectedItem.ToString
        Dim strSplit() As String = strProject.Split("|"c)
        ' Uses the text after the first "|" of the selected project; nothing selected or no bar
        ' makes this throw.
        lblProjectName.Text = strSplit(1).Trim
    End Sub

    ''' <summary>
    ''' The True argument ends the response right after the redirect header.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Response.Redirect("mExpViewer.aspx", True)
    End Sub

    ''' <summary>
    ''' The presence of ELID picks update or add, and only a successful save redirects; on failure
    ''' the page re-renders with any alert script that fp_Save registered.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSave.Click

        '~~~~~~~~~~~~~~~~~~~~~~Save EXPENSE~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If Request.QueryString.Get("ELID") Is Nothing Then
            If fp_Save(False) Then
                Response.Redirect("mExpViewer.aspx", True)
            End If
        Else
            If fp_Save(True) Then
                Response.Redirect("mExpViewer.aspx", True)
            End If
        End If

    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Validates the form, works out description, units, markup and memo, and hands them to
    ''' saveExpenseLog or updateExpenseLog. It returns True only when that call succeeds; every
    ''' other path leaves the function's implicit False.
    ''' </summary>
    Private Function fp_Save(ByVal pIsExisting As Boolean) As Boolean
        Dim strELID As String = String.Empty, strEmployee As String = String.Empty, strProject As String = String.Empty, strExpense As String = String.Empty, strELDescription As String = String.Empty
        Dim memoUpdated As Boolean = False, MarkUp As Decimal = 0, _ELCost As Decimal = 0, _UnitsValue As Decimal = 0, _ELChgAmount As Decimal = 0
        Dim ZeroHourEnabled As Short = 0, DateLimit As Short = 0, Diff_In_Days As Short = 0, BillableFlag As Short = 0, ReturnValue As Short = 0
        Dim memo As String = "", tax1Flag As Short = 0, tax2Flag As Short = 0, tax3Flag As Short = 0
        Dim tax1Value As String = String.Empty, tax2Value As String = String.Empty, tax3Value As String = String.Empty
        Dim _realELChgAmt As Decimal = 0, _expLogCost As Decimal = 0, _expMarkUp As Decimal = 0, _expELCost As Decimal = 0, _RealELMarkUp As Decimal = 0
        Dim cmd As OleDb.OleDbCommand = Nothing, objReader As OleDb.OleDbDataReader = Nothing, strError As String = "", ErrorMessage As Boolean = False, MemoEmpty As Boolean = False
        ' The insert or update choice below rests on this value being empty. pIsExisting only
        ' chooses the memo handling, so an ELID present but empty means insert with edit-mode memo
        ' rules.
        strELID = Request.QueryString.Get("ELID")
        Dim strAlertPage As String = ""
        ' strMessage records "failed" but is not read before returning.
        Dim strMessage As String = "success"

        ' The date is assembled from the day number, the month name and the year, then parsed with
        ' CDate in the current culture.
        Dim dtELDate As Date = CDate(gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue))
        strEmployee = CType(Session("gs_UserID"), String)
        ' The key is the text before the first " |. "; an empty selection gives "" and fails the
        ' check below.
        strProject = Split(ddProjID.SelectedValue, " |. ", , CompareMethod.Binary)(0)
        strExpense = Split(ddExpID.SelectedValue, " |. ", , CompareMethod.Binary)(0)

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Produce Error Message
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If strEmployee = "" Or strProject = "" Or strExpense = "" Then

            ' A missing user, project or expense returns False with no message.
            fp_Save = False
            GoTo Proc_Exit

        Else
            ' Without bill-column access, billable comes from the Expense row and the box is
            ' forced to match; a failed lookup counts as billable (-1).
            If CType(Session("giELAccesBillCol"), Boolean) = False Then
                Try
                    Dim expVal As String = "SELECT ExpBillable FROM Expense WHERE ExpID = '" & Replace(strExpense, "'", "''") & "';"
                    BillableFlag = CType(gf_ExecuteQueryScalar(expVal, DirectCast(Session("CnGlobal"), OleDb.OleDbConnection)), Short)
                Catch ex As Exception
                    BillableFlag = CType(-1S, Short)
                End Try
                ' CBool of -1 is True and of 0 is False.
                chkBillable.Checked = CBool(BillableFlag)
            ElseIf chkBillable.Checked = True Then
                BillableFlag = CType(-1S, Short)
            End If

            ''Check To update the expense description
            If CType(Session("gi_ELAllowDescriptionEdit"), Boolean) = True Then
                ' Typed descriptions are trimmed and cut to 100 characters; for example, 130
                ' characters keep the first 100.
                strELDescription = txtELDescription.Text.Trim
                If strELDescription.Length > 100 Then
                    strELDescription = strELDescription.Substring(0, 100)
                End If
                strELDescription = gf_CleanString2(strELDescription)                          '   The expense entry saves it as a parameter, as typed
            Else
                Dim AEDCommand As String = "SELECT ExpDescription FROM Expense WHERE ExpID = '" & Replace(strExpense, "'", "''") & "';"
                ' When description editing is off, the Expense table's own description is used.
                strELDescription = gf_ExecuteQueryScalar(AEDCommand, DirectCast(Session("CnGlobal"), OleDb.OleDbConnection))
            End If

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'get units from the form
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim _ELUnits As String = txtUnits.Text.Trim
            ' Blank units mean 1.
            If _ELUnits = "" Then _ELUnits = "1"
            ' Units are converted from US number format to the server culture's decimal.
            Dim ELUnits As Decimal = CType(gf_ConvertUSNumToGlobalDecimal(_ELUnits), Decimal)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Get MU% from the form
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            Dim MU As String = txtMU.Text.Trim
            Dim _ELMarkUp As Decimal

            Try

                ' A blank markup becomes 0 in both the variable and the text box, so the
                ' comparison below sees "0".
                If MU = "" Then MU = "0" : txtMU.Text = "0"
                ' The markup typed as changed from what Page_Load stored is parsed from the box;
                ' unchanged markup is reloaded from the Expense row. For example, with a stored
                ' "5", an entry of "7" saves 7, while "5" saves the table's ExpMarkup.
                If Session("PreviousMarkUP") <> MU Then
                    _ELMarkUp = CType(gf_ConvertUSNumToGlobalDecimal(txtMU.Text.Trim), Decimal)
                    _RealELMarkUp = _ELMarkUp
                Else
                    'get markup from the expense
                    Dim zMarkUp As String = "SELECT ExpMarkup FROM Expense WHERE ExpID = '" & Replace(strExpense, "'", "''") & "';"
                    ' The scalar helper returns text; empty becomes 0 before CType to Decimal.
                    Dim zMarkUpValue As String = gf_ExecuteQueryScalar(zMarkUp, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
                    If zMarkUpValue = "" Then zMarkUpValue = "0"
                    MU = zMarkUpValue
                    _ELMarkUp = CType(MU, Decimal)
                    _RealELMarkUp = _ELMarkUp
                End If

            Catch ex As OverflowException
                'if markup value from the form is a big, Invalid Number displays and Exception will be handled.
                ErrorMessage = True
                ' The overflow is recorded in strError and ErrorMessage, and the save continues
                ' with the markup left at zero.
                strError &= "Value is too large for Mark Up field." & vbCrLf
            End Try

            '~~~~~~~~~~~~~~~~~~~~~~~~~~
            'check for memo
            '~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim ELCost As String = txtCost.Text.Trim

            Dim memoText As String = ""
            ' Memo defaults to empty, and each branch below sets it.
            MemoEmpty = True

            memo = ""
            memoText = txtELMemo.Text.Trim
            ' On insert, a blank memo falls back to the expense type's Exp_Memo, so new entries
            ' inherit the default text.
            If pIsExisting = False Then
                'if we add then update memo
                'set memo updated flag to false
                memoUpdated = False
                If memoText <> "" Then     'if not empty update memo
                    MemoEmpty = False
                    memo = gf_CleanString2(memoText)
                Else
                    Dim expMemo As String = "SELECT Exp_Memo FROM Expense WHERE ExpID = '" & Replace(strExpense, "'", "''") & "';"
                    ' An empty or missing Exp_Memo leaves the memo empty.
                    Dim expenseMemo As String = gf_ExecuteQueryScalar(expMemo, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
                    If expenseMemo <> "" Then
                        MemoEmpty = False
                        memo = gf_CleanString2(expenseMemo)
                    Else
                        MemoEmpty = True
                        memo = ""
                    End If
                End If
            Else
                'if we editing then check memo if it has been changed from the original
                'compare text from the original memo with the memo from the form
                If Session("orgMemo") & "" <> memoText & "" Then
                    'if memo has been updated then update the memo after validating it.
                    memoUpdated = True
                Else
                    'else set memoupdated flag to false so we do not validate for empty or too long
                    memoUpdated = False
                End If
                ' On update, the form memo is used as typed, blank included, but updateExpenseLog
                ' writes it only when memoUpdated is True.
                If memoText <> "" Then     'if not empty update memo
                    MemoEmpty = False
                    memo = gf_CleanString2(memoText)
                Else
                    MemoEmpty = True
                    memo = ""

                End If
            End If

            ' An empty ELID inserts; any other value updates the row with that ELID.
            If strELID = "" Then

                '~~~~~~~~~~~~~~~~~~~
                'Insert Expense Log
                '~~~~~~~~~~~~~~~~~~~
                If CType(Session("giELAllowAddNew"), Boolean) = True Then

                    ' ELUnits and _ELMarkUp are Decimals converted implicitly to the String
                    ' parameters, and strAlertPage comes back ByRef with any reason.
                    If saveExpenseLog(dtELDate.ToString, ELUnits, ELCost, strExpense, strEmployee, strProject, strELDescription, strAlertPage, memo, _ELMarkUp) Then
                        fp_Save = True
                    Else
                        ' The reason appears in the browser status bar only when a message came
                        ' back; failures without one give no feedback.
                        If strAlertPage <> "" Then
                            strMessage = "failed"
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='" & strAlertPage & "' </script>")
                        End If
                    End If
                Else
                    ' A missing add right only sets a status-bar message, so fp_Save returns
                    ' False.
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to add new expense entries.' </script>")
                End If                          'this is the end of Add Expense Section.
            Else

                '~~~~~~~~~~~~~~~~~~~
                'Update Expense Log
                '~~~~~~~~~~~~~~~~~~~
                If CType(Session("giELAllowUpdate"), Boolean) = True Then
                    ' memoUpdated tells the update whether to overwrite the stored memo.
                    If updateExpenseLog(dtELDate.ToString, ELUnits, ELCost, strExpense, strEmployee, strProject, strELDescription, strELID, strAlertPage, memoUpdated, memo) Then
                        fp_Save = True
                    Else
                        If strAlertPage <> "" Then
                            strMessage = "failed"
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='" & strAlertPage & "' </script>")
                        End If
                    End If

                Else : Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript>window.status='Your security settings do not allow to update existing expense entries.' </script>")
                End If
            End If                                      'this is the end of Update Expense Section.
        End If
' The GoTo target; reaching it from the validation branch returns the implicit False.
Proc_Exit:
        Exit Function

    End Function
    ''' <summary>
    ''' Looks up the standard cost of an expense, writes it into the cost box and returns it; a
    ''' missing row or blank cost gives 0.
    ''' </summary>
    Private Function ff_GetRatesFromExpenseTable(ByVal pExpenseID As String) As Double
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Declare variables.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim strsql As String
        Dim strExpCost As String
        Dim decExpCost As Double

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Get Expense Log Entries.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        strsql = "SELECT ExpCost FROM Expense WHERE ExpID = '" & Replace(pExpenseID.Trim, "'", "''") & "';"
        ' Single quotes in the trimmed ID are doubled for the SQL literal.
        strExpCost = gf_ExecuteQueryScalar(strsql, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        ' An empty result is treated as zero so the conversion below does not throw.
        If strExpCost = "" Then strExpCost = "0"
        decExpCost = CType(strExpCost, Decimal)
        ' The cost box is overwritten as a side effect, shown in the server's default number
        ' format.
        txtCost.Text = CType(decExpCost, String)
        ff_GetRatesFromExpenseTable = decExpCost
    End Function

    ''' <summary>
    ''' Checks the date window, negative amounts and project budget membership, then fills an
    ''' ExpenseEntry from the form and the Expense row and inserts it. Any failure reason is passed
    ''' back through rtnMessage.
    ''' </summary>
    Private Function saveExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByRef rtnMessage As String, ByVal pMemo As String, ByVal pELMarkUp As String) As Boolean
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Variable Declaration
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        Dim strELDate As String = pDate
        ' The zero-hour setting is read here but not used later in this routine.
        Dim AllowZeroHourEntry As Boolean = CType(gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, ""), Boolean)
        Dim dlDaysOldLimit As Integer
        Dim dlDateLimit As Integer

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'verify ELUnits is a number
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~

        If pUnits <> "" Then pUnits = CType(gf_ConvertUSNumToGlobalDecimal(pUnits), String) Else pUnits = "1"

        '~~~~~~~~~~~~~~~~~~~~~~~~~
        'Calculate ELDate
        '~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim _DateDiff As Integer = CType(DateDiff(DateInterval.Day, CType(strELDate, Date), CType(Now.ToShortDateString, Date), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), Integer)
        ' Date limits apply only when the user may not adjust dates. _DateDiff is today minus the
        ' entry date in days, so past dates are positive.
        If Session("giELAllowAdjustDate") = False Then

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Verify that Timesheet Date is not older or younger from Today's Date	
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            dlDaysOldLimit = CType(Session("DATE_ENT_OLDER_EXP"), Integer)
            ' Limits come from fp_GetOtherSettings, with a default of 365 days each way.
            dlDateLimit = CType(Session("DATE_ENT_GREATER_EXP"), Integer)

            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Expense Entry is Today's Date
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

            Select Case _DateDiff

                ' An entry dated today passes with no check.
                Case 0
                    '~~~~~~~~~~~~~~~~~~~~~~~~
                    ' Timesheet Entry is Equal to Today's Date
                    '~~~~~~~~~~~~~~~~~~~~~~~~

                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    'Timesheet Entry is Older Than Today's Date
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                Case Is > 0

                    ' Past entries pass up to the limit inclusive: with a limit of 365, 365 days
                    ' back passes and 366 is rejected.
                    If _DateDiff <= dlDaysOldLimit Then
                    Else
                        Dim strError As String = "Your security settings restrict you from recording a expense entry \n"
                        strError &= "that is more than " & CType(dlDaysOldLimit, String) & " days old."
                        rtnMessage = strError
                        Return False
                    End If                                  '##########  This is end of Checklimit Section.

                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    '   Timesheet entry is younger than today's date
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                Case Is < 0
                    ' Future entries are rejected when their distance exceeds the forward limit:
                    ' with a limit of 30, +30 passes and +31 fails.
                    If (-(_DateDiff)) > dlDateLimit Then
                        Dim strError As String = "Your security settings restrict you from recording a expense entry \n"
                        strError &= "that is more than " & CType(dlDateLimit, String) & " days in advance."
                        rtnMessage = strError

                        Return False

                    End If

            End Select
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Exit this procedure if Expense Log has an error CheckforExpenseLogErrors as well
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        If Session("AllowNegTE") = False And (CType(pUnits, Double) < 0 Or (pCost <> "" AndAlso CType(gf_ConvertUSNumToGlobalDecimal(pCost), Double) < 0)) Then
            ' Negative units or a negative typed cost is rejected without a message when negatives
            ' are disallowed.
            Return False
        ElseIf rtnMessage <> "" Then
            ' A message set earlier by the caller or this routine also stops the insert.
            Return False
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Create a ExpenseEntry object with access to the database.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim tmpExpense As String = pExpense
        Dim expl As RenneLin.BQExpenseLog.ExpenseEntry

        ' The ExpenseEntry uses the same session connection and matches the database dialect to
        ' the provider.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            expl = New RenneLin.BQExpenseLog.ExpenseEntry(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), RenneLin.BQExpenseLog.DataBaseType.MSAccess)
        Else
            expl = New RenneLin.BQExpenseLog.ExpenseEntry(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), RenneLin.BQExpenseLog.DataBaseType.SQL)
        End If

        ' Single rows for the expense, employee and project are loaded into the entry object;
        ' later steps read Rows(0) without checking, so each must exist.
        expl.ExpenseTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
        expl.EmployeeTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
        expl.ProjectTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        ' A null BudgetID or flag becomes "" through concatenation; an empty flag string would
        ' fail the Short conversion.
        Dim strBudgetID As String = CType(expl.ProjectTable.Rows(0).Item("BudgetID") & "", String)
        Dim UsBudEmp As Short = CType(expl.ProjectTable.Rows(0).Item("Use_EmpfromBudgetOnly") & "", Short)
        ' The budget membership check runs only when the project restricts logging to budget
        ' employees (-1) and has a budget.
        If UsBudEmp = -1 And Not (strBudgetID = "") Then
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Check if employee belongs to the budget
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim strBudCmd As String = "SELECT EmployeeID FROM BudgetExpense WHERE "
            strBudCmd = String.Concat(strBudCmd, "BudgetID = '", Replace(strBudgetID, "'", "''"), "' AND ")
            strBudCmd = String.Concat(strBudCmd, "EmployeeID = '", Replace(expl.EmployeeID, "'", "''"), "';")

            ' The command runs on the shared session connection, which must already be open.
            Dim cmdBudgetCommand2 As New OleDb.OleDbCommand(strBudCmd, DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim objBudgetReader As OleDb.OleDbDataReader = cmdBudgetCommand2.ExecuteReader()

            ' Direct membership in BudgetExpense is tried first, then membership through an
            ' employee group.
            If Not objBudgetReader.Read Then
                objBudgetReader.Close()
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                'See if Employee belongs to the budget by Employee Groups
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                strBudCmd = "SELECT EmployeeGroupDetail.EmployeeID FROM BudgetExpense INNER JOIN EmployeeGroupDetail "
                strBudCmd &= "ON BudgetExpense.EGID = EmployeeGroupDetail.EGID WHERE "
                ' The employee is bound as a positional "?" parameter; OleDb matches it by order,
                ' not by the @ name.
                strBudCmd = String.Concat(strBudCmd, "((BudgetExpense.BudgetID = '", Replace(strBudgetID, "'", "''"), "') AND (EmployeeGroupDetail.EmployeeID = ?));")
                cmdBudgetCommand2.CommandText = strBudCmd
                ' The parameter is added to the reused command only once, before this second
                ' query.
                cmdBudgetCommand2.Parameters.AddWithValue("@EmployeeID", expl.EmployeeID & "")
                objBudgetReader = cmdBudgetCommand2.ExecuteReader()
                ' No match either way rejects the entry with a message built from the session
                ' custom labels.
                If Not objBudgetReader.Read Then
                    If Not objBudgetReader.IsClosed Then
                        objBudgetReader.Close()
                    End If
                    objBudgetReader = Nothing
                    cmdBudgetCommand2 = Nothing
                    rtnMessage = "You are not allowed to record expenses against this " & CType(Session("gs_Project_CusLabels_0"), String) & ". REASON: The " & CType(Session("gs_Project_CusLabels_0"), String) & " has a " & CType(Session("Budget_CustomLabel"), String) & " associated to it. Also, the " & CType(Session("gs_Project_CusLabels_0"), String) & " settings have been restricted to log expenses to the " & CType(Session("gs_Employee_CusLabels_0"), String) & " who are listed in the budget. Your " & CType(Session("gs_Employee_CusLabels_0"), String) & " id is not a part of that budget and hence restricted."
                    Return False
                Else
                    'Employee belongs to the budget based on the employee group
                    objBudgetReader.Close()
                End If                  'this is the end of Budget Employee Groups Section.
            Else
                'Employee belongs to the budget check
            End If                      'this is the end of Budget Employee Check

            ' Closes whichever reader is still open after a successful membership check.
            If Not objBudgetReader.IsClosed Then
                objBudgetReader.Close()
            End If
            objBudgetReader = Nothing
            cmdBudgetCommand2 = Nothing
        End If
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'updates md_expense log object properties.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If CType(Session("gi_ELAllowDescriptionEdit"), Boolean) = True Then
            ' With description edits allowed, the value is capped at 100 characters again before
            ' assignment; otherwise the object keeps its own default.
            If pELDescription <> String.Empty AndAlso pELDescription.Length > 100 Then pELDescription = pELDescription.Substring(0, 100)
            expl.Description = pELDescription
        End If

        ' Billable comes from the Expense row, not from the form checkbox.
        expl.Billable = CType(expl.ExpenseTable.Rows(0).Item("ExpBillable"), Integer)
        expl.Tax1 = 0.0
        expl.Tax2 = 0.0
        expl.Tax3 = 0.0

        ' Units arrive converted above, so empty only happens on direct calls.
        If pUnits <> "" Then expl.Units = CType(pUnits, Double) Else expl.Units = 1.0
        ' A typed cost wins. Without one, the expense's standard cost is used, and a null or zero
        ' standard cost rejects the entry.
        If pCost <> "" Then
            expl.ELCost = CDec(gf_ConvertUSNumToGlobalDecimal(pCost))
        ElseIf IsDBNull(expl.ExpenseTable.Rows(0).Item("ExpCost")) = True OrElse expl.ExpenseTable.Rows(0).Item("ExpCost") = 0 Then
            rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value."
            Return False
        Else
            expl.ELCost = expl.ExpenseTable.Rows(0).Item("ExpCost")
        End If
        ' Markup comes as text and is converted to the server's decimal form.
        expl.Markup = CDec(gf_ConvertUSNumToGlobalDecimal(pELMarkUp))

        ' Wrapping the date in # marks gives VB's date literal form for CType.
        expl.ELDate = CType("#" & pDate & "#", Date)
        expl.ApprovalStatus = 0
        ' All three memo settings apply only when a memo exists: the memo shows on invoices but
        ' not journals.
        If pMemo <> "" Then expl.Memo = pMemo : expl.ShowMemoOnJournal = False : expl.ShowMemoOnInvoice = True
        ' Other1 to Other3 are copied from the chosen expense type, one query each.
        expl.Other1 = gf_ExecuteQueryScalar("SELECT Expense.Other1 FROM Expense WHERE ExpID = '" & Replace(tmpExpense, "'", "''") & "';", DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        expl.Other2 = gf_ExecuteQueryScalar("SELECT Expense.Other2 FROM Expense WHERE ExpID = '" & Replace(tmpExpense, "'", "''") & "';", DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        expl.Other3 = gf_ExecuteQueryScalar("SELECT Expense.Other3 FROM Expense WHERE ExpID = '" & Replace(tmpExpense, "'", "''") & "';", DirectCast(Session("cnGlobal"), OleDb.OleDbConnection))
        ' The subcontractor flag is stored as -1 when chkSub is ticked and 0 otherwise.
        expl.IsSub = CType(IIf(chkSub.Checked = True, "-1", "0"), Integer)
        expl._ELNewEntry = True

        expl._EL_FromMobile = True
        'insert new Expense record using ExpenseEntry class (expl)
        Dim fb As Boolean = expl.InsertExpenseLog("")
        ' The object's message replaces rtnMessage on both success and failure.
        rtnMessage = expl.ReturnMessage
        ' The message is also shown as a browser alert whether or not the insert succeeded.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(mAddEditEL), "Alert Message", "<script language=Javascript>alert('" & expl.ReturnMessage & "') </script>")
        Return fb
    End Function

    ''' <summary>
    ''' Loads the existing entry, confirms it belongs to pEmployee, applies the same date and
    ''' negative checks as saveExpenseLog, refreshes tax and billable when the expense type changed,
    ''' and saves through UpdateExpenseEntry when the date is after the closing date.
    ''' </summary>
    Private Function updateExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByVal pELID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String) As Boolean

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Variable Declaration
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        Dim strELDate As String = pDate
        Dim AllowZeroHourEntry As Boolean = CType(gf_GetSettings(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, ""), Boolean)
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'verify ELUnits is a number
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

        If pUnits <> "" Then pUnits = CType(gf_ConvertUSNumToGlobalDecimal(pUnits), String) Else pUnits = "1"

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Calculate ELDate
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim _DateDiff As Integer = CType(DateDiff(DateInterval.Day, CType(strELDate, Date), CType(Now.ToShortDateString, Date), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1), Integer)
        ' The same date window rules as the insert path apply, with limits read from session.
        If Session("giELAllowAdjustDate") = False Then
            '---------------- Code Modified and Added (Feb 07th, 2008)
            '---------------- Description: We need restrict user to add Expense log based on the setting from System
            '----------------              Global Settings
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            '   Verify that Timesheet Date is not older or younger from Today's Date	
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Dim dlDaysOldLimit As Integer = CType(Session("DATE_ENT_OLDER_EXP"), Integer)
            Dim dlDateLimit As Integer = CType(Session("DATE_ENT_GREATER_EXP"), Integer)
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            'Expense Entry is Today's Date
            '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
            Select Case _DateDiff
                ' Today's date needs no check.
                Case 0
                    '~~~~~~~~~~~~~~~~~~~~~~~~
                    ' Timesheet Entry is Equal to Today's Date
                    '~~~~~~~~~~~~~~~~~~~~~~~~
                Case Is > 0
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    'Timesheet Entry is Older Than Today's Date
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    If _DateDiff <= dlDaysOldLimit Then
                    Else
                        Dim strError As String = "Your security settings restrict you from recording a expense entry \n"
                        strError &= "that is more than " & CType(dlDaysOldLimit, String) & " days old."
                        rtnMessage = strError
                        Return False
                    End If      '##########  This is end of Checklimit Section.
                ' The forward limit is inclusive: a distance equal to the limit passes.
                Case Is < 0
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    '   Timesheet entry is younger than today's date
                    '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
                    If (-(_DateDiff)) <= dlDateLimit Then
                    Else
                        Dim strError As String = "Your security settings restrict you from recording a expense entry \n"
                        strError &= "that is more than " & CType(dlDateLimit, String) & " days in advance."
                        rtnMessage = strError
                        Return False
                    End If
            End Select
        End If
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Exit this procedure if Expense Log has an error CheckforExpenseLogErrors as well
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If Session("AllowNegTE") = False And (CType(pUnits, Double) < 0 Or (pCost <> "" AndAlso CType(gf_ConvertUSNumToGlobalDecimal(pCost), Double) < 0)) Then
            ' The negative-value rule matches the insert path and gives no message.
            Return False
        ElseIf rtnMessage <> "" Then
            Return False
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'Create a ExpenseEntry object with access to the database.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        Dim tmpExpense As String = pExpense
        Dim expl As RenneLin.BQExpenseLog.ExpenseEntry

        ' The dialect follows the session provider, as on insert.
        If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
            expl = New RenneLin.BQExpenseLog.ExpenseEntry(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), RenneLin.BQExpenseLog.DataBaseType.MSAccess)
        Else
            expl = New RenneLin.BQExpenseLog.ExpenseEntry(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), RenneLin.BQExpenseLog.DataBaseType.SQL)
        End If

        'load the old expense into expl object
        expl.ELID = pELID
        ' Existing values, including the employee, units, expense ID and posted state, are loaded
        ' from the database row for this ELID.
        expl.GetExpenseEntryDetails("")
        ' An entry owned by another employee is refused quietly; the comparison ignores case.
        If UCase(expl.EmployeeID) <> UCase(pEmployee) Then Return False
        expl.EmployeeTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
        expl.ProjectTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
        'Get the previous hour entry ans assign to variable "ELHoursOld" so later on the program 
        'can reconcile any changes to this.
        Dim ELHoursOld As Double = expl.Units
        ' The Expense row is reloaded either way; only a changed expense type refreshes the three
        ' tax rates and the billable flag from the new type.
        If expl.ExpenseID = pExpense Then
            expl.ExpenseTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
        Else
            expl.ExpenseTable = gf_GetDataTable(DirectCast(Session("cnGlobal"), OleDb.OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
            If Not expl.ExpenseTable Is Nothing Then

                ' A null tax rate becomes 0.0 rather than throwing.
                If Not IsDBNull(expl.ExpenseTable.Rows(0).Item("Tax1_Rate")) Then
                    expl.Tax1 = CType(expl.ExpenseTable.Rows(0).Item("Tax1_Rate"), Double)
                Else
                    expl.Tax1 = 0.0
                End If
                If Not IsDBNull(expl.ExpenseTable.Rows(0).Item("Tax2_Rate")) Then
                    expl.Tax2 = CType(expl.ExpenseTable.Rows(0).Item("Tax2_Rate"), Double)
                Else
                    expl.Tax2 = 0.0
                End If
                If Not IsDBNull(expl.ExpenseTable.Rows(0).Item("Tax3_Rate")) Then
                    expl.Tax3 = CType(expl.ExpenseTable.Rows(0).Item("Tax3_Rate"), Double)
                Else
                    expl.Tax3 = 0.0
                End If
                'Update the Billable rate that depends on the expense ID chosen from the form.
                expl.Billable = CType(expl.ExpenseTable.Rows(0).Item("ExpBillable"), Integer)
            End If
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        'updates md_expense log object properties.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If CType(Session("gi_ELAllowDescriptionEdit"), Boolean) = True Then
            ' Edited descriptions are used as passed; without edit rights, the expense type's
            ' description replaces the stored one.
            expl.Description = pELDescription
        Else
            expl.Description = CType(expl.ExpenseTable.Rows(0).Item("ExpDescription"), String)
        End If
        If pUnits <> "" Then expl.Units = CType(pUnits, Double) Else expl.Units = 1.0
        ' A typed cost wins; otherwise the type's standard cost is used, and a null or zero cost
        ' is rejected as on insert.
        If pCost <> "" Then
            expl.ELCost = CDec(gf_ConvertUSNumToGlobalDecimal(pCost))
        ElseIf IsDBNull(expl.ExpenseTable.Rows(0).Item("ExpCost")) = True OrElse expl.ExpenseTable.Rows(0).Item("ExpCost") = 0 Then
            rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value."
            Return False
        Else : expl.ELCost = CType(expl.ExpenseTable.Rows(0).Item("ExpCost"), Double)
        End If
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Expense Logs with "Posted" Status cannot be updated. 
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If CType(expl.ELPosted, Short) <> 0 Then
            ' Posted entries save only with posted-edit permission; otherwise the routine returns
            ' False with no message.
            If CType(Session("gi_ELAllowPostedEdit"), Boolean) = False Then Return False
        End If

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        ' declare User as online user.
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        expl.ApprovedBy = UCase(Session("gs_UserID"))

        ' The date is rebuilt from the same string that the window check used.
        expl.ELDate = CType("#" & strELDate & "#", Date)
        expl.ApprovalStatus = 0

        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        '   Update Memo If It Is Being Updated.  Check For Changes 
        '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
        If pMemoUpdated Then
            ' The memo is overwritten only when the form text differed from the loaded memo, so an
            ' unchanged memo stays as stored.
            expl.Memo = pMemo
        End If
        ' Only entries dated after the session closing date are written.
        If CType(strELDate, Date) > Session("gs_ClosingDate") Then
            Return expl.UpdateExpenseEntry()
        Else
            ' Earlier dates only get an alert script, and the record is left unchanged.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(System.Web.UI.Page), "Alert Message", "<script language=Javascript> alert('Expense Entry with date prior to the closing date cannot be updated.'); </script>")
        End If

    End Function
    Protected Sub ddMonth_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddMonth.SelectedIndexChanged
        'This event will reset days on the dropdown based on month depending on Leap years.
        'it checks if it is a leap year or not and sets the number of days in february accordingly
        'following dates apply for months other than february 31 for months with 31 days and 30 for months with 30 days
        Dim month As String = CType(ddMonth.SelectedIndex + 1, String)
        ' Maps the selected month index (0 = first month) to its day count and rebuilds the day
        ' list.
        Dim days As Short = 0
        Select Case month
            Case "1" : days = 31S
            ' February gets 29 days when the selected year is numeric and a leap year; otherwise
            ' 28, including when no year is chosen.
            Case "2" : If IsNumeric(ddYear.SelectedValue) AndAlso Date.IsLeapYear(CInt(ddYear.SelectedValue)) Then days = 29S Else days = 28S
            Case "3" : days = 31S
            Case "4" : days = 30S
            Case "5" : days = 31S
            Case "6" : days = 30S
            Case "7" : days = 31S
            Case "8" : days = 31S
            Case "9" : days = 30S
            Case "10" : days = 31S
            Case "11" : days = 30S
            Case "12" : days = 31S
        End Select
        ' Rebuilding clears the selected day, so the user must pick it again after changing the
        ' month.
        AddDays(days)
    End Sub
#End Region 'Functions
End Class
