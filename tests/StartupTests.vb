Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Tests in the xUnit collection "Site" run one at a time. Rows, ini keys and passwords a test
''' changes on Site stay for the tests after it, which is why several tests delete their rows or
''' restore the password at the end. Tests that need an unconfigured site build their own with New
''' Site() inside a Using block, which leaves the shared one alone.
''' </summary>
<Collection("Site")>
Public Class StartupTests
    ''' <summary>
    ''' The site handed in through the constructor. Most tests log in to it afresh, and the
    ''' first-run tests use a separate New Site() instead.
    ''' </summary>
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Reads the site's ini file anew on each call and returns the text after "key=" on the first
    ''' line that starts with that key. (?m) makes ^ and $ match at every line, and the lazy group
    ''' followed by \r?$ leaves out a trailing carriage return, so "DBName=C.mdb\r\n" gives "C.mdb".
    ''' A missing key gives an empty string, not an error. The key is put into the pattern
    ''' unescaped, so it must hold no regex metacharacters, as the plain keys passed here do.
    ''' </summary>
    Private Shared Function Ini(site As Site, key As String) As String
        Return Regex.Match(File.ReadAllText(Path.Combine(site.Root, "Setting/BQWEBIS2010.ini")), "(?m)^" & key & "=(.*?)\r?$").Groups(1).Value
    End Function

    ''' <summary>
    ''' Runs a scalar query on other, or on the shared Site when other is Nothing, because the
    ''' two-argument If returns its first operand unless that is Nothing. It converts the first cell
    ''' of the first row to Long, so the query must return a row, as COUNT(*) always does.
    ''' </summary>
    Private Function Count(sql As String, Optional other As Site = Nothing) As Long
        Return CLng(If(other, Site).Query(sql).Rows(0)(0))
    End Function

    ''' <summary>A browser on the login page of the configured site, not logged in.</summary>
    Private Function LoginPage() As Browser
        ' The supervisor login leaves the site set up with a data file. The browser it returns is
        ' dropped and a new client is made, so the login page comes back without that session.
        Session.LoginAsSupervisor(Site)
        Dim b = Site.NewClient()
        b.Get("Default.aspx")
        Return b
    End Function

    Private Function StartupOptions() As Browser
        Dim b = LoginPage()
        ' ReturnURL and ReturnPath are joined into the query string without URL encoding.
        ' ReturnPath names the site's own root here.
        b.Get("Admin/frmStartupOptions.aspx?ReturnURL=" & Site.BaseUrl & "default.aspx&ReturnPath=" & Site.Root)
        Return b
    End Function

    <Fact>
    Public Sub FirstRunGoesThroughStartupOptionsToANewDataFileWithItsCompanyImportsAndIniKeys()
        ' A site of its own, disposed at End Using, so the startup options this test goes through
        ' never touch the shared fixture.
        Using fresh As New Site()
            ' On a new site this login goes through the startup options and creates the data file
            ' whose company, imports and ini keys are checked below.
            Session.LoginAsSupervisor(fresh)
            Assert.Equal("Exists", Ini(fresh, "BQAPPMODE"))
            ' Ini gives an empty string both for a missing key and for an empty value, so this one
            ' check covers both.
            Assert.NotEqual("", Ini(fresh, "DataMode"))
            Assert.Equal(Session.CompanyName, fresh.Query("SELECT CoName FROM Company").Rows(0)(0))
            ' The four general activity IDs as a SQL IN list, added to both queries below. A count
            ' of 4 in each expects one row per ID in Activity and one per ID in group ALL.
            Dim gen = " IN ('GEN:SICK','GEN:VAC','GEN:HOL','GEN:COMP')"
            Assert.Equal(4L, Count("SELECT COUNT(*) FROM Activity WHERE ActivityID" & gen, fresh))
            Assert.Equal(4L, Count("SELECT COUNT(*) FROM ActivityGroupDetail WHERE AGID='ALL' AND ActivityID" & gen, fresh))
            ' The condition uses And, not AndAlso, so both counts always run. The check fails if
            ' either the account type list or the currency multiplier table is empty.
            Assert.True(Count("SELECT COUNT(*) FROM AccountTypeList", fresh) > 0 And Count("SELECT COUNT(*) FROM CurrencyMultiplier", fresh) > 0)
            Assert.Equal("JET", Ini(fresh, "DataProvider"))
            ' The ini must point both the data file Company.mdb and the FileAttachment folder,
            ' with its trailing slash, into the session's data folder for this site.
            Assert.Equal(Session.DataFolder(fresh) & "Company.mdb", Ini(fresh, "DBName"))
            Assert.Equal(Session.DataFolder(fresh) & "FileAttachment/", Ini(fresh, "FileAttachmentPath"))
        End Using
    End Sub

    <Fact>
    Public Sub UnconfiguredSiteGoesToStartupOptionsWhichOpenTheSample()
        Using fresh As New Site()
            ' Unlike the first-run test there is no supervisor login here, so the site is still
            ' unconfigured when Default.aspx is requested.
            Dim b = fresh.NewClient()
            b.Get("Default.aspx")
            Assert.Contains("Admin/frmStartupOptions.aspx", b.Url)
            ' Value "2" of the company file choice opens the sample. The assertions after it check
            ' the sample company's page and the DBName key.
            b.Click("cmdOK", Fields("radCompanyFileOptions", "2"))
            Assert.Contains("Sample Company", b.Html)
            Assert.EndsWith("Sample_Datafile2010.mdb", Ini(fresh, "DBName"))
        End Using
    End Sub

    <Fact>
    Public Sub StartupOptionsKeepTheSettingsInTheSiteWhicheverFolderTheReturnPathNames()
        ' The login only readies the shared site. A fresh client then opens the startup options
        ' with ReturnPath set to another folder.
        Session.LoginAsSupervisor(Site)
        Dim other = Session.DataFolder(Site) & "Other"
        ' The other folder gets its own Setting subfolder, so a missing ini there cannot be put
        ' down to a folder the page had no place to write into.
        Directory.CreateDirectory(Path.Combine(other, "Setting"))
        Site.NewClient().Get("Admin/frmStartupOptions.aspx?ReturnURL=" & Site.BaseUrl & "default.aspx&ReturnPath=" & other)
        Assert.False(File.Exists(Path.Combine(other, "Setting/BQWEBIS2010.ini")))
    End Sub

    <Fact>
    Public Sub StartupOptionsOpenTheSampleAndReturnOnlyToAPageOfThisSite()
        Using fresh As New Site()
            Dim b = fresh.NewClient()
            b.Get("Admin/frmStartupOptions.aspx?ReturnURL=" & fresh.BaseUrl.Replace("127.0.0.1", "localhost") & "default.aspx&ReturnPath=" & fresh.Root)
            b.Click("cmdOK", Fields("radCompanyFileOptions", "2"))
            Assert.StartsWith(fresh.BaseUrl, b.Url)
        End Using
    End Sub

    <Fact>
    Public Sub SampleDataFilePrintFindsItsReport()
        Using fresh As New Site()
            Dim b = fresh.NewClient()
            b.Get("Default.aspx")
            ' The sample is opened first, and its login then accepts the supervisor with
            ' Session.Password, the same password the configured sites use.
            b.Click("cmdOK", Fields("radCompanyFileOptions", "2"))
            b.Click("cmdOK", Fields("txtID", "SUPERVISOR", "txtPW", Session.Password))
            b.Get("Terms.aspx")
            ' The print is raised as a postback of lnkPrint on the terms page. It is enough for
            ' the answer to mention the report viewer page.
            b.PostBack("lnkPrint")
            Assert.Contains("WebiReports/Report_View.aspx", b.Html)
        End Using
    End Sub

    <Fact>
    Public Sub MainWindowTabsOfFindMemorizedInvoicesServiceFeeAndChartOfAccountsLoadTheirPages()
        ' LoginAsSupervisor returns the browser on the main window. Decoding its HTML turns &#39;
        ' back into single quotes, so the javascript: links can be matched as written.
        Dim html = Net.WebUtility.HtmlDecode(Session.LoginAsSupervisor(Site).Html)
        Assert.Contains("javascript:pageLoadfromTabs('Wbfrm_Find.aspx','ts_home','Find','tab_find')", html)
        Assert.Contains("javascript:pageLoadfromTabs('Billing/MemorizedInvoicesMain.aspx','ts_billing','Memorized Invoices','tab_memorizedinvoices')", html)
        Assert.Contains("javascript:pageLoadfromTabs('FeeSchedule/ServiceFeeSchedule.aspx','ts_management','Service Fee','tab_sfs')", html)
        Assert.Contains("javascript:pageLoadfromTabs('ChartofAccounts/ChartofAccounts.aspx','ts_accounting','Chart of Accounts','tab_chartofaccount')", html)
    End Sub

    <Fact>
    Public Sub SupervisorLogsInToTheMainWindowInEvaluationWithHomeInItsFrame()
        Dim b = Session.LoginAsSupervisor(Site)
        Assert.Contains("evaluation copy", b.Html)
        Assert.Contains("pageLoad('Home.aspx')", b.Html)
        ' Exactly one BQUsers row for the supervisor. The login adds it, and earlier logins on the
        ' shared site must not have left a second one.
        Assert.Equal(1L, Count("SELECT COUNT(*) FROM BQUsers WHERE EmployeeID='SUPERVISOR'"))
    End Sub

    <Fact>
    Public Sub LoginWithAnEmptyIdShowsItsMessage()
        Dim b = LoginPage()
        ' A User ID of one space is refused as if it were empty.
        b.Click("cmdOK", Fields("txtID", " "))
        Assert.Contains("Please enter a valid User ID.", b.Html)
    End Sub

    <Fact>
    Public Sub LoginWithAWrongPasswordIsRefused()
        Dim b = LoginPage()
        b.Click("cmdOK", Fields("txtID", "SUPERVISOR", "txtPW", "wrong"))
        Assert.Contains("Access Denied: Not a Valid User ID or Password.", b.Html)
        ' The URL check makes sure the refusal did not still move the browser on to the main
        ' window.
        Assert.DoesNotContain("wbFrmMain", b.Url)
    End Sub

    <Fact>
    Public Sub ShowTrueWritesTheDiagnosticsAndEnds()
        ' The login only readies the shared site. The diagnostics are requested by a new client
        ' that has not logged in.
        Session.LoginAsSupervisor(Site)
        Dim b = Site.NewClient()
        b.Get("Default.aspx?Show=TRUE")
        Assert.Contains("LogonUserIdentity VARIABLE", b.Html)
        ' txtID is the login form's user box. Its absence shows the page stops after the
        ' diagnostics instead of going on to render the form.
        Assert.DoesNotContain("txtID", b.Html)
    End Sub

    <Fact>
    Public Sub OpenAnExistingDataFileChecksItsVersion()
        Dim b = StartupOptions()
        ' Old.mdb is written with Mono.Data.Sqlite despite its .mdb name. It holds only a
        ' Miscellaneous table with one VersionNum value, which the open page answers with its
        ' update message.
        Dim old = Session.DataFolder(Site) & "Old.mdb"
        ' The Using block closes the connection before the page opens the file.
        Using cn As New SqliteConnection("Data Source=" & old)
            cn.Open()
            ' Call lets VB use a method call on a New expression as a statement. The one command
            ' text holds both the CREATE and the INSERT.
            Call New SqliteCommand("CREATE TABLE Miscellaneous (VersionNum TEXT); INSERT INTO Miscellaneous VALUES ('10.00');", cn).ExecuteNonQuery()
        End Using
        ' Value "0" is opening an existing data file. The page that follows takes its path in
        ' txtDatabaseName.
        b.Click("cmdOK", Fields("radCompanyFileOptions", "0"))
        b.Click("cmdOK", Fields("txtDatabaseName", old))
        Assert.Contains("needs to be updated", b.Html)
        ' After the refusal the same browser submits the site's own Company.mdb. That file is
        ' accepted, returns to default.aspx and shows the company name read back from the
        ' database.
        b.Click("cmdOK", Fields("txtDatabaseName", Session.DataFolder(Site) & "Company.mdb"))
        Assert.EndsWith("/default.aspx", b.Url)
        Assert.Contains(CStr(Site.Query("SELECT CoName FROM Company").Rows(0)(0)), b.Html)
    End Sub

    <Fact>
    Public Sub SqlServerChoiceSaysItIsNotAvailable()
        Dim b = StartupOptions()
        ' The startup options page of a configured site carries a script that sends the window to
        ' the main page. Its quotes come HTML-encoded as &#39;, so the check matches the encoded
        ' form.
        Assert.Contains("window.location=&#39;../wbFrmMain.aspx&#39;", b.Html)
        ' Choosing the SQL provider reloads the page with DataProviderType=SQL in its query
        ' string. That page takes the server, database and login boxes filled in next.
        b.Click("cmdOK", Fields("DataProvider", "radSQL"))
        Assert.Contains("DataProviderType=SQL", b.Url)
        b.Click("cmdOK", Fields("txtCompanyName", "X", "txtSQLServerName", "server", "txtDatabaseName", "db", "txtSQLUserID", "sa", "txtSQLPassword", "pw"))
        Assert.Contains("SQL Server is not available here", b.Html)
        Assert.Equal("JET", Ini(Site, "DataProvider"))
    End Sub

    <Fact>
    Public Sub FolderPickerListsTheSiteFoldersAndHandsBackTheChosenOne()
        Dim b = Site.NewClient()
        b.Get("Admin/folderlist.aspx?frm=frmNewDatabase&txtBox=txtLogPath&RootFolder=&FileType=mdb&SelMode=Folder&IsAbsolutePath=True")
        ' The tree renders each folder as a postback link. The regex takes the event argument of
        ' the link whose text is Setting, of the form sel| followed by digits and underscores, and
        ' posts it back on tv as a click on that node would.
        b.PostBack("tv", Regex.Match(b.Html, "(sel\|[0-9_]+)&#39;\)"" style=""text-decoration:none;"">Setting<").Groups(1).Value)
        ' VB strings have no escapes, so "\\" is two backslashes. A root of /srv/site becomes
        ' \\srv\\site, which inside the page's script string stands for \srv\site. The chosen
        ' folder comes back as the root plus \\Setting, aimed at the txtLogPath box.
        Assert.Contains("updateWin('" & Site.Root.Replace("/", "\\") & "\\Setting','txtLogPath')", b.Html)
    End Sub

    <Fact>
    Public Sub MobileLoginRefusesSupervisor()
        Session.LoginAsSupervisor(Site)
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        ' The supervisor ID is typed in lowercase with the right password, and it is still
        ' refused.
        b.Click("bn_login", Fields("Txt_Userid", "supervisor", "Txt_Passcode", Session.Password))
        Assert.Contains("Supervisor is not allowed to login.", b.Html)
    End Sub

    <Fact>
    Public Sub MobileLoginGoesOnToTheNavigatorAndLogoutEndsIt()
        Session.LoginAsSupervisor(Site)
        ' The inserted employee gets no security row here and signs in with its own ID as
        ' passcode. The row is deleted at the end so the shared site's employees go back as they
        ' were.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName) VALUES ('MOBILE', 'Mo', 'Bile')")
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Fields("Txt_Userid", "MOBILE", "Txt_Passcode", "MOBILE"))
        Assert.EndsWith("Mobile/mNavigator.aspx", b.Url)
        ' The mobile login adds a BQUsers row as the main login does, and the logout action below
        ' must remove it.
        Assert.Equal(1L, Count("SELECT COUNT(*) FROM BQUsers WHERE EmployeeID='MOBILE'"))
        b.Get("Mobile/Default.aspx?Action=Logout")
        Assert.EndsWith("Mobile/Default.aspx", b.Url)
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM BQUsers WHERE EmployeeID='MOBILE'"))
        Site.Query("DELETE FROM Employee WHERE EmployeeID='MOBILE'")
    End Sub

    <Fact>
    Public Sub MainWindowLoadsNamedPagesAndLinksUnreadMessages()
        Dim b = Session.LoginAsSupervisor(Site)
        ' The pageName query value chooses the page the main window loads into its frame.
        ' simpletimecard gives the simple time card.
        b.Get("wbFrmMain.aspx?pageName=simpletimecard")
        Assert.Contains("pageLoad('TimeExpense/SimpleTE.aspx'", b.Html)
        ' One unread message (MessageReaded 0) to the supervisor. The count of 1 below holds only
        ' while the shared site has no other unread message for the supervisor, and the row is
        ' deleted by its fixed MessageID at the end.
        Site.Query("INSERT INTO MessageTable (MessageID, MessageTo, MessageFrom, Message, MessageReaded) VALUES ('{6D0E7A4E-0000-4000-8000-000000000001}', 'SUPERVISOR', 'X', 'Hello', 0)")
        b.Get("wbFrmMain.aspx")
        Assert.Contains("You have 1 new Messages", b.Html)
        b.PostBack("lnkMessages")
        Assert.Contains("pageLoad('Message/MessageList.aspx'", b.Html)
        Site.Query("DELETE FROM MessageTable WHERE MessageID='{6D0E7A4E-0000-4000-8000-000000000001}'")
    End Sub

    <Fact>
    Public Sub LogoutRemovesTheUsersRowAndEndsTheSession()
        Dim b = Session.LoginAsSupervisor(Site)
        ' After the logout postback, the BQUsers row is gone and a request for the main window
        ' lands back on the login page.
        b.PostBack("lnkLogOut")
        Assert.EndsWith("/Default.aspx", b.Url)
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM BQUsers WHERE EmployeeID='SUPERVISOR'"))
        b.Get("wbFrmMain.aspx")
        Assert.EndsWith("/Default.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub HomeShowsTheSummaryAndItsApprovalTreeOpensTheSheetView()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName) VALUES ('HOME1', 'Ann', 'Lee')")
        ' An entry of 2 hours on Project One with ApprovalStatus 1. The summary shows it as the
        ' project name followed by its hours in brackets.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ProjectName, TEHours, TEDate, ApprovalStatus) VALUES ('{6D0E7A4E-0000-4000-8000-000000000002}', 'HOME1', 'P1', 'Project One', 2, datetime('now'), 1)")
        b.Get("Home.aspx")
        Assert.Contains("Time Summary", b.Html)
        Assert.Contains("Project One (2)", b.Html)
        ' The tree TN1 is posted back with the argument sel|0_0 of its first node. The answer is a
        ' script that moves the parent window to the main page's sheet view.
        b.PostBack("TN1", "sel|0_0")
        Assert.Contains("parent.location.href='wbFrmMain.aspx?pageName=sheetview'", b.Html)
        Site.Query("DELETE FROM TimeEntry WHERE EmployeeID='HOME1'; DELETE FROM Employee WHERE EmployeeID='HOME1'")
    End Sub

    <Fact>
    Public Sub HomeShowsTheSummaryOfTheEmployeePicked()
        ' Both entries are dated the first of the current month. They fall in Month on whatever
        ' day the test runs, but in Today only on the first, so only the Month row is checked.
        Dim b = Session.LoginAndSeed(Site,
            "INSERT INTO Employee (EmployeeID, EmpFName, EmpLName) VALUES ('HOME2', 'Bo', 'Day'), ('HOME3', 'Cy', 'Day');" &
            "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, aHours, TEDate, TEBillStatus) VALUES ('{6D0E7A4E-0000-4000-8000-000000000004}', 'HOME2', 'P1', 1.25, datetime('now', 'start of month'), 'N'), ('{6D0E7A4E-0000-4000-8000-000000000005}', 'HOME3', 'P1', 3.5, datetime('now', 'start of month'), 'N')")
        b.Get("Home.aspx")
        ' Picking an employee in ddEmployeeID posts back with an empty argument and reloads the
        ' summary for that employee. Its hours show with two decimals, so 3.5 appears as 3.50.
        b.PostBack("ddEmployeeID", "", Fields("ddEmployeeID", "HOME2"))
        Assert.Contains("<td>Month</td><td align='center'>0.00</td><td align='center'>1.25</td>", b.Html)
        b.PostBack("ddEmployeeID", "", Fields("ddEmployeeID", "HOME3"))
        Assert.Contains("<td>Month</td><td align='center'>0.00</td><td align='center'>3.50</td>", b.Html)
    End Sub

    <Fact>
    Public Sub HomeOpensDueMemorizedInvoicesOncePerSession()
        Session.LoginAsSupervisor(Site)
        ' An active project, a transaction on it, and a recurring schedule for the supervisor that
        ' started seven days ago, with ProcessCounter 0 and isInActive 0.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('MEMO1', 'Memo', 'Active'); " &
                   "INSERT INTO TransactionTable (TransactionID, ProjectID) VALUES ('{6D0E7A4E-0000-4000-8000-000000000003}', 'MEMO1'); " &
                   "INSERT INTO RecurringSchedules (TransactionID, ProcessCounter, isInActive, EmployeeID, StartDate, RecurOption, RecurValue) VALUES ('{6D0E7A4E-0000-4000-8000-000000000003}', 0, 0, 'SUPERVISOR', datetime('now', '-7 days'), 1, 0)")
        ' A new login after the inserts starts the session whose first Home page must open the
        ' memorized invoices list. The first login above only readies the site for the inserts.
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Home.aspx")
        Assert.Contains("window.open('Billing/MemorizedInvoicesList.aspx'", b.Html)
        ' A second Home page in the same session must not open the list again.
        b.Get("Home.aspx")
        Assert.DoesNotContain("MemorizedInvoicesList.aspx", b.Html)
        Site.Query("DELETE FROM RecurringSchedules WHERE EmployeeID='SUPERVISOR'; DELETE FROM TransactionTable WHERE ProjectID='MEMO1'; DELETE FROM Project WHERE ProjectID='MEMO1'")
    End Sub

    <Fact>
    Public Sub SessionEndRemovesTheUsersRow()
        ' Mono never times a session out (its cache stops its expiry timer); a page that abandons the session
        ' ends it with its values, as a timeout would, and so runs Global.asax's Session_End
        Dim b = Session.LoginAsSupervisor(Site)
        ' The page is written into the site root and requested by the logged-in browser, so it
        ' abandons that browser's session.
        File.WriteAllText(Path.Combine(Site.Root, "EndSession.aspx"), "<%@ Page Language=""C#"" %><% Session.Abandon(); %>")
        Assert.Equal(1L, Count("SELECT COUNT(*) FROM BQUsers WHERE EmployeeID='SUPERVISOR'"))
        b.Get("EndSession.aspx")
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM BQUsers WHERE EmployeeID='SUPERVISOR'"))
    End Sub

    <Fact>
    Public Sub LicenceKeyIsRefusedAndNothingIsSaved()
        Dim b = Session.LoginAsSupervisor(Site)
        b.PostBack("lnkLicense")
        Assert.EndsWith("/frmlicense.aspx", b.Url)
        ' Both the licence key and the registration key go with lnkSave. The refusal must leave
        ' BQLicense empty.
        b.PostBack("lnkSave", "", Fields("txtLicKey", "1234-5678", "txtRegKey", "ABCD"))
        Assert.Contains("Invalid License Key", b.Html)
        Assert.Equal(0L, Count("SELECT COUNT(*) FROM BQLicense"))
        ' lnkClose takes the browser back to the main window.
        b.PostBack("lnkClose")
        Assert.EndsWith("/wbFrmMain.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub ChangedPasswordIsTakenByTheNextLogin()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("changePwd.aspx")
        b.PostBack("lnkSave", "", Fields("txtPW", Session.Password, "txtNewPwd", "secret", "txtConfirmPwd", "secret"))
        Assert.Contains("Password changed successfully.", b.Html)
        ' A new client without the first browser's session, so the logins below are judged only
        ' against the stored password.
        Dim again = Site.NewClient()
        again.Get("Default.aspx")
        again.Click("cmdOK", Fields("txtID", "SUPERVISOR", "txtPW", Session.Password))
        Assert.Contains("Access Denied", again.Html)
        again.Click("cmdOK", Fields("txtID", "SUPERVISOR", "txtPW", "secret"))
        Assert.EndsWith("/wbFrmMain.aspx", again.Url)
        ' The password is changed back to Session.Password, because the other tests log in with
        ' it.
        again.Get("changePwd.aspx")
        again.PostBack("lnkSave", "", Fields("txtPW", "secret", "txtNewPwd", Session.Password, "txtConfirmPwd", Session.Password))
    End Sub

    <Fact>
    Public Sub UserWithoutASecurityRowChangesThePasswordAndLogsInWithIt()
        Session.LoginAndSeed(Site, "INSERT INTO Employee (EmployeeID, EmpFName, EmpLName) VALUES ('NOSEC', 'No', 'Sec')")
        Dim b = Site.NewClient()
        b.Get("Default.aspx")
        b.Click("cmdOK", Fields("txtID", "NOSEC", "txtPW", "NOSEC"))
        b.Get("changePwd.aspx")
        b.PostBack("lnkSave", "", Fields("txtPW", "NOSEC", "txtNewPwd", "newpass", "txtConfirmPwd", "newpass"))
        ' A new client, so the login below is checked against the changed password alone.
        Dim again = Site.NewClient()
        again.Get("Default.aspx")
        again.Click("cmdOK", Fields("txtID", "NOSEC", "txtPW", "newpass"))
        Assert.EndsWith("/wbFrmMain.aspx", again.Url)
    End Sub

    <Fact>
    Public Sub ChangePasswordRefusesAWrongOldPassword()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("changePwd.aspx")
        b.PostBack("lnkSave", "", Fields("txtPW", "wrong", "txtNewPwd", "x", "txtConfirmPwd", "x"))
        ' The new and confirmation passwords match, so the refusal comes from the old password
        ' alone.
        Assert.Contains("You have entered invalid password.", b.Html)
    End Sub

    <Fact>
    Public Sub SecurityOnUserWithoutExpenseLogRightsGetsTheMenuAlertAndThePermissionMessage()
        ' SECEL has every right but the expense log (main right 10); the SUPERVISOR row's first flag turns security on
        Session.LoginAndSeed(Site, "INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('SECEL', 'Sec', 'Active');" & Session.SecurityRows("SECEL", 0, 10))
        ' The menu puts the expense log behind a security alert while the user preference tab
        ' still loads, both matched in HTML-encoded form. Requesting the expense log page directly
        ' returns the permission message at the very start of the response.
        Dim b = Session.LoginWithSecurityOn(Site, "SECEL")
        Assert.Contains("showSecurityAlert(&#39;Simple Expense Log&#39;)", b.Html)
        Assert.Contains("pageLoadfromTabs(&#39;UserPreference.aspx&#39;", b.Html)
        b.Get("TimeExpense/SimpleEL.aspx")
        Assert.StartsWith("<center><font face=Arial><b>You do not have permission to access this page.", b.Html)
    End Sub

    <Fact>
    Public Sub SupervisorLogsInWithSecurityOn()
        Session.LoginAsSupervisor(Site)
        ' The first login readies the site. The supervisor login then runs again inside
        ' WithSecurityOn, and the test passes if that call completes without throwing.
        Session.WithSecurityOn(Site, Sub() Session.LoginAsSupervisor(Site))
    End Sub

    <Fact>
    Public Sub SampleDataFilePrintsAJointInvoiceWithItsDefaultTemplate()
        Using fresh As New Site()
            ' The site's own sample file, opened as an existing data file (Open the sample copies it once per machine).
            Dim b = fresh.NewClient()
            b.Get("Default.aspx")
            b.Click("cmdOK", Fields("radCompanyFileOptions", "0"))
            b.Click("cmdOK", Fields("txtDatabaseName", Path.Combine(fresh.Root, "Admin/Setting/Sample_Datafile2010.mdb")))
            b.Click("cmdOK", Fields("txtID", "SUPERVISOR", "txtPW", Session.Password))
            ' One billable, posted 2-hour entry at rate 100 for EMP1 on PROJ1: with activity
            ' CONSULT:GEN, IDs that must exist in the sample file. Its bill status is N.
            fresh.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) " &
                        "VALUES ('{5A000000-0000-0000-0000-000000000001}', 'EMP1', 'PROJ1:', 'CONSULT:GEN', '2025-03-03 00:00:00', 2, 2, 100, -1, -1, 1, 'N', '2025-03-03 00:00:00')")
            b.Get("Billing/BR.aspx")
            ' The custom period, in month/day/year, covers the entry's date, and the client range
            ' is CLIENT1 alone.
            b.PostBack("lnkRefresh", "", Fields("txtIDFrom", "CLIENT1", "txtIDTo", "CLIENT1", "cmbPeriod", "Custom", "txtDateFrom", "3/1/2025", "txtDateTo", "3/31/2025"))
            ' ctl02 is the first data row of the ASP.NET grid, after the header at ctl01. Ticking
            ' both its bill and joint boxes processes that row as a joint invoice.
            b.PostBack("lnkProcess", "", Fields("gridBR$ctl02$chkBill", "on", "gridBR$ctl02$chkJoint", "on"))
            b.Get("Billing/InvReview.aspx")
            b.PostBack("lnkRefresh")
            ' The first invoice of the review grid is selected and printed. It is enough for the
            ' answer to point at the report viewer.
            b.PostBack("gridIR$ctl02$lnkSelect")
            b.PostBack("lnkPrint")
            Assert.Contains("Report_View.aspx", b.Html)
        End Using
    End Sub

    <Fact>
    Public Sub HomeTodayAndMonthLeaveOutTomorrowAndNextMonth()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, EmpLName) VALUES ('HOME4', 'Di', 'Day')")
        ' The two dates are tomorrow and the first of next month. AddDays(1 - Day) steps back to
        ' the first of this month and AddMonths(1) moves to the next, so if today were 2026-01-20
        ' they would be 2026-01-21 and 2026-02-01. On a month's last day both fall in the next
        ' month, and the Today and Month rows still count neither.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, aHours, TEDate, TEBillStatus) VALUES ('{6D0E7A4E-0000-4000-8000-000000000006}', 'HOME4', 'P1', 2, '" & Date.Today.AddDays(1).ToString("yyyy-MM-dd") & " 00:00:00', 'N'), ('{6D0E7A4E-0000-4000-8000-000000000007}', 'HOME4', 'P1', 4, '" & Date.Today.AddDays(1 - Date.Today.Day).AddMonths(1).ToString("yyyy-MM-dd") & " 00:00:00', 'P')")
        b.Get("Home.aspx")
        b.PostBack("ddEmployeeID", "", Fields("ddEmployeeID", "HOME4"))
        Assert.Contains("<tr><td>Today</td><td align='center'>0.00</td><td align='center'>0.00</td>", b.Html)
        Assert.Contains("<tr><td>Month</td><td align='center'>0.00</td>", b.Html)
        Site.Query("DELETE FROM TimeEntry WHERE EmployeeID='HOME4'; DELETE FROM Employee WHERE EmployeeID='HOME4'")
    End Sub
End Class
