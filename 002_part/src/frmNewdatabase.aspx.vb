Imports System.Data
Imports System.Data.OleDb
Imports System.Threading
Imports System.Globalization
Imports System.IO
Imports System.Web
Imports RenneLin


''' <summary>
''' Code-behind page that creates a new company database or opens an existing one, either a Jet .mdb
''' file or a SQL Server catalog, both through OLE DB. It then records the connection in the INI
''' settings and, for a new database, seeds it from the Setting\Activity.cdb template. Page_Load
''' stores the Mode and DataProviderType query values in Session("DBMode") and
''' Session("DBProviderType"). Every later handler branches on those two session values.
''' </summary>
Public Class frmNewdatabase
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Code Behind Stuff "
    ''' <summary>
    ''' Set only by gf_LicKeyCheck60. It becomes False when the time-lock result is 0 and True for
    ''' every other outcome, and it starts True.
    ''' </summary>
    Private gb_InEvalMode As Boolean = True

    ''' <summary>
    ''' Gives typed access to the request's profile through Context. The cast assumes the profile is
    ''' the default profile type.
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    ''' <summary>
    ''' Exposes the HttpApplication that is serving the current request.
    ''' </summary>
    Protected ReadOnly Property ApplicationInstance() As HttpApplication
        Get
            Return Context.ApplicationInstance
        End Get
    End Property
#End Region

#Region "WebI - BillQuick sync Web Interface "

    ''' <summary>
    ''' Handles the OK/Create button. It validates the form for the provider chosen by chkSQLDB and
    ''' the mode in Session("DBMode"), then creates or opens the database and writes its connection
    ''' settings. For a new database it seeds default data; in every mode it loads session state and
    ''' redirects to default.aspx. Each validation failure sets txtMessage and leaves the sub early,
    ''' before any setting is written.
    ''' </summary>
    Protected Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ' Success code tested before the shared settings block. The create calls return into it,
        ' and any nonzero result is reported and exits, so reaching that block means it holds 0.
        Dim liRetVal As Integer
        Dim lsDatabaseName As String = ""
        Dim lsServerName As String = ""
        Dim lsInitCatalog As String = ""
        Dim lsDBUserID As String = ""
        Dim lsDBPassword As String = ""
        ' Jet database password used unless txtPassword supplies one. It is also the fallback when
        ' no .PWD file is found during the password retry.
        Dim lsAccountingDBPwd As String = "admin"
        ' A 255-space string passed to both create functions and echoed inside their error
        ' messages.
        Dim lsAccountingDBPath As String = Space(255)

        lsDatabaseName = txtDatabaseName.Text
        Dim lsConnectionString As String
        ' SQL Server path. The database name box doubles as the initial catalog.
        If chkSQLDB.Checked = True Then
            lsServerName = txtSQLServerName.Text
            lsInitCatalog = txtDatabaseName.Text
            lsDBUserID = txtSQLUserID.Text
            lsDBPassword = txtSQLPassword.Text

            ' NEW mode creates the catalog. Any other mode opens an existing catalog and checks it
            ' with fp_checkValidDB.
            If Session("DBMode") = "NEW" Then
                If txtCompanyName.Text.Trim = "" Then
                    txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                    Exit Sub
                End If

                ' SQL login needs all four fields. The Windows-authentication branch below needs
                ' only server and catalog and passes empty credentials.
                If chkUseWinAuth.Checked = False Then
                    If lsServerName = "" Or lsInitCatalog = "" Or lsDBUserID = "" Or lsDBPassword = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If
                    ' The last argument is "0" here and "1" in the Windows-authentication call,
                    ' matching the state of chkUseWinAuth.
                    liRetVal = gf_CreateSQLDatabase("BQ2010", lsServerName, lsDBUserID, lsDBPassword, lsInitCatalog, lsAccountingDBPath, "", "0")
                    If liRetVal = 0 Then
                        txtMessage.Text = "Database created sucessfully."
                    Else
                        txtMessage.Text = "An error occured while creating data base ( " & lsAccountingDBPath & " - " & liRetVal.ToString & " )"
                        Exit Sub
                    End If

                Else

                    If lsServerName = "" Or lsInitCatalog = "" Then
                        txtMessage.Text = "You need to provide SQL Server Name and database name."
                        Exit Sub
                    End If
                    liRetVal = gf_CreateSQLDatabase("BQ2010", lsServerName, "", "", lsInitCatalog, lsAccountingDBPath, "", "1")
                    If liRetVal = 0 Then
                        txtMessage.Text = "Database created sucessfully."
                    Else
                        txtMessage.Text = "An error occured while creating data base ( " & lsAccountingDBPath & " - " & liRetVal.ToString & " )"
                        Exit Sub
                    End If
                End If

            Else

                If chkUseWinAuth.Checked = False Then
                    If lsServerName = "" Or lsInitCatalog = "" Or lsDBUserID = "" Or lsDBPassword = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name, User ID and Password."
                        Exit Sub
                    End If
                    ' Example: server S1, catalog Acme, user u and password p give
                    ' "Provider=SQLOLEDB;Data Source=S1;Initial Catalog=Acme;User
                    ' ID=u;Password=p".
                    lsConnectionString = "Provider=SQLOLEDB;Data Source=" & lsServerName & ";Initial Catalog=" & lsInitCatalog & ";User ID=" & lsDBUserID & ";Password=" & lsDBPassword & ""
                Else
                    If lsServerName = "" Or lsInitCatalog = "" Then
                        txtMessage.Text = "You need to provide SQL Server name, database name."
                        Exit Sub
                    End If
                    ' Integrated Security = SSPI makes the provider log on with the process's
                    ' Windows identity instead of a user name and password.
                    lsConnectionString = "Provider=SQLOLEDB;Data Source=" & lsServerName & ";Initial Catalog=" & lsInitCatalog & ";Integrated Security = SSPI;"
                End If
                Dim cnAccountingDB As OleDb.OleDbConnection = New OleDb.OleDbConnection(lsConnectionString)
                Dim lsDBVersion As String

                Try
                    ' The connection must be open so fp_checkValidDB can query the Miscellaneous
                    ' table. A non-empty result is a user-facing message (wrong version or the
                    ' query's exception text), so the connection is closed and the page stays.
                    cnAccountingDB.Open()
                    'check if opened database is a valid BillQuick database
                    lsDBVersion = fp_checkValidDB(cnAccountingDB)
                    If lsDBVersion <> "" Then
                        txtMessage.Text = lsDBVersion
                        cnAccountingDB.Close()
                        Exit Sub
                    End If
                Catch oleExc As OleDb.OleDbException
                    ' OLE DB failures such as a bad server, login or catalog are shown inline with
                    ' the provider's error code, so the form can be corrected and resubmitted.
                    txtMessage.Text = oleExc.Message & "<BR>Error Code: " & oleExc.ErrorCode
                    Exit Sub
                Catch ex As Exception
                    ' Any other failure replaces the page: the exception is traced, an HTML
                    ' message is written, and Response.End stops the request.
                    Dim strDebugString As String
                    Dim strTitle As String
                    strDebugString = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                    strDebugString += "Error Message:-  " & ex.Message & "<BR><BR><BR>"
                    System.Diagnostics.Trace.TraceError(ex.ToString())

                    strTitle = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

                    HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strDebugString, strTitle, ""))
                    HttpContext.Current.Response.End()
                    Exit Sub
                End Try
                ' Reached only with the connection open, so the SQL details are persisted at once.
                ' The shared success block writes the same keys again and adds ProdCode.
                If cnAccountingDB.State = ConnectionState.Open Then
                    cnAccountingDB.Close()
                    cnAccountingDB = Nothing

                    'store the connection information in APP Setting
                    ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "DBName", "", Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "ServerName", lsServerName, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "InitialCatalog", lsInitCatalog, Session("gs_SettingPath"))
                    ff_WriteSettings("APPSETTINGS", "UID", lsDBUserID, Session("gs_SettingPath"))
                    ' The password goes to the INI through DoEncrypt. Page_Load reads it back with
                    ' DoDecrypt to prefill the form.
                    ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(lsDBPassword), Session("gs_SettingPath"))
                    ' CInt of a Boolean gives -1 for True and 0 for False, so the INI holds "-1"
                    ' or "0". Page_Load converts that string back to Boolean.
                    ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkUseWinAuth.Checked), Session("gs_SettingPath"))

                    liRetVal = 0
                End If

            End If

        Else
            ' Jet path. The name box holds either a bare file name or a full path.
            lsDatabaseName = txtDatabaseName.Text
            If lsDatabaseName <> "" Then
                ' Example: "Acme" becomes "Acme.mdb", while "Acme.mdb" is left unchanged.
                If lsDatabaseName.EndsWith(".mdb") = False Then
                    lsDatabaseName &= ".mdb"
                End If

                ' A name with no slash goes under the fixed data folder on the site's drive. With
                ' the site at D:\web\app, the prefix runs up to and including the first ':' and is
                ' "D:", followed by the data folder and then Acme.mdb. A site path with no ':'
                ' gives IndexOf -1, an empty prefix, and a path that starts at '\'.
                If lsDatabaseName.Contains("\") = False And lsDatabaseName.Contains("/") = False Then
                    lsDatabaseName = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2010\" & lsDatabaseName
                End If

                ' FileInfo only parses the path here. Its DirectoryName is checked and created
                ' before the file's own existence is tested.
                Dim lfiDBPath As New System.IO.FileInfo(lsDatabaseName)
                If Directory.Exists(lfiDBPath.DirectoryName) = False Then
                    ' A missing folder is created only in NEW mode. When opening, a missing folder
                    ' means the file cannot exist there, so the user is told at once.
                    If Session("DBMode") = "NEW" Then
                        '===== If you are creating new database then check if Company Name has been entered.
                        If txtCompanyName.Text.Trim = "" Then
                            txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                            Exit Sub
                        End If
                        Try
                            ' Folder creation and permission errors are ignored, and the flow
                            ' continues to the file checks.
                            Dim lpdi As System.IO.DirectoryInfo = System.IO.Directory.CreateDirectory(lfiDBPath.DirectoryName)
                            gp_ApplyFolderPermission(lpdi)
                        Catch exp As Exception
                            '--- eat the exception etc
                        End Try
                    Else
                        '===== If you are opening a database then check if the selected path exists.
                        txtMessage.Text = "The specified data file path does not exists. or you do not have proper permission to this data path. Please select a correct data file name and path or check permissions."
                        Exit Sub
                    End If
                End If

                ' Four cases follow. NEW with no file creates it; opening with no file is refused;
                ' NEW with an existing file is refused; opening an existing file connects to it
                ' and validates it.
                If lfiDBPath.Exists = False Then
                    If Session("DBMode") = "NEW" Then

                        '===== If you are creating new database then check if Company Name has been entered.
                        If txtCompanyName.Text.Trim = "" Then
                            txtMessage.Text = "Company Name is required to create the data file. Please enter your company name."
                            Exit Sub
                        End If

                        ' Creates the .mdb at the full path resolved above. A nonzero return is
                        ' shown with the buffer text and ends the sub.
                        liRetVal = gf_CreateAccessDatabase("BQ2010", lsDatabaseName, lsAccountingDBPath, "")
                        If liRetVal = 0 Then
                            txtMessage.Text = "Database created sucessfully."
                        Else
                            txtMessage.Text = "An error occured while creating data base ( " & lsAccountingDBPath & " - " & liRetVal.ToString & " )"
                            Exit Sub
                        End If
                    Else
                        '===== If you are opening a database then it must be present on site
                        txtMessage.Text = "The File ( " & lsDatabaseName & " ) does not exists. Please select a valid BillQuick data file."
                        Exit Sub
                    End If
                Else
                    '=== if database already exists
                    If Session("DBMode") = "NEW" Then
                        txtMessage.Text = "The file ( " & lsDatabaseName & " ) already exists. Please select a different data file name."
                        Exit Sub
                    Else
                        ' txtPassword is visible only when the page was reached with PWDMODE=ON,
                        ' which follows a failed password retry. Otherwise the default password
                        ' stays in use.
                        If txtPassword.Text IsNot Nothing AndAlso txtPassword.Text <> "" Then
                            lsAccountingDBPwd = txtPassword.Text
                        End If
                        ' Jet OLEDB:Database Password hands the file's database password to the
                        ' Jet 4.0 provider.
                        lsConnectionString = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & lsDatabaseName & ";Jet OLEDB:Database Password=" & lsAccountingDBPwd
                        Dim cnAccountingDB As OleDb.OleDbConnection = New OleDb.OleDbConnection(lsConnectionString)
                        Dim lsDBVersion As String

                        Try
                            cnAccountingDB.Open()
                            'check if opened database is a valid BillQuick data file
                            lsDBVersion = fp_checkValidDB(cnAccountingDB)
                            If lsDBVersion <> "" Then
                                txtMessage.Text = lsDBVersion
                                cnAccountingDB.Close()
                                Exit Sub
                            End If

                        Catch ex As OleDb.OleDbException
                            'check if password is incorrect
                            If ex.Message.ToLower.Contains("not a valid password") Then
                                'try to open database with default password
                                Dim lsPWDFilePath As String = lsDatabaseName.Substring(0, lsDatabaseName.Length - 3) & "PWD"
                                ' A password error is recognised by its message text. The sidecar
                                ' file sits beside the database with the extension swapped:
                                ' dropping the last three characters of C:\x\Acme.mdb and
                                ' appending PWD gives C:\x\Acme.PWD. Its first line holds an
                                ' encrypted password.
                                If System.IO.File.Exists(lsPWDFilePath) Then
                                    Dim lfiPWDFile As New StreamReader(lsPWDFilePath)
                                    lsAccountingDBPwd = lfiPWDFile.ReadLine
                                    lfiPWDFile.Close()
                                Else
                                    lsAccountingDBPwd = ""
                                End If
                                ' A non-empty first line is decrypted. A missing file or an empty
                                ' line falls back to the fixed default password.
                                If lsAccountingDBPwd <> "" Then
                                    lsAccountingDBPwd = DoDecrypt(lsAccountingDBPwd)
                                Else
                                    lsAccountingDBPwd = "admin"
                                End If
                                lsConnectionString = "Provider=Microsoft.JET.OLEDB.4.0;Data Source=" & lsDatabaseName & ";Jet OLEDB:Database Password=" & lsAccountingDBPwd
                                ' Reuses the same connection object with the new string.
                                ' ConnectionString can only be changed while the connection is
                                ' closed, which holds because the first Open failed.
                                cnAccountingDB.ConnectionString = lsConnectionString
                                Try
                                    cnAccountingDB.Open()
                                Catch exNew As OleDb.OleDbException
                                    'check if password is incorrect
                                    If exNew.Message.ToLower.Contains("not a valid password") Then
                                        ' A second password failure sends the user back to this
                                        ' page in open/Jet mode with PWDMODE=ON, which makes
                                        ' Page_Load show the password box. Response.Redirect ends
                                        ' the current response here.
                                        Response.Redirect("frmNewdatabase.aspx?Mode=OPEN&DataProviderType=JET&PWDMODE=ON")
                                    End If
                                End Try

                            End If

                            ' Covers any other outcome that left the connection closed, such as a
                            ' non-password error or a retry failing for another reason. The
                            ' original exception is shown as an HTML error page and the request
                            ' ends.
                            If cnAccountingDB.State <> ConnectionState.Open Then
                            lsDBVersion = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                            lsDBVersion += "Error Message:-  " & ex.Message & "<BR><BR><BR>"
                            System.Diagnostics.Trace.TraceError(ex.ToString())

                            Dim strTitle As String
                            strTitle = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(lsDBVersion, strTitle, ""))
                            HttpContext.Current.Response.End()
                            End If
                        Catch exp As Exception
                            ' Non-OLE DB failures while opening the file get the same traced HTML
                            ' error page and Response.End as the SQL branch.
                            Dim strDebugString As String
                            Dim strTitle As String
                            strDebugString = "Web Suite encountered problem when trying to open your database.<BR><BR>"
                            strDebugString += "Error Message:-  " & exp.Message & "<BR><BR><BR>"
                            System.Diagnostics.Trace.TraceError(exp.ToString())

                            strTitle = "Please contact Web Suite administrator and refer to installation guide section - Security Permission.<BR>"

                            HttpContext.Current.Response.Write(gf_BuildHTMLErrMsg(strDebugString, strTitle, ""))
                            HttpContext.Current.Response.End()
                            Exit Sub
                        End Try

                        ' Reached when either the first open or the password retry succeeded and
                        ' the version check returned "". Whichever password worked is stored
                        ' encrypted: the typed one, the default, or the one from the .PWD file.
                        If cnAccountingDB.State = ConnectionState.Open Then
                            cnAccountingDB.Close()
                            cnAccountingDB = Nothing

                            'store the connection information in APP Setting
                            ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
                            ff_WriteSettings("APPSETTINGS", "DBName", lsDatabaseName, Session("gs_SettingPath"))
                            Dim strConnectionEpw As String = DoEncrypt(lsAccountingDBPwd)
                            ff_WriteSettings("APPSETTINGS", "Password", strConnectionEpw, Session("gs_SettingPath"))
                            ' ProdCode is written through DoEncrypt, like the passwords.
                            ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2010E"), Session("gs_SettingPath"))

                            liRetVal = 0
                        End If
                    End If
                End If
            Else
                ' An empty name box stops here before any file or folder work.
                txtMessage.Text = "Please provide your company data file name."
                Exit Sub
            End If
        End If

        ' Falls back to Setting\BQWEBIS2010.ini under the page's folder when the session holds no
        ' settings path. Every write from here on uses this path.
        If Session("gs_SettingPath") Is Nothing Then
            Dim lsIniPath As String = Server.MapPath(".") & "\Setting\BQWEBIS2010.ini"
            Session("gs_SettingPath") = lsIniPath
        End If

        ' Shared success block. It marks the application mode as existing, rewrites the connection
        ' keys for the chosen provider, stores the attachment and log folders, then loads session
        ' state and redirects.
        If liRetVal = 0 Then
            ff_WriteSettings("APPSETTINGS", "BQAPPMODE", "Exists", Session("gs_SettingPath"))

            ' For Jet, the fully resolved path is put back into txtDatabaseName, and
            ' gp_ApplyFolderFilePermission is applied to that file.
            If chkSQLDB.Checked = False Then
                '===== Store information about new database in INI file.
                ff_WriteSettings("APPSETTINGS", "DataProvider", "JET", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "DBName", lsDatabaseName, Session("gs_SettingPath"))
                Dim strConnectionEpw As String = DoEncrypt(lsAccountingDBPwd)
                ff_WriteSettings("APPSETTINGS", "Password", strConnectionEpw, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2010E"), Session("gs_SettingPath"))
                txtDatabaseName.Text = lsDatabaseName
                gp_ApplyFolderFilePermission(lsDatabaseName)
            Else
                '===== Store information about new database in INI file.
                ff_WriteSettings("APPSETTINGS", "DataProvider", "SQL", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "DBName", "", Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ServerName", lsServerName, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "InitialCatalog", lsInitCatalog, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UID", lsDBUserID, Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "PWD", DoEncrypt(lsDBPassword), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "UseWinAuth", CInt(chkUseWinAuth.Checked), Session("gs_SettingPath"))
                ff_WriteSettings("APPSETTINGS", "ProdCode", DoEncrypt("WS2010E"), Session("gs_SettingPath"))
            End If

            '=======================
            'Validate and store File Attachment Path posted in txtFileAttachment
            '=======================
            Dim lsFileAttachmentPath As String = ""
            ' An empty box falls back to the FileAttachment subfolder of the data folder on the
            ' site's drive. That path is derived the same way as the default database path.
            If txtFileAttachment.Text.Trim <> "" Then
                lsFileAttachmentPath = txtFileAttachment.Text.Trim
            Else
                lsFileAttachmentPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2010\FileAttachment\"
            End If

            If lsFileAttachmentPath <> "" Then
                ' Creating the folder or re-applying its permissions is best-effort. The path is
                ' stored in the INI even if either step fails.
                If Directory.Exists(lsFileAttachmentPath) = False Then
                    'Directory does not exist so try to create it
                    Try
                        Dim lpdi As DirectoryInfo = System.IO.Directory.CreateDirectory(lsFileAttachmentPath)
                        gp_ApplyFolderPermission(lpdi)
                    Catch ex As Exception
                        '--- eat the exception etc
                    End Try
                Else
                    'Directory exists so try update permissions on it if required
                    Try
                        Dim lpdi As New DirectoryInfo(lsFileAttachmentPath)
                        gp_ApplyFolderPermission(lpdi)
                    Catch ex As Exception
                        '--- eat the exception etc
                    End Try
                End If
                'store the path in the inifile
                ff_WriteSettings("APPSETTINGS", "FileAttachmentPath", lsFileAttachmentPath, Session("gs_SettingPath"))
            End If

            '=======================
            'Validate and store LogFile Path posted in txtLogPath
            '=======================
            Dim lsLogPath As String = ""
            ' Same rule for the log folder. An empty box defaults to the data folder itself on the
            ' site's drive.
            If txtLogPath.Text.Trim <> "" Then
                lsLogPath = txtLogPath.Text.Trim
            Else
                lsLogPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2010\"
            End If

            If lsLogPath <> "" Then
                If Directory.Exists(lsLogPath) = False Then
                    'Directory does not exist so try to create it
                    Try
                        Dim lpdi As DirectoryInfo = System.IO.Directory.CreateDirectory(lsLogPath)
                        gp_ApplyFolderPermission(lpdi)
                    Catch ex As Exception
                        '--- eat the exception etc
                    End Try
                Else
                    'Directory exists so try update permissions on it if required
                    Try
                        Dim lpdi As New DirectoryInfo(lsLogPath)
                        gp_ApplyFolderPermission(lpdi)
                    Catch ex As Exception
                        '--- eat the exception etc
                    End Try
                End If

                'store the path in the inifile
                ff_WriteSettings("APPSETTINGS", "LogPath", lsLogPath, Session("gs_SettingPath"))
                ' LogEvents records the check box state. Page_Load reads it back into chkLogPath
                ' and uses "0", which means unchecked, when it is missing.
                ff_WriteSettings("APPSETTINGS", "LogEvents", chkLogPath.Checked, Session("gs_SettingPath"))
            End If

            '===== Open connection to newly created database

            gp_cnGlobal(True)


            ' Seeding runs only for a new database and relies on Session("cnGlobal"), so it must
            ' follow the gp_cnGlobal(True) call just before. A SQL database first gets its default
            ' accounts, and errors in that step are ignored.
            If Session("DBMode") = "NEW" Then
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    '====== 1. create the default SQL Accounts in newly created SQL server database 
                    Try
                        Dim cnSQLDB As OleDb.OleDbConnection = CType(Session("cnGlobal"), OleDb.OleDbConnection)
                        gf_CreateSQLAccounts(cnSQLDB)
                    Catch ex As Exception

                    End Try
                End If

                'Store company name in user session
                If txtCompanyName.Text.Trim <> "" Then
                    ' Kept in session before seeding. fp_updateCompanyTable reads the text box,
                    ' not this session value.
                    Session("gs_CoName") = txtCompanyName.Text.Trim
                End If
                '====== 2. import BQ default data into newly created database
                fp_updateCompanyTable()
                ' Seeding order: company row, activity codes, currency multipliers, account types,
                ' report list, security template, invoice templates. fp_updateCompanyTable has no
                ' error handler, so its failure propagates out of this click handler. The later
                ' steps swallow their own errors and the sequence continues.
                fp_importActivityCodes()
                fp_ImportCurrencyMultipliers()
                fp_ImportChartOfAccounts()
                gp_ImportReportList()
                fp_ImportEmpSecurityTemplate()
                fp_SetDefaultInvoiceTemplates()
            End If

            'Setting the variables after creating the database
            Session("gs_UserID") = "SUPERVISOR" 'admin 

            ' Reconnects before reloading state. gp_GetCompanyInfo reads CoName back from the
            ' Company table into Session("gs_CoName").
            gp_cnGlobal(True)
            gp_GetCompanyInfo()

            ' Stores the session ID under "ID" and turns security off for the SUPERVISOR user set
            ' just above.
            Session("ID") = Session.SessionID
            Session("gb_SecurityOn") = False

            gp_GetWebiSettings()
            gp_GetCustomActivities()
            gp_GetCustomLabels()
            gp_SetSecuritySessionVariables()

            ' Both migrations are called in every mode. The filter migration itself does nothing
            ' in NEW mode or when its check box is clear.
            fp_MigratePreviousFilterSettingsForAllUsers()

            fp_MigratePreviousVersionWebUsers()

            ' Closing call for this sequence; anything that uses Session("cnGlobal") has to run
            ' before it.
            gp_cnGlobal(False)


            '-===== Redirect to default.aspx
            Dim gs_urlname As String = Session("strRequestReturnURL") & ""
            If gs_urlname.Length > 0 Then
                gs_urlname = gs_urlname.Substring(0, gs_urlname.LastIndexOf("/"))
                If Session("DBMode") = "NEW" Then
                    ' NEW mode adds DBMode=NEW to the query string. The True argument ends this
                    ' response.
                    Response.Redirect(gs_urlname & "/default.aspx?DBMode=NEW", True)
                Else
                    Response.Redirect(gs_urlname & "/default.aspx", True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Renames last year's per-user filter settings to the current year. It acts only when opening
    ''' an existing database with chkMigratePreviousFilterSettings checked, and any error is
    ''' ignored.
    ''' </summary>
    Private Sub fp_MigratePreviousFilterSettingsForAllUsers()

        Try
            If Session("DBMode").ToString.ToUpper <> "NEW" Then
                If chkMigratePreviousFilterSettings.Checked = True Then
                    Dim lsVersionNum As String = ""
                    Dim liCurrentYear As Integer

                    lsVersionNum = gf_ExecuteQueryScalar("SELECT VersionNum FROM Miscellaneous;", Session("cnGlobal"))
                    If lsVersionNum <> "" Then
                        ' The major version before the '.' sets the year: "12.50" gives "12", so
                        ' liCurrentYear = 2000 + 12 - 1 = 2011. The LIKE pattern then targets
                        ' names containing 2010, and each '%' matches any run of characters. A
                        ' version with no '.' makes Substring throw, which the catch absorbs.
                        lsVersionNum = lsVersionNum.Substring(0, lsVersionNum.IndexOf("."))
                        liCurrentYear = 2000 + CInt(lsVersionNum) - 1
                    End If
                    fp_MigrateFilterSettings("DORVEDOR" & (liCurrentYear - 1).ToString & "_%_%_FILTERS", liCurrentYear)

                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Moves web users from each of three older product codes in Misc1 to the matching current
    ''' code, with one UPDATE per code. A failure silently skips the remaining updates.
    ''' </summary>
    Private Sub fp_MigratePreviousVersionWebUsers()

        Try
            Dim lsSQL As String = ""

            lsSQL = "UPDATE WebUsers SET WebUsers.Misc1='WS2010E' WHERE WebUsers.Misc1 = 'WS09E';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE WebUsers SET WebUsers.Misc1='WS2010P' WHERE WebUsers.Misc1 = 'WS09P';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQL)

            lsSQL = "UPDATE WebUsers SET WebUsers.Misc1='WS2010B' WHERE WebUsers.Misc1 = 'WS09B';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQL)

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Stores a default invoice report template for each invoice type through gf_WriteSettingsMain.
    ''' RegionInfo.CurrentRegion follows the thread's current culture, and only a display name of
    ''' United States selects the first set. Every other region gets the GST variants, except joint
    ''' and cost-plus invoices, which use the same files in both sets.
    ''' </summary>
    Private Sub fp_SetDefaultInvoiceTemplates()
        Dim lsTemplate As String = ""
        If RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper = "UNITED STATES" Then
            Try
                ' Each path names a report file inside an invoice-type subfolder. A failed write
                ' skips the rest of the set, because the whole set shares one Try.
                lsTemplate = "Fixed Invoices\Fixed Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_FIXEDINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(acc sum).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_HOURLYINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(acc sum).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_HNTEINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(acc sum).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_MARKETINGINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(acc sum).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_OVERHEADINV", lsTemplate, False, "")

                lsTemplate = "Fixed Invoices\Fixed Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_PERCENTAGEINV", lsTemplate, False, "")

                lsTemplate = "Fixed Invoices\Fixed Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_RECURRINGINV", lsTemplate, False, "")

                lsTemplate = "Fixed Invoices\Fixed Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_RNTEINV", lsTemplate, False, "")

                lsTemplate = "Manual Invoices\Manual Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_MANUALINV", lsTemplate, False, "")

                lsTemplate = "Joint Invoices\Joint Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_JOINTINV", lsTemplate, False, "")

                lsTemplate = "Cost Plus Invoices\Cost Plus(by emp title).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_COSTPLUSINV", lsTemplate, False, "")

            Catch ex As Exception

            End Try
        Else
            Try
                lsTemplate = "Fixed Invoices\Fixed Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_FIXEDINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_HOURLYINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_HNTEINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_MARKETINGINV", lsTemplate, False, "")

                lsTemplate = "Hourly Invoices\Hourly Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_OVERHEADINV", lsTemplate, False, "")

                lsTemplate = "Fixed Invoices\Fixed Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_PERCENTAGEINV", lsTemplate, False, "")

                lsTemplate = "Fixed Invoices\Fixed Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_RECURRINGINV", lsTemplate, False, "")

                lsTemplate = "Fixed Invoices\Fixed Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_RNTEINV", lsTemplate, False, "")

                lsTemplate = "Manual Invoices\Manual Invoice(GST).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_MANUALINV", lsTemplate, False, "")

                lsTemplate = "Joint Invoices\Joint Invoice.rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_JOINTINV", lsTemplate, False, "")

                lsTemplate = "Cost Plus Invoices\Cost Plus(by emp title).rpc"
                gf_WriteSettingsMain(CType(Session("cnGlobal"), OleDb.OleDbConnection), "REPORTS_COSTPLUSINV", lsTemplate, False, "")

            Catch ex As Exception

            End Try

        End If


    End Sub

    ''' <summary>
    ''' Replaces the system reports in ReportList with the template list from Setting\Activity.cdb.
    ''' It first deletes rows flagged isSystemReport = -1, which is Jet's True, then copies every
    ''' template row.
    ''' </summary>
    Public Sub gp_ImportReportList()

        Try

            'first remove all report reports before importing new list
            Dim lsSQL As String = "DELETE FROM ReportList WHERE isSystemReport = -1;"

            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQL)

            Dim llAdminData As DataSet = New DataSet

            Dim lsAdminDBName As String
            lsAdminDBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            Dim lsConnectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lsAdminDBName & ""
            Dim lsCN As New OleDb.OleDbConnection(lsConnectString)
            ' A separate Jet connection reads the template, while the writes go through the shared
            ' session connection.
            lsCN.Open()
            Dim lsCmd As New OleDb.OleDbCommand("SELECT ReportList.* FROM ReportList;", lsCN)
            Dim lsReader As OleDb.OleDbDataReader = lsCmd.ExecuteReader()

            Dim lsDA As OleDb.OleDbDataAdapter
            ' Filling the target table gives the DataSet its column schema. The command builder
            ' derives an INSERT from this SELECT, and Update sends only the rows added in the loop
            ' below.
            lsDA = New OleDb.OleDbDataAdapter("SELECT ReportList.* FROM ReportList;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            lsDA.Fill(llAdminData, "ReportList")

            Dim lsCb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(lsDA)
            Dim llRowCur As DataRow

            ' Each template row becomes a new row. Appending "" turns DBNull fields into empty
            ' strings, ReportID keeps the template's value, and LastUpdated is stamped with the
            ' current UTC time.
            While lsReader.Read()
                llRowCur = llAdminData.Tables("ReportList").NewRow
                llRowCur("ReportID") = lsReader("ReportID")
                llRowCur("ReportName") = lsReader("ReportName") & ""
                llRowCur("ReportFileName") = lsReader("ReportFileName") & ""
                llRowCur("isSystemReport") = lsReader("isSystemReport") & ""
                llRowCur("ReportGroup") = lsReader("ReportGroup") & ""
                llRowCur("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                llAdminData.Tables("ReportList").Rows.Add(llRowCur)
            End While

            lsReader.Close()

            ' The inserts reach the database only at Update, after the reader is closed.
            lsDA.Update(llAdminData.Tables("ReportList"))
            lsCmd.Dispose()
            lsCN.Close()
            lsDA.Dispose()
            lsCb.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Copies the four general time-off activities (GEN with SICK, VAC, HOL and COMP) from the
    ''' template into ACTIVITY and links each one to the ALL activity group. On Error Resume Next
    ''' skips a failing statement and runs the next one, so one failed insert does not stop the
    ''' loop.
    ''' </summary>
    Public Sub fp_importActivityCodes()
        On Error Resume Next
        Dim gs_ImportDBPath As String
        Dim DBLocatn As String
        Dim rs_Temp As OleDb.OleDbDataReader
        Dim sb_ActivityID As String
        Dim sb_code As String
        Dim sb_Sub As String
        Dim cmdCb As OleDb.OleDbCommand
        Dim si_Billable As Short
        Dim sb_Description As String
        Dim gs_Find As String
        Dim sb_AddFilter As String
        Dim sb_ActivityGrpDetFilter As String
        gs_ImportDBPath = Server.MapPath(".") & "\Setting\Activity.cdb"
        DBLocatn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & gs_ImportDBPath & ""
        cmdCb = New OleDb.OleDbCommand
        Dim cmd As OleDb.OleDbCommand
        Dim cn As OleDb.OleDbConnection
        cmd = New OleDb.OleDbCommand

        cn = New OleDb.OleDbConnection
        With cn
            .ConnectionString = DBLocatn
            .Open()
        End With

        ' ORDER BY Code, Sub makes the inserts follow sorted Sub order.
        gs_Find = "SELECT * FROM ActivityBank WHERE  Code = 'GEN' AND Sub IN ('SICK','VAC','HOL','COMP')  ORDER BY Code , Sub"

        cmd.Connection = cn
        cmd.CommandType = CommandType.Text
        cmd.CommandTimeout = 90
        cmd.CommandText = gs_Find
        rs_Temp = cmd.ExecuteReader
        With cmdCb
            ' Inserts go through the shared session connection, while the reader keeps its own
            ' template connection open.
            .Connection = CType(Session("cnGlobal"), OleDb.OleDbConnection)
            .CommandType = CommandType.Text
            .CommandTimeout = 90
        End With

        While rs_Temp.Read()
            sb_code = rs_Temp("Code") & ""
            sb_Sub = rs_Temp("Sub") & ""
            ' ActivityID joins code and sub with ':', so GEN and SICK give "GEN:SICK".
            sb_ActivityID = sb_code & ":" & sb_Sub
            sb_Description = rs_Temp("ActivityDescription") & ""
            ' Billable is stored as -1 or 0, the Jet Boolean values, and each activity starts
            ' active with IsInActive set to 0.
            If rs_Temp("Billable") = True Then si_Billable = -1 Else si_Billable = 0
            sb_AddFilter = "INSERT INTO ACTIVITY (ActivityID, ActivityCode,ActivitySub,ActivityDescription, ActivityBillable,IsInActive) VALUES("
            sb_AddFilter &= "'" & sb_ActivityID & "', "
            sb_AddFilter &= "'" & sb_code & "', "
            sb_AddFilter &= "'" & sb_Sub & "', "
            sb_AddFilter &= "'" & sb_Description & "', "
            sb_AddFilter &= "" & si_Billable & ",0);"
            With cmdCb
                .CommandText = sb_AddFilter
                .ExecuteNonQuery()

                ' Each detail row gets a fresh GUID wrapped in braces and group 'ALL'. The date is
                ' the current UTC time in its default string form, quoted for SQL Server and
                ' wrapped in '#' for Jet, whose date literals need that delimiter.
                If Session("gs_DataProvider").ToUpper = "SQL" Then
                    sb_ActivityGrpDetFilter = "INSERT INTO ActivityGroupDetail(AGDetailID,ActivityID,AGID, LastUpdated) VALUES ( '{" & Guid.NewGuid().ToString & "}','" & sb_ActivityID.Trim & "','ALL', '" & System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "');"
                Else
                    sb_ActivityGrpDetFilter = "INSERT INTO ActivityGroupDetail (AGDetailID,ActivityID,AGID, LastUpdated)  VALUES ('{" & Guid.NewGuid().ToString & "}','" & sb_ActivityID.Trim & "','ALL', #" & System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()) & "#);"
                End If
                .CommandText = sb_ActivityGrpDetFilter
                .ExecuteNonQuery()
            End With
        End While

        ' Only the template connection is closed. The shared connection stays open for the next
        ' seeding step.
        cmdCb.Connection = Nothing
        cmdCb = Nothing

        cmd.Connection = Nothing
        cmd = Nothing

        cn.Close()
        cn = Nothing

    End Sub

    ''' <summary>
    ''' Enables the three SQL text boxes only while chkSQLDB is checked. Change events run after
    ''' Page_Load, so this wins over the provider-based settings applied there for the same request.
    ''' </summary>
    Protected Sub chkSQLDB_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSQLDB.CheckedChanged

        If chkSQLDB.Checked = True Then
            txtSQLUserID.Enabled = True
            txtSQLPassword.Enabled = True
            txtSQLServerName.Enabled = True
        Else
            txtSQLUserID.Enabled = False
            txtSQLPassword.Enabled = False
            txtSQLServerName.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Copies every CurrencyBank row from the template into CurrencyMultiplier, with a new GUID as
    ''' CurrencyID and the current UTC time as LastUpdated. Values pass through as strings and are
    ''' converted to each column's type when assigned to the DataRow.
    ''' </summary>
    Public Sub fp_ImportCurrencyMultipliers()

        Try
            Dim llAdminData As DataSet = New DataSet

            Dim lsAdminDBName As String
            lsAdminDBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            Dim lsConnectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lsAdminDBName & ""
            Dim lsCN As New OleDb.OleDbConnection(lsConnectString)
            lsCN.Open()
            Dim lsCmd As New OleDb.OleDbCommand("SELECT CurrencyBank.* FROM CurrencyBank;", lsCN)
            Dim lsReader As OleDb.OleDbDataReader = lsCmd.ExecuteReader()

            Dim lsDA As OleDb.OleDbDataAdapter
            lsDA = New OleDb.OleDbDataAdapter("SELECT CurrencyMultiplier.* FROM CurrencyMultiplier;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            lsDA.Fill(llAdminData, "CurrencyMultiplier")

            Dim lsCb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(lsDA)
            Dim llRowCur As DataRow

            While lsReader.Read()
                llRowCur = llAdminData.Tables("CurrencyMultiplier").NewRow
                llRowCur("CurrencyID") = Guid.NewGuid()
                llRowCur("Country") = lsReader("Country") & ""
                llRowCur("CurrentMultiplier") = lsReader("CurrentMultiplier") & ""
                llRowCur("CurrencySymbol") = lsReader("CurrencySymbol") & ""
                llRowCur("DecimalChar") = lsReader("DecimalChar") & ""
                llRowCur("SeparatorChar") = lsReader("SeparatorChar") & ""
                llRowCur("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                llAdminData.Tables("CurrencyMultiplier").Rows.Add(llRowCur)
            End While

            lsReader.Close()

            lsDA.Update(llAdminData.Tables("CurrencyMultiplier"))
            lsCmd.Dispose()
            lsCN.Close()
            lsDA.Dispose()
            lsCb.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the template's ChartOfAccounts table and appends AccountTypeID and AccountTypeName
    ''' rows to AccountTypeList in the new database, ignoring errors.
    ''' </summary>
    Public Sub fp_ImportChartOfAccounts()

        Try
            Dim llAdminData As DataSet = New DataSet

            Dim lsAdminDBName As String
            lsAdminDBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            Dim lsConnectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lsAdminDBName & ""
            Dim lsCN As New OleDb.OleDbConnection(lsConnectString)
            lsCN.Open()
            Dim lsCmd As New OleDb.OleDbCommand("SELECT ChartOfAccounts.* FROM ChartOfAccounts;", lsCN)
            Dim lsReader As OleDb.OleDbDataReader = lsCmd.ExecuteReader()

            Dim lsDA As New OleDb.OleDbDataAdapter("SELECT AccountTypeList.* FROM AccountTypeList;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            lsDA.Fill(llAdminData, "AccountTypeList")

            Dim lsCb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(lsDA)
            Dim llRowCur As DataRow

            While lsReader.Read()
                llRowCur = llAdminData.Tables("AccountTypeList").NewRow
                llRowCur("AccountTypeID") = lsReader("AccountTypeID") & ""
                llRowCur("AccountTypeName") = lsReader("AccountTypeName") & ""
                llAdminData.Tables("AccountTypeList").Rows.Add(llRowCur)
            End While

            lsReader.Close()

            lsDA.Update(llAdminData.Tables("AccountTypeList"))
            lsCmd.Dispose()
            lsCN.Close()
            lsDA.Dispose()
            lsCb.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inserts the company row from txtCompanyName, with gf_CleanString applied to the name before
    ''' it is quoted into the SQL. gp_GetCompanyInfo later reads CoName back from this table.
    ''' </summary>
    Public Sub fp_updateCompanyTable()

        Dim lsSQL As String

        lsSQL = "INSERT INTO Company(CoName) VALUES ( '" & gf_CleanString(txtCompanyName.Text.Trim) & "');"
        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQL)

    End Sub

    ''' <summary>
    ''' Copies each template EmpSecurityTemplate row (ModuleID, SettingName, Settings) into the same
    ''' table in the new database; errors are ignored.
    ''' </summary>
    Public Sub fp_ImportEmpSecurityTemplate()
        Try
            Dim llAdminData As DataSet = New DataSet

            Dim lsAdminDBName As String
            lsAdminDBName = Server.MapPath(".") & "\Setting\Activity.cdb"

            Dim lsConnectString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & lsAdminDBName & ""
            Dim lsCN As New OleDb.OleDbConnection(lsConnectString)
            lsCN.Open()
            Dim lsCmd As New OleDb.OleDbCommand("SELECT * FROM EmpSecurityTemplate;", lsCN)
            Dim lsReader As OleDb.OleDbDataReader = lsCmd.ExecuteReader()

            Dim lsDA As OleDb.OleDbDataAdapter
            lsDA = New OleDb.OleDbDataAdapter("SELECT * FROM EmpSecurityTemplate;", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            lsDA.Fill(llAdminData, "EmpSecurityTemplate")

            Dim lsCb As OleDb.OleDbCommandBuilder = New OleDb.OleDbCommandBuilder(lsDA)
            Dim llRowCur As DataRow

            While lsReader.Read()
                llRowCur = llAdminData.Tables("EmpSecurityTemplate").NewRow
                llRowCur("ModuleID") = lsReader("ModuleID") & ""
                llRowCur("SettingName") = lsReader("SettingName") & ""
                llRowCur("Settings") = lsReader("Settings") & ""
                llAdminData.Tables("EmpSecurityTemplate").Rows.Add(llRowCur)
            End While

            lsReader.Close()

            lsDA.Update(llAdminData.Tables("EmpSecurityTemplate"))
            lsCmd.Dispose()
            lsCN.Close()
            lsDA.Dispose()
            lsCb.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the version is accepted and otherwise a message for txtMessage. A NULL
    ''' VersionNum passes as valid. No row gives Nothing, which VB compares as "", so it fails the
    ''' match and returns the update message. Query errors, such as a database without the
    ''' Miscellaneous table, return the exception text.
    ''' </summary>
    Public Function fp_checkValidDB(ByRef pCon As OleDb.OleDbConnection) As String

        Dim cmdDBVersion As OleDb.OleDbCommand
        Dim lsDataBaseVersion As String = String.Empty
        Dim liSQLVersionCheck As Integer = 0

        Try
            cmdDBVersion = New OleDb.OleDbCommand("SELECT Miscellaneous.VersionNum FROM Miscellaneous;", pCon)
            ' ExecuteScalar runs twice: once for the DBNull test and once to read the value.
            If Not IsDBNull(cmdDBVersion.ExecuteScalar) Then
                lsDataBaseVersion = CType(cmdDBVersion.ExecuteScalar, String)
                ' An exact string comparison against one version, so "11.0" or "11.00 " would be
                ' rejected.
                If lsDataBaseVersion <> "11.00" Then
                    cmdDBVersion = Nothing
                    Dim DBVerReq As String
                    DBVerReq = "Web Suite has detected that your data file needs "
                    DBVerReq &= "to be updated to the current version. Web Suite "
                    DBVerReq &= "cannot open this file."
                    DBVerReq &= "You need to update your data file using BillQuick 2010. " & "<BR>"

                    Return (DBVerReq)
                End If
            End If

            Return ""

        Catch e As Exception
            Return e.Message
        End Try

    End Function

    ''' <summary>
    ''' Sets up the form on each request. On the first load it stores mode and provider from the
    ''' query string and prefills fields from the INI. On every load it adjusts captions, tips, help
    ''' links and the visible controls for the mode and provider.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Cancel is handled entirely in the browser; returning false stops the postback.
        cmdCancel.OnClientClick = "javascript:window.history.go(-1);return false;"

        Dim lsTips As String = ""


        If IsPostBack = False Then
            Dim ls_Mode As String = "NEW"
            Dim ls_DataProviderType As String = "JET"

            ' Missing parameters keep the defaults NEW and JET. Values are upper-cased before they
            ' go into session, so later comparisons can use upper case.
            If Request.QueryString.Count > 0 Then
                If Request.QueryString.Item("Mode") IsNot Nothing Then ls_Mode = Request.QueryString.Item("Mode")
                If Request.QueryString.Item("DataProviderType") IsNot Nothing Then ls_DataProviderType = Request.QueryString.Item("DataProviderType")
            End If
            Session("DBMode") = ls_Mode.ToUpper
            Session("DBProviderType") = ls_DataProviderType.ToUpper
            chkMigratePreviousFilterSettings.Visible = True
            '=================================================================================================================================
            ' When new database is being created check if data file name has been entered manually
            '=================================================================================================================================
            If Session("DBMode").ToString.ToUpper = "NEW" Then
                ' Filter migration only applies when opening, so its check box is hidden in NEW
                ' mode.
                chkMigratePreviousFilterSettings.Visible = False
            End If

            '=== Retreive stored connection info from INI file
            Try
                ' Prefills from the INI and decrypts the SQL password for display. UseWinAuth was
                ' written as "-1" or "0", and assigning that string to Checked converts it to True
                ' or False. An empty value throws, and the catch leaves the check box unchanged.
                If Session("DBProviderType").ToString.ToUpper = "JET" Then
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "DBName", Session("gs_SettingPath"))
                Else
                    txtSQLServerName.Text = ff_GetSettings("APPSETTINGS", "ServerName", Session("gs_SettingPath"))
                    txtDatabaseName.Text = ff_GetSettings("APPSETTINGS", "InitialCatalog", Session("gs_SettingPath"))
                    txtSQLUserID.Text = ff_GetSettings("APPSETTINGS", "UID", Session("gs_SettingPath"))
                    txtSQLPassword.Text = DoDecrypt(ff_GetSettings("APPSETTINGS", "PWD", Session("gs_SettingPath")))
                    chkUseWinAuth.Checked = ff_GetSettings("APPSETTINGS", "UseWinAuth", Session("gs_SettingPath"))
                End If
            Catch ex As Exception
                ' loading value into form error
            End Try

            '=======================
            Try
                Dim ls_FileAttachmentPath As String = ff_GetSettings("APPSETTINGS", "FileAttachmentPath", Session("gs_SettingPath"))
                ' An empty setting falls back to the same default attachment folder that
                ' cmdOK_Click uses.
                If ls_FileAttachmentPath = "" Then
                    ls_FileAttachmentPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2010\FileAttachment\"
                End If
                txtFileAttachment.Text = ls_FileAttachmentPath
            Catch ex As Exception
            End Try

            '=======================
            Try
                Dim ls_LogPath As String = ""
                ls_LogPath = ff_GetSettings("APPSETTINGS", "LogPath", Session("gs_SettingPath"))
                If String.IsNullOrEmpty(ls_LogPath) Then
                    ls_LogPath = Server.MapPath(".").Substring(0, Server.MapPath(".").IndexOf(":") + 1) & "\BillQuickData\2010\"
                End If
                txtLogPath.Text = ls_LogPath

                Dim ls_LogEvents As String = ""
                ls_LogEvents = ff_GetSettings("APPSETTINGS", "LogEvents", Session("gs_SettingPath"))
                If String.IsNullOrEmpty(ls_LogEvents) Then
                    ' A missing LogEvents value becomes "0", which converts to False when assigned
                    ' to the check box.
                    ls_LogEvents = "0"
                End If
                chkLogPath.Checked = ls_LogEvents
            Catch ex As Exception

            End Try
        End If

        ' Runs on postbacks too, using the session values saved on the first load. The open modes
        ' hide the company name; NEW mode shows it.
        Select Case Session("DBMode").ToString.ToUpper
            Case "OPENSAMPLE"
                lblCaption.Text = "Open Sample database"
                cmdOK.Text = "Open"
                txtCompanyName.Visible = False
                lblCompanyName.Visible = False
                If Session("DBProviderType").ToUpper = "JET" Then
                    lsTips = "Please enter full path of your BillQuick 2008 data file." & "<BR>"
                    lsTips &= "Example: C:\BillQuickData\2010\MyCompany.mdb"
                Else
                    lsTips = "Please enter your SQL Server name, database name and login credentials. By default "
                    lsTips &= "BillQuick 2010 SQL Server User ID is <b>BillQuickSQL</b> and Password is <b>admin</b>"
                End If
                cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/open_existing_company_file.htm');Nwnd.focus();")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/open_existing_company_file.htm');Nwnd.focus();")
            Case "OPEN"
                lblCaption.Text = "Open an existing database"
                cmdOK.Text = "Open"
                txtCompanyName.Visible = False
                lblCompanyName.Visible = False
                If Session("DBProviderType").ToUpper = "JET" Then
                    lsTips = "Please enter full path of your BillQuick 2010 data file." & "<BR>"
                    lsTips &= "Example: C:\BillQuickData\2010\MyCompany.mdb"
                Else
                    lsTips = "Please enter your SQL Server name, database name and login credentials. By default "
                    lsTips &= "BillQuick 2010 SQL Server User ID is <b>BillQuickSQL</b> and Password is <b>admin</b>"
                End If

                cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/open_existing_company_file.htm');Nwnd.focus();")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/open_existing_company_file.htm');Nwnd.focus();")
            Case "NEW"
                lblCaption.Text = "Create a new database"
                cmdOK.Text = "Create"
                If Session("DBProviderType").ToUpper = "JET" Then
                    lsTips = "Please enter your company name and data file name. By default "
                    lsTips &= "your data file will be created in <b>BillQuickData</b> folder on the same drive as your web site." & "<BR>"
                    lsTips &= "Example: C:\BillQuickData\2010\MyCompany.mdb"
                Else
                    lsTips = "Please enter SQL Server Name, database name and SQL Server system administrator's User ID and Password."
                End If

                txtCompanyName.Enabled = True
                lblCompanyName.Enabled = True
                ' In the browser, leaving the company name box copies its text into
                ' txtDatabaseName if that box is still empty.
                txtCompanyName.Attributes.Add("onblur", "javascript:if(document.getElementById('txtDatabaseName').value=='') document.getElementById('txtDatabaseName').value=this.value;")
                cmdHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/introduction/new_company.htm');Nwnd.focus();")
                lnkHelp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Webihelp/introduction/new_company.htm');Nwnd.focus();")
        End Select

        ' The Jet password box starts hidden on every request. Only the JET branch below shows it,
        ' and only when PWDMODE=ON is in the query string.
        txtPassword.Visible = False
        lblPassword.Visible = False

        lblTips.Text = lsTips

        ' JET hides every SQL control and the SQL check box and shows the file browse button. SQL
        ' and MSDE show the SQL panel and force chkSQLDB on, which decides the branch taken in
        ' cmdOK_Click.
        Select Case Session("DBProviderType").ToString.ToUpper
            Case "JET"
                chkUseWinAuth.Enabled = False
                txtSQLUserID.Enabled = False
                txtSQLPassword.Enabled = False
                txtSQLServerName.Enabled = False
                chkUseWinAuth.Visible = False
                txtSQLUserID.Visible = False
                txtSQLPassword.Visible = False
                txtSQLServerName.Visible = False

                txtDatabaseName.Enabled = True
                chkSQLDB.Checked = False
                chkSQLDB.Visible = False
                pnlSQLServer.Visible = False
                cmdBrowse.Visible = True

                If Request.QueryString.Item("PWDMODE") = "ON" Then
                    txtPassword.Visible = True
                    lblPassword.Visible = True
                End If

                pnlFileAttachment.Style.Item("top") = "110px"
                pnlLogFile.Style.Item("top") = "145px"

            Case "SQL", "MSDE"
                cmdBrowse.Visible = False
                chkUseWinAuth.Enabled = True
                txtSQLUserID.Enabled = True
                txtSQLPassword.Enabled = True
                txtSQLServerName.Enabled = True
                txtDatabaseName.Enabled = True
                chkSQLDB.Checked = True
                chkUseWinAuth.Visible = True
                txtSQLUserID.Visible = True
                txtSQLPassword.Visible = True
                txtSQLServerName.Visible = True
                pnlSQLServer.Visible = True
        End Select


    End Sub

    ''' <summary>
    ''' Combines the licensing and time-lock checks for the session's company name and sets
    ''' gb_InEvalMode. A time-lock result of 0 rechecks licensing with gs_ProdCode and leaves
    ''' evaluation mode. Results 999 and 1000 keep evaluation mode, default the paid-user count to
    ''' 5, and switch the product globals to the enterprise values when licensing failed. Any other
    ''' value is returned.
    ''' </summary>
    Function gf_LicKeyCheck60(ByRef pCN As OleDb.OleDbConnection) As Integer

        Dim liRetVal As Integer
        Dim liTVar As Integer

        ' VB compares a missing session value as "", so an absent company name takes the else
        ' branch.
        If Session("gs_CoName") <> "" Then
            liRetVal = gf_CheckLicensing(pCN, Session("gs_CoName"), "WS2010", "BillQuick Web Suite 2010", "2010V110")
            liTVar = gf_CheckTimeLock(Session("gs_CoName"), "WS2010", "BillQuick Web Suite 2010", "2010V110")
        Else
            gb_InEvalMode = True
            gf_LicKeyCheck60 = 0
        End If
        Select Case liTVar
            Case 0
                liRetVal = gf_CheckLicensing(pCN, Session("gs_CoName"), gs_ProdCode, "BillQuick Web Suite 2010", "2010V110")
                gb_InEvalMode = False
                gf_LicKeyCheck60 = 0
            Case 999 '# Evaluation mode
                If gvi_NumOfPaidUsers = 0 Then gvi_NumOfPaidUsers = 5
                If liRetVal <> 0 Then
                    gs_ProdFlavor = "ENT"
                    gs_ProdCode = "WS2010E"
                    gs_ProdName = "BillQuick Web Suite Enterprise"
                End If
                gb_InEvalMode = True
                gf_LicKeyCheck60 = 0
            Case 1000 '# Registered but Time lock w/o license key
                If gvi_NumOfPaidUsers = 0 Then gvi_NumOfPaidUsers = 5
                If liRetVal <> 0 Then
                    gs_ProdFlavor = "ENT"
                    gs_ProdCode = "WS2010E"
                    gs_ProdName = "BillQuick Web Suite Enterprise"
                End If
                gb_InEvalMode = True
                gf_LicKeyCheck60 = 0
            Case Else
                gb_InEvalMode = True
                gf_LicKeyCheck60 = liTVar
        End Select
    End Function

    ''' <summary>
    ''' Loads CoName from the Company table into Session("gs_CoName"). An empty result stores "",
    ''' and an error leaves the session value as it was.
    ''' </summary>
    Public Sub gp_GetCompanyInfo()
        Dim lsSelectSQL As String

        Try
            lsSelectSQL = "SELECT CoName FROM Company;"
            Dim lsCoName As String = gf_ExecuteQueryScalar(lsSelectSQL, Session("cnGlobal"))
            If lsCoName = "" Then
                Session("gs_CoName") = ""
            Else
                Session("gs_CoName") = lsCoName
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads a string value from a subkey of HKEY_CURRENT_USER. A missing subkey returns the
    ''' default, or "" when none is given. An existing subkey without the value makes GetValue yield
    ''' Nothing, and the default is not applied. The key is closed before returning.
    ''' </summary>
    Function gf_GetfromReg(ByRef keybuffer As String, ByRef KeyValue As String, Optional ByVal defaultValue As String = "") As String
        Dim sSetting As String = ""
        Dim newBuffer As String = keybuffer

        Dim sHeader As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(newBuffer)

        If sHeader Is Nothing Then
            If defaultValue <> "" Then
                sSetting = defaultValue
            End If
        Else
            sSetting = CType(sHeader.GetValue(KeyValue), String)
        End If

        If sHeader IsNot Nothing Then sHeader.Close()
        Return (sSetting)
    End Function

    ''' <summary>
    ''' Wires the browse buttons to the folderlist.aspx popup during PreRender, after click handlers
    ''' have run. The txtBox parameter names the target text box. In NEW mode the database browse
    ''' picks a folder, and in the open modes a file. The attachment and log buttons always pick
    ''' folders.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender


        If Session("DBProviderType").ToString.ToUpper = "JET" Then
            If Session("DBMode").ToString.ToUpper = "NEW" Then
                cmdBrowse.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtDatabaseName&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            Else
                cmdBrowse.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtDatabaseName&RootFolder=&FileType=mdb&SelMode=File&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
            End If
        End If

        cmdBrowseFileLink.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtFileAttachment&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseLogPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=frmNewDatabase&txtBox=txtLogPath&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

    End Sub

    ''' <summary>
    ''' Renames each BQSTable setting whose ParamName matches the LIKE pattern to the current year.
    ''' If the new name is free, the row is simply renamed. If it is taken, the existing
    ''' current-year row is deleted and the old row renamed over it, so last year's settings replace
    ''' this year's.
    ''' </summary>
    Private Sub fp_MigrateFilterSettings(ByVal pLastyearPName As String, ByVal pCurrentYear As Integer)

        Dim lsSQLStr As String = ""
        Dim lsTmp As String = ""
        Dim lrsResult As OleDb.OleDbDataReader = Nothing
        Dim lcmdFilterSettings As OleDb.OleDbCommand = Nothing
        Dim lsNewPName As String = ""

        Try
            lcmdFilterSettings = New OleDb.OleDbCommand("SELECT ParamName FROM BQSTable WHERE ParamName LIKE '" & pLastyearPName & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDb.OleDbConnection))
            lrsResult = lcmdFilterSettings.ExecuteReader()
            If lrsResult.HasRows = True Then
                While lrsResult.Read
                    ' Replace works on the string forms of both years. With a current year of
                    ' 2011, every "2010" in the name becomes "2011", not only the one the pattern
                    ' matched.
                    lsNewPName = Replace(lrsResult.Item("ParamName"), pCurrentYear - 1, pCurrentYear)
                    lsTmp = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName='" & lsNewPName & "'", Session("cnGlobal"))
                    If lsTmp = "0" Or lsTmp = "" Then
                        lsSQLStr = "UPDATE BQSTable SET ParamName='" & lsNewPName & "'" & " WHERE ParamName = '" & lrsResult.Item("ParamName") & "'"
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQLStr)
                    Else
                        ' Recounts the old name before deleting. A name that no longer exists is
                        ' left alone, and the current-year row is kept.
                        lsTmp = gf_ExecuteQueryScalar("SELECT COUNT(ParamName) FROM BQSTable WHERE ParamName='" & lrsResult.Item("ParamName") & "'", Session("cnGlobal"))
                        If lsTmp <> "0" And lsTmp <> "" Then
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "DELETE FROM BQSTable WHERE ParamName='" & lsNewPName & "'")
                            lsSQLStr = "UPDATE BQSTable SET ParamName='" & lsNewPName & "'" & " WHERE ParamName = '" & lrsResult.Item("ParamName") & "'"
                            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), lsSQLStr)
                        End If
                    End If
                End While
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
