Imports System.Text.RegularExpressions

''' <summary>
''' The project pages (list, clone, groups, journal and its categories, allocation of hours), the budget pages (budget,
''' conversion to an estimate, new estimate) and Change ID, driven as a user from a login; rows are read back from the
''' site's database. Grid rows are found by their text, so other tests' rows on the same site do not matter.
''' </summary>
<Collection("Site")>
Public Class ProjectsTests
    ''' <summary>
    ''' The shared site from the "Site" collection. Tests seed, query and browse through it, so rows
    ''' from other test classes can be present. Each assertion therefore filters by the PJ-prefixed
    ''' IDs seeded here.
    ''' </summary>
    Private ReadOnly Site As Site

    ' PJL1-3 for the list (PJL3 has time, so it can't be deleted), PJG1-2 groups, PJJ1-3 the journal, PJN1-3 allocations,
    ' PJK1 is renamed, PJH1 has two phases; budgets PJB1-8 (one job each), estimate PJEST1; journal categories 30-32 (32 in use).
    Private Const Data As String =
        "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('PJC1', 'Acme', 'Active');" &
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub, EmpBillRate, EmpCostRate) VALUES ('PJE1', 'Eve', 'Active', 0, 100, 40);" &
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub, EmpBillRate, EmpCostRate) VALUES ('PJE2', 'Ed', 'Active', 0, 80, 30);" &
        "INSERT INTO Activity (ActivityID, ActivityCode, ActivityDescription, IsInActive) SELECT 'PJA' || n || ':', 'PJA' || n, 'Work ' || n, 0 FROM (SELECT 1 n UNION SELECT 2 UNION SELECT 3 UNION SELECT 4);" &
        "INSERT INTO Expense (ExpID, ExpCode, ExpDescription, ExpCost, ExpMarkup, IsInActive) VALUES ('PJX1:', 'PJX1', 'Travel', 50, 10, 0);" &
        "INSERT INTO Project (ProjectID, ProjectCode, ProjectName, ClientID, EmployeeID, ProjectStatus, ProjectIsPhase) " &
        "SELECT id || ':', id, name, 'PJC1', 'PJE1', 'Active', 0 FROM (SELECT 'PJL1' id, 'Alpha list' name UNION SELECT 'PJL2', 'Beta list' UNION SELECT 'PJL3', 'Gamma list' " &
        "UNION SELECT 'PJG1', 'Grouped' UNION SELECT 'PJG2', 'Grouped two' UNION SELECT 'PJJ1', 'Journal one' UNION SELECT 'PJJ2', 'Journal two' UNION SELECT 'PJJ3', 'Journal three' " &
        "UNION SELECT 'PJN1', 'Allocated one' UNION SELECT 'PJN2', 'Allocated two' UNION SELECT 'PJN3', 'Allocated three' UNION SELECT 'PJK1', 'Renamed');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, BudgetID) VALUES ('PJBP:', 'Budgeted', 'Active', 'PJB4');" &
        "INSERT INTO Project (ProjectID, ProjectCode, ProjectPhase, ProjectName, ProjectStatus, ProjectIsPhase, ParentProjectID) VALUES ('PJH1:', 'PJH1', NULL, 'Phased', 'Active', 0, NULL), ('PJH1:1', 'PJH1', '1', 'Phase one', 'Active', -1, 'PJH1:'), ('PJH1:2', 'PJH1', '2', 'Phase two', 'Active', -1, 'PJH1:');" &
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEHours) VALUES ('{7E000000-0000-4000-8000-00000000A001}', 'PJE1', 'PJL3:', 'PJA1:', 2);" &
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEHours) VALUES ('{7E000000-0000-4000-8000-00000000A002}', 'PJE1', 'PJK1:', 'PJA3:', 3);" &
        "INSERT INTO ProjectGroup (PGID, PGName, IsInActive) VALUES ('PJPG1', 'Key', 0);" &
        "INSERT INTO ProjectGroupDetail (PGDetailID, ProjectID, PGID) VALUES ('{7E000000-0000-4000-8000-0000000A0001}', 'PJG2:', 'PJPG1');" &
        "INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate, IsLocked, EmployeeID) SELECT 'PJB' || n, 'Budget ' || n, 'Active', 0, 0, 'PJE1' FROM (SELECT 1 n UNION SELECT 2 UNION SELECT 3 UNION SELECT 4 UNION SELECT 5 UNION SELECT 8);" &
        "INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate, IsLocked, EmployeeID) VALUES ('PJEST1', 'Base estimate', 'Active', -1, 0, 'PJE2');" &
        "INSERT INTO Budget (BudgetID, BudgetGroupDesc, Status, IsEstimate, IsLocked, EmployeeID, BudgetMiscAmt) VALUES ('PJB6', 'Budget 6', 'Active', 0, 0, 'PJE1', 25), ('PJB7', 'Budget 7', 'Active', 0, 0, 'PJE1', 25);" &
        "INSERT INTO BudgetActivity (BAID, BudgetID, EmployeeID, EGID, ActivityID, AGID, BADescription, BAHours, BARate, BACostRate, LastUpdated) " &
        "SELECT '{7E000000-0000-4000-8000-0000000B000' || n || '}', b, 'PJE1', '', a, '', 'Work', h, 100, 40, '2026-01-05' FROM (SELECT 1 n, 'PJB2' b, 'PJA1:' a, 10 h " &
        "UNION SELECT 2, 'PJB3', 'PJA1:', 10 UNION SELECT 3, 'PJB3', 'PJA2:', 3 UNION SELECT 4, 'PJB4', 'PJA1:', 1 UNION SELECT 5, 'PJB5', 'PJA1:', 10 UNION SELECT 6, 'PJEST1', 'PJA2:', 4 UNION SELECT 7, 'PJB7', 'PJA1:', 10 UNION SELECT 8, 'PJB7', 'PJA2:', 3 UNION SELECT 9, 'PJB8', 'PJA1:', 10 UNION SELECT 'A', 'PJB8', 'PJA2:', 3);" &
        "INSERT INTO BudgetExpense (BEID, BudgetID, EmployeeID, EGID, ExpID, XGID, BEDescription, BEUnits, BEAmt, BEMarkup, LastUpdated) VALUES ('{7E000000-0000-4000-8000-0000000C0001}', 'PJB5', 'PJE1', '', 'PJX1:', '', 'Travel', 2, 50, 10, '2026-01-05'), ('{7E000000-0000-4000-8000-0000000C0002}', 'PJB7', 'PJE1', '', 'PJX1:', '', 'Travel', 2, 50, 10, '2026-01-05');" &
        "INSERT INTO ProjectJournal (JournalID, ProjectID, JDate, EmployeeID, Notes, Status, jType, LinkID) SELECT '{7E000000-0000-4000-8000-0000000D000' || n || '}', p, '2026-01-10', 'PJE1', t, -1, j, '' " &
        "FROM (SELECT 1 n, 'PJJ2:' p, 'Draft plan' t, 4 j UNION SELECT 2, 'PJJ3:', 'Old note', 4 UNION SELECT 3, 'PJK1:', 'Renamed note', 4 UNION SELECT 4, 'PJJ1:', 'Used category', 32);" &
        "INSERT INTO ProjectJournaltype (JTypeID, JType, Description, isInActive, IsSystemType) SELECT '{7E000000-0000-4000-8000-0000000E00' || j || '}', j, d, 0, 0 FROM (SELECT 30 j, 'PJ Meeting' d UNION SELECT 31, 'PJ Call' UNION SELECT 32, 'PJ Used');" &
        "INSERT INTO EmployeeProjectData (LineID, EmployeeID, ProjectID, ID, Units, IsExpense, IsEmployeeGroup, IsItemGroup) " &
        "SELECT '{7E000000-0000-4000-8000-0000000F000' || n || '}', 'PJE1', p, 'PJA1:', 8, 0, 0, 0 FROM (SELECT 2 n, 'PJN2:' p UNION SELECT 3, 'PJN3:')"

    ''' <summary>
    ''' xUnit passes in the collection's Site instance. It is only stored here, and all seeding
    ''' happens per test through Login or the Open helpers built on it.
    ''' </summary>
    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Logs in through the session helper with Data as the seed. Every test that relies on the PJ
    ''' rows starts here, directly or through OpenProjects, OpenJournal, OpenBudget or
    ''' OpenAllocation.
    ''' </summary>
    Private Function Login() As Browser
        Return Session.LoginAndSeed(Site, Data)
    End Function

    ''' <summary>
    ''' Returns the first column of the first row as text, or Nothing when no row is found. This
    ''' lets Assert.Null prove that a row was deleted. A NULL column comes back as an empty string,
    ''' because DBNull converts to "".
    ''' </summary>
    Private Function Scalar(sql As String) As String
        Dim t = Site.Query(sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0).ToString())
    End Function

    ' The name prefix (grid$ctlNN$) of the grid row that shows the text.
    Private Shared Function Row(b As Browser, text As String) As String
        ' Splits the page into table rows with a non-greedy, single-line match. It keeps the first
        ' row whose cell text is exactly the given text, or whose input carries it as its value.
        ' First throws when no row qualifies, so a missing row fails the test at this point.
        Dim tr = Regex.Matches(b.Html, "<tr.*?</tr>", RegexOptions.Singleline).Cast(Of Match)().First(Function(m) m.Value.Contains(">" & text & "<") OrElse m.Value.Contains("value=""" & text & """")).Value
        ' Takes the first ASP.NET naming prefix in that row, such as "grid$ctl03$". Callers append
        ' a control name to it, for example "imgDeleteButton" or "ctl00". If the row holds no
        ' named control, the result is an empty string.
        Return Regex.Match(tr, "\w+\$ctl\d+\$").Value
    End Function

    ''' <summary>
    ''' Posts an image-button click the way a browser does, as name.x and name.y coordinates, plus
    ''' any extra fields. A dictionary passed in is filled in place, not copied. The response HTML
    ''' is returned.
    ''' </summary>
    Private Shared Function ClickImage(b As Browser, name As String, Optional fields As Dictionary(Of String, String) = Nothing) As String
        Dim all = If(fields, New Dictionary(Of String, String))
        all(name & ".x") = "1"
        all(name & ".y") = "1"
        Return b.Post(all)
    End Function

    ''' <summary>
    ''' Finds the input whose name matches exactly and reads its value attribute. The name is
    ''' regex-escaped because it can contain "$". The result is an empty string when there is no
    ''' such input or it has no value.
    ''' </summary>
    Private Shared Function Box(b As Browser, name As String) As String
        Dim tag = Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
        Return Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value
    End Function

    ''' <summary>
    ''' Opens the project list with 50 rows per page, set through the ddRows autopostback, so that
    ''' all the PJL projects fit on one page for the delete, sort and clone tests.
    ''' </summary>
    Private Function OpenProjects() As Browser
        Dim b = Login()
        b.Get("Project/Project.aspx")
        b.Post(Fields("__EVENTTARGET", "ddRows", "ddRows", "50"))
        ClickImage(b, "cmdFind", Fields("txtFind", "PJL")) ' the list projects alone, however many projects other tests add
        Return b
    End Function

    <Fact>
    Public Sub ProjectListFindsProjectsByTheSortColumn()
        Dim b = Login()
        b.Get("Project/Project.aspx")
        ' Finding "PJL1" must show PJL1: and hide PJL3:, so the search narrows further than the
        ' shared PJL prefix. A search that matches nothing must show the empty-result message
        ' instead of a grid.
        ClickImage(b, "cmdFind", Fields("txtFind", "PJL1"))
        Assert.Contains(">PJL1:<", b.Html)
        Assert.DoesNotContain(">PJL3:<", b.Html)
        ClickImage(b, "cmdFind", Fields("txtFind", "no such project"))
        Assert.Contains("Your search did not return any data", b.Html)
    End Sub

    <Fact>
    Public Sub ProjectListSortsByTheClickedColumnBothWays()
        Dim b = OpenProjects()
        ' Takes the postback target from the Project Name header link. The page HTML-encodes the
        ' quotes of the __doPostBack call as &#39;, so the pattern matches those entities rather
        ' than quote marks.
        Dim header = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Project Name<").Groups(1).Value
        b.PostBack(header)
        ' The first click sorts ascending ("Alpha list" before "Gamma list"). The second click on
        ' the same header must reverse that order.
        Assert.True(b.Html.IndexOf(">Alpha list<") < b.Html.IndexOf(">Gamma list<"))
        b.PostBack(header)
        Assert.True(b.Html.IndexOf(">Gamma list<") < b.Html.IndexOf(">Alpha list<"))
        ' The chosen sort is saved per user in BQSTable. The LIKE pattern allows a prefix before
        ' the SUPERVISOR key. After two clicks, the stored value must be the descending form.
        Assert.Equal("ProjectName DESC", Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName LIKE '%SUPERVISOR_PROJ_GRID_SORTFLD'"))
    End Sub

    <Fact>
    Public Sub ProjectListKeepsTheSavedSortAndShowActiveAtTheNextLogin()
        ' Login runs first so that the seed exists before the settings row is removed.
        Login()
        Site.Query("DELETE FROM BQSTable WHERE ParamName LIKE '%AUTO_PROJECTID'") ' Global Settings never saved
        Dim b = OpenProjects()
        Dim header = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Project Name<").Groups(1).Value
        ' Two clicks leave the list sorted descending, and the checkbox postback saves Show
        ' Active. OpenProjects then logs in again, so the second browser sees only what the first
        ' one stored.
        b.PostBack(header)
        b.PostBack(header)
        b.PostBack("chkShowActive", "", Fields("chkShowActive", "on"))
        Dim again = OpenProjects()
        ' The saved descending order must survive the new login: Gamma comes before Alpha.
        Assert.True(again.Html.IndexOf(">Gamma list<") < again.Html.IndexOf(">Alpha list<"))
        Assert.Matches("<input[^>]*name=""chkShowActive""[^>]*checked", again.Html)
        ' Unticking the box in the new session must store "0" under the per-user Show Active key.
        again.PostBack("chkShowActive", "", Fields("chkShowActive", Nothing))
        Assert.Equal("0", Scalar("SELECT ParamValue FROM BQSTable WHERE ParamName LIKE '%SUPERVISOR_SHOW_ACTIVE_PROJECT'"))
    End Sub

    <Fact>
    Public Sub ProjectListShowsTheNextPage()
        Dim b = Login()
        b.Get("Project/Project.aspx")
        ' Captures the first data cell after each row's Select link, giving one identifier per
        ' grid row. ddRows is not set here, so the default page size applies, and the check below
        ' expects it to be 10.
        Dim firstPage = Regex.Matches(b.Html, ">Select</a></td><td>([^<]*)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        ' The postback target comes from the pager link whose text is "2".
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">2<").Groups(1).Value)
        Dim secondPage = Regex.Matches(b.Html, ">Select</a></td><td>([^<]*)<").Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Assert.Equal(10, firstPage.Count)
        ' The second page holds the rest, up to 10 rows. With 23 projects it holds 10; with 14 it
        ' holds 4. Counting the whole Project table keeps this valid however many rows other tests
        ' add.
        Assert.Equal(Math.Min(CInt(Scalar("SELECT COUNT(*) FROM Project")) - 10, 10), secondPage.Count)
        ' No identifier may appear on both pages.
        Assert.Empty(firstPage.Intersect(secondPage))
    End Sub

    <Fact>
    Public Sub ProjectListDeletesAnUnusedProjectButNotOneWithTime()
        Dim b = OpenProjects()
        ' PJL2 has no time entries, so the delete button in its row removes the project.
        ClickImage(b, Row(b, "PJL2:") & "imgDeleteButton")
        Assert.Null(Scalar("SELECT ProjectID FROM Project WHERE ProjectID='PJL2:'"))
        ' PJL3 has a seeded two-hour time entry, so the delete is refused with a status message
        ' and the row stays in the table.
        ClickImage(b, Row(b, "PJL3:") & "imgDeleteButton")
        Assert.Contains("Status: Cannot Delete, because possible time entries", b.Html)
        Assert.Equal("PJL3:", Scalar("SELECT ProjectID FROM Project WHERE ProjectID='PJL3:'"))
    End Sub

    <Fact>
    Public Sub ProjectCloneCopiesTheSelectedProjectUnderANewCodeAndPhase()
        Dim b = OpenProjects()
        ' ctl00 in a grid row is the Select link. Selecting PJL1: here makes the clone page open
        ' with that project already in txtProjClone.
        b.PostBack(Row(b, "PJL1:") & "ctl00")
        b.Get("Project/ProjectClone.aspx")
        Assert.Equal("PJL1:", Box(b, "txtProjClone"))
        ' An empty clone code must be refused before anything is written.
        b.PostBack("lnkSave", "", Fields("txtCloneCode", ""))
        Assert.Contains("Project code cannot be left blank.", b.Html)
        ' The clone's ID is the code, a colon and the phase, so code PJCL with phase 1 gives
        ' "PJCL:1". Client, manager and status are expected to come from PJL1.
        b.PostBack("lnkSave", "", Fields("txtCloneCode", "PJCL", "txtClonePhase", "1", "txtCloneDescrpt", "Alpha copy"))
        Dim r = Site.Query("SELECT ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, ProjectStatus FROM Project WHERE ProjectID='PJCL:1'").Rows(0)
        Assert.Equal({"PJCL", "1", "Alpha copy", "PJC1", "PJE1", "Active"}, r.ItemArray.Select(Function(v) v.ToString()))
        ' The new project must also get a group row for ALL.
        Assert.Equal("ALL", Scalar("SELECT PGID FROM ProjectGroupDetail WHERE ProjectID='PJCL:1'"))
    End Sub

    <Fact>
    Public Sub ProjectCloneWithPhasesPutsEachNewPhaseInTheAllGroup()
        Dim b = Login()
        b.Get("Project/ProjectClone.aspx")
        ' No project is selected first here, so the source is posted in txtProjClone. With
        ' chkClonePhase ticked and no phase entered, the parent and both of its phases are copied
        ' under PJHC.
        b.PostBack("lnkSave", "", Fields("txtProjClone", "PJH1:", "chkClonePhase", "on", "txtCloneCode", "PJHC", "txtClonePhase", ""))
        ' The inner ORDER BY fixes the order that group_concat sees, so the IDs come back sorted.
        ' Each of the three clones must have its own ALL row.
        Assert.Equal("PJHC:,PJHC:1,PJHC:2", Scalar("SELECT group_concat(ProjectID) FROM (SELECT ProjectID FROM ProjectGroupDetail WHERE ProjectID LIKE 'PJHC:%' AND PGID = 'ALL' ORDER BY ProjectID)"))
    End Sub

    <Fact>
    Public Sub ProjectCloneWithPhasesKeepsSubPhasesUnderTheirClonedPhase()
        Dim b = Login()
        ' Inserted after Login so that the seed has already run. PJS1:1 is a phase of PJS1:, and
        ' PJS1:11 and PJS1:12 are phases of that phase.
        Site.Query("INSERT INTO Project (ProjectID, ProjectCode, ProjectPhase, ProjectName, ProjectStatus, ProjectIsPhase, ParentProjectID) VALUES ('PJS1:', 'PJS1', NULL, 'Nested', 'Active', 0, NULL), ('PJS1:1', 'PJS1', '1', 'Phase', 'Active', -1, 'PJS1:'), ('PJS1:11', 'PJS1', '11', 'Sub one', 'Active', -1, 'PJS1:1'), ('PJS1:12', 'PJS1', '12', 'Sub two', 'Active', -1, 'PJS1:1')")
        b.Get("Project/ProjectClone.aspx")
        b.PostBack("lnkSave", "", Fields("txtProjClone", "PJS1:", "chkClonePhase", "on", "txtCloneCode", "PJSC", "txtClonePhase", ""))
        ' Each cloned child must point at the clone of its own parent. Sub-phases 11 and 12 sit
        ' under PJSC:1, and only PJSC:1 sits under PJSC:.
        Assert.Equal("PJSC:1>PJSC:,PJSC:11>PJSC:1,PJSC:12>PJSC:1", Scalar("SELECT group_concat(ProjectID || '>' || ParentProjectID) FROM (SELECT * FROM Project WHERE ProjectCode='PJSC' AND ParentProjectID IS NOT NULL ORDER BY ProjectID)"))
    End Sub

    <Fact>
    Public Sub ProjectGroupSavesTheTickedGroups()
        Dim b = Login()
        b.Get("Project/Project.aspx")
        b.Get("Project/ProjectGroup.aspx")
        ' Typing the project into txtProjGrp posts back, which loads the project's name and its
        ' group grid.
        b.PostBack("txtProjGrp", "", Fields("txtProjGrp", "PJG1:"))
        Assert.Contains(">Grouped<", b.Html)
        ' Row(b, "PJPG1") finds the seeded group's line by its ID, and that line's chkSel box is
        ' posted ticked.
        b.PostBack("lnkSave", "", Fields("txtProjGrp", "PJG1:", Row(b, "PJPG1") & "chkSel", "on"))
        b.PostBack("lnkSave") ' saved again: the project stays once in the group
        ' If the second save had added a row, group_concat would return "PJPG1,PJPG1".
        Assert.Equal("PJPG1", Scalar("SELECT group_concat(PGID) FROM ProjectGroupDetail WHERE ProjectID='PJG1:'"))
    End Sub

    <Fact>
    Public Sub ProjectGroupClearAllUnticksTheGroupsAndSaveRemovesThem()
        Dim b = Login()
        b.Get("Project/Project.aspx")
        b.Get("Project/ProjectGroup.aspx")
        b.PostBack("txtProjGrp", "", Fields("txtProjGrp", "PJG2:"))
        ' The lambda re-reads b.Html and finds the row again on each call. It therefore always
        ' checks the latest page, not the one loaded first.
        Dim box = Function() Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(Row(b, "PJPG1")) & "chkSel""[^>]*>").Value
        Assert.Contains("checked", box())
        ' Clear All must untick the box on the page before anything is saved.
        b.PostBack("lnkClearAll")
        Assert.DoesNotContain("checked", box())
        b.PostBack("lnkSave")
        ' The following save must delete the project's existing membership row.
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM ProjectGroupDetail WHERE ProjectID='PJG2:' AND PGID='PJPG1'"))
    End Sub

    <Fact>
    Public Sub HomeRemindsOfTheProjectsDueToday()
        Dim b = Login()
        ' Sets PJG1's due date to today's local date at midnight, written in the same text form as
        ' the stored dates.
        Site.Query("UPDATE Project SET DueDate = date('now', 'localtime') || ' 00:00:00' WHERE ProjectID='PJG1:'")
        b.Get("Home.aspx")
        ' "Projects?" accepts either singular or plural, and the count is left open because other
        ' projects may also be due. PJG1: must appear in the bracketed list.
        Assert.Matches("Due Date Reminder : \d+ Projects? \[[^\]]*PJG1:", b.Html)
    End Sub

    ''' <summary>
    ''' Opens the journal of one project from the URL, then widens ddPeriod to All. This lists the
    ''' notes seeded with fixed past dates whatever today's date is.
    ''' </summary>
    Private Function OpenJournal(project As String) As Browser
        Dim b = Login()
        b.Get("Project/ProjectJournal.aspx?jProjectID=" & project & "&ViewBy=4")
        b.Post(Fields("__EVENTTARGET", "ddPeriod", "ddPeriod", "All"))
        Return b
    End Function

    <Fact>
    Public Sub JournalAddsANoteToTheProjectAndRequiresItsText()
        Dim b = OpenJournal("PJJ1:")
        b.PostBack("lnkNew")
        ' New opens the entry form with the page's project already filled in.
        Assert.Equal("PJJ1:", Box(b, "txtProjID"))
        ' An empty note must be refused with the required-field message.
        b.PostBack("lnkNewJournalSave", "", Fields("txtNewJournalNote", ""))
        Assert.Contains("Journal Note is required field", b.Html)
        b.PostBack("lnkNewJournalSave", "", Fields("txtNewJournalNote", "Kick-off held"))
        ' Status * 1 and the date comparison turn the values into plain numbers, so they read back
        ' as text such as "-1" and "1" whatever the column types. The expected author is the
        ' logged-in SUPERVISOR, not the seeded PJE1.
        Dim r = Site.Query("SELECT EmployeeID, Status * 1, jType, date(JDate) = date('now', 'localtime') FROM ProjectJournal WHERE ProjectID='PJJ1:' AND Notes='Kick-off held'").Rows(0)
        Assert.Equal({"SUPERVISOR", "-1", "4", "1"}, r.ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub JournalNewNoteIsSavedByTheToolbarSave()
        Dim b = OpenJournal("PJJ1:")
        b.PostBack("lnkNew")
        ' Here the toolbar's lnkSave, not lnkNewJournalSave, must store the text typed in the
        ' new-note box. A count of exactly 1 shows it was saved once.
        b.PostBack("lnkSave", "", Fields("txtNewJournalNote", "Site visit"))
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID='PJJ1:' AND Notes='Site visit'"))
    End Sub

    <Fact>
    Public Sub JournalSavesTheEditedNoteOfTheSelectedRow()
        Dim b = OpenJournal("PJJ2:")
        ' Selecting the "Draft plan" row loads that note into txtJournalNotes for editing.
        b.PostBack(Row(b, "Draft plan") & "ctl00")
        b.PostBack("lnkSave", "", Fields("txtJournalNotes", "Final plan"))
        ' PJJ2 has only this one note, so Scalar reads exactly that row.
        Assert.Equal("Final plan", Scalar("SELECT Notes FROM ProjectJournal WHERE ProjectID='PJJ2:'"))
        ' The grid must be refreshed with the new text after the save.
        Assert.Contains(">Final plan<", b.Html)
    End Sub

    <Fact>
    Public Sub JournalDeletesTheSelectedNote()
        Dim b = OpenJournal("PJJ3:")
        ' The note is selected first because lnkDelete acts on the selected row.
        b.PostBack(Row(b, "Old note") & "ctl00")
        b.PostBack("lnkDelete")
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID='PJJ3:'"))
    End Sub

    <Fact>
    Public Sub JournalCategoryIsAddedWithTheNextTypeAndNeedsADescription()
        Dim b = Login()
        b.Get("Project/ProjectJournalCategory.aspx")
        b.PostBack("lnkNew")
        ' The lookahead finds the naming prefix of the footer row that New shows, which is the row
        ' holding lnkInsert.
        Dim footer = Regex.Match(b.Html, "\w+\$ctl\d+\$(?=lnkInsert)").Value
        ' An empty description must be refused before any row is inserted.
        b.PostBack(footer & "lnkInsert", "", Fields(footer & "txtNewDescription", ""))
        Assert.Contains("Please enter Description.", b.Html)
        ' Read before the valid insert, because the new category must get the highest existing
        ' JType plus one. With 32 as the highest seeded type that is 33, but categories added by
        ' other tests can raise it.
        Dim nextType = CInt(Scalar("SELECT MAX(JType) FROM ProjectJournaltype")) + 1
        b.PostBack(footer & "lnkInsert", "", Fields(footer & "txtNewDescription", "PJ Site visit"))
        ' Both flags are multiplied by 1 so that they read back as "0" rather than as a boolean.
        Assert.Equal({nextType.ToString(), "0", "0"}, Site.Query("SELECT JType, isInActive * 1, IsSystemType * 1 FROM ProjectJournaltype WHERE Description='PJ Site visit'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub JournalCategoryIsRenamedAndMadeInactive()
        Dim b = Login()
        b.Get("Project/ProjectJournalCategory.aspx")
        ' The row is found by its description. ctl00 in it first switches the row to edit mode;
        ' posting the same control again with the edit fields saves them.
        Dim line = Row(b, "PJ Meeting")
        b.PostBack(line & "ctl00")
        b.PostBack(line & "ctl00", "", Fields(line & "txtEditDescription", "PJ Meetings", line & "chkInActive", "on"))
        ' JType 30 is the seeded "PJ Meeting". Ticking Inactive stores -1.
        Assert.Equal({"PJ Meetings", "-1"}, Site.Query("SELECT Description, isInActive * 1 FROM ProjectJournaltype WHERE JType=30").Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub JournalCategoryInUseIsKeptAndAnUnusedOneDeleted()
        Dim b = Login()
        b.Get("Project/ProjectJournalCategory.aspx")
        ' "PJ Used" (type 32) has a seeded note on PJJ1:, so its delete is refused.
        ClickImage(b, Row(b, "PJ Used") & "imgDeleteButton")
        Assert.Contains("Categories used in Journal cannot be deleted", b.Html)
        ClickImage(b, Row(b, "PJ Call") & "imgDeleteButton")
        ' Of 31 and 32, exactly one must remain, and the next check shows it is 32. So the unused
        ' "PJ Call" is gone and the used category is kept.
        Assert.Equal("1", Scalar("SELECT COUNT(*) FROM ProjectJournaltype WHERE JType IN (31, 32)"))
        Assert.Equal("32", Scalar("SELECT JType FROM ProjectJournaltype WHERE JType IN (31, 32)"))
    End Sub

    ''' <summary>
    ''' Opens the budget page and picks the budget through the ddBudgetId autopostback, so the grid
    ''' and totals shown belong to that budget alone.
    ''' </summary>
    Private Function OpenBudget(budget As String) As Browser
        Dim b = Login()
        b.Get("Budget/Budget.aspx")
        b.Post(Fields("__EVENTTARGET", "ddBudgetId", "ddBudgetId", budget))
        Return b
    End Function

    <Fact>
    Public Sub BudgetAddsAServiceLineAtTheEmployeesRatesAndNeedsAnEmployee()
        Dim b = OpenBudget("PJB1")
        ' A new line saved empty must be refused, because neither an employee nor an employee
        ' group is set.
        b.PostBack("lnkAddNewAct")
        b.PostBack("lnkSave")
        Assert.Contains("You must enter a value for either EmployeeID or Employee GroupID", b.Html)
        b.PostBack("lnkAddNewAct")
        ' Entering PJE2 posts back and fills in its seeded rates, 80 bill and 30 cost. Choosing
        ' PJA1: fills in its description "Work 1".
        b.PostBack("txtEmp", "", Fields("txtEmp", "PJE2"))
        b.PostBack("txtact", "", Fields("txtact", "PJA1:"))
        Assert.Equal({"80", "30", "Work 1"}, {Box(b, "txtRate"), Box(b, "TxtCostRate"), Box(b, "txtDesc")})
        b.PostBack("lnkSave", "", Fields("txtHrs", "5"))
        Assert.Equal({"PJE2", "PJA1:", "Work 1", "5", "80", "30"}, Site.Query("SELECT EmployeeID, ActivityID, BADescription, BAHours, BARate, BACostRate FROM BudgetActivity WHERE BudgetID='PJB1'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        ' 5 hours × rate 80 gives the $400.00 labour total.
        Assert.Equal("$400.00", Box(b, "txtLabTotal"))
    End Sub

    <Fact>
    Public Sub BudgetTotalKeepsTheMiscAmountWhenALineIsAdded()
        Dim b = OpenBudget("PJB6")
        b.PostBack("lnkAddNewAct")
        b.PostBack("txtEmp", "", Fields("txtEmp", "PJE2"))
        b.PostBack("txtact", "", Fields("txtact", "PJA1:"))
        b.PostBack("lnkSave", "", Fields("txtHrs", "5"))
        ' PJB6 starts with no lines and a misc amount of 25. So 5 × 80 = 400, plus 25, gives
        ' $425.00, and the total must not drop the misc amount.
        Assert.Equal("$425.00", Box(b, "txtTotal"))
    End Sub

    <Fact>
    Public Sub BudgetUpdateSavesTheHeaderAndTheSelectedLine()
        Dim b = OpenBudget("PJB2")
        ' lnkSelectSrvc selects the PJA1: line and loads its seeded 10 hours into txtHrs.
        b.PostBack(Row(b, "PJA1:") & "lnkSelectSrvc")
        Assert.Equal("10", Box(b, "txtHrs"))
        ' A single update posts both the header fields and the selected line's hours.
        b.PostBack("lnkUpdate", "", Fields("txtHrs", "12", "txtBudgetDesc", "Budget two v2", "txtMiscAmt", "25"))
        Assert.Equal("12", Scalar("SELECT BAHours FROM BudgetActivity WHERE BudgetID='PJB2'"))
        Assert.Equal({"Budget two v2", "25"}, Site.Query("SELECT BudgetGroupDesc, BudgetMiscAmt FROM Budget WHERE BudgetID='PJB2'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        ' 12 hours × rate 100 = 1,200, plus misc 25, gives $1,225.00.
        Assert.Equal("$1,225.00", Box(b, "txtTotal"))
    End Sub

    <Fact>
    Public Sub BudgetDeletesTheClickedLine()
        Dim b = OpenBudget("PJB3")
        ' PJB3 has PJA1: at 10 hours and PJA2: at 3 hours, both at rate 100. Deleting PJA2: leaves
        ' 10 × 100 = $1,000.00 of labour.
        ClickImage(b, Row(b, "PJA2:") & "imgDeleteButtonSrvc")
        Assert.Equal("PJA1:", Scalar("SELECT group_concat(ActivityID) FROM BudgetActivity WHERE BudgetID='PJB3'"))
        Assert.Equal("$1,000.00", Box(b, "txtLabTotal"))
    End Sub

    <Fact>
    Public Sub BudgetTotalIsRecomputedWhenALineIsDeleted()
        Dim b = OpenBudget("PJB7")
        ClickImage(b, Row(b, "PJA2:") & "imgDeleteButtonSrvc")
        ' PJB7 keeps PJA1: at 10 × 100 = 1,000 after the delete, plus misc 25, plus the expense.
        ' 1,135 − 1,025 leaves 110 for the expense, which is 2 units × 50 with a 10 percent
        ' markup.
        Assert.Equal("$1,135.00", Box(b, "txtTotal"))
    End Sub

    <Fact>
    Public Sub BudgetLinesSortByTheClickedColumnBothWays()
        Dim b = OpenBudget("PJB8")
        ' The postback target of the Hours column header.
        Dim hours = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Hours<").Groups(1).Value
        b.PostBack(hours)
        ' The first click sorts ascending, so PJA2: (3 hours) comes before PJA1: (10 hours). The
        ' second click must reverse that.
        Assert.True(b.Html.IndexOf(">PJA2:<") < b.Html.IndexOf(">PJA1:<"))
        b.PostBack(hours)
        Assert.True(b.Html.IndexOf(">PJA1:<") < b.Html.IndexOf(">PJA2:<"))
    End Sub

    <Fact>
    Public Sub BudgetDeleteRemovesItsLinesAndProjectLinks()
        Dim b = OpenBudget("PJB4")
        ' cmdDeleteBudget is an image button, so it is posted as a click with coordinates.
        ClickImage(b, "cmdDeleteBudget")
        ' The sum is 0 only if both the budget and its single line are gone.
        Assert.Equal("0", Scalar("SELECT (SELECT COUNT(*) FROM Budget WHERE BudgetID='PJB4') + (SELECT COUNT(*) FROM BudgetActivity WHERE BudgetID='PJB4')"))
        ' Project PJBP pointed at PJB4. Its BudgetID must now read as empty, which covers both
        ' NULL and an empty string.
        Assert.Equal("", Scalar("SELECT BudgetID FROM Project WHERE ProjectID='PJBP:'"))
    End Sub

    <Fact>
    Public Sub BudgetConvertsToAnEstimateWithTheMarkups()
        Dim b = Login()
        b.Get("Budget/ConvertBudgettoEstimate.aspx?Budgetid=PJB5")
        ' Converting without an estimate ID must be refused.
        b.PostBack("lnkEstimateOk", "", Fields("txtEstimateID", ""))
        Assert.Contains("you must enter an Estimate ID first.", b.Html)
        ' Service markup 10 and expense markup 5 are posted with the new ID PJEST5.
        b.PostBack("lnkEstimateOk", "", Fields("txtEstimateID", "PJEST5", "txtEstimateDesc", "From budget 5", "txtMarkupSer", "10", "txtMarkupExp", "5"))
        ' The estimate is flagged -1 and takes PJB5's employee, PJE1.
        Assert.Equal({"From budget 5", "-1", "Active", "PJE1"}, Site.Query("SELECT BudgetGroupDesc, IsEstimate * 1, Status, EmployeeID FROM Budget WHERE BudgetID='PJEST5'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        ' Line hours grow by the service markup, 10 × 1.10 = 11, and the line's employee is left
        ' empty.
        Assert.Equal({"", "PJA1:", "11"}, Site.Query("SELECT EmployeeID, ActivityID, BAHours FROM BudgetActivity WHERE BudgetID='PJEST5'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        ' The expense's seeded markup of 10 plus the posted 5 gives 15.
        Assert.Equal("15", Scalar("SELECT BEMarkup FROM BudgetExpense WHERE BudgetID='PJEST5'"))
    End Sub

    <Fact>
    Public Sub NewEstimateCopiesTheLinesOfItsBaseAndRefusesATakenID()
        Dim b = Login()
        b.Get("Estimate/NewEstimate.aspx")
        ' chkBasedOn with ddBasedOn copies the lines of the base estimate PJEST1.
        b.PostBack("lnkNewOk", "", Fields("txtID", "PJEST6", "txtDesc", "Second", "chkBasedOn", "on", "ddBasedOn", "PJEST1"))
        ' The new estimate takes PJEST1's employee, PJE2, not the user who created it.
        Assert.Equal({"Second", "-1", "Active", "PJE2"}, Site.Query("SELECT BudgetGroupDesc, IsEstimate * 1, Status, EmployeeID FROM Budget WHERE BudgetID='PJEST6'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        ' PJEST1's single line, PJA2: at 4 hours, must be copied.
        Assert.Equal({"PJA2:", "4"}, Site.Query("SELECT ActivityID, BAHours FROM BudgetActivity WHERE BudgetID='PJEST6'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
        b.Get("Estimate/NewEstimate.aspx")
        ' Reloading the page and reusing PJEST6 must be refused.
        b.PostBack("lnkNewOk", "", Fields("txtID", "PJEST6"))
        Assert.Contains("You have entered a duplicate Estimate ID.", b.Html)
    End Sub

    ''' <summary>
    ''' Opens the allocation page and picks the project through the txtProject autopostback, which
    ''' lists that project's allocation lines.
    ''' </summary>
    Private Function OpenAllocation(project As String) As Browser
        Dim b = Login()
        b.Get("Project/ProjectControl2.aspx")
        b.PostBack("txtProject", "", Fields("txtProject", project))
        Return b
    End Function

    <Fact>
    Public Sub AllocationSavesControlHoursOfAnEmployeeOnAProject()
        Dim b = OpenAllocation("PJN1:")
        ' The start date is posted as three dropdowns: month 1, day 5 and the year.
        b.PostBack("lnkSave", "", Fields("txtEmployee", "PJE1", "txtActivity", "PJA1:", "txtControlHours", "12", "ddStartMonth", "1", "ddStartDay", "5", "ddStartYear", "2026"))
        Assert.Contains("Record saved successfully.", b.Html)
        ' IsExpense reads 0 for an activity line, and date() strips any time part from StartDate.
        Assert.Equal({"PJE1", "PJA1:", "12", "0", "2026-01-05"}, Site.Query("SELECT EmployeeID, ID, Units, IsExpense * 1, date(StartDate) FROM EmployeeProjectData WHERE ProjectID='PJN1:'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub AllocationUpdatesTheSelectedLine()
        Dim b = OpenAllocation("PJN2:")
        ' The line is found by the project ID in its row, and ctl00 selects it. This loads the 8
        ' hours seeded for PJN2.
        b.PostBack(Row(b, "PJN2:") & "ctl00")
        Assert.Equal("8", Box(b, "txtControlHours"))
        ' Only the hours change, so Units must read 9 after the update.
        b.PostBack("lnkUpdate", "", Fields("txtControlHours", "9"))
        Assert.Equal("9", Scalar("SELECT Units FROM EmployeeProjectData WHERE ProjectID='PJN2:'"))
    End Sub

    <Fact>
    Public Sub AllocationDeletesTheSelectedLine()
        Dim b = OpenAllocation("PJN3:")
        ' The line is selected first because lnkDelete acts on the selected row.
        b.PostBack(Row(b, "PJN3:") & "ctl00")
        b.PostBack("lnkDelete")
        Assert.Equal("0", Scalar("SELECT COUNT(*) FROM EmployeeProjectData WHERE ProjectID='PJN3:'"))
    End Sub

    <Fact>
    Public Sub ChangeIDRenamesAProjectAcrossTablesOnlyWhenNoOtherUserIsLoggedIn()
        Dim b = Login()
        ' Every user row except SUPERVISOR is removed, then a row for PJE2 is added, so exactly
        ' one other user appears to be logged in.
        Site.Query("DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        Site.Query("INSERT INTO BQUsers (UserID, EmployeeID) VALUES ('{7E000000-0000-4000-8000-000000000B01}', 'PJE2')")
        b.Get("ChangeID.aspx")
        ' The radio list is posted through its item target SelectIDtoChange$5 with the value
        ' Project.
        b.PostBack("SelectIDtoChange$5", "", Fields("SelectIDtoChange", "Project"))
        ' The same fields are reused so that the retry is identical.
        Dim rename = Fields("txtOldID", "PJK1:", "txtNewID", "PJK9:")
        b.PostBack("lnkSave", "", rename)
        ' While PJE2's row exists, the rename must be refused with the log-off warning.
        Assert.Contains("Make sure all the Rennelin users are logged off", b.Html)
        Site.Query("DELETE FROM BQUsers WHERE EmployeeID='PJE2'")
        b.PostBack("lnkSave", "", rename)
        ' The four counts check that the old ID is gone, the new ID exists, the journal note moved
        ' to PJK9: and one history row records the change.
        Assert.Equal({"0", "1", "1", "1"}, Site.Query("SELECT (SELECT COUNT(*) FROM Project WHERE ProjectID='PJK1:'), (SELECT COUNT(*) FROM Project WHERE ProjectID='PJK9:'), " &
            "(SELECT COUNT(*) FROM ProjectJournal WHERE ProjectID='PJK9:'), (SELECT COUNT(*) FROM ChangeIDHistory WHERE OriginalID='PJK1:' AND NewID='PJK9:')").Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub ChangeIDMergesAnActivityIntoAnother()
        Dim b = Login()
        Site.Query("DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        b.Get("ChangeID.aspx")
        ' The Activity item of the radio list is chosen.
        b.PostBack("SelectIDtoChange$1", "", Fields("SelectIDtoChange", "Activity"))
        ' chkMerge is ticked by its own postback first; the save then posts it again together with
        ' the old ID and the merge target.
        b.PostBack("chkMerge", "", Fields("chkMerge", "on"))
        b.PostBack("lnkSave", "", Fields("chkMerge", "on", "txtOldID", "PJA3:", "CmbMergeID", "PJA4:"))
        ' The seeded time entry on PJA3: must now point at PJA4:.
        Assert.Equal("PJA4:", Scalar("SELECT ActivityID FROM TimeEntry WHERE TEID='{7E000000-0000-4000-8000-00000000A002}'"))
        ' The merged activity must be removed.
        Assert.Null(Scalar("SELECT ActivityID FROM Activity WHERE ActivityID='PJA3:'"))
    End Sub

    <Fact>
    Public Sub JournalViewedByClientGroupShowsTheNotesOfTheGroupsClients()
        Dim b = OpenJournal("PJJ1:")
        ' INSERT OR IGNORE lets the test run again on a site where this row already exists. The
        ' row puts PJC1, the client of every seeded project, into group PJCG1.
        Site.Query("INSERT OR IGNORE INTO ClientGroupDetail (CGDetailID, CGID, ClientID) VALUES ('{7E000000-0000-4000-8000-0000000A0C01}', 'PJCG1', 'PJC1')")
        b.Post(Fields("__EVENTTARGET", "ddViewBy", "ddViewBy", "Client Group"))
        ' Viewing by client group PJCG1 must show PJJ1:'s "Used category" note, because PJC1 is in
        ' that group.
        b.Post(Fields("__EVENTTARGET", "txtProjectID", "txtProjectID", "PJCG1"))
        Assert.Contains(">Used category<", b.Html)
    End Sub

    <Fact>
    Public Sub JournalNoteOfALinkedRecordIsReopenedAndUpdated()
        Dim b = Login()
        ' The URL ties the note to link record PJV1 with journal type 9, and the same URL is
        ' opened twice.
        Dim url = "Project/ProjectJournal.aspx?jProjectID=PJJ1:&jLinkID=PJV1&JType=9"
        b.Get(url)
        b.PostBack("lnkNewJournalSave", "", Fields("txtNewJournalNote", "Bill received"))
        b.Get(url)
        b.PostBack("lnkNewJournalSave", "", Fields("txtNewJournalNote", "Bill checked"))
        ' If the second save had added a row, group_concat would list both texts. Reading only
        ' "Bill checked" means the first note was reopened and updated.
        Assert.Equal("Bill checked", Scalar("SELECT group_concat(Notes) FROM ProjectJournal WHERE LinkID='PJV1' AND jType=9"))
    End Sub

    <Fact>
    Public Sub ChangeIDKeepsASavedQueryRangeEndThatOnlyStartsWithTheOldID()
        Dim b = Login()
        Site.Query("DELETE FROM BQUsers WHERE EmployeeID <> 'SUPERVISOR'")
        ' PJQ1:2 is a separate project whose ID begins with the old ID PJQ1:.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('PJQ1:', 'Audited', 'Active'), ('PJQ1:2', 'Audited two', 'Active')")
        ' Filter row 3's range ends at PJQ1:2, and filter row 4's range ends at exactly PJQ1:.
        Site.Query("INSERT INTO Query (QueryID, IsLegacy, Q3Field, Q3From, Q3To, Q4Field, Q4From, Q4To) VALUES ('PJQ', 0, '{Project.ProjectID}', 'PJQ0:', 'PJQ1:2', '{Project.ProjectID}', 'PJQ0:', 'PJQ1:')")
        b.Get("ChangeID.aspx")
        b.PostBack("SelectIDtoChange$5", "", Fields("SelectIDtoChange", "Project"))
        b.PostBack("lnkSave", "", Fields("txtOldID", "PJQ1:", "txtNewID", "PJQ7:"))
        ' Only the exact match is renamed: Q3To stays PJQ1:2, and Q4To becomes PJQ7:.
        Assert.Equal("PJQ1:2|PJQ7:", Scalar("SELECT Q3To || '|' || Q4To FROM Query WHERE QueryID='PJQ'"))
    End Sub

    ' A user who may add journal categories but not edit them (module 48: add allowed, update denied) still gets the New link.
    <Fact>
    Public Sub JournalCategoryNewStaysOpenToAUserWhoMayAddButNotEdit()
        ' This call only seeds PJSEC with the security rows and the module 48 setting; the browser
        ' it returns is not used. The next call logs in as PJSEC with security enforced.
        Session.LoginAndSeed(Site, "INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('PJSEC', 'Adder', 'Active');" & Session.SecurityRows("PJSEC") &
            ";INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('PJSEC', 48, '1|1|0|1|')")
        Dim b = Session.LoginWithSecurityOn(Site, "PJSEC")
        b.Get("Project/ProjectJournalCategory.aspx")
        ' An enabled New link renders as an anchor with an href.
        Assert.Matches("<a id=""lnkNew""[^>]*href", b.Html)
    End Sub

    <Fact>
    Public Sub JournalChildNotesLeaveOutClosedChildProjects()
        Dim b = OpenJournal("PJJ1:")
        ' Adds an active child PJJ4: and a closed child PJJ5: under PJJ1:. INSERT OR IGNORE keeps
        ' reruns working.
        Site.Query("INSERT OR IGNORE INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectIsPhase, ParentProjectID) VALUES ('PJJ4:', 'Open child', 'Active', 0, 'PJJ1:'), ('PJJ5:', 'Closed child', 'Closed', 0, 'PJJ1:')")
        Site.Query("INSERT OR IGNORE INTO ProjectJournal (JournalID, ProjectID, JDate, EmployeeID, Notes, Status, jType, LinkID) VALUES ('{7E000000-0000-4000-8000-0000000D0010}', 'PJJ4:', '2026-01-10', 'PJE1', 'Open child note', -1, 4, ''), ('{7E000000-0000-4000-8000-0000000D0011}', 'PJJ5:', '2026-01-10', 'PJE1', 'Closed child note', -1, 4, '')")
        ' Ticking the box posts back and includes the notes of child projects.
        b.Post(Fields("__EVENTTARGET", "chkShowChildProjectNotes", "chkShowChildProjectNotes", "on"))
        Assert.Contains(">Open child note<", b.Html)
        ' Only the open child's note may appear.
        Assert.DoesNotContain(">Closed child note<", b.Html)
    End Sub
End Class
