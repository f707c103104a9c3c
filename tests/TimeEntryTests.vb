''' <summary>
''' The time pages (simple time card, sheet view, timer, mobile time entry) and their type-ahead engines, driven as a
''' user from a login; the saved TimeEntry rows and their rates are read back from the site's database.
''' </summary>
<Collection("Site")>
Public Class TimeEntryTests
    Private ReadOnly Site As Site

    ' The lists the entries are made on (the list pages belong to other areas): TE1-TE5 work 8-hour standard days at
    ' 100/50 (overtime 150/75), TEP1 bills by fee schedule TEFS (TE1 on TEA1 at 120/60, overtime x1.5), TEP2 by the
    ' employees' rates; TEA1 is billable, TEA2 not.
    Private Const Lists As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, EmpOTBillRate, EmpOTCostRate, StandardDayHours, StandardHours, AutoOTCheck) " &
        "SELECT 'TE' || n, 'Emp' || n, 'Active', 100, 50, 150, 75, 8, 40, -1 FROM (SELECT 1 n UNION SELECT 2 UNION SELECT 3 UNION SELECT 4 UNION SELECT 5);" &
        "INSERT INTO FeeSchedule (FSID, FSName, Status) VALUES ('TEFS', 'Standard', 'Active');" &
        "INSERT INTO FeeScheduleDetail (FSCounter, FSID, EmployeeID, ActivityID, FSBillRate, FSCostRate, FSOTMulti) VALUES ('7e000000-0000-0000-0000-000000000001', 'TEFS', 'TE1', 'TEA1', 120, 60, 1.5);" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, FSID) VALUES ('TEP1', 'TE Alpha', 'Active', 'Hourly', 'TEFS');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('TEP2', 'TE Beta', 'Active', 'Hourly');" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable) VALUES ('TEA1', 'Design', -1);" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable) VALUES ('TEA2', 'Admin', 0)"

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    Private Function Login() As Browser
        Return Session.LoginAndSeed(Site, Lists)
    End Function

    Private Function Rows(where As String) As DataRowCollection
        Return Site.Query("SELECT ProjectID, date(TEDate) AS Day, aHours * 1 AS aHours, TEBill * 1 AS TEBill, TEBillRate * 1 AS TEBillRate, TECostRate * 1 AS TECostRate, TEOT * 1 AS TEOT, TEPosted * 1 AS TEPosted, ApprovalStatus, TEID FROM TimeEntry WHERE " & where & " ORDER BY TEDate, TEOT DESC").Rows
    End Function

    Private Shared Function Values(row As DataRow, ParamArray columns() As String) As IEnumerable(Of String)
        Return columns.Select(Function(c) row(c).ToString())
    End Function

    ' The value a text box of the page holds.
    Private Shared Function Box(b As Browser, name As String) As String
        Dim tag = Text.RegularExpressions.Regex.Match(b.Html, "<input[^>]*name=""" & Text.RegularExpressions.Regex.Escape(name) & """[^>]*>").Value
        Return Text.RegularExpressions.Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value
    End Function

    Private Const Row1 As String = "gridTESimple$ctl02$", Row2 As String = "gridTESimple$ctl03$"

    ' The simple time card on the week of Sunday 11 January 2026 for one employee.
    Private Function OpenWeek(employee As String) As Browser
        Dim b = Login()
        b.Get("TimeExpense/SimpleTE.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", employee, "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        Return b
    End Function

    <Fact>
    Public Sub SimpleTimeCardSavesTheWeekWithRatesAndSplitsOvertime()
        Dim b = OpenWeek("TE1")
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
        b.PostBack("lnkNext")
        Assert.Contains("<option selected=""selected"" value=""19"">", b.Html)
        Assert.Equal("", Box(b, Row1 & "H1"))
        b.PostBack("lnkPrevious")
        Assert.Equal("2", Box(b, Row1 & "H1"))
        b.PostBack("lnkSubmit")
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
    End Sub

    ' The sheet view on the week of 12 January 2026, its edit panel opened by New.
    Private Function OpenSheet(employee As String) As Browser
        Dim b = Login()
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", employee, "cmbPeriod", "Week", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        b.PostBack("NewLink")
        b.PostBack("lnkSave", "", Fields("txtEmpProj2", "TEP2", "txtActivity", "TEA1", "ddMonth2", "1", "ddDay2", "14", "ddYear2", "2026", "txtaHours", "5", "chkBillable", "on"))
        b.PostBack("lnkRefresh")
        Return b
    End Function

    <Fact>
    Public Sub SheetViewAddsUpdatesAndPostsAnEntry()
        Dim b = OpenSheet("TE2")
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        b.PostBack("lnkUpdate", "", Fields("txtaHours", "6", "chkApproved", "on"))
        Dim r = Rows("EmployeeID='TE2' AND date(TEDate)='2026-01-14'")
        Assert.Equal({"6", "-1", "100", "-1", "2"}, Values(r(0), "aHours", "TEBill", "TEBillRate", "TEPosted", "ApprovalStatus"))
        b.PostBack("lnkRefresh", "", Fields("ddApplyFilters", "Un-Approved"))
        Assert.Contains("No time entries for this selection.", b.Html)
    End Sub

    <Fact>
    Public Sub SheetViewLinksFilesDeletesAndSubmitsTickedEntries()
        Dim b = OpenSheet("TE3")
        Dim teid = Rows("EmployeeID='TE3' AND ProjectID='TEP2'")(0)("TEID").ToString()
        b.Post(Fields("gridTE$ctl02$imgEdit.x", "1", "gridTE$ctl02$imgEdit.y", "1"))
        b.PostBack("lnkAttachFiles")
        Assert.Contains("FileAttach/FileAttach.aspx?ID=" & teid & "&Type=2", b.Html)
        b.PostBack("lnkCancelAll")
        b.PostBack("lnkSubmit", "", Fields("gridTE$ctl02$chkSelected", "on"))
        Assert.EndsWith("TimeExpense/SubmitForm.aspx", b.Url)
        b.Get("TimeExpense/TC1_AJAX.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtEmpProj", "TE3", "cmbPeriod", "Week", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        b.Post(Fields("gridTE$ctl02$chkSelected", "on", "gridTE$ctl02$imgDeleteButton.x", "1", "gridTE$ctl02$imgDeleteButton.y", "1"))
        Assert.Equal(0, Rows("EmployeeID='TE3' AND ProjectID='TEP2'").Count)
    End Sub

    <Fact>
    Public Sub TimerLogsTheTimedHoursAndRefusesZero()
        Dim b = Login()
        b.Get("TimeExpense/WbfrmTimer.aspx")
        Dim entry = Fields("txtempProj", "TEP2", "txtempproj2", "TE2", "txtActivity", "TEA2", "txtStartTime", "9:00:00 AM", "ddMonth", "1", "ddDay", "20", "ddYear", "2026")
        entry("txtTime") = "0"
        b.PostBack("lnkLog", "", entry)
        Assert.Contains("Zero Hour Time Entry Not Allowed.", b.Html)
        entry("txtTime") = "1.5"
        b.PostBack("lnkLog", "", entry)
        Assert.Contains("Status: Data saved successfully.", b.Html)
        Dim r = Rows("EmployeeID='TE2' AND date(TEDate)='2026-01-20'")
        Assert.Equal({"1.5", "0", "100", "50"}, Values(r(0), "aHours", "TEBill", "TEBillRate", "TECostRate"))
    End Sub

    <Fact>
    Public Sub MobileAddsListsAndEditsTheUsersEntries()
        Login()
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Fields("Txt_Userid", "TE3", "Txt_Passcode", "TE3"))
        b.Get("Mobile/mAddEditTE.aspx")
        b.Click("cmdSave", Fields("ddProjID", "TEP1 |. TE Alpha", "ddActID", "TEA1 |. Design |. B |. 0.0", "txtTEHours", "2", "chkBillable", "on"))
        Assert.EndsWith("Mobile/mTimeViewer.aspx", b.Url)
        Assert.Contains("TEA1", b.Html)
        b.PostBack(b.Html.Split({"__doPostBack(&#39;"}, StringSplitOptions.None).Select(Function(s) s.Split("&"c)(0)).First(Function(s) s.EndsWith("lnkEdit")))
        b.Click("cmdSave", Fields("txtTEHours", "3"))
        Dim r = Rows("EmployeeID='TE3' AND ProjectID='TEP1'")
        Assert.Equal({"3", "-1", "100"}, Values(r(0), "aHours", "TEBill", "TEBillRate"))
    End Sub

    <Fact>
    Public Sub EnginesAnswerTheTypeAheadAndDateQueries()
        Dim b = Login()
        b.Get("TimeExpense/SimpleTE.aspx")
        Assert.Equal("[{""ID"":""TEP2 |. TE Beta""}]", b.Get("ServerEngines/getProjects.aspx?ids=TE%20Bet&SnName=TcSTProjectTableAJAX&matchbyname=True").Trim())
        Assert.Equal("[{""ID"":""TEA2 |. Admin |. NB |. 0.0""}]", b.Get("ServerEngines/ActEngine.aspx?ids=TEA2&SnName=TcSTActivityTableAJAX").Trim())
        Assert.Equal("[{""ID"":""TE5 |. Emp5  |. EMP""}]", b.Get("ServerEngines/ExpEngine.aspx?ids=TE5&SnName=TcSTEmployeeTableAJAX").Trim())
        Assert.Equal("[]", b.Get("ServerEnginesRpt/getProjects.aspx?ids=TEP&SnName=NoList").Trim())
        Assert.Equal("1/5/2026###1/9/2026", b.Get("Billing/GetDateUsingAJAX.aspx?value=CUSTOM&dateFrom=1/5/2026&dateTo=1/9/2026").Trim())
    End Sub
End Class
