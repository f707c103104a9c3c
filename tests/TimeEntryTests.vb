''' <summary>
''' The time pages (simple time card, sheet view, timer, mobile time entry) and their type-ahead engines, driven as a
''' user from a login; the saved TimeEntry rows and their rates are read back from the site's database.
''' </summary>
<Collection("Site")>
Public Class TimeEntryTests
    ''' <summary>
    ''' The site of the collection. Each test reads back rows only through filters on employees,
    ''' days or projects of its own, so entries left by other tests stay out of its counts.
    ''' </summary>
    Private ReadOnly Site As Site

    ' The lists the entries are made on (the list pages are tested elsewhere): TE1-TE8 work 8-hour standard days at
    ' 100/50 (overtime 150/75), TEP1 bills by fee schedule TEFS (TE1 on TEA1 at 120/60, overtime x1.5), TEP2 by the
    ' employees' rates; TEA1 is billable, TEA2 not.
    Private Const Lists As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, StandardDayHours, StandardHours, AutoOTCheck) " &
        "SELECT 'TE' || n, 'Emp' || n, 'Active', 100, 50, 150, 75, 8, 40, -1 FROM (SELECT 1 n UNION SELECT 2 UNION SELECT 3 UNION SELECT 4 UNION SELECT 5 UNION SELECT 6 UNION SELECT 7 UNION SELECT 8);" &
        "INSERT INTO FeeSchedule (FSID, FSName, Status) VALUES ('TEFS', 'Standard', 'Active');" &
        "INSERT INTO FeeScheduleDetail (FSCounter, FSID, EmployeeID, ActivityID, FSBillRate, FSCostRate, FSOTMulti) VALUES ('7e000000-0000-0000-0000-000000000001', 'TEFS', 'TE1', 'TEA1', 120, 60, 1.5);" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, FSID) VALUES ('TEP1', 'TE Alpha', 'Active', 'Hourly', 'TEFS');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('TEP2', 'TE Beta', 'Active', 'Hourly');" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable) VALUES ('TEA1', 'Design', -1);" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable) VALUES ('TEA2', 'Admin', 0)"

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Every test comes through here, directly or through OpenWeek and OpenSheet. LoginAndSeed
    ''' returns a logged-in browser after the Lists SQL has run, so the employees, fee schedule,
    ''' projects and activities exist before any page is driven.
    ''' </summary>
    Private Function Login() As Browser
        Return Session.LoginAndSeed(Site, Lists)
    End Function

    ''' <summary>
    ''' The where text is pasted into the SQL as is. date(TEDate) gives the day as yyyy-MM-dd. Each
    ''' number is multiplied by 1 so it comes back as a plain value, not in its column's declared
    ''' type, and the assertions compare strings such as "-1" or "120". Rows are sorted by date and
    ''' then with TEOT 0 before -1, so a day split into 8 regular and 2 overtime hours lists the 8
    ''' first.
    ''' </summary>
    Private Function Rows(where As String) As DataRowCollection
        Return Site.Query("SELECT ProjectID, date(TEDate) AS Day, aHours * 1 AS aHours, TEBill * 1 AS TEBill, TEBillRate * 1 AS TEBillRate, TECostRate * 1 AS TECostRate, TEOT * 1 AS TEOT, TEPosted * 1 AS TEPosted, ApprovalStatus, TEID FROM TimeEntry WHERE " & where & " ORDER BY TEDate, TEOT DESC").Rows
    End Function

    ''' <summary>
    ''' The named cells of one row as strings, in the order given. Assert.Equal compares them with
    ''' an array element by element, and Concat joins two rows into one sequence.
    ''' </summary>
    Private Shared Function Values(row As DataRow, ParamArray columns() As String) As IEnumerable(Of String)
        Return columns.Select(Function(c) row(c).ToString())
    End Function

    ' The value a text box of the page holds.
    Private Shared Function Box(b As Browser, name As String) As String
        ' Finds the first input tag whose name attribute is exactly name. The name is escaped
        ' because grid names contain $, a regex metacharacter. It then takes the tag's value
        ' attribute. A missing tag or value gives an empty string, and the value is returned still
        ' HTML-encoded, as the page wrote it.
        Dim tag = Text.RegularExpressions.Regex.Match(b.Html, "<input[^>]*name=""" & Text.RegularExpressions.Regex.Escape(name) & """[^>]*>").Value
        Return Text.RegularExpressions.Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>
    ''' Name prefixes of the first and second data rows of the time card grid, since ASP.NET names
    ''' the first row after the header ctl02. The hour boxes Hn count days from Sunday, as DayOfWeek
    ''' does, so in the week of 11 January 2026 H1 is Monday the 12th.
    ''' </summary>
    Private Const Row1 As String = "gridTESimple$ctl02$", Row2 As String = "gridTESimple$ctl03$"

    ' The simple time card on the week of Sunday 11 January 2026 for one employee.
    Private Function OpenWeek(employee As String) As Browser
        Dim b = Login()
        b.Get("TimeExpense/SimpleTE.aspx")
        ' Posting back txtEmpProj with the employee and the date 12 January 2026 shows the week
        ' that holds that day.
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", employee, "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        Return b
    End Function

    <Fact>
    Public Sub SimpleTimeCardSavesTheWeekWithRatesAndSplitsOvertime()
        Dim b = OpenWeek("TE1")
        ' TE1 bills TEP1 through fee schedule TEFS at 120/60. Monday's 3 hours stay regular.
        ' Tuesday's 10 pass the 8-hour standard day, so they split into 8 at 120 and 2 overtime at
        ' 120 × 1.5 = 180. Wednesday's 2.5 on TEP2 take TE1's own 100/50, and TEA2 is not
        ' billable, so TEBill is 0. That gives four rows and 3 + 10 + 2.5 = 15.50 hours.
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP1", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "3", Row1 & "H2", "10",
                                         Row2 & "txtProjectID", "TEP2", Row2 & "txtActivityID", "TEA2", Row2 & "H3", "2.5"))
        Dim r = Rows("EmployeeID='TE1'")
        Assert.Equal(4, r.Count)
        Assert.Equal({"2026-01-12", "3", "120", "60", "0"}, Values(r(0), "Day", "aHours", "TEBillRate", "TECostRate", "TEOT"))
        Assert.Equal({"8", "120", "0", "2", "180", "-1"}, Values(r(1), "aHours", "TEBillRate", "TEOT").Concat(Values(r(2), "aHours", "TEBillRate", "TEOT")))
        Assert.Equal({"TEP2", "0", "100", "50"}, Values(r(3), "ProjectID", "TEBill", "TEBillRate", "TECostRate"))
        Assert.Contains("Total Hours = 15.50", b.Html)
    End Sub

    <Fact>
    Public Sub SimpleTimeCardEditsDeletesAndRefusesZeroHours()
        Dim b = OpenWeek("TE4")
        ' The first save makes Monday 3 hours and Tuesday 2. The second changes Monday to 5 with a
        ' memo, clears Tuesday, which deletes its entry, and puts 0 on Wednesday, which is refused
        ' with a message and saves nothing.
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP2", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "3", Row1 & "H2", "2"))
        b.PostBack("lnkSave", "", Fields(Row1 & "H1", "5", Row1 & "TEMemo1", "call", Row1 & "H2", "", Row1 & "H3", "0"))
        Dim r = Rows("EmployeeID='TE4'")
        Assert.Equal(1, r.Count)
        Assert.Equal("5", r(0)("aHours").ToString())
        Assert.Equal("call", Site.Query("SELECT TEMemo FROM TimeEntry WHERE EmployeeID='TE4'").Rows(0)(0))
        Assert.Contains("Zero hour Time Entry is not allowed.", b.Html)
    End Sub

    <Fact>
    Public Sub SimpleTimeCardMovesByWeekAndSubmits()
        Dim b = OpenWeek("TE5")
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP2", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "2"))
        ' lnkNext moves a week on, so the day list shows 19, seven days after the 12th, and that
        ' week's Monday box is empty. lnkPrevious brings back Monday's 2 hours.
        b.PostBack("lnkNext")
        Assert.Contains("<option selected=""selected"" value=""19"">", b.Html)
        Assert.Equal("", Box(b, Row1 & "H1"))
        b.PostBack("lnkPrevious")
        Assert.Equal("2", Box(b, Row1 & "H1"))
        b.PostBack("lnkSubmit")
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub SimpleTimeCardTakesTheDaysOldLimitForPastEntries()
        ' TE9 is held to the date limits (time card right 12 off): 3650 days back, 365 ahead by default.
        Login()
        ' Login runs first only to seed the Lists rows. Its browser is not used, and TE9 logs in
        ' later with security on.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('TE9', 'Emp9', 'Active')")
        Site.Query(Session.SecurityRows("TE9", 8, 12))
        ' INSERT OR REPLACE writes the setting even when a row with that name is already there.
        Site.Query("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('FRMTIMECARD_TEDATELIMIT', '3650')")
        Dim b = Session.LoginWithSecurityOn(Site, "TE9")
        ' 400 days back lies inside the 3650-day limit set above.
        Dim day = Today.AddDays(-400)
        b.Get("TimeExpense/SimpleTE.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "TE9", "ddMonth", day.Month.ToString(), "ddDay", day.Day.ToString(), "ddYear", day.Year.ToString()))
        ' The hours go in the box named after the day's DayOfWeek, so a Wednesday gives H3. The
        ' saved row must carry exactly that date.
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP2", Row1 & "txtActivityID", "TEA2", Row1 & "H" & CInt(day.DayOfWeek), "6"))
        Assert.Equal(day.ToString("yyyy-MM-dd"), Rows("EmployeeID='TE9'")(0)("Day"))
    End Sub

    ' The sheet view on the week of 12 January 2026, its edit panel opened by New.
    Private Function OpenSheet(employee As String) As Browser
        ' Each call adds an entry of 5 billable hours for the employee on TEP2 with TEA1 on 14
        ' January 2026, then refreshes. The grid's first row (gridTE$ctl02) is that entry when the
        ' employee has nothing else that week.
        Dim b = Login()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", employee, "cmbPeriod", "Week", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        ' NewLink opens the edit panel. Its boxes ending in 2 (txtEmpProj2, ddMonth2 and the rest)
        ' take the new entry's project and date.
        b.PostBack("NewLink")
        b.PostBack("lnkSave", "", Fields("txtEmpProj2", "TEP2", "txtActivity", "TEA1", "ddMonth2", "1", "ddDay2", "14", "ddYear2", "2026", "txtaHours", "5", "chkBillable", "on"))
        b.PostBack("lnkRefresh")
        Return b
    End Function

    <Fact>
    Public Sub SheetViewAddsUpdatesAndPostsAnEntry()
        Dim b = OpenSheet("TE2")
        Assert.Contains("<span id=""lblCompany"">" & Session.CompanyName & "</span>", b.Html)
        ' The edit button is an image input, which a browser posts as its click coordinates name.x
        ' and name.y, so both are sent to press it.
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        ' After the update the row has 6 hours and is billable from the box ticked when it was
        ' made. The rate is TE2's own 100, since TEP2 has no fee schedule. With Approved ticked it
        ' shows TEPosted -1 and ApprovalStatus 2.
        b.PostBack("lnkUpdate", "", Fields("txtaHours", "6", "chkApproved", "on"))
        Dim r = Rows("EmployeeID='TE2' AND date(TEDate)='2026-01-14'")
        Assert.Equal({"6", "-1", "100", "-1", "2"}, Values(r(0), "aHours", "TEBill", "TEBillRate", "TEPosted", "ApprovalStatus"))
        ' With the one entry approved, filtering to un-approved entries leaves the grid empty.
        b.PostBack("lnkRefresh", "", Fields("ddApplyFilters", "Un-Approved"))
        Assert.Contains("No time entries for this selection.", b.Html)
    End Sub

    <Fact>
    Public Sub SheetViewLinksFilesDeletesAndSubmitsTickedEntries()
        Dim b = OpenSheet("TE3")
        ' The TEID is read from the database so that the attach link can be matched against it.
        Dim teid = Rows("EmployeeID='TE3' AND ProjectID='TEP2'")(0)("TEID").ToString()
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        b.PostBack("lnkAttachFiles")
        Assert.Contains("FileAttach/FileAttach.aspx?ID=" & teid & "&Type=2", b.Html)
        ' Cancel closes the edit panel before the first row is ticked and submitted.
        b.PostBack("lnkCancelAll")
        b.PostBack("lnkSubmit", "", Fields("gridTE$ctl02$chkSelected", "on"))
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
        ' After the submit form, the sheet view is opened anew for the same week. The first row is
        ' ticked and deleted with its image button, which must remove the TEP2 entry.
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", "TE3", "cmbPeriod", "Week", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        b.Post(Fields("gridTE$ctl02$chkSelected", "on", "gridTE$ctl02$imgDeleteButton.x", "1", "gridTE$ctl02$imgDeleteButton.y", "1"))
        Assert.Equal(0, Rows("EmployeeID='TE3' AND ProjectID='TEP2'").Count)
    End Sub

    <Fact>
    Public Sub TimerLogsTheTimedHoursAndRefusesZero()
        Dim b = Login()
        b.Get("TimeExpense/WbfrmTimer.aspx")
        ' The field set can be changed by name, so one entry is posted twice: first with 0 hours,
        ' which is refused, then with 1.5. txtempProj carries the project and txtempproj2 the
        ' employee.
        Dim entry = Fields("txtempProj", "TEP2", "txtempproj2", "TE2", "txtActivity", "TEA2", "txtStartTime", "9:00:00 AM", "ddMonth", "1", "ddDay", "20", "ddYear", "2026")
        entry("txtTime") = "0"
        b.PostBack("lnkLog", "", entry)
        Assert.Contains("Zero Hour Time Entry Not Allowed.", b.Html)
        entry("txtTime") = "1.5"
        b.PostBack("lnkLog", "", entry)
        Assert.Contains("Status: Data saved successfully.", b.Html)
        Dim r = Rows("EmployeeID='TE2' AND date(TEDate)='2026-01-20'")
        ' TEA2 is not billable, so TEBill is 0. TEP2 has no fee schedule, so it takes TE2's own
        ' rates of 100 and 50.
        Assert.Equal({"1.5", "0", "100", "50"}, Values(r(0), "aHours", "TEBill", "TEBillRate", "TECostRate"))
    End Sub

    <Fact>
    Public Sub MobileAddsListsAndEditsTheUsersEntries()
        Login()
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Fields("Txt_Userid", "TE3", "Txt_Passcode", "TE3"))
        b.Get("Mobile/mAddEditTE.aspx")
        ' Drop-down values join the item's fields with " |. ": project ID and name, then activity
        ' ID, description, B for a billable activity, and a number. The saved entry is then listed
        ' on the time viewer.
        b.Click("cmdSave", Fields("ddProjID", "TEP1 |. TE Alpha", "ddActID", "TEA1 |. Design |. B |. 0.0", "txtTEHours", "2", "chkBillable", "on"))
        Assert.EndsWith("Mobile/mTimeViewer.aspx", b.Url)
        Assert.Contains("TEA1", b.Html)
        ' The edit link's control name is taken from the page. The HTML is split at each encoded
        ' __doPostBack(' opening, each piece is cut at its first &, where the encoded closing
        ' quote starts, and the first name ending in lnkEdit is posted back.
        b.PostBack(b.Html.Split({"__doPostBack(&#39;"}, StringSplitOptions.None).Select(Function(s) s.Split("&"c)(0)).First(Function(s) s.EndsWith("lnkEdit")))
        b.Click("cmdSave", Fields("txtTEHours", "3"))
        Dim r = Rows("EmployeeID='TE3' AND ProjectID='TEP1'")
        ' TEP1 bills by fee schedule TEFS, whose only line is for TE1, so TE3's 3 hours carry
        ' TE3's employee rate of 100.
        Assert.Equal({"3", "-1", "100"}, Values(r(0), "aHours", "TEBill", "TEBillRate"))
    End Sub

    <Fact>
    Public Sub MobileEditNeitherShowsNorSavesAnotherEmployeesEntry()
        Login()
        ' INSERT OR IGNORE leaves either row as it is if it is already there. The entry belongs to
        ' TEBOSS: 2 hours today, marked by its description.
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, StandardDayHours, StandardHours) VALUES ('TEOWN', 'Own', 'Active', 100, 50, 8, 40)")
        Site.Query("INSERT OR IGNORE INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TECostRate, TEDescription) VALUES ('{7E200000-0000-0000-0000-0000000000E7}', 'TEBOSS', 'TEP2', 'TEA2', '" & Today.ToString("yyyy-MM-dd") & " 00:00:00', 2, 2, 100, 50, 'Boss review')")
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Fields("Txt_Userid", "TEOWN", "Txt_Passcode", "TEOWN"))
        ' The TEID is given without braces. TEOWN requests an entry that is not its own.
        b.Get("Mobile/mAddEditTE.aspx?TEID=7E200000-0000-0000-0000-0000000000E7")
        Assert.DoesNotContain("Boss review", b.Html)
        b.Click("cmdSave", Fields("ddProjID", "TEP2 |. TE Beta", "ddActID", "TEA2 |. Admin |. NB |. 0.0", "txtTEHours", "9"))
        ' Saving 9 hours from that page must leave the row as TEBOSS's with 2 hours. The two cells
        ' are joined with | into one string for the check.
        Assert.Equal("TEBOSS|2", String.Join("|", Site.Query("SELECT EmployeeID, aHours * 1 FROM TimeEntry WHERE TEDescription = 'Boss review'").Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub SimpleTimeCardCountsTheWeeksOvertimeOnce()
        Dim b = OpenWeek("TE6")
        ' Nine hours on each day from Monday to Friday make 45. With TE6's 40-hour standard week,
        ' 40 hours must be regular and 5 overtime, grouped by TEOT with 0 first. Overtime counted
        ' both by day and again by week would give different totals.
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP2", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "9", Row1 & "H2", "9", Row1 & "H3", "9", Row1 & "H4", "9", Row1 & "H5", "9"))
        Dim totals = Site.Query("SELECT TEOT * 1 AS TEOT, SUM(aHours) AS Hours FROM TimeEntry WHERE EmployeeID='TE6' GROUP BY TEOT ORDER BY TEOT DESC").Rows
        Assert.Equal({"0", "40", "-1", "5"}, Values(totals(0), "TEOT", "Hours").Concat(Values(totals(1), "TEOT", "Hours")))
    End Sub

    <Fact>
    Public Sub SheetViewSortsDescendingOnTheSecondClick()
        Dim b = OpenSheet("TE7")
        ' A second entry of 2 hours on the 13th joins the 5 hours OpenSheet made on the 14th.
        b.PostBack("NewLink")
        b.PostBack("lnkSave", "", Fields("txtEmpProj2", "TEP2", "txtActivity", "TEA1", "ddMonth2", "1", "ddDay2", "13", "ddYear2", "2026", "txtaHours", "2", "chkBillable", "on"))
        b.PostBack("lnkRefresh")
        ' "Actual hours" is the hours column's header link. The regex takes its postback target,
        ' between the encoded quotes, so it can be posted back twice.
        Dim header = Text.RegularExpressions.Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Actual hours<").Groups(1).Value
        b.PostBack(header)
        ' The first click sorts by hours ascending (2 then 5), and the second sorts descending.
        Assert.Equal({"2", "5"}, Hours(b))
        b.PostBack(header)
        Assert.Equal({"5", "2"}, Hours(b))
    End Sub

    ' The actual hours of the sheet view's rows, in the order shown.
    Private Shared Function Hours(b As Browser) As String()
        ' Each match is one grid row for TEP2 and TEA1. The date, project, activity and hours
        ' cells must be adjacent in that order, and the hours come back in page order.
        Return Text.RegularExpressions.Regex.Matches(b.Html, "<td>\d+/\d+/\d+</td><td>TEP2</td><td>TEA1</td><td>([\d.]+)</td>").Cast(Of Text.RegularExpressions.Match)().Select(Function(m) m.Groups(1).Value).ToArray()
    End Function

    <Fact>
    Public Sub TimerNewClearsTheEntry()
        Dim b = Login()
        b.Get("TimeExpense/WbfrmTimer.aspx")
        ' lnkNew is posted with 1.5 hours and a memo filled in. The page must come back with the
        ' time box at 0 and the memo empty.
        b.PostBack("lnkNew", "", Fields("txtTime", "1.5", "txtTEMemo", "call back"))
        Assert.Equal("0", Box(b, "txtTime"))
        Assert.Equal("", Box(b, "txtTEMemo"))
    End Sub

    <Fact>
    Public Sub AllPeriodsReachThePresent()
        Dim b = Login()
        ' The engine answers with the from and to dates joined by ###. The part after the first
        ' ### is the end date, which for ALL must be later than today. CDate parses it in the
        ' current culture.
        Assert.True(CDate(b.Get("Billing/GetDateUsingAJAX.aspx?value=ALL").Split({"###"}, StringSplitOptions.None)(1)) > Today)
        b.Get("Billing/BR.aspx")
        ' Choosing All on the billing review sets its end date box past today.
        b.PostBack("cmbPeriod", "", Fields("cmbPeriod", "All"))
        Assert.True(CDate(Box(b, "txtDateTo")) > Today)
        b.Get("PTO/PTOReview.aspx")
        b.PostBack("ddPTOPeriod", "", Fields("ddPTOPeriod", "All"))
        ' The search starts at the ddYearTo select, so a selected option in an earlier drop-down
        ' cannot satisfy it. For All it expects next year.
        Assert.Contains("<option selected=""selected"" value=""" & (Today.Year + 1) & """>", b.Html.Substring(b.Html.IndexOf("name=""ddYearTo""")))
        b.Get("PTO/PTORequest.aspx")
        b.PostBack("ddPTOPeriod", "", Fields("ddPTOPeriod", "All"))
        Assert.Contains("<option selected=""selected"" value=""" & (Today.Year + 1) & """>", b.Html.Substring(b.Html.IndexOf("name=""ddUsageYearTo""")))
    End Sub

    <Fact>
    Public Sub ReviewerKeepsTheSavedRowsPerPage()
        Dim b = Login()
        b.Get("TimeExpense/Reviewer.aspx")
        ' The rows-per-page choice is posted with a refresh. A new GET of the page, carrying no
        ' form state, must still show 20 selected.
        b.PostBack("lnkRefresh", "", Fields("ddRows", "20"))
        b.Get("TimeExpense/Reviewer.aspx")
        Assert.Contains("<option selected=""selected"" value=""20"">", b.Html.Substring(b.Html.IndexOf("name=""ddRows""")))
    End Sub

    <Fact>
    Public Sub MenuOpensReviewerAndPTOReview()
        Dim b = Login()
        ' HtmlDecode turns the encoded quotes back into ' and ", so the links can be matched as
        ' they read in the script.
        Dim menu = Net.WebUtility.HtmlDecode(b.Html)
        Assert.Contains("id=""tab_reviewer"" href=""javascript:pageLoadfromTabs('TimeExpense/Reviewer.aspx','ts_time','Reviewer','tab_reviewer')""", menu)
        Assert.Contains("id=""tab_ptoreview"" href=""javascript:pageLoadfromTabs('PTO/PTOReview.aspx','ts_time','PTO Review','tab_ptoreview')""", menu)
    End Sub

    <Fact>
    Public Sub FindForTheSheetViewSearchesTimeEntries()
        ' OpenSheet gives TE8 an entry. requestedBy=SV opens the find page for the sheet view,
        ' whose field list includes TEDescription.
        Dim b = OpenSheet("TE8")
        b.Get("Wbfrm_Find.aspx?requestedBy=SV")
        Assert.Contains("<option value=""TEDescription"">", b.Html)
        ' The first keyword line is ticked and searches EmployeeID for TE8. The answer is the
        ' result page with TE8 in a cell.
        b.PostBack("cmdSearch", "", Fields("ddl_values", "EmployeeID", "ckb_1", "on", "txt_keyword1", "TE8"))
        Assert.EndsWith("Wbfrm_result.aspx", b.Url)
        Assert.Contains(">TE8<", b.Html)
    End Sub

    <Fact>
    Public Sub MobileAllDatesShowsAnEntryDatedAhead()
        Login()
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Fields("Txt_Userid", "TE8", "Txt_Passcode", "TE8"))
        b.Get("Mobile/mAddEditTE.aspx")
        ' A date 20 days ahead, which can fall in the next month or year. The month and year are
        ' posted back before the day is chosen with the save.
        Dim ahead = Today.AddDays(20)
        ' The month's option value is read from the page as the ahead.Month-th option of the
        ' ddMonth list, found by cutting the page at that list's name.
        Dim month = Text.RegularExpressions.Regex.Matches(b.Html.Substring(b.Html.IndexOf("name=""ddMonth""")), "<option[^>]*value=""([^""]*)""")(ahead.Month - 1).Groups(1).Value
        b.PostBack("ddMonth", "", Fields("ddMonth", month, "ddYear", ahead.Year.ToString()))
        b.Click("cmdSave", Fields("ddProjID", "TEP2 |. TE Beta", "ddActID", "TEA2 |. Admin |. NB |. 0.0", "txtTEHours", "1", "txtTEDescription", "dated ahead", "ddDay", ahead.Day.ToString()))
        ' The saved day must be the chosen date, and the All Dates period must then list the entry
        ' by its description.
        Assert.Equal(ahead.ToString("yyyy-MM-dd"), Rows("EmployeeID='TE8' AND ProjectID='TEP2' AND aHours=1")(0)("Day"))
        b.PostBack("ddPeriod", "", Fields("ddPeriod", "All Dates"))
        Assert.Contains("dated ahead", b.Html)
    End Sub

    <Fact>
    Public Sub EnginesAnswerTheTypeAheadAndDateQueries()
        Dim b = Login()
        ' The time card page is opened first in the same session, and the engines are then
        ' requested directly over GET.
        b.Get("TimeExpense/SimpleTE.aspx")
        ' With matchbyname=True the project engine finds TEP2 by part of its name, TE Bet, where
        ' %20 is the encoded space. It answers with a JSON array of objects, each with one ID
        ' field.
        Assert.Equal("[{""ID"":""TEP2 |. TE Beta""}]", b.Get("ServerEngines/getProjects.aspx?ids=TE%20Bet&SnName=TcSTProjectTableAJAX&matchbyname=True").Trim())
        ' TEA2 comes back marked NB, while TEA1's value elsewhere has B, matching TEA2 not being
        ' billable.
        Assert.Equal("[{""ID"":""TEA2 |. Admin |. NB |. 0.0""}]", b.Get("ServerEngines/ActEngine.aspx?ids=TEA2&SnName=TcSTActivityTableAJAX").Trim())
        Assert.Equal("[{""ID"":""TE5 |. Emp5  |. EMP""}]", b.Get("ServerEngines/ExpEngine.aspx?ids=TE5&SnName=TcSTEmployeeTableAJAX").Trim())
        ' A list name the engine does not know gives an empty JSON array.
        Assert.Equal("[]", b.Get("ServerEnginesRpt/getProjects.aspx?ids=TEP&SnName=NoList").Trim())
        ' For CUSTOM the engine echoes the two dates joined by ###.
        Assert.Equal("1/5/2026###1/9/2026", b.Get("Billing/GetDateUsingAJAX.aspx?value=CUSTOM&dateFrom=1/5/2026&dateTo=1/9/2026").Trim())
    End Sub

    <Fact>
    Public Sub SimpleTimeCardEditLeavesTheEntryUnapproved()
        Login()
        ' TEU is added only if absent, with an 8-hour standard day. Its entry is saved with 3
        ' hours and then edited to 4.
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, StandardDayHours, StandardHours) VALUES ('TEU', 'EmpU', 'Active', 100, 50, 8, 40)")
        Dim b = OpenWeek("TEU")
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP2", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "3"))
        b.PostBack("lnkSave", "", Fields(Row1 & "H1", "4"))
        Assert.Equal("4", Rows("EmployeeID='TEU'")(0)("aHours").ToString())
        ' ifnull maps NULL to '', so a missing approver and an empty one both pass. The edit must
        ' not fill in ApprovedBy.
        Assert.Equal("", Site.Query("SELECT ifnull(ApprovedBy, '') FROM TimeEntry WHERE EmployeeID='TEU'").Rows(0)(0).ToString())
    End Sub

    <Fact>
    Public Sub SheetViewSendsASubmitToNoneToTheSubmitForm()
        ' TES submits to "0" (none) and is not shown the submit options (time card right 20 off).
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, SubmitTo) VALUES ('TES', 'EmpS', 'Active', 100, 50, '0')")
        ' OpenSheet makes the 14 January entry under the plain Lists login. TES then logs in with
        ' security on and submits that entry ticked.
        Site.Query(Session.SecurityRows("TES", 8, 20))
        OpenSheet("TES")
        Dim b = Session.LoginWithSecurityOn(Site, "TES")
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", "TES", "cmbPeriod", "Week", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        b.PostBack("lnkSubmit", "", Fields("gridTE$ctl02$chkSelected", "on"))
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
        ' After the submit to none, the entry is still at ApprovalStatus 0.
        Assert.Equal("0", Rows("EmployeeID='TES'")(0)("ApprovalStatus").ToString())
    End Sub

    <Fact>
    Public Sub SheetViewKeepsANewEntryWhoseSaveIsRefused()
        Dim b = Login()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", "TE8", "cmbPeriod", "Week", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        b.PostBack("NewLink")
        ' No activity is posted, so the save is refused. The project and hours typed must still be
        ' in their boxes and the save link still shown, so the panel stays open on the new entry.
        b.PostBack("lnkSave", "", Fields("txtEmpProj2", "TEP2", "ddMonth2", "1", "ddDay2", "14", "ddYear2", "2026", "txtaHours", "5"))
        Assert.Contains("Please enter required fields.", b.Html)
        Assert.Equal({"TEP2", "5"}, {Box(b, "txtEmpProj2"), Box(b, "txtaHours")})
        Assert.Contains("<a id=""lnkSave"" href=", b.Html)
    End Sub

    <Fact>
    Public Sub SheetViewTakesABudgetOnlyProjectFromTheBudgetsGroupAlone()
        ' TEPB takes time only from the employees of budget TEB, whose line is for group TEG: TEB1 alone.
        Login()
        ' TEB1 is put in group TEG and TEB2 is not. TEPB uses budget TEB and has
        ' Use_EmpfromBudgetOnly set.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate) VALUES ('TEB1', 'EmpB1', 'Active', 100, 50), ('TEB2', 'EmpB2', 'Active', 100, 50)")
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, BudgetID, Use_EmpfromBudgetOnly) VALUES ('TEPB', 'TE Budget', 'Active', 'Hourly', 'TEB', -1)")
        Site.Query("INSERT INTO BudgetActivity (BAID, BudgetID, EGID, ActivityID) VALUES ('7e000000-0000-0000-0000-0000000000b1', 'TEB', 'TEG', 'TEA1')")
        Site.Query("INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES ('7e000000-0000-0000-0000-0000000000b2', 'TEG', 'TEB1')")
        ' Each employee gets OpenSheet's entry on TEP2 and then tries 2 hours on TEPB on 15
        ' January. Only TEB1's entry must be saved.
        For Each employee In {"TEB1", "TEB2"}
            Dim b = OpenSheet(employee)
            b.PostBack("NewLink")
            b.PostBack("lnkSave", "", Fields("txtEmpProj2", "TEPB", "txtActivity", "TEA1", "ddMonth2", "1", "ddDay2", "15", "ddYear2", "2026", "txtaHours", "2"))
        Next
        Assert.Equal(1, Rows("EmployeeID='TEB1' AND ProjectID='TEPB'").Count)
        Assert.Equal(0, Rows("EmployeeID='TEB2' AND ProjectID='TEPB'").Count)
    End Sub

    <Fact>
    Public Sub SheetViewRefusesAnUnknownActivityOnUpdate()
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate) VALUES ('TEV', 'EmpV', 'Active', 100, 50)")
        Dim b = OpenSheet("TEV")
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        ' The update with the unknown activity TEA9 and 6 hours is refused as a whole, so the row
        ' keeps TEA1 and 5 hours.
        b.PostBack("lnkUpdate", "", Fields("txtActivity", "TEA9", "txtaHours", "6"))
        Assert.Contains("The activity entered does not exist.", b.Html)
        Assert.Equal({"TEA1", "5"}, Site.Query("SELECT ActivityID, aHours * 1 FROM TimeEntry WHERE EmployeeID='TEV'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub SimpleTimeCardShowsAnEntryWithoutDescription()
        Login()
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, StandardDayHours, StandardHours) VALUES ('TEND', 'EmpND', 'Active', 8, 40)")
        ' An entry written straight into the table without TEDescription: 4 hours on Tuesday 13
        ' January. The time card must still show it, in that week's H2 box.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, aHours) VALUES ('{7E000000-0000-0000-0000-000000000004}', 'TEND', 'TEP2', 'TEA2', '2026-01-13 00:00:00', 4)")
        Dim b = OpenWeek("TEND")
        Assert.Equal("4", Box(b, Row1 & "H2"))
    End Sub

    <Fact>
    Public Sub SimpleTimeCardKeepsABudgetOnlyProjectToTheBudgetsGroup()
        ' TEP3 takes time only from the employees of its budget TEB, listed there through group TEG (TE8 only).
        Login()
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, StandardDayHours, StandardHours) VALUES ('TEOUT', 'EmpOut', 'Active', 8, 40)")
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, BudgetID, Use_EmpfromBudgetOnly) VALUES ('TEP3', 'TE Gamma', 'Active', 'Hourly', 'TEB', -1)")
        ' TE8 joins TEG, and TEG is on budget TEB's line for TEA1. TEOUT has no group row here, so
        ' its save on TEP3 is refused and writes nothing.
        Site.Query("INSERT INTO EmployeeGroupDetail (EGDetailID, EGID, EmployeeID) VALUES ('{7E000000-0000-0000-0000-000000000005}', 'TEG', 'TE8')")
        Site.Query("INSERT INTO BudgetActivity (BAID, BudgetID, ActivityID, EGID) VALUES ('{7E000000-0000-0000-0000-000000000006}', 'TEB', 'TEA1', 'TEG')")
        Dim b = OpenWeek("TEOUT")
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP3", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "3"))
        Assert.Equal(0, Rows("EmployeeID='TEOUT'").Count)
        Assert.Contains("You are not allowed to record time against this", b.Html)
    End Sub

    <Fact>
    Public Sub SimpleTimeCardSubmitToASpecifiedEmployeeOpensTheSubmitForm()
        ' TSS submits to a specified employee (SubmitTo 0) and is not shown the submit options (time card right 20 off).
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, SubmitTo, StandardDayHours, StandardHours) VALUES ('TSS', 'EmpS', 'Active', '0', 8, 40)")
        Site.Query(Session.SecurityRows("TSS", 8, 20))
        Dim b = Session.LoginWithSecurityOn(Site, "TSS")
        b.Get("TimeExpense/SimpleTE.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "TSS", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        b.PostBack("lnkSave", "", Fields(Row1 & "txtProjectID", "TEP2", Row1 & "txtActivityID", "TEA1", Row1 & "H1", "3"))
        ' With the submit options hidden, lnkSubmit still opens the submit form and leaves the
        ' entry at ApprovalStatus 0.
        b.PostBack("lnkSubmit")
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
        Assert.Equal("0", Rows("EmployeeID='TSS'")(0)("ApprovalStatus").ToString())
    End Sub

    <Fact>
    Public Sub MobileAsksForAProjectBeforeSaving()
        Login()
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Fields("Txt_Userid", "TE4", "Txt_Passcode", "TE4"))
        b.Get("Mobile/mAddEditTE.aspx")
        ' ddProjID is left out of the post, so the page answers with a script alert asking for a
        ' project.
        b.Click("cmdSave", Fields("ddActID", "TEA1 |. Design |. B |. 0.0", "txtTEHours", "2"))
        Assert.Contains("alert('Please select a Project.')", b.Html)
    End Sub

    <Fact>
    Public Sub SheetViewDeletingItsOnlyEntryClearsTheForm()
        Login()
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, StandardDayHours, StandardHours) VALUES ('TED', 'EmpD', 'Active', 100, 50, 8, 40)")
        Dim b = OpenSheet("TED")
        ' The only entry is opened for editing and deleted from its panel. The grid then shows its
        ' empty message and the TEID box is emptied.
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        b.PostBack("lnkDelete")
        Assert.Equal(0, Rows("EmployeeID='TED'").Count)
        Assert.Contains("No time entries for this selection.", b.Html)
        Assert.Equal("", Box(b, "txtTEID"))
    End Sub

    <Fact>
    Public Sub TimerKeepsThePasswordOutOfItsViewState()
        Dim b = Login()
        b.Get("TimeExpense/WbfrmTimer.aspx")
        ' __VIEWSTATE is Base64. Decoding it as UTF-8 makes the text inside readable, and the
        ' password must not appear there in any letter case.
        Dim state = Text.RegularExpressions.Regex.Match(b.Html, "id=""__VIEWSTATE"" value=""([^""]*)""").Groups(1).Value
        Assert.DoesNotContain(Session.Password, Text.Encoding.UTF8.GetString(Convert.FromBase64String(state)), StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub FindKeepsAnOrSearchToTheUsersOwnEntries()
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('TEF', 'EmpF', 'Active')")
        Site.Query(Session.SecurityRows("TEF", 8, 4))
        ' Two entries on 14 January: TEFP1 under the employee ID TEG and TEFP2 under TEF. TEF
        ' signs in with security on and the rights SecurityRows gives it.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours) VALUES ('{7EF00000-0000-0000-0000-000000000001}', 'TEG', 'TEFP1', '2026-01-14', 1, 1), ('{7EF00000-0000-0000-0000-000000000002}', 'TEF', 'TEFP2', '2026-01-14', 2, 2)")
        Dim b = Session.LoginWithSecurityOn(Site, "TEF")
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.Get("Wbfrm_Find.aspx?requestedBy=SV")
        ' The two keywords are joined with Or, so a search not held to the user would list both
        ' projects. Only TEF's own TEFP2 may appear.
        b.PostBack("cmdSearch", "", Fields("ddl_values", "ProjectID", "ckb_1", "on", "txt_keyword1", "TEFP1", "chk1", "Or", "ckb_2", "on", "txt_keyword2", "TEFP2"))
        Assert.Contains(">TEFP2<", b.Html)
        Assert.DoesNotContain(">TEFP1<", b.Html)
    End Sub

    <Fact>
    Public Sub SheetViewKeepsOvertimeLeaveAtStandardRatesAfterOtherEntries()
        ' With FRMTIMECARD_IGNORE_OT an overtime vacation entry takes the standard rates, also after other entries.
        Login()
        ' TEL's overtime rates are 150 and 75, against standard rates of 100 and 50. The check
        ' below expects the standard ones on the overtime vacation entry.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate) VALUES ('TEL', 'EmpL', 'Active', 100, 50, 150, 75)")
        Site.Query("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('FRMTIMECARD_IGNORE_OT', 'True')")
        Dim b = OpenSheet("TEL")
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        ' The first entry is edited to 6 hours before the vacation entry is added, so the new
        ' entry's rates are worked out while another entry exists.
        b.PostBack("lnkUpdate", "", Fields("txtaHours", "6"))
        b.PostBack("NewLink")
        b.PostBack("lnkSave", "", Fields("txtEmpProj2", "TEP2", "txtActivity", "GEN:VAC", "ddMonth2", "1", "ddDay2", "15", "ddYear2", "2026", "txtaHours", "3", "OvertimeCheckBox", "on"))
        ' The setting is deleted before the assertions, so it does not stay on the shared site if
        ' one of them fails.
        Site.Query("DELETE FROM BQSTable WHERE ParamName = 'FRMTIMECARD_IGNORE_OT'")
        Assert.Equal({"100", "50", "-1"}, Values(Rows("EmployeeID='TEL' AND date(TEDate)='2026-01-15'")(0), "TEBillRate", "TECostRate", "TEOT"))
    End Sub

    <Fact>
    Public Sub TimerKeepsOvertimeLeaveAtStandardRatesAfterOtherEntries()
        ' With FRMTIMECARD_IGNORE_OT an overtime vacation entry takes the standard rates, also after other entries.
        Dim b = Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate) VALUES ('TEM', 'EmpM', 'Active', 100, 50, 150, 75)")
        Site.Query("INSERT OR REPLACE INTO BQSTable (ParamName, ParamValue) VALUES ('FRMTIMECARD_IGNORE_OT', 'True')")
        b.Get("TimeExpense/WbfrmTimer.aspx")
        Dim entry = Fields("txtempProj", "TEP2", "txtempproj2", "TEM", "txtActivity", "TEA2", "txtStartTime", "9:00:00 AM", "ddMonth", "1", "ddDay", "26", "ddYear", "2026", "txtTime", "2", "chkOT", "on")
        ' The first log is a 2-hour overtime entry on TEA2 on 26 January. The same fields are then
        ' changed to GEN:VAC on 27 January and logged again, and only that second entry is
        ' checked.
        b.PostBack("lnkLog", "", entry)
        entry("txtActivity") = "GEN:VAC"
        entry("ddDay") = "27"
        b.PostBack("lnkLog", "", entry)
        ' Removed before the assertion, so a failing check does not leave the setting on the
        ' shared site.
        Site.Query("DELETE FROM BQSTable WHERE ParamName = 'FRMTIMECARD_IGNORE_OT'")
        Assert.Equal({"100", "50", "-1"}, Values(Rows("EmployeeID='TEM' AND date(TEDate)='2026-01-27'")(0), "TEBillRate", "TECostRate", "TEOT"))
    End Sub
End Class
