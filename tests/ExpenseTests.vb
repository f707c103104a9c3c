Imports System.Net
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' The expense jobs through the served pages: the expense log and its mobile pages, the reviewer, submitting,
''' time off, attachments, messages and e-mail. Master rows and mail settings, whose pages are tested elsewhere,
''' are written straight into the data file.
''' </summary>
<Collection("Site")>
Public Class ExpenseTests
    Implements IClassFixture(Of MailSink)

    ''' <summary>
    ''' Site comes from the "Site" collection the class joins, and Mail comes from the class
    ''' fixture, so one mail sink serves every test in this class.
    ''' </summary>
    Private ReadOnly Site As Site
    Private ReadOnly Mail As MailSink

    Public Sub New(site As Site, mail As MailSink)
        Me.Site = site
        Me.Mail = mail
    End Sub

    ''' <summary>
    ''' The returned browser is the supervisor's session, not emp's; tests that need emp's own
    ''' session log in again on a new client, and some call this only for its seeding. INSERT OR
    ''' IGNORE keeps the first rows on later calls, so a repeated employee keeps its first values,
    ''' while INSERT OR REPLACE re-points the mail settings at this fixture's port every time.
    ''' </summary>
    Private Function Login(emp As String) As Browser
        Dim b = Session.LoginAsSupervisor(Site)
        For Each statement In {
            "INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, IsSub, SubmitTo, EmpEmail) VALUES ('" & emp & "', '" & emp & "', 'Active', 0, '0', '" & emp.ToLower() & "@example.com')",
            "INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, IsSub, SubmitTo, EmpEmail) VALUES ('BOSS', 'Boss', 'Active', 0, '0', 'boss@example.com')",
            "INSERT OR IGNORE INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('P1', 'Bridge', 'Active', 'BOSS')",
            "INSERT OR IGNORE INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable, ExpMarkup, Tax1_Rate) VALUES ('MEAL', 'Meals', 25, -1, 10, 5)",
            "INSERT OR IGNORE INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable) VALUES ('MILES', 'Mileage', 0, 0)",
            "INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('SMTPOUTGOINGMAILSERVER', '127.0.0.1'), ('SMTPPORTNO', '" & Mail.Port & "'), ('SMTPDELIVERYMETHOD', '1'), ('SMTPOUTGOINGEMAILADD', 'office@example.com'), ('SMTPUSESSL', '0'), ('BOSS_NOTIFY_VIA_EMAIL', '-1')"}
            Site.Query(statement)
        Next
        Return b
    End Function

    ''' <summary>A cell of the expense grid's row n (0 = first).</summary>
    Private Shared Function Cell(n As Integer, field As String) As String
        ' Grid rows are numbered from ctl02, so row n maps to n + 2; for example, Cell(0, "H0")
        ' gives "gridELSimple$ctl02$H0" and Cell(1, "H2") gives "gridELSimple$ctl03$H2".
        Return "gridELSimple$ctl0" & (n + 2) & "$" & field
    End Function

    ''' <summary>Opens the expense log on emp's week and saves MEAL units on its first two days.</summary>
    Private Sub SaveWeek(b As Browser, emp As String, first As String, second As String)
        ' The log is opened fresh; then the employee box posts back to load emp's week before the
        ' save, so the saved cells belong to emp. An empty second value leaves that day without an
        ' entry.
        b.Get("TimeExpense/SimpleEL.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", emp))
        b.PostBack("lnkSave", "", Fields(Cell(0, "txtProjectID"), "P1", Cell(0, "txtExpID"), "MEAL", Cell(0, "H0"), first, Cell(0, "H1"), second))
    End Sub

    Private Function Rows(sql As String) As String()
        ' Each row becomes its columns joined with "|"; a NULL column becomes an empty string
        ' through DBNull's ToString, as in "1|0|0|".
        Return Site.Query(sql).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray()
    End Function

    <Fact>
    Public Sub ExpenseLogSavesUpdatesAndDeletesAWeeksEntries()
        Dim b = Login("EL1")
        b.Get("TimeExpense/SimpleEL.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "EL1"))
        b.PostBack("lnkSave", "", Fields(Cell(0, "txtProjectID"), "P1", Cell(0, "txtExpID"), "MEAL", Cell(0, "H0"), "2", Cell(0, "H1"), "1",
                                    Cell(1, "txtProjectID"), "P1", Cell(1, "txtExpID"), "MILES", Cell(1, "H2"), "3"))
        ' MILES has cost 0, so its row is refused with this message while the MEAL rows are still
        ' saved.
        Assert.Contains("associated costs equal to zero", b.Html)
        Dim entries = "SELECT ExpID, ELUnits, ELCost, ELMarkup, ELChgAmt, CAST(ELBillable AS INT), ELTax1, ApprovalStatus FROM ExpenseLog WHERE EmployeeID = 'EL1' ORDER BY ELDate"
        ' The charge is units × cost × (1 + markup/100): 2 × 25 × 1.10 = 55 and 1 × 25 × 1.10 =
        ' 27.5. Billable, the tax rate of 5 and status 0 come from the MEAL master row.
        Assert.Equal({"MEAL|2|25|10|55|-1|5|0", "MEAL|1|25|10|27.5|-1|5|0"}, Rows(entries))
        ' The refresh reloads the grid from the saved rows, so the next save updates those rows
        ' instead of adding new ones.
        b.PostBack("lnkRefresh")
        b.PostBack("lnkSave", "", Fields(Cell(0, "H0"), "4", Cell(0, "H1"), "", Cell(0, "ELMemo0"), "Client lunch", Cell(0, "hdnELMoreOptions0"), "-1|0|-1|0|-1|N"))
        ' With 4 units the charge is 4 × 25 × 1.10 = 110, and blanking the second day's cell
        ' removes that day's row.
        Assert.Equal({"MEAL|4|25|10|110|-1|5|0"}, Rows(entries))
        Assert.Equal({"Client lunch|-1"}, Rows("SELECT ELMemo, CAST(Reimbursable AS INT) FROM ExpenseLog WHERE EmployeeID = 'EL1'"))
    End Sub

    <Fact>
    Public Sub MobilePagesAddListAndEditTheUsersEntries()
        Login("EL2")
        ' A new client keeps the mobile login apart from the supervisor's session.
        Dim m = Site.NewClient()
        m.Get("Mobile/Default.aspx")
        m.Click("bn_login", Fields("Txt_Userid", "EL2", "Txt_Passcode", "el2"))
        m.Get("Mobile/mAddEditEL.aspx")
        ' The expense list's option value starts with "MEAL " followed by more text, so it is read
        ' from the page rather than typed. The apostrophe in the description checks that it is
        ' stored as given.
        m.Click("cmdSave", Fields("ddProjID", "P1 |. Bridge", "ddExpID", Regex.Match(m.Html, "value=""(MEAL [^""]*)""").Groups(1).Value, "txtUnits", "3", "txtCost", "20", "txtMU", "5", "txtELDescription", "Joe's Taxi"))
        Assert.Contains("mExpViewer.aspx", m.Url)
        Assert.Contains("Taxi", m.Html)
        ' The charge is 3 × 20 × 1.05 = 63.
        Assert.Equal({"P1|MEAL|3|20|5|63|Joe's Taxi"}, Rows("SELECT ProjectID, ExpID, ELUnits, ELCost, ELMarkup, ELChgAmt, ELDescription FROM ExpenseLog WHERE EmployeeID = 'EL2'"))
        ' This opens the first listed entry in the edit page, so the next save changes that row.
        m.PostBack("gridEL$ctl02$ctl00")
        m.Click("cmdSave", Fields("txtUnits", "5"))
        ' After the edit the charge is 5 × 20 × 1.05 = 105, and the single row shows the entry was
        ' updated, not duplicated.
        Assert.Equal({"5|105"}, Rows("SELECT ELUnits, ELChgAmt FROM ExpenseLog WHERE EmployeeID = 'EL2'"))
    End Sub

    <Fact>
    Public Sub MobileEditNeitherShowsNorSavesAnotherEmployeesEntry()
        Login("ELOWN")
        ' The entry belongs to BOSS and is written straight into the data file with braces around
        ' its ELID; the page below is asked for the same ID without braces.
        Site.Query("INSERT OR IGNORE INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, ELDescription, ELBillable, ELPosted) VALUES ('{7E100000-0000-0000-0000-0000000000E7}', 'BOSS', 'P1', 'MEAL', '" & Today.ToString("yyyy-MM-dd") & " 00:00:00', 2, 25, 10, 55, 'Boss dinner', -1, 0)")
        Dim m = Site.NewClient()
        m.Get("Mobile/Default.aspx")
        m.Click("bn_login", Fields("Txt_Userid", "ELOWN", "Txt_Passcode", "elown"))
        m.Get("Mobile/mAddEditEL.aspx?ELID=7E100000-0000-0000-0000-0000000000E7")
        ' The edit page must not load another employee's entry.
        Assert.DoesNotContain("Boss dinner", m.Html)
        m.Click("cmdSave", Fields("ddProjID", "P1 |. Bridge", "ddExpID", Regex.Match(m.Html, "value=""(MEAL [^""]*)""").Groups(1).Value, "txtUnits", "9"))
        ' The save attempt with 9 units must leave BOSS's row at 2 units and still owned by BOSS.
        Assert.Equal({"BOSS|2"}, Rows("SELECT EmployeeID, ELUnits FROM ExpenseLog WHERE ELDescription = 'Boss dinner'"))
    End Sub

    <Fact>
    Public Sub MobileExpenseIsRefusedOnABudgetProjectWhoseGroupLeavesTheUserOut()
        Login("ELBUD")
        ' The project takes employees only from its budget (Use_EmpfromBudgetOnly -1). The
        ' budget's MEAL line names group ELBG, whose only member is BOSS, so ELBUD is outside it.
        For Each statement In {
            "INSERT OR IGNORE INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID, BudgetID, Use_EmpfromBudgetOnly) VALUES ('ELBP', 'Budgeted', 'Active', 'BOSS', 'ELBB', -1)",
            "INSERT OR IGNORE INTO Budget (BudgetID) VALUES ('ELBB')",
            "INSERT OR IGNORE INTO EmployeeGroup (EGID, EGName, IsInactive, IsVendorGroup) VALUES ('ELBG', 'Budget crew', 0, 0)",
            "INSERT OR IGNORE INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID) VALUES ('{7E100000-0000-0000-0000-0000000000B1}', 'BOSS', 'ELBG')",
            "INSERT OR IGNORE INTO BudgetExpense (BEID, BudgetID, EGID, ExpID) VALUES ('{7E100000-0000-0000-0000-0000000000B2}', 'ELBB', 'ELBG', 'MEAL')"}
            Site.Query(statement)
        Next
        Dim m = Site.NewClient()
        m.Get("Mobile/Default.aspx")
        m.Click("bn_login", Fields("Txt_Userid", "ELBUD", "Txt_Passcode", "elbud"))
        m.Get("Mobile/mAddEditEL.aspx")
        m.Click("cmdSave", Fields("ddProjID", "ELBP |. Budgeted", "ddExpID", Regex.Match(m.Html, "value=""(MEAL [^""]*)""").Groups(1).Value, "txtUnits", "1"))
        ' No row at all means the save was refused, not saved with other values.
        Assert.Empty(Rows("SELECT ELUnits FROM ExpenseLog WHERE EmployeeID = 'ELBUD'"))
    End Sub

    <Fact>
    Public Sub ReviewerApprovesTheTickedRowsShowsMoreColumnsAndGroups()
        Dim b = Login("EL3")
        SaveWeek(b, "EL3", "1", "2")
        b.Get("TimeExpense/Reviewer.aspx")
        ' The year range from last year to next year covers the week just saved, and From and To
        ' both set to EL3 limit the grid to that employee.
        b.PostBack("lnkRefresh", "", Fields("txtFrom", "EL3", "txtTo", "EL3", "ddFromYear", (Today.Year - 1).ToString(), "ddToYear", (Today.Year + 1).ToString()))
        Assert.Contains("EL3", b.Html)
        ' Only the first grid row is ticked. The result shows that row held the 2-unit entry: it
        ' becomes approved (2), posted and approved by SUPERVISOR, while the 1-unit entry stays at
        ' 0 with no approver.
        b.PostBack("lnkApprove", "", Fields("grdReviewer$ctl02$chkApproved", "on"))
        Assert.Equal({"1|0|0|", "2|2|-1|SUPERVISOR"}, Rows("SELECT ELUnits, ApprovalStatus, CAST(ELPosted AS INT), ApprovedBy FROM ExpenseLog WHERE EmployeeID = 'EL3' ORDER BY ELDate"))
        b.PostBack("LnkBtnShowMoreCols")
        Assert.Contains("ColumnChooser.aspx", b.Html)
        ' Viewing by employee groups replaces the From text box with a list that begins with an
        ' empty option and then All Employees.
        b.PostBack("cmbViewBy", "", Fields("cmbViewBy", "Employee Groups"))
        Assert.Matches("<select name=""cmbFrom""[^>]*>\s*<option[^>]*></option>\s*<option value=""ALL \|\. All Employees""", b.Html)
        Assert.DoesNotContain("name=""txtFrom""", b.Html)
    End Sub

    <Fact>
    Public Sub SubmitSendsTheWeeksEntriesToTheApproverAndMailsHim()
        Dim b = Login("EL4")
        SaveWeek(b, "EL4", "1", "2")
        b.PostBack("lnkSubmit")
        Assert.Contains("SubmitForm.aspx", b.Url)
        ' The approver's option value begins with "BOSS " and is read from the page, and
        ' rbSubmitTo chooses submitting to that named employee.
        b.PostBack("lnkOK", "", Fields("Submit", "rbSubmitTo", "cmbEmp", Regex.Match(b.Html, "value=""(BOSS [^""]*)""").Groups(1).Value))
        ' Both entries of the week go to status 1 with BOSS as approver.
        Assert.Equal({"1|BOSS", "1|BOSS"}, Rows("SELECT ApprovalStatus, ApprovedBy FROM ExpenseLog WHERE EmployeeID = 'EL4'"))
        ' The mail is sent because Login set BOSS_NOTIFY_VIA_EMAIL and pointed SMTP at the sink;
        ' WaitFor returns "" after about 10 seconds if nothing arrives, which fails this check.
        Assert.Contains("Subject: SUPERVISOR has submitted expense for your approval", Mail.WaitFor("boss@example.com"))
    End Sub

    <Fact>
    Public Sub TimeOffIsRequestedMailedAndReviewed()
        Dim b = Login("EL5")
        b.Get("PTO/PTORequest.aspx")
        ' Sending before an employee is chosen must be refused with the validation message.
        b.PostBack("lnkSend", "", Fields("txtEmpTo", "BOSS"))
        Assert.Contains("Please select the requested employee ID.", b.Html)
        b.PostBack("txtEmpFrom", "", Fields("txtEmpFrom", "EL5"))
        b.PostBack("lnkSend", "", Fields("txtEmpTo", "BOSS", "txtAreaPTORequest", "Family trip"))
        Assert.Equal({"BOSS|1|Family trip"}, Rows("SELECT ApprovedBy, ApprovalStatus, RequestMemo FROM PTORequests WHERE EmployeeID = 'EL5'"))
        ' Besides the request row, the send also leaves a message to BOSS with action 6.
        Assert.Equal({"BOSS|6"}, Rows("SELECT MessageTo, MessageAction FROM MessageTable WHERE MessageFrom = 'EL5'"))
        b.Click("btnYesConfirm")
        ' The confirm page opens the mail page by a script window.open, and the URL in the markup
        ' is HTML-encoded, so it is decoded before being fetched.
        b.Get("PTO/" & WebUtility.HtmlDecode(Regex.Match(b.Html, "window.open\('(PTOEmail.aspx[^']*)'").Groups(1).Value))
        b.PostBack("lnkSend")
        Assert.Contains("Subject: Approver:- BOSS has a Personal Time off request waiting for approval", Mail.WaitFor("boss@example.com"))
        b.Get("PTO/PTOReview.aspx")
        ' Approve, unapprove and reject each act on the first grid row's tick; after approval the
        ' status is 2 with the reviewer as approver.
        b.PostBack("lnkApprove", "", Fields("gridPTOReview$ctl02$chkSelect", "on"))
        Assert.Equal({"2|SUPERVISOR"}, Rows("SELECT ApprovalStatus, ApprovedBy FROM PTORequests WHERE EmployeeID = 'EL5'"))
        b.PostBack("lnkUnapprove", "", Fields("gridPTOReview$ctl02$chkSelect", "on"))
        b.PostBack("lnkReject", "", Fields("gridPTOReview$ctl02$chkSelect", "on", "HiddenMessage", "0"))
        ' Unapprove followed by reject leaves the request at status 4.
        Assert.Equal({"4"}, Rows("SELECT ApprovalStatus FROM PTORequests WHERE EmployeeID = 'EL5'"))
    End Sub

    ' A user whose time off rights deny all employees' data (module 49, fifth flag) could type another employee's ID,
    ' see that employee's time off usage and send the request in his name.
    <Fact>
    Public Sub TimeOffWithoutAllEmployeesRightIsTheUsersOwn()
        Login("EL16X")
        ' EL16X already exists from Login; EL16 gets the standard security rows, and then its
        ' module 49 row is replaced with one whose fifth flag is 0.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('EL16', 'Own', 'Active');" & Session.SecurityRows("EL16"))
        Site.Query("INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('EL16', 49, '1|1|1|1|0|1|')")
        Dim b = Session.LoginWithSecurityOn(Site, "EL16")
        b.Get("PTO/PTORequest.aspx")
        b.PostBack("txtEmpFrom", "", Fields("txtEmpFrom", "EL16X"))
        ' The employee box must come back showing the user's own ID, not the typed EL16X.
        Assert.Contains("value=""EL16"" onkeypress", b.Html)
        b.PostBack("lnkSend", "", Fields("txtEmpFrom", "EL16X", "txtEmpTo", "BOSS"))
        ' LIKE 'EL16%' would match EL16X too, so a single EL16 row shows that nothing was saved
        ' under the other employee.
        Assert.Equal({"EL16"}, Rows("SELECT EmployeeID FROM PTORequests WHERE EmployeeID LIKE 'EL16%'"))
    End Sub

    ' A reviewer whose ID has an apostrophe: the approval's SQL took the ID unquoted and failed, and nothing was approved.
    <Fact>
    Public Sub TimeOffIsApprovedByAReviewerWithAnApostropheInHisId()
        Login("EL18")
        ' The apostrophe is doubled only inside SQL literals, while the login below uses the plain
        ' ID.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('EL18-O''BOSS', 'Pat', 'Active');" & Session.SecurityRows("EL18-O''BOSS"))
        Site.Query("INSERT INTO PTORequests (PTOID, EmployeeID, ApprovedBy, ApprovalStatus, RequestMemo, DateRequested) VALUES ('{6A0E1B2C-0000-4000-8000-000000000018}', 'EL18', 'EL18-O''BOSS', 1, 'EL18 trip', strftime('%Y-%m-%d 00:00:00', 'now'))")
        Dim b = Session.LoginWithSecurityOn(Site, "EL18-O'BOSS")
        b.Get("PTO/PTOReview.aspx")
        ' This finds the checkbox name in the grid row whose text holds "EL18 trip": after the
        ' name, the match may not cross a "<tr" before reaching that text, so another row's
        ' checkbox is not picked.
        Dim row = Regex.Match(b.Html, "gridPTOReview\$ctl\d+\$chkSelect(?=[^<]*>(?:(?!<tr).)*EL18 trip)", RegexOptions.Singleline).Value
        b.PostBack("lnkApprove", "", Fields(row, "on"))
        Assert.Equal({"2|EL18-O'BOSS"}, Rows("SELECT ApprovalStatus, ApprovedBy FROM PTORequests WHERE EmployeeID = 'EL18'"))
    End Sub

    ' An employee ID with an apostrophe ended the script's quoted PTOEmail address early: the e-mail window never opened.
    <Fact>
    Public Sub TimeOffMailOpensForAnIdWithAnApostrophe()
        Dim b = Login("EL15")
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) VALUES ('EL15-O''NEIL', 'Pat', 'Active', 0)")
        b.Get("PTO/PTORequest.aspx")
        b.PostBack("txtEmpFrom", "", Fields("txtEmpFrom", "EL15-O'NEIL"))
        b.PostBack("lnkSend", "", Fields("txtEmpTo", "BOSS"))
        b.Click("btnYesConfirm")
        ' Here the URL sits in a script string with escapes, so Regex.Unescape restores the raw
        ' address, including the apostrophe.
        b.Get("PTO/" & Regex.Unescape(Regex.Match(b.Html, "window.open\('(PTOEmail.aspx[^']*)','PTOEmail'").Groups(1).Value))
        ' The mail page shows the ID HTML-encoded.
        Assert.Contains("EL15-O&#39;NEIL has requested Personal Time off", b.Html)
    End Sub

    <Fact>
    Public Sub AFileIsAttachedToAnEntryOpenedAndDeleted()
        Dim b = Login("EL6")
        SaveWeek(b, "EL6", "1", "")
        ' The ELID is stored with braces, and they are trimmed for the query string.
        Dim id = Site.Query("SELECT ELID FROM ExpenseLog WHERE EmployeeID = 'EL6'").Rows(0)(0).ToString().Trim("{"c, "}"c)
        Upload(b, "FileAttach/UploadFile.aspx?ID=" & id & "&Type=1", "receipt.txt", "paid in cash")
        Assert.Equal({"-1"}, Rows("SELECT CAST(HasLinkedFiles AS INT) FROM ExpenseLog WHERE EmployeeID = 'EL6'"))
        b.Get("FileAttach/FileAttach.aspx?ID=" & id & "&Type=1")
        Dim page = b.Html
        ' The page is kept because the link to the stored file is read from it, and fetching that
        ' link must return the uploaded text unchanged.
        Assert.Equal("paid in cash", b.Get("FileAttach/" & Regex.Match(page, "href=""(FileAttach.aspx\?FID=[^""]*)""").Groups(1).Value))
        ' The attachment page is loaded again so the delete postback is made from a fresh grid.
        b.Get("FileAttach/FileAttach.aspx?ID=" & id & "&Type=1")
        b.PostBack("gridFileAttach", "Delete$0")
        ' Deleting the only file clears the entry's flag and leaves no LinkedFiles rows pointing
        ' at it.
        Assert.Equal({"0|0"}, Rows("SELECT CAST(HasLinkedFiles AS INT), (SELECT COUNT(*) FROM LinkedFiles WHERE LinkedRecordID = ELID) FROM ExpenseLog WHERE EmployeeID = 'EL6'"))
    End Sub

    <Fact>
    Public Sub AMessageIsSentReadAndAnswered()
        Dim b = Login("EL7")
        b.Get("Message/MessageCompose.aspx")
        ' The same field set is reused: first without text to check the refusal, then with the
        ' message added.
        Dim recipient = Fields("gridEmployee$ctl01$chkSelect", "on")
        b.PostBack("lnkSend", "", recipient)
        Assert.Contains("Cannot send a blank message", b.Html)
        recipient("txtMessage") = "Lunch at noon"
        b.PostBack("lnkSend", "", recipient)
        Dim id = Site.Query("SELECT MessageID FROM MessageTable WHERE Message = 'Lunch at noon'").Rows(0)(0).ToString().Trim("{"c, "}"c)
        ' A second supervisor session checks that Home lists the message while it is still unread;
        ' the view below then marks it read (-1).
        Assert.Contains("<b>Lunch at noon ...  From : ", Session.LoginAsSupervisor(Site).Get("Home.aspx")) ' Home lists the unread message
        b.Get("Message/MessageView.aspx?MessageID=" & id)
        Assert.Contains("Lunch at noon", b.Html)
        Assert.Equal({"SUPERVISOR|-1"}, Rows("SELECT MessageTo, CAST(MessageReaded AS INT) FROM MessageTable WHERE Message = 'Lunch at noon'"))
        ' The form's action is rewritten so that the lnkReply postback is sent to the compose page
        ' in REPLY mode.
        b.Html = b.Html.Replace("action=""MessageView.aspx", "action=""MessageCompose.aspx?ComposeType=REPLY&amp;")
        b.PostBack("lnkReply")
        Assert.Matches("(?s)<textarea[^>]*txtMessage[^>]*>.*Re:.*Lunch at noon", b.Html)
        ' The reply must come back with the original text prefixed by "Re:" and with the first
        ' recipient's checkbox already ticked.
        Assert.Matches("gridEmployee\$ctl01\$chkSelect"" checked", b.Html)
    End Sub

    <Fact>
    Public Sub AReportIsMailedWithTheUsersAttachment()
        Dim b = Login("EL8")
        b.Get("ExpenseCode.aspx")
        ' The print postback comes before the upload, so the upload and mail pages below follow on
        ' from the printed report in this session.
        b.PostBack("lnkPrint")
        Upload(b, "FileAttach/UploadFile.aspx?ID=&Type=EMAIL", "notes.txt", "see the list")
        ' The upload page passes the saved file's path to its opener by script, escaped inside a
        ' quoted string, so it is unescaped here.
        Dim path = Regex.Unescape(Regex.Match(b.Html, "AttachmentTempName'\)\.value='([^']*)'").Groups(1).Value)
        b.Get("WebiReports/frmGlobalEmail.aspx?EasyName=Expense%20Codes&FullFileName=Lists%5CExpense%20Codes.rpt&EmailType=0&FileName=ExpenseCodes")
        ' The plain Post fills the mail page's hidden field with that path before the send
        ' postback.
        b.Post(Fields("AttachmentTempName", path))
        b.PostBack("lnkSend", "", Fields("txtTo", "carol@example.com", "txtMessage", "The codes."))
        Dim sent = Mail.WaitFor("carol@example.com")
        Assert.Contains("Subject: Expense Codes", sent)
        ' The report is attached as a PDF named after the FileName parameter, next to the user's
        ' own file.
        Assert.Contains("filename=ExpenseCodes.pdf", sent)
        Assert.Contains("filename=notes.txt", sent)
    End Sub

    <Fact>
    Public Sub AReportMailTakesTheUsersAttachmentFromTheUploadFolderOnly()
        Dim b = Login("EL14")
        b.Get("ExpenseCode.aspx")
        b.PostBack("lnkPrint")
        Upload(b, "FileAttach/UploadFile.aspx?ID=&Type=EMAIL", "plan.txt", "the plan")
        Dim temp = Regex.Unescape(Regex.Match(b.Html, "AttachmentTempName'\)\.value='([^']*)'").Groups(1).Value)
        ' The file name is the part after the last "%2F", which is a URL-encoded slash.
        Dim name = temp.Substring(temp.LastIndexOf("%2F") + 3)
        IO.File.WriteAllText(IO.Path.Combine(Site.Root, name), "another file") ' a file of the same name in another folder
        b.Get("WebiReports/frmGlobalEmail.aspx?EasyName=Expense%20Codes&FullFileName=Lists%5CExpense%20Codes.rpt&EmailType=0&FileName=ExpenseCodes")
        ' The posted path points at the site root, which now holds a different file of the same
        ' name.
        b.Post(Fields("AttachmentTempName", Site.Root & "%2F" & name))
        b.PostBack("lnkSend", "", Fields("txtTo", "dave@example.com", "txtMessage", "The plan."))
        ' MIME attachments are base64-encoded, so the mail must hold the upload folder's text "the
        ' plan" and not the root file's text.
        Assert.Contains(Convert.ToBase64String(Encoding.ASCII.GetBytes("the plan")), Mail.WaitFor("dave@example.com"))
    End Sub

    ''' <summary>Posts a file to an upload page as its form does.</summary>
    Private Sub Upload(b As Browser, path As String, name As String, content As String)
        ' The page is fetched first so that the multipart post carries its form state, with the
        ' Attach button and the file in the myFile field.
        b.Get(path)
        b.Post(Fields("cmdAttach", "Attach"), Tuple.Create("myFile", name, Encoding.ASCII.GetBytes(content)))
    End Sub

    <Fact>
    Public Sub AMessageFromASecondUserAlertsOnThePageOfItsAction()
        Login("EL9")
        Dim b = Site.NewClient()
        b.Get("Default.aspx")
        ' EL9 logs in through the main login page, not the mobile one.
        b.Click("cmdOK", Fields("txtID", "EL9", "txtPW", "el9"))
        b.Get("Message/MessageCompose.aspx")
        ' The display option ties the message to the time-entry page, where it should raise its
        ' alert.
        b.PostBack("lnkSend", "", Fields("gridEmployee$ctl01$chkSelect", "on", "ddDiplayOption", "Records Time", "txtMessage", "Timesheets due"))
        Dim id = Site.Query("SELECT MessageID FROM MessageTable WHERE MessageFrom = 'EL9'").Rows(0)(0).ToString().Trim("{"c, "}"c)
        Dim s = Session.LoginAsSupervisor(Site)
        ' The page calls the alert with the message ID lowercased and with braces trimmed.
        Assert.Contains("gf_displayMessageAlert(1,'" & id.ToLower() & "','False' )", s.Get("TimeExpense/SimpleTE.aspx")) ' the time card's alert of the unread message
        ' The script must open the message view for the ID it is given.
        Assert.Matches("function gf_displayMessageAlert\(count, id, outside\).*'Message/MessageView.aspx\?MessageID=' \+ id", s.Get("RenneLin.js"))
        s.Get("Message/MessageView.aspx?MessageID=" & id)
        Assert.Contains("Timesheets due", s.Html)
    End Sub

    <Fact>
    Public Sub ExpenseLogCountsUnitsLoggedUnderAGroupAllocation()
        ' EL9 is in employee group EGX and MEAL in expense group XGX; the project stops at the 3 units allocated to both groups
        Dim b = Login("EL9")
        ' These are plain INSERTs, unlike Login's, so the data file must not already hold these
        ' keys. The allocation row names the groups EGX and XGX with both group flags set, and the
        ' existing entry already uses 2 of its 3 units.
        For Each statement In {
            "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID, StopatCtrlExp) VALUES ('PCX', 'Allocated', 'Active', 'BOSS', -1)",
            "INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES ('{7E000000-0000-4000-8000-0000000A0901}', 'EGX', 'EL9')",
            "INSERT INTO ExpenseGroupDetail (XGDetailID, XGID, ExpID) VALUES ('{7E000000-0000-4000-8000-0000000A0902}', 'XGX', 'MEAL')",
            "INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, ID, Units, IsExpense, IsEmployeeGroup, IsItemGroup) VALUES ('{7E000000-0000-4000-8000-0000000A0903}', 'EGX', 'PCX', 'XGX', 3, -1, -1, -1)",
            "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost) VALUES ('{7E000000-0000-4000-8000-0000000A0904}', 'EL9', 'PCX', 'MEAL', '2025-01-06', 2, 25)"}
            Site.Query(statement)
        Next
        b.Get("TimeExpense/SimpleEL.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "EL9"))
        b.PostBack("lnkSave", "", Fields(Cell(0, "txtProjectID"), "PCX", Cell(0, "txtExpID"), "MEAL", Cell(0, "H0"), "2"))
        ' Saving 2 more units would make 2 + 2 = 4, which is 1 over the 3 allocated, so the save
        ' is stopped.
        Assert.Contains("exceeded the assigned 3 units by 1 units", b.Html)
        ' Only the pre-seeded 2-unit entry remains, so the new one was not saved.
        Assert.Equal({"2"}, Rows("SELECT ELUnits FROM ExpenseLog WHERE EmployeeID = 'EL9'"))
    End Sub

    <Fact>
    Public Sub ExpenseLogDoesNotSaveANegativeAmount()
        Dim b = Login("EL10")
        b.Get("TimeExpense/SimpleEL.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "EL10"))
        ' Amount mode takes money amounts per day: the -20 day is refused, and the 40 day is saved
        ' as 1 unit at a cost of 40.
        b.PostBack("lnkSave", "", Fields("UnitsAmount", "optAmount", Cell(0, "txtProjectID"), "P1", Cell(0, "txtExpID"), "MEAL", Cell(0, "A0"), "-20", Cell(0, "A1"), "40"))
        Assert.Equal({"1|40"}, Rows("SELECT ELUnits, ELCost FROM ExpenseLog WHERE EmployeeID = 'EL10'"))
    End Sub

    <Fact>
    Public Sub ExpenseLogShowsAnEntrySavedOnAProjectWithAnApostrophe()
        Dim b = Login("EL11")
        ' The doubled apostrophe stores the project ID as O'HARE, which is then posted raw in the
        ' grid.
        Site.Query("INSERT OR IGNORE INTO Project (ProjectID, ProjectName, ProjectStatus, EmployeeID) VALUES ('O''HARE', 'Airport', 'Active', 'BOSS')")
        b.Get("TimeExpense/SimpleEL.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "EL11"))
        b.PostBack("lnkSave", "", Fields(Cell(0, "txtProjectID"), "O'HARE", Cell(0, "txtExpID"), "MEAL", Cell(0, "H0"), "2"))
        ' After the save, the grid's first row must show the ID HTML-encoded in its own project
        ' box.
        Assert.Contains("value=""O&#39;HARE"" name=""gridELSimple$ctl02$txtProjectID""", b.Html)
    End Sub

    <Fact>
    Public Sub ExpenseSubmitToASpecifiedEmployeeOpensTheSubmitForm()
        ' EL12 submits to a specified employee (SubmitTo 0) and is not shown the submit options (expense log right 20 off).
        Login("EL12")
        Site.Query(Session.SecurityRows("EL12", 10, 20))
        Dim b = Session.LoginWithSecurityOn(Site, "EL12")
        SaveWeek(b, "EL12", "1", "2")
        b.PostBack("lnkSubmit")
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
        ' Both entries stay at status 0, because landing on the submit form does not submit them.
        Assert.Equal({"0", "0"}, Rows("SELECT ApprovalStatus FROM ExpenseLog WHERE EmployeeID = 'EL12'"))
    End Sub

    <Fact>
    Public Sub MobileExpenseDoesNotSaveANegativeCost()
        Login("EL13")
        Dim m = Site.NewClient()
        m.Get("Mobile/Default.aspx")
        m.Click("bn_login", Fields("Txt_Userid", "EL13", "Txt_Passcode", "el13"))
        m.Get("Mobile/mAddEditEL.aspx")
        m.Click("cmdSave", Fields("ddProjID", "P1 |. Bridge", "ddExpID", Regex.Match(m.Html, "value=""(MEAL [^""]*)""").Groups(1).Value, "txtUnits", "3", "txtCost", "-20"))
        ' A negative cost must leave no row at all.
        Assert.Empty(Rows("SELECT ELCost FROM ExpenseLog WHERE EmployeeID = 'EL13'"))
    End Sub
End Class

''' <summary>A local mail sink (Python's DebuggingServer) on a free port; the tests read what it printed.</summary>
Public Class MailSink
    Implements IDisposable

    ''' <summary>
    ''' The port is fixed in the constructor and read by Login, which writes it into the mail
    ''' settings.
    ''' </summary>
    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process
    ''' <summary>
    ''' Output is filled on the process's reader thread and read by WaitFor, so every access takes
    ''' its lock.
    ''' </summary>
    Private ReadOnly Output As New StringBuilder

    Public Sub New()
        ' Binding to port 0 makes the OS pick a free port. The listener is stopped before Python
        ' binds the same port.
        Dim listener = New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' -u keeps Python's output unbuffered, so lines reach the handler as they are printed, and
        ' DebuggingServer prints each received message to stdout.
        Server = Process.Start(New ProcessStartInfo("python3", "-u -m smtpd -n -c DebuggingServer 127.0.0.1:" & Port) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler Server.OutputDataReceived, Sub(s, e)
                                                  SyncLock Output
                                                      ' At end of stream e.Data is Nothing, which appends
                                                      ' only a line break.
                                                      Output.AppendLine(e.Data)
                                                  End SyncLock
                                              End Sub
        Server.BeginOutputReadLine()
        ' Python takes a moment to listen: a mail sent before that is refused.
        For i = 1 To 100
            Try
                Using probe = New Sockets.TcpClient("127.0.0.1", Port)
                End Using
                Exit For
            Catch ex As Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    ''' <summary>The last message to the address, waiting up to 10 seconds for it; a message is taken once.</summary>
    Public Function WaitFor(address As String) As String
        ' It polls every 100 ms for about 10 seconds and returns "" on timeout.
        For i = 1 To 100
            SyncLock Output
                Dim text = Output.ToString()
                ' The last "To:" header for the address is used, and it counts only once an END
                ' MESSAGE follows it, so a partly printed message is not returned.
                Dim at = text.LastIndexOf("To: " & address)
                If at >= 0 AndAlso text.IndexOf("END MESSAGE", at) > 0 Then
                    ' Output is dropped up to that END MESSAGE, so later calls do not find this
                    ' message again. The text returned is taken from the snapshot, starting at the
                    ' last MESSAGE FOLLOWS before the header.
                    Output.Remove(0, text.IndexOf("END MESSAGE", at))
                    Return text.Substring(text.LastIndexOf("MESSAGE FOLLOWS", at))
                End If
            End SyncLock
            Threading.Thread.Sleep(100)
        Next
        Return ""
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The Python process is stopped when the fixture is disposed after the class's tests.
        Server.Kill()
    End Sub
End Class
