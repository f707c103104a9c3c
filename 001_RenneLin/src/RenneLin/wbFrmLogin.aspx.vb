Imports System.Data.OleDb
Imports System.Math
Imports System.Web

Namespace RenneLin
Partial Public Class wbFrmLogin
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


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
    ''' Page_Load runs in three stages. An optional diagnostic dump ends the response. Every request
    ''' then stores the settings-file path, sizes the controls and sends small screens to the mobile
    ''' page. On the first request only, it reads the ini settings, may redirect to the admin setup
    ''' page when the data source is not configured, and fills the company label and several
    ''' database-backed session values.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The dump runs only when the query string has Show=true, compared without regard to case,
        ' so "?Show=TRUE" and "?show=True" both trigger it while any other value falls through to
        ' the normal page.
        If Not Request.QueryString("Show") Is Nothing Then
            If (Request.QueryString("Show").ToUpper = "TRUE") Then

                Try
                    ' The identity values from the request, the worker process environment and the
                    ' page user are written straight into the response, so they can be compared
                    ' side by side in the browser.
                    Response.Write("<DIV>")
                    Response.Write("Request LogonUserIdentity VARIABLE -------------------------")
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Name: " & Request.LogonUserIdentity.Name)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity User: " & Request.LogonUserIdentity.User.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>Request LogonUserIdentity Owner: " & Request.LogonUserIdentity.Owner.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("ENVIRONMENT VARIABLE-----------------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<BR>Environment Username: " & Environment.UserName.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Environment User Domain Name: " & Environment.UserDomainName.ToString)
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("Page User Identity VARIABLE----------------------------------")
                    Response.Write("<BR>")
                    Response.Write("<br>Page User Identity Name: " & Page.User.Identity.Name.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Page User IsAuthenticated: " & Page.User.Identity.IsAuthenticated.ToString)
                    Response.Write("<BR>")
                    Response.Write("<br>Page User AuthenticationType: " & Page.User.Identity.AuthenticationType.ToString)

                    Response.Write("<DIV>")
                    Response.Write("<BR>")
                    Response.Write("<BR>")
                    Response.Write("<DIV>")
                Catch exnull As NullReferenceException
                    ' If any of the identity objects dereferenced above is Nothing, the
                    ' NullReferenceException cuts the dump short and only "Error" is added after
                    ' whatever was already written.
                    Response.Write("Error")
                Finally
                    ' Response.End in Finally means the diagnostic request never reaches the login
                    ' logic below, whether the dump succeeded or failed.
                    Response.End()
                End Try
            End If
        End If

        Dim ls_SetPath As String
        ' The settings ini file is located relative to the physical folder of this page, so it
        ' must sit in a Setting subfolder next to it.
        ls_SetPath = Server.MapPath(".") & "\Setting\BQWEBIS2010.ini"
        ' The path is stored in session on every request because every later ff_GetSettings call,
        ' here and in the click handler, reads it back from Session("gs_SettingPath").
        Session("gs_SettingPath") = ls_SetPath


        txtPW.Style.Add("width", "246px")
        txtID.Style.Add("width", "246px")
        cmdOK.Style.Add("width", "67px")

        txtMessage.Text = ""
        ' Browsers reporting a screen narrower than 241 pixels are sent to the mobile page;
        ' passing True ends this response, so nothing below runs for them.
        If Request.Browser.ScreenPixelsWidth < 241 Then
            Response.Redirect("Mobile\Default.aspx", True)
        End If
        ' All ini and database reads below happen only on the first GET, not on postbacks from the
        ' login button.
        If Not Me.IsPostBack Then

            ControlHoursChecker.gs_InitializeGlobilization()

            'ReadyToBuy link
            Me.lnkReadyToBuy.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('http://www.vendor.example/ReadyToBuy.asp','BillQuick','status=1,resizable=1'); Nwnd.focus();return false;")

            ' Version
            Dim ls_WSVersion As String = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).FileVersion
            If ls_WSVersion Is Nothing Or ls_WSVersion = "" Or ls_WSVersion = "0.0.0.0" Then
                ' try to get the webservice version number from ini file
                ls_WSVersion = ff_GetSettings("APPSETTINGS", "AppVer", Session("gs_SettingPath"))
            End If
            ls_WSVersion = "Version: " & ls_WSVersion
            Me.lblVersion.Text = ls_WSVersion
            ' The prefixed text is kept in session as well as on the label so other pages can show
            ' the same "Version: x" string.
            Session("ls_Version") = ls_WSVersion

            Session("BQAppMode") = ff_GetSettings("APPSETTINGS", "BQAPPMODE", Session("gs_SettingPath"))



            Session("NOOFAJAXRECORDS") = ff_GetSettings("APPSETTINGS", "NOOFAJAXRECORDS", Session("gs_SettingPath"))
            ' An empty NOOFAJAXRECORDS setting falls back to 29; the session entry then holds an
            ' Integer, while a configured value stays as the string read from the ini file.
            If Session("NOOFAJAXRECORDS") = "" Then
                Session("NOOFAJAXRECORDS") = 29
            End If
            Dim ls_AppPathWS As String = Request.Url.OriginalString.Substring(0, Request.Url.OriginalString.LastIndexOf("/"))
            Dim ls_URL As String = ls_AppPathWS + "/default.aspx"
            ' The admin page is told both where to send the user back to (default.aspx in the same
            ' folder) and the physical folder with backslashes turned into forward slashes, e.g.
            ' "C:\web\app" becomes "C:/web/app".
            Dim ls_URLString = "ReturnURL=" & ls_URL & "&ReturnPath=" & Server.MapPath(".").Replace("\", "/")

            Dim strAdminPage As String = ls_AppPathWS & "/Admin/frmStartupOptions.aspx?" & ls_URLString
            Session("strAdminPage") = strAdminPage
            ' An empty BQAppMode, or one containing NEW in any case, means setup is not finished,
            ' so the user goes to the admin startup page; a Nothing value skips this check
            ' entirely.
            If Not (Session("BQAppMode") Is Nothing) AndAlso (Session("BQAppMode") = "" Or CStr(Session("BQAppMode")).ToUpper.Contains("NEW")) Then
                Response.Redirect(strAdminPage, True)
            End If
            Session("gs_DataProvider") = ff_GetSettings("APPSETTINGS", "DataProvider", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            Session("DBName") = ff_GetSettings("APPSETTINGS", "DBName", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            Session("gs_InitialCatalog") = ff_GetSettings("APPSETTINGS", "InitialCatalog", System.Web.HttpContext.Current.Session("gs_SettingPath"))
            ' A JET data provider needs a DBName and a SQL provider needs an InitialCatalog; if
            ' the one matching the provider is empty, the admin page is shown instead of the login
            ' form. Any other provider value falls through to the login setup.
            If Session("DBName") = "" And Session("gs_DataProvider") = "JET" Then
                ' just redirect to admin page
                Response.Redirect(Session("strAdminPage"), True)
            ElseIf Session("gs_InitialCatalog") = "" And Session("gs_DataProvider") = "SQL" Then
                Response.Redirect(Session("strAdminPage"), True)
            Else
                ' The admin URL is JavaScript-string encoded for the inline call, and each % is
                ' then doubled as %25 because a javascript: href is URL-decoded by the browser
                ' before the script runs.
                lnkStartUpOptions.Attributes.Add("href", "javascript:OpenCustomizedPage('" & HttpUtility.JavaScriptStringEncode(strAdminPage).Replace("%", "%25") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/introduction/login.htm',true)")

                txtDisclaimer.Style.Add("width", "352px")
                txtDisclaimer.Style.Add("height", "52px")

                Session("HasCustomField1") = ff_GetSettings("APPSETTINGS", "HasCustomField1", Session("gs_SettingPath"))
                Session("LabelCustomField1") = ff_GetSettings("APPSETTINGS", "LabelCustomField1", Session("gs_SettingPath"))


                ' The disclaimer starts hidden, with its session values cleared, so that the ini
                ' setting alone decides whether it appears.
                Session("ShowDisclaimer") = "0"
                Session("DisclaimerText") = ""
                chkDisclaimer.Visible = False
                txtDisclaimer.Visible = False


                If ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", Session("gs_SettingPath")) <> "" Then
                    ' Only the exact text "True" shows the disclaimer; "true" or "1" leave it
                    ' hidden. The checkbox is reset to unchecked so cmdOK_Click forces the user to
                    ' agree again.
                    If ff_GetSettings("APPSETTINGS", "SHOWDISCLAIMER", Session("gs_SettingPath")) = "True" Then
                        chkDisclaimer.Visible = True
                        chkDisclaimer.Checked = False
                        txtDisclaimer.Visible = True
                        txtDisclaimer.Text = ff_GetSettings("APPSETTINGS", "DISCLAIMERTEXT", Session("gs_SettingPath"))
                    End If
                End If


                ' DBMode=NEW, checked without regard to case, marks a freshly created data file. A
                ' first-use hint is shown and a startup script opens the tutorial help page.
                If Not Me.Request.QueryString("DBMode") Is Nothing Then
                    If Me.Request.QueryString("DBMode").ToUpper = "NEW" Then

                        Me.lblStatus.Text = "Your data file was created successfully." &
                                        "To get started, please login in with User ID as <b>supervisor</b> and Password as <b>supervisor</b>. <BR> "
                        Me.lblStatus.Text += "It is highly recommended to view <a href=""WebiHelp/introduction/billquick_web_suite_tutorial.htm"" target=""_blank"">getting started tutorial.</a>"
                        ClientScript.RegisterClientScriptBlock(GetType(Page), "New Datafile Tutorial", "<script language=Javascript> DisplayHelp('/introduction/billquick_web_suite_tutorial.htm',true); </script>")

                    End If
                End If

                ' gets registered company name
                Try
                    ' The company, closing date and BQSTable lookups all run on
                    ' Session("cnGlobal"); gp_cnGlobal is called with True before them and with
                    ' False after them.
                    gp_cnGlobal(True)
                    Dim ls_Query As String = "SELECT CoName FROM Company;"
                    Dim ls_CoName As String = gf_ExecuteQueryScalar(ls_Query, Session("cnGlobal"))

                    ' An empty company name leaves the label blank. Otherwise the name is followed
                    ' by the data source, e.g. a JET DBName of "C:\Data\Co.mdb" gives "Name Using
                    ' (Co.mdb)", and SQL gives "Name Using (catalog) on (server)".
                    If ls_CoName = "" Then
                        lblCompany.Text = ""
                    Else
                        lblCompany.Text = ls_CoName
                        If Session("gs_DataProvider") = "JET" Then
                            ls_CoName = CStr(Session("DBName") & "")
                            If ls_CoName <> "" Then
                                If ls_CoName.LastIndexOf("\") <> -1 Then
                                    ' Keeps only the text after the last backslash, i.e. the file
                                    ' name without its folder.
                                    ls_CoName = ls_CoName.Substring(ls_CoName.LastIndexOf("\") + 1, ls_CoName.Length - ls_CoName.LastIndexOf("\") - 1)
                                End If
                            End If
                            lblCompany.Text += " Using (" & ls_CoName & ")"
                        Else
                            ls_CoName = CStr(Session("gs_InitialCatalog") & "")
                            ' The server part is appended only when a catalog name exists, and
                            ' only when Session("gs_ServerName") is itself non-empty.
                            If ls_CoName <> "" Then
                                lblCompany.Text += " Using (" & ls_CoName & ")"
                                ls_CoName = CStr(Session("gs_ServerName") & "")
                                If ls_CoName <> "" Then
                                    lblCompany.Text += " on (" & ls_CoName & ")"
                                End If
                            End If
                        End If

                    End If

                    ' Each lookup from here on has its own empty Catch, so a missing table or an
                    ' unparsable value skips just that one setting instead of aborting the whole
                    ' block.
                    Try
                        ' Get the closing date
                        Dim ls_closingDateQuery As String = "SELECT MAX(ClosingDate) FROM Company"
                        ls_CoName = gf_ExecuteQueryScalar(ls_closingDateQuery, Session("cnGlobal"))
                        If ls_CoName.Trim <> "" Then
                            ' A non-empty MAX(ClosingDate) is converted to a Date; an empty result
                            ' stores a fixed fallback date. A text that cannot convert throws and
                            ' leaves gs_ClosingDate untouched.
                            System.Web.HttpContext.Current.Session("gs_ClosingDate") = CType(ls_CoName, Date)
                        Else
                            System.Web.HttpContext.Current.Session("gs_ClosingDate") = CType("01/01/1900", Date)
                        End If
                    Catch
                    End Try
                    ' Get the DisplayExceptionMessage and put it into session
                    System.Web.HttpContext.Current.Session("DisplayExceptions") = 0
                    ' DisplayExceptions is preset to 0 just before this, so a failed or empty
                    ' lookup still leaves a defined value; a non-empty result is stored as the raw
                    ' string.
                    Try
                        Dim ls_displayErrorMessageQuery As String = "SELECT ParamValue FROM BQSTable WHERE ParamName ='DORVEDOR2009_DISPLAY_ERROR_MESSAGE';"
                        ls_CoName = gf_ExecuteQueryScalar(ls_displayErrorMessageQuery, Session("cnGlobal"))
                        If ls_CoName.Trim <> "" Then
                            System.Web.HttpContext.Current.Session("DisplayExceptions") = ls_CoName
                        End If
                    Catch
                    End Try
                    ' Get the SaveUpdateMsgAlert and put it into session. If 1 alert messages will be turned-Off
                    'DORVEDOR2009_TURN_OFF_SAVEUPDATE_MESSAGE
                    System.Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = 0
                    ' Same pattern as above: TurnOffSaveUpdateMsgAlerts defaults to 0 and is
                    ' replaced only by a non-empty ParamValue.
                    Try
                        Dim ls_displayErrorMessageQuery As String = "SELECT ParamValue FROM BQSTable WHERE ParamName ='DORVEDOR2009_TURN_OFF_SAVEUPDATE_MESSAGE';"
                        ls_CoName = gf_ExecuteQueryScalar(ls_displayErrorMessageQuery, Session("cnGlobal"))
                        If ls_CoName.Trim <> "" Then
                            System.Web.HttpContext.Current.Session("TurnOffSaveUpdateMsgAlerts") = ls_CoName
                        End If
                    Catch
                    End Try

                    Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))

                    System.Web.HttpContext.Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))


                    ' When a configuration section named ShowPatchUpdateMessage exists, the update
                    ' message is shown only if the appSettings key of that name is exactly "-1";
                    ' any other value, including a missing key, hides it. Without the section the
                    ' message is shown.
                    If System.Configuration.ConfigurationManager.GetSection("ShowPatchUpdateMessage") IsNot Nothing Then
                        ' set the value in configuration file for "ShowPatchUpdateMessage" to "0" to not show patch update content
                        If System.Configuration.ConfigurationManager.AppSettings("ShowPatchUpdateMessage") = "-1" Then
                            txtMessage.Visible = True
                        Else
                            txtMessage.Visible = False
                        End If
                    Else 'if tag is not there show updates
                        txtMessage.Visible = True
                    End If
                    gp_SetCultureSessions()
                    ' Reached only when nothing above threw; an exception skips both the culture
                    ' setup and this call and goes to gp_ExceptionHandler.
                    gp_cnGlobal(False)
                Catch ex As Exception
                    gp_ExceptionHandler(ex)
                End Try
                ' Runs even after an exception in the block above, so the update text is filled in
                ' on every first load that reaches the login form.
                txtMessage.Text = gp_GetUpdates(True)
            End If
        End If

    End Sub
    ''' <summary>
    ''' cmdOK_Click validates the form, then runs the license, web-user and password checks in that
    ''' order. Each check must pass before the next runs. A full pass loads per-user security and
    ''' settings into session and redirects to the main page. Any failure falls through to the
    ''' message display and failure logging below.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        lblStatus.Visible = True
        lblStatus.Text = ""
        txtMessage.Text = ""
        ' The user ID is checked before the disclaimer, so an empty ID reports the ID message even
        ' when the disclaimer is also unchecked.
        If txtID.Text.Trim = "" Then
            lblStatus.Text = "Status: Please enter a valid User ID."
        ElseIf chkDisclaimer.Visible = True And chkDisclaimer.Checked = False Then
            lblStatus.Text = "You have not agreed to the below mentioned terms and conditions."
        Else
            Session("gs_ClientIPAddress") = Request.UserHostName
            gp_cnGlobal(True)
            Session("ID") = Session.SessionID
            ' InStr returns 0 when SQLOLEDB is absent. So the license page is shown only for a SQL
            ' OLE DB connection string combined with a product code of REG, in any case. Both
            ' connection session values are then cleared and the response is ended.
            If Not InStr(1, Session("gs_ConnectString").ToString, "SQLOLEDB") = 0 And UCase(Session("ProdCode")) = "REG" Then
                Response.Write("<P><P><U><Center><B><FONT Face= 'Arial' color ='darkBlue' size=4 >Invalid BillQuick Web Suite Enterprise License Number</B><br><P></U><P><FONT Face= 'Arial' color ='black' size=3 >" & _
                               "You don't have a valid License for BillQuick Web Suite Enterprise version.<br>To purchase License for Enterprise version please call Fabrikam Corp.<BR> <P>Thank You!")
                Session("gs_ConnectString") = ""
                Session("cnGlobal") = Nothing
                Response.End()
                Exit Sub
            End If

            ' Security defaults to off for this login; gp_SetSecuritySessionVariables below is the
            ' only shown place that may turn it on.
            Session("gb_SecurityOn") = False

            Dim ls_EvalDaysLeft As String = ""
            Dim ls_SysMessage As String = ""
            ' ls_EvalDaysLeft and ls_SysMessage are handed to each check and read again after the
            ' nested Ifs to decide which message the user sees when a check fails.
            If gf_IsLicencedCopy(ls_EvalDaysLeft, ls_SysMessage) = True Then
                If gf_IsWebUser(txtID.Text.Trim, ls_SysMessage) = True Then
                    If gf_IsValidBQPassword(txtID.Text.Trim, txtPW.Text.Trim, ls_SysMessage) = True Then

                        gp_SetSecuritySessionVariables()
                        ' The per-user security tables are loaded only when security is on, and
                        ' always keyed by Session("gs_UserID") as set by the password check.
                        If Session("gb_SecurityOn") = True Then

                            'Get the Security Information
                            gp_GetMainSecurity(Session("gs_UserID").ToString)

                            'Show only Security enabled Reports
                            gp_GetStandardReportsSecurity(Session("gs_UserID").ToString)

                            'Get Access Control Security and User Access control:
                            gp_getOtherUserSecurity(Session("gs_UserID").ToString)

                            gf_GetSystemSettingUserSecurity(Session("gs_UserID").ToString())

                        End If

                        ' These settings, decimal format, labels and activities are loaded for
                        ' every successful password check, whether or not security is on.
                        gp_GetWebiSettings()
                        gp_SetDecFormat()
                        gp_GetCustomLabels()
                        gp_GetCustomActivities()

                        ' VB Or does not short-circuit, so the LOGON entry is always written
                        ' through gf_UserLog. Evaluation mode still lets the login through when
                        ' that call returns False.
                        If gf_UserLog(CStr(Session("gs_UserID")), "LOGON") = True _
                            Or Session("InEvalMode") = True Then


                            ' A logging failure is swallowed so it cannot stop a valid user from
                            ' reaching the main page.
                            Try
                                WriteToEventLogFile(Session("gs_UserID").ToString(),
                                                        "Login", "Logged In", Trim(Session("gs_CoName") & "") & " -- " & My.Request.PhysicalApplicationPath & " (" & Session("gs_UserID").ToString() & ")")

                            Catch ex As Exception

                            End Try

                            ' Passing True ends the response, so a successful login never reaches
                            ' the failure message and failure log below.
                            Response.Redirect("wbFrmMain.aspx", True)
                        Else
                            ' When the logon cannot be recorded, the stored message is shown and
                            ' the user ID and password in session are blanked, so later pages do
                            ' not see a half-finished login.
                            txtMessage.Text = Session("gsMessage")
                            Session("gs_UserID") = ""
                            Session("gs_UserPassword") = ""
                        End If
                    End If
                End If
            End If
            ' Any evaluation text wins over the system message: the evaluation panel replaces the
            ' status label. Otherwise the status label shows why the check chain stopped.
            If ls_EvalDaysLeft <> "" Then
                lblEvalMsg.Text = ls_EvalDaysLeft
                pnlEvalAlert.Visible = True
                lblStatus.Visible = False
            Else
                pnlEvalAlert.Visible = False
                lblStatus.Visible = True
                lblStatus.Text = ls_SysMessage
            End If

            ' Every click that passed the form checks but did not redirect records a failed login.
            ' A missing or blank session user ID is tolerated because any error here is swallowed.
            Try
                WriteToEventLogFile(Session("gs_UserID").ToString(),
                                       "Security", "Login Failed", "Some one tried to login with User ID : " & txtID.Text.Trim)
            Catch ex As Exception

            End Try
            ' The attachment and log paths are refreshed from the ini file even after a failed
            ' attempt.
            Session("LinkedFilePath") = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))

            System.Web.HttpContext.Current.Session("LogFilePath") = ff_GetSettings("APPSETTINGS", "LogPath", System.Web.HttpContext.Current.Session("gs_SettingPath"))

            Try
                ' The connection is closed without checking whether it exists or is open; any
                ' error from that is ignored.
                Session("cnGlobal").Close()
            Catch
            End Try
        End If 'txtID.Text.Trim = "" Then

    End Sub
    ''' <summary>
    ''' fp_GetCustomLabels loads every screen caption from the CustomLabel table into session. Each
    ''' entry first gets its built-in default, and then a non-empty cFieldCaption overrides it. The
    ''' Session("cnGlobal") connection must already be open, because all queries share one command
    ''' on it.
    ''' </summary>
    Public Sub fp_GetCustomLabels()
        Dim com As New OleDbCommand
        com.Connection = Session("cnGlobal")

        'Company Screen Custom Labels
        Session("CompanyCustomLabel") = "Company"
        Dim ls_Label As String
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
            ' Appending "" turns a Nothing result, i.e. no matching row, into an empty string, so
            ' the Trim test below keeps the default.
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("CompanyCustomLabel") = ls_Label
        Catch
        End Try
        ' The tax captions are looked up by their full field names, including the bracketed
        ' abbreviations, and must match the stored cFieldName exactly.
        Session("CMainExpenseTax") = "Main Expense Tax"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("CMainExpenseTax") = ls_Label
        Catch
        End Try

        Session("CMainServiceTax") = "Main Service Tax"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("CMainServiceTax") = ls_Label
        Catch
        End Try

        'Time Entry Custom Labels
        Session("TECustomLabel") = "Time Entry"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("TECustomLabel") = ls_Label
        Catch
        End Try
        ' The three time-entry flag captions follow the same default-then-override pattern, keyed
        ' Flag1 to Flag3.
        Session("TECustomLabelFlag1") = "Flag 1"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("TECustomLabelFlag1") = ls_Label
        Catch
        End Try
        Session("TECustomLabelFlag2") = "Flag 2"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("TECustomLabelFlag2") = ls_Label
        Catch
        End Try
        Session("TECustomLabelFlag3") = "Flag 3"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("TECustomLabelFlag3") = ls_Label
        Catch
        End Try

        'Vendor Custom Labels
        Session("VNDRCustonLabel") = "Vendor"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("VNDRCustonLabel") = ls_Label
        Catch
        End Try

        'Expense Log Custom Labels
        Session("ELCustomLabel") = "Expense Log"
        Try
            ' Any exception in a single lookup is swallowed, leaving that entry at its default
            ' while the remaining lookups still run.
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("ELCustomLabel") = ls_Label
        Catch ex As Exception
        End Try

        Session("gs_Project_CusLabels_0") = "Project"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("gs_Project_CusLabels_0") = ls_Label
        Catch ex As Exception
        End Try

        Session("gs_Employee_CusLabels_0") = "Employee"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("gs_Employee_CusLabels_0") = ls_Label
        Catch ex As Exception
        End Try
        'Expense Custom Label
        Session("EC_CustomLabel") = "Expense"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("EC_CustomLabel") = ls_Label
        Catch
        End Try

        'Client Custom Label
        Session("Client_CustomLabel") = "Client"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("Client_CustomLabel") = ls_Label
        Catch
        End Try

        'Client Contact Custom Label
        Session("ClientCon_CustomLabel") = "Client Contact"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("ClientCon_CustomLabel") = ls_Label
        Catch
        End Try

        Session("Activity_CustomLabel") = "Activity"
        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("Activity_CustomLabel") = ls_Label
        Catch
        End Try


        Session("Budget_CustomLabel") = "Budget"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("Budget_CustomLabel") = ls_Label
        Catch
        End Try


        Session("Estimate_CustomLabel") = "Estimate"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("Estimate_CustomLabel") = ls_Label
        Catch
        End Try

        'Purchase Order Custom Label
        Session("PurchaseOrder_CustomLabel") = "Purchase Order"

        Try
            com.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Purchase Order' AND cFieldName='CAPTION'"
            ls_Label = com.ExecuteScalar & ""
            If ls_Label.Trim <> "" Then Session("PurchaseOrder_CustomLabel") = ls_Label
        Catch
        End Try

        ' Every lookup catches its own errors, so this Dispose is always reached; the connection
        ' itself stays open for the caller.
        com.Dispose()

    End Sub

    ''' <summary>
    ''' ff_GetRegistrationKey returns "" for a blank company name; otherwise it returns three
    ''' numbers joined by dashes. Each number is derived from the character codes of the trimmed,
    ''' upper-cased name and from the product code.
    ''' </summary>
    Private Function ff_GetRegistrationKey(ByVal coname As String, ByVal pdCode As String) As String
        'Code Added on 2002.08.27 to get RegKey
        Dim k As Long
        coname = UCase$(coname)
        coname = Trim$(coname)
        k = Len(coname)
        If k = 0 Then
            ff_GetRegistrationKey = ""
        Else
            Dim countChar As String
            Dim countAsc As Long
            Dim minAsc As Long
            Dim maxAsc As Long
            Dim sumAsc As Long
            Dim n As Long
            For n = 1 To k
                ' Asc looks only at the first character of the Mid result, so each pass
                ' effectively reads character n of the name.
                countChar = Mid(coname, n, n)
                countAsc = Asc(countChar)
                If n = 1 Then
                    minAsc = countAsc
                    maxAsc = countAsc
                End If
                If minAsc > countAsc Then minAsc = countAsc
                If maxAsc < countAsc Then maxAsc = countAsc
                ' For "ab" (upper-cased to "AB"), the loop ends with a minimum of 65, a maximum of
                ' 66 and a sum of 131.
                sumAsc = sumAsc + countAsc
            Next n
            Dim m As Integer = 300
            maxAsc = maxAsc + Len(coname) = Len(coname)
            ' Continuing the "AB" example, the minimum becomes 65 + 2 = 67.
            minAsc = minAsc + Len(coname)
            Dim R2 As Long
            R2 = ((maxAsc + minAsc + m) * 12)
            Dim R3 As Long
            R3 = ((maxAsc + minAsc) * 13)
            Dim newKey As Long
            ' The middle part depends only on the character sum and the product code. For "AB",
            ' ENT gives 300*75+25+131 = 22656, and any other code gives 300*69+50+131 = 20881.
            If UCase$(pdCode) = "ENT" Then
                newKey = (m * 75) + 25 + sumAsc
            Else
                newKey = (m * 69) + 50 + sumAsc
            End If
            Dim RegKey As String
            ' Str$ leaves a leading space for positive numbers, so Trim$ is needed before the
            ' parts are joined with dashes.
            RegKey = (Trim$(Str$(newKey)))
            Dim MP As String
            MP = Trim$(Str$(R2))
            Dim wD As String
            wD = Trim$(Str$(R3))
            Dim lbRegInfo As String
            lbRegInfo = MP & "-" & RegKey & "-" & wD
            ff_GetRegistrationKey = lbRegInfo


        End If
    End Function
    ''' <summary>
    ''' fp_IsBQSecurityOn reads the SUPERVISOR group security string and treats security as on only
    ''' when its first character parses to 1. A setting starting with "1" gives True; an empty
    ''' string or a non-numeric first character gives False.
    ''' </summary>
    Private Function fp_IsBQSecurityOn() As Boolean

        Dim ls_SecuritySetting As String
        'fetch security settings for SUPERVISOR group
        ls_SecuritySetting = gf_GetSecuritySettings(0, "SUPERVISOR", Session("cnGlobal"), True)
        Dim ll_IsActive As Short
        If ls_SecuritySetting <> "" Then
            'fetch the action flag
            Try
                ' CShort throws on a non-numeric first character; the Catch maps that case to 0,
                ' i.e. security off.
                ll_IsActive = CShort(Left(ls_SecuritySetting, 1))
            Catch
                ll_IsActive = 0
            End Try
            If ll_IsActive = 1 Then
                fp_IsBQSecurityOn = True
            Else
                fp_IsBQSecurityOn = False
            End If
        Else
            fp_IsBQSecurityOn = False
        End If
    End Function
    ''' <summary>
    ''' cmdCancel_Click releases the shared session connection.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' On Error Resume Next lets the session entry be cleared even if Close fails, e.g. because
        ' the connection was already Nothing.
        On Error Resume Next
        Session("cnGlobal").Close()
        Session("cnGlobal") = Nothing
    End Sub

    ''' <summary>
    ''' fp_GetWebiSettings loads several system settings through gf_GetSettings, passing each one's
    ''' fallback value as the third argument.
    ''' </summary>
    Private Sub fp_GetWebiSettings()

        Dim ls_UserID As String = UCase(Session("gs_UserID"))
        ' The -1 argument is passed with the session to gp_GetLastInvNum before any setting is
        ' read.
        gp_GetLastInvNum(Session, -1)

        ' MAX_RECORDS falls back to whatever Session("MaximumRecords") already held.
        Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")
        Session("UseProjectCtrl") = True
        ' The stored value is converted with CBool, so "0" gives False and any non-zero number
        ' gives True. Text that is neither a number nor True/False throws, because nothing here
        ' catches it.
        Session("UseProjectCtrl") = CBool(gf_GetSettings(Session("cnGlobal"), "USE_PROJECT_CONTROL", "0", False, ""))

        'Defaults for time entries and expenses screens
        Session("gs_DefaultGENVAC") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(Session("cnGlobal"), "ACTIVITY_COMP", "GEN:COMP", False, "")
    End Sub
    ''' <summary>
    ''' fp_GetCustomActivities sets the default activity codes and the decimal-place count in
    ''' session. Each value first gets its default, and then a non-empty BQSTable ParamValue
    ''' overrides it. Session("cnGlobal") must already be open.
    ''' </summary>
    Public Sub fp_GetCustomActivities()
        Dim com As New OleDbCommand
        com.Connection = Session("cnGlobal")

        ' The activity defaults are written through HttpContext.Current.Session, which is the same
        ' session object as the page's Session property.
        System.Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = "GEN:COMP"
        Dim ls_CustomActivity As String
        Try
            com.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName = 'ACTIVITY_COMP' ;"
            ls_CustomActivity = com.ExecuteScalar & ""
            If ls_CustomActivity.Trim <> "" Then System.Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = ls_CustomActivity
        Catch
        End Try
        System.Web.HttpContext.Current.Session("gs_DefaultGENHOL") = "GEN:HOL"

        Try
            com.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_HOL';"
            ls_CustomActivity = com.ExecuteScalar & ""
            If ls_CustomActivity.Trim <> "" Then System.Web.HttpContext.Current.Session("gs_DefaultGENHOL") = ls_CustomActivity
        Catch
        End Try
        System.Web.HttpContext.Current.Session("gs_DefaultGENSICK") = "GEN:SICK"
        Try
            com.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_SICK';"
            ls_CustomActivity = com.ExecuteScalar & ""
            If ls_CustomActivity.Trim <> "" Then System.Web.HttpContext.Current.Session("gs_DefaultGENSICK") = ls_CustomActivity
        Catch
        End Try
        System.Web.HttpContext.Current.Session("gs_DefaultGENVAC") = "GEN:VAC"
        Try
            com.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='ACTIVITY_VAC';"
            ls_CustomActivity = com.ExecuteScalar & ""
            If ls_CustomActivity.Trim <> "" Then System.Web.HttpContext.Current.Session("gs_DefaultGENVAC") = ls_CustomActivity
        Catch
        End Try
        ' Two decimal places apply unless MISC_DECIMAL_PLACES holds a value CInt accepts. CInt
        ' rounds halves to even, so "2.5" gives 2, while text such as "abc" throws and keeps the
        ' default.
        Session("No_Decimals") = 2 'Default value
        Try
            com.CommandText = "SELECT ParamValue FROM BQSTable WHERE ParamName ='MISC_DECIMAL_PLACES';"
            ls_CustomActivity = com.ExecuteScalar & ""
            If ls_CustomActivity.Trim <> "" Then Session("No_Decimals") = CInt(ls_CustomActivity)
        Catch
        End Try
        ' The command is disposed here, but the connection it used stays open for the caller.
        com.Dispose()
    End Sub

    Protected Sub lnkLicense_Click(sender As Object, e As System.EventArgs) Handles lnkLicense.Click
        ' The license page is told to return to Default.aspx afterwards; the redirect with True
        ' then ends this response.
        Session("ReturnURL") = "Default.aspx"
        Response.Redirect("frmlicense.aspx", True)
    End Sub
End Class
End Namespace
