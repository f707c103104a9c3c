Imports System.Net
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

''' <summary>Settings and administration pages, driven through the served pages as SUPERVISOR, on a site of
''' their own: their jobs change settings, post entries and relabel for the whole data file.</summary>
<Collection("Settings")>
Public Class SettingsTests
    ''' <summary>
    ''' The Site fixture of the "Settings" collection. Every test here shares one site and one data
    ''' file, so each test inserts rows under its own IDs (AAP, WU1, NS1, MC1…) and asserts only on
    ''' those rows, never on table-wide totals that other tests could change.
    ''' </summary>
    Private ReadOnly Site As Site

    ''' <summary>
    ''' xUnit passes in the collection's single Site instance, so the same object is handed to every
    ''' test class instance in the collection.
    ''' </summary>
    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Each call opens a new browser session. The first call on the site also runs Session's first
    ''' run, which creates the data file. Tests that query the database call this first, even when
    ''' they discard the browser (as the read-only and workspace access tests do).
    ''' </summary>
    Private Function Login() As Browser
        Return Session.LoginAsSupervisor(Site)
    End Function

    ''' <summary>Clicks an image button as a browser does (name.x, name.y).</summary>
    Private Shared Function Img(b As Browser, name As String, Optional fields As Dictionary(Of String, String) = Nothing) As String
        ' When fields is given, the caller's dictionary itself gets the .x/.y keys added. Only the
        ' named fields and the click are posted, so any input the test leaves out is sent as
        ' absent.
        Dim all = If(fields, New Dictionary(Of String, String))
        ' A browser submits an image input as name.x and name.y click coordinates, and the page
        ' recognises the click by those keys. The value 1 is just a point inside the image.
        all(name & ".x") = "1"
        all(name & ".y") = "1"
        Return b.Post(all)
    End Function

    ''' <summary>
    ''' Gives the first column of the first row as text. It returns Nothing only when the query
    ''' returns no rows, so Assert.Null on it checks that no row matched, and If(Scalar(...),
    ''' default) falls back only in that case.
    ''' </summary>
    Private Function Scalar(sql As String) As String
        Dim t = Site.Query(sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0).ToString())
    End Function

    Private Shared Function Value(b As Browser, name As String) As String
        ' Finds the first input tag whose name attribute is exactly the given name. Attribute
        ' order does not matter because the value is then searched inside that tag alone.
        Dim tag = Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
        ' Decodes entities in the value, so a value posted as O'Brien and rendered as O&#39;Brien
        ' compares equal. Gives "" when the tag or its value attribute is missing.
        Return WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ''' <summary>The generated name of a control of the grid row that shows the given text.</summary>
    Private Shared Function RowControl(b As Browser, rowText As String, control As String) As String
        ' Finds the text as a whole cell content (>text<), then lazily takes the first generated
        ' name after it of the form id$ctlN$control. For a row rendered as ">Edit A<" followed by
        ' "grid$ctl03$ctl00", this returns "grid$ctl03$ctl00". Because \w cannot match $, any
        ' prefix before the grid's own ID is left out. Singleline lets the search cross line
        ' breaks. The result is "" when nothing matches.
        Return Regex.Match(b.Html, ">" & Regex.Escape(rowText) & "<.*?(\w+\$ctl\d+\$" & control & ")", RegexOptions.Singleline).Groups(1).Value
    End Function

    Private Shared Function Named(b As Browser, pattern As String) As String
        ' The pattern is inserted as a regex fragment without escaping, and the first match on the
        ' page wins. Without a row text, this finds footer-row controls or the first data row's
        ' control.
        Return Regex.Match(b.Html, "(\w+\$ctl\d+\$" & pattern & ")").Groups(1).Value
    End Function

    ' ---- GlobalSettings.aspx

    <Fact>
    Public Sub GlobalSettings_ShowsTheStoredSettings()
        Dim b = Login()
        ' Deleting before inserting leaves exactly one FRMREPORTS_AGING row, whatever the data
        ' file held or an earlier run left behind.
        Site.Query("DELETE FROM BQSTable WHERE ParamName = 'FRMREPORTS_AGING'")
        Site.Query("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('FRMREPORTS_AGING', '45')")
        b.Get("GlobalSettings.aspx")
        Assert.Equal("45", Value(b, "txtAgingPeriod"))
        Assert.Matches("<option selected=""selected"" value=""GEN:VAC"">", b.Html)
    End Sub

    <Fact>
    Public Sub GlobalSettings_StatementTemplatePickersFillTheirOwnBoxes()
        Dim html = Login().Get("GlobalSettings.aspx")
        ' Each browse button carries, in its script, the txtBox parameter naming the text box the
        ' picker fills. The trailing & keeps txtDSHnte from also matching a longer box name.
        Assert.Matches("id=""cmdBrowseSHnte""[^>]*txtBox=txtDSHnte&", html)
        Assert.Matches("id=""cmdBrowseSRnte""[^>]*txtBox=txtDSRnte&", html)
    End Sub

    <Fact>
    Public Sub GlobalSettings_RecurringInvoiceAndRetainerPickersFillTheirOwnBoxes()
        Dim html = Login().Get("GlobalSettings.aspx")
        Assert.Matches("id=""cmdBrowseRecurring""[^>]*txtBox=txtRecurring&", html)
        Assert.Matches("id=""cmdBrowseRetainer""[^>]*txtBox=txtDSRetainer&", html)
    End Sub

    <Fact>
    Public Sub GlobalSettings_SavesTheNumberingAndTheEncryptedSmtpPassword()
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        ' Only these three fields are posted with the save. The invoice number keeps its numeric
        ' part in braces, the form the page requires (see the refusal test below).
        Img(b, "cmdSave", Fields("itxtLastPrintInvoice", "INV-{2000}", "txtOutGoingMailServer", "mail.example.com", "txtPassword", "secret"))
        Assert.Equal("INV-{2000}", Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'GENERAL_LASTINVNUM'"))
        Assert.Equal("mail.example.com", Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'SMTPOUTGOINGMAILSERVER'"))
        Dim stored = Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'SMTPPASSWORD'")
        ' The test fixes only that something was stored and that it is not the typed text; it does
        ' not check the stored form any further.
        Assert.False(String.IsNullOrEmpty(stored) OrElse stored = "secret")
    End Sub

    <Fact>
    Public Sub GlobalSettings_SavesTheCultureIntoWebConfig()
        ' The original web.config text is read before the save so it can be put back.
        Dim config = Path.Combine(Site.Root, "web.config"), original = File.ReadAllText(config)
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        Img(b, "cmdSave", Fields("ddCulture", "en-GB"))
        Dim saved = File.ReadAllText(config)
        ' The file is restored before asserting, so a failing assertion still leaves the site's
        ' culture as it was for later tests.
        File.WriteAllText(config, original)
        Assert.Contains("culture=""en-GB""", saved)
    End Sub

    <Fact>
    Public Sub GlobalSettings_RefusesAnInvoiceNumberWithoutBraces()
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        ' 77 is a marker value. The refusal must stop the whole save, so MAX_RECORDS must not take
        ' it even though it was posted alongside the bad number.
        Img(b, "cmdSave", Fields("itxtLastPrintInvoice", "INV-3000", "itxtMaxRecords", "77"))
        Assert.Contains("Please enclose the numerical part in curly brackets.", b.Html)
        Assert.NotEqual("77", Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName = 'MAX_RECORDS'"))
    End Sub

    <Fact>
    Public Sub GlobalSettings_AutoApprovePostsTheUnpostedEntries()
        Dim b = Login()
        Site.Query("INSERT INTO Project (ProjectID, ProjectName) VALUES ('AAP', 'Auto approve')")
        ' Both entries start with the posted flag 0. The asserts below expect -1 afterwards, the
        ' value these flag columns hold for true.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, TEPosted) VALUES ('{A0000000-0000-0000-0000-000000000001}', 'SUPERVISOR', 'AAP', '2020-01-02', 2, 0)")
        Site.Query("INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ELDate, ELUnits, ELPosted) VALUES ('{A0000000-0000-0000-0000-000000000002}', 'SUPERVISOR', 'AAP', '2020-01-02', 1, 0)")
        b.Get("GlobalSettings.aspx")
        ' The two applies are posted one after the other on the same page. The success message
        ' checked below comes from the second response.
        Img(b, "cmdApplyAutoApproveTE", Fields("chkTEAuto", "on"))
        Img(b, "cmdApplyAutoApproveEL", Fields("chkAppExpLog", "on"))
        Assert.Contains("Update was successful!", b.Html)
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM TimeEntry WHERE ProjectID = 'AAP' AND TEPosted = -1"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ExpenseLog WHERE ProjectID = 'AAP' AND ELPosted = -1"))
        ' Besides posting the entries, both applies mark the project itself, giving "-1|-1" once
        ' both flags are set.
        Assert.Equal("-1|-1", Scalar("SELECT AutoApproveTE || '|' || AutoApproveEL FROM Project WHERE ProjectID = 'AAP'"))
    End Sub

    <Fact>
    Public Sub GlobalSettings_TestSmtpSendsToTheMailServerOfTheSettings()
        ' Port 0 lets the system pick a free port. The port actually bound is read from
        ' LocalEndpoint when filling the settings form.
        Dim sink = New TcpListener(IPAddress.Loopback, 0)
        sink.Start()
        Dim received = ""
        ' The thread stores what the sink received in the captured variable. Its empty Catch means
        ' a failed exchange leaves received as "", so the Subject assert fails rather than an
        ' unhandled thread exception ending the test process.
        Dim server = New Threading.Thread(Sub()
                                              Try
                                                  received = ServeOneMail(sink)
                                              Catch
                                              End Try
                                          End Sub)
        server.Start()
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        Img(b, "cmdSave", Fields("txtOutGoingMailServer", "127.0.0.1", "txtPortNo", CType(sink.LocalEndpoint, IPEndPoint).Port.ToString(), "txtOutGoingEmailAdd", "admin@example.com", "ddDeliveryMethod", "Network", "ddAuthenticate", "Anonymous"))
        Img(b, "cmdTestSMTP")
        ' The 30-second limit keeps the test from hanging if no mail ever arrives. If the thread
        ' is still blocked in accept, stopping the listener makes the accept throw, and the
        ' thread's catch absorbs that.
        server.Join(30000)
        sink.Stop()
        Assert.Contains("Testing successful, Settings OK", b.Html)
        Assert.Contains("Subject: Web Suite Test Message", received)
    End Sub

    ''' <summary>A minimal SMTP server that takes one message and returns what it was sent.</summary>
    Private Shared Function ServeOneMail(listener As TcpListener) As String
        ' Exactly one client is accepted. The reader and writer share the connection's stream, and
        ' the Using block closes all of them when the exchange ends.
        Using client = listener.AcceptTcpClient(), stream = client.GetStream(), reader = New StreamReader(stream), writer = New StreamWriter(stream)
            ' Without flushing after each write, replies would sit in the writer's buffer while
            ' the client waited for them, and both sides would stall.
            writer.AutoFlush = True
            ' An SMTP client waits for the server's 220 greeting before it sends its first
            ' command.
            writer.Write("220 sink" & vbCrLf)
            Dim text = "", line = reader.ReadLine()
            Do While line IsNot Nothing
                ' Every command and message line is collected with a line feed, so the returned
                ' text holds the headers, including the Subject line asserted on.
                text &= line & vbLf
                ' After DATA the client sends the message until a line holding a single dot. Only
                ' then is 250 returned, accepting the message.
                If line.StartsWith("DATA") Then
                    writer.Write("354 go" & vbCrLf)
                    Do
                        line = reader.ReadLine()
                        text &= line & vbLf
                    Loop Until line = "."
                    writer.Write("250 ok" & vbCrLf)
                ElseIf line.StartsWith("QUIT") Then
                    writer.Write("221 bye" & vbCrLf)
                    Exit Do
                Else
                    writer.Write("250 ok" & vbCrLf)
                End If
                line = reader.ReadLine()
            Loop
            Return text
        End Using
    End Function

    <Fact>
    Public Sub GlobalSettings_CloseReturnsToTheNavigator()
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        Img(b, "cmdClose")
        Assert.Contains("LogoutNavigator(false);", b.Html)
    End Sub

    <Fact>
    Public Sub GlobalSettings_FolderPickerOpensOnTheInvoiceTemplates()
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        ' The window.open URL sits inside an HTML-encoded onClick attribute: quotes appear as
        ' &#39; and ampersands as &amp;. The group runs up to the closing &#39; while allowing
        ' &amp; sequences, and decoding turns "…frm=GlobalSettings&amp;txtBox=…" into
        ' "…frm=GlobalSettings&txtBox=…".
        Dim url = WebUtility.HtmlDecode(Regex.Match(b.Html, "id=""cmdBrowseFixed"" onClick=""[^""]*window.open\(&#39;([^&]*(?:&amp;[^&]*)*)&#39;").Groups(1).Value)
        Assert.StartsWith("folderlist.aspx?frm=GlobalSettings&txtBox=txtDIFixed&RootFolder=Invoices", url)
        ' The decoded URL is relative, so it can be fetched directly as the next page.
        b.Get(url)
        Assert.Matches("<a[^>]*>[^<]*Invoices</a>", b.Html)
    End Sub

    ' ---- CustomLabel.aspx

    Private Shared Sub SaveLabel(b As Browser, table As String, field As String, caption As String, Optional status As String = "0")
        ' Posts the hidden fields the label page's own script fills before lnkUpdate. As the tests
        ' below bear out, hidoprstatus "0" saves the caption for one table and "1" saves it for
        ' every table that has the field.
        b.PostBack("lnkUpdate", fields:=Fields("lblTableName", table, "lblFieldName", field, "txtcaption", caption, "cmbDataType", "String", "txtMask", "", "hidoprstatus", status))
    End Sub

    <Fact>
    Public Sub CustomLabel_UpdatesACaption()
        Dim b = Login()
        b.Get("CustomLabel.aspx")
        SaveLabel(b, "Estimate", "Caption", "Quote")
        Assert.Contains("Data Updated Successfully", b.Html)
        Assert.Equal("Quote", Scalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName = 'Caption'"))
        ' Besides the stored row, the grid row of the changed field now carries the new caption
        ' and the check image.
        Assert.Matches("Quote\|\|[^>]*><img src=""Check.gif""", b.Html)
    End Sub

    <Fact>
    Public Sub CustomLabel_GlobalFieldGoesToEveryTableItBelongsTo()
        Dim b = Login()
        b.Get("CustomLabel.aspx")
        SaveLabel(b, "Client", "Zip Label", "Postcode", "1")
        ' A status of 1 writes one row per table that has the field, which is six here.
        Assert.Equal("6", Scalar("SELECT COUNT(*) FROM CustomLabel WHERE cFieldName = 'Zip Label' AND cFieldCaption = 'Postcode'"))
    End Sub

    <Fact>
    Public Sub CustomLabel_ResetsByFieldByTableAndAll()
        Dim b = Login()
        b.Get("CustomLabel.aspx")
        SaveLabel(b, "Budget", "Caption", "Plan")
        SaveLabel(b, "Budget", "Custom1", "Phase")
        SaveLabel(b, "Purchase Order", "Caption", "Order")
        ' On delete, status "0" removes one field of one table. Budget had two labels, Caption and
        ' Custom1, so one is left.
        b.PostBack("lnkDelete", fields:=Fields("lblTableName", "Budget", "lblFieldName", "Custom1", "hidoprstatus", "0"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM CustomLabel WHERE cTableName = 'Budget'"))
        ' Status "3" with an empty field name removes every label of that table. The Purchase
        ' Order label, saved just above, must survive.
        b.PostBack("lnkDelete", fields:=Fields("lblTableName", "Budget", "lblFieldName", "", "hidoprstatus", "3"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM CustomLabel WHERE cTableName = 'Budget'"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM CustomLabel WHERE cTableName = 'Purchase Order'"))
        ' Status "2" removes every label in the table, whichever table name is posted with it.
        b.PostBack("lnkDelete", fields:=Fields("lblTableName", "Custom Label", "lblFieldName", "", "hidoprstatus", "2"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM CustomLabel"))
        Assert.Contains("Data Deleted Successfully", b.Html)
    End Sub

    ' ---- Terms.aspx

    Private Sub AddTermRow(name As String, days As Integer)
        ' The key is a new braced upper-case GUID, so repeated runs never clash. The name goes
        ' into the SQL as a literal, so callers pass names without apostrophes.
        Site.Query("INSERT INTO TermsTable (TermID, Name, GraceDays) VALUES ('{" & Guid.NewGuid().ToString().ToUpper() & "}', '" & name & "', " & days & ")")
    End Sub

    <Fact>
    Public Sub Terms_AddsATerm()
        Dim b = Login()
        b.Get("Terms.aspx")
        ' The insert link and the new-row boxes sit in the grid's footer, and their generated
        ' names are found on the page. The posted field keys are those names.
        b.PostBack(Named(b, "lnkInsert"), fields:=Fields(Named(b, "txtNewName"), "Net 10", Named(b, "txtNewDays"), "10"))
        Assert.Equal("10", Scalar("SELECT GraceDays FROM TermsTable WHERE Name = 'Net 10'"))
        Assert.Contains(">Net 10<", b.Html)
    End Sub

    <Fact>
    Public Sub Terms_EditsTheChosenTerm()
        Dim b = Login()
        AddTermRow("Edit A", 5)
        AddTermRow("Edit B", 6)
        b.Get("Terms.aspx")
        ' RowControl gives, for example, "grid$ctl03$ctl00" for the row's first control. Removing
        ' "$ctl00" leaves the row prefix "grid$ctl03", which the edit boxes' names extend.
        Dim row = RowControl(b, "Edit A", "ctl00").Replace("$ctl00", "")
        ' The first postback of the row's control puts that row in edit mode, where the
        ' txtEditName and txtEditDays boxes exist.
        b.PostBack(row & "$ctl00")
        ' The same control posted again, now with the edited values, saves them. The assert on
        ' Edit B below shows that only the chosen row changed.
        b.PostBack(row & "$ctl00", fields:=Fields(row & "$txtEditName", "Edit A2", row & "$txtEditDays", "7"))
        Assert.Equal("7", Scalar("SELECT GraceDays FROM TermsTable WHERE Name = 'Edit A2'"))
        Assert.Equal("6", Scalar("SELECT GraceDays FROM TermsTable WHERE Name = 'Edit B'"))
    End Sub

    <Fact>
    Public Sub Terms_DeletesATerm()
        Dim b = Login()
        AddTermRow("Delete Me", 3)
        b.Get("Terms.aspx")
        ' Clicks the delete image of the row showing "Delete Me", so any other terms in the table
        ' are left alone.
        Img(b, RowControl(b, "Delete Me", "imgDeleteButton"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM TermsTable WHERE Name = 'Delete Me'"))
    End Sub

    <Fact>
    Public Sub Terms_FindsByName()
        Dim b = Login()
        AddTermRow("Find Me", 1)
        AddTermRow("Other Z", 2)
        b.Get("Terms.aspx")
        ' "Find" matches "Find Me" but not "Other Z", so the find narrows the grid to matching
        ' names.
        Img(b, "cmdFind", Fields("txtFind", "Find"))
        Assert.Contains(">Find Me<", b.Html)
        Assert.DoesNotContain(">Other Z<", b.Html)
    End Sub

    <Fact>
    Public Sub Terms_RefusesGraceDaysBeyondAYear()
        Dim b = Login()
        b.Get("Terms.aspx")
        ' 400 is outside the 0–365 range the page allows. The assert below checks that the row was
        ' not added despite the insert.
        b.PostBack(Named(b, "lnkInsert"), fields:=Fields(Named(b, "txtNewName"), "Too Long", Named(b, "txtNewDays"), "400"))
        Assert.Contains("Value should  be between 0 to 365", b.Html)
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM TermsTable WHERE Name = 'Too Long'"))
    End Sub

    <Fact>
    Public Sub Terms_PrintOpensTheReport()
        Dim b = Login()
        b.Get("Terms.aspx")
        Img(b, "cmdPrint")
        Assert.Contains("WebiReports/Report_View.aspx", b.Html)
    End Sub

    ' ---- WebUserMaint.aspx

    <Fact>
    Public Sub WebUsers_GrantsAndRemovesWebAccess()
        Dim b = Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, EmpFName, IsSub) VALUES ('WU1', 'Web', 'One', 0)")
        b.Get("WebUserMaint.aspx")
        ' Fifty rows per page brings the newly inserted employee onto the first page.
        b.PostBack("ddRows", fields:=Fields("ddRows", "50"))
        ' The checkbox is the input just before the cell holding WU1. Its generated name is reused
        ' for both saves and for the check below.
        Dim box = Regex.Match(b.Html, "name=""([^""]+ichkWebUsers)""[^>]*/></td><td>WU1<").Groups(1).Value
        ' A checked box posts "on". Posting "" on the second save clears it, and after that save
        ' the user's WebUsers row is gone.
        Img(b, "ibtnSave", Fields(box, "on"))
        Assert.Equal("WS2010E", Scalar("SELECT Misc1 FROM WebUsers WHERE EmployeeID = 'WU1'"))
        b.Get("WebUserMaint.aspx")
        b.PostBack("ddRows", fields:=Fields("ddRows", "50"))
        ' A fresh load shows the box checked, so the grant was stored and not merely echoed back
        ' by the postback.
        Assert.Matches("name=""" & Regex.Escape(box) & """ checked=""checked""[^>]*/></td><td>WU1<", b.Html)
        Img(b, "ibtnSave", Fields(box, ""))
        Assert.Null(Scalar("SELECT Misc1 FROM WebUsers WHERE EmployeeID = 'WU1'"))
    End Sub

    <Fact>
    Public Sub WebUsers_FiltersAndSorts()
        Dim b = Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, IsSub) VALUES ('WF1', 'Staff', 0)")
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, IsSub) VALUES ('WF2', 'Contractor', -1)")
        b.Get("WebUserMaint.aspx")
        ' Collects the option values of the show-list drop-down in page order. Index 2 lists WF2
        ' but not WF1, whose IsSub values differ, and index 1 does the reverse.
        Dim shows = Regex.Matches(Regex.Match(b.Html, "name=""ddShowList"".*?</select>", RegexOptions.Singleline).Value, "value=""([^""]*)""").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
        b.PostBack("ddShowList", fields:=Fields("ddShowList", shows(2)))
        Assert.Contains("<td>WF2</td>", b.Html)
        Assert.DoesNotContain("<td>WF1</td>", b.Html)
        b.PostBack("ddShowList", fields:=Fields("ddShowList", shows(1)))
        Assert.Contains("<td>WF1</td>", b.Html)
        Assert.DoesNotContain("<td>WF2</td>", b.Html)
        For i = 1 To 2
            ' The Last Name header link's postback target is read from each new page. Two clicks
            ' leave the list sorted descending, as the assert expects.
            b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">Last Name<").Groups(1).Value)
        Next
        ' Takes the last-name cell of each row. [^<&]+ skips cells holding encoded text, such as
        ' empty ones rendered as entities.
        Dim names = Regex.Matches(b.Html, "</td><td>[^<]*</td><td>([^<&]+)</td><td>[^<]*</td>\s*</tr>").Cast(Of Match).Select(Function(m) m.Groups(1).Value).ToList()
        ' The list must already equal its own case-insensitive descending sort.
        Assert.Equal(names.OrderByDescending(Function(n) n, StringComparer.OrdinalIgnoreCase).ToList(), names)
    End Sub

    ' ---- NamedSecuritySettingsPage.aspx

    <Fact>
    Public Sub NamedSecurity_DeletesATemplateAndResetsItsUsers()
        Dim b = Login()
        ' The template has rows for two modules, and the employee uses it by name. Deleting the
        ' template must remove both rows and send the employee back to "Default".
        Site.Query("INSERT INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (0, 'Night Shift', '|1|1|')")
        Site.Query("INSERT INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (7, 'Night Shift', '1|0|')")
        Site.Query("INSERT INTO Employee (EmployeeID, IsSub, EmpNSS) VALUES ('NS1', 0, 'Night Shift')")
        b.Get("NamedSecuritySettingsPage.aspx")
        Img(b, "btnDel", Fields("cmdTemplate", "Night Shift"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName = 'Night Shift'"))
        Assert.Equal("Default", Scalar("SELECT EmpNSS FROM Employee WHERE EmployeeID = 'NS1'"))
    End Sub

    <Fact>
    Public Sub NamedSecurity_KeepsTheStandardTemplates()
        Dim b = Login()
        ' INSERT OR IGNORE makes sure a Full Access row exists without failing when the data file
        ' already has one.
        Site.Query("INSERT OR IGNORE INTO EmpSecurityTemplate (ModuleID, SettingName, Settings) VALUES (7, 'Full Access', '1|1|')")
        b.Get("NamedSecuritySettingsPage.aspx")
        Img(b, "btnDel", Fields("cmdTemplate", "Full Access"))
        Assert.Contains("Cannot delete the standard Security Template", b.Html)
        Assert.NotEqual("0", Scalar("SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName = 'Full Access'"))
    End Sub

    ' ---- Logviewer.aspx

    ''' <summary>Turns event logging on through the start-up options that the settings page links to, then logs in again.</summary>
    Private Function LoginWithEventLog() As Browser
        Dim b = Login()
        b.Get("GlobalSettings.aspx")
        ' The start-up options link is HTML-encoded the same way as the folder picker's URL. The
        ' decoded link is absolute, so the base URL is cut off to get the relative path that Get
        ' takes.
        Dim url = WebUtility.HtmlDecode(Regex.Match(b.Html, "id=""lnkSetLogFileLocation"" href=""javascript:OpenCustomizedPage\(&#39;([^&]*(?:&amp;[^&]*)*)&#39;").Groups(1).Value)
        b.Get(url.Substring(Site.BaseUrl.Length))
        ' Saving the start-up options with chkLogPath on turns event logging on for later
        ' sessions.
        b.Click("cmdOK", Fields("chkLogPath", "on"))
        ' The new login runs with logging on, so it writes a "Logged In" entry. The save that
        ' follows writes a "Global Settings" entry. The tests below rely on both entries.
        b = Login()
        b.Get("GlobalSettings.aspx")
        Img(b, "cmdSave")
        Return b
    End Function

    <Fact>
    Public Sub Logviewer_ShowsAndFiltersTheLoggedEvents()
        Dim b = LoginWithEventLog()
        b.Get("Logviewer.aspx")
        b.PostBack("ddRows", fields:=Fields("ddRows", "50")) ' newest first, and other tests' entries of the same second come in any order
        ' Both kinds of entry written by the login helper must be listed.
        Assert.Contains("<td>Logged In</td>", b.Html)
        Assert.Contains("<td>Global Settings</td>", b.Html)
        b.PostBack("cmbViewBy", fields:=Fields("cmbViewBy", "3"))
        ' With this view and the Modify action, only modify entries remain: the settings save is
        ' listed and the login is not.
        b.PostBack("cmbAction", fields:=Fields("cmbAction", "Modify"))
        Assert.Contains("<td>Global Settings</td>", b.Html)
        Assert.DoesNotContain("Logged In", b.Html)
    End Sub

    ''' <summary>Writes the log of a month of 2025 (its entries one a line), shows the period the fields choose, does
    ''' what act does on that page and gives back the month's log as it is then; the month's file is removed after.</summary>
    Private Function WithLogOf2025(b As Browser, month As Integer, entries As String(), period As Dictionary(Of String, String), Optional act As Action = Nothing) As String
        ' Single requires exactly one current log file in the data folder. The trailing _digits of
        ' its name are replaced by "_", the month and the year, giving a sibling file for the
        ' chosen month.
        Dim monthLog = Regex.Replace(Directory.GetFiles(Session.DataFolder(Site), "*_Log_WS2010_*.txt").Single(), "_\d+\.txt$", "_" & month & "2025.txt")
        ' One entry per line, each ending with a line feed. Fields are separated by "~ö~", with
        ' the time first, as the log viewer reads them.
        File.WriteAllText(monthLog, String.Join(vbLf, entries) & vbLf)
        Try
            b.Get("Logviewer.aspx")
            ' The period dictionary must include cmbPeriod itself, since that drop-down is the
            ' postback target.
            b.PostBack("cmbPeriod", fields:=period)
            If act IsNot Nothing Then act()
            Return File.ReadAllText(monthLog)
        Finally
            ' The month file is deleted even on failure. Otherwise later calls to Single on the
            ' log file pattern would find two files and throw.
            File.Delete(monthLog)
        End Try
    End Function

    <Fact>
    Public Sub Logviewer_DeletesAnEntry()
        Dim b = LoginWithEventLog()
        b.Get("Logviewer.aspx")
        ' Named then picks the first imgDelete on the page, which is this same first row.
        Dim row = Regex.Match(b.Html, "Status""[^>]*/></td><td>([^<]*)</td>(?:<td>[^<]*</td>){3}<td>([^<]*)</td>") ' its time and entry: another entry may share the second
        Dim stamp = row.Groups(1).Value
        Img(b, Named(b, "imgDelete"))
        Dim log = File.ReadAllText(Directory.GetFiles(Session.DataFolder(Site), "*_Log_WS2010_*.txt").Single())
        ' Without Singleline, ".*" cannot cross a line break, so this checks that no single log
        ' line has both the deleted row's time and its entry text. The text is decoded because the
        ' file holds it raw.
        Assert.DoesNotMatch(Regex.Escape(stamp & "~") & ".*" & Regex.Escape("~" & WebUtility.HtmlDecode(row.Groups(2).Value) & "~"), log)
        ' The grid must no longer show a row with that time and entry. Other rows of the same
        ' second may remain.
        Assert.DoesNotMatch(Regex.Escape("<td>" & stamp & "</td>") & "(?:<td>[^<]*</td>){3}" & Regex.Escape("<td>" & row.Groups(2).Value & "</td>"), b.Html)
    End Sub

    <Fact>
    Public Sub Logviewer_DeleteKeepsTheEntriesAfterADayFirstDate()
        Dim b = LoginWithEventLog()
        ' The range covers the whole month. The three lines mix month-first and day-first times,
        ' and deleting the newest row must leave the other two lines, the day-first one included,
        ' in the file.
        Dim log = WithLogOf2025(b, 1, {"1/14/2025 9:00:00 AM~ö~SUPERVISOR~ö~Settings~ö~Modify~ö~ON TUESDAY~ö~", "15/1/2025 10:00:00 AM~ö~SUPERVISOR~ö~Settings~ö~Modify~ö~DAY FIRST~ö~", "1/16/2025 11:00:00 AM~ö~SUPERVISOR~ö~Settings~ö~Modify~ö~ON THURSDAY~ö~"},
                                Fields("cmbPeriod", "Custom", "ddFromMonth", "1", "ddFromDay", "1", "ddFromYear", "2025", "ddToMonth", "1", "ddToDay", "31", "ddToYear", "2025"),
                                Sub() Img(b, Named(b, "imgDelete"))) ' the first row: Thursday, newest first
        Assert.DoesNotContain("ON THURSDAY", log)
        Assert.Contains("ON TUESDAY", log)
        Assert.Contains("DAY FIRST", log)
    End Sub

    <Fact>
    Public Sub Logviewer_DeleteKeepsAnotherEntryOfTheSameSecond()
        Dim b = LoginWithEventLog()
        ' Two entries share one second and differ only in their text. The delete control taken is
        ' the first one after the PROJ TWO cell, so only that line may go.
        Dim log = WithLogOf2025(b, 2, {"2/3/2025 9:00:00 AM~ö~SUPERVISOR~ö~Project~ö~Delete~ö~PROJ ONE~ö~", "2/3/2025 9:00:00 AM~ö~SUPERVISOR~ö~Project~ö~Delete~ö~PROJ TWO~ö~"},
                                Fields("cmbPeriod", "Custom", "ddFromMonth", "2", "ddFromDay", "1", "ddFromYear", "2025", "ddToMonth", "2", "ddToDay", "28", "ddToYear", "2025"),
                                Sub() Img(b, Regex.Match(b.Html, "<td>PROJ TWO</td>.*?(\w+\$ctl\d+\$imgDelete)", RegexOptions.Singleline).Groups(1).Value))
        Assert.DoesNotContain("PROJ TWO", log)
        Assert.Contains("PROJ ONE", log)
    End Sub

    <Fact>
    Public Sub Logviewer_SaysSoWhenTheLogCannotBeWritten()
        Dim b = LoginWithEventLog()
        b.Get("Logviewer.aspx")
        Dim log = Directory.GetFiles(Session.DataFolder(Site), "*_Log_WS2010_*.txt").Single()
        ' WaitForExit makes sure the attribute is set before the delete is clicked.
        Process.Start("chattr", "+i """ & log & """").WaitForExit() ' the file can be read but not written, as under a lock
        Try
            Img(b, Named(b, "imgDelete"))
        Finally
            ' Clearing the attribute in Finally lets later tests write the log again, whatever
            ' happened to the click.
            Process.Start("chattr", "-i """ & log & """").WaitForExit()
        End Try
        Assert.Contains("alert('The log entry was not deleted: the log file cannot be written.')", b.Html)
        ' The file still holds its entries after the refused delete.
        Assert.Contains("~", File.ReadAllText(log))
    End Sub

    <Fact>
    Public Sub Logviewer_WeekShowsEveryDayOfTheWeek()
        Dim b = LoginWithEventLog()
        ' the log of January 2025: Monday 13 to Friday 17 of one week
        WithLogOf2025(b, 1, {"1/13/2025 9:00:00 AM~ö~SUPERVISOR~ö~Settings~ö~Modify~ö~ON MONDAY~ö~", "1/17/2025 10:00:00 AM~ö~SUPERVISOR~ö~Settings~ö~Modify~ö~ON FRIDAY~ö~"},
                      Fields("cmbPeriod", "Week", "ddFromMonth", "1", "ddFromDay", "13", "ddFromYear", "2025"))
        ' Monday and Friday entries must both show in the week chosen from Monday, so the period
        ' reaches at least four days past its start.
        Assert.Contains("<td>ON MONDAY</td>", b.Html)
        Assert.Contains("<td>ON FRIDAY</td>", b.Html)
    End Sub

    <Fact>
    Public Sub Logviewer_YearShowsItsLastDay()
        Dim b = LoginWithEventLog()
        ' The year view must include its final day, up to this afternoon entry.
        WithLogOf2025(b, 12, {"12/31/2025 3:00:00 PM~ö~SUPERVISOR~ö~Settings~ö~Modify~ö~ON NEW YEARS EVE~ö~"}, Fields("cmbPeriod", "Year", "ddFromYear", "2025"))
        Assert.Contains("<td>ON NEW YEARS EVE</td>", b.Html)
    End Sub

    ' ---- frmComp.aspx, frmCompanyLogo.aspx

    <Fact>
    Public Sub Company_SavesTheCompanyRecord()
        Dim b = Login()
        b.Get("frmComp.aspx")
        ' The closing date comes from three drop-downs. date() in the check reduces the stored
        ' value to yyyy-mm-dd whatever time part it carries.
        Img(b, "cmdSave", Fields("txtCity", "Springfield", "txtMST", "5", "ddClosingMonth", "1", "ddClosingDay", "31", "ddClosingYear", "2020"))
        Assert.Equal("Springfield|5", Scalar("SELECT CoCity || '|' || MainServiceTax FROM Company"))
        Assert.Equal("2020-01-31", Scalar("SELECT date(ClosingDate) FROM Company"))
    End Sub

    <Fact>
    Public Sub Company_NameChangeWaitsForConfirmation()
        Dim b = Login()
        b.Get("frmComp.aspx")
        Dim before = Value(b, "txtCompName")
        Img(b, "cmdSave", Fields("txtCompName", "Renamed Company"))
        ' Changing the name shows a confirmation panel, and nothing is written before it is
        ' answered.
        Assert.Contains("id=""PanelAlert""", b.Html)
        Assert.Equal(before, Scalar("SELECT CoName FROM Company"))
        b.Click("cmdPnlOk")
        ' Only the panel's OK writes the new name.
        Assert.Equal("Renamed Company", Scalar("SELECT CoName FROM Company"))
    End Sub

    <Fact>
    Public Sub Company_AppliesTheInvoiceMessage()
        Dim b = Login()
        Site.Query("INSERT INTO Client (ClientID, MessageOnInvoice) VALUES ('MC1', 'own message')")
        Site.Query("INSERT INTO Client (ClientID) VALUES ('MC2')")
        b.Get("frmComp.aspx")
        ' After btnYes, only clients without a message take the new one: MC1 keeps "own message"
        ' and MC2 gets "Thank you". Ordered by ClientID, that joins to "own message|Thank you".
        Img(b, "btnImgApply", Fields("txtMsgOnInvoice", "Thank you"))
        b.Click("btnYes")
        Assert.Equal("own message|Thank you", Scalar("SELECT group_concat(MessageOnInvoice, '|') FROM (SELECT MessageOnInvoice FROM Client WHERE ClientID IN ('MC1', 'MC2') ORDER BY ClientID)"))
        ' With HiddenField1 set to True, the message goes to every client, overwriting existing
        ' messages as well.
        Img(b, "btnImgApply", Fields("txtMsgOnInvoice", "For all", "HiddenField1", "True"))
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM Client WHERE MessageOnInvoice <> 'For all'"))
    End Sub

    <Fact>
    Public Sub Company_AddsShowsAndRemovesTheLogo()
        Dim jpeg = File.ReadAllBytes(Path.Combine(Site.Root, "images/Navigator/PO_75x75.jpg"))
        ' Seven bytes past the start of the JFIF identifier, after its five bytes and the two-byte
        ' version, comes the density-units byte.
        Dim jfif = Text.Encoding.ASCII.GetString(jpeg).IndexOf("JFIF") + 7
        ' Sets units 1, then the two big-endian 16-bit densities 0,96 and 0,96, each equal to 96.
        ' The uploaded logo therefore carries a density in its header.
        jpeg(jfif) = 1 : jpeg(jfif + 1) = 0 : jpeg(jfif + 2) = 96 : jpeg(jfif + 3) = 0 : jpeg(jfif + 4) = 96
        Dim b = Login()
        b.Get("frmComp.aspx")
        ' cmdAdd shows the upload form. The next post sends the file as a multipart part named
        ' myFile, with its file name and bytes.
        Img(b, "cmdAdd")
        b.Post(Fields("cmdAddLogo", "Add"), Tuple.Create("myFile", "logo.jpg", jpeg))
        Assert.Contains("<img id=""LogoPic"" src=""frmCompanyLogo.aspx""", b.Html)
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Company WHERE CompanyLogo IS NOT NULL"))
        b.Get("frmCompanyLogo.aspx")
        ' The logo page returns the stored image itself, which still contains its JFIF marker.
        Assert.Contains("JFIF", b.Html)
        b.Get("frmComp.aspx")
        Img(b, "cmdRemove")
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM Company WHERE CompanyLogo IS NOT NULL"))
    End Sub

    <Fact>
    Public Sub Company_StoresAndShowsABmpLogo()
        ' a 2 x 2 24-bit BMP, no DPI in its header
        Dim bmp = New Byte(69) {}
        ' File size 70 equals the array length. Pixel data starts at 54, after the 14-byte file
        ' header and the 40-byte info header. The image is 2 by 2, with 1 plane and 24 bits per
        ' pixel. Each row holds 6 bytes padded to 8, so 54 + 2 × 8 = 70.
        bmp(0) = AscW("B") : bmp(1) = AscW("M") : bmp(2) = 70 : bmp(10) = 54 : bmp(14) = 40 : bmp(18) = 2 : bmp(22) = 2 : bmp(26) = 1 : bmp(28) = 24
        Dim b = Login()
        b.Get("frmComp.aspx")
        Img(b, "cmdAdd")
        b.Post(Fields("cmdAddLogo", "Add"), Tuple.Create("myFile", "logo.bmp", bmp))
        Assert.Contains("<img id=""LogoPic"" src=""frmCompanyLogo.aspx""", b.Html)
        Assert.StartsWith("BM", b.Get("frmCompanyLogo.aspx"))
        ' The logo is cleared straight in the table, so later tests start without one.
        Site.Query("UPDATE Company SET CompanyLogo = NULL")
    End Sub

    ' ---- Navigator shells, workspace summary, help search

    <Fact>
    Public Sub Navigators_OpenTheirTabPages()
        Dim b = Login()
        b.Get("ManagementNavExp/ManagementNavExp.aspx?tabname=pnlTabBudget")
        ' With tabname set, each navigator page writes the script that opens that tab's page on
        ' load.
        Assert.Contains("showManagementExpPages('lnkBudget','Budget/Budget.aspx');", b.Html)
        b.Get("AccExplorer.aspx?tabname=pnlVB")
        Assert.Contains("showAccExplorerPages('lnkVB','VendorBills/frmVendorBills.aspx');", b.Html)
        b.Get("AccNavigator.aspx")
        Assert.Contains("OpenTabbedPage(&#39;AccExplorer.aspx&#39;,&#39;PurchaseOrder&#39;,&#39;pnlPO&#39;)", b.Html)
        b.Get("Billing/Billing.aspx?tabname=pnlTabPayment")
        Assert.Contains("showBillingPages('lnkPayment','../Payments/Payment.aspx');", b.Html)
        b.Get("TimeExpense/TimeExpense.aspx?tabname=pnlTerms")
        Assert.Contains("showListExplorerPages('lnkTerms','Terms.aspx');", b.Html)
        b.Get("TimeExpense/TimeandExpense.aspx?tabname=pnlTabEL")
        Assert.Contains("showTEPages('lnkEL','EL1.aspx');", b.Html)
    End Sub

    <Fact>
    Public Sub TimeAndExpense_TimerLinkOpensTheTimer()
        Dim b = Login()
        b.Get("TimeExpense/TimeandExpense.aspx")
        b.PostBack("lnkTimer")
        ' The timer link answers with a script that opens the timer window.
        Assert.Contains("window.open('WbfrmTimer.aspx'", b.Html)
    End Sub

    <Fact>
    Public Sub Workspace_SummarisesAnEmployeesBilledAndUnbilledWork()
        Dim b = Login()
        ' Entries are dated today, which places them in the current month. Billing status 'P'
        ' gives the 1.50 in the first column and 'N' gives the 3.00 in the second, as the assert
        ' below reads them.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, aHours, TEBillStatus) VALUES ('{B0000000-0000-0000-0000-000000000001}', 'WS1', date('now'), 3, 'N')")
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, aHours, TEBillStatus) VALUES ('{B0000000-0000-0000-0000-000000000002}', 'WS1', date('now'), 1.5, 'P')")
        ' 2 units at 12.5 each give the $25.00 shown for unbilled expenses. There are no billed
        ' expenses, so the first column is $0.00.
        Site.Query("INSERT INTO ExpenseLog (ELID, EmployeeID, ELDate, ELUnits, ELCost, ELBilled) VALUES ('{B0000000-0000-0000-0000-000000000003}', 'WS1', date('now'), 2, 12.5, 'N')")
        b.Get("WS_Workspace.aspx?path=WS1")
        Assert.Contains("<td>Month</td><td align='center'>1.50</td><td align='center'>3.00</td>", b.Html)
        Assert.Contains("<td>Month</td><td align='center'>$0.00</td><td align='center'>$25.00</td>", b.Html)
    End Sub

    <Fact>
    Public Sub HelpSearch_Opens()
        Dim b = Login()
        b.Get("HelpSearch.aspx")
        Assert.Contains("<form method=""post"" action=""HelpSearch.aspx"" id=""form1"">", b.Html)
    End Sub

    ' ---- ChangeID.aspx

    <Fact>
    Public Sub ChangeID_EstimateChangeNamesTheEstimate()
        Dim b = Login()
        Site.Query("DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        Site.Query("INSERT INTO Budget (BudgetID, BudgetGroupDesc, IsEstimate) VALUES ('SETQ1', 'Quote', -1)")
        ' Another test may have renamed the Estimate caption on this site, in any order. The
        ' expected message uses the stored caption, or "Estimate" when no label row exists.
        Dim label = If(Scalar("SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName = 'Caption'"), "Estimate")
        b.Get("ChangeID.aspx")
        ' Selects the Estimate item of the ID-type list through its postback, so the save below
        ' changes an estimate's ID.
        b.PostBack("SelectIDtoChange$9", "", Fields("SelectIDtoChange", "Estimate"))
        b.PostBack("lnkSave", "", Fields("txtOldID", "SETQ1", "txtNewID", "SETQ2"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM Budget WHERE BudgetID = 'SETQ2'"))
        Assert.Contains("alert('" & label & " ID has been changed successfully.')", b.Html)
    End Sub

    ' ---- captions of settings and billing review fields

    <Fact>
    Public Sub Captions_NameTheGlobalSettingsAndBillingReviewFieldsAndBoxes()
        Dim b = Login()
        Dim html = b.Get("GlobalSettings.aspx")
        Assert.Contains("<span id=""Label40"">Minimum time increment:</span>", html)
        Assert.Contains("<span id=""lblInvoiceNo"">Last Invoice No:</span>", html)
        Assert.Contains("<span id=""lblOutgoingserver"">Outgoing mail server:</span>", html)
        Assert.Contains("<label for=""ichkShowBHrs"">Show billable hours</label>", html)
        Assert.Contains("<label for=""chkAllowReceiveUnapprovedPO"">Allow receiving unapproved purchase orders</label>", html)
        html = b.Get("Billing/BR.aspx")
        Assert.Contains("<span id=""lblConType"">Contract type:</span>", html)
    End Sub

    <Fact>
    Public Sub Company_ReadOnlyUserChangesNoInvoiceMessage()
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('CRO', 'Reader', 'Active')")
        ' For flag 1, the module 7 row becomes "1|" + "0" + the rest from character 4, turning
        ' "1|1|1|…" into "1|0|1|…". Every other module keeps every right.
        Site.Query(Session.SecurityRows("CRO", 7, 1))
        Site.Query("INSERT INTO Client (ClientID, MessageOnInvoice) VALUES ('MC3', 'own message')")
        Dim b = Session.LoginWithSecurityOn(Site, "CRO")
        b.Get("frmComp.aspx")
        ' Posts the apply-to-all button directly. With that right denied, no client's message may
        ' change.
        b.Click("btnYesToAll", Fields("txtMsgOnInvoice", "Changed"))
        Assert.Equal("own message", Scalar("SELECT MessageOnInvoice FROM Client WHERE ClientID = 'MC3'"))
    End Sub

    <Fact>
    Public Sub Terms_FindSaysWhenNoTermMatches()
        Dim b = Login()
        b.Get("Terms.aspx")
        Img(b, "cmdFind", Fields("txtFind", "No Such Term"))
        Assert.Contains("alert('Term seems not to be in the list')", b.Html)
    End Sub

    <Fact>
    Public Sub Workspace_TodayLeavesOutTomorrowsWork()
        Dim b = Login()
        ' The entry is dated midnight tomorrow, so the Today row must show 0.00 in both columns.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, aHours, TEBillStatus) VALUES ('{B0000000-0000-0000-0000-000000000004}', 'WS2', '" & Date.Today.AddDays(1).ToString("yyyy-MM-dd") & " 00:00:00', 4, 'N')")
        b.Get("WS_Workspace.aspx?path=WS2")
        Assert.Contains("<tr><td>Today</td><td align='center'>0.00</td><td align='center'>0.00</td>", b.Html)
    End Sub

    ' As the home page's quick summary offers: a user sees the summary of an employee they manage, not that of another
    ' employee, whose ID the page took from the request unchecked.
    <Fact>
    Public Sub Workspace_ShowsAUserOnlyTheirOwnOrAManagedEmployeesSummary()
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub, EmpManager) VALUES ('WS3', 'Wes', 'Active', 0, NULL), ('WS4', 'Val', 'Active', 0, 'WS3'), ('WS5', 'Una', 'Active', 0, NULL)")
        ' With no module given, every right is granted, so only the managed-employee check decides
        ' the two requests below.
        Site.Query(Session.SecurityRows("WS3"))
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, TEDate, aHours, TEBillStatus) VALUES ('{B0000000-0000-0000-0000-000000000005}', 'WS4', date('now'), 2, 'N'), ('{B0000000-0000-0000-0000-000000000006}', 'WS5', date('now'), 5, 'N')")
        Dim b = Session.LoginWithSecurityOn(Site, "WS3")
        ' WS4's 2 unbilled hours show for its manager, WS3.
        Assert.Contains("<td>Month</td><td align='center'>0.00</td><td align='center'>2.00</td>", b.Get("WS_Workspace.aspx?path=WS4"))
        Assert.StartsWith("<center><font face=Arial><b>You do not have permission to access this page.", b.Get("WS_Workspace.aspx?path=WS5"))
    End Sub

    <Fact>
    Public Sub GlobalSettings_FolderPickerListsTheFilesOfANestedFolder()
        Dim b = Login()
        ' The picker starts at PickTest, and the file lies two folders down, inside A and then B.
        Directory.CreateDirectory(Path.Combine(Site.Root, "PickTest/A/B"))
        File.WriteAllText(Path.Combine(Site.Root, "PickTest/A/B/Nested.rpt"), "")
        b.Get("folderlist.aspx?frm=GlobalSettings&txtBox=txtDSFixed&RootFolder=PickTest&FileType=rpt&SelMode=File&IsAbsolutePath=False")
        ' The tree's postback arguments address nodes by index path from the root. Expanding 0_0
        ' (A) and then 0_0_0 (B) brings the file's node into view.
        b.PostBack("tv", "ec|0_0")
        b.PostBack("tv", "ec|0_0_0")
        Assert.Contains(">Nested.rpt<", b.Html)
    End Sub

    <Fact>
    Public Sub GlobalSettings_FolderPickerHandsBackAFileWhoseNameHasAnApostrophe()
        Dim b = Login()
        Directory.CreateDirectory(Path.Combine(Site.Root, "PickQuote/A"))
        File.WriteAllText(Path.Combine(Site.Root, "PickQuote/A/Client's.rpt"), "")
        b.Get("folderlist.aspx?frm=GlobalSettings&txtBox=txtDSFixed&RootFolder=PickQuote&FileType=rpt&SelMode=File&IsAbsolutePath=False")
        b.PostBack("tv", "ec|0_0")
        b.PostBack("tv", "sel|0_0_0")
        Assert.Contains("updateWin('A\\Client\u0027s.rpt','txtDSFixed')", b.Html)
    End Sub

    <Fact>
    Public Sub WebUsers_RefreshListsAnEmployeeWhoUsesAnotherProduct()
        Dim b = Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, IsSub) VALUES ('WP1', 'Other', 0)")
        ' WP1 already has a WebUsers row with a different Misc1 value from the one a grant stores.
        ' Refresh must still list the employee.
        Site.Query("INSERT INTO WebUsers (EmployeeID, Misc1) VALUES ('WP1', 'WS2010P')")
        b.Get("WebUserMaint.aspx")
        Img(b, "ibtnRefresh")
        b.PostBack("ddRows", fields:=Fields("ddRows", "50"))
        Assert.Contains("<td>WP1</td>", b.Html)
    End Sub
End Class

''' <summary>
''' A second collection definition gives these tests their own Site fixture instance, separate from
''' the "Site" collection's, so their site-wide settings changes stay out of those tests.
''' </summary>
<CollectionDefinition("Settings")>
Public Class SettingsCollection
    Implements ICollectionFixture(Of Site)
End Class
