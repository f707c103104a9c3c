Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Web
Imports System.Web.UI.Page
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.SessionState
Imports System.Web.Profile
Imports System.Math
Imports System.Double
Imports System.Object

Namespace RenneLin
Partial Class Grouping
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState
    ''' <summary>
    ''' Holds the group list loaded by BindCombo; that method also stores the same table in
    ''' Session("ProjGroupData"), so the list survives postbacks even though this field is rebuilt
    ''' on each request.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Rows of the group's current members, one per item. InitializeComponent gives it five generic
    ''' columns, Col1 to Col5, and fp_GetDetails fills them from fs_ID and fs_field2 to fs_field5,
    ''' so the grid columns bind to those generic names rather than to database columns.
    ''' </summary>
    Dim dTableGrouped As New DataTable

    ''' <summary>
    ''' Same five-column layout as dTableGrouped, but filled from fs_ungroupedSQL with the items not
    ''' yet in the group; bound to gridAvailableItems.
    ''' </summary>
    Dim dTableUnGrouped As New DataTable 'Items Available

    Public fs_LastID As String = String.Empty

    ''' <summary>
    ''' Rebuilt by fp_CheckPageTitle on every load, because page fields do not persist across
    ''' requests. Both query strings carry one positional ? placeholder that callers bind to the
    ''' trimmed group ID.
    ''' </summary>
    Dim fs_groupedSQL As String = String.Empty
    Dim fs_ungroupedSQL As String = String.Empty
    ''' <summary>
    ''' Name of the detail table's key column; cmdAdd and cmdAddAll fill it with a new Guid for each
    ''' membership row they insert.
    ''' </summary>
    Dim fs_guidID As String = String.Empty
    Dim fi_cmdCancel As Integer

    ''' <summary>
    ''' These names are empty on every new page instance until fp_ChangeColumnHeaders assigns them
    ''' from the VWBY query value. Any handler that builds SQL therefore depends on Page_Load having
    ''' already called fp_CheckPageTitle.
    ''' </summary>
    Dim fs_DetailTable As String = String.Empty
    Dim fs_Table As String = String.Empty
    Dim fs_ID As String = String.Empty
    Dim fs_GID As String = String.Empty
    ''' <summary>
    ''' Column names read into the five grid columns. In every view fs_field1 equals fs_ID, so the
    ''' first column holds the item key whether it is filled through fs_field1 or fs_ID.
    ''' </summary>
    Dim fs_field1 As String = String.Empty
    Dim fs_field2 As String = String.Empty
    Dim fs_field3 As String = String.Empty
    Dim fs_field4 As String = String.Empty
    Dim fs_field5 As String = String.Empty
    Dim fs_Header1 As String = String.Empty
    Dim fs_Header2 As String = String.Empty
    Dim fs_Header3 As String = String.Empty
    Dim fs_Header4 As String = String.Empty
    Dim fs_Header5 As String = String.Empty
    Dim fs_GrpTbl As String = String.Empty
    Dim fs_Desc As String = String.Empty
    ''' <summary>
    ''' Shared by cmdAddAll, cmdAdd and cmdRemove: the adapter reads an insert or delete target from
    ''' the detail table, and the command builder attached to it generates the INSERT or DELETE used
    ''' by Update.
    ''' </summary>
    Dim dAdapter As OleDbDataAdapter
    Dim cmdBldr As OleDbCommandBuilder
    Dim fs_ReportName As String = String.Empty
    ''' <summary>
    ''' Default views of the two tables, captured in fp_GetDetails so the Sorting handlers can set a
    ''' sort on data that has just been reloaded.
    ''' </summary>
    Dim f_DV As DataView
    Dim f_DV1 As DataView

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()


        'DatagridAvailableItems Column configuration

        'grouped
        dTableGrouped.Columns.Add("Col1")
        dTableGrouped.Columns.Add("Col2")
        dTableGrouped.Columns.Add("Col3")
        dTableGrouped.Columns.Add("Col4")
        dTableGrouped.Columns.Add("Col5")
        gridAssignedItems.DataSource = dTableGrouped

        'ungrouped
        dTableUnGrouped.Columns.Add("Col1")
        dTableUnGrouped.Columns.Add("Col2")
        dTableUnGrouped.Columns.Add("Col3")
        dTableUnGrouped.Columns.Add("Col4")
        dTableUnGrouped.Columns.Add("Col5")
        gridAvailableItems.DataSource = dTableUnGrouped

    End Sub

    ''' <summary>
    ''' InitializeComponent adds the Col1 to Col5 columns here, before Load. Both tables must have
    ''' these columns before fp_GetDetails or cmdAddAll add rows that use index 0 to 4.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub


    ''' <summary>
    ''' On each request, the session check and fp_CheckPageTitle run first so the view-specific
    ''' table names and SQL exist before any postback event handler runs. Setup that applies only to
    ''' the first request follows.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'If the user's session has expired them redirect them to the session expired message page
        If Session("ID") <> Session.SessionID Then
            ' Response.End stops processing here, so no later step on the page runs for an expired
            ' session.
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        'Call this function to check and set the page title
        fp_CheckPageTitle()

        ' The lookup popup script set in fp_ChangeColumnHeaders writes the chosen ID into txtGrpID
        ' and sets Hidden2 to 1. When focus returns to the box, this script posts back, which lets
        ' the server raise TextChanged and load the chosen group.
        txtGrpID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtGrpID','');")

        ' The flag is reset to an empty string inside txtGrpID_TextChanged, so this block runs
        ' once per group created, not on every later postback.
        If Session("New GrpCreated") = "True" Then
            'populate text box with the ID and name of the newly created group when redirected from "Groups.aspx" page
            txtGrpID.Text = Session("CGID").ToString
            txtGrpName.Text = Session("CGNAME").ToString
            chkInActive.Checked = Session("CGIsInActive")
            fp_CheckPageTitle()
            ' Calling the handler directly with Nothing arguments loads the group's members and
            ' sets the button states as if the user had typed the ID.
            txtGrpID_TextChanged(Nothing, Nothing)
            Call fp_GetInfo()
        End If

        ' Setup for the first request only. On postbacks, the session permission flags and control
        ' states from this run carry over.
        If Not Page.IsPostBack Then

            ' Clears flags that other handlers set, for example FrmGroups, which cmdClose_Click
            ' sets to "yes".
            Session("FrmGroups") = Nothing
            Session("ParentPageGroups") = Nothing


            'Get User Level Security
            Call fp_getUserSecurity(Session("gs_UserID"))

            ' Enable and disable controls based on security read/write/delete permissions
            Call fp_ImlementSecurities()

            ' Builds the dropdown query for the current view, stores it in Session("GSQLQ") and
            ' caches the group rows for the client-side ID lookup.
            Call fp_GetInfo()

            Session("Grps_LastSortOrder") = "ASC"
            Call fp_NewGroups()
            Call fp_setControlAttributes()

            'Call this function to check and set the page title
            fp_CheckPageTitle()

        End If

    End Sub

    ''' <summary>
    ''' Sets the view-specific names through fp_ChangeColumnHeaders and then builds both membership
    ''' queries from them. Any exception is swallowed, so a missing or unknown VWBY leaves the SQL
    ''' partly or wrongly built rather than stopping the page.
    ''' </summary>
    Sub fp_CheckPageTitle()
        Try
            ' Must come before fp_ChangeColumnHeaders, because the Activity branch raises the
            ' limit to 50 and this default would otherwise overwrite it.
            txtGrpName.MaxLength = 35

            Call fp_ChangeColumnHeaders(Request.QueryString("VWBY"))

            'Grouped table columns configuration 
            fs_groupedSQL = "SELECT " & fs_DetailTable & "." & fs_GID & ", " & fs_Table & ".*"

            ' For the Client view the result is: SELECT ClientGroupDetail.CGID, Client.* FROM
            ' Client LEFT JOIN ClientGroupDetail ON Client.ClientID = ClientGroupDetail.ClientID
            ' WHERE (((ClientGroupDetail.CGID) = ?)) ORDER BY Client.ClientID;. The WHERE test on
            ' the detail column drops unmatched rows, so only members of the group come back.
            fs_groupedSQL = fs_groupedSQL + " FROM " & fs_Table & " LEFT JOIN " & fs_DetailTable
            fs_groupedSQL = fs_groupedSQL + " ON " & fs_Table & "." & fs_ID & " = "
            fs_groupedSQL = fs_groupedSQL + fs_DetailTable & "." & fs_ID
            fs_groupedSQL = fs_groupedSQL + " WHERE (((" & fs_DetailTable & "." & fs_GID & ") = ?))"
            fs_groupedSQL = fs_groupedSQL + " ORDER BY " & fs_Table & "." & fs_ID & ";"

            'Ungrouped table columns configuration 

            fs_ungroupedSQL = "SELECT " & fs_Table & ".*"
            ' Returns items whose key is not in the group's membership subquery; the subquery uses
            ' the same single ? group ID parameter.
            fs_ungroupedSQL = fs_ungroupedSQL + " FROM " & fs_Table
            fs_ungroupedSQL = fs_ungroupedSQL + " WHERE " & fs_Table & "." & fs_ID & " NOT IN"
            fs_ungroupedSQL = fs_ungroupedSQL + "(SELECT " & fs_Table & "." & fs_ID
            fs_ungroupedSQL = fs_ungroupedSQL + " FROM " & fs_Table & " INNER JOIN " & fs_DetailTable
            fs_ungroupedSQL = fs_ungroupedSQL + " ON " & fs_Table & "." & fs_ID & "= " & fs_DetailTable & "." & fs_ID
            fs_ungroupedSQL = fs_ungroupedSQL + " WHERE (((" & fs_DetailTable & "." & fs_GID & ")=?)))"
            ' These filters are appended after the subquery's closing parenthesis, so they join
            ' the outer WHERE with AND. For the Client view it becomes ...NOT IN(...) AND
            ' Client.Status='Active'. Each table uses its own active test.
            If chkShowActive.Checked = True Then
                Select Case fs_Table
                    Case "Activity"
                        fs_ungroupedSQL = fs_ungroupedSQL + " AND Activity.IsInactive<>-1"
                    Case "Expense"
                        fs_ungroupedSQL = fs_ungroupedSQL + " AND Expense.IsInactive<>-1"
                    Case "Employee"
                        fs_ungroupedSQL = fs_ungroupedSQL + " AND Employee.Status='Active'"
                    Case "Project"
                        fs_ungroupedSQL = fs_ungroupedSQL + " AND Project.ProjectStatus<>'Inactive'"
                    Case "Client"
                        fs_ungroupedSQL = fs_ungroupedSQL + " AND Client.Status='Active'"
                End Select
            End If
            ' Employee and Vendor share the Employee table, so this clause splits them by IsSub:
            ' -1 rows are shown for Vendor and other rows for Employee. Other views get no suffix,
            ' and a missing VWBY makes ToUpper throw, which the Catch below absorbs.
            Select Case Request.QueryString("VWBY").ToUpper
                Case "EMPLOYEE"
                    If Request.QueryString("VWBY").ToUpper = "EMPLOYEE" Then
                        fs_ungroupedSQL = fs_ungroupedSQL & " AND (Employee.IsSub <>-1);"
                    Else
                        fs_ungroupedSQL = fs_ungroupedSQL & ";"
                    End If
                Case "VENDOR"
                    If Request.QueryString("VWBY").ToUpper = "VENDOR" Then
                        fs_ungroupedSQL = fs_ungroupedSQL & " AND (Employee.IsSub = -1);"
                    Else
                        fs_ungroupedSQL = fs_ungroupedSQL & ";"
                    End If
            End Select


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The match is case-sensitive on the exact VWBY value; an unmatched value leaves every name
    ''' empty. Each branch sets the lookup popup, the report name, the page title from a session
    ''' label, the table and column names, and the header text of grid columns 2 to 6 in both grids.
    ''' gridAssignedItems_DataBound calls this again after each bind.
    ''' </summary>
    Private Sub fp_ChangeColumnHeaders(ByVal pViewBy As String)
        Select Case pViewBy
            Case "Client"
                ' The popup script differs between views only in its txtBx value. Besides opening
                ' the list form, it sets Hidden2 to 1, which arms the focus postback added in
                ' Page_Load.
                lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=10&ReqObj=0&reqtextbxName=txtGrpID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
                fs_ReportName = "Client Master File By Groups"
                Me.Page.Title = Session("Client_CustomLabel") & " Groups"
                lblTitle.Text = Session("Client_CustomLabel") & " Group"
                fs_guidID = "CGDetailID"
                fs_DetailTable = "ClientGroupDetail"
                fs_Table = "Client"
                fs_GrpTbl = "ClientGroup"
                fs_ID = "ClientID"
                fs_field1 = "ClientID"
                fs_field2 = "ClientCompany"
                fs_field3 = "ClientLName"
                fs_field4 = "ClientFName"
                fs_field5 = "ClientMI"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Company"
                gridAvailableItems.Columns(3).HeaderText = "Company"
                gridAssignedItems.Columns(4).HeaderText = "Last"
                gridAvailableItems.Columns(4).HeaderText = "Last"
                gridAssignedItems.Columns(5).HeaderText = "First"
                gridAvailableItems.Columns(5).HeaderText = "First"
                gridAssignedItems.Columns(6).HeaderText = "MI"
                gridAvailableItems.Columns(6).HeaderText = "MI"
                fs_GID = "CGID"
                fs_Desc = "CGName"
            Case "Employee"
                lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=6&ReqObj=0&reqtextbxName=txtGrpID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
                fs_ReportName = "Employee Master File By Groups"
                Me.Page.Title = Session("gs_Employee_CusLabels_0") & " Groups"
                lblTitle.Text = Session("gs_Employee_CusLabels_0") & " Group"
                fs_guidID = "EGDetailID"
                fs_DetailTable = "EmployeeGroupDetail"
                fs_Table = "Employee"
                fs_GrpTbl = "EmployeeGroup"
                fs_ID = "EmployeeID"
                fs_field1 = "EmployeeID"
                fs_field2 = "EmpLName"
                fs_field3 = "EmpFName"
                fs_field4 = "EmpMI"
                fs_field5 = "EmpTitle"
                fs_GID = "EGID"
                fs_Desc = "EGName"

                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Last"
                gridAvailableItems.Columns(3).HeaderText = "Last"
                gridAssignedItems.Columns(4).HeaderText = "First"
                gridAvailableItems.Columns(4).HeaderText = "First"
                gridAssignedItems.Columns(5).HeaderText = "MI"
                gridAvailableItems.Columns(5).HeaderText = "MI"
                gridAssignedItems.Columns(6).HeaderText = "Title"
                gridAvailableItems.Columns(6).HeaderText = "Title"
            ' The Vendor view uses the same Employee tables and group table as the Employee view.
            ' Vendors are told apart by IsSub in the member queries and by IsVendorGroup on the
            ' group rows, and the report name is the Employee one.
            Case "Vendor"
                lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=26&ReqObj=0&reqtextbxName=txtGrpID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
                fs_ReportName = "Employee Master File By Groups"
                Me.Page.Title = Session("VNDRCustonLabel") & " Groups"
                lblTitle.Text = Session("VNDRCustonLabel") & " Group"

                fs_guidID = "EGDetailID"
                fs_DetailTable = "EmployeeGroupDetail"
                fs_Table = "Employee"
                fs_GrpTbl = "EmployeeGroup"
                fs_ID = "EmployeeID"
                fs_field1 = "EmployeeID"
                fs_field2 = "EmpCompany"
                fs_field3 = "EmpLName"
                fs_field4 = "EmpFName"
                fs_field5 = "EmpMI"
                fs_GID = "EGID"
                fs_Desc = "EGName"

                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Company"
                gridAvailableItems.Columns(3).HeaderText = "Company"
                gridAssignedItems.Columns(4).HeaderText = "Last"
                gridAvailableItems.Columns(4).HeaderText = "Last"
                gridAssignedItems.Columns(5).HeaderText = "First"
                gridAvailableItems.Columns(5).HeaderText = "First"
                gridAssignedItems.Columns(6).HeaderText = "MI"
                gridAvailableItems.Columns(6).HeaderText = "MI"
            Case "Project"
                lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=9&ReqObj=0&reqtextbxName=txtGrpID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
                fs_ReportName = "Project Master File By Groups"
                Me.Page.Title = Session("gs_Project_CusLabels_0") & " Groups"
                lblTitle.Text = Session("gs_Project_CusLabels_0") & " Group"
                fs_guidID = "PGDetailID"
                fs_DetailTable = "ProjectGroupDetail"
                fs_Table = "Project"
                fs_GrpTbl = "ProjectGroup"
                fs_ID = "ProjectID"
                fs_field1 = "ProjectID"
                ' The fields are assigned out of order, but they line up with the headers below:
                ' field2 ProjectName is Name, field3 EmployeeID is Manager, field4 ClientID is
                ' Client, and field5 CliConID is Contact.
                fs_field4 = "ClientID"
                fs_field2 = "ProjectName"
                fs_field5 = "CliConID"
                fs_field3 = "EmployeeID"
                fs_GID = "PGID"
                fs_Desc = "PGName"

                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Name"
                gridAvailableItems.Columns(3).HeaderText = "Name"
                gridAssignedItems.Columns(4).HeaderText = "Manager"
                gridAvailableItems.Columns(4).HeaderText = "Manager"
                gridAssignedItems.Columns(5).HeaderText = "Client"
                gridAvailableItems.Columns(5).HeaderText = "Client"
                gridAssignedItems.Columns(6).HeaderText = "Contact"
                gridAvailableItems.Columns(6).HeaderText = "Contact"
            Case "Activity"
                'Added for Detail Page
                lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=7&ReqObj=0&reqtextbxName=txtGrpID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
                fs_ReportName = "Activity Code Groups"
                txtGrpName.MaxLength = 50
                Me.Page.Title = Session("Activity_CustomLabel") & " Groups"
                lblTitle.Text = Session("Activity_CustomLabel") & " Group"
                fs_guidID = "AGDetailID"
                fs_DetailTable = "ActivityGroupDetail"
                fs_Table = "Activity"
                fs_GrpTbl = "ActivityGroup"
                fs_ID = "ActivityID"
                fs_field1 = "ActivityID"
                fs_field2 = "ActivityDescription"
                fs_field3 = "AC_CostRate"
                fs_field4 = "AC_BillRate"
                fs_field5 = "ActivityBillable"
                fs_GID = "AGID"
                fs_Desc = "AGDesc"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Description"
                gridAvailableItems.Columns(3).HeaderText = "Description"
                gridAssignedItems.Columns(4).HeaderText = "Cost Rate"
                gridAvailableItems.Columns(4).HeaderText = "Cost Rate"
                gridAssignedItems.Columns(5).HeaderText = "Bill Rate"
                gridAvailableItems.Columns(5).HeaderText = "Bill Rate"
                gridAssignedItems.Columns(6).HeaderText = "Billable"
                gridAvailableItems.Columns(6).HeaderText = "Billable"
                ' Activity and Expense hide the sixth grid column, so only four data columns show
                ' for these views, although field5 is still loaded.
                gridAssignedItems.Columns(6).Visible = False
                gridAvailableItems.Columns(6).Visible = False
            Case "Expense"
                'Added for Detail Page
                lstGpID.Attributes.Add("OnClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=8&ReqObj=0&reqtextbxName=txtGrpID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
                fs_ReportName = "Expense Group Master File"
                Me.Page.Title = Session("EC_CustomLabel") & " Groups"
                lblTitle.Text = Session("EC_CustomLabel") & " Group"
                fs_guidID = "XGDetailID"
                fs_DetailTable = "ExpenseGroupDetail"
                fs_Table = "Expense"
                fs_GrpTbl = "ExpenseGroup"
                fs_ID = "ExpID"
                fs_field1 = "ExpID"
                fs_field2 = "ExpDescription"
                fs_field3 = "ExpCost"
                fs_field4 = "ExpMarkup"
                fs_field5 = "ExpBillable"
                fs_GID = "XGID"
                fs_Desc = "XGName"
                gridAssignedItems.Columns(2).HeaderText = "ID"
                gridAvailableItems.Columns(2).HeaderText = "ID"
                gridAssignedItems.Columns(3).HeaderText = "Description"
                gridAvailableItems.Columns(3).HeaderText = "Description"
                gridAssignedItems.Columns(4).HeaderText = "Cost"
                gridAvailableItems.Columns(4).HeaderText = "Cost"
                gridAssignedItems.Columns(5).HeaderText = "Markup"
                gridAvailableItems.Columns(5).HeaderText = "Markup"
                gridAssignedItems.Columns(6).HeaderText = "Billable"
                gridAvailableItems.Columns(6).HeaderText = "Billable"
                gridAssignedItems.Columns(6).Visible = False
                gridAvailableItems.Columns(6).Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Builds the group dropdown query for the view in Session("GSQLQ") and caches its rows through
    ''' BindCombo. The ID column packs the group ID, name and inactive flag separated by " |. ". For
    ''' example, group G1 named Sales that is inactive gives "G1 |. Sales |. -1". It also records
    ''' the parent page path in Session("ParentPageGroups").
    ''' </summary>
    Sub fp_GetInfo()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    'Get Dropdown Listings.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' The SQL provider branch uses + with coalesce so a null name becomes an
                        ' empty string instead of nulling the whole value, and a CASE expression
                        ' so the flag reads as '-1' or '0'. The other branch uses Access-style &
                        ' concatenation and the raw IsInActive value.
                        Session("GSQLQ") = "SELECT  CGID + ' |. ' + coalesce(CGNAME,'') + ' |. ' + (CASE WHEN ClientGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, CGNAME AS NAME from ClientGroup;"

                    Else
                        Session("GSQLQ") = "SELECT  CGID & "" |. ""  & CGNAME & "" |. ""  & IsInActive AS ID, CGNAME AS NAME from ClientGroup;"

                    End If
                    Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")

                    Session("ParentPageGroups") = "Client/ClientGroup.aspx"
                Case "Employee"
                    'Get Dropdown Listings For Groups View Dropdowns.
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        ' Employee and Vendor groups share EmployeeGroup, so IsVendorGroup=0 keeps
                        ' vendor groups (-1) out of this list; the Vendor branch uses the opposite
                        ' test.
                        Session("GSQLQ") = "SELECT  EGID + ' |. ' + coalesce(EGNAME,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGNAME AS NAME from EmployeeGroup where IsVendorGroup=0;"
                    Else
                        Session("GSQLQ") = "SELECT  EGID & "" |. ""  & EGNAME& "" |. ""  & IsInActive AS ID, EGNAME AS NAME from EmployeeGroup where IsVendorGroup=0;"
                    End If
                    Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")


                    Session("ParentPageGroups") = "Employee/EmployeeGroup.aspx"
                Case "Vendor"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT  EGID + ' |. ' + coalesce(EGNAME,'') + ' |. ' + (CASE WHEN EmployeeGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, EGNAME AS NAME from EmployeeGroup where IsVendorGroup=-1;"

                    Else
                        Session("GSQLQ") = "SELECT  EGID & "" |. ""  & EGNAME& "" |. ""  & IsInActive AS ID, EGNAME AS NAME from EmployeeGroup where IsVendorGroup=-1;"
                    End If
                    Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")

                    Session("ParentPageGroups") = "Vendor/VendorGroup.aspx"
                Case "Project"
                    'Get Dropdown Listings For Groups View Dropdowns.

                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT  PGID + ' |. ' +coalesce(PGNAME,'') + ' |. ' + (CASE WHEN ProjectGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, PGNAME AS NAME from ProjectGroup ;"

                    Else
                        Session("GSQLQ") = "SELECT  PGID & "" |. ""  & PGNAME& "" |. ""  & IsInActive AS ID, PGNAME AS NAME from ProjectGroup ;"
                    End If
                    Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")

                    Session("ParentPageGroups") = "Project/ProjectGroup.aspx"
                Case "Activity"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then
                        Session("GSQLQ") = "SELECT AGID  + ' |. ' +  coalesce(AGDESC,'') + ' |. ' + (CASE WHEN ActivityGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID,AGDESC AS NAME from ActivityGroup;"
                    Else
                        Session("GSQLQ") = "SELECT  AGID & "" |. ""  & AGDESC & "" |. ""  & IsInActive AS ID,AGDESC AS NAME from ActivityGroup;"
                    End If
                    Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")

                    Session("ParentPageGroups") = "Activity/ActivityGroup.aspx"
                Case "Expense"
                    If UCase(Session("gs_DataProvider")) = "SQL" Then

                        Session("GSQLQ") = "SELECT  XGID  + ' |. ' +  coalesce(XGNAME,'')  + ' |. ' +  (CASE WHEN ExpenseGroup.IsInActive= '-1' THEN '-1' ELSE '0' END) AS ID, XGNAME AS NAME from ExpenseGroup;"
                    Else
                        Session("GSQLQ") = "SELECT  XGID & "" |. ""  & XGNAME& "" |. ""  & IsInActive AS ID, XGNAME AS NAME from ExpenseGroup;"
                    End If

                    Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")
                    Session("ParentPageGroups") = "ExpenseGroup.aspx"
            End Select


        Catch ex As Exception

        End Try
    End Sub

    Private Sub fp_SetBrowserCompatabilitySettings()

    End Sub

#Region "fp_setControlAttributes"

    Private Sub fp_setControlAttributes()

        Select Case Request.QueryString("VWBY")

            Case "Client"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/client/client_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/client/client_group.htm',false);")
            Case "Employee"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/employee/employee_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/employee/employee_group.htm',false);")
            Case "Vendor"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/vendor/vendor_group.htm ',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/vendor/vendor_group.htm ',false);")
            Case "Project"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/project_management/project/project_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/project/project_group.htm',false);")
            Case "Activity"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/activity_codes/activity_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/activity_codes/activity_group.htm',false);")
            Case "Expense"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/expense_codes/expense_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/expense_codes/expense_group.htm',false);")
        End Select

        ' The view name is URL-encoded for the query string and then JavaScript-string-encoded, so
        ' it cannot end the single-quoted literal in the window.open call below.
        Dim ls_ViewBy As String = HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request.QueryString("VWBY")))

        ' The trailing return false stops the browser from posting back, so the click only opens
        ' the new-group popup.
        cmdNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Groups.aspx?VWBY=" & ls_ViewBy & "','Groups','status=0,top=300,left=200,toolbar=0,height=205,scrollbars=0,resizable=0, width=450');Nwnd.focus();return false;")

        lnkNew.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Groups.aspx?VWBY=" & ls_ViewBy & "','Groups','status=0,top=300,left=200,toolbar=0,height=205,scrollbars=0,resizable=0, width=450');Nwnd.focus();return false;")

        txtGrpID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtGrpID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtGrpName.Attributes.Add("onblur", "javascript:CleanString(this)")

    End Sub

#End Region

#Region "fp_ImlementSecurities"

    ''' <summary>
    ''' Reads the session flags that fp_getUserSecurity sets, so it must run after that call. A user
    ''' ID of SUPERVISOR, compared without regard to case, bypasses the add-new and update checks
    ''' but not the read, delete or print checks.
    ''' </summary>
    Private Sub fp_ImlementSecurities()

        ' Without read permission, the page writes the security message and Response.End ends the
        ' request.
        If Session("Groups_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("Groups_AllowUpdate") = False Then
        End If

        If Session("Groups_AllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

        ' The update block below also sets the Save buttons and runs later. When update is
        ' allowed, its Else branch turns Save back on, so Save's final state follows the update
        ' permission.
        If Session("Groups_AllowAddNew") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        If Session("Groups_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If

        If Session("Groups_AllowUpdate") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            chkInActive.Enabled = False

            cmdAdd.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemove.Enabled = False
            cmdRemoveAll.Enabled = False

            chkIncludeAll.Enabled = False
        Else
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            chkInActive.Enabled = True

            cmdAdd.Enabled = True
            cmdAddAll.Enabled = True
            cmdRemove.Enabled = True
            cmdRemoveAll.Enabled = True

            chkIncludeAll.Enabled = True
        End If

    End Sub

#End Region

#Region "fp_getUserSecurity"

    ''' <summary>
    ''' Resets all five permissions to True on each first load, then lets fp_GetSecurity clear any
    ''' that the user's settings deny. Each view passes its own module ID and the array positions
    ''' for read, update, delete, add-new and print, in that order.
    ''' </summary>
    Private Function fp_getUserSecurity(ByVal UID As String) As Boolean

        Session("Groups_AllowRead") = True
        Session("Groups_AllowUpdate") = True
        Session("Groups_AllowDelete") = True
        Session("Groups_AllowAddNew") = True
        Session("Groups_AllowPrint") = True

        Select Case Request.QueryString("VWBY")
            Case "Client"
                fp_GetSecurity(6, 4, 5, 6, 7, 1)
            Case "Employee"
                fp_GetSecurity(9, 5, 6, 7, 8, 9)
            Case "Vendor"
                fp_GetSecurity(29, 5, 6, 7, 8, 9)
            Case "Project"
                fp_GetSecurity(16, 5, 6, 7, 8, 1)
            Case "Activity"
                fp_GetSecurity(1, 5, 6, 7, 8, 9)
            Case "Expense"
                fp_GetSecurity(21, 5, 6, 7, 8, 9)
        End Select
    End Function

#End Region

    ''' <summary>
    ''' The security string is read as one character per setting with a separator between settings.
    ''' Characters at even offsets fill lab_SecArray from position 0, so "1|0|1" sets positions 0, 1
    ''' and 2 to 1, 0 and 1. Positions the string does not reach keep their default of 1, which
    ''' means allowed.
    ''' </summary>
    Sub fp_GetSecurity(ByVal ModID As Integer, ByVal SecBit1 As Int16, _
                       ByVal SecBit2 As Int16, ByVal SecBit3 As Int16, _
                       ByVal SecBit4 As Int16, Optional ByVal SecBit5 As Int16 = 1)

        Dim lab_SecArray(20) As Byte
        Dim li_i As Int16
        Dim ls_SecurityString As String
        Dim li_SecArrayPos As Int16


        For li_i = 0 To 20
            ' The string "1" is converted implicitly to the byte value 1, so every position starts
            ' as allowed.
            lab_SecArray(li_i) = "1"
        Next li_i
        ls_SecurityString = gf_GetSecuritySettings(ModID, Session("gs_UserID"), Session("cnGlobal"), True)

        '" 1 || 1 || 1 ||1"

        ls_SecurityString = ls_SecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Replace does not handle overlapping matches, so one pass over "1|||0" gives "1|1||0" and
        ' a second pass gives "1|1|1|0". Three passes fill longer runs of empty slots with 1.
        For li_i = 0 To Len(Trim(ls_SecurityString)) - 1 Step 2
            Try
                lab_SecArray(li_SecArrayPos) = "1"
            Catch ex As Exception

            End Try

            Try
                ' A character that is not a digit fails the Byte conversion and leaves the 1
                ' already written. A string longer than 21 settings makes the array index fail,
                ' and the Try ignores that error too.
                lab_SecArray(li_SecArrayPos) = CType(ls_SecurityString.Substring(li_i, 1), Byte)
            Catch ex As Exception

            End Try

            li_SecArrayPos = li_SecArrayPos + 1
        Next

        ' The array is applied only when security is switched on for the session; a 0 at a given
        ' position turns the matching permission off.
        If Session("gb_SecurityOn") = True Then
            If lab_SecArray(SecBit1) = 0 Then
                Session("Groups_AllowRead") = False
            End If
            If lab_SecArray(SecBit2) = 0 Then
                Session("Groups_AllowUpdate") = False
            End If
            If lab_SecArray(SecBit3) = 0 Then
                Session("Groups_AllowDelete") = False
            End If
            If lab_SecArray(SecBit4) = 0 Then
                Session("Groups_AllowAddNew") = False
            End If
            If lab_SecArray(SecBit5) = 0 Then
                Session("Groups_AllowPrint") = False
            End If
        End If
    End Sub

#Region "fp_GetActivityCodeCustomLabel"

    Private Sub fp_GetActivityCodeCustomLabel()


    End Sub

#End Region

#Region "fp_DisplayActivityCustomLabels"

    Private Sub fp_DisplayActivityCustomLabels()


        Try


        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Loads the rows for SSQL through the shared session connection and stores them in
    ''' Session("ProjGroupData") for every view; PreRender passes that same key name to the client
    ''' GetItems call. On any error, the session keeps its previous table.
    ''' </summary>
    Private Sub BindCombo(ByVal SSQL As String, Optional ByVal sortfield As String = "ORDER BY ID;")

        Try

            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SSQL, 0, 100, Session("MaximumRecords"), False)

            Session("ProjGroupData") = dt

        Catch ex As Exception

        Finally

        End Try
    End Sub

#Region "cmdNew_Click"

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        Call fp_NewGroups()

    End Sub

#End Region

#Region "fp_initializeControlValues"

    ''' <summary>
    ''' Clears only the ID and name boxes; the inactive checkbox and both grids keep their current
    ''' contents.
    ''' </summary>
    Private Sub fp_initializeControlValues()

        txtGrpID.Text = ""
        txtGrpName.Text = ""
        txtGrpID.Focus()

    End Sub

#End Region

#Region "cmdClose_Click"

    ''' <summary>
    ''' Sets Session("FrmGroups") to "yes" and registers a close script. For Activity and Expense it
    ''' calls LogoutNavigator(true); for other views it resubmits the opener's first form and closes
    ''' the window, with script errors ignored.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False

        Session("FrmGroups") = "yes"
        'set the js method to close the window
        If Request.QueryString("VWBY").ToUpper = "ACTIVITY" Or Request.QueryString("VWBY").ToUpper = "EXPENSE" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Close Window", "<script language=Javascript>  LogoutNavigator(true); </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Close Window", "<script language=Javascript> try{ window.opener.document.forms[0].submit(); window.close(); }catch(e){} </script>")
        End If
    End Sub

#End Region

#Region "lnkClose_Click"

    ''' <summary>
    ''' Unlike cmdClose_Click, this neither sets the FrmGroups flag nor resubmits the opener; it
    ''' only closes the window.
    ''' </summary>
    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False

        'set the js method to close the window
        Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Close Window", "<script language=Javascript> window.close(); </script>")
    End Sub

#End Region

#Region "cmdedit_Click"

    ''' <summary>
    ''' Copies the group values cached in session by fp_UpdateSessionVars back into the form
    ''' controls.
    ''' </summary>
    Private Sub cmdedit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs)

        fp_fillControls()

    End Sub

#End Region

#Region "fp_UpdateSessionVars"

    ''' <summary>
    ''' Runs the group lookup with the typed ID bound to the single ? placeholder and caches the row
    ''' in session under the CG keys, whatever the view. Column 0 is taken as the ID and column 1 as
    ''' the name. When no row matches, the earlier session values stay in place, which is why
    ''' txtGrpID_TextChanged compares IDs before filling the controls.
    ''' </summary>
    Private Sub fp_UpdateSessionVars(ByVal sSQL As String)

        Try
            Dim objdbCommand2 As New OleDbCommand(sSQL, Session("CnGlobal"))
            objdbCommand2.Parameters.AddWithValue("@GrpID", txtGrpID.Text.Trim)
            Dim objDataReader2 As OleDbDataReader
            objDataReader2 = objdbCommand2.ExecuteReader

            While objDataReader2.Read()
                ' Appending an empty string turns a DBNull value into "", so the session values
                ' are always strings.
                Session("CGID") = objDataReader2(0) & ""
                Session("CGNAME") = objDataReader2(1) & ""
                If Not IsDBNull(objDataReader2("IsInActive")) Then
                    ' Stored as the text "True" or "False"; fp_fillControls turns it back into a
                    ' Boolean when it assigns the value to chkInActive.Checked.
                    Session("CGIsInActive") = CBool(objDataReader2("IsInActive")) & ""
                End If
            End While
            objDataReader2.Close()
            objDataReader2 = Nothing

        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "fp_fillControls"

    Private Sub fp_fillControls()

        txtGrpID.Text = Session("CGID")
        txtGrpName.Text = Session("CGNAME")
        chkInActive.Checked = Session("CGIsInActive")

    End Sub

#End Region

    ''' <summary>
    ''' For each view it passes two queries. The WHERE 1 = 2 select returns no rows but gives the
    ''' adapter the table schema for the insert, and the count query tests whether the ID already
    ''' exists. The Employee and Vendor counts also filter on IsVendorGroup, so each view only sees
    ''' its own kind of group.
    ''' </summary>
    Sub fp_ChkAndSaveRec()

        Try

            Select Case Request.QueryString("VWBY")
                Case "Client"
                    fp_saveRecord("SELECT * FROM ClientGroup WHERE 1 = 2 ;", _
                              "SELECT Count(*) FROM ClientGroup WHERE CGID=?;")
                Case "Employee"

                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", _
                                  "SELECT Count(*) FROM EmployeeGroup WHERE EGID=? and IsVendorGroup=0;")
                Case "Vendor"

                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", _
                                 "SELECT Count(*) FROM EmployeeGroup WHERE EGID=? AND IsVendorGroup=-1;")

                Case "Project"

                    fp_saveRecord("SELECT * FROM ProjectGroup WHERE 1 = 2 ;", _
                                  "SELECT Count(*) FROM ProjectGroup WHERE PGID=?;")

                Case "Activity"
                    'added for detail page
                    fp_saveRecord("SELECT * FROM ActivityGroup WHERE 1 = 2 ;",
                                                    "SELECT Count(*) FROM ActivityGroup WHERE AGID=?;")
                Case "Expense"

                    fp_saveRecord("SELECT * FROM ExpenseGroup WHERE 1 = 2 ;", _
                                   "SELECT Count(*) FROM ExpenseGroup WHERE XGID=?;")

            End Select
        Catch ex As Exception

        End Try
    End Sub

#Region "cmdSave_Click"

    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        fp_ChkAndSaveRec()

    End Sub

#End Region

#Region "ff_IsDuplicateID"

    ''' <summary>
    ''' The name aside, a count above zero updates the existing group through fp_ChkAndUpdateRec and
    ''' returns True, so fp_saveRecord skips the insert. Save therefore inserts a new ID and updates
    ''' a known one. Errors are rethrown to fp_saveRecord, which shows the save-failed alert.
    ''' </summary>
    Private Function ff_IsDuplicateID(ByVal SQLcount As String) As Boolean

        Dim ls_MsgText As String

        ls_MsgText = ""


        Dim lcnGlobal As OleDbConnection = Session("cnGlobal")
        Dim lcmdCheckID As OleDbCommand = New OleDbCommand(SQLcount, lcnGlobal)
        lcmdCheckID.Parameters.AddWithValue("@GrpID", txtGrpID.Text.Trim)

        Try

            ' ExecuteScalar returns an Object, so this comparison relies on late binding to
            ' compare the count with 0.
            If lcmdCheckID.ExecuteScalar > 0 Then
                fp_ChkAndUpdateRec()
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw
        Finally
            lcmdCheckID.Dispose()
        End Try

    End Function

#End Region


#Region "fp_NewGroups"

    ''' <summary>
    ''' Puts the form back into new-entry mode. New is enabled only when the add-new permission is
    ''' set, client onclick handlers are stripped from the delete controls, and the ID and name
    ''' boxes are cleared.
    ''' </summary>
    Private Sub fp_NewGroups()
        txtGrpID.Enabled = True
        txtGrpID.Focus()
        cmdNew.Enabled = CBool(Session("Groups_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("Groups_AllowAddNew"))
        cmdDelete.Attributes.Remove("onclick")
        lnkDelete.Attributes.Remove("onclick")

        Call fp_initializeControlValues()

    End Sub

#End Region

#Region "fp_saveRecord"

    ''' <summary>
    ''' Inserts a new group row. The reserved IDs ALL and ALL V are ignored, compared without regard
    ''' to case, and an existing ID is updated instead of inserted. The adapter reads the empty
    ''' schema, the command builder generates the INSERT, and a single Update writes the row. After
    ''' that the dropdown cache is refreshed, the action is logged and the form is reset.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)

        Dim dr As DataRow
        Dim cmdBuild As OleDbCommandBuilder
        Dim dtable As DataTable
        Dim da As OleDbDataAdapter
        Dim ls_fields As String = String.Empty


        Try

            If txtGrpID.Text.Trim.ToUpper = "ALL" Or txtGrpID.Text.Trim.ToUpper = "ALL V" Then
                Exit Sub
            End If

            If ff_IsDuplicateID(SQLCount) Then
                txtGrpID.Focus()
                Exit Sub
            End If

            da = New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
            dtable = New DataTable
            cmdBuild = New OleDbCommandBuilder(da)
            da.Fill(dtable)

            dr = dtable.NewRow()

            ls_fields = String.Empty

            ' Column 0 of the group table is taken to be the ID column, and the value is set again
            ' by name through fs_GID; column 1 receives the name.
            dr(0) = txtGrpID.Text.Trim
            dr(fs_GID) = txtGrpID.Text.Trim
            dr(1) = txtGrpName.Text.Trim

            If chkInActive.Checked = True Then
                dr("IsInActive") = -1
            Else
                dr("IsInActive") = 0
            End If

            ' Only the Employee and Vendor views write IsVendorGroup, 0 or -1, because only
            ' EmployeeGroup is split by that flag.
            If Request.QueryString("VWBY") = "Employee" Then
                dr("IsVendorGroup") = 0
            ElseIf Request.QueryString("VWBY") = "Vendor" Then
                dr("IsVendorGroup") = -1
            End If

            dr("IncludesAll") = 0

            ' LastUpdated is stored in UTC, the same as in fp_ChkAndUpdateRec.
            dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

            dtable.Rows.Add(dr)
            da.Update(dtable)

            Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")


            WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") & " Group", "New", txtGrpID.Text.Trim)

            Call fp_NewGroups()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Alert Message", "<script language=Javascript> alert('The group could not be saved.'); </script>")
        End Try
    End Sub

#End Region

#Region "fp_UpdateRecord"

    Private Sub fp_UpdateRecord(ByVal strBuilder As String, ByVal ps_GrpID As String)

        Try
            Dim objCommand As New OleDbCommand(strBuilder, Session("cnGlobal"))
            objCommand.Parameters.AddWithValue("@GrpID", ps_GrpID)
            objCommand.ExecuteNonQuery()

        Catch ex As Exception
            Throw

        Finally

        End Try

    End Sub

#End Region

#Region "ff_findRows"

    ''' <summary>
    ''' Fills and returns a new DataTable with the rows of SQL read through pcnGlobal.
    ''' </summary>
    Public Function ff_findRows(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String) As DataTable
        Dim lds_recCount As DataTable = New DataTable
        Dim dadapter As OleDbDataAdapter = New OleDbDataAdapter(SQL, pcnGlobal)
        dadapter.Fill(lds_recCount)
        Return lds_recCount

    End Function


#End Region

#Region "lnkNew_Click"

    Private Sub lnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        Call fp_NewGroups()

    End Sub

#End Region

    ''' <summary>
    ''' Runs after the event handlers on every request. It wires the typed-ahead lookup to the group
    ''' rows cached under 'ProjGroupData', hides the match list on blur, and turns off the browser's
    ''' own autocomplete so it does not cover that list.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        txtGrpID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'ProjGroupData',true)")
        txtGrpID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtGrpID')")
        txtGrpID.Attributes.Add("autocomplete", "off")
        cmdFind.Attributes.Add("onclick", "javascript:FindRow()")

    End Sub

    ''' <summary>
    ''' Reloads both membership tables from the database and binds both grids. The grouped query
    ''' runs first. The same command, with its group ID parameter, is then given the ungrouped SQL.
    ''' Errors are swallowed, leaving the grids as they were.
    ''' </summary>
    Private Sub fp_GetDetails()

        Dim cmdGroupDetails As OleDbCommand
        Dim drAfterSave As OleDbDataReader = Nothing

        Try

            cmdGroupDetails = New OleDbCommand(fs_groupedSQL, Session("CnGlobal"))
            cmdGroupDetails.Parameters.AddWithValue("@GrpID", txtGrpID.Text.Trim)

            drAfterSave = cmdGroupDetails.ExecuteReader

            ' Clearing first matters: cmdAddAll_Click adds rows to this same table in memory, and
            ' this reload replaces them with what the database now holds.
            dTableGrouped.Clear()

            Dim dr As DataRow
            While drAfterSave.Read
                dr = dTableGrouped.NewRow

                dr(0) = drAfterSave(fs_ID)
                dr(1) = drAfterSave(fs_field2)
                dr(2) = drAfterSave(fs_field3)
                dr(3) = drAfterSave(fs_field4)
                dr(4) = drAfterSave(fs_field5)
                dTableGrouped.Rows.Add(dr)
            End While

            ' The reader must be closed before the same command and connection run the ungrouped
            ' query.
            drAfterSave.Close()

            f_DV = dTableGrouped.DefaultView

            dTableUnGrouped.Clear()

            cmdGroupDetails.CommandText = fs_ungroupedSQL
            drAfterSave = cmdGroupDetails.ExecuteReader

            While drAfterSave.Read
                dr = dTableUnGrouped.NewRow

                dr(0) = drAfterSave(fs_ID)
                dr(1) = drAfterSave(fs_field2)
                dr(2) = drAfterSave(fs_field3)
                dr(3) = drAfterSave(fs_field4)
                dr(4) = drAfterSave(fs_field5)
                dTableUnGrouped.Rows.Add(dr)
            End While

            dr = Nothing
            drAfterSave.Close()
            f_DV1 = dTableUnGrouped.DefaultView
            gridAssignedItems.DataSource = dTableGrouped
            gridAssignedItems.DataBind()

            gridAvailableItems.DataSource = dTableUnGrouped
            gridAvailableItems.DataBind()

        Catch ex As Exception

        Finally
            cmdGroupDetails = Nothing
            ' Closes the reader again in case an exception left it open; closing a reader that is
            ' already closed has no effect.
            If drAfterSave IsNot Nothing Then
                drAfterSave.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Acts only when the box becomes checked and the available grid shows rows; unchecking it
    ''' removes nothing.
    ''' </summary>
    Protected Sub chkIncludeAll_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIncludeAll.CheckedChanged
        If gridAvailableItems.Rows.Count > 0 Then
            If chkIncludeAll.Checked Then
                cmdAddAll_Click(Nothing, Nothing)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Inserts every row returned by fs_ungroupedSQL, not just the rows visible on the current
    ''' page, so the active and IsSub filters decide what is added. Each item gets a detail row with
    ''' a new Guid, the group ID and its trimmed key, and a single adapter Update writes them. A
    ''' blank group ID does nothing.
    ''' </summary>
    Protected Sub cmdAddAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAddAll.Click

        Try

            If txtGrpID.Text.Trim = "" Then Exit Sub
            Dim SQL As String = "SELECT * FROM " & fs_DetailTable & " WHERE 1=2;"
            Dim cmduGroupedDetails As OleDbCommand
            Dim uGroupedDetails As OleDbDataReader
            Dim lds_GroupedDetails As New DataTable

            dAdapter = New OleDbDataAdapter(SQL, CType(Session("CnGlobal"), OleDbConnection))
            cmdBldr = New OleDbCommandBuilder(dAdapter)

            dAdapter.Fill(lds_GroupedDetails)

            cmduGroupedDetails = New OleDbCommand(fs_ungroupedSQL, Session("CnGlobal"))
            cmduGroupedDetails.Parameters.AddWithValue("@GrpID", txtGrpID.Text.Trim)


            uGroupedDetails = cmduGroupedDetails.ExecuteReader

            Dim drd As DataRow
            Dim dr As DataRow
            While uGroupedDetails.Read
                drd = dTableGrouped.NewRow()
                drd(0) = uGroupedDetails(fs_field1) & ""
                drd(1) = uGroupedDetails(fs_field2) & ""
                drd(2) = uGroupedDetails(fs_field3) & ""
                drd(3) = uGroupedDetails(fs_field4) & ""
                drd(4) = uGroupedDetails(fs_field5) & ""

                dTableGrouped.Rows.Add(drd)


                'Database Update
                dr = lds_GroupedDetails.NewRow()
                dr(fs_guidID) = Guid.NewGuid
                dr(fs_GID) = txtGrpID.Text.Trim
                dr(fs_ID) = CType(uGroupedDetails(fs_ID), String).Trim
                lds_GroupedDetails.Rows.Add(dr)

            End While
            uGroupedDetails.Close()
            uGroupedDetails = Nothing

            ' Sends one INSERT per queued row; an error here is swallowed by the Catch, so the
            ' grids are not refreshed.
            dAdapter.Update(lds_GroupedDetails)

            drd = Nothing
            dr = Nothing

            dTableUnGrouped.Clear()
            lds_GroupedDetails.Dispose()
            cmdBldr.Dispose()

            gridAssignedItems.DataSource = Nothing
            gridAvailableItems.DataSource = Nothing

            ' Reloads from the database, which replaces the rows just added to dTableGrouped in
            ' memory.
            fp_GetDetails()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Deletes every membership row for the group in one statement. The ID is embedded as a literal
    ''' with single quotes doubled, so O'Neil becomes 'O''Neil'.
    ''' </summary>
    Protected Sub cmdRemoveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveAll.Click

        Try

            If Trim(txtGrpID.Text) = "" Then Exit Sub


            Dim SQL As String = "DELETE FROM " & fs_DetailTable
            SQL = SQL & " WHERE " & fs_DetailTable & "." & fs_GID
            SQL = SQL & "= '" & txtGrpID.Text.Trim.Replace("'", "''") & "';"
            gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), SQL)

            fp_GetDetails()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Collects the keys from cell 2, the ID column, of checked rows on the current page only. For
    ''' example, checked A1 and B2 give "A1;B2;". Splitting that yields a trailing empty entry,
    ''' which the loop skips because it runs li_selected times, here twice. Then one detail row is
    ''' inserted per key.
    ''' </summary>
    Protected Sub cmdAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim sListToSave As String
        Dim li_cnt As Integer
        Dim li_ctr As Integer
        Dim li_selected As Integer = Nothing

        Try
            sListToSave = String.Empty

            If txtGrpID.Text.Trim = "" Then Exit Sub

            For li_cnt = 0 To Me.gridAvailableItems.Rows.Count - 1
                If CType(Me.gridAvailableItems.Rows(li_cnt).Cells(0).FindControl("chkSelIttem"), CheckBox).Checked Then
                    sListToSave = sListToSave & gridAvailableItems.Rows(li_cnt).Cells(2).Text.Trim & ";"
                    li_selected = li_selected + 1
                End If
            Next

            If li_selected = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Alert Message", "<script language=Javascript> alert('Select at least one row from the Items Available table'); </script>")
                Exit Sub
            End If

            Dim SQL As String = "SELECT * From " & fs_DetailTable & " WHERE 1=2;"
            Dim lds_GroupedDetailsUpdate As New DataTable


            dAdapter = New OleDbDataAdapter(SQL, CType(Session("CnGlobal"), OleDbConnection))
            cmdBldr = New OleDbCommandBuilder(dAdapter)

            dAdapter.Fill(lds_GroupedDetailsUpdate)

            Dim ls_Items() As String = sListToSave.Trim.Split(";")
            Dim dr As DataRow
            For li_ctr = 0 To li_selected - 1

                dr = lds_GroupedDetailsUpdate.NewRow()
                dr(fs_guidID) = Guid.NewGuid
                dr(fs_GID) = txtGrpID.Text.Trim
                ' The cell text is HTML-encoded by the bound field, so "R&amp;D" is decoded back
                ' to "R&D" before it is used as the key.
                dr(fs_ID) = HttpUtility.HtmlDecode(ls_Items(li_ctr)).Trim
                lds_GroupedDetailsUpdate.Rows.Add(dr)

            Next

            dAdapter.Update(lds_GroupedDetailsUpdate)

            dr = Nothing

            lds_GroupedDetailsUpdate.Dispose()
            dAdapter.Dispose()
            cmdBldr.Dispose()

            fp_GetDetails()

        Catch ex As Exception


        Finally
            ' The page-level dt and the shared adapter and builder are disposed even when an error
            ' occurs.
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
            If Not cmdBldr Is Nothing Then
                cmdBldr.Dispose()
            End If
            If Not dAdapter Is Nothing Then
                dAdapter.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Collects the keys of checked rows on the current page of the assigned grid. It loads all of
    ''' the group's detail rows, marks the matching rows deleted, and lets the command builder's
    ''' DELETE statements remove them in one Update.
    ''' </summary>
    Protected Sub cmdRemove_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemove.Click

        Dim sListToSave As String
        Dim SQL As String
        Dim li_cnt As Integer
        Dim li_ctr As Integer
        Dim li_Selected As Integer = Nothing

        Try
            If Trim(txtGrpID.Text) = "" Then Exit Sub

            sListToSave = String.Empty

            For li_cnt = 0 To Me.gridAssignedItems.Rows.Count - 1
                If CType(Me.gridAssignedItems.Rows(li_cnt).Cells(0).FindControl("chkSelAssignedItem"), CheckBox).Checked Then
                    sListToSave = sListToSave & gridAssignedItems.Rows(li_cnt).Cells(2).Text.Trim & ";"
                    li_Selected = li_Selected + 1
                End If
            Next

            If li_Selected = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Alert Message", "<script language=Javascript> alert('Select at least one row from the Items Included table'); </script>")
                Exit Sub
            End If

            SQL = "SELECT * FROM " & fs_DetailTable & " WHERE " & fs_GID
            SQL = SQL & "=?;"


            Dim lds_GroupedDetailsDelete As New DataTable

            dAdapter = New OleDbDataAdapter(SQL, CType(Session("CnGlobal"), OleDbConnection))
            dAdapter.SelectCommand.Parameters.AddWithValue("@GrpID", txtGrpID.Text.Trim)
            cmdBldr = New OleDbCommandBuilder(dAdapter)

            dAdapter.Fill(lds_GroupedDetailsDelete)

            Dim ls_Items() As String = sListToSave.Split(";")
            Dim drd() As DataRow
            For li_ctr = 0 To li_Selected - 1

                ' Filters on fs_field1, which equals fs_ID in every view, so it matches the detail
                ' table's key column. A key with no matching row leaves drd empty, drd(0) throws,
                ' and the Catch skips the Update, so nothing is removed.
                drd = lds_GroupedDetailsDelete.Select(fs_field1 & "='" & _
                                                         HttpUtility.HtmlDecode(ls_Items(li_ctr)).Trim.Replace("'", "''") & "'")
                drd(0).Delete()
            Next

            dAdapter.Update(lds_GroupedDetailsDelete)
            lds_GroupedDetailsDelete.Dispose()

            dAdapter.Dispose()
            cmdBldr.Dispose()

            fp_GetDetails()

        Catch ex As Exception


        Finally


        End Try


    End Sub

    ''' <summary>
    ''' The tables are not kept between requests, so a page change has to reload them before the
    ''' grid can show the new page.
    ''' </summary>
    Protected Sub gridAvailableItems_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridAvailableItems.PageIndexChanging

        gridAvailableItems.PageIndex = e.NewPageIndex

        fp_GetDetails()
        gridAvailableItems.DataBind()

    End Sub

    Protected Sub gridAvailableItems_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridAvailableItems.RowDataBound

        Select Case e.Row.RowType
            Case DataControlRowType.Header
                If e.Row.FindControl("chkAllAssigned") IsNot Nothing Then
                    ' The header's select-all box gets a client handler that receives its own
                    ' client ID, the row checkbox ID, the grid ID and the number 2.
                    CType(e.Row.FindControl("chkAllAssigned"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Row.FindControl("chkAllAssigned"), CheckBox).ClientID & "','chkSelIttem','gridAvailableItems',2)")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Selecting a row also checks its box, so cmdAdd_Click picks that row up.
    ''' </summary>
    Protected Sub gridAvailableItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAvailableItems.SelectedIndexChanged
        DirectCast(gridAvailableItems.SelectedRow.Cells(0).FindControl("chkSelIttem"), CheckBox).Checked = True
    End Sub

    ''' <summary>
    ''' Reapplies the header texts and hidden columns after each bind of the assigned grid.
    ''' </summary>
    Protected Sub gridAssignedItems_DataBound(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAssignedItems.DataBound
        Call fp_ChangeColumnHeaders(Request.QueryString("VWBY"))
    End Sub

    Protected Sub gridAssignedItems_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gridAssignedItems.PageIndexChanging

        gridAssignedItems.PageIndex = e.NewPageIndex

        fp_GetDetails()
        gridAssignedItems.DataBind()

    End Sub


    Protected Sub gridAssignedItems_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gridAssignedItems.RowDataBound

        Select Case e.Row.RowType
            Case DataControlRowType.Header
                If e.Row.FindControl("chkAllAssigned") IsNot Nothing Then
                    CType(e.Row.FindControl("chkAllAssigned"), CheckBox).Attributes.Add("onclick", "javascript:selectAllChk('" & CType(e.Row.FindControl("chkAllAssigned"), CheckBox).ClientID & "','chkSelAssignedItem','gridAssignedItems',2)")
                End If
        End Select

    End Sub

    Protected Sub gridAssignedItems_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridAssignedItems.SelectedIndexChanged
        DirectCast(gridAssignedItems.SelectedRow.Cells(0).FindControl("chkSelAssignedItem"), CheckBox).Checked = True
    End Sub

    ''' <summary>
    ''' Loads the typed group. It caches the group row in session, fills the name and inactive box
    ''' when the IDs match, reloads the members, sets delete and edit states by permission with the
    ''' SUPERVISOR bypass, clears the new-group flag, and locks membership editing and delete for
    ''' the reserved IDs.
    ''' </summary>
    Protected Sub txtGrpID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtGrpID.TextChanged

        fp_UpdateSessionVars("SELECT * FROM " & fs_GrpTbl & " WHERE " & fs_GID & " = ?;")
        ' The match test matters because a lookup that finds nothing leaves the previous group's
        ' values in session; the comparison ignores case.
        If UCase(Session("CGID")) = UCase(txtGrpID.Text.Trim) Then fp_fillControls()
        fp_GetDetails()

        If Session("Groups_AllowDelete") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        Else
            cmdDelete.Enabled = True
            lnkDelete.Enabled = True
        End If
        ' Clearing this flag stops Page_Load from loading the newly created group again on later
        ' postbacks.
        Session("New GrpCreated") = ""
        If Session("Groups_AllowUpdate") = False And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            chkInActive.Enabled = False

            cmdAdd.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemove.Enabled = False
            cmdRemoveAll.Enabled = False

            chkIncludeAll.Enabled = False
        Else
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            chkInActive.Enabled = True

            cmdAdd.Enabled = True
            cmdAddAll.Enabled = True
            cmdRemove.Enabled = True
            cmdRemoveAll.Enabled = True

            chkIncludeAll.Enabled = True
        End If

        ' This test is case-sensitive, while fp_saveRecord ignores case when it checks the same
        ' reserved IDs.
        If txtGrpID.Text.Trim = "ALL" Or txtGrpID.Text.Trim = "ALL V" Then
            cmdAdd.Enabled = False
            cmdRemove.Enabled = False
            cmdAddAll.Enabled = False
            cmdRemoveAll.Enabled = False
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

        txtGrpName.Focus()
    End Sub

#Region "cmdDelete_Click"

    ''' <summary>
    ''' The reserved IDs are ignored and a blank ID triggers an alert. The row in fs_GrpTbl is
    ''' deleted with the ID bound to the ? placeholder, and then the form and grids are cleared, the
    ''' deletion is logged and the dropdown cache is rebuilt. This handler has no Try, so a database
    ''' error propagates.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click

        Dim deleteSQL As String

        If txtGrpID.Text.Trim = "ALL" Or txtGrpID.Text.Trim = "ALL V" Then
            Exit Sub
        End If

        If txtGrpID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Alert Message", "<script language=Javascript> alert('Please select the Group ID of the group that you would like to delete.'); </script>")

            Exit Sub
        End If

        Dim ls_GrpID As String = Trim(txtGrpID.Text)

        deleteSQL = "DELETE  FROM " & fs_GrpTbl
        deleteSQL = deleteSQL & " WHERE " & fs_GID & " = ?; "

        Dim objCommand As New OleDbCommand(deleteSQL, Session("CnGlobal"))
        objCommand.Parameters.AddWithValue("@GrpID", ls_GrpID)

        objCommand.ExecuteNonQuery()
        objCommand.Dispose()

        txtGrpID.Text = ""
        txtGrpName.Text = ""
        gridAssignedItems.DataSource = Nothing
        gridAssignedItems.DataBind()

        gridAvailableItems.DataSource = Nothing
        gridAvailableItems.DataBind()

        'write to windows event 
        WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") & " Group", "Delete", ls_GrpID)

        fp_GetInfo()

    End Sub

#End Region

    ''' <summary>
    ''' Builds an UPDATE for the view's group table that sets the name through
    ''' gf_AppendSQLUpdateString, IsInactive to -1 or 0, and LastUpdated. The Employee and Vendor
    ''' updates also reset IsVendorGroup. The ID is bound as a parameter, upper-cased. Any error
    ''' shows the save-failed alert.
    ''' </summary>
    Sub fp_ChkAndUpdateRec()
        Dim ls_SQL As String = ""
        Dim ls_fields As String = ""

        Try

            ' LastUpdated is written inline as the UTC time formatted by MakeUSDATE, enclosed in #
            ' marks for the JET provider and in quotes for others. The fragment starts with a
            ' comma because it follows the IsInactive assignment.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                'Open Group for Edit
                ls_fields = ", LastUpdated = #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# "
            Else
                ls_fields = ", LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
            End If

            Select Case Request.QueryString("VWBY")
                Case "Client"
                    ls_SQL = "UPDATE ClientGroup set "
                    ls_SQL += gf_AppendSQLUpdateString("CGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked = True Then
                        ls_SQL = ls_SQL & " IsInactive=-1"
                    Else
                        ls_SQL = ls_SQL & " IsInactive=0"
                    End If
                    ls_SQL = ls_SQL & ls_fields

                    ls_SQL = ls_SQL & " WHERE CGID=?;"
                    Call fp_UpdateRecord(ls_SQL, txtGrpID.Text.Trim.ToUpper)
                Case "Employee"
                    ls_SQL = "UPDATE EmployeeGroup set "
                    ls_SQL += gf_AppendSQLUpdateString("EGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked = True Then
                        ls_SQL = ls_SQL & " IsInactive=-1,"
                    Else
                        ls_SQL = ls_SQL & " IsInactive=0,"
                    End If
                    ' Setting IsVendorGroup on every update keeps a group edited from this view
                    ' marked as an employee group; the Vendor case below sets -1.
                    ls_SQL = ls_SQL & " IsVendorGroup=0"
                    ls_SQL = ls_SQL & ls_fields

                    ls_SQL = ls_SQL & " WHERE EGID=? ;"
                    Call fp_UpdateRecord(ls_SQL, txtGrpID.Text.Trim.ToUpper)
                Case "Vendor"
                    ls_SQL = "UPDATE EmployeeGroup set "
                    ls_SQL += gf_AppendSQLUpdateString("EGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked = True Then
                        ls_SQL = ls_SQL & " IsInactive=-1,"
                    Else
                        ls_SQL = ls_SQL & " IsInactive=0,"
                    End If
                    ls_SQL = ls_SQL & " IsVendorGroup=-1"
                    ls_SQL = ls_SQL & ls_fields

                    ls_SQL = ls_SQL & " WHERE EGID=? ;"
                    Call fp_UpdateRecord(ls_SQL, txtGrpID.Text.Trim.ToUpper)
                Case "Project"
                    ls_SQL = "UPDATE ProjectGroup set "
                    ls_SQL += gf_AppendSQLUpdateString("PGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked = True Then
                        ls_SQL = ls_SQL & " IsInactive=-1"
                    Else
                        ls_SQL = ls_SQL & " IsInactive=0"
                    End If
                    ls_SQL = ls_SQL & ls_fields

                    ls_SQL = ls_SQL & " WHERE PGID=?;"
                    Call fp_UpdateRecord(ls_SQL, txtGrpID.Text.Trim.ToUpper)
                Case "Activity"
                    'added code for the detail page
                    ls_SQL = "UPDATE ActivityGroup set "
                    ls_SQL += gf_AppendSQLUpdateString("AGDesc", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked = True Then
                        ls_SQL = ls_SQL & " IsInactive=-1"
                    Else
                        ls_SQL = ls_SQL & " IsInactive=0"
                    End If
                    ls_SQL = ls_SQL & ls_fields

                    ls_SQL = ls_SQL & " WHERE AGID=?;"
                    Call fp_UpdateRecord(ls_SQL, txtGrpID.Text.Trim.ToUpper)
                Case "Expense"
                    'added code for the detail page
                    ls_SQL = "UPDATE ExpenseGroup set "
                    ls_SQL += gf_AppendSQLUpdateString("XGNAME", txtGrpName.Text, "String", "JET") & ","
                    If chkInActive.Checked = True Then
                        ls_SQL = ls_SQL & " IsInactive=-1"
                    Else
                        ls_SQL = ls_SQL & " IsInactive=0"
                    End If
                    ls_SQL = ls_SQL & ls_fields

                    ls_SQL = ls_SQL & " WHERE XGID=?;"
                    Call fp_UpdateRecord(ls_SQL, txtGrpID.Text.Trim.ToUpper)
            End Select


            ' Refreshes the cached dropdown rows so the lookup shows the new name and flag.
            Call BindCombo(Session("GSQLQ"), "ORDER BY ID;")

            'write to windows event 
            WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") & " Group", "Modify", txtGrpID.Text.Trim)

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Alert Message", "<script language=Javascript> alert('The group could not be saved.'); </script>")
        End Try

    End Sub

    ''' <summary>
    ''' Posted checkbox values are loaded before Page_Load, so fs_ungroupedSQL has already been
    ''' rebuilt with the new filter state when this reload runs.
    ''' </summary>
    Protected Sub chkShowActive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkShowActive.CheckedChanged
        fp_GetDetails()
    End Sub

#Region "cmdPrint_Click"

    ''' <summary>
    ''' For the Vendor view, the report is limited to one group by a range whose two ends are both
    ''' the current ID; other views pass an empty selection formula. The report name comes from
    ''' fp_ChangeColumnHeaders.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        If UCase(Request.QueryString("VWBY")) = "VENDOR" Then
            Session("ls_SelFormula") = "({EmployeeGroup.EGID} >= '" & txtGrpID.Text & "' AND {EmployeeGroup.EGID} <= '" & txtGrpID.Text & "')"
        Else
            Session("ls_SelFormula") = ""
        End If
        gp_OpenReport(fs_ReportName, Session, Me.Page, True, False)
    End Sub

#End Region

#Region "lnkPrint_Click"

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click

        If UCase(Request.QueryString("VWBY")) = "VENDOR" Then
            Session("ls_SelFormula") = "({EmployeeGroup.EGID} >= '" & txtGrpID.Text & "' AND {EmployeeGroup.EGID} <= '" & txtGrpID.Text & "')"
        Else
            Session("ls_SelFormula") = ""
        End If
        gp_OpenReport(fs_ReportName, Session, Me.Page, True, False)

    End Sub

#End Region

    ''' <summary>
    ''' Reloads the data and then re-sorts the fresh view. The sort expression must name one of the
    ''' columns Col1 to Col5, because the DataView sorts on the in-memory table rather than on
    ''' database columns.
    ''' </summary>
    Protected Sub gridAssignedItems_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridAssignedItems.Sorting

        fp_GetDetails()
        'Set sort expression
        f_DV.Sort = e.SortExpression.Trim
        'set gridview datasource
        gridAssignedItems.DataSource = f_DV
        'databind to refresh gridview
        gridAssignedItems.DataBind()
    End Sub

    Protected Sub gridAvailableItems_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles gridAvailableItems.Sorting
        fp_GetDetails()
        'Set sort expression
        f_DV1.Sort = e.SortExpression.Trim

        'set gridview datasource
        gridAvailableItems.DataSource = f_DV1
        'databind to refresh gridview
        gridAvailableItems.DataBind()
    End Sub

    ''' <summary>
    ''' Does the same as cmdDelete_Click for the link control: reserved IDs ignored, a blank ID
    ''' alerted, the group row deleted, the form cleared, the deletion logged and the dropdown cache
    ''' rebuilt.
    ''' </summary>
    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click

        Dim deleteSQL As String

        If txtGrpID.Text.Trim = "ALL" Or txtGrpID.Text.Trim = "ALL V" Then
            Exit Sub
        End If

        If txtGrpID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Grouping), "Alert Message", "<script language=Javascript> alert('Please select the Group ID of the group that you would like to delete.'); </script>")

            Exit Sub
        End If

        Dim ls_GrpID As String = Trim(txtGrpID.Text)

        deleteSQL = "DELETE  FROM " & fs_GrpTbl
        deleteSQL = deleteSQL & " WHERE " & fs_GID & " = ?; "

        Dim objCommand As New OleDbCommand(deleteSQL, Session("CnGlobal"))
        objCommand.Parameters.AddWithValue("@GrpID", ls_GrpID)

        objCommand.ExecuteNonQuery()
        objCommand.Dispose()

        txtGrpID.Text = ""
        txtGrpName.Text = ""
        gridAssignedItems.DataSource = Nothing
        gridAssignedItems.DataBind()

        gridAvailableItems.DataSource = Nothing
        gridAvailableItems.DataBind()

        'write to windows event 
        WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") & " Group", "Delete", ls_GrpID)

        fp_GetInfo()
    End Sub

    ''' <summary>
    ''' Same save path as cmdSave_Click.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_ChkAndSaveRec()
    End Sub
End Class
End Namespace
