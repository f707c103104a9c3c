' Lists employees with a checkbox that shows whether each one holds a web-user seat for the
' session's product code, and saves the ticks back to the WebUsers table as deletes and inserts.
' The employee list is fetched into Session("EmpDT"). The paging, page-size, sort, filter, refresh
' and save handlers then rebind the grid from that cached table or replace it. After each bind,
' fp_AddCheckboxControl attaches the client click script and fp_BindGridCheckBox ticks the visible
' rows from the IsRenneLinUser column. Seat counts pass through Session("gvi_NumOfPaidWebUsers")
' and Session("IntAssignedUsers") into three text boxes: paid, assigned, and available (paid minus
' assigned). Every query branches on Session("gs_DataProvider"): "SQL" gets CASE syntax, and any
' other value gets IIf syntax.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
#Region " WebUsers Namespace UserManagement Class"
    ''------------------------------------------
    ''Name: Suite User Management
    ''
    ''Description:
    '' designed for the maintenance of Web Users only. It is not meant to add other
    '' user roles.
    ''
#Region " Page Specific Variables and Namespaces"
    ''------------------------------------------
    ''
    ''Declare Page Specific Variables here
    ''
#End Region

    ''' <summary>
    ''' State kept across postbacks lives in the Session keys EmpDT, IntAssignedUsers,
    ''' UMLastSortField and UMLastSortOrder, together with the DataGrid's own view state for page
    ''' index and page size.
    ''' </summary>
    Public Class UserManagement
        Inherits System.Web.UI.Page
#Region " Code Behind controls declaration"
        Protected WithEvents lnkHelp As System.Web.UI.WebControls.LinkButton
        ''' <summary>
        ''' Each action has an image button and a link button whose Click handlers do the same work,
        ''' so a change to one handler belongs in its twin too.
        ''' </summary>
        Protected WithEvents ibtnSave As System.Web.UI.WebControls.ImageButton
        Protected WithEvents ilnkbtnSave As System.Web.UI.WebControls.LinkButton
        Protected WithEvents ibtnRefresh As System.Web.UI.WebControls.ImageButton
        Protected WithEvents ilnkbtnRefresh As System.Web.UI.WebControls.LinkButton
        Protected WithEvents ibtnReturn As System.Web.UI.WebControls.ImageButton
        Protected WithEvents ilnkbtnReturn As System.Web.UI.WebControls.LinkButton
        Protected WithEvents lblRows As System.Web.UI.WebControls.Label
        Protected WithEvents ddRows As System.Web.UI.WebControls.DropDownList
        Protected WithEvents lblShow As System.Web.UI.WebControls.Label
        Protected WithEvents ddShowList As System.Web.UI.WebControls.DropDownList
        Protected WithEvents pnlTop As System.Web.UI.WebControls.Panel
        Protected WithEvents Label1 As System.Web.UI.WebControls.Label
        ''' <summary>
        ''' These three boxes only display counts; the arithmetic done on their Text compiles only
        ''' because Option Strict is off and text is converted to numbers implicitly.
        ''' </summary>
        Protected WithEvents itxtnoOfLicense As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label2 As System.Web.UI.WebControls.Label
        Protected WithEvents itxtNoOfAssignedUsers As System.Web.UI.WebControls.TextBox
        Protected WithEvents Label3 As System.Web.UI.WebControls.Label
        Protected WithEvents itxtNoOfAvailableLicense As System.Web.UI.WebControls.TextBox
        Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
        ''' <summary>
        ''' The code reads each grid row by position: the checkbox is the second control of the
        ''' first cell, and the EmployeeID is the text of the second cell. Reordering the columns
        ''' breaks saving.
        ''' </summary>
        Protected WithEvents igridWebUsers As System.Web.UI.WebControls.DataGrid
        Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

        'Required by the Web Form Designer.
        Private designerPlaceholderDeclaration As System.Object

        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            '
            'Warning! Do not remove the designer code
            '
            InitializeComponent()
            '
            'Warning! Do not place other UI events in this region
            '
        End Sub

#End Region

#Region " Page Events"
        ''------------------------------------------
        ''Name: fp_Page_Load
        ''Type: Sub Procedure
        ''Purpose: This method is called during page load
        ''Parameters: 
        ''Assumptions:
        ''Effects:
        ''------------------------------------------
        Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load, Me.Load
            ' Session("ID") must equal the current SessionID; a missing value compares as empty
            ' text and fails as well. Response.End stops the request here, so nothing below runs.
            If Session("ID") <> Session.SessionID Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SessionExpireMessageRoot)
                Response.End()
            End If

            'Checks to see if the current user is a Supervisor
            If Session("gs_UserID") <> "SUPERVISOR" Then
                ' Only the user ID SUPERVISOR may reach the grid; anyone else gets the permission
                ' message and the request ends.
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If
            ' Runs on first load only; later postbacks rely on the grid's view state and the
            ' cached Session("EmpDT") rather than querying again.
            If Not (Page.IsPostBack) Then
                ' The grid must be bound before its checkboxes can be found, wired and ticked, so
                ' this order matters.
                fp_FillWebUserGrid()
                fp_AddCheckboxControl(3)
                ' Offset 0 because a fresh grid shows its first page; -1 is the stored flag value
                ' that means assigned.
                fp_BindGridCheckBox(Session("EmpDT"), igridWebUsers, "ichkWebUsers", "IsRenneLinUser", 0, Page, 3, -1)

                ' A missing session count shows as 0 instead of failing.
                itxtnoOfLicense.Text = IIf(Session("gvi_NumOfPaidWebUsers") Is Nothing, 0, Session("gvi_NumOfPaidWebUsers"))
                itxtNoOfAssignedUsers.Text = IIf(Session("IntAssignedUsers") Is Nothing, 0, Session("IntAssignedUsers"))
                ' Available = paid minus assigned, with a missing value counted as 0. For example,
                ' 25 paid and 18 assigned shows 7, and more assigned than paid shows a negative
                ' number.
                itxtNoOfAvailableLicense.Text = CInt(IIf(Session("gvi_NumOfPaidWebUsers") Is Nothing, 0, Session("gvi_NumOfPaidWebUsers")) - IIf(Session("IntAssignedUsers") Is Nothing, 0, Session("IntAssignedUsers")))
                'Add Btn Attributes after page load.
                fp_AddAttributesToControls()
                ' Items 1 and 2 take their captions from session labels. fp_RefreshPage maps index
                ' 1 to IsSub <> -1 and index 2 to IsSub = -1, so the item order in the markup must
                ' match those indexes.
                ddShowList.Items(1).Text = Session("gs_Employee_CusLabels_0") & " Only"
                ddShowList.Items(2).Text = Session("VNDRCustonLabel") & " Only"
            End If
        End Sub



        ''' <summary>
        ''' Paging rebinds from the cached table, not from the database, so boxes on the new page
        ''' are ticked from IsRenneLinUser and unsaved ticks on the page being left are not kept.
        ''' Any exception is swallowed.
        ''' </summary>
        Private Sub igridWebUsers_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles igridWebUsers.PageIndexChanged

            Try
                igridWebUsers.CurrentPageIndex = e.NewPageIndex
                'Added on 29 Dec, 2008
                igridWebUsers.SelectedIndex = -1
                igridWebUsers.DataSource = CType(Session("EmpDT"), DataTable)
                igridWebUsers.DataBind()
                igridWebUsers.SelectedIndex = -1
                fp_AddCheckboxControl(3)
                ' The offset is the first data-table row of the visible page; for example, page
                ' index 2 with 10 rows per page starts at row 20.
                fp_BindGridCheckBox(Session("EmpDT"), igridWebUsers, "ichkWebUsers", "IsRenneLinUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Page, 3, -1)
                ' The assigned count covers only the rows the current filter loaded. It is written
                ' back to Session("IntAssignedUsers") so that later calculations use it.
                itxtNoOfAssignedUsers.Text = CType(Session("EmpDT"), DataTable).Select("IsRenneLinUser=-1").Length
                Session("IntAssignedUsers") = itxtNoOfAssignedUsers.Text

                ' Subtracting text from text relies on implicit conversion; empty or non-numeric
                ' license text throws and ends in the empty Catch.
                itxtNoOfAvailableLicense.Text = itxtnoOfLicense.Text - itxtNoOfAssignedUsers.Text
            Catch ex As Exception

            End Try


        End Sub


        ''------------------------------------------
        ''Name: ddRows_SelectedIndexChanged
        ''Type: Sub Procedure
        ''Purpose: Change the number of rows to display per page.
        ''Parameters: Not Applicable
        ''Assumptions: An integer is expected in the text box.
        ''Effects: Number of records displayed will be changed.
        ''------------------------------------------
        Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged


            ' A new page size restarts at the first page, so the row offset cannot point past the
            ' table.
            igridWebUsers.CurrentPageIndex = 0
            ' SelectedValue is text converted implicitly, so the dropdown's values must be whole
            ' numbers.
            igridWebUsers.PageSize = ddRows.SelectedValue
            'Added on 29 Dec, 2008
            igridWebUsers.SelectedIndex = -1
            Dim dtEmpDT As DataTable = Session("EmpDT")
            igridWebUsers.DataSource = dtEmpDT
            igridWebUsers.DataBind()
            igridWebUsers.SelectedIndex = -1
            fp_AddCheckboxControl(3)
            fp_BindGridCheckBox(dtEmpDT, igridWebUsers, "ichkWebUsers", "IsRenneLinUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Page, 3, -1)
            ' Only the assigned box is updated here; Session("IntAssignedUsers") and the available
            ' box keep their previous values.
            itxtNoOfAssignedUsers.Text = dtEmpDT.Select("IsRenneLinUser=-1").Length

        End Sub

        Private Sub ibtnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibtnSave.Click
            ' Saving considers only the rows of the visible page, because fp_UpdateWebUsers walks
            ' Grid.Items.
            fp_UpdateWebUsers(igridWebUsers)
        End Sub

        Private Sub ilnkbtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ilnkbtnSave.Click
            fp_UpdateWebUsers(igridWebUsers)
        End Sub

        Private Sub ibtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibtnRefresh.Click
            ' fp_RefreshPage already stores its table in Session("EmpDT"), so this stores the same
            ' table again.
            Session("EmpDT") = fp_RefreshPage()
        End Sub

        Private Sub ilnkbtnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ilnkbtnRefresh.Click
            Session("EmpDT") = fp_RefreshPage()
        End Sub

        Private Sub ibtnReturn_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles ibtnReturn.Click
            '------------------------------------------
            'Name: ibtnReturn_Click
            'Module: Clerk
            'Type: Sub Procedure
            'Purpose: The function purges the Session variable and 
            '         returns to teh Home page.
            'Parameters: Not Applicable
            'Assumptions: A user is logged on.
            'Effects: The user is returned to the Home page.
            '------------------------------------------
            Session.Remove("EmpDT")
            Session.Remove("IntAssignedUsers")
            MaintainScrollPositionOnPostBack = False
            ' Navigation happens in the browser through the LogoutNavigator script function, which
            ' the page must provide. The fixed type and key mean the block is registered once per
            ' response.
            Page.ClientScript.RegisterClientScriptBlock(GetType(UserManagement), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End Sub

        ''' <summary>
        ''' Twin of the image-button Return handler; both must clear the same Session keys.
        ''' </summary>
        Private Sub ilnkbtnReturn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ilnkbtnReturn.Click
            '------------------------------------------
            'Name: ilnkbtnReturn_Click
            'Module: Clerk
            'Type: Sub Procedure
            'Purpose: The function purges the Session variable and 
            '         returns to teh Home page.
            'Parameters: Not Applicable
            'Assumptions: A user is logged on.
            'Effects: The user is returned to the Home page.
            '------------------------------------------
            Session.Remove("EmpDT")
            Session.Remove("IntAssignedUsers")
            MaintainScrollPositionOnPostBack = False

            Page.ClientScript.RegisterClientScriptBlock(GetType(UserManagement), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")

        End Sub


        ''' <summary>
        ''' Clicking the same column again flips the direction, while a new column starts ascending.
        ''' For example, EmpLName gives "EmpLName ASC", EmpLName again gives "EmpLName DESC", and
        ''' then EmpFName gives "EmpFName ASC".
        ''' </summary>
        Private Sub igridWebUsers_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles igridWebUsers.SortCommand
            'This procedure handles the DataGrid's Sort Feature.

            'Variable declaration
            Dim strSortOrder As String
            strSortOrder = String.Empty
            ' A missing UMLastSortField compares as empty text, so the first sort in a session
            ' takes the new-column branch.
            If Session("UMLastSortField") = e.SortExpression.ToString() Then
                If Session("UMLastSortOrder") = "ASC" Then
                    strSortOrder = e.SortExpression.ToString() & " DESC"
                    Session("UMLastSortOrder") = "DESC"
                Else
                    strSortOrder = e.SortExpression.ToString() & " ASC"
                    Session("UMLastSortOrder") = "ASC"
                End If
            Else
                strSortOrder = e.SortExpression.ToString() & " ASC"
                Session("UMLastSortOrder") = "ASC"
            End If
            ' fp_RefreshPage stores the sorted table in Session("EmpDT") itself and applies the
            ' current show filter, so discarding its return value loses nothing.
            fp_RefreshPage(strSortOrder)
            ' Stored only after the refresh. Filter changes and the refresh buttons reload in
            ' EmployeeID order without clearing this, so the next click on the stored column flips
            ' from the stored direction.
            Session("UMLastSortField") = e.SortExpression.ToString()
        End Sub


        ''' <summary>
        ''' Sets the help link's href to a client script call, which cannot be set in the designer.
        ''' </summary>
        Private Sub fp_AddAttributesToControls()
            ''------------------------------------------
            ''Name: fp_AddAttributesToControls
            ''Type: Sub Procedure
            ''Purpose: This procedure adds events and appearance
            '           that cannot be added in design mode.
            ''Parameters: 
            ''Effects:
            ''------------------------------------------
            'Add help file link
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/settings/web_user_management.htm',true)")

        End Sub


#End Region

#Region " Page Methods"


        ''' <summary>
        ''' Builds the first-load list: one row per employee whose IsSub is not -1, with an assigned
        ''' flag for this product. It also reads the product's seat count, binds the grid and caches
        ''' the table.
        ''' </summary>
        Private Sub fp_FillWebUserGrid(Optional ByVal intCurrentPage As Short = 0)
            Dim lstrNewSelectSQL As String = String.Empty
            Dim lrstWebUserList As DataTable

            ''Modified 21-Oct-2006
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' GROUP BY gives one row per employee, so the name columns must go through Max.
                ' CASE yields -1 for a WebUsers row of this product and 0 otherwise, including the
                ' NULL of an employee with no WebUsers row. MIN then picks -1 if any joined row
                ' matches; for example, rows for two products give -1 and 0, and MIN gives -1.
                lstrNewSelectSQL = "SELECT Employee.EmployeeID, Max(Employee.EmpLName) AS EmpLName, Max(Employee.EmpFName) as EmpFName, "
                lstrNewSelectSQL += "MIN(CASE WHEN WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' THEN - 1 ELSE 0 END) AS IsRenneLinUser "
                lstrNewSelectSQL += "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                ' Employees with IsSub = -1 are left out, which is the same set fp_RefreshPage
                ' shows for show-list index 1.
                lstrNewSelectSQL += "WHERE Employee.IsSub <> -1  "
                lstrNewSelectSQL += "GROUP BY Employee.EmployeeID "
            Else
                lstrNewSelectSQL = "SELECT Employee.EmployeeID, Max(Employee.EmpLName) AS EmpLName, Max(Employee.EmpFName) AS EmpFName, "
                ' IIf branch: True and False compare as -1 and 0 here, so Min yields the same
                ' assigned flag as the CASE branch.
                lstrNewSelectSQL += "Min(IIf(WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "',True,False)) AS IsRenneLinUser "
                lstrNewSelectSQL += "FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID "
                lstrNewSelectSQL += "WHERE Employee.IsSub <> -1  "
                lstrNewSelectSQL += "GROUP BY Employee.EmployeeID;"
            End If

            ' This select sql is to get the actual number of web-users assigned 
            Dim lstrSQL As String = "SELECT COUNT(WebUsers.EmployeeID) FROM WebUsers WHERE (WebUsers.Misc1=?);"
            'End of modification.

            'This datatable is to fill the Datagrid.
            lrstWebUserList = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrNewSelectSQL, intCurrentPage, 10, Session("MaximumRecords"), True)

            Dim _objOleDbCommand As New System.Data.OleDb.OleDbCommand
            _objOleDbCommand.CommandType = CommandType.Text
            _objOleDbCommand.CommandText = lstrSQL
            ' OLE DB binds ? placeholders by position, so the parameter name is only a label.
            _objOleDbCommand.Parameters.AddWithValue("@ProdCode", Convert.ToString(Session("ProdCode")))
            _objOleDbCommand.Connection = Session("cnGlobal")
            ' The count becomes the session's assigned figure. ExecuteScalar needs the session
            ' connection to be open already.
            Session("IntAssignedUsers") = _objOleDbCommand.ExecuteScalar()
            If _objOleDbCommand IsNot Nothing Then
                _objOleDbCommand = Nothing
            End If
            igridWebUsers.DataSource = lrstWebUserList
            igridWebUsers.DataBind()
            ' Caches the table for the paging, page-size and save handlers, which read it back
            ' instead of querying.
            Session.Add("EmpDT", lrstWebUserList)
        End Sub

        ''' <summary>
        ''' Wires the client chkWebUser script to every checkbox on the visible page by looking each
        ''' one up by its unique ID.
        ''' </summary>
        Private Sub fp_AddCheckboxControl(ByVal CtrlStartCount As Short)
            Dim lintRowNo As Integer = igridWebUsers.Items.Count
            Dim lstrCtlName As String = String.Empty
            Dim lstrChkboxControl As String = String.Empty
            Dim chkbxControl As System.Web.UI.WebControls.CheckBox
            Dim intX As Integer
            ' The bound is Items.Count inclusive, so one ID past the last row is also tried; a
            ' miss returns Nothing and is skipped.
            For intX = 0 To lintRowNo
                If intX + CtrlStartCount < 10 Then
                    ' & binds looser than +, so the sum is padded to two digits: intX 2 gives
                    ' "05", while intX 7 gives 10 and takes the other branch as "10".
                    lstrCtlName = "0" & intX + CtrlStartCount
                Else
                    lstrCtlName = intX + CtrlStartCount
                End If

                ' Every caller passes 3 as CtrlStartCount, so the first data row is looked up as
                ' igridWebUsers$ctl03$ichkWebUsers.
                lstrChkboxControl = "igridWebUsers$ctl" & lstrCtlName & "$ichkWebUsers"
                chkbxControl = Page.FindControl(lstrChkboxControl)
                If Not chkbxControl Is Nothing Then
                    ' The box's ClientID is passed so the script can address the clicked element.
                    chkbxControl.Attributes.Add("onclick", "javascript:chkWebUser('" & chkbxControl.ClientID & "')")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Compares the visible page's ticks with the cached flags and deletes seats that were
        ''' unticked. It then inserts seats for ticked employees not yet stored, reloads the list
        ''' and counts, and logs the change.
        ''' </summary>
        Private Sub fp_UpdateWebUsers(ByRef Grid As DataGrid)
            Dim lintNewChecked(), lintUnChecked() As String
            Dim intX As Integer = 0
            Dim lstrNewSql As String = String.Empty
            Dim chkBxControl As CheckBox
            Dim _intNumOfPaidWebUsers As Integer = Session("gvi_NumOfPaidWebUsers")
            Dim _intNoOfAssignedUsers As Integer = Session("IntAssignedUsers")
            Dim Row As DataRow
            Dim intY As Integer = 0
            Dim lstrUsersToAdd() As String = Nothing
            Dim intZ As Integer = 0
            Dim lstrDeletedUsers() As String = Nothing
            Dim lrstWebUserList As DataTable
            Dim intB As Integer = 0
            Dim drows As DataRow()

            ' Arrays are sized to the visible row count and trimmed once filled.
            ReDim lintNewChecked(Grid.Items.Count - 1)
            ReDim lintUnChecked(Grid.Items.Count - 1)
            ReDim lstrUsersToAdd(Grid.Items.Count - 1)
            ReDim lstrDeletedUsers(Grid.Items.Count - 1)
            'Looking for all the UI new checked users
            For Each LookForNewCheckedUsers As DataGridItem In Grid.Items
                chkBxControl = CType(LookForNewCheckedUsers.Cells(0).Controls(1), CheckBox)
                If chkBxControl.Checked Then
                    ' The ticked ID is taken from the second cell's text, so it is the EmployeeID
                    ' as displayed.
                    lintNewChecked(intX) = LookForNewCheckedUsers.Cells(1).Text
                    intX = intX + 1
                Else
                    If Not chkBxControl.Checked Then
                        lintUnChecked(intY) = LookForNewCheckedUsers.Cells(1).Text
                        intY = intY + 1
                    End If

                End If
            Next
            ' Trimming to intX - 1 leaves an empty array when nothing is ticked, so the loops that
            ' follow run zero times.
            ReDim Preserve lintNewChecked(intX - 1)
            ReDim Preserve lintUnChecked(intY - 1)
            lrstWebUserList = Session("EmpDT")

            'looking fro all the unassigned users.
            For Each Row In lrstWebUserList.Rows
                For intB = 0 To lintUnChecked.Length() - 1
                    If lintUnChecked(intB) = Row("EmployeeID") And Row("IsRenneLinUser") = -1 Then
                        lstrDeletedUsers(intZ) = lintUnChecked(intB)
                        intZ = intZ + 1
                        Exit For
                    End If
                Next
            Next
            ' Trims the deletion list to the IDs actually found; none found leaves it empty.
            ReDim Preserve lstrDeletedUsers(intZ - 1)

            Dim _objOleDbCommand As New System.Data.OleDb.OleDbCommand
            _objOleDbCommand.CommandType = CommandType.Text
            _objOleDbCommand.Connection = Session("cnGlobal")

            'Delete all unassigned user.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' Both forms delete only this product's rows, so seats for other product codes
                ' remain. The non-SQL form uses the DELETE column FROM table syntax.
                lstrNewSql = "DELETE FROM WebUsers WHERE Misc1=? AND " & " EmployeeID IN ("
            Else
                lstrNewSql = "DELETE WebUsers.EmployeeID FROM WebUsers WHERE Misc1=? AND " & " EmployeeID IN ("
            End If
            ' The product code is added first because its ? comes first in the text; the
            ' EmployeeID parameters must follow in IN-list order.
            _objOleDbCommand.Parameters.AddWithValue("@ProdCode", Convert.ToString(Session("ProdCode")))
            ' The single-ID case needs one placeholder; with no IDs, the next branch skips the
            ' delete entirely.
            If lstrDeletedUsers.Length = 1 And lstrDeletedUsers.Length > 0 Then
                lstrNewSql = lstrNewSql & "?);"
                _objOleDbCommand.Parameters.AddWithValue("@EmployeeID0", lstrDeletedUsers(0))
                _objOleDbCommand.CommandText = lstrNewSql
                _objOleDbCommand.ExecuteScalar()
            ElseIf lstrDeletedUsers.Length = 0 Then
            Else
                ' Adds "?," for all but the last ID and closes with "?)". For example, three IDs
                ' give "IN (?,?,?)" bound to @EmployeeID0 to @EmployeeID2.
                For intB = 0 To lstrDeletedUsers.Length - 2
                    lstrNewSql = lstrNewSql & "?,"
                    _objOleDbCommand.Parameters.AddWithValue("@EmployeeID" & intB, lstrDeletedUsers(intB))
                Next
                lstrNewSql = lstrNewSql & "?)"
                _objOleDbCommand.Parameters.AddWithValue("@EmployeeID" & (lstrDeletedUsers.Length - 1), lstrDeletedUsers(lstrDeletedUsers.Length - 1))
                _objOleDbCommand.CommandText = lstrNewSql
                _objOleDbCommand.ExecuteScalar()
            End If

            intX = 0
            intB = 0
            ' After the deletes, reads the seats the product still has, to tell which ticked IDs
            ' are already stored.
            Dim lstrSelectsql As String = "SELECT WebUsers.EmployeeID FROM WebUsers WHERE WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "';"
            'To sort out all the checked users.
            Dim ldtCheckNewCheckedUser As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrSelectsql, 0, 10, Session("MaximumRecords"), True)

            'Filer all the users that are already in the database and search for the new checked 
            'users and insert it to the database.
            'eg, EmpA does not exist in database that is an NeWCheckUsers which is going to be inserted to the database.
            If ldtCheckNewCheckedUser.Rows.Count <> 0 Then

                ' The Select does not depend on Row, so the inner loop repeats one lookup. A miss
                ' queues the ID once and leaves through Exit For; a hit queues nothing.
                For intX = 0 To lintNewChecked.Length() - 1
                    For Each Row In ldtCheckNewCheckedUser.Rows
                        lstrSelectsql = "EmployeeID='" & fp_SqlText(lintNewChecked(intX)) & "'"
                        drows = ldtCheckNewCheckedUser.Select(lstrSelectsql)
                        If drows.Length = 0 Then
                            lstrUsersToAdd(intB) = lintNewChecked(intX)
                            intB = intB + 1
                            Exit For
                        End If
                    Next
                Next
                ' Trims the insert list; with nothing queued it becomes empty.
                ReDim Preserve lstrUsersToAdd(intB - 1)
            Else
                ' When the product has no seats stored, every ticked ID is new.
                lstrUsersToAdd = lintNewChecked
            End If
            'this loops is to insert new users to the dqtabase
            For intB = 0 To lstrUsersToAdd.Length() - 1
                ' EmployeeID is added before the product code to match the order of VALUES (?,?).
                lstrNewSql = "INSERT INTO WebUsers (EmployeeID,Misc1) VALUES (?,?);"
                ' Clear removes the parameters still on the reused command, including those from
                ' the delete.
                _objOleDbCommand.Parameters.Clear()
                _objOleDbCommand.Parameters.AddWithValue("@EmployeeID", lstrUsersToAdd(intB))
                _objOleDbCommand.Parameters.AddWithValue("@ProdCode", Convert.ToString(Session("ProdCode")))
                _objOleDbCommand.CommandText = lstrNewSql
                _objOleDbCommand.ExecuteScalar()
            Next
            'After insertion is done, repopulate the datatable.
            If ddShowList.SelectedIndex <> 0 Then
                ' A filtered view reloads through fp_RefreshPage, keeping the current filter.
                Session("EmpDT") = fp_RefreshPage()
            Else
                ''Modified 21-Oct-2006
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' For the "all" view, the list is rebuilt here with every employee, joined to
                    ' its row of this product if any, ordered by EmployeeID.
                    lstrNewSql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, (CASE WHEN WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' THEN - 1 ELSE 0 END) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' ORDER BY Employee.EmployeeID "
                Else
                    ' IIf form of the same all-employees query; the product test sits in the join
                    ' so that employees without a seat still appear, with the flag false.
                    lstrNewSql = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, iif(WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "',true,false) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON (WebUsers.EmployeeID=Employee.EmployeeID AND WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "');"
                End If
                ' The reload replaces the cached table that paging and counting read from.
                lrstWebUserList = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrNewSql, 0, 10, Session("MaximumRecords"), True)
                Session("EmpDT") = lrstWebUserList
            End If

            lrstWebUserList = Session("EmpDT")
            ' The assigned count is taken from the reloaded table, so it reflects only the rows
            ' that view loaded.
            itxtNoOfAssignedUsers.Text = lrstWebUserList.Select("IsRenneLinUser=-1").Length
            ' An empty count is stored as 0.
            Session("IntAssignedUsers") = IIf(itxtNoOfAssignedUsers.Text = "", 0, itxtNoOfAssignedUsers.Text)

            ' Available is the license box minus the new assigned count, with empty text counted
            ' as 0.
            itxtNoOfAvailableLicense.Text = IIf(itxtnoOfLicense.Text = "", 0, itxtnoOfLicense.Text) - IIf(itxtNoOfAssignedUsers.Text = "", 0, itxtNoOfAssignedUsers.Text)
            lintNewChecked = Nothing
            lintUnChecked = Nothing
            lstrUsersToAdd = Nothing
            lstrNewSql = Nothing
            chkBxControl = Nothing
            Row = Nothing
            lrstWebUserList = Nothing
            drows = Nothing
            lstrDeletedUsers = Nothing
            If Not _objOleDbCommand Is Nothing Then
                ' Releases the command used for the deletes and inserts.
                _objOleDbCommand.Dispose()
            End If
            'Add Event Log for Update

            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "User Management")
        End Sub


        ''' <summary>
        ''' Rebuilds the list for the current show filter and the given sort, then rebinds page 0.
        ''' It stores the table in Session("EmpDT"), refreshes the counts and returns the table.
        ''' </summary>
        Private Function fp_RefreshPage(Optional ByVal strSortOrder As String = "EmployeeID ASC") As DataTable


            Dim lstrSelectSQL As String = String.Empty
            Dim lrstWebUserList As DataTable = Nothing
            Dim lstrSortList As String = String.Empty


            ' Returns to the first page, because the new table may be shorter than the old one.
            igridWebUsers.CurrentPageIndex = 0
            igridWebUsers.PageSize = ddRows.SelectedValue
            'Added on 29 Dec, 2008
            igridWebUsers.SelectedIndex = -1

            'Determines that between Sort Order and We User. We don't want the SQL to get mixed up.
            If InStr(strSortOrder, "IsRenneLinUser") > 0 Then
                ' "IsRenneLinUser " is 15 characters, so Substring(15) keeps only the direction.
                ' For example, "IsRenneLinUser DESC" becomes "ORDER BY WebUsers.Misc1 DESC". The
                ' computed column is sorted through Misc1.
                lstrSortList = "ORDER BY WebUsers.Misc1 " & strSortOrder.Substring(15)
            Else
                ' Any other sort column is qualified with Employee.; for example, "EmpLName DESC"
                ' becomes "ORDER BY Employee.EmpLName DESC".
                lstrSortList = "ORDER BY Employee." & strSortOrder
            End If

            ' Index 3: the WHERE on Misc1 keeps only employees who hold a seat for this product,
            ' so every row comes back flagged -1.
            If ddShowList.SelectedIndex = 3 Then
                'Modified 21-Oct-2006
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, (CASE WHEN WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' THEN - 1 ELSE 0 END) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID WHERE WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "'" & lstrSortList
                Else
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, iif(WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "',true,false) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID=Employee.EmployeeID WHERE WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "'" & lstrSortList
                End If
            ElseIf ddShowList.SelectedIndex = 2 Then
                'Modified 21-Oct-2006
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' Index 2: only IsSub = -1 employees. The product test sits in the join, so
                    ' employees without a seat still appear, flagged 0.
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, (CASE WHEN WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' THEN - 1 ELSE 0 END) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' WHERE Employee.IsSub = -1 " & lstrSortList
                Else
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, iif(WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "',true,false) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON (WebUsers.EmployeeID=Employee.EmployeeID AND WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "') WHERE Employee.IsSub = -1 " & lstrSortList
                End If
            ElseIf ddShowList.SelectedIndex = 1 Then
                'Modified 21-Oct-2006
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' Index 1: only employees whose IsSub is not -1, joined the same way.
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, (CASE WHEN WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' THEN - 1 ELSE 0 END) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' WHERE Employee.IsSub <> -1 " & lstrSortList
                Else
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, iif(WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "',true,false) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON (WebUsers.EmployeeID=Employee.EmployeeID AND WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "') WHERE Employee.IsSub <> -1 " & lstrSortList
                End If
            ElseIf ddShowList.SelectedIndex = 0 Then
                'Modified 21-Oct-2006
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ' Index 0: every employee, joined the same way with no WHERE.
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, (CASE WHEN WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' THEN - 1 ELSE 0 END) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON WebUsers.EmployeeID = Employee.EmployeeID AND WebUsers.Misc1 = '" & fp_SqlText(Session("ProdCode")) & "' " & lstrSortList
                Else
                    lstrSelectSQL = "SELECT Employee.EmployeeID, Employee.EmpLName, Employee.EmpFName, iif(WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "',true,false) AS IsRenneLinUser FROM WebUsers RIGHT JOIN Employee ON (WebUsers.EmployeeID=Employee.EmployeeID AND WebUsers.Misc1='" & fp_SqlText(Session("ProdCode")) & "') " & lstrSortList
                End If
            End If

            lrstWebUserList = gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), lstrSelectSQL, 0, 10, Session("MaximumRecords"), True)

            ' Caches the table for the paging, page-size and save handlers.
            Session("EmpDT") = lrstWebUserList


            igridWebUsers.DataSource = lrstWebUserList
            igridWebUsers.DataBind()
            'Added on 29Dec,2008
            igridWebUsers.SelectedIndex = -1

            ' Rebinding recreated the checkboxes, so the script must be wired and the ticks set
            ' again.
            fp_AddCheckboxControl(3)
            fp_BindGridCheckBox(lrstWebUserList, igridWebUsers, "ichkWebUsers", "IsRenneLinUser", igridWebUsers.CurrentPageIndex * igridWebUsers.PageSize, Page, 3, -1)
            itxtNoOfAssignedUsers.Text = lrstWebUserList.Select("IsRenneLinUser=-1").Length
            ' Paid seats are reread from the session on every refresh.
            itxtnoOfLicense.Text = Session("gvi_NumOfPaidWebUsers")
            ' Available uses the stored Session("IntAssignedUsers"), not the count just written to
            ' the assigned box, so the two can disagree under a filter.
            itxtNoOfAvailableLicense.Text = CInt(Session("gvi_NumOfPaidWebUsers") - Session("IntAssignedUsers"))

            Return lrstWebUserList
        End Function

        ''' <summary>
        ''' Doubles single quotes so that a value fits inside a quoted SQL literal; for example, a'b
        ''' becomes a''b. Nothing becomes an empty string.
        ''' </summary>
        Private Function fp_SqlText(ByVal value As Object) As String
            Return Convert.ToString(value).Replace("'", "''")
        End Function

        ''' <summary>
        ''' Fixes the three count boxes at 70px wide.
        ''' </summary>
        Private Sub fp_SetControlSize()
            itxtNoOfAssignedUsers.Style.Add("width", "70px")
            itxtNoOfAvailableLicense.Style.Add("width", "70px")
            itxtnoOfLicense.Style.Add("width", "70px")
        End Sub

        ''' <summary>
        ''' Clears the cached list and count, then redirects to Default.aspx; Response.Redirect ends
        ''' the current response.
        ''' </summary>
        Private Sub fp_NavigateToHome()
            Session.Remove("EmpDT")
            Session.Remove("IntAssignedUsers")
            MaintainScrollPositionOnPostBack = False
            Response.Redirect("Default.aspx")
        End Sub
        ''' <summary>
        ''' Ticks each visible grid row's checkbox from column_name of the matching data-table row.
        ''' intRowNo is the table row shown in the first grid item, and ColVal is the value meaning
        ''' ticked.
        ''' </summary>
        Public Sub fp_BindGridCheckBox _
            (ByVal _Datatable As DataTable, _
           ByRef gridName As DataGrid, _
           ByVal chkBoxName As String, _
           ByVal column_name As String, _
           ByVal intRowNo As Short, _
           ByVal CurrentPAGE As System.Web.UI.Page, _
           ByVal CtrlStartCount As Short, _
           ByVal ColVal As String)

            Dim intRowCount As Integer
            Dim intCounter As Integer
            Dim strChkboxControlName As String
            Dim _Page As Page
            Dim _value As Object


            Try

                intRowCount = _Datatable.Rows.Count
                strChkboxControlName = String.Empty
                _Page = CurrentPAGE
                Dim strCtlCount As String = String.Empty
                Dim chkbxControl As CheckBox

                ' Maps table rows onto grid items; for example, intRowNo 20 with 10 items reads
                ' rows 20 to 29 into items 0 to 9.
                For intCounter = intRowNo To (intRowNo + gridName.Items.Count - 1)
                    If intCounter - intRowNo + CtrlStartCount < 10 Then
                        strCtlCount = "0" & intCounter - intRowNo + CtrlStartCount
                    Else
                        strCtlCount = intCounter - intRowNo + CtrlStartCount
                    End If


                    strChkboxControlName = gridName.ID & "$ctl" & strCtlCount & "$" & chkBoxName
                    ' The checkbox is found by its ID within the grid item, so the padded name
                    ' built above does not affect the lookup.
                    chkbxControl = gridName.Items(intCounter - intRowNo).FindControl(chkBoxName)
                    _value = _Datatable.Rows(intCounter).Item(column_name)
                    ' DBNull or 0 unticks and a value equal to ColVal ticks; any other value
                    ' leaves the box as the bind left it. Callers pass -1, which arrives as the
                    ' text "-1".
                    If IsDBNull(_value) OrElse _value = 0 Then
                        If Not chkbxControl Is Nothing Then chkbxControl.Checked = False
                    ElseIf _value = ColVal Then
                        If Not chkbxControl Is Nothing Then chkbxControl.Checked = True
                    End If
                Next

            Catch ex As Exception

            End Try

        End Sub

        Protected Sub ddShowList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddShowList.SelectedIndexChanged

            ' Changing the filter reloads with EmployeeID ascending order from page 0.
            Session("EmpDT") = fp_RefreshPage()

        End Sub
#End Region

    End Class

#End Region

End Namespace
