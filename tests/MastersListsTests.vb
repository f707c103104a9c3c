Imports System.Text.RegularExpressions

''' <summary>
''' The master lists (activities, expenses, employees, groups, grouping, find, column chooser, employee
''' control for screens), driven as a user from a login; the rows are read back from the site's database.
''' </summary>
<Collection("Site")>
Public Class MastersListsTests
    ''' <summary>
    ''' The site from the xUnit "Site" collection, handed in by the constructor. Each test drives
    ''' the site's pages through a Browser and reads the same site's database back through Query.
    ''' </summary>
    Private ReadOnly Site As Site

    ' The lists the jobs work on: ML activities and expenses, two employees (MLA manages project MLP), one group of each (and an inactive employee group MLGI).
    Private Const Lists As String =
        "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, AC_BillRate) SELECT 'MLP:' || n, 'MLP', n, 'Paged ' || n, n FROM (SELECT 10 n UNION SELECT 11 UNION SELECT 12 UNION SELECT 13 UNION SELECT 14 UNION SELECT 15 UNION SELECT 16 UNION SELECT 17 UNION SELECT 18 UNION SELECT 19 UNION SELECT 20);" &
        "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription, AC_BillRate) VALUES ('MLU:', 'MLU', '', 'To update', 10);" &
        "INSERT INTO Activity (ActivityID, ActivityCode, ActivitySub, ActivityDescription) VALUES ('MLD:', 'MLD', '', 'To delete');" &
        "INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpCost) VALUES ('MLE:', 'MLE', '', 'Mileage', 0.5);" &
        "INSERT INTO Expense (ExpID, ExpCode, ExpSub, ExpDescription, ExpCost) VALUES ('MLX:', 'MLX', '', 'To delete', 1);" &
        "INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub, EmpBillRate, EmpNSS) VALUES ('MLA', 'Ann', 'Able', 'Active', 0, 90, 'Default');" &
        "INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('MLB', 'Bob', 'Baker', 'Active', 0), ('MLG', 'Gil', 'Gray', 'Active', 0), ('MLZ', 'Zoe', 'Zorn', 'Active', 0);" &
        "INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) VALUES ('MLZ', 21, '1|1|1|');" &
        "INSERT INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID) VALUES ('{7E100000-0000-0000-0000-000000000004}', 'MLZ', 'ALL');" &
        "INSERT INTO Project (ProjectID, ProjectName, EmployeeID) VALUES ('MLP', 'ML project', 'MLA');" &
        "INSERT INTO ActivityGroup (AGID, AGDesc, IsInactive) VALUES ('MLAG', 'ML activities', 0), ('MLAB', 'ML base', 0);" &
        "INSERT INTO ActivityGroupDetail (AGDetailID, ActivityID, AGID) VALUES ('{7E100000-0000-0000-0000-000000000003}', 'MLP:11', 'MLAB');" &
        "INSERT INTO ExpenseGroup (XGID, XGName, IsInActive) VALUES ('MLXG', 'ML expenses', 0);" &
        "INSERT INTO EmployeeGroup (EGID, EGName, IsInactive, IsVendorGroup) VALUES ('MLEG', 'ML staff', 0, 0);" &
        "INSERT INTO EmployeeGroup (EGID, EGName, IsInactive, IsVendorGroup) VALUES ('MLGG', 'ML grouping', 0, 0);" &
        "INSERT INTO EmployeeGroup (EGID, EGName, IsInactive, IsVendorGroup) VALUES ('MLGI', 'ML idle', -1, 0);" &
        "INSERT INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID) VALUES ('{7E100000-0000-0000-0000-000000000001}', 'MLB', 'MLGG');" &
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEDescription) VALUES ('{7E100000-0000-0000-0000-000000000002}', 'MLA', 'MLP', 'MLU:', '2025-06-03 00:00:00', 3, 3, 'Floor plans')"

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Passes the Lists script with the site to Session.LoginAndSeed and returns the Browser it
    ''' gives. Tests that need the ML rows start here. Tests that need a second user still call it,
    ''' then discard the browser.
    ''' </summary>
    Private Function Login() As Browser
        Return Session.LoginAndSeed(Site, Lists)
    End Function

    ''' <summary>
    ''' Yields Nothing only when the query returns no rows, which is how a deleted row is asserted
    ''' with Assert.Null. Queries built on count or group_concat with no GROUP BY return one row
    ''' even when nothing matches, so their results are compared as strings.
    ''' </summary>
    Private Function Value(sql As String) As String
        Dim t = Site.Query(sql)
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0)(0).ToString())
    End Function

    ' Clicks an image button (the browser posts where on the image the click was).
    Private Shared Sub ClickImage(b As Browser, button As String, ParamArray pairs() As String)
        ' Posts the image button's .x and .y as 1, followed by the name/value pairs in order. For
        ' example, Find(b, "MLU:") posts cmdFind.x=1, cmdFind.y=1, txtFind=MLU:. The pairs must
        ' alternate name, value.
        b.Post(Fields({button & ".x", "1", button & ".y", "1"}.Concat(pairs).ToArray()))
    End Sub

    ' The postback target of the link in the grid row that shows the given cell text.
    Private Shared Function RowLink(b As Browser, cell As String, link As String) As String
        ' The page is HTML-decoded first, so the &#39; quotes around postback targets become plain
        ' quotes the regex can match. Cell text such as MLO'B: also matches its row. Rows are cut
        ' at the first </tr> after each <tr, and the first row holding ">cell<" wins.
        For Each row As Match In Regex.Matches(Net.WebUtility.HtmlDecode(b.Html), "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            ' Captures the quoted argument after an opening parenthesis whose text ends in "$"
            ' plus the link name. For example, RowLink(b, "MLU:", "lnkSelect") gives a target
            ' ending in $lnkSelect. If the row has no such link, the result is "", not an
            ' exception.
            If row.Value.Contains(">" & cell & "<") Then Return Regex.Match(row.Value, "\(['""]([^'""]*\$" & link & ")['""]").Groups(1).Value
        Next
        ' The whole page goes into the message, so a failed lookup shows what the grid held.
        Throw New Exception("No row " & cell & " in " & b.Html)
    End Function

    ' The name of the input in the grid row that shows the given cell text.
    Private Shared Function RowInput(b As Browser, cell As String, name As String) As String
        ' Works like RowLink but on the raw page, because name attributes are in double quotes.
        ' Returns the full name that ends in "$" plus the given name, ready to use as a posted
        ' field or an image-button name.
        For Each row As Match In Regex.Matches(b.Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            If row.Value.Contains(">" & cell & "<") Then Return Regex.Match(row.Value, "name=""([^""]*\$" & name & ")""").Groups(1).Value
        Next
        Throw New Exception("No row " & cell & " in " & b.Html)
    End Function

    ' Narrows a list page to the rows whose ID holds the text.
    Private Shared Sub Find(b As Browser, text As String)
        ' A plain image-button post of txtFind. What the text is matched against is left to the
        ' page. The tests use it with IDs, last names and descriptions.
        ClickImage(b, "cmdFind", "txtFind", text)
    End Sub

    ' The first cells of the rows of a grid as the page shows them.
    Private Shared Function Column(b As Browser, grid As String, index As Integer) As String()
        ' Takes the markup from the grid's id attribute to the first </table> after it. Skip(1)
        ' drops the header row. Rows with no cell at the zero-based index are dropped, such as a
        ' one-cell pager row. Tags are then stripped and the text trimmed. Callers drop the empty
        ' strings that remain.
        Dim table = Regex.Match(b.Html, "id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
        Return Regex.Matches(table, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().Skip(1).
            Select(Function(r) Regex.Matches(r.Groups(1).Value, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline)).
            Where(Function(c) c.Count > index).Select(Function(c) Regex.Replace(c(index).Groups(1).Value, "<[^>]+>", "").Trim()).ToArray()
    End Function

    ''' <summary>
    ''' Returns the text of the first alert(' in the page up to the next single quote, or "" when
    ''' there is none. Tests compare it whole or with StartsWith.
    ''' </summary>
    Private Shared Function Alert(b As Browser) As String
        Return Regex.Match(b.Html, "alert\('([^']*)'").Groups(1).Value
    End Function

    <Fact>
    Public Sub ActivityCodeSaveChecksTheRequiredFieldsAndAddsTheCodeWithItsRatesToTheAllGroup()
        ' The activity ID is code and sub joined by a colon, so MLN with sub 1 is stored as MLN:1.
        Dim b = Login()
        b.Get("Activity/ActivityCodes.aspx")
        b.PostBack("lnkAddNew")
        ' The first save leaves the description blank, to get the required-fields alert before any
        ' row exists.
        b.PostBack("lnkSave", "", Fields("txtactcode", "MLN", "txtactsub", "1", "txtactdesc", ""))
        Assert.Equal("Activity Code and Description are required fields.", Alert(b))
        b.PostBack("lnkSave", "", Fields("txtactcode", "MLN", "txtactsub", "1", "txtactdesc", "Drafting", "txtactbillrate", "120", "txtactcostrate", "60", "chkBillable", "on"))
        ' A ticked checkbox is stored as -1 and an unticked one as 0. So billable reads -1 and
        ' inactive reads 0, between the posted rates 120 and 60.
        Assert.Equal("Drafting|120|60|-1|0", Value("SELECT ActivityDescription || '|' || AC_BillRate || '|' || AC_CostRate || '|' || ActivityBillable || '|' || IsInActive FROM Activity WHERE ActivityID = 'MLN:1'"))
        ' A new code is put in the ALL activity group by the save itself.
        Assert.Equal("ALL", Value("SELECT AGID FROM ActivityGroupDetail WHERE ActivityID = 'MLN:1'"))
        b.PostBack("lnkSave", "", Fields("txtactcode", "MLN", "txtactsub", "1", "txtactdesc", "Again"))
        ' This message is looked for as a quoted string anywhere in the page, not through Alert.
        Assert.Contains("'ID already exists.'", b.Html)
        ' The refused duplicate must leave the first save's description in place.
        Assert.Equal("Drafting", Value("SELECT ActivityDescription FROM Activity WHERE ActivityID = 'MLN:1'"))
    End Sub

    <Fact>
    Public Sub ActivityCodeUpdateSavesTheEditedFields()
        Dim b = Login()
        b.Get("Activity/ActivityCodes.aspx")
        ' Eleven MLP rows are seeded and a page shows ten, so the list is narrowed first to make
        ' sure the row is on the page RowLink reads.
        Find(b, "MLU:")
        b.PostBack(RowLink(b, "MLU:", "lnkSelect"))
        ' Only the changed fields are posted. The ticked inactive box should turn IsInActive to
        ' -1, giving Updated|135|-1.
        b.PostBack("lnkUpdate", "", Fields("txtactdesc", "Updated", "txtactbillrate", "135", "chkinactive", "on"))
        Assert.Equal("Updated|135|-1", Value("SELECT ActivityDescription || '|' || AC_BillRate || '|' || IsInActive FROM Activity WHERE ActivityID = 'MLU:'"))
    End Sub

    <Fact>
    Public Sub ActivityCodeDeleteAsksFirstAndKeepsTheStandardCodes()
        Dim b = Login()
        b.Get("Activity/ActivityCodes.aspx")
        Find(b, "MLD:")
        b.PostBack(RowLink(b, "MLD:", "lnkDelete"))
        ' The delete link only opens a confirm panel; nothing is removed until cmdPnlOk is
        ' clicked.
        Assert.Contains("Are you sure you want to delete the selected record?", b.Html)
        b.Click("cmdPnlOk")
        Assert.Null(Value("SELECT ActivityID FROM Activity WHERE ActivityID = 'MLD:'"))
        ' GEN:VAC is not seeded by Lists. It is expected to be in the site's database already, and
        ' after the refused delete it must still be there.
        Find(b, "GEN:VAC")
        b.PostBack(RowLink(b, "GEN:VAC", "lnkDelete"))
        b.Click("cmdPnlOk")
        Assert.Equal("This Activity is a standard Web Suite Activity and can not be deleted.", Alert(b))
        Assert.Equal("GEN:VAC", Value("SELECT ActivityID FROM Activity WHERE ActivityID = 'GEN:VAC'"))
    End Sub

    <Fact>
    Public Sub ActivityListPagesSortsAndFinds()
        Dim b = Login()
        b.Get("Activity/ActivityCodes.aspx")
        b.PostBack("gridActivity$ctl01$ctl00") ' sorted by ID: unsorted, the page's paging reads in the table's own order
        ' Index 1 is the ID cell. Ten non-empty IDs on the first page show the page size with the
        ' eleven MLP rows plus the site's own.
        Dim first = Column(b, "gridActivity", 1).Where(Function(c) c <> "").ToArray()
        Assert.Equal(10, first.Length)
        ' The pager is read from the still-encoded page, hence &#39; in the pattern. It picks the
        ' target of the link whose text is 2.
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gridActivity\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">2</a>").Groups(1).Value)
        ' With the ID sort kept across pages, the first ID on page two must sort after the last ID
        ' on page one, compared ordinally without case.
        Assert.True(String.Compare(Column(b, "gridActivity", 1)(0), first.Last(), StringComparison.OrdinalIgnoreCase) > 0)
        ' Clicking the description header stores the sort for the user in BQSTable. The row is
        ' matched by the end of its ParamName only.
        b.PostBack("gridActivity$ctl01$ctl03")
        Assert.Equal("ActivityDescription ASC", Value("SELECT ParamValue FROM BQSTable WHERE ParamName LIKE '%SUPERVISOR_GRIDSORTFIELD_ACTIVITY'"))
        Find(b, "Paged 1")
        ' Descriptions Paged 10 to Paged 19 hold "Paged 1" but Paged 20 does not, so exactly
        ' MLP:10 to MLP:19 are expected. They are in this order under the kept description sort.
        Assert.Equal({"MLP:10", "MLP:11", "MLP:12", "MLP:13", "MLP:14", "MLP:15", "MLP:16", "MLP:17", "MLP:18", "MLP:19"}, Column(b, "gridActivity", 1).Where(Function(c) c <> "").ToArray())
        Find(b, "nothing like it")
        ' A search with no match reports through an alert rather than an empty grid.
        Assert.StartsWith("Your search did not return any data.", Alert(b))
    End Sub

    <Fact>
    Public Sub ActivityListPrintOpensTheReport()
        Dim b = Login()
        b.Get("Activity/ActivityCodes.aspx")
        b.PostBack("lnkPrint")
        Assert.Contains("WebiReports/Report_View.aspx", b.Html)
    End Sub

    <Fact>
    Public Sub ActivityGroupSaveStoresTheCheckedGroupsOfTheTypedActivity()
        Dim b = Login()
        b.Get("Activity/ActivityGroup.aspx")
        ' Posting the typed ID as the event target loads that activity's group checkboxes, so the
        ' MLAG box can be found only after this postback.
        b.PostBack("txtcActivityIDGr", "", Fields("txtcActivityIDGr", "MLP:10"))
        Dim box = RowInput(b, "MLAG", "chkSel")
        b.PostBack("lnkSave", "", Fields(box, "on"))
        ' ALL is left out of the query. MLP:10 has no other seeded membership, since only MLP:11
        ' is in MLAB, so the one remaining row must be the group ticked here.
        Assert.Equal("MLAG", Value("SELECT AGID FROM ActivityGroupDetail WHERE ActivityID = 'MLP:10' AND AGID <> 'ALL'"))
    End Sub

    <Fact>
    Public Sub ExpenseCodeSaveChecksTheFieldsAndStoresCostMarkupAndTaxes()
        Dim b = Login()
        b.Get("ExpenseCode.aspx")
        b.PostBack("lnkNew")
        ' As with activities, the ID is code:sub, MLH:NY here. A blank description gets the
        ' required-fields alert first.
        b.PostBack("lnkSave", "", Fields("txtExpCode", "MLH", "txtExpSub", "NY", "txtExpDesc", ""))
        Assert.Equal("Expense Code and Description are required fields.", Alert(b))
        b.PostBack("lnkSave", "", Fields("txtExpCode", "MLH", "txtExpSub", "NY", "txtExpDesc", "Hotel", "txtExpCost", "200", "txtExpMark", "10", "txtExpTax1", "5", "ddExpenseType", "2", "chkExpBillable", "on", "TxtOther1", "Guest's"))
        ' Each posted field comes back in order. Tax1 is read back as 5.0, billable as -1, and
        ' Other1 keeps its apostrophe.
        Assert.Equal("Hotel|200|10|5.0|2|-1|Guest's", Value("SELECT ExpDescription || '|' || ExpCost || '|' || ExpMarkup || '|' || Tax1_Rate || '|' || ExpType || '|' || ExpBillable || '|' || Other1 FROM Expense WHERE ExpID = 'MLH:NY'"))
        ' New expense codes join the ALL expense group.
        Assert.Equal("ALL", Value("SELECT XGID FROM ExpenseGroupDetail WHERE ExpID = 'MLH:NY'"))
        b.PostBack("lnkSave", "", Fields("txtExpCode", "MLH", "txtExpSub", "NY", "txtExpDesc", "Again"))
        Assert.StartsWith("You have entered a duplicate", Alert(b))
    End Sub

    <Fact>
    Public Sub ExpenseCodeUpdateTurnsADollarMarkupIntoAPercentOfTheCost()
        Dim b = Login()
        b.Get("Expensecode.aspx")
        Find(b, "MLE:")
        ' In the expense grid the row's first link, ending in $ctl00, selects the row. The delete
        ' test uses $ctl01.
        b.PostBack(RowLink(b, "MLE:", "ctl00"))
        ' The markup box is the event target, with a dollar markup of $0.1 on a cost of 0.5. The
        ' page should rewrite it as 0.1 / 0.5 = 20 percent, shown as 20.00.
        b.PostBack("txtExpMark", "", Fields("txtExpCost", "0.5", "txtExpMark", "$0.1"))
        Assert.Contains("value=""20.00""", Regex.Match(b.Html, "<input[^>]*name=""txtExpMark""[^>]*>").Value)
        b.PostBack("lnkUpdate", "", Fields("txtExpDesc", "Driver's mileage", "txtExpCost", "0.5", "txtExpMark", "20"))
        ' The update posts the converted 20 and an apostrophe in the description, and both must be
        ' stored as typed.
        Assert.Equal("Driver's mileage|0.5|20", Value("SELECT ExpDescription || '|' || ExpCost || '|' || ExpMarkup FROM Expense WHERE ExpID = 'MLE:'"))
    End Sub

    <Fact>
    Public Sub ExpenseCodeAttachFilesOpensTheFilesOfACodeWithAnApostrophe()
        Dim b = Login()
        b.Get("ExpenseCode.aspx")
        b.PostBack("lnkNew")
        ' A blank sub makes the ID MLO'B:, with a trailing colon and an apostrophe inside.
        b.PostBack("lnkSave", "", Fields("txtExpCode", "MLO'B", "txtExpSub", "", "txtExpDesc", "Dinner"))
        Find(b, "MLO'B")
        ' RowLink decodes the page, so the encoded apostrophe in the grid cell still matches
        ' MLO'B:.
        b.PostBack(RowLink(b, "MLO'B:", "ctl00"))
        b.PostBack("lnkAttachFiles")
        ' Takes the ID parameter of the FileAttach window the page opens. It is unescaped before
        ' comparing, so both a raw and a percent-encoded apostrophe pass.
        Dim id = Regex.Match(b.Html, "window\.open\('FileAttach/FileAttach\.aspx\?ID=([^']*)&Type=20',").Groups(1).Value
        Assert.Equal("MLO'B:", Uri.UnescapeDataString(id))
    End Sub

    <Fact>
    Public Sub ExpenseCodeDeleteAsksFirst()
        Dim b = Login()
        b.Get("ExpenseCode.aspx")
        Find(b, "MLX:")
        ' The row's second link, ending in $ctl01, is the one that asks to delete.
        b.PostBack(RowLink(b, "MLX:", "ctl01"))
        Assert.Contains("Are you sure you want to delete the selected record?", b.Html)
        b.Click("cmdPnlOk")
        Assert.Null(Value("SELECT ExpID FROM Expense WHERE ExpID = 'MLX:'"))
    End Sub

    <Fact>
    Public Sub ExpenseGroupSaveStoresTheCheckedGroupsOfTheChosenExpense()
        Dim b = Login()
        b.Get("ExpenseGroup.aspx")
        ' Choosing the expense in the dropdown posts back and loads its group checkboxes. Only
        ' after that can RowInput find the MLXG box.
        b.PostBack("ddExpID", "", Fields("ddExpID", "MLE:"))
        b.PostBack("lnkSave", "", Fields(RowInput(b, "MLXG", "chkSel"), "on"))
        Assert.Equal("MLXG", Value("SELECT XGID FROM ExpenseGroupDetail WHERE ExpID = 'MLE:' AND XGID <> 'ALL'"))
    End Sub

    <Fact>
    Public Sub EmployeeListSortsFindsAndDeletesAllButProjectManagers()
        Dim b = Login()
        b.Get("Employee/Employee.aspx")
        ' The second header link sorts the column at index 2. The names must then be in
        ' case-insensitive ascending order.
        b.PostBack("gridEmp$ctl01$ctl01")
        Dim names = Column(b, "gridEmp", 2).Where(Function(c) c <> "").ToArray()
        Assert.Equal(names.OrderBy(Function(n) n, StringComparer.OrdinalIgnoreCase), names)
        Find(b, "Bak")
        ' Finding Bak brings up only MLB, whose last name is Baker.
        Assert.Equal({"MLB"}, Column(b, "gridEmp", 1).Where(Function(c) c <> "").ToArray())
        Find(b, "Able")
        ' The delete button is an image input, so its full name from RowInput is posted with .x
        ' and .y.
        ClickImage(b, RowInput(b, "MLA", "imgDeleteButton"))
        ' MLA is the EmployeeID of project MLP in Lists, so this delete is refused.
        Assert.StartsWith("The Employee is assigned as a Project Manager.", Alert(b))
        Find(b, "Zorn")
        ClickImage(b, RowInput(b, "MLZ", "imgDeleteButton"))
        ' Only MLA should be left of the two, which shows MLZ was deleted and MLA was kept.
        Assert.Equal("MLA", Value("SELECT group_concat(EmployeeID) FROM Employee WHERE EmployeeID IN ('MLA', 'MLZ')"))
        ' The delete must also take MLZ's seeded SecurityTable row and its ALL group row, so the
        ' two counts add up to 0.
        Assert.Equal("0", Value("SELECT (SELECT count(*) FROM SecurityTable WHERE EmployeeID = 'MLZ') + (SELECT count(*) FROM EmployeeGroupDetail WHERE EmployeeID = 'MLZ')"))
    End Sub

    ' A user who may see only self and the employees they manage (employee module 9, flag 4 denied) finds one of them:
    ' the search held for the user's own row alone, and every managed employee was listed.
    <Fact>
    Public Sub EmployeeListFindOfAManagerShowsOnlyTheFoundEmployee()
        ' The browser is not kept; the call is made for the seeded rows. The test then signs in as
        ' MLM.
        Login()
        ' MLM1 and MLM2 both have MLM as EmpManager, and MLM has none.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub, EmpManager) VALUES ('MLM', 'Mia', 'Active', 0, NULL), ('MLM1', 'Ida', 'Active', 0, 'MLM'), ('MLM2', 'Joe', 'Active', 0, 'MLM')")
        Site.Query(Session.SecurityRows("MLM", 9, 4))
        Dim b = Session.LoginWithSecurityOn(Site, "MLM")
        b.Get("Employee/Employee.aspx")
        Find(b, "MLM1")
        ' Only MLM1 may appear, not MLM's own row or MLM2.
        Assert.Equal({"MLM1"}, Column(b, "gridEmp", 1).Where(Function(c) c <> "").ToArray())
    End Sub

    <Fact>
    Public Sub ExpenseAndEmployeeListsSortEveryRowWhenReopenedAfterAFind()
        Dim b = Login()
        ' The Description header's target is passed as a function, so it is read from the page
        ' after the reopen, just before it is clicked. The Employee list uses a fixed header
        ' target.
        SortsEveryRowWhenReopenedAfterAFind(b, "ExpenseCode.aspx", "MLE:", "gridExp", Function() Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Description<").Groups(1).Value)
        SortsEveryRowWhenReopenedAfterAFind(b, "Employee/Employee.aspx", "MLB", "gridEmp", Function() "gridEmp$ctl01$ctl01")
    End Sub

    ''' <summary>A list found to one row, opened anew and sorted by its column header, shows every row again.</summary>
    Private Sub SortsEveryRowWhenReopenedAfterAFind(b As Browser, page As String, found As String, grid As String, header As Func(Of String))
        b.Get(page)
        Find(b, found)
        ' The page is opened anew after the find, so the header click starts from a fresh load.
        b.Get(page)
        b.PostBack(header())
        ' Passing needs more than one non-empty ID, which shows the earlier one-row find no longer
        ' limits the list.
        Assert.True(Column(b, grid, 1).Where(Function(c) c <> "").Count() > 1)
    End Sub

    <Fact>
    Public Sub VendorAndProjectListsSortEveryRowWhenReopenedAfterAFind()
        Dim b = Login()
        ' OR IGNORE lets these inserts pass when the rows are already there. The same rows are
        ' inserted by EmployeeVendorAndProjectListsSortASecondColumnBothWays. IsSub -1 marks the
        ' rows the Vendor list shows.
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('MLV1', 'Vale', 'Active', -1), ('MLV2', 'Vine', 'Active', -1)")
        Site.Query("INSERT OR IGNORE INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('MLQ1', 'ML first', 'Active'), ('MLQ2', 'ML second', 'Active')")
        SortsEveryRowWhenReopenedAfterAFind(b, "Vendor/Vendor.aspx", "MLV1", "gridEmp", Function() "gridEmp$ctl01$ctl00")
        SortsEveryRowWhenReopenedAfterAFind(b, "Project/Project.aspx", "MLQ1", "gridProject", Function() "gridProject$ctl01$ctl00")
    End Sub

    <Fact>
    Public Sub EmployeeGroupSaveStoresTheCheckedGroupsOfTheSelectedEmployee()
        Dim b = Login()
        b.Get("Employee/Employee.aspx")
        Find(b, "MLA")
        ' Selecting MLA on the list is what the group page then opens with. The selection is not
        ' posted to EmployeeGroup.aspx.
        b.PostBack(RowLink(b, "MLA", "ctl00"))
        b.Get("Employee/EmployeeGroup.aspx")
        Assert.Contains("value=""MLA""", Regex.Match(b.Html, "<input[^>]*name=""txtEmpGrp""[^>]*>").Value)
        b.PostBack("lnkSave", "", Fields(RowInput(b, "MLEG", "chkSel"), "on"))
        ' MLA has no group rows in Lists, so after ticking MLEG the concatenation must be MLEG
        ' alone.
        Assert.Equal("MLEG", Value("SELECT group_concat(EGID) FROM EmployeeGroupDetail WHERE EmployeeID = 'MLA'"))
    End Sub

    <Fact>
    Public Sub EmployeeCloneCopiesTheEmployeeWithItsSecurityUnderTheNewID()
        Dim b = Login()
        b.Get("Employee/Employee.aspx")
        Find(b, "MLA")
        b.PostBack(RowLink(b, "MLA", "ctl00"))
        b.Get("Employee/EmployeeClone.aspx")
        ' MLB already exists, so the clone is refused before any copy is made.
        b.PostBack("lnkSave", "", Fields("txtCloneID", "MLB"))
        Assert.StartsWith("You have entered a duplicate Employee ID.", Alert(b))
        b.PostBack("lnkSave", "", Fields("txtCloneID", "MLC"))
        ' The clone copies MLA's names and bill rate 90 under MLC, with BQUser read back as 0.
        Assert.Equal("Ann|Able|90|0", Value("SELECT EmpFName || '|' || EmpLName || '|' || EmpBillRate || '|' || BQUser FROM Employee WHERE EmployeeID = 'MLC'"))
        Assert.Equal("ALL", Value("SELECT EGID FROM EmployeeGroupDetail WHERE EmployeeID = 'MLC'"))
        ' Forty-seven security rows is the same count the clone in the last test gets.
        Assert.Equal("47", Value("SELECT count(*) FROM SecurityTable WHERE EmployeeID = 'MLC'"))
    End Sub

    <Fact>
    Public Sub GroupsPageAddsRenamesAndDeletesGroups()
        Dim b = Login()
        ' VWBY=Expense makes this page work on ExpenseGroup. Its save button is an image, so it is
        ' posted with ClickImage.
        b.Get("Groups.aspx?VWBY=Expense")
        ClickImage(b, "cmdSave", "txtGrpID", "MLT", "txtGrpName", "Travel")
        Assert.Equal("Travel|0", Value("SELECT XGName || '|' || IsInActive FROM ExpenseGroup WHERE XGID = 'MLT'"))
        ClickImage(b, "cmdSave", "txtGrpID", "MLT", "txtGrpName", "Again")
        Assert.Equal("Group already exists.", Alert(b))
        ' Each change first selects the row through its first link. The selection is made again
        ' before the delete.
        b.PostBack(RowLink(b, "MLT", "ctl00"))
        b.PostBack("lnkUpdate", "", Fields("txtGrpName", "Travel costs"))
        Assert.Equal("Travel costs", Value("SELECT XGName FROM ExpenseGroup WHERE XGID = 'MLT'"))
        b.PostBack(RowLink(b, "MLT", "ctl00"))
        b.PostBack("lnkDelete")
        Assert.Null(Value("SELECT XGID FROM ExpenseGroup WHERE XGID = 'MLT'"))
    End Sub

    <Fact>
    Public Sub NewGroupPopupMakesAGroupBasedOnAnother()
        Dim b = Login()
        b.Get("Groups/Groups.aspx?VWBY=Activity")
        ' A blank group ID is refused with an alert before anything is saved.
        b.PostBack("lnkOk", "", Fields("txtGrpID", ""))
        Assert.Equal("Blank GroupID can not be saved.", Alert(b))
        ' With chkBasedOn ticked and MLAB chosen, the new group should get MLAB's members, which
        ' is only MLP:11 in Lists.
        b.PostBack("lnkOk", "", Fields("txtGrpID", "MLAC", "txtGrpName", "Copy", "chkBasedOn", "on", "ddBasedOnPrevGrps", "MLAB"))
        Assert.Equal("Copy", Value("SELECT AGDesc FROM ActivityGroup WHERE AGID = 'MLAC'"))
        Assert.Equal("MLP:11", Value("SELECT group_concat(ActivityID) FROM ActivityGroupDetail WHERE AGID = 'MLAC'"))
    End Sub

    ' A user denied reading vendor groups (vendor module 29, flag 5, as the grouping page reads it) gets the permission
    ' message on both groups pages in vendor mode: they looked up no rights for vendors and let every user in.
    <Fact>
    Public Sub GroupsPagesInVendorModeKeepToTheVendorGroupRights()
        Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) VALUES ('MLVR', 'Vera', 'Active', 0)")
        Site.Query(Session.SecurityRows("MLVR", 29, 5))
        Dim b = Session.LoginWithSecurityOn(Site, "MLVR")
        ' Get returns the page text, so the refusal is checked as the very start of the response
        ' on both groups pages.
        Assert.StartsWith("<center><font face=Arial><b>You do not have permission to access this page.", b.Get("Groups.aspx?VWBY=Vendor"))
        Assert.StartsWith("<center><font face=Arial><b>You do not have permission to access this page.", b.Get("Groups/Groups.aspx?VWBY=Vendor"))
    End Sub

    <Fact>
    Public Sub GroupingAddsAndRemovesTheItemsOfAGroup()
        Dim b = Login()
        b.Get("Groups/Grouping.aspx?VWBY=Employee")
        ' Posting the typed ID as the event target loads that group's assigned and available
        ' items.
        b.PostBack("txtGrpID", "", Fields("txtGrpID", "MLGG"))
        ' MLB was put in MLGG by Lists, so it is listed as assigned before any change.
        Assert.Contains("MLB", Column(b, "gridAssignedItems", 2))
        b.Click("cmdAdd", Fields(RowInput(b, "MLG", "chkSelIttem"), "on"))
        ' The subquery orders the rows, so group_concat gives MLB,MLG in a fixed order.
        Assert.Equal("MLB,MLG", Value("SELECT group_concat(EmployeeID) FROM (SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID = 'MLGG' ORDER BY EmployeeID)"))
        b.Click("cmdRemove", Fields(RowInput(b, "MLB", "chkSelAssignedItem"), "on"))
        Assert.Equal("MLG", Value("SELECT group_concat(EmployeeID) FROM EmployeeGroupDetail WHERE EGID = 'MLGG'"))
        ' With no box ticked, Add must alert instead of changing the group.
        b.Click("cmdAdd")
        Assert.Equal("Select at least one row from the Items Available table", Alert(b))
    End Sub

    <Fact>
    Public Sub GroupingSavesANewGroupUnderItsTypedID()
        Dim b = Login()
        b.Get("Groups/Grouping.aspx?VWBY=Employee")
        b.PostBack("txtGrpID", "", Fields("txtGrpID", "MLGN"))
        ' MLGN does not exist, so this save makes a new group under the typed ID, active by
        ' default.
        b.PostBack("lnkSave", "", Fields("txtGrpName", "ML new"))
        Assert.Equal("ML new|0", Value("SELECT EGName || '|' || IsInactive FROM EmployeeGroup WHERE EGID = 'MLGN'"))
    End Sub

    <Fact>
    Public Sub GroupingOpenedByItsIDShowsTheNameAndInactiveAndSavesThem()
        Dim b = Login()
        b.Get("Groups/Grouping.aspx?VWBY=Employee")
        b.PostBack("txtGrpID", "", Fields("txtGrpID", "MLGI"))
        ' MLGI is seeded with IsInactive -1, so loading it must fill the name and tick the
        ' inactive box.
        Assert.Contains("value=""ML idle""", Regex.Match(b.Html, "<input[^>]*name=""txtGrpName""[^>]*>").Value)
        Assert.Contains("checked", Regex.Match(b.Html, "<input[^>]*name=""chkInActive""[^>]*>").Value)
        ' Saving with no fields changed must keep the loaded values, so -1 comes back.
        b.PostBack("lnkSave")
        Assert.Equal("ML idle|-1", Value("SELECT EGName || '|' || IsInactive FROM EmployeeGroup WHERE EGID = 'MLGI'"))
    End Sub

    <Fact>
    Public Sub FindShowsTheTimeEntriesThatMatch()
        Dim b = Login()
        b.Get("Wbfrm_Find.aspx")
        ' Choosing the table posts back to load its fields. A search with no keyword then gives
        ' the keyword message instead of results.
        b.PostBack("lb_DataTables", "", Fields("lb_DataTables", "Time Entry"))
        b.PostBack("cmdSearch")
        Assert.Contains("Please make sure you have entered the keyword", b.Html)
        ' The keyword plan is searched in TEDescription. The one seeded entry, Floor plans by MLA,
        ' should match and be shown on the result page.
        b.PostBack("cmdSearch", "", Fields("ddl_values", "TEDescription", "ckb_1", "on", "txt_keyword1", "plan"))
        Assert.EndsWith("Wbfrm_result.aspx", b.Url)
        Assert.Equal({"MLA"}, Column(b, "gridResults", 1).Where(Function(c) c <> "").ToArray())
    End Sub

    <Fact>
    Public Sub ColumnChooserSavesTheColumnsTheUserLeavesTicked()
        Dim b = Login()
        b.Get("TimeExpense/Reviewer.aspx")
        ' The more-columns link is used before the chooser is opened. The chooser is then opened
        ' by its own Get.
        b.PostBack("LnkBtnShowMoreCols")
        b.Get("ColumnChooser.aspx")
        ' The Markup row's checkbox is posted with Nothing as its value, and every other field as
        ' the page gives it.
        b.PostBack("lnkReturn", "", Fields(RowInput(b, "Markup", "chkShowHide"), Nothing))
        Dim setting = Value("SELECT ParamValue FROM BQSTable WHERE ParamName LIKE '%SUPERVISOR_CCREVIEWER'").Split("|"c)
        Dim names = setting(1).Split(","c)
        ' The setting is two '|' parts: flags and column names, each comma-separated. The Markup
        ' flag is read one place before Markup's index in the names. For example, if Markup is
        ' name 3, flag 2 must be False.
        Assert.Equal("False", setting(0).Split(","c)(Array.IndexOf(names, "Markup") - 1))
    End Sub

    <Fact>
    Public Sub EmployeeControlScreensSaveNothingWithoutAChosenEmployee()
        Dim b = Login()
        ' Every Settings value in SecurityTable is taken before the save, so any change to any row
        ' would show.
        Dim before = Value("SELECT group_concat(Settings) FROM SecurityTable")
        b.Get("Project/frmSkipEmployeeControlFor.aspx")
        Assert.Contains("chkActivityScreen", b.Html)
        ' No employee is chosen on the page, so ticking a screen and saving must leave
        ' SecurityTable as it was.
        b.PostBack("lnkSave", "", Fields("chkActivityScreen", "on"))
        Assert.Equal(before, Value("SELECT group_concat(Settings) FROM SecurityTable"))
    End Sub

    <Fact>
    Public Sub EmployeeVendorAndProjectListsSortASecondColumnBothWays()
        Dim b = Login()
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('MLV1', 'Vale', 'Active', -1), ('MLV2', 'Vine', 'Active', -1)")
        Site.Query("INSERT OR IGNORE INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('MLQ1', 'ML first', 'Active'), ('MLQ2', 'ML second', 'Active')")
        SortsDescendingOnTheSecondClickAfterAnotherColumn(b, "Employee/Employee.aspx", "gridEmp")
        SortsDescendingOnTheSecondClickAfterAnotherColumn(b, "Vendor/Vendor.aspx", "gridEmp")
        SortsDescendingOnTheSecondClickAfterAnotherColumn(b, "Project/Project.aspx", "gridProject")
    End Sub

    ''' <summary>The ID column sorted up and down, then the second column (last name, project name) clicked twice shows it descending.</summary>
    Private Sub SortsDescendingOnTheSecondClickAfterAnotherColumn(b As Browser, page As String, grid As String)
        b.Get(page)
        ' The ID header is clicked twice to sort it up and then down. That gives the second column
        ' a different sort to follow.
        b.PostBack(grid & "$ctl01$ctl00")
        b.PostBack(grid & "$ctl01$ctl00")
        b.PostBack(grid & "$ctl01$ctl01")
        b.PostBack(grid & "$ctl01$ctl01")
        ' Index 2 is the last-name or project-name column. Cells that are empty or a lone &nbsp;
        ' are dropped.
        Dim names = Column(b, grid, 2).Where(Function(c) c <> "" AndAlso c <> "&nbsp;").ToArray()
        ' At least two different names are needed, or a descending check of equal values would
        ' pass on its own.
        Assert.NotEqual(names.First(), names.Last())
        Assert.Equal(names.OrderByDescending(Function(n) n, StringComparer.OrdinalIgnoreCase), names)
    End Sub

    <Fact>
    Public Sub GroupPagesSortTheirGroupsBothWays()
        Dim b = Login()
        ' Each kind of group gets two rows. The IDs end in 1 and 2 and the names are zz ML one and
        ' zz ML two, so both sorts can be checked by order in the page.
        Site.Query("INSERT OR IGNORE INTO ClientGroup (CGID, CGName, IsInActive) VALUES ('ZZMLC1', 'zz ML one', 0), ('ZZMLC2', 'zz ML two', 0)")
        Site.Query("INSERT OR IGNORE INTO ProjectGroup (PGID, PGName, IsInActive) VALUES ('ZZMLP1', 'zz ML one', 0), ('ZZMLP2', 'zz ML two', 0)")
        Site.Query("INSERT OR IGNORE INTO EmployeeGroup (EGID, EGName, IsInactive, IsVendorGroup) VALUES ('ZZMLE1', 'zz ML one', 0, 0), ('ZZMLE2', 'zz ML two', 0, 0), ('ZZMLV1', 'zz ML one', 0, -1), ('ZZMLV2', 'zz ML two', 0, -1)")
        SortsTheGroupsDescendingOnTheSecondClick(b, "Client/Client_Edit.aspx", "Client/ClientGroup.aspx", "ZZMLC")
        SortsTheGroupsDescendingOnTheSecondClick(b, "Project/Project.aspx", "Project/ProjectGroup.aspx", "ZZMLP")
        SortsTheGroupsDescendingOnTheSecondClick(b, "Employee/Employee.aspx", "Employee/EmployeeGroup.aspx", "ZZMLE")
        SortsTheGroupsDescendingOnTheSecondClick(b, "Vendor/Vendor.aspx", "Vendor/VendorGroup.aspx", "ZZMLV")
    End Sub

    ''' <summary>Opened from its list, a group page clicked twice on Group ID shows the IDs descending, then twice on Group Name the names.</summary>
    Private Sub SortsTheGroupsDescendingOnTheSecondClick(b As Browser, list As String, page As String, id As String)
        ' Each group page is opened after its list page, the order the helper's summary describes.
        b.Get(list)
        b.Get(page)
        For Each header In {"Group ID", "Group Name"}
            ' The header's target is read from the encoded page once. It is then clicked twice to
            ' sort ascending and then descending.
            Dim link = Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">" & header & "<").Groups(1).Value
            b.PostBack(link)
            b.PostBack(link)
            Dim shown = If(header = "Group ID", {">" & id & "2<", ">" & id & "1<"}, {">zz ML two<", ">zz ML one<"})
            ' The first text must be in the page and no later than the second. For ZZMLC, >ZZMLC2<
            ' must come before >ZZMLC1<. A missing second text gives an upper bound of -1 and
            ' fails.
            Assert.InRange(b.Html.IndexOf(shown(0)), 0, b.Html.IndexOf(shown(1)))
        Next
    End Sub

    <Fact>
    Public Sub GroupsPageRefusesAnEmployeeGroupUnderAVendorGroupsID()
        Dim b = Login()
        ' MLVG is a vendor group, IsVendorGroup -1, in the same EmployeeGroup table the Employee
        ' mode saves to.
        Site.Query("INSERT OR IGNORE INTO EmployeeGroup (EGID, EGName, IsInactive, IsVendorGroup) VALUES ('MLVG', 'ML vendors', 0, -1)")
        b.Get("Groups.aspx?VWBY=Employee")
        ClickImage(b, "cmdSave", "txtGrpID", "MLVG", "txtGrpName", "Staff")
        Assert.Equal("Group already exists.", Alert(b))
    End Sub

    <Fact>
    Public Sub EmployeeGroupClearAllTakesTheEmployeeOutOfItsGroups()
        Dim b = Login()
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('MLK', 'Kim', 'Kent', 'Active', 0)")
        ' MLK is put in MLEG and in ALL, so Clear All has one ordinary group to remove and one ALL
        ' row to keep.
        Site.Query("INSERT OR IGNORE INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID) VALUES ('{7E100000-0000-0000-0000-000000000005}', 'MLK', 'MLEG'), ('{7E100000-0000-0000-0000-000000000006}', 'MLK', 'ALL')")
        b.Get("Employee/Employee.aspx")
        Find(b, "MLK")
        b.PostBack(RowLink(b, "MLK", "ctl00"))
        b.Get("Employee/EmployeeGroup.aspx")
        b.PostBack("lnkClearAll")
        ' Only the ALL membership should remain after Clear All.
        Assert.Equal("ALL", Value("SELECT group_concat(EGID) FROM EmployeeGroupDetail WHERE EmployeeID = 'MLK'"))
    End Sub

    <Fact>
    Public Sub EmployeeCloneOfAnEmployeeWithoutNamedSecurityGetsTheDefaultSecurity()
        Dim b = Login()
        Site.Query("INSERT OR IGNORE INTO Employee (EmployeeID, EmpFName, EmpLName, Status, IsSub) VALUES ('MLN', 'Nia', 'None', 'Active', 0)")
        b.Get("Employee/Employee.aspx")
        ' No employee is selected on the list. The source employee is typed into txtEmpClone
        ' instead.
        b.Get("Employee/EmployeeClone.aspx")
        b.PostBack("lnkSave", "", Fields("txtEmpClone", "MLN", "txtCloneID", "MLN2"))
        Assert.Equal("Nia", Value("SELECT EmpFName FROM Employee WHERE EmployeeID = 'MLN2'"))
        ' MLN has no seeded security rows, yet the clone gets 47, the same count as cloning MLA.
        Assert.Equal("47", Value("SELECT count(*) FROM SecurityTable WHERE EmployeeID = 'MLN2'"))
    End Sub
End Class
