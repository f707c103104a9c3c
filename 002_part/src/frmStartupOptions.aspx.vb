Option Explicit On

Imports System
Imports System.Collections
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.IO
Imports RenneLin

''' <summary>
''' Page where the user picks whether to open an existing company data file, create a new one or use
''' the bundled sample file, and which data provider to use. The first load records the caller's
''' return URL and folder in session, prepares the settings ini file and its stored date entry, and
''' shows the version. The OK button then either redirects to frmNewdatabase or opens the sample
''' file in place.
''' </summary>
Public Class frmStartupOptions
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents Hyperlink1 As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblVersion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblCaption As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lnkHelp As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdHelp As Global.System.Web.UI.WebControls.ImageButton
    Protected WithEvents Panel3 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents radCompanyFileOptions As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents radStandard As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radSQL As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents radMSDE As Global.System.Web.UI.WebControls.RadioButton
    Protected WithEvents Panel1 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents cmdOK As Global.System.Web.UI.WebControls.Button
    Protected WithEvents cmdCancel As Global.System.Web.UI.WebControls.Button
    Protected WithEvents Panel2 As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents pnlLogin As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.System.Web.HttpApplication
        Get
            Return CType(Context.ApplicationInstance, Global.System.Web.HttpApplication)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The flag is reset to "false" on every request and only set back to "true" on the
        ' initial, non-postback load.
        Session("isFirstTime") = "false"
        If Not IsPostBack Then
            Session("isFirstTime") = "true"

            Dim strVersion As String

            strVersion = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).FileVersion

            ' Cancel navigates entirely in the browser and returns false, so no postback occurs
            ' and none of the server handlers run.
            cmdCancel.OnClientClick = "window.location='../wbFrmMain.aspx'; return false;"

            ' The help link and the help image call the same client function and return false,
            ' which stops the click from posting back.
            lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/introduction/billquick_web_suite_admin_options.htm',false);return false;")
            cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/introduction/billquick_web_suite_admin_options.htm',false);return false;")

            ' Any query parameter at all triggers this block, and ReturnURL and ReturnPath are
            ' then read with ToString, so both must be present whenever the page is called with a
            ' query string.
            If Request.QueryString.Count > 0 Then
                Dim strReturnURL As String
                Dim strPath As String
                strReturnURL = Request.QueryString("ReturnURL").ToString()
                ' The return URL is a page of this site: one on another host is not kept, so no redirect goes there.
                Dim lReturnUri As Uri = Nothing
                If Not (Uri.TryCreate(Request.Url, strReturnURL, lReturnUri) AndAlso lReturnUri.Authority = Request.Url.Authority) Then strReturnURL = ""
                strPath = Request.QueryString("ReturnPath").ToString()
                ' The return path is the calling page's folder: one outside this site's folder gives way to the site's folder.
                If Not (Path.GetFullPath(Path.Combine(Request.PhysicalApplicationPath, strPath.Replace("\"c, Path.DirectorySeparatorChar))) & Path.DirectorySeparatorChar).StartsWith(Request.PhysicalApplicationPath, StringComparison.OrdinalIgnoreCase) Then strPath = Request.PhysicalApplicationPath.TrimEnd("\"c, "/"c)
                ' The stored return URL is read again by fp_OpenSampleDatafile to choose where to
                ' redirect. The path's forward slashes become backslashes so the ini path built
                ' below is consistent.
                Session("strRequestReturnURL") = strReturnURL
                Session("strRequestReturnPath") = strPath.Replace("/", "\")

                ' The settings path is set once per session, so a later ReturnPath does not move
                ' it. For example, a return path of C:\site gives C:\site\Setting\ followed by the
                ' ini file name.
                If Session("gs_SettingPath") Is Nothing Then
                    Session("gs_SettingPath") = CType(Session("strRequestReturnPath"), String) & "\Setting\" + "BQWEBIS2010.ini"
                End If
                Dim di As DirectoryInfo
                ' The permission helper takes the ini path wrapped as a DirectoryInfo. Any failure
                ' is swallowed so the page still loads when permissions cannot be applied.
                Try
                    di = New System.IO.DirectoryInfo(CType(Session("gs_SettingPath"), String))
                    ControlHoursChecker.gp_ApplyFolderPermission(di)
                Catch ex As Exception

                End Try


                Dim ls_Try As String
                Dim ldtmTmp As DateTime
                ' BQAPPMODE marks whether the settings have been initialised. DataMode holds a
                ' date that is stored encrypted.
                ls_Try = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "BQAPPMODE", CType(Session("gs_SettingPath"), String))
                Dim lABC As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "DataMode", CType(Session("gs_SettingPath"), String))

                ' On an uninitialised file, a missing date is written as today plus 30 days, while
                ' an existing one is overwritten with yesterday. Both paths then write
                ' BQAPPMODE=Exists, so this branch is not taken again for the same file.
                If ls_Try = "" Or ls_Try.ToUpper.Contains("NEW") Then
                    ldtmTmp = Now
                    If (lABC = "") Then
                        ldtmTmp = ldtmTmp.AddDays(30)
                    Else
                        ldtmTmp = ldtmTmp.AddDays(-1)
                    End If
                    TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataMode", ControlHoursChecker.DoEncrypt(ldtmTmp.ToShortDateString), Session("gs_SettingPath"))
                    TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))

                Else

                    ' An existing date is decrypted and parsed with the current culture. If it
                    ' lies more than 31 days ahead (for example 40 days, since DateDiff gives 40 >
                    ' 31), it is reset to yesterday; 31 days ahead is kept. A date that fails to
                    ' decrypt or parse is also reset to yesterday.
                    Try
                        ldtmTmp = CDate(ControlHoursChecker.DoDecrypt(lABC))
                        If DateDiff(DateInterval.Day, Now, ldtmTmp) > 30 + 1 Then
                            ldtmTmp = Now
                            ldtmTmp = ldtmTmp.AddDays(-1)
                            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataMode", ControlHoursChecker.DoEncrypt(ldtmTmp.ToShortDateString), Session("gs_SettingPath"))
                            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                        End If
                    Catch ex As Exception
                        ldtmTmp = Now
                        ldtmTmp = ldtmTmp.AddDays(-1)
                        TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataMode", ControlHoursChecker.DoEncrypt(ldtmTmp.ToShortDateString), Session("gs_SettingPath"))
                        TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
                    End Try
                End If
                ' Comparing Nothing with "" is True in VB, so a null file version also takes the
                ' fallback. The "Version: " prefix is added once and shared by the label and the
                ' session.
                If strVersion Is Nothing Or strVersion = "" Or strVersion = "0.0.0.0" Then
                    strVersion = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "AppVer", CType(Session("gs_SettingPath"), String))
                End If
                strVersion = "Version: " + strVersion
                lblVersion.Text = strVersion
                Session("ls_Version") = strVersion


                ' OpenAs selects a list item: NEW selects item 1, OPEN item 0 and SAMPLE item 2,
                ' and any other value also selects item 1. SAMPLE also disables the MSDE and SQL
                ' choices, just as the selection-changed handler does.
                If Request.QueryString("OpenAs") IsNot Nothing Then
                    Dim strOpenAs As String
                    strOpenAs = Request.QueryString("OpenAs").ToString()
                    Session("OpenAs") = strOpenAs.ToString().ToUpper()
                    Select Case Session("OpenAs").ToString().ToUpper()
                        Case "NEW"
                            radCompanyFileOptions.Items(1).Selected = True
                        Case "OPEN"
                            radCompanyFileOptions.Items(0).Selected = True
                        Case "SAMPLE"
                            radCompanyFileOptions.Items(2).Selected = True
                            radMSDE.Enabled = False
                            radSQL.Enabled = False
                        Case Else
                            radCompanyFileOptions.Items(1).Selected = True
                    End Select
                End If


                ' When called from global settings, the provider radios are preset from
                ' DataProviderType and cmdOK_Click runs at once, so the user sees no choice. A
                ' DataProviderType other than JET or SQL leaves the radios as they were. The
                ' routing still depends on the list item selected from OpenAs.
                If Request.QueryString("CalledFromGlobalSetting") IsNot Nothing Then
                    Dim strCalledFromGlobalSetting As String
                    strCalledFromGlobalSetting = Request.QueryString("CalledFromGlobalSetting").ToString()
                    If strCalledFromGlobalSetting.ToUpper() = "TRUE" Then
                        If Request.QueryString("DataProviderType") = "JET" Then
                            radStandard.Checked = True
                            radSQL.Checked = False
                        ElseIf Request.QueryString("DataProviderType") = "SQL" Then
                            radSQL.Checked = True
                            radStandard.Checked = False
                        End If

                        cmdOK_Click(Nothing, Nothing)
                    End If

                End If

            End If


        End If

    End Sub

    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click


        ' The provider defaults to JET. When several radios are checked, the first checked one in
        ' the order Standard, MSDE, SQL wins.
        Dim strSelectedDataProvider As String = "JET"
        If (radStandard.Checked = True) Then
            strSelectedDataProvider = "JET"
        ElseIf (radMSDE.Checked = True) Then
            strSelectedDataProvider = "MSDE"
        ElseIf (radSQL.Checked = True) Then
            strSelectedDataProvider = "SQL"
        End If
        ' The selected list value is matched against 0, 1 and 2. Open and new end the request with
        ' a redirect that carries the mode and provider, while the sample case is handled on this
        ' page.
        Select Case radCompanyFileOptions.SelectedValue
            Case 0
                Response.Redirect("frmNewdatabase.aspx?Mode=Open&DataProviderType=" + strSelectedDataProvider, True)

            Case 1
                Response.Redirect("frmNewdatabase.aspx?Mode=New&DataProviderType=" + strSelectedDataProvider, True)

            Case 2
                fp_OpenSampleDatafile()
        End Select

    End Sub


    ''' <summary>
    ''' Finds or installs the sample data file, applies folder and file permissions, and opens it
    ''' through JET to check the password and data version. On success it writes the connection
    ''' details to the settings ini file and redirects to the caller's default page.
    ''' </summary>
    Private Sub fp_OpenSampleDatafile()
        Dim strDefaultDataFile As String = "Sample_Datafile2010.mdb"
        ' The drive is the part of MapPath(".") up to and including the first colon. For example,
        ' D:\inetpub\site gives "D:", so the file sits under a fixed folder on that drive. Without
        ' a colon, IndexOf gives -1 and the prefix is empty, so the path is rooted at the current
        ' drive.
        strDefaultDataFile = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\BillQuickData\2010\" + strDefaultDataFile
        Dim strDefaultAttachmentPath As String = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) + "\BillQuickData\2010\FileAttachment\"
        Dim fi As FileInfo = New FileInfo(strDefaultDataFile)
        If fi.Exists = False Then
            If System.IO.Directory.Exists(fi.DirectoryName) = False Then
                Try
                    System.IO.Directory.CreateDirectory(fi.DirectoryName)
                    Dim di As DirectoryInfo
                    Dim strFoldername As String = fi.DirectoryName
                    Try
                        di = New System.IO.DirectoryInfo(strFoldername)
                        ControlHoursChecker.gp_ApplyFolderPermission(di)
                    Catch ex As Exception

                    End Try
                Catch Ex As Exception

                End Try
            End If
            If fi.Exists = False Then
                ' The installed copy lives in the page folder's Setting subfolder. If it is
                ' missing, only a message is set and the method still goes on to try opening the
                ' target path.
                Dim strSampleDataTargetFile As String = Server.MapPath(".") + "\Setting\" + "Sample_Datafile2010.mdb"
                If System.IO.File.Exists(strSampleDataTargetFile) = True Then
                    Dim strSampleDataPath As String = fi.DirectoryName
                    If System.IO.Directory.Exists(strSampleDataPath) = False Then
                        Try
                            System.IO.Directory.CreateDirectory(strSampleDataPath)
                        Catch ex As Exception

                        End Try
                    End If
                    Try
                        Dim di As DirectoryInfo
                        di = New System.IO.DirectoryInfo(strSampleDataPath)
                        ControlHoursChecker.gp_ApplyFolderPermission(di)
                    Catch ex As Exception

                    End Try
                    Try
                        ' File.Copy does not overwrite, and its failures are swallowed. After a
                        ' successful copy the request is held for six seconds before continuing.
                        System.IO.File.Copy(strSampleDataTargetFile, strSampleDataPath + "\Sample_Datafile2010.mdb")
                        strDefaultDataFile = strSampleDataPath + "\Sample_Datafile2010.mdb"
                        System.Threading.Thread.Sleep(6000)
                    Catch ex As Exception

                    End Try
                Else
                    txtMessage.Text = "Installed Sample Data file could not be located."
                End If
            End If
        End If


        ' Permissions are applied to the data file and to the attachment folder whether or not a
        ' copy took place. The attachment folder is created first when absent.
        ControlHoursChecker.gp_ApplyFolderFilePermission(strDefaultDataFile)
        If System.IO.Directory.Exists(strDefaultAttachmentPath) = False Then
            Try
                System.IO.Directory.CreateDirectory(strDefaultAttachmentPath)
                Try
                    ControlHoursChecker.gp_ApplyFolderFilePermission((strDefaultAttachmentPath))
                Catch ex As Exception

                End Try
            Catch Ex As Exception

            End Try
        End If
        Try
            Dim di As DirectoryInfo
            di = New System.IO.DirectoryInfo(strDefaultAttachmentPath)
            ControlHoursChecker.gp_ApplyFolderPermission(di)
        Catch ex As Exception

        End Try


        Dim strIniFilePath As String


        ' Covers arrival without a query string, when Page_Load never set the path: the ini file
        ' then sits in the page folder's Setting subfolder.
        If Session("gs_SettingPath") Is Nothing Then
            strIniFilePath = Server.MapPath(".") + "\Setting\" + "BQWEBIS2010.ini"
            Session("gs_SettingPath") = strIniFilePath
        End If

        Dim Pwd As String = "admin"
        ' The first attempt uses the default password. Only a connection that opens on this
        ' attempt is passed through the version check.
        Dim strConnection As String = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" + strDefaultDataFile + ";Jet OLEDB:Database Password=" + Pwd
        Dim conOLE As OleDbConnection = New OleDbConnection(strConnection)
        Try
            conOLE.Open()
            Dim lsCheckValidDBMsg As String = fp_checkValidDB(conOLE)
            If lsCheckValidDBMsg <> "" Then
                ' A non-empty check message is written as an HTML error page and the response is
                ' ended.
                HttpContext.Current.Response.Write(ControlHoursChecker.gf_BuildHTMLErrMsg(lsCheckValidDBMsg, "", ""))
                HttpContext.Current.Response.End()
                Exit Sub
            End If
        Catch Ox As OleDbException

            ' The password file shares the data file's name with its last three characters
            ' replaced. For example, Sample_Datafile2010.mdb becomes Sample_Datafile2010.PWD. Its
            ' first line is decrypted, and an empty or missing line falls back to the default
            ' password.
            If Ox.Message.ToLower().Contains("not a valid password") Then
                Dim strFiletocheck As String = strDefaultDataFile.Substring(0, strDefaultDataFile.Length - 3) + "PWD"
                If File.Exists(strFiletocheck) Then

                    Dim SR As StreamReader = New StreamReader(strFiletocheck)
                    'Read a record from file.
                    Pwd = SR.ReadLine

                    SR.Close()
                End If

                If Pwd <> "" Then

                    Pwd = ControlHoursChecker.DoDecrypt(Pwd)
                Else
                    Pwd = "admin"
                End If

                strConnection = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" + strDefaultDataFile + ";Jet OLEDB:Database Password=" + Pwd

                conOLE.ConnectionString = strConnection
                Try
                    conOLE.Open()
                Catch Ox1 As OleDb.OleDbException
                    ' A second password failure hands over to frmNewdatabase in OPENSAMPLE mode
                    ' with PWDMODE=ON. Other open errors on the retry are swallowed and show up as
                    ' a closed connection below.
                    If Ox1.Message.ToLower().Contains("not a valid password") Then
                        Response.Redirect("frmNewdatabase.aspx?Mode=OPENSAMPLE&DataProviderType=JET&PWDMODE=ON")
                    End If
                End Try

            End If
        Catch ex As Exception
            ' Any other failure is traced and reported as an HTML page that points to the
            ' permissions section of the installation guide.
            Dim Str As String
            Str = "Web Suite encountered problem when trying to open your database.<BR><BR>"
            Str = Str + "Error Message:-  " & ex.Message & "<BR><BR><BR>"
            System.Diagnostics.Trace.TraceError(ex.ToString())
            Dim strSolution As String = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

            HttpContext.Current.Response.Write(ControlHoursChecker.gf_BuildHTMLErrMsg(Str, strSolution, ""))
            HttpContext.Current.Response.End()
            Exit Sub
        End Try

        Dim GENSettings As String

        ' Success is judged by the connection state, which covers both the first attempt and the
        ' retry. The password and product code are stored encrypted, and the provider is fixed to
        ' JET because the sample file is an Access file.
        If conOLE.State = ConnectionState.Open Then
            conOLE.Close()
            conOLE = Nothing
            GENSettings = ControlHoursChecker.DoEncrypt(Pwd)
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "Password", GENSettings, Session("gs_SettingPath"))
            GENSettings = ControlHoursChecker.DoEncrypt("WS2010E")
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "ProdCode", GENSettings, Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", strDefaultDataFile, Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "DBName", strDefaultDataFile, Session("gs_SettingPath"))
            TimeLockRegLic.ff_WriteSettings("APPSETTINGS", "FileAttachmentPath", strDefaultAttachmentPath, Session("gs_SettingPath"))
            txtMessage.Text = "Sample Opened sucessfully."
        Else
            txtMessage.Text = "Failed to Open Sample data file. Please try again!"
            Exit Sub
        End If


        ' Appending "" turns a missing session value into an empty string, which skips the
        ' redirect and leaves the success message on the page. Otherwise everything after the last
        ' slash is replaced: /app/start.aspx becomes /app/default.aspx.
        Dim strURL As String = Session("strRequestReturnURL") & ""
        If strURL.Length > 0 Then
            strURL = strURL.Substring(0, strURL.LastIndexOf("/"))
            Response.Redirect(strURL + "/default.aspx", True)
        End If
    End Sub

    Protected Sub radCompanyFileOptions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radCompanyFileOptions.SelectedIndexChanged

        ' The sample file (item 2) can only be opened with the standard provider, so MSDE and SQL
        ' are disabled. Any other choice re-enables all three.
        If (radCompanyFileOptions.SelectedIndex = 2) Then
            radStandard.Enabled = True

            radMSDE.Enabled = False

            radSQL.Enabled = False
        Else
            radStandard.Enabled = True

            radMSDE.Enabled = True

            radSQL.Enabled = True

        End If


    End Sub


    ''' <summary>
    ''' Reads VersionNum from the Miscellaneous table and returns "" when the value is DBNull or
    ''' exactly "11.00", and the update message for any other value. An empty table makes
    ''' ExecuteScalar return Nothing, which is not DBNull, so it yields the update message. Any
    ''' exception, such as a missing table, returns its message, and the caller treats every
    ''' non-empty result as an error.
    ''' </summary>
    Private Function fp_checkValidDB(ByRef pCon As System.Data.OleDb.OleDbConnection) As String
        fp_checkValidDB = ""
        Dim sDBversion As String = String.Empty
        Dim IntTablecount As Integer = 0
        Try

            Dim oCmd As OleDbCommand = New OleDbCommand("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", pCon)
            If IsDBNull(oCmd.ExecuteScalar()) = False Then
                sDBversion = oCmd.ExecuteScalar()
                If sDBversion <> "11.00" Then
                    oCmd = Nothing
                    fp_checkValidDB += "Web Suite has detected that your data file needs "
                    fp_checkValidDB += "to be updated to the current version. Web Suite "
                    fp_checkValidDB += "cannot open this file.<BR>"
                    fp_checkValidDB += "You need to update your data file using BillQuick 2010. <BR>"
                    Exit Function
                End If
            End If

            fp_checkValidDB = ""

        Catch ex As Exception
            fp_checkValidDB = ex.Message
        End Try

    End Function

End Class
