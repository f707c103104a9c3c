Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.Mail
Imports Jayrock.Json.Conversion
Imports Jayrock.Json
Imports System.Data.SqlClient
Imports System.Delegate
Imports System.Threading
Imports System.Web.UI.WebControls


Namespace RenneLin
''' <summary>
''' Shell page that hosts the top toolbar, the sub-tab strips and an embedded content frame. On the
''' first request it fills in the toolbar links, disables links the user may not open, and registers
''' one startup script calling the client functions pageLoad and pageLoadfromTabs to choose the page
''' and tab strip shown. It reads many session values filled in at login: the user ID, the shared
''' OleDb connection in cnGlobal, the custom labels and the MainSecurity_* flags. Logging out saves
''' the last visited page, closes that connection and abandons the session.
''' </summary>
Public Class wbFrmMain
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The Protected WithEvents fields are bound by ID to the server controls declared in the page
    ''' markup, so a renamed field needs the same ID in the markup; WithEvents is what lets the
    ''' Handles clauses below attach the click handlers.
    ''' </summary>
    Protected WithEvents lnkLogOut As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblUser As Global.System.Web.UI.WebControls.Label
    Protected WithEvents pnlHdrTop As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' The btn* anchors are the top-level toolbar buttons and the tab_* anchors below are their
    ''' sub-tabs; fp_ControlAttributes and fp_SetDropDownToolbarSecutity rewrite their href values
    ''' on the first request.
    ''' </summary>
    Protected WithEvents btnhome As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btntime As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnlist As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnbilling As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnmanagement As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnaccounting As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnreport As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents btnsetting As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_dashboard As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_message As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_help As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_find As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_simpletc As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_simpleel As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_timer As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_sheetview As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_expenselog As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_reviewer As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_ptorequest As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_ptoreview As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_employee As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_vendor As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_client As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_clientcontact As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_project As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_activity As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_expense As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_term As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_billingschedule As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_billingreview As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_manualinvoice As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_invoicereview As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_memorizedinvoices As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_payment As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_budget As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_estimate As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_sfs As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_efs As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_projectcontrol As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_employeecontrol As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_projectjournal As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_allocate As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_assign As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_chartofaccount As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_vendorbill As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_purchaseorder As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_receiveitem As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_rptaging As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_company As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_globalsetting As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_userpreference As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_security As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_managewebuser As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_customlabel As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_logviewer As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_password As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_changeidfeature As Global.System.Web.UI.HtmlControls.HtmlAnchor
    Protected WithEvents tab_reassignemployee As Global.System.Web.UI.HtmlControls.HtmlAnchor
    ''' <summary>
    ''' Its text is changed only by fp_CheckForMessages, and only when the unread count is above
    ''' zero; otherwise the markup text stays.
    ''' </summary>
    Protected WithEvents lnkMessages As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents f1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Page_Load sets its height to 1800 for drill-down links and to 550 for named or default
    ''' pages.
    ''' </summary>
    Protected WithEvents pnliFrame As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblMainMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblEvalMsg As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkLicense As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents lnkReadyToBuy As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlEvalAlert As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' The client script writes the current page script into this field; lnkLogOut_Click stores its
    ''' value as the user's last visited page.
    ''' </summary>
    Protected WithEvents Hidden1 As Global.System.Web.UI.WebControls.HiddenField
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Casts the request's profile to the default profile type so typed access is available on this
    ''' page.
    ''' </summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Casts the running application object to the Global.asax class type so its members can be
    ''' reached from the page.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs during page initialization; InitializeComponent has an empty body, so this handler
    ''' changes nothing at present.
    ''' </summary>
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Guards the session, sets up the toolbar on the first request only, picks the page to show
    ''' from the request keys, and refreshes the unread message count on every request.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Session("ID") is set at login; when it does not match the current session ID, the user
        ' is sent to the login page. Redirect with endResponse True stops the request, so none of
        ' the code below runs for such a user.
        If Session("ID") <> Session.SessionID Then
            ' Turns off scroll restoration so no scroll script is emitted for a response that is
            ' only a redirect.
            MaintainScrollPositionOnPostBack = False
            Response.Redirect("Default.aspx", True)
        End If

        ' Reset on every request, including postbacks, so the flag never carries over from an
        ' earlier page.
        Session("ShowOpenUnPrinted") = False

        ' Toolbar setup, banners and page selection run only on the first GET; a postback such as
        ' a link click skips them.
        If Not IsPostBack Then
            'SET CONTROL ATTRIBUTES
            Call fp_ControlAttributes()
            ' Must run after fp_ControlAttributes: both set the same href attribute (HRef maps to
            ' Attributes("href")), so the later call wins. Run the other way round, the security
            ' alerts would be overwritten by working links.
            Call fp_SetDropDownToolbarSecutity()

            ' The setting is a comma-separated list of user IDs, for example "USERA,USERB". Split
            ' does not trim, so "USERA, USERB" yields " USERB", which never matches. Array.IndexOf
            ' is case-sensitive, while the SUPERVISOR test uppercases the ID first. When the key
            ' is absent, the label is shown with whatever text the markup gives it.
            If System.Configuration.ConfigurationManager.AppSettings("ShowPatchUpdateMessageTo") IsNot Nothing Then
                Dim strusers As String = System.Configuration.ConfigurationManager.AppSettings("ShowPatchUpdateMessageTo")
                Dim users() As String = strusers.Split(",")
                ' Or, unlike OrElse, evaluates both sides, so Session("gs_UserID") must be
                ' non-null for either test to run.
                If Array.IndexOf(users, Session("gs_UserID").ToString) <> -1 Or _
                    Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                    Me.lblMainMessage.Text = ControlHoursChecker.gp_GetUpdates(True)
                    Me.lblMainMessage.Visible = True
                Else
                    Me.lblMainMessage.Visible = False
                End If
            Else
                Me.lblMainMessage.Visible = True
            End If

            lblVersion.Text = Session("ls_Version")

            ' The onclick script opens a separate browser window, and its trailing "return false"
            ' cancels the LinkButton's postback, so no server click event fires.
            lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','VelroVio','status=1,resizable=1'); Nwnd.focus();return false;")

            ' A non-empty EvalMessage shows both the alert panel and its label; an empty or
            ' missing value hides both.
            If Session("EvalMessage") <> "" Then
                lblEvalMsg.Visible = True
                pnlEvalAlert.Visible = True
                lblEvalMsg.Text = Session("EvalMessage")
            Else
                lblEvalMsg.Visible = False
                pnlEvalAlert.Visible = False
            End If

            'CHECKING SECURITY ON OR OFF
            If CType(Session("gb_SecurityOn"), Boolean) = True Then
                Session("gs_CoNameLoginInfo") = Session("gs_CoName") & "  - ( Logged User: " & Session("gs_UserID").ToString & " - [ Security ON ] ) "
            Else
                Session("gs_CoNameLoginInfo") = Session("gs_CoName") & "  - ( Logged User: " & Session("gs_UserID").ToString & " - [ Security OFF ] ) "
            End If

            ' The user name is already part of the company line, so this label is left blank.
            lblUser.Text = ""
            lblCompany.Text = Session("gs_CoNameLoginInfo")

            If Session("EvalMessage") <> "" Then
                lblEvalMsg.Visible = True
                lblEvalMsg.Text = Session("EvalMessage")
                pnlEvalAlert.Visible = True
            Else
                lblEvalMsg.Visible = False
                pnlEvalAlert.Visible = False
            End If

            'CHECKING IF COMING FROM LINKS TO CALL THE REPORT
            If Request("pageLink") <> "" Then 'DRILL DOWN LINKS
                'LOADING TILES ON THE MIDDLE
                Dim pHTab As String = "'',"
                ' JavaScriptStringEncode escapes quotes and backslashes, so request values can sit
                ' inside single-quoted script literals. For example, pageLink=Client/Client.aspx,
                ' currentTabStrip=ts_list, pageTitle=Client, currentBtn=btnlist and
                ' currentTabButton=tab_client give
                ' pageLoad('','ts_list','Client','btnlist');pageLoadfromTabs('Client/Client.aspx','ts_list','Client','tab_client').
                pHTab &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentTabStrip")) & "',"
                pHTab &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("pageTitle")) & "',"
                pHTab &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentBtn")) & "'"

                'LOADING TABS
                Dim pLink As String = "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("pageLink")) & "',"
                pLink &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentTabStrip")) & "',"
                pLink &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("pageTitle")) & "',"
                pLink &= "'" & System.Web.HttpUtility.JavaScriptStringEncode(Request("currentTabButton")) & "'"

                'FINAL
                Dim sScript As String
                sScript = "<script language='Javascript'>pageLoad(" & pHTab & ");pageLoadfromTabs(" & pLink & ");</script>"
                ' All three branches use the same type and key "SelectTabScript"; only one branch
                ' runs per request, so only one selection script is emitted.
                Me.Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", sScript)

                ' Drill-down pages get a taller frame than the 550 used for named and default
                ' pages.
                pnliFrame.Height = 1800
                ' With the "nothing" marker, fp_GetPageName reads pageName from the request
                ' itself.
                fp_GetPageName("nothing")

            ElseIf Request("pageLink") = "" And Request("pageName") <> "" Then
                pnliFrame.Height = 550
                ' fp_BuildJavaScript maps the page key to a link, a tab strip, a title and
                ' buttons, falling back to Home for unknown keys.
                Me.Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", fp_BuildJavaScript(Request("pageName")))

            ElseIf Request("pageLink") Is Nothing And Request("pageName") Is Nothing Then 'DEFAULT LINKS
                pnliFrame.Height = 550

                'SETTING THE DEFAULT PAGE
                Dim sScript As String = ""
                ' The setting key is the uppercased user ID plus a suffix, for example
                ' USERA_REMEMBER_MY_LAST_VISITED_PAGE. Its default "0" converts to False, so a
                ' user who never set the option gets the Home page.
                If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "") Then 'USER OPTION ON REMEMBER MY LAST VISITED PAGE
                    ' The stored value is a complete script fragment, saved from Hidden1 at
                    ' logout. Its default "pageLoad('Home.aspx');" is used when nothing was saved;
                    ' the fragment is only wrapped in script tags, not parsed.
                    sScript = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_MY_LAST_VISITED_PAGE", "pageLoad('Home.aspx');", False, "")
                    sScript = "<script language='Javascript'>" & sScript & "</script>"
                Else 'LOADING THE DEFAULT PAGE
                    sScript = "<script language='Javascript'>pageLoad('Home.aspx');</script>"
                End If
                Me.Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", sScript)

            End If

        End If
        ' Runs outside the first-request block, so the unread count is refreshed after every
        ' postback as well.
        fp_CheckForMessages()
    End Sub

    ''' <summary>
    ''' Counts the user's unread messages and shows the count on lnkMessages; a count of zero leaves
    ''' the link text unchanged.
    ''' </summary>
    Public Sub fp_CheckForMessages()
        'CHECKING FOR MESSAGES//////////////////////////////////////////////////////////////////////////////////
        Dim str As String = "SELECT COUNT(*) FROM MessageTable WHERE (MessageTo='" & Replace(Session("gs_UserID") & "", "'", "''") & "') AND (MessageReaded=0);"
        ' & "" turns a missing user ID into an empty string, and Replace doubles any single quote
        ' so it stays inside the SQL string literal.
        Dim strMessageCount As String = gf_ExecuteQueryScalar(str, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        ' An empty scalar result is treated as zero so that CDec does not fail. For example, a
        ' result of "3" sets the text to "You have 3 new Messages".
        If strMessageCount = "" Then strMessageCount = "0"
        If CDec(strMessageCount) > 0 Then
            lnkMessages.Text = "You have " & strMessageCount & " new Messages"
        End If
        '/////////////////////////////////////////////////////////////////////////////////////////////////////////
    End Sub

    ''' <summary>
    ''' Returns a script block that selects a page by a short case-insensitive key. For example,
    ''' "client" gives
    ''' pageLoad('Client/Client.aspx','ts_list','Client','btnlist');pageLoadfromTabs(null,'ts_list','Client','tab_client'),
    ''' while "timer" or any unknown key follows the same pattern. Keys that set pHTabChild, such as
    ''' "employee", emit only the pageLoad call. Unknown keys fall back to the Home dashboard.
    ''' </summary>
    Private Function fp_BuildJavaScript(ByVal pPageName As String) As String
        ' When True, the page opens straight from the toolbar button, so the second
        ' pageLoadfromTabs call that highlights a sub-tab is left out.
        Dim pHTabChild As Boolean = False 'WILL USED BY THE HOME AND USERS HOME TAB
        Dim pLink As String
        Dim pHTab As String
        Dim pTitle As String
        Dim pTabButton As String
        Dim pLinkTabButton As String
        ' ToLower makes the keys case-insensitive, so "Message" from lnkMessages_Click matches
        ' "message". A null argument would throw here; Page_Load calls this only with a non-empty
        ' pageName.
        Select Case pPageName.ToLower
            Case "simpletimecard"
                pLink = "TimeExpense/SimpleTE.aspx"
                pHTab = "ts_time"
                pTitle = "Simple Time Card"
                pTabButton = "btntime"
                pLinkTabButton = "tab_simpletc"
                pHTabChild = True
            Case "simpleexpenselog"
                pLink = "TimeExpense/SimpleEL.aspx"
                pHTab = "ts_time"
                pTitle = "Simple Expense Log"
                pTabButton = "btntime"
                pLinkTabButton = "tab_simpleel"
            Case "sheetview"
                pLink = "TimeExpense/TC1_AJAX.aspx"
                pHTab = "ts_time"
                pTitle = "Sheet View"
                pTabButton = "btntime"
                pLinkTabButton = "tab_sheetview"
            Case "expenselog"
                pLink = "TimeExpense/EL1.aspx"
                pHTab = "ts_time"
                pTitle = "Expense Log"
                pTabButton = "btntime"
                pLinkTabButton = "tab_expenselog"
            Case "timer"
                pLink = "TimeExpense/WbfrmTimer.aspx"
                pHTab = "ts_time"
                pTitle = "Timer"
                pTabButton = "btntime"
                pLinkTabButton = "tab_timer"
            Case "allreports"
                pLink = "WebiReports/MoreReports.aspx"
                pHTab = "ts_report"
                pTitle = "Reports"
                pTabButton = "btnreport"
                pLinkTabButton = "tab_rptaging"
                pHTabChild = True
            Case "userpreferences"
                pLink = "UserPreference.aspx"
                pHTab = "ts_setting"
                pTitle = "User Preferences"
                pTabButton = "btnsetting"
                pLinkTabButton = "tab_userpreference"
                pHTabChild = True
            Case "message"
                pLink = "Message/MessageList.aspx"
                pHTab = "ts_home"
                pTitle = "Messages"
                pTabButton = "btnhome"
                pLinkTabButton = "tab_message"

            Case "client"
                pLink = "Client/Client.aspx"
                pHTab = "ts_list"
                pTitle = "Client"
                pTabButton = "btnlist"
                pLinkTabButton = "tab_client"
            Case "project"
                pLink = "Project/Project.aspx"
                pHTab = "ts_list"
                pTitle = "Project"
                pTabButton = "btnlist"
                pLinkTabButton = "tab_project"
            Case "employee"
                pLink = "Employee/Employee.aspx"
                pHTab = "ts_list"
                pTitle = "Employee"
                pTabButton = "btnlist"
                pLinkTabButton = "tab_employee"
                pHTabChild = True
            Case "activity"
                pLink = "Activity/ActivityCodes.aspx"
                pHTab = "ts_list"
                pTitle = "Activity Codes"
                pTabButton = "btnlist"
                pLinkTabButton = "tab_activity"
            Case "expensecode"
                pLink = "Expensecode.aspx"
                pHTab = "ts_list"
                pTitle = "Expense Codes"
                pTabButton = "btnlist"
                pLinkTabButton = "tab_expense"

            Case "billingreview"
                pLink = "Billing/BR.aspx"
                pHTab = "ts_billing"
                pTitle = "Billing Review"
                pTabButton = "btnbilling"
                pLinkTabButton = "tab_billingreview"
            Case "invoicereview"
                pLink = "Billing/InvReview.aspx"
                pHTab = "ts_billing"
                pTitle = "Invoice Review"
                pTabButton = "btnbilling"
                pLinkTabButton = "tab_invoicereview"
            Case "manualinvoice"
                pLink = "Billing/ManualInvoice.aspx"
                pHTab = "ts_billing"
                pTitle = "Manual Invoice"
                pTabButton = "btnbilling"
                pLinkTabButton = "tab_manualinvoice"
            Case "payment"
                pLink = "Payments/Payment.aspx"
                pHTab = "ts_billing"
                pTitle = "Payments"
                pTabButton = "btnbilling"
                pLinkTabButton = "tab_payment"
            Case "billingschedule"
                pLink = "Billing/BillingSchedule.aspx"
                pHTab = "ts_billing"
                pTitle = "Billing Schedule"
                pTabButton = "btnbilling"
                pLinkTabButton = "tab_billingschedule"

            Case "ptorequest"
                pLink = "PTO/PTORequest.aspx"
                pHTab = "ts_time"
                pTitle = "PTO Request"
                pTabButton = "btntime"
                pLinkTabButton = "tab_ptorequest"

            Case "purchaseorder"
                pLink = "PurchaseOrder/PurchaseOrder.aspx"
                pHTab = "ts_accounting"
                ' The title comes from the session custom label so it matches the label used on
                ' the toolbar link for the same page.
                pTitle = Session("PurchaseOrder_CustomLabel")
                pTabButton = "btnaccounting"
                pLinkTabButton = "tab_purchaseorder"
            ' Any key not listed above opens the Home dashboard.
            Case Else 'DEFAULT PAGE
                pLink = "home.aspx"
                pHTab = "ts_home"
                pTitle = "Home"
                pTabButton = "btnhome"
                pLinkTabButton = "tab_dashboard"
                pHTabChild = True
        End Select

        ' Argument list for pageLoad: link, tab strip, title and toolbar button, each in single
        ' quotes.
        Dim pHTabLoader As String
        pHTabLoader = "'" & pLink & "',"
        pHTabLoader = pHTabLoader & "'" & pHTab & "',"
        pHTabLoader = pHTabLoader & "'" & pTitle & "',"
        pHTabLoader = pHTabLoader & "'" & pTabButton & "'"

        Dim pLinkTabLoader As String
        ' The link argument is the script null, so pageLoadfromTabs highlights the sub-tab without
        ' loading a second page; pageLoad has already loaded it.
        pLinkTabLoader = "null,"
        pLinkTabLoader = pLinkTabLoader & "'" & pHTab & "',"
        pLinkTabLoader = pLinkTabLoader & "'" & pTitle & "',"
        pLinkTabLoader = pLinkTabLoader & "'" & pLinkTabButton & "'"

        Dim sScript As String
        ' pHTabChild chooses between emitting the pageLoad call alone or following it with
        ' pageLoadfromTabs.
        If pHTabChild Then
            sScript = "<script language='Javascript'>pageLoad(" & pHTabLoader & ");</script>"
        Else
            sScript = "<script language='Javascript'>pageLoad(" & pHTabLoader & ");pageLoadfromTabs(" & pLinkTabLoader & ");</script>"
        End If

        fp_BuildJavaScript = sScript
    End Function

    ''' <summary>
    ''' Points the toolbar anchors at the client functions. pageLoad is used for top-level buttons
    ''' and pageLoadfromTabs for sub-tabs. Titles come from session custom labels, so renamed
    ''' entities show their custom names in the frame title.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        '**TABS//////////////////////////////////////////////////////////////////////////////////////////////////////////
        'TIME TAB
        Dim theFile As String = Request.Url.OriginalString.Substring(0, Request.Url.OriginalString.LastIndexOf("/"))
        Dim ReturnURL As String = theFile & "/default.aspx"
        ' MapPath(".") gives the page's physical folder, and its backslashes are turned into
        ' forward slashes before it is put into the query-style string.
        Dim pReturnPath As String = "ReturnURL=" & ReturnURL & "&ReturnPath=" & Server.MapPath(".").Replace("\", "/")
        Dim pParameter As String = "Admin/frmStartupOptions.aspx?" & pReturnPath
        ' Each sub-tab link passes the page, its strip, a title and its own anchor ID, so the
        ' client can highlight that sub-tab.
        tab_expenselog.Attributes.Add("href", "javascript:pageLoadfromTabs('TimeExpense/EL1.aspx','ts_time','" & Session("ELCustomLabel") & "','tab_expenselog')")


        'LIST TAB
        btnlist.Attributes.Add("href", "javascript:pageLoad('Employee/Employee.aspx','ts_list','" & Session("gs_Employee_CusLabels_0") & "','btnlist')")
        tab_employee.Attributes.Add("href", "javascript:pageLoadfromTabs('Employee/Employee.aspx','ts_list','" & Session("gs_Employee_CusLabels_0") & "','tab_employee')")
        tab_client.Attributes.Add("href", "javascript:pageLoadfromTabs('Client/Client.aspx','ts_list','" & Session("Client_CustomLabel") & "','tab_client')")
        tab_vendor.Attributes.Add("href", "javascript:pageLoadfromTabs('Vendor/Vendor.aspx','ts_list','" & Session("VNDRCustonLabel") & "','tab_vendor')")
        tab_clientcontact.Attributes.Add("href", "javascript:pageLoadfromTabs('Client/ClientContact.aspx','ts_list','" & Session("ClientCon_CustomLabel") & "','tab_clientcontact')")
        tab_project.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/Project.aspx','ts_list','" & Session("gs_Project_CusLabels_0") & "','tab_project')")
        tab_activity.Attributes.Add("href", "javascript:pageLoadfromTabs('Activity/ActivityCodes.aspx','ts_list','" & Session("Activity_CustomLabel") & "','tab_activity')")
        tab_expense.Attributes.Add("href", "javascript:pageLoadfromTabs('Expensecode.aspx','ts_list','" & Session("EC_CustomLabel") & "','tab_expense')")

        'MANAGEMENT TAB
        btnmanagement.Attributes.Add("href", "javascript:pageLoad('Budget/Budget.aspx','ts_management','" & Session("Budget_CustomLabel") & "','btnmanagement')")
        tab_budget.Attributes.Add("href", "javascript:pageLoadfromTabs('Budget/Budget.aspx','ts_management','" & Session("Budget_CustomLabel") & "','tab_budget')")
        tab_estimate.Attributes.Add("href", "javascript:pageLoadfromTabs('Estimate/Estimate.aspx','ts_management','" & Session("Estimate_CustomLabel") & "','tab_estimate')")
        ' Project Control and Employee Control share one page; the pSViewBY value pPC or pEC
        ' chooses the view, and " Control" is appended to the custom label for the title.
        tab_projectcontrol.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectControl.aspx?pSViewBY=pPC','ts_management','" & Session("gs_Project_CusLabels_0") & " Control','tab_projectcontrol')")
        tab_employeecontrol.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectControl.aspx?pSViewBY=pEC','ts_management','" & Session("gs_Employee_CusLabels_0") & " Control','tab_employeecontrol')")
        tab_projectjournal.Attributes.Add("href", "javascript:pageLoadfromTabs('Project/ProjectJournal.aspx','ts_management','" & Session("gs_Project_CusLabels_0") & " Journal','tab_projectjournal')")


        'ACCOUNTING TAB
        tab_vendorbill.Attributes.Add("href", "javascript:pageLoadfromTabs('VendorBills/frmVendorBills.aspx','ts_accounting','" & Session("VNDRCustonLabel") & " Bills','tab_vendorbill')")
        tab_purchaseorder.Attributes.Add("href", "javascript:pageLoadfromTabs('PurchaseOrder/PurchaseOrder.aspx','ts_accounting','" & Session("PurchaseOrder_CustomLabel") & "','tab_purchaseorder')")

        'SETTINGS TAB
        tab_company.Attributes.Add("href", "javascript:pageLoadfromTabs('frmComp.aspx','ts_setting','" & Session("CompanyCustomLabel") & "','tab_company')")
        '//////////////////////////////////////////////////////////////////////////////////////////////////////////////////
    End Sub

    ''' <summary>
    ''' Resolves a page name. The "nothing" marker reads pageName from the request; any other
    ''' argument is used as given, with an empty string becoming "Home". The result is kept only in
    ''' a local variable.
    ''' </summary>
    Private Sub fp_GetPageName(Optional ByVal pFlagedPageName As String = "nothing")
        Dim pPageName As String = ""
        If pFlagedPageName = "nothing" Then
            pPageName = Request("pageName")
        Else
            pPageName = IIf(pFlagedPageName = "", "Home", pFlagedPageName)
        End If
    End Sub

    ''' <summary>
    ''' Ends the user's session. The steps are ordered: session values and the shared connection are
    ''' used before they are closed or cleared, and the redirect comes last.
    ''' </summary>
    Private Sub fp_LogoutWebi()
        ' With On Error Resume Next, a failing step is skipped, so a database or file error still
        ' ends in the session being abandoned.
        On Error Resume Next

        Dim pCommand As String
        gf_UserLog(Session("gs_UserID"), "LOGOFF")

        ' Time and expense rows marked 'L' that have no billing review ID (BRID) go back to 'N'.
        ' Rows already tied to a BRID keep their status. The flag is cleared so the reset is not
        ' repeated.
        If Session("ResetTEEL") = True Then 'RESET ALL LOCKED TIMES AND EXPENCES
            pCommand = "UPDATE TimeEntry SET TEBillStatus = 'N' "
            pCommand = pCommand & "WHERE ((TEBillStatus = 'L') AND (BRID IS NULL));"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), pCommand)

            pCommand = "UPDATE ExpenseLog SET ELBilled = 'N' "
            pCommand = pCommand & "WHERE ((ELBilled = 'L') AND (BRID IS NULL));"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), pCommand)

            Session("ResetTEEL") = False
        End If

        ' The connection is closed only after the updates above, which use it.
        If CType(Session("cnGlobal"), OleDb.OleDbConnection) IsNot Nothing Then
            If CType(Session("cnGlobal"), OleDb.OleDbConnection).State = ConnectionState.Open Then
                CType(Session("cnGlobal"), OleDb.OleDbConnection).Close()
            End If
        End If

        ' Removes the user's export folder and all its contents. Directory.Exists returns False
        ' for a null path, so a session without ExportFolder skips the delete.
        If System.IO.Directory.Exists(Session("ExportFolder")) = True Then
            System.IO.Directory.Delete(Session("ExportFolder"), True)
        End If

        'Logging System Logout--------------------------------------------------------------------
        WriteToEventLogFile(Session("gs_UserID").ToString, "Login", "Logged Out", Trim(Session("gs_CoName") & "") & " -- " & Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString & ")")
        '-----------------------------------------------------------------------------------------

        'SESSION ABANDONMENT
        Session.Clear()
        ' Clear empties the values at once, while Abandon ends the session at the end of the
        ' request; the login page then starts with a new session.
        Session.Abandon()
        MaintainScrollPositionOnPostBack = False
        Response.Redirect("Default.aspx", True)
    End Sub

    ''' <summary>
    ''' Stores this page as the return target before handing control to the license page.
    ''' </summary>
    Protected Sub lnkLicense_Click(sender As Object, e As EventArgs) Handles lnkLicense.Click
        Session("ReturnURL") = "wbFrmMain.aspx"
        Response.Redirect("frmlicense.aspx", True)
    End Sub

    ''' <summary>
    ''' When security is on and the user is not SUPERVISOR (compared in uppercase), each denied
    ''' sub-tab's href is replaced with a showSecurityAlert call. Within each group, HasSub records
    ''' whether any sub-tab is allowed, and if none is, the group's toolbar button shows the alert
    ''' too. For example, if the TC, EL, TIMER, Reviewer and PTO flags are all False, btntime alerts
    ''' "Time". A flag never set compares equal to False, so it counts as denied. Outside this
    ''' condition, the links keep the targets set by fp_ControlAttributes.
    ''' </summary>
    Private Sub fp_SetDropDownToolbarSecutity()
        Dim HasSub As Boolean
        'IF SECURITY STILL ON AND USER NOT SUPERVISOR
        If System.Web.HttpContext.Current.Session("gb_SecurityOn") = True And System.Web.HttpContext.Current.Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            'TIME
            If System.Web.HttpContext.Current.Session("MainSecurity_TC") = False Then
                tab_simpletc.HRef = "javascript:showSecurityAlert('Simple Time Card')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_EL") = False Then
                tab_simpleel.HRef = "javascript:showSecurityAlert('Simple Expense Log')"
            Else
                HasSub = True
            End If
            ' MainSecurity_TC gates Simple Time Card, Sheet View and this check, so one flag
            ' allows all three.
            If System.Web.HttpContext.Current.Session("MainSecurity_TC") = False Then
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_TIMER") = False Then
                tab_timer.HRef = "javascript:showSecurityAlert('Timer')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_TC") = False Then
                tab_sheetview.HRef = "javascript:showSecurityAlert('Sheet View')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_EL") = False Then
                tab_expenselog.HRef = "javascript:showSecurityAlert('" & Session("ELCustomLabel") & "')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_Reviewer") = False Then
                tab_reviewer.HRef = "javascript:showSecurityAlert('Reviewer')"
            Else
                HasSub = True
            End If
            'PTO
            If System.Web.HttpContext.Current.Session("MainSecurity_PTO") = False Then
                tab_ptorequest.HRef = "javascript:showSecurityAlert('PTO Request')"
            Else
                HasSub = True
            End If
            'PTO
            If System.Web.HttpContext.Current.Session("MainSecurity_PTO") = False Then
                tab_ptoreview.HRef = "javascript:showSecurityAlert('PTO Review')"
            Else
                HasSub = True
            End If
            If HasSub = False Then btntime.HRef = "Javascript:showSecurityAlert('Time')"

            'LISTS
            HasSub = False
            If System.Web.HttpContext.Current.Session("MainSecurity_EMPLOYEE") = False Then
                tab_employee.HRef = "javascript:showSecurityAlert('" & Session("gs_Employee_CusLabels_0") & "')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_Vendor") = False Then
                tab_vendor.HRef = "javascript:showSecurityAlert('" & Session("VNDRCustonLabel") & "')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_AC") = False Then
                tab_activity.HRef = "javascript:showSecurityAlert('" & Session("Activity_CustomLabel") & "')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_EC") = False Then
                tab_expense.HRef = "javascript:showSecurityAlert('" & Session("EC_CustomLabel") & "')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_CLIENT") = False Then
                tab_client.HRef = "javascript:showSecurityAlert('" & Session("Client_CustomLabel") & "')"
            Else
                HasSub = True
            End If
            ' Client Contact uses the same CLIENT flag as Client.
            If System.Web.HttpContext.Current.Session("MainSecurity_CLIENT") = False Then
                tab_clientcontact.HRef = "javascript:showSecurityAlert('" & Session("Client_CustomLabel") & " Contact')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_PROJECT") = False Then
                tab_project.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & "')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_Terms") = False Then
                tab_term.HRef = "javascript:showSecurityAlert('Terms')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_Message") = False Then
                tab_message.HRef = "javascript:showSecurityAlert('Message')"
            Else
                HasSub = True
            End If
            If HasSub = False Then btnlist.HRef = "Javascript:showSecurityAlert('Lists')"

            'BILING
            HasSub = False
            If System.Web.HttpContext.Current.Session("MainSecurity_BR") = False Then
                tab_billingreview.HRef = "javascript:showSecurityAlert('Billing Review')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_IR") = False Then
                tab_invoicereview.HRef = "javascript:showSecurityAlert('Invoice Review')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_MI") = False Then
                tab_manualinvoice.HRef = "javascript:showSecurityAlert('Manual Review')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_BillingSchedule") = False Then
                tab_billingschedule.HRef = "javascript:showSecurityAlert('Billing Schedule')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_PAYMENT") = False Then
                tab_payment.HRef = "javascript:showSecurityAlert('Payment')"
            Else
                HasSub = True
            End If
            If HasSub = False Then btnbilling.HRef = "Javascript:showSecurityAlert('Billing')"

            'MANAGEMENT
            HasSub = False
            If System.Web.HttpContext.Current.Session("MainSecurity_PROJECTCONTROL") = False Then
                tab_projectcontrol.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & " Control')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_PROJECTJOURNAL") = False Then
                tab_projectjournal.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & " Journal')"
            Else
                HasSub = True
            End If
            ' The Project flag is checked again here, so an allowed Project tab also counts toward
            ' the Management button.
            If System.Web.HttpContext.Current.Session("MainSecurity_PROJECT") = False Then
                tab_project.HRef = "javascript:showSecurityAlert('" & Session("gs_Project_CusLabels_0") & "')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_SFS") = False Then
                tab_sfs.HRef = "javascript:showSecurityAlert('Service Fee')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_EFS") = False Then
                tab_efs.HRef = "javascript:showSecurityAlert('Expense Fee')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_BUDGET") = False Then
                tab_budget.HRef = "javascript:showSecurityAlert('" & Session("Budget_CustomLabel") & "')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_ESTIMATE") = False Then
                tab_estimate.HRef = "javascript:showSecurityAlert('" & Session("Estimate_CustomLabel") & "')"
            Else
                HasSub = True
            End If

            If HasSub = False Then btnmanagement.HRef = "Javascript:showSecurityAlert('Management')"

            'ACCOUNTING
            HasSub = False
            If System.Web.HttpContext.Current.Session("MainSecurity_CHARTOFACCOUNTS") = False Then
                tab_chartofaccount.HRef = "javascript:showSecurityAlert('Chart of Accounts')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_PurchaseOrder") = False Then
                tab_purchaseorder.HRef = "javascript:showSecurityAlert('" & Session("PurchaseOrder_CustomLabel") & "')"
            Else
                HasSub = True
            End If
            If System.Web.HttpContext.Current.Session("MainSecurity_ReceiveItems") = False Then
                tab_receiveitem.HRef = "javascript:showSecurityAlert('Receive Items')"
            Else
                HasSub = True
            End If

            If System.Web.HttpContext.Current.Session("MainSecurity_VendorBill") = False Then
                tab_vendorbill.HRef = "javascript:showSecurityAlert('" & Session("VNDRCustonLabel") & " Bills')"
            Else
                HasSub = True
            End If
            If HasSub = False Then btnaccounting.HRef = "Javascript:showSecurityAlert('Accounting')"

            'REPORTS
            HasSub = False
            If System.Web.HttpContext.Current.Session("MainSecurity_MOREREPORTS") = False Then
                tab_rptaging.HRef = "javascript:showSecurityAlert('Reports')"
            Else
                HasSub = True
            End If
            If Not HasSub Then btnreport.HRef = "Javascript:showSecurityAlert('Reports')"

            'SETTINGS
            HasSub = False
            ' Single-line If ... Else forms: the Else part sets HasSub only when that flag is
            ' allowed.
            If System.Web.HttpContext.Current.Session("MainSecurity_SYS_SETTINGS") = False Then tab_globalsetting.HRef = "javascript:showSecurityAlert('Global Settings')" Else HasSub = True
            If System.Web.HttpContext.Current.Session("MainSecurity_USER_SETTINGS") = False Then tab_userpreference.HRef = "javascript:showSecurityAlert('User Preferences')" Else HasSub = True
            If System.Web.HttpContext.Current.Session("MainSecurity_SECURITY") = False Then tab_security.HRef = "javascript:showSecurityAlert('Security')" Else HasSub = True
            If System.Web.HttpContext.Current.Session("MainSecurity_CL") = False Then tab_customlabel.HRef = "javascript:showSecurityAlert('Custom Labels')" Else HasSub = True
            If System.Web.HttpContext.Current.Session("MainSecurity_COMPANY") = False Then tab_company.HRef = "javascript:showSecurityAlert('Company')" Else HasSub = True
            If System.Web.HttpContext.Current.Session("MainSecurity_LOGVIEWER") = False Then tab_logviewer.HRef = "javascript:showSecurityAlert('Log Viewer')" Else HasSub = True
            ' Inside this block the uppercased user ID is never SUPERVISOR, so the raw ID never
            ' equals it either; Manage Web Users is therefore always replaced with the alert here.
            If Session("gs_UserID") <> "SUPERVISOR" Then tab_managewebuser.HRef = "javascript:showSecurityAlert('Manage Web Users')"
            If HasSub = False Then btnsetting.HRef = "Javascript:showSecurityAlert('Settings')"

            'FIND
            HasSub = False
            If System.Web.HttpContext.Current.Session("MainSecurity_Find") = False Then
                tab_find.HRef = "javascript:showSecurityAlert('Find')"
            Else
                HasSub = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens a report file from the Reports folder. gp_PrintReportNET prepares it and returns an
    ''' empty string on success; the page then opens Report_View.aspx in a popup window. A non-empty
    ''' return is shown as an alert instead. pFilterString, when given, becomes the report title.
    ''' </summary>
    Public Sub fp_OpenReport(ByVal ReportName As String, Optional ByVal pFilterString As String = "")
        Dim myReportTitle As String = "" 'REPORTS & FILTERS PRAMETERS
        Dim ViewByCustLabel As Boolean = True
        Dim pVirtualPath As String = Server.MapPath("Reports\" & ReportName)
        If pFilterString <> "" Then myReportTitle = pFilterString

        'SETTING THE PAGE NAME
        Dim pPageName As String = ReportName.Substring(ReportName.LastIndexOf("\") + 1, ReportName.IndexOf(".") - ReportName.LastIndexOf("\") - 1)
        pPageName = pPageName.Replace(" ", "")
        pPageName = pPageName.Replace("(", "")
        pPageName = pPageName.Replace(")", "")

        'ADDITIONAL PARAMETERS
        Dim myFieldNames(0) As String 'FIELD NAME
        Dim myFieldValues(0) As String 'FIELD VALUE

        'GETTING THE REPORT
        Dim pPath As String = "WebiReports/Report_View.aspx"
        'PRINT REPORT
        Dim pCrystalFormula As String = mdlReports.gp_PrintReportNET("PV", pVirtualPath, myReportTitle, 0, myFieldNames, myFieldValues, "", ViewByCustLabel, "", False, Nothing)

        ' RegisterClientScriptBlock places the script near the top of the form, so the alert or
        ' popup runs as the page renders.
        If pCrystalFormula <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(wbFrmMain), "Alert Message", "<script language=Javascript> alert('" & pCrystalFormula & "' ); </script>")
        Else
            ' The cleaned report name is the window name, so opening the same report again reuses
            ' its window instead of opening another.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(wbFrmMain), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & pPath & "','" & pPageName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        End If
    End Sub

    ''' <summary>
    ''' Saves the user's last page, then logs out. The save must come first because fp_LogoutWebi
    ''' closes the shared connection and clears the session it depends on.
    ''' </summary>
    Protected Sub lnkLogOut_Click(sender As Object, e As EventArgs) Handles lnkLogOut.Click

        If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_REMEMBER_MY_LAST_VISITED_PAGE", "0", False, "") Then 'SAVING USER PREFERENCE
            ' Hidden1 holds the script fragment written by the client. On the next login,
            ' Page_Load wraps this stored value in script tags and runs it to reopen the same
            ' page.
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), Session("gs_UserID").ToString.ToUpper & "_MY_LAST_VISITED_PAGE", Hidden1.Value, False, "")
        End If

        fp_LogoutWebi() 'LOGGING OUT FROM WEBI
    End Sub

    'MESSAGES-----------------------------------------------------------------------------------------------
    Protected Sub lnkMessages_Click(sender As Object, e As EventArgs) Handles lnkMessages.Click
        ' Reloads this page with pageName=Message. Page_Load then uses fp_BuildJavaScript, which
        ' maps "message" to the message list under the Home strip.
        Response.Redirect("wbFrmMain.aspx?pageName=Message")
    End Sub
End Class
End Namespace
