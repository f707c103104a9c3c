Imports System.IO
Imports System.Web.UI.WebControls
Imports System.Data.Oledb

Namespace RenneLin
Partial Public Class Wbfrm_Find
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Name of the table being searched, in the form ff_FilterAll and ff_MakeSQLCompatible switch
    ''' on. fp_FindValues sets it to TimeEntry, ExpenseLog or the plain name for the first six
    ''' entries. For the rest it keeps the list key, such as "Client Contact" or "Vendor Bill". That
    ''' is why both helpers have cases for both spellings. Like every field here, it lives only for
    ''' the current request.
    ''' </summary>
    Dim fs_Table As String = String.Empty
    ''' <summary>
    ''' Schema-only table refilled by each call of ff_FilterAll and ff_MakeSQLCompatible from a
    ''' WHERE 1=2 query. The captions and data types of its columns decide which conditions those
    ''' helpers write.
    ''' </summary>
    Dim dtCmbFields As DataTable
    ''' <summary>
    ''' Key of the chosen list entry, copied from TextBox1. The parameter of the same name in
    ''' fp_FillCombo hides this field inside that method.
    ''' </summary>
    Dim getTable As String = String.Empty
    Dim dAdapter As OleDbDataAdapter
    Dim lArrayCombo As String()
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Load runs before any click or selection handler, so the two guards below stop a request,
    ''' first load or postback, before a search can be built.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Session("ID") must equal the current SessionID. Otherwise the expiry message is written
        ' and Response.End ends the request, so nothing below runs.
        If Session("ID") <> Session.SessionID Then 'Client clicked on browser back button
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If
        ' A False value in Session("MainSecurity_Find") ends the request the same way, with the
        ' permission message instead of the expiry message.
        If Session("MainSecurity_Find") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        ' First load only. fp_getUserSecurity must run before fp_FillList, because fp_FillList
        ' adds an entry only when its giFind_Allow flag in ViewState is True. On postbacks these
        ' steps are skipped, so the list and the flags must carry over from the first load.
        If Not Page.IsPostBack Then
            fp_getUserSecurity()
            fp_ControlAttributes()
            fp_FillList()
            lb_DataTables.Focus()

            ' requestedBy is kept in Session so the close handlers know the page was opened from
            ' another screen. SV preselects the Time Entry entry and EL the Expense Log entry.
            ' Each happens only if that entry was allowed into the list, since FindByValue returns
            ' Nothing otherwise.
            If Not (Request.QueryString("requestedBy") Is Nothing) Then
                Session("Find_requestedBy") = Request.QueryString("requestedBy")
                If Session("Find_requestedBy") = "SV" Then
                    If lb_DataTables.Items.FindByValue("Time Entry") IsNot Nothing Then
                        ' Clearing the selection first keeps the index-0 pick made by fp_FillList
                        ' from staying selected next to the new entry.
                        lb_DataTables.SelectedIndex = -1
                        lb_DataTables.Items.FindByValue("Time Entry").Selected = True
                    End If
                ElseIf Session("Find_requestedBy") = "EL" Then
                    If lb_DataTables.Items.FindByValue("Expense Log") IsNot Nothing Then
                        lb_DataTables.SelectedIndex = -1
                        lb_DataTables.Items.FindByValue("Expense Log").Selected = True
                    End If
                End If
            End If
            ' Loads ddl_values with the column names of whatever entry ended up selected, whether
            ' the default or the one preselected for requestedBy.
            If lb_DataTables.SelectedIndex <> -1 Then
                fp_FillCombo(lb_DataTables.SelectedItem.Value)
            End If
        End If
        ' TextBox1 carries the key of the last entry across postbacks. A different selected key
        ' means the user switched entries, so an earlier status message is hidden before TextBox1
        ' takes the new key. fp_FindValues later reads the key from TextBox1, not from the list.
        If lb_DataTables.SelectedIndex <> -1 Then
            If TextBox1.Text <> lb_DataTables.SelectedItem.Value Then
                lblStatus.Visible = False
                lblStatus.Attributes.Add("display", "none")
            End If
            TextBox1.Text = lb_DataTables.SelectedItem.Value
        Else
            ' With nothing selected, for example when no entry was allowed, both search buttons
            ' and the field list are disabled, so neither button can start a search.
            cmdFind.Enabled = False
            cmdSearch.Enabled = False
            ddl_values.Enabled = False
        End If
    End Sub
    ''' <summary>
    ''' Builds the entry list from the ViewState flags that fp_getUserSecurity set. Each key is the
    ''' internal name that fp_FillCombo and fp_FindValues switch on, so a key must not change
    ''' without changing those Select Case blocks. Each value is the caption shown, mostly a custom
    ''' label from Session.
    ''' </summary>
    Private Sub fp_FillList()
        Dim par As New Hashtable

        If CBool(ViewState("giFind_AllowActivity")) Then
            par.Add("Activity", Session("Activity_CustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowExpense")) Then
            par.Add("Expense", Session("EC_CustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowClient")) Then
            par.Add("Client", Session("Client_CustomLabel"))

        End If

        If CBool(ViewState("giFind_AllowProject")) Then
            par.Add("Project", Session("gs_Project_CusLabels_0"))

        End If

        If CBool(ViewState("giFind_AllowTimeEntry")) Then
            par.Add("Time Entry", Session("TECustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowExpenseLog")) Then
            par.Add("Expense Log", Session("ELCustomLabel"))

        End If

        If CBool(ViewState("giFind_AllowBudget")) Then
            par.Add("Budget", Session("Budget_CustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowEstimate")) Then
            par.Add("Estimate", Session("Estimate_CustomLabel"))

        End If

        If CBool(ViewState("giFind_AllowClientContact")) Then
            par.Add("Client Contact", Session("ClientCon_CustomLabel"))

        End If

        If CBool(ViewState("giFind_AllowEmployee")) Then
            par.Add("Employee", Session("gs_Employee_CusLabels_0"))

        End If

        If CBool(ViewState("giFind_AllowVendor")) Then
            par.Add("Vendor", Session("VNDRCustonLabel"))

        End If

        If CBool(ViewState("giFind_AllowFS")) Then
            ' Fee Schedule, Payment, Transaction, Chart of Accounts and Personal Time Off show
            ' fixed captions rather than a Session label.
            par.Add("Fee Schedule", "Fee Schedule")
        End If

        If CBool(ViewState("giFind_AllowPayment")) Then
            par.Add("Payment", "Payment")
        End If

        If CBool(ViewState("giFind_AllowTransaction")) Then
            par.Add("Transaction", "Transaction")
        End If

        If CBool(ViewState("giFind_AllowPurchaseOrder")) Then
            par.Add("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If

        If CBool(ViewState("giFind_AllowVendorBill")) Then
            ' The caption is the vendor label with " Bill" appended. The key stays "Vendor Bill".
            par.Add("Vendor Bill", Session("VNDRCustonLabel") & " Bill")
        End If

        If CBool(ViewState("giFind_AllowChartOfAccounts")) Then
            par.Add("Chart of Accounts", "Chart of Accounts")
        End If

        If CBool(ViewState("giFind_AllowPersonalTimeOff")) Then
            par.Add("Personal Time Off", "Personal Time Off")
        End If

        ' Binding a Hashtable lists the entries in its hash order, not in the order of the Add
        ' calls above. DataTextField and DataValueField name the Value and Key of each
        ' DictionaryEntry.
        lb_DataTables.Items.Clear()
        lb_DataTables.DataTextField = "Value"
        lb_DataTables.DataValueField = "Key"
        lb_DataTables.DataSource = par
        lb_DataTables.DataBind()

        ' Selects whichever entry the hash order puts first. Page_Load may then replace that
        ' choice for requestedBy SV or EL.
        lb_DataTables.SelectedIndex = 0

    End Sub
    ''' <summary>
    ''' On the postback Page_Load has already copied the new value into TextBox1. The key, not the
    ''' caption, must end up there, because fp_FindValues switches on the key. That is why the Text
    ''' assignment is overwritten at once.
    ''' </summary>
    Private Sub lb_datatables_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lb_DataTables.SelectedIndexChanged
        TextBox1.Text = lb_DataTables.SelectedItem.Text
        TextBox1.Text = lb_DataTables.SelectedItem.Value
        getTable = TextBox1.Text
        ' Reloads ddl_values for the new entry. DataBind replaces the items, so the previous field
        ' choice is lost.
        fp_FillCombo(getTable)
        lb_DataTables.Focus()
    End Sub
    ''' <summary>
    ''' Fills ddl_values with raw column names of the table behind the entry. fp_FindValues puts the
    ''' chosen name straight into the WHERE clause, and ff_MakeSQLCompatible matches it against
    ''' column captions. These must therefore be real column names, not the display aliases of the
    ''' SELECT, since a WHERE clause cannot refer to those aliases.
    ''' </summary>
    Private Sub fp_FillCombo(ByVal getTable As String)
        fs_Table = getTable
        Select Case getTable
            Case "Activity"
                fs_Table = "Activity"
                ' In VB the bound in New String(n) must equal the number of initializers minus
                ' one, or the code does not compile. Adding or removing a field in any of these
                ' arrays means changing its bound too, e.g. four names need New String(3).
                Dim ActivityTables As String() = New String(3) {"ActivityID", "ActivityDescription", "AC_CostRate", "AC_BillRate"}
                ddl_values.DataSource = ActivityTables
                ddl_values.DataBind()
            Case "Expense"
                fs_Table = "Expense"
                Dim ExpenseTables As String() = New String(3) {"ExpID", "ExpDescription", "ExpCost", "ExpMarkup"}
                ddl_values.DataSource = ExpenseTables
                ddl_values.DataBind()
            Case "Client"
                fs_Table = "Client"
                Dim ClientTables As String() = New String(9) {"ClientID", "ClientCompany", "ClientFName", "ClientLName", "ClientMainPhone", "ClientMainFax", "ClientEmail", "ClientStreet", "ClientCity", "ClientZip"}
                ddl_values.DataSource = ClientTables
                ddl_values.DataBind()
            Case "Project"
                fs_Table = "Project"
                Dim ProjectTables As String() = New String(9) {"ProjectID", "ProjectName", "ProjectStreet", "ProjectCity", "ProjectState", "ProjectZip", "ClientID", "EmployeeID", "FSID", "ProjectConAmt"}
                ddl_values.DataSource = ProjectTables
                ddl_values.DataBind()
            ' The key has a space but the table name does not. fs_Table therefore differs from the
            ' key here, and also for Expense Log, Client Contact, Fee Schedule, Purchase Order,
            ' Vendor Bill, Chart of Accounts and Personal Time Off.
            Case "Time Entry"
                fs_Table = "TimeEntry"
                Dim TimeEntryTables As String() = New String(10) {"TEDate", "EmployeeID", "ProjectID", "ActivityID", "TEHours", "aHours", "TECostRate", "TEBillRate", "TEDescription", "ProjectName", "TEMemo"}
                ddl_values.DataSource = TimeEntryTables
                ddl_values.DataBind()
            Case "Expense Log"
                fs_Table = "ExpenseLog"
                Dim ExpenseLogTables As String() = New String(8) {"ELDate", "ExpID", "EmployeeID", "ProjectID", "ELUnits", "ELChgAmt", "ELCost", "ELDescription", "ELMemo"}
                ddl_values.DataSource = ExpenseLogTables
                ddl_values.DataBind()
            Case "Budget"
                fs_Table = "Budget"
                Dim EstimateTables As String() = New String(5) {"BudgetID", "BudgetGroupDesc", "FSID", "BudgetMiscAmt", "EmployeeID", "FSExpID"}
                ddl_values.DataSource = EstimateTables
                ddl_values.DataBind()
            ' Estimate offers the same Budget table and columns as the Budget entry.
            Case "Estimate"
                fs_Table = "Budget"
                Dim EstimateTables As String() = New String(5) {"BudgetID", "BudgetGroupDesc", "FSID", "BudgetMiscAmt", "EmployeeID", "FSExpID"}
                ddl_values.DataSource = EstimateTables
                ddl_values.DataBind()
            Case "Client Contact"
                fs_Table = "ClientContact"
                Dim ClientContactTables As String() = New String(21) {"CliConID", "ClientID", "CliConFName", "CliConLName", "CliConMI", "CliConWPhone", "CliConExt", "CliConWFax", "CliConEmail", "CliConPager", "CliConMobile", "CliConHFax", "CliConHPhone", "CliConTitle", "CliConDept", "CliConDept", "CliConCompany", "CliConStreet", "CliConCity", "CliConZip", "CliConState", "CliConCountry"}
                ddl_values.DataSource = ClientContactTables
                ddl_values.DataBind()
            Case "Employee"
                fs_Table = "Employee"
                Dim EmployeeTables As String() = New String(13) {"EmployeeID", "EmpFName", "EmpLName", "EmpTitle", "EmpMI", "EmpSSN", "EmpStreet", "EmpCity", "EmpState", "EmpZip", "EmpContact", "EmpContactRelation", "EmpDepartment", "EmpContactPhone"}
                ddl_values.DataSource = EmployeeTables
                ddl_values.DataBind()
            ' Vendor offers Employee columns. fp_FindValues also reads the Employee table for
            ' Vendor, showing EmployeeID as VendorID.
            Case "Vendor"
                fs_Table = "Employee"
                Dim EmployeeTables As String() = New String(12) {"EmployeeID", "EmpLName", "EmpMI", "EmpFName", "EmpSSN", "EmpTitle", "EmpStreet", "EmpCity", "EmpState", "EmpZip", "EmpContact", "EmpContactRelation", "EmpDepartment"}
                ddl_values.DataSource = EmployeeTables
                ddl_values.DataBind()
            Case "Fee Schedule"
                fs_Table = "FeeScheduleDetail"
                Dim FeeScheduleDetailTables As String() = New String(5) {"FSID", "ActivityID", "EmployeeID", "EGID", "AGID", "FSBillRate"}
                ddl_values.DataSource = FeeScheduleDetailTables
                ddl_values.DataBind()
            Case "Payment"
                fs_Table = "Payment"
                Dim PaymentTables As String() = New String(8) {"PayDate", "PayAmt", "PayMemo", "ClientID", "PayMethod", "PayRef", "PayRetainer", "PayEnteredBy", "PayModifiedBy"}
                ddl_values.DataSource = PaymentTables
                ddl_values.DataBind()
            Case "Transaction"
                fs_Table = "Transaction"
                Dim TransactionTables As String() = New String(15) {"TransactionID", "PayID", "ProjectID", "ClientID", "CliConID", "EmployeeID", "TransactionDate", "InvoiceDate", "TransactionInvBillAmt", "TransactionInvNum", "TransactionManInv", "TransactionPayAmtApplied", "ServiceAmt", "ExpAmt", "ServiceTaxAmt", "ExpTaxAmt"}
                ddl_values.DataSource = TransactionTables
                ddl_values.DataBind()
            Case "Purchase Order"
                fs_Table = "PurchaseOrder"
                Dim PurchaseOrderTables As String() = New String(7) {"PONumber", "VendorID", "ClientID", "ProjectID", "CliConID", "ApprovedBy", "ShipToAddress", "PODate"}
                ddl_values.DataSource = PurchaseOrderTables
                ddl_values.DataBind()
            Case "Vendor Bill"
                fs_Table = "VendorBill"
                Dim VendorBillTables As String() = New String(5) {"BillNumber", "VendorID", "BillMemo", "BillDate", "BillDueDate", "BillRef"}
                ddl_values.DataSource = VendorBillTables
                ddl_values.DataBind()
            Case "Chart of Accounts"
                fs_Table = "AccountList"
                Dim AccountListTables As String() = New String(4) {"AccountID", "AccountName", "AccountDesc", "ParentAccountID", "OpenBalance"}
                ddl_values.DataSource = AccountListTables
                ddl_values.DataBind()
            Case "Personal Time Off"
                fs_Table = "PTORequests"
                Dim PTORequestsTables As String() = New String(5) {"DateRequested", "EmployeeID", "StartDate", "EndDate", "TotalHours", "ApprovedBy"}
                ddl_values.DataSource = PTORequestsTables
                ddl_values.DataBind()
        End Select
    End Sub
    ''' <summary>
    ''' Turns the five criterion rows into a WHERE clause. By default every row searches the single
    ''' field chosen in ddl_values; when the first item of chk_optall is selected, each row searches
    ''' many columns instead. The plain SELECT goes into Session("sSQl") and the clause into
    ''' Session("ls_criteria"), then the user is redirected to Wbfrm_result.aspx.
    ''' </summary>
    Private Sub fp_FindValues()
        Dim blnAND As Boolean = True        'if False, use an OR 
        Dim sSQl As String = String.Empty
        Dim ls_criteria As String = String.Empty
        Dim ls_WhereClause As String = String.Empty
        Dim ls_Expression As String = String.Empty
        Dim ls_fld1 As String = String.Empty
        Dim ls_AndFields As String = String.Empty
        Dim ls_UserOnly As String = String.Empty
        ' In both SQL Server and Jet LIKE patterns a '[' starts a character set. Every '[' is
        ' removed from the five keywords before any of them reaches the SQL text, so none can be
        ' read that way.
        txt_keyword1.Text = txt_keyword1.Text.Replace("[", "")
        txt_keyword2.Text = txt_keyword2.Text.Replace("[", "")
        txt_keyword3.Text = txt_keyword3.Text.Replace("[", "")
        txt_keyword4.Text = txt_keyword4.Text.Replace("[", "")
        txt_keyword5.Text = txt_keyword5.Text.Replace("[", "")

        ' TextBox1 holds the key of the chosen entry, set in Page_Load. fs_Table starts as that
        ' key, and the Case below renames it only for the first six entries.
        getTable = TextBox1.Text
        fs_Table = getTable
        Select Case getTable
            Case "Activity"
                fs_Table = "Activity"
                ' sSQl is the SELECT shown to the user, with friendly aliases and no WHERE; the
                ' clause built later supplies that. Only the first six entries set an ORDER BY in
                ' ls_AndFields, and it is appended after the criteria.
                sSQl = "SELECT ActivityID as ID, ActivityDescription as Description, AC_CostRate as CR,"
                sSQl += "AC_BillRate as BR FROM Activity"
                ls_AndFields = " ORDER BY ActivityID"
            Case "Expense"
                fs_Table = "Expense"
                sSQl = "SELECT ExpID, ExpDescription as Description, "
                sSQl += "ExpMarkup FROM Expense"
                ls_AndFields = " ORDER BY ExpID"
            Case "Client"
                fs_Table = "Client"
                sSQl = "SELECT ClientID as ID, ClientCompany as Company, ClientFName as First_Name, ClientLName as Last_Name, "
                sSQl += "ClientMainPhone as Phone, ClientMainFax as Fax, ClientEmail as Email, "
                sSQl += "ClientStreet as Street,ClientCity as City,"
                sSQl += "ClientZip as Zip FROM Client"
                ls_AndFields = " ORDER BY ClientID"
            Case "Project"
                fs_Table = "Project"
                sSQl = "SELECT ProjectID as ID, ProjectName as Name, ProjectStreet as Street, ProjectCity as City, "
                sSQl += "ProjectState as State, ProjectZip as Zip, ClientID, EmployeeID, "
                sSQl += "FSID, ProjectConAmt as Contract_Amt "
                sSQl += "FROM Project "
                ls_AndFields = " ORDER BY ProjectID"
            Case "Time Entry"
                fs_Table = "TimeEntry"
                sSQl = "SELECT TEDate, EmployeeID, ProjectID,"
                sSQl += "ActivityID,TEHours as BHrs,aHours as AHrs, "
                ' When the show-rates setting is False, the bill rate column is left out of the
                ' Time Entry result.
                If Session("gi_TEShowBill_CostRates") = False Then
                    sSQl += "TEDescription as Description, ProjectName FROM TimeEntry "
                Else
                    sSQl += "TEBillRate as Bill_Rate,TEDescription as Description, ProjectName FROM TimeEntry "
                End If
                ls_AndFields = " ORDER BY TEDate"
                ' When security is on and giTERUDNUrTEs is False, ls_UserOnly later ANDs the whole
                ' clause with the user's own EmployeeID, so time rows of other employees are
                ' excluded.
                If Session("gb_SecurityOn") = True Then
                    If Session("giTERUDNUrTEs") = False Then       '0=No
                        ls_UserOnly = " AND (EmployeeID = '" & Session("gs_UserID") & "') "
                    End If
                End If
            Case "Expense Log"
                fs_Table = "ExpenseLog"
                sSQl = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                sSQl += "ELChgAmt as Charge_Amt,ELDescription as Description FROM ExpenseLog"
                ls_AndFields = " ORDER BY ELDate"
                ' Same rule for Expense Log, driven by giELReadAllEmpData.
                If Session("gb_SecurityOn") = True Then
                    If Session("giELReadAllEmpData") = False Then      '0=No
                        ls_UserOnly = " AND (EmployeeID = '" & Session("gs_UserID") & "') "
                    End If
                End If
            Case "Budget"
                sSQl = "SELECT BudgetID, BudgetGroupDesc as Description, FSID as [Fee Schedule], BudgetMiscAmt as [Misc Amount], "
                sSQl += "EmployeeID, Status, "
                sSQl += "FSExpID as [Expense Fee Schedule] "
                sSQl += "FROM Budget"
            Case "Estimate"
                sSQl = "SELECT BudgetID as EstimateID , BudgetGroupDesc as Description, FSID as [Fee Schedule], BudgetMiscAmt as [Misc Amount], "
                sSQl += "EmployeeID, Status, "
                sSQl += "FSExpID as [Expense Fee Schedule] "
                sSQl += "FROM Budget"
            Case "Client Contact"
                sSQl = "SELECT CliConID as ContactID, ClientContact.ClientID, CliConFName as [First Name], "
                sSQl += "CliConLName as [Last Name], CliConMI as MI, CliConWPhone as [Work Phone], "
                sSQl += "CliConExt as Extension, CliConWFax as [Work Fax], CliConEmail as Email, "
                sSQl += "CliConPager as Pager, CliConMobile as Mobile, CliConHFax as [Home Fax], "
                sSQl += "CliConDept as Department, "
                sSQl += "CliConHPhone as [Home Phone], CliConTitle as Title,  "
                sSQl += "CliConCompany as Company, CliConStreet as Street, "
                sSQl += "CliConCity as City, CliConState as State, CliConZip as Zip, "
                sSQl += "CliConCountry as Country "
                sSQl += "FROM ClientContact "
                ' Contacts are limited unless the skip flag is set, security is off, or the user
                ' is SUPERVISOR in any letter case. The inner join keeps only clients that own a
                ' project listed for the user in EmployeeControl with ControlType 1. DISTINCT
                ' stops a client with several such projects from repeating its contacts.
                If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then 'do the control logic
                    sSQl += "INNER JOIN (SELECT DISTINCT CLIENTID FROM Project INNER JOIN "
                    sSQl += "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                    sSQl += "EmployeeControl.EmployeeID = '" & Session("gs_UserID") & "') EC2 "
                    sSQl += "ON Project.ProjectID = EC2.ControlID) EC "
                    sSQl += "ON ClientContact.ClientID = EC.ClientID "
                End If
            Case "Employee"
                sSQl = "SELECT EmployeeID, EmpFName as [First Name], EmpLName as [Last Name], EmpTitle as Title, EmpStreet as Street, "
                sSQl += " EmpCity as City, EmpState as State, EmpZip as Zip, EmpContact as Contact, EmpDepartment as Department, "
                ' Employee and Vendor read the same table; only the alias on EmployeeID differs.
                sSQl += "EmpContactPhone as [Contact Phone], EmpHPhone as [Home Phone], EmpHFax as [Home Fax] FROM Employee "
            Case "Vendor"
                sSQl = "SELECT EmployeeID as VendorID, EmpFName as [First Name], EmpLName as [Last Name], EmpTitle as Title, EmpStreet as Street, "
                sSQl += " EmpCity as City, EmpState as State, EmpZip as Zip, EmpContact as Contact, EmpDepartment as Department, "
                sSQl += "EmpContactPhone as [Contact Phone], EmpHPhone as [Home Phone], EmpHFax as [Home Fax] FROM Employee "
            Case "Fee Schedule"
                sSQl = "SELECT FSID as ID, ActivityID, "
                sSQl += "FSBillRate as [Bill Rate], FSOTMulti as [OT Multiplier], EmployeeID, "
                sSQl += "FSDirectMulti as [Direct Multiplier], EGID as [Expense GroupID], AGID as [Activity GroupID], "
                sSQl += "FSBRMarkup as Markup, FSCostRate as [Cost Rate], FSMinHours as [Minimum Hours] "
                sSQl += "FROM FeeScheduleDetail"
            Case "Payment"
                sSQl = "SELECT PayID, Payment.ClientID, PayAmt as [Payment Amount], PayDate as [Payment Date], PayMethod as [Payment Method], "
                sSQl += "PayRef as Reference, PayRetainer as Retainer FROM Payment "
            Case "Transaction"
                sSQl = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID as [Client ContactID], TransactionDate as [Transaction Date], "
                sSQl += "InvoiceDate as [Invoice Date], TransactionInvBillAmt as [Bill Amount], TransactionInvNum as [Invoice Number], "
                sSQl += "InvRetainerAmtApplied as [Retainer Amount Applied], TransactionInvStatus as [Invoice Status], TransactionJointInv as [Is Joint Invoice], "
                sSQl += "TransactionManInv as [Is ManualInvoice], TransactionPayAmtApplied as [Pay Amount Applied], ServiceAmt as [Service Amount], ExpAmt as [Expense Amount], "
                ' The Transaction entry reads TransactionTable. fs_Table stays "Transaction", and
                ' the helpers map that name to TransactionTable themselves.
                sSQl += "ServiceTaxAmt as [Service Tax Amount], ExpTaxAmt as [Expense Tax Amount] FROM TransactionTable "
            Case "Purchase Order"
                sSQl = "SELECT PONumber as [PurchaseOrder Number], PODate as [PurchaseOrder Date], VendorID, ClientID, ProjectID, "
                sSQl += "CliConID as [Client ContactID], ShipToAddress, ApprovedBy "
                sSQl += " FROM PurchaseOrder "
            Case "Vendor Bill"
                sSQl = "SELECT BillNumber as [VendorBill Number], BillDate as [VendorBill Date], VendorID, BillDueDate, BillRef "
                sSQl += " FROM VendorBill "
            Case "Chart of Accounts"
                sSQl = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                sSQl += " FROM AccountList "
            Case "Personal Time Off"
                sSQl = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                sSQl += " FROM PTORequests "
        End Select
        ' ls_fld1 is the table name both helpers switch on. Their case lists must cover every
        ' value it can take here.
        ls_fld1 = fs_Table
        '********************************************************
        'Retrieve selected field values for search argument creation
        ls_WhereClause = ""
        ls_Expression = ""
        ' Criterion 1 has no AND/OR choice. Whichever checked criterion comes first opens the
        ' clause with " WHERE ", and the join choice of that first criterion is ignored.
        If ckb_1.Checked = True Then
            If ls_WhereClause = "" Then
                ls_WhereClause = " WHERE "
            End If

            ls_Expression = Trim(txt_keyword1.Text) + ""
            ' With the first item of chk_optall selected, the keyword is tried against every
            ' column ff_FilterAll keeps, joined by OR, and ddl_values is ignored. This setting
            ' applies to all five criteria alike.
            If chk_optall.Items(0).Selected = True Then
                ls_Expression = ff_FilterAll(ls_fld1, Trim(txt_keyword1.Text), Trim(cmbMatch1.SelectedItem.Text))
            Else
                ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                ' For the SQL provider the condition comes from ff_MakeSQLCompatible, which looks
                ' up the column type. For any other provider the field is compared as text, with
                ' single quotes in the keyword doubled.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    Select Case cmbMatch1.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                        Case "Whole Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                        Case "Start of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword1.Text, Trim(cmbMatch1.SelectedItem.Text))
                    End Select
                Else
                    Select Case cmbMatch1.SelectedItem.Text
                        Case "Any Part of Field"
                            ' Example: field ClientCity, keyword O'Neil and Any Part of Field give
                            ' ClientCity  LIKE '%O''Neil%'.
                            ls_Expression = ls_Expression + " LIKE '%" + txt_keyword1.Text.Replace("'", "''") + "%'"
                        Case "Whole Field"
                            ls_Expression = ls_Expression + " = '" + txt_keyword1.Text.Replace("'", "''") + "'"
                        Case "Start of Field"
                            ls_Expression = ls_Expression + " LIKE '" + txt_keyword1.Text.Replace("'", "''") + "%'"
                    End Select
                End If
            End If
            ' Each criterion is wrapped in its own parentheses before it is appended.
            ls_WhereClause = ls_WhereClause + "(" + ls_Expression + ")"
        End If

        If ckb_2.Checked Then
            If ls_WhereClause = "" Then
                ls_WhereClause = " WHERE "
            Else
                ' Case blnAND matches True, because blnAND is not changed anywhere in this method.
                ' A selected first item of chk1 joins criterion 2 with AND; otherwise it is joined
                ' with OR.
                Select Case chk1.Items(0).Selected
                    Case False
                        ls_WhereClause = ls_WhereClause + " OR "
                    Case blnAND
                        ls_WhereClause = ls_WhereClause + " AND "
                End Select
            End If
            ' Criteria 2 to 5 repeat the steps of criterion 1 with their own keyword and match
            ' box. All of them search the same ddl_values field.
            If chk_optall.Items(0).Selected = True Then
                ls_Expression = ff_FilterAll(ls_fld1, Trim(txt_keyword2.Text), Trim(cmbMatch2.SelectedItem.Text))
            Else
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch2.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                        Case "Whole Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                        Case "Start of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword2.Text, Trim(cmbMatch2.SelectedItem.Text))
                    End Select
                Else
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch2.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ls_Expression + " LIKE '%" + txt_keyword2.Text.Replace("'", "''") + "%'"
                        Case "Whole Field"
                            ls_Expression = ls_Expression + " = '" + txt_keyword2.Text.Replace("'", "''") + "'"
                        Case "Start of Field"
                            ls_Expression = ls_Expression + " LIKE '" + txt_keyword2.Text.Replace("'", "''") + "%'"
                    End Select
                End If
            End If
            ls_WhereClause = ls_WhereClause + "(" + ls_Expression + ")"
        End If

        If ckb_3.Checked Then
            If ls_WhereClause = "" Then
                ls_WhereClause = " WHERE "
            Else
                ' chk2, chk3 and chk4 choose the join for criteria 3, 4 and 5. No parentheses
                ' group the joined criteria, so normal SQL precedence applies: (A) OR (B) AND (C)
                ' is read as A OR (B AND C).
                Select Case chk2.Items(0).Selected
                    Case False
                        ls_WhereClause = ls_WhereClause + " OR "
                    Case True
                        ls_WhereClause = ls_WhereClause + " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Expression = ff_FilterAll(ls_fld1, Trim(txt_keyword3.Text), Trim(cmbMatch3.SelectedItem.Text))
            Else
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch3.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                        Case "Whole Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                        Case "Start of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword3.Text, Trim(cmbMatch3.SelectedItem.Text))
                    End Select
                Else
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch3.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ls_Expression + " LIKE '%" + txt_keyword3.Text.Replace("'", "''") + "%'"
                        Case "Whole Field"
                            ls_Expression = ls_Expression + " = '" + txt_keyword3.Text.Replace("'", "''") + "'"
                        Case "Start of Field"
                            ls_Expression = ls_Expression + " LIKE '" + txt_keyword3.Text.Replace("'", "''") + "%'"
                    End Select
                End If
            End If
            ls_WhereClause = ls_WhereClause + "(" + ls_Expression + ")"
        End If

        If ckb_4.Checked Then
            If ls_WhereClause = "" Then
                ls_WhereClause = " WHERE "
            Else
                Select Case chk3.Items(0).Selected
                    Case False
                        ls_WhereClause = ls_WhereClause + " OR "
                    Case True
                        ls_WhereClause = ls_WhereClause + " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Expression = ff_FilterAll(ls_fld1, Trim(txt_keyword4.Text), Trim(cmbMatch4.SelectedItem.Text))
            Else

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch4.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                        Case "Whole Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                        Case "Start of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword4.Text, Trim(cmbMatch4.SelectedItem.Text))
                    End Select
                Else
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch4.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ls_Expression + " LIKE '%" + txt_keyword4.Text.Replace("'", "''") + "%'"
                        Case "Whole Field"
                            ls_Expression = ls_Expression + " = '" + txt_keyword4.Text.Replace("'", "''") + "'"
                        Case "Start of Field"
                            ls_Expression = ls_Expression + " LIKE '" + txt_keyword4.Text.Replace("'", "''") + "%'"
                    End Select
                End If
            End If
            ls_WhereClause = ls_WhereClause + "(" + ls_Expression + ")"
        End If

        ' Criterion 5 takes its join from chk4. Each row needs its own checkbox, keyword box,
        ' match box and join list in this same pattern.
        If ckb_5.Checked Then
            If ls_WhereClause = "" Then
                ls_WhereClause = " WHERE "
            Else
                Select Case chk4.Items(0).Selected
                    Case False
                        ls_WhereClause = ls_WhereClause + " OR "
                    Case True
                        ls_WhereClause = ls_WhereClause + " AND "
                End Select
            End If
            If chk_optall.Items(0).Selected = True Then
                ls_Expression = ff_FilterAll(ls_fld1, Trim(txt_keyword5.Text), Trim(cmbMatch5.SelectedItem.Text))
            Else
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch5.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                        Case "Whole Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                        Case "Start of Field"
                            ls_Expression = ff_MakeSQLCompatible(ls_fld1, ls_Expression, txt_keyword5.Text, Trim(cmbMatch5.SelectedItem.Text))
                    End Select
                Else
                    ls_Expression = Trim(ddl_values.SelectedItem.Text) & " "
                    Select Case cmbMatch5.SelectedItem.Text
                        Case "Any Part of Field"
                            ls_Expression = ls_Expression + " LIKE '%" + txt_keyword5.Text.Replace("'", "''") + "%'"
                        Case "Whole Field"
                            ls_Expression = ls_Expression + " = '" + txt_keyword5.Text.Replace("'", "''") + "'"
                        Case "Start of Field"
                            ls_Expression = ls_Expression + " LIKE '" + txt_keyword5.Text.Replace("'", "''") + "%'"
                    End Select
                End If
            End If
            ls_WhereClause = ls_WhereClause + "(" + ls_Expression + ")"
        End If
        ' The status label is hidden first and shown again below only when no criterion was
        ' checked.
        lblStatus.Attributes.Add("display", "none")
        lblStatus.Visible = False
        ' An empty clause means no criterion box was checked. A checked row with an empty keyword
        ' still counts and gives a pattern such as LIKE '%%'.
        If ls_WhereClause = "" Then
            lblStatus.Attributes.Add("display", "block")
            lblStatus.Visible = True
            lblStatus.InnerText = "Please make sure you have entered the keyword to search for in the above search criteria panel."
        Else
            ' Substring drops the leading " WHERE " so the whole chain can be parenthesised.
            ' ls_UserOnly then applies to every criterion, and the ORDER BY comes last. Example: "
            ' WHERE (ClientCity  LIKE '%Rome%')" becomes " WHERE ((ClientCity  LIKE '%Rome%'))".
            ls_WhereClause = " WHERE (" + ls_WhereClause.Substring(Len(" WHERE ")) + ")" + ls_UserOnly + ls_AndFields
            ' A keyword containing * or ? replaces the implicit wildcards. Every % in the clause
            ' is removed, then * becomes % and ? becomes _. Example: Any Part of Field with Sm*th
            ' gives LIKE '%Sm*th%', then LIKE 'Sm*th', then LIKE 'Sm%th'. The replacement covers
            ' the whole clause, including ls_UserOnly.
            If ls_WhereClause.Contains("*") Or ls_WhereClause.Contains("?") Then
                ls_WhereClause = ls_WhereClause.Replace("%", "")
                ls_WhereClause = ls_WhereClause.Replace("*", "%")
                ls_WhereClause = ls_WhereClause.Replace("?", "_")
            End If
            ' The result page reads the SELECT and the clause from these two Session keys.
            ' Response.Redirect ends this request, so nothing after it runs.
            Session("sSQl") = sSQl
            Session("ls_criteria") = ls_WhereClause
            Response.Redirect("Wbfrm_result.aspx")
        End If
    End Sub
    ''' <summary>
    ''' Builds one OR-joined condition that looks for ValToFind in many columns of the table named
    ''' by tablewanted. A schema-only query tells it the columns and their types. matchtype must be
    ''' one of the three texts of the match boxes; otherwise a column's condition is only its name.
    ''' </summary>
    Private Function ff_FilterAll(ByVal tablewanted As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim ls_criteria As String = String.Empty
        Dim sSQL As String = String.Empty
        Dim ls_FieldCondition As String = ""
        Dim colType As Type
        ' Single quotes are doubled once here, so every condition below can put ValToFind between
        ' quotes.
        ValToFind = ValToFind.Replace("'", "''")
        ' The cases accept both the renamed table names (TimeEntry, ExpenseLog) and list keys such
        ' as Client Contact, matching what fp_FindValues passes in ls_fld1. The columns read here
        ' are the ones searched, and they need not match the SELECT shown to the user.
        Select Case tablewanted
            Case "Activity"
                sSQL = "SELECT ActivityID, ActivityDescription, "
                sSQL = sSQL + "AC_BillRate FROM Activity WHERE 1=2;"
            Case "Expense"
                sSQL = "SELECT ExpID, ExpDescription, "
                sSQL = sSQL + "ExpMarkup FROM Expense WHERE 1=2;"
            Case "Client"
                sSQL = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, "
                sSQL = sSQL + "ClientMainPhone, ClientMainFax, ClientEmail, "
                sSQL = sSQL + "ClientStreet,ClientCity,"
                sSQL = sSQL + "ClientZip FROM Client WHERE 1=2;"
            Case "ExpenseLog"
                sSQL = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                sSQL = sSQL + "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"
            Case "Project"
                sSQL = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                sSQL = sSQL + "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                sSQL = sSQL + "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"
            Case "TimeEntry"
                sSQL = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                sSQL = sSQL + "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName "
                sSQL = sSQL + "FROM TimeEntry WHERE 1=2; "
            Case "Budget"
                sSQL = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                sSQL = sSQL + "EmployeeID, Status, "
                sSQL = sSQL + "FSExpID "
                sSQL = sSQL + "FROM Budget WHERE 1=2"
            Case "Estimate"
                sSQL = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                sSQL = sSQL + "EmployeeID, Status, "
                sSQL = sSQL + "FSExpID "
                sSQL = sSQL + "FROM Budget WHERE 1=2"
            Case "Client Contact"
                sSQL = "SELECT CliConID, ClientContact.ClientID, CliConFName, "
                sSQL = sSQL + "CliConLName, CliConMI, CliConWPhone, "
                sSQL = sSQL + "CliConExt, CliConWFax, CliConEmail, "
                sSQL = sSQL + "CliConPager, CliConMobile, CliConHFax, "
                sSQL = sSQL + "CliConDept, CliConHPhone, CliConTitle,  "
                sSQL = sSQL + "CliConCompany, CliConStreet, CliConStreet2, "
                sSQL = sSQL + "CliConCity, CliConState, CliConZip, CliConCountry "
                sSQL = sSQL + "FROM ClientContact WHERE 1=2"
            Case "Employee"
                sSQL = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, "
                sSQL = sSQL + "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                sSQL = sSQL + "EmpContactPhone, EmpHPhone, EmpHFax FROM Employee WHERE 1=2"
            Case "Vendor"
                sSQL = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, "
                sSQL = sSQL + "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                sSQL = sSQL + "EmpContactPhone, EmpHPhone, EmpHFax FROM Employee WHERE 1=2"
            Case "Fee Schedule"
                sSQL = "SELECT FSID, ActivityID, "
                sSQL = sSQL + "FSBillRate, FSOTMulti, EmployeeID, "
                sSQL = sSQL + "FSDirectMulti, EGID, AGID, "
                sSQL = sSQL + "FSBRMarkup, FSCostRate, FSMinHours "
                sSQL = sSQL + "FROM FeeScheduleDetail WHERE 1=2"
            Case "Payment"
                sSQL = "SELECT PayID, Payment.ClientID, PayAmt, PayDate, PayMethod, "
                sSQL = sSQL + "PayRef, PayRetainer FROM Payment WHERE 1=2"
            Case "Transaction"
                sSQL = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID, TransactionDate, "
                sSQL = sSQL + "InvoiceDate, TransactionInvBillAmt, TransactionInvNum, "
                sSQL = sSQL + "InvRetainerAmtApplied, TransactionInvStatus, TransactionJointInv, "
                sSQL = sSQL + "TransactionManInv, TransactionPayAmtApplied, ServiceAmt, ExpAmt, "
                sSQL = sSQL + "ServiceTaxAmt, ExpTaxAmt FROM TransactionTable WHERE 1=2"
            Case "Purchase Order"
                sSQL = "SELECT PONumber, PODate, VendorID, ClientID, ProjectID, "
                sSQL = sSQL + "CliConID, ShipToAddress, ApprovedBy "
                sSQL = sSQL + " FROM PurchaseOrder WHERE 1=2"
            Case "Vendor Bill"
                sSQL = "SELECT BillNumber, BillDate, VendorID, BillDueDate, BillRef "
                sSQL = sSQL + " FROM VendorBill WHERE 1=2"
            Case "Chart of Accounts"
                sSQL = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                sSQL = sSQL + " FROM AccountList WHERE 1=2"
            Case "Personal Time Off"
                sSQL = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                sSQL = sSQL + " FROM PTORequests WHERE 1=2"
        End Select

        ' WHERE 1=2 returns no rows, so Fill only creates the columns with their names and .NET
        ' types. It reads them through the connection kept in Session("cnGlobal").
        Dim daFields As New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        Dim dtFields As DataTable
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")
        daFields.Fill(dtCmbFields)

        Dim intCountFields As Integer = dtCmbFields.Columns.Count
        Dim ls_mySearch As String = ""
        Dim ls_FilterString As String = ""
        Dim x As Integer = 0
        For I = x To intCountFields - 1
            ' For Project and Client only text and date columns are searched, plus TimeSpan
            ' columns under the SQL provider; columns of any other type are skipped. The Type
            ' objects are compared by reference, which works because each type has one Type
            ' instance.
            If UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                colType = dtCmbFields.Columns(I).DataType
                Select Case CStr(Session("gs_DataProvider")).ToUpper
                    Case "SQL"
                        If colType IsNot Type.GetType("System.TimeSpan") And colType IsNot Type.GetType("System.String") And colType IsNot Type.GetType("System.DateTime") Then
                            Continue For
                        End If
                    Case Else
                        If colType IsNot Type.GetType("System.DateTime") And colType IsNot Type.GetType("System.String") Then
                            Continue For
                        End If
                End Select
            End If
            ' Under the SQL provider, a Decimal column of the four tables named here is converted
            ' to char(20) text so LIKE can match its digits. Example:
            ' CONVERT(char(20),[AC_BillRate]) LIKE '%12%', if AC_BillRate comes back as Decimal.
            Select Case CStr(Session("gs_DataProvider")).ToUpper
                Case "SQL"
                    If UCase(tablewanted) = "TIMEENTRY" Or UCase(tablewanted) = "EXPENSELOG" Or UCase(tablewanted) = "ACTIVITY" Or UCase(tablewanted) = "EXPENSE" Then
                        colType = dtCmbFields.Columns(I).DataType
                        If colType Is Type.GetType("System.Decimal") Then
                            If Not ls_mySearch = "" Then
                                ls_mySearch = ls_mySearch & " OR "
                            End If
                            ls_FieldCondition = dtCmbFields.Columns(I).Caption
                            ls_FieldCondition = "CONVERT(char(20),[" & Trim(ls_FieldCondition) & "])"
                            Select Case matchtype
                                Case "Any Part of Field"
                                    ls_FieldCondition = ls_FieldCondition + " LIKE '%" + ValToFind + "%'"
                                Case "Whole Field"
                                    ls_FieldCondition = ls_FieldCondition + " = '" + ValToFind + "'"
                                Case "Start of Field"
                                    ls_FieldCondition = ls_FieldCondition + " LIKE '" + ValToFind + "%'"
                            End Select
                            ls_mySearch = ls_mySearch & ls_FieldCondition
                            ' The length check runs after a condition is appended. The result can
                            ' therefore pass 1149 characters by one condition before the loop
                            ' stops, and later columns are then not searched.
                            If Len(ls_mySearch) > 1149 Then Exit For
                            Continue For
                        End If
                    End If
                Case Else
            End Select
            If Not ls_mySearch = "" Then
                ls_mySearch = ls_mySearch & " OR "
            End If
            ' Every other column is compared through its caption, which for a filled column is its
            ' column name. Whole Field here uses LIKE without wildcards, where
            ' ff_MakeSQLCompatible uses =.
            ls_FieldCondition = dtCmbFields.Columns(I).Caption
            ls_FieldCondition = Trim(ls_FieldCondition) & " "
            Select Case matchtype
                Case "Any Part of Field"
                    ls_FieldCondition = ls_FieldCondition + " LIKE '%" + ValToFind + "%'"
                Case "Whole Field"
                    ls_FieldCondition = ls_FieldCondition + " LIKE '" + ValToFind + "'"
                Case "Start of Field"
                    ls_FieldCondition = ls_FieldCondition + " LIKE '" + ValToFind + "%'"
            End Select
            ' Example: Activity under another provider, ValToFind 12 and Any Part of Field give
            ' ActivityID  LIKE '%12%' OR ActivityDescription  LIKE '%12%' OR AC_BillRate  LIKE
            ' '%12%'.
            ls_mySearch = ls_mySearch & ls_FieldCondition
            'Test for more than 1150 characters
            If Len(ls_mySearch) > 1149 Then Exit For
        Next
        ' Returns an empty string when no column passed the filters above, and fp_FindValues then
        ' wraps it as "()".
        Return ls_mySearch
    End Function
    ''' <summary>
    ''' Builds the condition for the one field chosen in ddl_values, for the SQL provider only. It
    ''' uses the same schema query as ff_FilterAll to learn that column's type, so Decimal columns
    ''' get a converted or direct comparison instead of a text one.
    ''' </summary>
    Private Function ff_MakeSQLCompatible(ByVal tablewanted As String, ByVal FieldName As String, ByVal ValToFind As String, ByVal matchtype As String) As String
        Dim strName As String = String.Empty
        Dim colType As Type = Nothing
        '*********
        Dim sSQL As String = String.Empty
        Dim ls_FieldCondition As String = ""
        ' Quotes are doubled here for every condition below, including the fallback at the end.
        ValToFind = ValToFind.Replace("'", "''")
        Select Case tablewanted
            Case "Activity"
                sSQL = "SELECT ActivityID, ActivityDescription, "
                sSQL = sSQL + "AC_BillRate FROM Activity WHERE 1=2;"
            Case "Expense"
                sSQL = "SELECT ExpID, ExpDescription, "
                sSQL = sSQL + "ExpMarkup FROM Expense WHERE 1=2;"
            Case "Client"
                sSQL = "SELECT ClientID, ClientCompany, ClientFName, ClientLName, "
                sSQL = sSQL + "ClientMainPhone, ClientMainFax, ClientEmail, "
                sSQL = sSQL + "ClientStreet,ClientCity,"
                sSQL = sSQL + "ClientZip FROM Client WHERE 1=2;"
            Case "ExpenseLog"
                sSQL = "SELECT ELDate, ExpID, EmployeeID, ProjectID, ELUnits, "
                sSQL = sSQL + "ELChgAmt,ELDescription FROM ExpenseLog WHERE 1=2;"
            Case "Project"
                sSQL = "SELECT Project.ProjectID, Project.ProjectName, Project.ProjectStreet, Project.ProjectCity, "
                sSQL = sSQL + "Project.ProjectState, Project.ProjectZip, Project.ClientID, Project.EmployeeID, "
                sSQL = sSQL + "Project.FSID, Project.ProjectConAmt FROM Project WHERE 1=2;"
            Case "TimeEntry"
                sSQL = "SELECT TimeEntry.TEDate, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ActivityID,TimeEntry.TEHours, "
                sSQL = sSQL + "TimeEntry.aHours, TimeEntry.TECostRate,TimeEntry.TEBillRate, TimeEntry.TEDescription, TimeEntry.ProjectName "
                sSQL = sSQL + "FROM TimeEntry WHERE 1=2; "
            Case "Budget"
                sSQL = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                sSQL = sSQL + "EmployeeID, Status, "
                sSQL = sSQL + "FSExpID "
                sSQL = sSQL + "FROM Budget WHERE 1=2;"
            Case "Estimate"
                sSQL = "SELECT BudgetID, BudgetGroupDesc, FSID, BudgetMiscAmt, "
                sSQL = sSQL + "EmployeeID, Status, "
                sSQL = sSQL + "FSExpID "
                sSQL = sSQL + "FROM Budget WHERE 1=2;"
            Case "Client Contact"
                sSQL = "SELECT CliConID, ClientContact.ClientID, CliConFName, "
                sSQL = sSQL + "CliConLName, CliConMI, CliConWPhone, "
                sSQL = sSQL + "CliConExt, CliConWFax, CliConEmail, "
                sSQL = sSQL + "CliConPager, CliConMobile, CliConHFax, "
                sSQL = sSQL + "CliConDept, CliConHPhone, CliConTitle,  "
                sSQL = sSQL + "CliConCompany, CliConStreet, CliConStreet2, "
                sSQL = sSQL + "CliConCity, CliConState, CliConZip, CliConCountry "
                sSQL = sSQL + "FROM ClientContact WHERE 1=2;"
            Case "Employee"
                sSQL = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, "
                sSQL = sSQL + "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                sSQL = sSQL + "EmpContactPhone, EmpHPhone, EmpHFax FROM Employee WHERE 1=2;"
            Case "Vendor"
                sSQL = "SELECT EmployeeID, EmpFName, EmpLName, EmpTitle, EmpStreet, "
                sSQL = sSQL + "EmpStreet2, EmpCity, EmpState, EmpZip, EmpContact, EmpDepartment, "
                sSQL = sSQL + "EmpContactPhone, EmpHPhone, EmpHFax FROM Employee WHERE 1=2;"
            Case "Fee Schedule"
                sSQL = "SELECT FSID, ActivityID, "
                sSQL = sSQL + "FSBillRate, FSOTMulti, EmployeeID, "
                sSQL = sSQL + "FSDirectMulti, EGID, AGID, "
                sSQL = sSQL + "FSBRMarkup, FSCostRate, FSMinHours "
                sSQL = sSQL + "FROM FeeScheduleDetail WHERE 1=2;"
            Case "Payment"
                sSQL = "SELECT PayID, Payment.ClientID, PayAmt, PayDate, PayMethod, "
                sSQL = sSQL + "PayRef, PayRetainer FROM Payment WHERE 1=2;"
            Case "Transaction"
                sSQL = "SELECT TransactionID, PayID, ProjectID, ClientID, CliConID, TransactionDate, "
                sSQL = sSQL + "InvoiceDate, TransactionInvBillAmt, TransactionInvNum, "
                sSQL = sSQL + "InvRetainerAmtApplied, TransactionInvStatus, TransactionJointInv, "
                sSQL = sSQL + "TransactionManInv, TransactionPayAmtApplied, ServiceAmt, ExpAmt, "
                sSQL = sSQL + "ServiceTaxAmt, ExpTaxAmt FROM TransactionTable WHERE 1=2;"
            Case "Purchase Order"
                sSQL = "SELECT PONumber, PODate, VendorID, ClientID, ProjectID, "
                sSQL = sSQL + "CliConID, ShipToAddress, ApprovedBy "
                sSQL = sSQL + " FROM PurchaseOrder WHERE 1=2;"
            Case "Vendor Bill"
                sSQL = "SELECT BillNumber, BillDate, VendorID, BillDueDate, BillRef "
                sSQL = sSQL + " FROM VendorBill WHERE 1=2;"
            Case "Chart of Accounts"
                sSQL = "SELECT AccountID, AccountName, ParentAccountID, AccountDesc, OpenBalance "
                sSQL = sSQL + " FROM AccountList WHERE 1=2;"
            Case "Personal Time Off"
                sSQL = "SELECT DateRequested, EmployeeID, StartDate, EndDate, TotalHours, ApprovedBy "
                sSQL = sSQL + " FROM PTORequests WHERE 1=2;"
        End Select

        Dim daFields As New OleDb.OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        Dim dtFields As DataTable
        dtCmbFields = Nothing
        dtCmbFields = New DataTable("Fields")
        daFields.Fill(dtCmbFields)

        Dim intCountFields As Integer = dtCmbFields.Columns.Count
        Dim ls_mySearch As String = ""
        Dim ls_FilterString As String = ""
        Dim x As Integer = 0
        For I = x To intCountFields - 1
            ' Only the column whose caption equals FieldName gets a condition. The comparison is
            ' in upper case, after trimming the trailing space fp_FindValues adds to the field.
            ' Every other column falls through the Select with nothing added.
            Select Case UCase(dtCmbFields.Columns(I).Caption)
                Case Trim(UCase(FieldName))
                    ' A Project or Client column whose type is not String, DateTime or TimeSpan is
                    ' skipped. That leaves ls_mySearch empty, so the fallback at the end builds
                    ' the condition.
                    If UCase(tablewanted) = "PROJECT" Or UCase(tablewanted) = "CLIENT" Then
                        colType = dtCmbFields.Columns(I).DataType
                        Select Case CStr(Session("gs_DataProvider")).ToUpper
                            Case "SQL"
                                If colType IsNot Type.GetType("System.TimeSpan") And colType IsNot Type.GetType("System.String") And colType IsNot Type.GetType("System.DateTime") Then
                                    Continue For
                                End If
                            Case Else
                                If colType IsNot Type.GetType("System.DateTime") And colType IsNot Type.GetType("System.String") Then
                                    Continue For
                                End If
                        End Select
                    End If
                    Select Case CStr(Session("gs_DataProvider")).ToUpper
                        Case "SQL"
                            If UCase(tablewanted) = "TIMEENTRY" Or UCase(tablewanted) = "EXPENSELOG" Or UCase(tablewanted) = "ACTIVITY" Or UCase(tablewanted) = "EXPENSE" Then
                                colType = dtCmbFields.Columns(I).DataType
                                ' For a Decimal column of these four tables, Any Part and Start of
                                ' Field compare its char(20) text with LIKE. Whole Field compares
                                ' the column itself with a quoted value, e.g. AC_BillRate = '75'.
                                If colType Is Type.GetType("System.Decimal") Then
                                    If Not ls_mySearch = "" Then
                                        ls_mySearch = ls_mySearch & " OR "
                                    End If
                                    ls_FieldCondition = dtCmbFields.Columns(I).Caption
                                    Select Case matchtype
                                        Case "Any Part of Field"
                                            ls_FieldCondition = "CONVERT(char(20),[" & Trim(ls_FieldCondition) & "])"
                                            ls_FieldCondition = ls_FieldCondition + " LIKE '%" + ValToFind + "%'"
                                        Case "Whole Field"
                                            If colType Is Type.GetType("System.Decimal") Then
                                                ls_FieldCondition = ls_FieldCondition & " = '" & ValToFind & "'"
                                            Else
                                                ls_FieldCondition = "CONVERT(char(20),[" & Trim(ls_FieldCondition) & "])"
                                                ls_FieldCondition = ls_FieldCondition + " = '" + ValToFind + "'"
                                            End If
                                        Case "Start of Field"
                                            ls_FieldCondition = "CONVERT(char(20),[" & Trim(ls_FieldCondition) & "])"
                                            ls_FieldCondition = ls_FieldCondition + " LIKE '" + ValToFind + "%'"
                                    End Select
                                    ls_mySearch = ls_mySearch & ls_FieldCondition
                                    If Len(ls_mySearch) > 1149 Then Exit For
                                    Continue For
                                End If
                            End If
                        Case Else
                    End Select
                    If Not ls_mySearch = "" Then
                        ls_mySearch = ls_mySearch & " OR "
                    End If
                    ' colType is set only in the two blocks above. For other tables it keeps its
                    ' Nothing start value, so Whole Field writes the quoted form, e.g. PayRef =
                    ' 'A1'.
                    ls_FieldCondition = dtCmbFields.Columns(I).Caption
                    ls_FieldCondition = Trim(ls_FieldCondition) & " "
                    Select Case matchtype
                        Case "Any Part of Field"
                            ls_FieldCondition = ls_FieldCondition + " LIKE '%" + ValToFind + "%'"
                        Case "Whole Field"
                            If colType Is Type.GetType("System.Decimal") Then
                                ls_FieldCondition = ls_FieldCondition & " = " & ValToFind & ""
                            Else
                                ls_FieldCondition = ls_FieldCondition + " = '" + ValToFind + "'"
                            End If
                        Case "Start of Field"
                            ls_FieldCondition = ls_FieldCondition + " LIKE '" + ValToFind + "%'"
                    End Select
                    ls_mySearch = ls_mySearch & ls_FieldCondition
                    'Test for more than 1150 characters
                    If Len(ls_mySearch) > 1149 Then Exit For

            End Select
        Next
        ' When no column matched, the plain condition is built from FieldName. Example: if
        ' ProjectConAmt of Project is skipped for its type, Start of Field with 5 gives
        ' ProjectConAmt LIKE '5%'.
        If ls_mySearch = "" Then
            Select Case matchtype
                Case "Any Part of Field"
                    ls_mySearch = Trim(FieldName) + " LIKE '%" + ValToFind + "%'"
                Case "Whole Field"
                    ls_mySearch = Trim(FieldName) + " = '" + ValToFind + "'"
                Case "Start of Field"
                    ls_mySearch = Trim(FieldName) + " LIKE '" + ValToFind + "%'"
            End Select
        End If
        Return ls_mySearch
    End Function
    ''' <summary>
    ''' cmdClear and cmdClear2 both reset the criteria, and cmdSearch and cmdFind both run the same
    ''' search.
    ''' </summary>
    Private Sub cmdClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClear.Click
        fp_clearValues()
    End Sub

    Private Sub cmdSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSearch.Click
        fp_FindValues()
    End Sub
    'Clears search criteria values
    Private Sub fp_clearValues()
        ' Resets the five keyword boxes, match lists and criterion checkboxes. After
        ' ClearSelection a DropDownList shows its first item. The join lists chk1 to chk4,
        ' chk_optall, ddl_values and the entry list keep their state.
        txt_keyword1.Text = ""
        txt_keyword2.Text = ""
        txt_keyword3.Text = ""
        txt_keyword4.Text = ""
        txt_keyword5.Text = ""
        cmbMatch1.ClearSelection()
        cmbMatch2.ClearSelection()
        cmbMatch3.ClearSelection()
        cmbMatch4.ClearSelection()
        cmbMatch5.ClearSelection()
        ckb_1.Checked = False
        ckb_2.Checked = False
        ckb_3.Checked = False
        ckb_4.Checked = False
        ckb_5.Checked = False
    End Sub
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdFind.Click
        fp_FindValues()
    End Sub

    Private Sub cmdClear2_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClear2.Click
        fp_clearValues()
    End Sub
    ''' <summary>
    ''' Called only on the first load from Page_Load. It names the client functions CheckMe and
    ''' CheckMe_ddl for the keyword boxes and the field list, and points the help link at the find
    ''' help page.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        cmdHelp.Attributes.Add("href", "javascript:DisplayHelp('/utilities/find.htm',true)")
        txt_keyword1.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword2.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword3.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword4.Attributes.Add("onblur", "javascript:CheckMe()")
        txt_keyword5.Attributes.Add("onblur", "javascript:CheckMe()")
        ddl_values.Attributes.Add("onchange", "javascript:CheckMe_ddl()")

        lblStatus.Attributes.Add("display", "none")
        lblStatus.Visible = False

    End Sub
    ''' <summary>
    ''' Sets fixed inline CSS widths for the entry list, keyword boxes, match lists and field list.
    ''' </summary>
    Private Sub fp_ControlStyles()
        lb_DataTables.Style.Add("width", "144px")
        txt_keyword1.Style.Add("width", "175px")
        txt_keyword2.Style.Add("width", "148px")
        txt_keyword3.Style.Add("width", "148px")
        txt_keyword4.Style.Add("width", "148px")
        txt_keyword5.Style.Add("width", "148px")
        cmbMatch1.Style.Add("width", "142px")
        cmbMatch2.Style.Add("width", "142px")
        cmbMatch3.Style.Add("width", "142px")
        cmbMatch4.Style.Add("width", "142px")
        cmbMatch5.Style.Add("width", "142px")
        ddl_values.Style.Add("width", "142px")
    End Sub

    ''' <summary>
    ''' Runs on every request just before rendering. Only the first keyword box gets the
    ''' AlphaNumericOnly keypress handler.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        txt_keyword1.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
    End Sub

    ''' <summary>
    ''' Sets the giFind_Allow flags in ViewState, which fp_FillList reads. Every flag starts True
    ''' and is cleared only by a zero slot in the stored permission string. Without read permission
    ''' the request ends here.
    ''' </summary>
    Private Function fp_getUserSecurity() As Boolean
        Dim i As Short
        Dim sPermissions(19) As Byte

        ViewState("giFind_AllowRead") = True
        ViewState("giFind_AllowActivity") = True
        ViewState("giFind_AllowBudget") = True
        ViewState("giFind_AllowClient") = True
        ViewState("giFind_AllowClientContact") = True
        ViewState("giFind_AllowEmployee") = True
        ViewState("giFind_AllowExpense") = True
        ViewState("giFind_AllowExpenseLog") = True
        ViewState("giFind_AllowFS") = True
        ViewState("giFind_AllowPayment") = True
        ViewState("giFind_AllowProject") = True
        ViewState("giFind_AllowTimeEntry") = True
        ViewState("giFind_AllowTransaction") = True
        ViewState("giFind_AllowEstimate") = True
        ViewState("giFind_AllowVendor") = True
        ViewState("giFind_AllowPurchaseOrder") = True
        ViewState("giFind_AllowVendorBill") = True
        ViewState("giFind_AllowChartOfAccounts") = True
        ViewState("giFind_AllowPersonalTimeOff") = True

        ' Every slot defaults to 1, so a slot missing from the stored string, or one that cannot
        ' be read, allows access.
        For i = 0 To 19
            sPermissions(i) = CByte("1")
        Next i

        ' The returned string is read as one-character slots separated by single '|' characters.
        Dim holdStr As String = gf_GetSecuritySettings(27, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True)
        ' An empty slot between two '|' is filled with 1. Replace does not rescan its own output,
        ' so the call is repeated. Example: "0|||1" becomes "0|1||1" on the first pass and
        ' "0|1|1|1" on the second.
        holdStr = holdStr.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' The character at every even position is one slot, so "1|0|1" gives slots 1, 0 and 1. i /
        ' 2 is a Double in VB that becomes the array index; i is even, so no rounding occurs. The
        ' empty Catch drops any character CByte cannot convert and any index past 19, and the slot
        ' keeps its default.
        For i = 0 To Len(Trim(holdStr)) - 1 Step 2
            Try
                sPermissions(i / 2) = CByte(holdStr.Substring(i, 1))
            Catch
            End Try
        Next

        ' Zero slots clear flags only when security is on and the user is not SUPERVISOR in any
        ' letter case. Slot order here differs from the order in fp_FillList, e.g. slot 2 is
        ' Budget and slot 10 is Project.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If sPermissions(0) = 0 Then ViewState("giFind_AllowRead") = False
            If sPermissions(1) = 0 Then ViewState("giFind_AllowActivity") = False
            If sPermissions(2) = 0 Then ViewState("giFind_AllowBudget") = False
            If sPermissions(3) = 0 Then ViewState("giFind_AllowClient") = False
            If sPermissions(4) = 0 Then ViewState("giFind_AllowClientContact") = False
            If sPermissions(5) = 0 Then ViewState("giFind_AllowEmployee") = False
            If sPermissions(6) = 0 Then ViewState("giFind_AllowExpense") = False
            If sPermissions(7) = 0 Then ViewState("giFind_AllowExpenseLog") = False
            If sPermissions(8) = 0 Then ViewState("giFind_AllowFS") = False
            If sPermissions(9) = 0 Then ViewState("giFind_AllowPayment") = False
            If sPermissions(10) = 0 Then ViewState("giFind_AllowProject") = False
            If sPermissions(11) = 0 Then ViewState("giFind_AllowTimeEntry") = False
            If sPermissions(12) = 0 Then ViewState("giFind_AllowTransaction") = False
            If sPermissions(13) = 0 Then ViewState("giFind_AllowEstimate") = False
            If sPermissions(14) = 0 Then ViewState("giFind_AllowVendor") = False
            If sPermissions(15) = 0 Then ViewState("giFind_AllowPurchaseOrder") = False
            If sPermissions(16) = 0 Then ViewState("giFind_AllowVendorBill") = False
            If sPermissions(17) = 0 Then ViewState("giFind_AllowChartOfAccounts") = False
            If sPermissions(18) = 0 Then ViewState("giFind_AllowPersonalTimeOff") = False

        End If

        ' Without read permission the page writes the permission message and Response.End stops
        ' the request. This happens before fp_FillList runs.
        If ViewState("giFind_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

    End Function

    ''' <summary>
    ''' Tells the client-side LogoutNavigator whether the page was opened with requestedBy, by
    ''' passing true or false.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        If Session("Find_requestedBy") IsNot Nothing Then
            ' Both branches, and lnkClose_Click, register under the same type and key, so at most
            ' one of these scripts is emitted per response.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            ' Removing the key means a later close in this session passes false, unless the page
            ' is opened again with requestedBy.
            Session.Remove("Find_requestedBy")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Repeats cmdClose_Click for the link control, so any change to the close logic must be made
    ''' in both handlers.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        If Session("Find_requestedBy") IsNot Nothing Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
            Session.Remove("Find_requestedBy")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(Wbfrm_Find), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
        End If
    End Sub
End Class
End Namespace
