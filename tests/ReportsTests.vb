Imports System.Text.RegularExpressions

''' <summary>
''' Reports: More Reports with filters, the navigator's canned reports, the pages' prints with the selection made
''' from their input, and the mail of a shown report.
''' </summary>
<Collection("Site")>
Public Class ReportsTests
    Implements IClassFixture(Of MailSink)

    ''' <summary>
    ''' The shared site from the "Site" collection, which holds the Reports folder and the database
    ''' the prints read.
    ''' </summary>
    Private ReadOnly Site As Site
    ''' <summary>
    ''' The class fixture: one sink shared by all tests of this class. It receives the mail that the
    ''' site sends to the SMTP port it exposes as Mail.Port.
    ''' </summary>
    Private ReadOnly Mail As MailSink

    ''' <summary>
    ''' xUnit passes in the collection's Site and the class's MailSink.
    ''' </summary>
    Public Sub New(site As Site, mail As MailSink)
        Me.Site = site
        Me.Mail = mail
    End Sub

    ''' <summary>The report text that the print left for the Report_View.aspx popup it opens (the PDF in the view's frame).</summary>
    Private Shared Function ReportView(b As Browser) As String
        ' Fails at once unless the last page referenced the viewer popup.
        Assert.Contains("Report_View.aspx", b.Html)
        ' The viewer page embeds the report in an iframe, and its src, relative to WebiReports, is
        ' fetched next.
        Dim frame = Regex.Match(b.Get("WebiReports/Report_View.aspx"), "<iframe src=""([^""]+)""").Groups(1).Value
        ' The report text has backslash-escaped parentheses, as PDF string literals do. Unescaping
        ' them lets tests match "(Terms)" and the Selection formulas as written.
        Return b.Get("WebiReports/" & frame).Replace("\(", "(").Replace("\)", ")")
    End Function

    ''' <summary>Clicks an image button (posted as name.x / name.y).</summary>
    Private Shared Sub ClickImage(b As Browser, name As String)
        ' Posts only the coordinates, with no other fields, and discards the response.
        b.Post(Fields(name & ".x", "1", name & ".y", "1"))
    End Sub

    ''' <summary>The rows that the prints below choose: an employee, a project, a vendor's bill and purchase order.</summary>
    Private Function Login() As Browser
        ' Seeds an employee, a vendor (the employee row flagged IsSub -1), a project, a bill and a
        ' purchase order for the page prints, then logs in.
        Return LoginAndSeed(Site, "INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('RPE1', 'Reporter', 'Active', 0), ('RPV1', 'Report vendor', 'Active', -1);" &
            "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('RPP1', 'Reported', 'Active', 'RPE1');" &
            "INSERT INTO VendorBill (VendorBillID, BillNumber, BillDate, VendorID, ApprovalStatus) VALUES ('{44444444-4444-4444-4444-444444444441}', 'RPB1', '2026-01-05', 'RPV1', 0);" &
            "INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID, ProjectID, ApprovalStatus, IsInActive) VALUES ('{55555555-5555-5555-5555-555555555551}', 'RPO1', '2026-01-05', 'RPV1', 'RPP1', 2, 0)")
    End Function

    ''' <summary>A page's print with a report list: Print shows the list, a click on the report prints it.</summary>
    Private Shared Function PrintFromList(b As Browser, report As String, Optional fields As Dictionary(Of String, String) = Nothing) As String
        ' Print posts the given fields, such as employee and date ranges, so that the selection is
        ' built from them.
        b.PostBack("lnkPrint", "", fields)
        ' The report must be offered in the list before it is chosen.
        Assert.Contains(">" & report & "</option>", b.Html)
        ' Choosing the list item posts back with the report name as the event argument.
        b.PostBack("lstReporttypes", report)
        Return ReportView(b)
    End Function

    ''' <summary>Logs in and picks in More Reports a Company report that reads these fields.</summary>
    Private Function OpenReport(name As String, ParamArray fields As String()) As Browser
        ' Logs in as the supervisor without seeding any rows.
        Dim b = Session.LoginAsSupervisor(Site)
        ' Writes a report file into the shared Company folder, with one field name per line,
        ' before the page lists it. Each test passes its own name, so files do not clash.
        File.WriteAllLines(Path.Combine(Site.Root, "Reports/Company/" & name & ".rpt"), fields)
        b.Get("WebiReports/MoreReports.aspx")
        ' Expands the Company node using the target taken from its expand link, then selects the
        ' report node by its file name.
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""><img alt=""Expand Company""").Groups(1).Value)
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""[^>]*>" & name & ".rpt<").Groups(1).Value)
        Return b
    End Function

    ''' <summary>The report view after a From/To range on the field in More Reports' third filter row.</summary>
    Private Function RangeOfRowThree(name As String, field As String, fromValue As String, toValue As String) As String
        Dim b = OpenReport(name, field)
        ' Picking the field in row three posts back so that row three's From and To lists are
        ' filled for that field.
        b.PostBack("cmbField3", "", Fields("cmbField3", "{" & field & "}"))
        ' The view click posts the range together with an empty txtQuery.
        b.Post(Fields("cmdViewReports.x", "1", "cmdViewReports.y", "1", "txtQuery", "", "cmbFrom3", fromValue, "cmbTo3", toValue))
        Return ReportView(b)
    End Function

    ''' <summary>Range filters on a date and a Yes/No field, picked items of another: the new data file's GEN activities.</summary>
    <Fact>
    Public Sub MoreReportsPreviewsThePickedReportWithTheFiltersSet()
        Dim b = OpenReport("Activities", "Activity.ActivityID", "Activity.ActivityBillable", "TimeEntry.TEDate")
        ' "Last Year" on the date field in row one.
        b.PostBack("cmbDate1", "", Fields("cmbField1", "{TimeEntry.TEDate}", "cmbDate1", "Last Year"))
        ' The posted value keeps its trailing space, matching the option value as it is posted.
        b.PostBack("cmbField3", "", Fields("cmbField3", "{Activity.ActivityBillable} "))
        ' Row three's range of -1 to 0 is posted along with the field 4 choice.
        b.PostBack("cmbField4", "", Fields("cmbField4", "{Activity.ActivityID}", "cmbFrom3", "-1", "cmbTo3", "0"))
        b.PostBack("OptDiscrete2", "", Fields("Mode2", "OptDiscrete2"))
        ' Switching to discrete items and pressing the picker button shows the item grid.
        b.Post(Fields("btnSelectItems2.x", "1", "btnSelectItems2.y", "1"))
        ' The tempered token (?:(?!<tr).)*? cannot cross into the next row. So the checkbox name
        ' returned belongs to the same grid row as the cell holding the ID.
        Dim box = Function(id As String) Regex.Match(b.Html, "name=""(gridSI\$\w+\$chkSel)""(?:(?!<tr).)*?<td>" & id & "<", RegexOptions.Singleline).Groups(1).Value
        b.Post(Fields("btnSelectItems2.x", "1", "btnSelectItems2.y", "1", box("GEN:COMP"), "on", box("GEN:SICK"), "on"))
        Assert.Contains("2 Items Selected", b.Html)
        ' The report is shown with every filter set above.
        b.Post(Fields("cmdViewReports.x", "1", "cmdViewReports.y", "1", "txtQuery", ""))

        Dim report = ReportView(b)
        ' y is the previous calendar year, since "Last Year" expands to Date(y, 1, 1) through
        ' Date(y, 12, 31).
        Dim y = Today.Year - 1
        Assert.Contains("(Activities)", report)
        ' All three filters are joined with AND in one selection formula. The picked items are not
        ' inlined but are passed as PARAM4.
        Assert.Contains("Selection: ({TimeEntry.TEDate} >= Date(" & y & ", 1, 1) AND {TimeEntry.TEDate} <= Date(" & y & ", 12, 31))  AND ({Activity.ActivityBillable} >= -1 AND {Activity.ActivityBillable} <= 0)  AND ({Activity.ActivityID} IN {?PARAM4})", report)
        Assert.Contains("PARAM4: GEN:COMP, GEN:SICK", report)
    End Sub

    <Fact>
    Public Sub MoreReportsGroupFilterPassesTheGroupsMembers()
        Dim b = OpenReport("Activity Groups", "Activity.ActivityID")
        ' The field value carries the group field and a label after "^".
        b.PostBack("cmbField7", "", Fields("cmbField7", "{ActivityGroup.AGID}^Activity ID"))
        ' Group ALL to ALL must expand to every member activity of that group.
        b.Post(Fields("cmdViewReports.x", "1", "cmdViewReports.y", "1", "txtQuery", "", "TxtFrom5", "ALL", "TxtTo5", "ALL"))

        Dim report = ReportView(b)
        Assert.Contains("Selection: ({Activity.ActivityID} IN {?PARAM7})", report)
        ' The members arrive as PARAM7, sorted by ID.
        Assert.Contains("PARAM7: GEN:COMP, GEN:HOL, GEN:SICK, GEN:VAC", report)
    End Sub

    ''' <summary>A field picked in filter row 5 leaves row 4's From/To lists as they were.</summary>
    <Fact>
    Public Sub MoreReportsRowFiveFieldKeepsRowFourLists()
        Dim b = OpenReport("Row lists", "Activity.ActivityID", "Activity.ActivityBillable")
        b.PostBack("cmbField6", "", Fields("cmbField6", "{Activity.ActivityBillable} "))
        ' cmbFrom6 belongs to the fourth filter row and is filled once cmbField6 is picked.
        Assert.Contains("id=""cmbFrom6""", b.Html)
        b.PostBack("cmbField7", "", Fields("cmbField7", "{ActivityGroup.AGID}^Activity ID"))
        ' After a field is picked in the fifth row (cmbField7), the fourth row's From list must
        ' still be rendered.
        Assert.Contains("id=""cmbFrom6""", b.Html)
    End Sub

    <Fact>
    Public Sub NavigatorPrintsACannedReport()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("ReportsNavigator.aspx")
        b.PostBack("LinkAgingNormal")
        ' The page script must name the report before the viewer is opened.
        Assert.Contains("'AgingReport'", b.Html)
        Assert.Contains("(Aging Report)", ReportView(b))
    End Sub

    <Fact>
    Public Sub TermsListPrintsItsReport()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Terms.aspx")
        b.PostBack("lnkPrint")
        Assert.Contains("(Terms)", ReportView(b))
    End Sub

    <Fact>
    Public Sub PrintOfAMissingReportFileAlertsInsteadOfOpeningTheViewer()
        Dim b = Session.LoginAsSupervisor(Site)
        ' Removes the report file from the site's Reports folder, so the print cannot find it.
        File.Delete(Path.Combine(Site.Root, "Reports/Payment/Cash Receipt Journal.rpt"))
        b.Get("ReportsNavigator.aspx")
        b.PostBack("LinkCashReceipt")
        Assert.Contains("alert('Could not locate the report file", b.Html)
        Assert.DoesNotContain("Report_View.aspx", b.Html)
    End Sub

    <Fact>
    Public Sub ReviewerPrintsTheChosenEmployeesAndDates()
        Dim b = Login()
        b.Get("TimeExpense/Reviewer.aspx")
        ' Prints with the employee range RPE1 to RPE9 and a date range given as separate month,
        ' day and year dropdowns.
        Dim report = PrintFromList(b, "Time and Expense Review", Fields("txtFrom", "RPE1", "txtTo", "RPE9", "ddFromMonth", "1", "ddFromDay", "1", "ddFromYear", "2026", "ddToMonth", "1", "ddToDay", "31", "ddToYear", "2026"))
        Assert.Contains("(Time and Expense Review)", report)
        ' The employee range and the date range are joined in one selection.
        Assert.Contains("Selection: ({TimeExpense.EmployeeID} >= 'RPE1' AND {TimeExpense.EmployeeID} <= 'RPE9') AND ({TimeExpense.TEDate} >= Date(2026, 1, 1) AND {TimeExpense.TEDate} <= Date(2026, 1, 31))", report)
    End Sub

    <Fact>
    Public Sub TimeOffRequestPrintsTheEmployeesRequests()
        Dim b = Login()
        b.Get("PTO/PTORequest.aspx")
        ' The txtEmpFrom postback sets the employee before Print is pressed.
        b.PostBack("txtEmpFrom", "", Fields("txtEmpFrom", "RPE1"))
        Dim report = PrintFromList(b, "PTO Request")
        Assert.Contains("(PTO Request)", report)
        ' A single chosen employee gives an equality, not a range.
        Assert.Contains("Selection: {PTORequests.EmployeeID} = 'RPE1'", report)
    End Sub

    <Fact>
    Public Sub TimeOffReviewPrintsTheChosenEmployees()
        Dim b = Login()
        b.Get("PTO/PTOReview.aspx")
        Dim report = PrintFromList(b, "PTO Review", Fields("txtFrom", "RPE1", "txtTo", "RPE9"))
        Assert.Contains("(PTO Review)", report)
        Assert.Contains("Selection: {PTORequests.EmployeeID} >= 'RPE1' AND {PTORequests.EmployeeID} <= 'RPE9'", report)
    End Sub

    ' A user whose time off rights deny Print (module 49, third flag) had only the Print buttons disabled: the report
    ' list's event still opened the report.
    <Fact>
    Public Sub TimeOffPagesPrintNothingWithoutThePrintRight()
        ' Seeds RPNP with the security rows and the module 49 setting described above.
        LoginAndSeed(Site, "INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('RPNP', 'No print', 'Active');" & Session.SecurityRows("RPNP") & ";" &
            "INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('RPNP', 49, '1|1|0|1|1|1|')")
        Dim b = Session.LoginWithSecurityOn(Site, "RPNP")
        For Each report In {"PTO Request", "PTO Review"}
            ' The page name is the report name without spaces: "PTO Request" gives
            ' PTORequest.aspx.
            b.Get("PTO/" & report.Replace(" ", "") & ".aspx")
            ' The report list's event is posted twice, and after that the page must still not
            ' reference the viewer.
            b.PostBack("lstReporttypes", report)
            b.PostBack("lstReporttypes", report)
            Assert.DoesNotContain("Report_View.aspx", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub ProjectJournalPrintsTheProjectsJournal()
        Dim b = Login()
        ' The journal of RPP1 is opened from the URL.
        b.Get("Project/ProjectJournal.aspx?jProjectID=RPP1&ViewBy=4")
        Dim report = PrintFromList(b, "Project Journal")
        Assert.Contains("(Project Journal)", report)
        Assert.Contains("Selection: {ProjectJournal.ProjectID} = 'RPP1'", report)
    End Sub

    <Fact>
    Public Sub VendorBillPrintsTheShownBill()
        Dim b = Login()
        ' The bill is opened by its ID passed in the URL without braces.
        b.Get("VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=44444444-4444-4444-4444-444444444441")
        ClickImage(b, "cmdPrint")
        Assert.Contains("Selection: {VendorBill.BillNumber} = 'RPB1'", ReportView(b))
    End Sub

    <Fact>
    Public Sub PurchaseOrderHistoryPrintsTheShownOrder()
        Dim b = Login()
        b.Get("PurchaseOrder/POTransHistory.aspx?ParamPONumber=RPO1")
        ClickImage(b, "cmdPrint")
        Assert.Contains("Selection: {PurchaseOrder.PONumber} = 'RPO1'", ReportView(b))
    End Sub

    <Fact>
    Public Sub ReceivedItemsPrintTheShownOrder()
        Dim b = Login()
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=RPO1")
        ClickImage(b, "cmdPrint")
        Dim report = ReportView(b)
        Assert.Contains("(Purchase Orders Received Details)", report)
        Assert.Contains("Selection: {PurchaseOrder.PONumber} = 'RPO1'", report)
    End Sub

    <Fact>
    Public Sub SimpleTimeCardPrintsTheShownWeek()
        Dim b = Login()
        b.Get("TimeExpense/SimpleTE.aspx")
        ' Employee RPE1 and day 14 of month 1 are posted through the txtEmpProj postback.
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "RPE1", "ddMonth", "1", "ddDay", "14", "ddYear", "2026"))
        ' The print script must be on the page before Print is pressed.
        Assert.Contains("return PrintTEReport(", b.Html)
        b.PostBack("lnkPrint")
        Dim report = ReportView(b)
        Assert.Contains("(Simple Time Card)", report)
        ' The week around the chosen 14th runs from the 11th to the 17th.
        Assert.Contains("Selection: {TimeEntry.EmployeeID} = 'RPE1' AND ({TimeEntry.TEDate} >= Date(2026, 1, 11) AND {TimeEntry.TEDate} <= Date(2026, 1, 17))", report)
    End Sub

    <Fact>
    Public Sub SheetViewPrintsTheShownPeriod()
        Dim b = Login()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        ' A Month period with day 14 of month 2 covers the whole month, the 1st to the 28th, since
        ' that year is not a leap year.
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", "RPE1", "cmbPeriod", "Month", "ddMonth", "2", "ddDay", "14", "ddYear", "2026"))
        Assert.Contains("return PrintTEReport(", b.Html)
        b.PostBack("lnkPrint")
        Dim report = ReportView(b)
        Assert.Contains("(Sheet View)", report)
        Assert.Contains("Selection: {TimeEntry.EmployeeID} = 'RPE1' AND ({TimeEntry.TEDate} >= Date(2026, 2, 1) AND {TimeEntry.TEDate} <= Date(2026, 2, 28))", report)
    End Sub

    <Fact>
    Public Sub SimpleExpenseLogPrintsTheShownWeek()
        Dim b = Login()
        b.Get("TimeExpense/SimpleEL.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "RPE1", "ddMonth", "1", "ddDay", "14", "ddYear", "2026"))
        Assert.Contains("return PrintELReport(", b.Html)
        b.PostBack("lnkPrint")
        Dim report = ReportView(b)
        Assert.Contains("(Simple Expense Log)", report)
        ' The expense log uses the same week, from the 11th to the 17th, on its own date field.
        Assert.Contains("Selection: {ExpenseLog.EmployeeID} = 'RPE1' AND ({ExpenseLog.ELDate} >= Date(2026, 1, 11) AND {ExpenseLog.ELDate} <= Date(2026, 1, 17))", report)
    End Sub

    <Fact>
    Public Sub ShownReportIsMailedInTheChosenFormat()
        Dim b = Session.LoginAsSupervisor(Site)
        ' Points the site's mail settings at the sink on the local host. INSERT OR REPLACE
        ' overwrites values left by earlier runs.
        Site.Query("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('SMTPOUTGOINGMAILSERVER', '127.0.0.1'), ('SMTPPORTNO', '" & Mail.Port & "'), ('SMTPDELIVERYMETHOD', '1'), ('SMTPOUTGOINGEMAILADD', 'office@example.com'), ('SMTPUSESSL', '0'), ('SMTPAUTHTYPE', '1')")
        b.Get("Terms.aspx")
        b.PostBack("lnkPrint")
        Assert.Contains("Report_View.aspx", b.Html)
        b.Get("WebiReports/Report_View.aspx")
        ' The view's E-mail opens the mail page with the format chosen in its list: 1 = Excel.
        Dim open = Regex.Match(Net.WebUtility.HtmlDecode(b.Html), "window.open\('(frmGlobalEmail.aspx\?EmailType=)' \+ document.getElementById\('ddEmailType'\).value \+ '([^']*)'")
        ' Putting "1" between the two parts opens the mail page for the Excel format.
        b.Get("WebiReports/" & open.Groups(1).Value & "1" & open.Groups(2).Value)
        ' The attachment name shown must carry the Excel extension.
        Assert.Contains("value=""Terms.xls""", b.Html)
        b.PostBack("lnkSend", "", Fields("txtTo", "reports@example.com"))
        ' Waits until the sink holds a message for that recipient and returns its text.
        Dim message = Mail.WaitFor("reports@example.com")
        Assert.Contains("Subject: Terms", message)
        ' The sink prints each line of the message as b'...'; the attachment's base64 lines follow its headers.
        Dim attachment = Regex.Match(message, "filename=Terms.xls'\s+b''\s+((?:b'[A-Za-z0-9+/=]+'\s+)+)").Groups(1).Value
        ' Stripping the b'…' wrappers and whitespace leaves plain base64. The decoded file holds
        ' an HTML heading, so the Excel attachment is HTML content.
        Assert.Contains("<h3>Terms</h3>", Text.Encoding.UTF8.GetString(Convert.FromBase64String(Regex.Replace(attachment, "b'|'|\s", ""))))
    End Sub

    <Fact>
    Public Sub ClientAccountSummaryPrintsTheShownClient()
        ' Two clients are seeded so that the print must pick the one shown, not the first one.
        Dim b = LoginAndSeed(Site, "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('RPC1', 'First', 'Active'), ('RPC2', 'Second', 'Active')")
        b.Get("Client/Client_Edit.aspx?ClientID=RPC2")
        ClickImage(b, "btnPrint")
        Dim report = ReportView(b)
        Assert.Contains("(Client Account Summary)", report)
        ' The selection names RPC2, the client opened from the URL.
        Assert.Contains("Selection: {Client.ClientID} = 'RPC2'", report)
    End Sub

    <Fact>
    Public Sub MoreReportsWholeNumberRangeComparesNumbers()
        ' A whole-number field is compared with unquoted numbers.
        Assert.Contains("Selection: ({TimeExpense.ApprovalStatus} >= 1 AND {TimeExpense.ApprovalStatus} <= 4)", RangeOfRowThree("Approvals", "TimeExpense.ApprovalStatus", "1", "4"))
    End Sub

    <Fact>
    Public Sub MoreReportsExpenseLogBilledRangeSelectsTheStatus()
        ' A text field is compared with quoted values.
        Assert.Contains("Selection: ({ExpenseLog.ELBilled} >= 'P' AND {ExpenseLog.ELBilled} <= 'P')", RangeOfRowThree("Billed", "ExpenseLog.ELBilled", "P", "P"))
    End Sub

    <Fact>
    Public Sub MoreReportsTimeEntryFlag1RangeSelectsTheFlag()
        ' The flag range keeps the -1 unquoted.
        Assert.Contains("Selection: ({TimeEntry.TEFlag1} >= -1 AND {TimeEntry.TEFlag1} <= -1)", RangeOfRowThree("Flagged", "TimeEntry.TEFlag1", "-1", "-1"))
    End Sub

    ''' <summary>A folder picked in More Reports' tree (it expands) is no report: the picked report stays, no alert.</summary>
    <Fact>
    Public Sub MoreReportsFolderPickKeepsThePickedReport()
        Dim b = OpenReport("Folder pick", "Activity.ActivityID")
        ' Clicking the Company folder node only expands it.
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""[^>]*>Company<").Groups(1).Value)
        Assert.DoesNotContain("alert(", b.Html)
        ' The path of the report picked earlier must still be shown.
        Assert.Contains(">\Company\Folder pick.rpt<", b.Html)
    End Sub

    <Fact>
    Public Sub MoreReportsRefusesAnImpossibleDate()
        Dim b = OpenReport("Dated", "TimeEntry.TEDate")
        b.PostBack("cmbDate1", "", Fields("cmbField1", "{TimeEntry.TEDate}", "cmbDate1", "Last Year"))
        ' Filter one's own dates give February 30, which does not exist.
        b.Post(Fields("cmdViewReports.x", "1", "cmdViewReports.y", "1", "txtQuery", "", "FilterCheck1", "on", "ddFromMonth1", "2", "ddFromDay1", "30", "ddFromYear1", "2025"))
        ' The impossible date must raise an alert instead of opening the viewer.
        Assert.Contains("alert('Please Enter Valid Date(s).')", b.Html)
        Assert.DoesNotContain("Report_View.aspx", b.Html)
    End Sub
    ''' <summary>Find's results sorted by a column keep that order on the next page.</summary>
    <Fact>
    Public Sub FindResultsKeepTheSortOnTheNextPage()
        ' Seeds 20 clients, FRS01 to FRS20, with company "Firm " & ChrW(85 - i). So i = 1 gives
        ' "Firm T" and i = 20 gives "Firm A", and company order runs opposite to ID order.
        Dim b = LoginAndSeed(Site, String.Join(";", Enumerable.Range(1, 20).Select(Function(i) String.Format("INSERT INTO Client (ClientID, ClientCompany) VALUES ('FRS{0:00}', 'Firm {1}')", i, ChrW(85 - i)))))
        b.Get("Wbfrm_Find.aspx")
        ' Searches the Client table's ClientID for "FRS", which moves the browser to the result
        ' page.
        b.PostBack("cmdSearch", "", Fields("lb_DataTables", "Client", "ddl_values", "ClientID", "ckb_1", "on", "txt_keyword1", "FRS"))
        Assert.EndsWith("Wbfrm_result.aspx", b.Url)
        ' Sorting by Company ascending puts FRS20 first.
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Company<").Groups(1).Value)
        ' The next-page link's text is ">", which the HTML encodes as &gt;.
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">&gt;<").Groups(1).Value)
        ' Page two must hold FRS10 down to FRS01. It would not if paging had fallen back to ID
        ' order.
        Assert.Equal(Enumerable.Range(1, 10).Reverse().Select(Function(i) "FRS" & i.ToString("00")), Regex.Matches(b.Html, ">(FRS\d\d)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value))
    End Sub

    ''' <summary>A mail to a copy recipient alone is sent (its To: line names no address).</summary>
    <Fact>
    Public Sub ShownReportIsMailedToACopyRecipientAlone()
        Dim b = Session.LoginAsSupervisor(Site)
        ' Same mail settings as the test above, pointing at the sink.
        Site.Query("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('SMTPOUTGOINGMAILSERVER', '127.0.0.1'), ('SMTPPORTNO', '" & Mail.Port & "'), ('SMTPDELIVERYMETHOD', '1'), ('SMTPOUTGOINGEMAILADD', 'office@example.com'), ('SMTPUSESSL', '0'), ('SMTPAUTHTYPE', '1')")
        b.Get("Terms.aspx")
        b.PostBack("lnkPrint")
        ' Opens the mail page directly for the Terms report with EmailType 0.
        b.Get("WebiReports/frmGlobalEmail.aspx?EmailType=0&FileName=Terms&EasyName=Terms")
        ' Only the copy field is filled; txtTo stays empty.
        b.PostBack("lnkSend", "", Fields("txtCC", "copies@example.com"))
        Assert.DoesNotContain("Unable to send email", b.Html)
        ' The test waits with an empty recipient, and the message it receives must carry the Cc
        ' header.
        Assert.Contains("Cc: copies@example.com", Mail.WaitFor(""))
    End Sub
End Class
