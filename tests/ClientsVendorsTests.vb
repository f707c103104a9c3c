Imports System.Text.RegularExpressions

''' <summary>Clients, vendors, vendor bills and purchase orders, driven through the served pages.</summary>
<Collection("Site")>
Public Class ClientsVendorsTests
    ''' <summary>
    ''' Shared fixture that xUnit hands to every class in the "Site" collection; tests drive its
    ''' pages through a Browser and read or seed its database directly with Site.Query.
    ''' </summary>
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>Clicks an image button (posted as name.x / name.y).</summary>
    Private Shared Function ClickImage(b As Browser, name As String, ParamArray pairs() As String) As String
        ' Fields turns the alternating name/value pairs into the posted form; the two coordinate
        ' keys are then added because a browser posts an image-button click as name.x and name.y,
        ' and any position marks the click.
        Dim d = Fields(pairs)
        d(name & ".x") = "1"
        d(name & ".y") = "1"
        ' Callers mostly ignore the returned text and read b.Html after the post instead.
        Return b.Post(d)
    End Function

    ''' <summary>The postback target of the link labelled label in the grid row that holds key.</summary>
    Private Shared Function RowLink(b As Browser, grid As String, key As String, label As String) As String
        ' Cuts out the table with the given id, up to its first closing tag; Singleline lets the
        ' dot cross the newlines inside the grid markup.
        Dim table = Regex.Match(b.Html, "<table[^>]*id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
        For Each row As Match In Regex.Matches(table, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            ' A row counts when the key is a cell's whole text or is followed by a space, so key
            ' CVB1 does not pick a row showing CVB10. The first such row wins.
            If row.Value.Contains(">" & key & "<") OrElse row.Value.Contains(">" & key & " ") Then
                ' Reads the first __doPostBack argument from the HTML-encoded href (&#39; is the
                ' apostrophe) of the link whose text starts with label; if that row has no such
                ' link, the failed match gives "".
                Return Regex.Match(row.Value, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">" & label).Groups(1).Value
            End If
        Next
        ' No row holds the key, so the caller posts back with an empty target.
        Return ""
    End Function

    Private Shared Function BillNumber(b As Browser) As String
        ' Takes the value attribute of the txtBillNo input tag. The page fills the number in on
        ' open, so NewBill reads it before any postback and the tests find the saved bill by it;
        ' there is "" when the attribute is absent.
        Return Regex.Match(Regex.Match(b.Html, "<input[^>]*name=""txtBillNo""[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value
    End Function

    Private Function Value(sql As String) As String
        Dim t = Site.Query(sql)
        ' First column of the first row as text, "" when there are no rows; a NULL also gives "",
        ' since DBNull prints as empty. Tests join several columns with '|' in SQL so that one
        ' string checks them all.
        Return If(t.Rows.Count = 0, "", t.Rows(0)(0).ToString())
    End Function

    Private Sub Vendor(id As String, name As String)
        ' Vendors are Employee rows with IsSub -1 (true). The id and name are pasted into the SQL
        ' literal, so they must not contain an apostrophe.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub, LastUpdated) VALUES ('" & id & "', '" & name & "', 'Active', -1, '2026-01-01')")
    End Sub

    Private Sub LinesData()
        ' Several tests call this on the same database, so the check on project CVP keeps the
        ' three rows from being inserted twice and failing on a duplicate key.
        If Value("SELECT COUNT(*) FROM Project WHERE ProjectID='CVP'") = "1" Then Return
        ' The cost rate of 40 and the expense cost of 0.5 drive the totals asserted later: for
        ' example, 2 h × 40 = 80 plus 120 × 0.5 = 60 gives $140.00.
        Site.Query("INSERT INTO Activity (ActivityID, ActivityDescription, AC_CostRate, ActivityBillable, IsInactive) VALUES ('CVDES', 'Design', 40, -1, 0)")
        Site.Query("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable, IsInactive) VALUES ('CVMIL', 'Mileage', 0.5, -1, 0)")
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ClientID, EmployeeID, ProjectStatus) VALUES ('CVP', 'Main St', 'CVC', 'SUPERVISOR', 'Active')")
    End Sub

    ''' <summary>Opens a new bill for the vendor and saves one line per (item, units, service) on it; returns the bill number.</summary>
    Private Shared Function NewBill(b As Browser, vendor As String, ParamArray lines()() As String) As String
        b.Get("VendorBills/frmVendorBills.aspx")
        ' Read before the vendor postback, while the page still shows the number it proposed.
        Dim bill = BillNumber(b)
        b.PostBack("txtVendorID", "", Fields("txtVendorID", vendor))
        For i = 0 To lines.Length - 1
            ' The first line uses the blank line the page opened with. Each later line first
            ' clicks the grid's btnAdd image, whose full name carries a row index and so is looked
            ' up in the current HTML.
            If i > 0 Then ClickImage(b, Regex.Match(b.Html, "name=""(gridVendorBills[^""]*btnAdd)""").Groups(1).Value)
            ' Each line is {item ID, units, kind}; "S" marks a service (an activity, stored as
            ' time), and anything else is an expense.
            Dim service = lines(i)(2) = "S"
            b.PostBack("txtProj", "", Fields("txtProj", "CVP"))
            ' The service box is sent as "on" only for services; for expenses it is left out of
            ' the post, as a browser leaves out an unticked box.
            b.PostBack("txtActivity", "", If(service, Fields("txtActivity", lines(i)(0), "chkdServiceOrExp", "on"), Fields("txtActivity", lines(i)(0))))
            ' Each post carries only the fields passed, so the service tick is repeated with the
            ' units for the save.
            ClickImage(b, "cmdSave", If(service, {"txtUnits", lines(i)(1), "chkdServiceOrExp", "on"}, {"txtUnits", lines(i)(1)}))
        Next
        ' Returns the number read at open, not whatever the page shows after the saves.
        Return bill
    End Function

    <Fact>
    Public Sub ClientIsAddedOnlyWithAnID()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ' A save with a company but no ID must be refused with a message and no Client row, as the
        ' last assert checks.
        ClickImage(b, "cmdSave", "txtCliCo", "No ID Inc")
        Assert.Contains("Client ID is a required field", b.Html)
        ClickImage(b, "cmdSave", "txtCliID", "CVA", "txtCliCo", "Acme Corp", "txtCliCity", "Springfield", "txtOther1", "blue")
        ' A successful save redirects to the edit page for the new ID.
        Assert.Contains("Client_Edit.aspx?ClientID=CVA", b.Url)
        Assert.Equal("Acme Corp|Springfield|blue|Active", Value("SELECT ClientCompany || '|' || ClientCity || '|' || ClientOther1 || '|' || Status FROM Client WHERE ClientID='CVA'"))
        ' A new client is expected to join the ALL client group exactly once.
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ClientGroupDetail WHERE ClientID='CVA' AND CGID='ALL'"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Client WHERE ClientCompany='No ID Inc'"))
    End Sub

    ''' <summary>A new client saved with no term while another tab has opened a client with a term: the new client has none.</summary>
    <Fact>
    Public Sub ClientSavedWithNoTermTakesNoneFromAClientOpenedInAnotherTab()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO TermsTable (TermID, Name, GraceDays) VALUES ('{11111111-1111-1111-1111-1111111111D1}', 'CV Net 30', 30)")
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status, TermID) VALUES ('CVT1', 'Termed', 'Active', '{11111111-1111-1111-1111-1111111111D1}')")
        ' The blank page is opened and its HTML kept. The termed client is then opened in the same
        ' session, as a second tab would do, before the kept HTML is restored, so the next post
        ' comes from the blank form.
        Dim opened = b.Get("Client/Client_Edit.aspx")
        b.Get("Client/Client_Edit.aspx?ClientID=CVT1")
        b.Html = opened
        ClickImage(b, "cmdSave", "txtCliID", "CVT2", "txtCliCo", "No term")
        ' IFNULL turns a missing term into '', so "|No term" means the new client has no TermID
        ' and did not take the other client's.
        Assert.Equal("|No term", Value("SELECT IFNULL(TermID, '') || '|' || ClientCompany FROM Client WHERE ClientID='CVT2'"))
    End Sub

    <Fact>
    Public Sub ClientIsShownAndUpdated()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "CVB", "txtCliCo", "Bolt Ltd")
        ' After the save, the page shows the saved company in its box.
        Assert.Contains("value=""Bolt Ltd""", b.Html)
        ' Only the changed fields are posted; the update works on the client the page already has
        ' open.
        ClickImage(b, "cmdUpdate", "txtCliCo", "Bolt Limited", "txtMsgOnInvoice", "Thanks")
        ' Checks for the page's error text exactly as it is spelled.
        Assert.DoesNotContain("Error! Ocurred", b.Html)
        Assert.Equal("Bolt Limited|Thanks", Value("SELECT ClientCompany || '|' || MessageOnInvoice FROM Client WHERE ClientID='CVB'"))
    End Sub

    <Fact>
    Public Sub ClientWithApostrophesIsSavedAndUpdatedAsTyped()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ' Apostrophes in the ID, company and message must be stored as typed; the check query
        ' doubles the one in 'CV''O' to write it as an SQL literal.
        ClickImage(b, "cmdSave", "txtCliID", "CV'O", "txtCliCo", "O'Brien Ltd", "txtMsgOnInvoice", "Don't wait")
        ' The client-manager box is stored in the client's EmployeeID column, as the query below
        ' reads it.
        ClickImage(b, "cmdUpdate", "txtCliCity", "Cork", "txtcClientManager", "O'NEIL")
        Assert.Equal("O'Brien Ltd|Don't wait|O'NEIL|Cork", Value("SELECT ClientCompany || '|' || MessageOnInvoice || '|' || EmployeeID || '|' || ClientCity FROM Client WHERE ClientID='CV''O'"))
    End Sub

    <Fact>
    Public Sub ClientUpdateKeepsADateTypedInACustomFieldAsTyped()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "CVU", "txtCliCo", "Umber", "txtOther1", "3/4/2020")
        ' The custom field keeps the text as typed; a date-like value is not reformatted on
        ' update.
        ClickImage(b, "cmdUpdate", "txtOther1", "5/6/2021")
        Assert.Equal("5/6/2021", Value("SELECT ClientOther1 FROM Client WHERE ClientID='CVU'"))
    End Sub

    <Fact>
    Public Sub ClientSaveAutoAddsItsProject()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ' Ticking auto-add posts back so the page can show the new-project fields, and the refusal
        ' message must not appear for the supervisor.
        b.PostBack("chkAutoAdd", "", Fields("chkAutoAdd", "on", "txtCliID", "CVE", "txtCliCo", "Elm Co"))
        Assert.DoesNotContain("You do not have Permission to Add new project", b.Html)
        ' The box is ticked again on save because the post carries only the fields given here.
        ClickImage(b, "cmdSave", "chkAutoAdd", "on", "txtProjCode", "CVE", "txtcClientManager", "SUPERVISOR")
        ' Project code CVE becomes project ID "CVE:"; the project takes the client's ID, the
        ' company as its name, and the chosen manager.
        Assert.Equal("CVE|Elm Co|SUPERVISOR", Value("SELECT ClientID || '|' || ProjectName || '|' || EmployeeID FROM Project WHERE ProjectID='CVE:'"))
    End Sub

    ''' <summary>
    ''' Auto-add ticked on a page opened before the right to add projects was taken (the page opened again in another tab
    ''' reads the rights anew): the box and the new project's fields go back.
    ''' </summary>
    <Fact>
    Public Sub ClientAutoAddRefusedHidesTheNewProjectFields()
        Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('CVNP', 'No projects', 'Active')")
        ' The user first gets the rights rows SecurityRows builds with no module arguments, and
        ' the page is opened and kept under those rights.
        Site.Query(Session.SecurityRows("CVNP"))
        Dim u = Session.LoginWithSecurityOn(Site, "CVNP")
        Dim opened = u.Get("Client/Client_Edit.aspx")
        Site.Query("DELETE FROM SecurityTable WHERE EmployeeID = 'CVNP'")
        ' The rights rows are replaced before the page is opened again, so the server reads the
        ' new rows; the kept HTML is then restored, as an older tab would still show it.
        Site.Query(Session.SecurityRows("CVNP", 6, 13))
        u.Get("Client/Client_Edit.aspx")
        u.Html = opened
        u.PostBack("chkAutoAdd", "", Fields("chkAutoAdd", "on", "txtCliID", "CVNP", "txtCliCo", "Nop Co"))
        Assert.Contains("You do not have Permission to Add new project", u.Html)
        ' After the refusal, the page must no longer render the project-code box.
        Assert.DoesNotContain("id=""txtProjCode""", u.Html)
    End Sub

    <Fact>
    Public Sub ClientAccountShowsItsHours()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('CVH', 'Hours Co', 'Active')")
        Site.Query("INSERT INTO Project (ProjectID, ClientID, ProjectStatus) VALUES ('CVHP', 'CVH', 'Active')")
        ' TEHours 2.5 and aHours 3 differ, so the asserted 2.50 shows which column the account box
        ' sums, formatted with two decimals.
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours) VALUES ('{11111111-1111-1111-1111-1111111111C1}', 'SUPERVISOR', 'CVHP', '2026-01-05', 2.5, 3)")
        b.Get("Client/Client_Edit.aspx?ClientID=CVH")
        Assert.Contains("value=""2.50""", Regex.Match(b.Html, "<input[^>]*name=""lblTEHours""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub ClientIsClonedUnderANewID()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "CVK", "txtCliCo", "Kite Co", "txtCliCity", "Ogden")
        b.Get("Client/ClientClone.aspx")
        ' The clone page gets no ID in its URL; it works from the client just saved in this
        ' session, and first refuses the existing ID CVK.
        ClickImage(b, "cmbSave", "txtCloneID", "CVK")
        Assert.Contains("duplicate Client ID", b.Html)
        ClickImage(b, "cmbSave", "txtCloneID", "CVK2")
        Assert.Equal("Kite Co|Ogden", Value("SELECT ClientCompany || '|' || ClientCity FROM Client WHERE ClientID='CVK2'"))
        ' The clone is expected to join exactly one group.
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ClientGroupDetail WHERE ClientID='CVK2'"))
    End Sub

    <Fact>
    Public Sub ClientContactIsCloned()
        Dim b = Session.LoginAsSupervisor(Site)
        ' The contact is marked main (-1); the clone is expected to come out with CliConMain 0.
        Site.Query("INSERT INTO ClientContact (CliConID, ClientID, CliConMain, CliConFName, CliConLName) VALUES ('CVCC', 'CVA', -1, 'Bob', 'Smith')")
        b.Get("Client/Client_Edit.aspx")
        b.Get("Client/ClientContactClone.aspx")
        ClickImage(b, "cmbSave", "txtcClientConID", "CVCC", "txtCloneID", "CVCC2")
        Assert.Equal("Bob Smith 0", Value("SELECT CliConFName || ' ' || CliConLName || ' ' || CliConMain FROM ClientContact WHERE CliConID='CVCC2'"))
    End Sub

    <Fact>
    Public Sub ClientJoinsAGroup()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO ClientGroup (CGID, CGName, IsInActive, IncludesAll) VALUES ('CVG', 'East', 0, 0)")
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "CVD", "txtCliCo", "Dune")
        b.Get("Client/ClientGroup.aspx")
        ' Finds the checkbox whose row shows CVG in the next cell; the tempered (?!<tr) keeps the
        ' match from running into a following row.
        Dim box = Regex.Match(b.Html, "name=""(gridGroup\$ctl\d+\$chkSel)""(?:(?!<tr).)*?</td><td>CVG<", RegexOptions.Singleline).Groups(1).Value
        ClickImage(b, "cmdSave", box, "on", "Hidden1", "1")
        ' Saved a second time, the client must still appear once in each group.
        ClickImage(b, "cmdSave", "Hidden1", "1") ' saved again: the client stays once in each group
        ' The inner ORDER BY fixes the order group_concat sees, so the expected list is
        ' alphabetical.
        Assert.Equal("ALL,CVG", Value("SELECT group_concat(CGID) FROM (SELECT CGID FROM ClientGroupDetail WHERE ClientID='CVD' ORDER BY CGID)"))
    End Sub

    ''' <summary>The tag of the box in the grid row whose cell shows the text.</summary>
    Private Shared Function GroupBox(b As Browser, box As String, text As String) As String
        ' Returns the whole input tag, so callers can test its checked attribute or pull out its
        ' name. The lookahead needs the text cell in the same row; "" means no such box.
        Return Regex.Match(b.Html, "<input[^>]*name=""gridGroup\$ctl\d+\$" & box & """[^>]*>(?=(?:(?!<tr).)*?<td>" & text & "<)", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub ClientGroupsShowTheClientsGroupsAfterSorting()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO ClientGroup (CGID, CGName, IsInActive, IncludesAll) VALUES ('CVS', 'Sorted', 0, 0)")
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('CVSC', 'Sorted client', 'Active')")
        Site.Query("INSERT INTO ClientGroupDetail (CGDetailID, CGID, ClientID) VALUES ('{11111111-1111-1111-1111-1111111111A1}', 'CVS', 'CVSC')")
        b.Get("Client/ClientGroup.aspx")
        ' Choosing the client posts back, and its existing membership in CVS must show as a ticked
        ' box.
        b.PostBack("txtcClientIDGr", "", Fields("txtcClientIDGr", "CVSC"))
        Assert.Contains("checked", GroupBox(b, "chkSel", "CVS"))
        ' Clicks the "Group ID" header to sort; the tick must survive the rebinding.
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Group ID<").Groups(1).Value)
        Assert.Contains("checked", GroupBox(b, "chkSel", "CVS"))
    End Sub

    ''' <summary>Ten groups CVZn (client) or CVYn (vendor), so that the last ones fall on the second page.</summary>
    Private Sub TenGroups(prefix As String, vendor As Boolean)
        For n = 1 To 10
            ' n.ToString("00") gives IDs 01 to 10, so they sort in number order. Vendor groups add
            ' IsVendorGroup -1 ahead of the shared IsInActive and IncludesAll zeros.
            Site.Query(If(vendor, "INSERT INTO EmployeeGroup (EGID, EGName, IsVendorGroup, IsInActive, IncludesAll) VALUES ('", "INSERT INTO ClientGroup (CGID, CGName, IsInActive, IncludesAll) VALUES ('") & prefix & n.ToString("00") & "', 'Paged', " & If(vendor, "-1, ", "") & "0, 0)")
        Next
    End Sub

    Private Shared Function SecondPage(b As Browser) As String
        ' The pager link labelled 2; its target has two ctl segments, unlike the row controls.
        Return Regex.Match(b.Html, "__doPostBack\(&#39;(gridGroup\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">2</a>").Groups(1).Value
    End Function

    <Fact>
    Public Sub ClientGroupsPastTheFirstPageCanBeTicked()
        Dim b = Session.LoginAsSupervisor(Site)
        TenGroups("CVZ", False)
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('CVPC', 'Paged client', 'Active')")
        b.Get("Client/Client_Edit.aspx")
        b.Get("Client/ClientGroup.aspx")
        b.PostBack("txtcClientIDGr", "", Fields("txtcClientIDGr", "CVPC"))
        b.PostBack(SecondPage(b))
        ' Only the second-page box for CVZ10 is ticked, and only that group must be stored.
        ClickImage(b, "cmdSave", Regex.Match(GroupBox(b, "chkSel", "CVZ10"), "name=""([^""]+)""").Groups(1).Value, "on", "Hidden1", "1")
        Assert.Equal("CVZ10", Value("SELECT group_concat(CGID) FROM ClientGroupDetail WHERE ClientID='CVPC'"))
    End Sub

    <Fact>
    Public Sub VendorGroupsPastTheFirstPageCanBeTicked()
        Dim b = Session.LoginAsSupervisor(Site)
        TenGroups("CVY", True)
        Vendor("CVPV", "Paged vendor")
        b.Get("Vendor/Vendor.aspx")
        b.Get("Vendor/VendorGroup.aspx")
        b.PostBack("txtEmpGrp", "", Fields("txtEmpGrp", "CVPV"))
        b.PostBack(SecondPage(b))
        ' The same paging check for vendor groups; this page is posted without Hidden1.
        ClickImage(b, "cmdSave", Regex.Match(GroupBox(b, "chkSel", "CVY10"), "name=""([^""]+)""").Groups(1).Value, "on")
        Assert.Equal("CVY10", Value("SELECT group_concat(EGID) FROM EmployeeGroupDetail WHERE EmployeeID='CVPV'"))
    End Sub

    <Fact>
    Public Sub VendorGroupsRemovesEveryUntickedGroup()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVRV", "Regrouped vendor")
        Site.Query("INSERT INTO EmployeeGroup (EGID, EGName, IsVendorGroup, IsInActive, IncludesAll) VALUES ('CVR1', 'One', -1, 0, 0), ('CVR2', 'Two', -1, 0, 0), ('CVR3', 'Three', -1, 0, 0)")
        Site.Query("INSERT INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID) VALUES ('{11111111-1111-1111-1111-1111111111B1}', 'CVRV', 'CVR1'), ('{11111111-1111-1111-1111-1111111111B2}', 'CVRV', 'CVR2'), ('{11111111-1111-1111-1111-1111111111B3}', 'CVRV', 'CVR3')")
        b.Get("Vendor/Vendor.aspx")
        b.Get("Vendor/VendorGroup.aspx")
        b.PostBack("txtEmpGrp", "", Fields("txtEmpGrp", "CVRV"))
        Dim name = Function(id As String) Regex.Match(GroupBox(b, "chkSel", id), "name=""([^""]+)""").Groups(1).Value
        ' The boxes for CVR1 and CVR2 are passed with Nothing as their value, and CVR3's box is
        ' not passed; the assert expects only CVR3 to remain.
        ClickImage(b, "cmdSave", name("CVR1"), Nothing, name("CVR2"), Nothing)
        Assert.Equal("CVR3", Value("SELECT group_concat(EGID) FROM EmployeeGroupDetail WHERE EmployeeID='CVRV'"))
    End Sub

    <Fact>
    Public Sub VendorsAreFoundSortedAndDeleted()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVV1", "Adams") : Vendor("CVV2", "Brown") : Vendor("CVV3", "Clark")
        ' Making CVV3 a project's manager is what makes its delete refused below.
        Site.Query("INSERT INTO Project (ProjectID, EmployeeID) VALUES ('CVMGR', 'CVV3')")
        b.Get("Vendor/Vendor.aspx")
        ' Find with an ID shows that vendor and hides the others.
        ClickImage(b, "cmdFind", "txtFind", "CVV2")
        Assert.Contains(">CVV2<", b.Html)
        Assert.DoesNotContain(">CVV1<", b.Html)
        ClickImage(b, "cmdFind", "txtFind", "")
        ' The first gridEmp ctl00 postback in the page is a header sort link; it is clicked twice,
        ' and after the second click CVV3 is expected ahead of CVV1.
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gridEmp\$ctl\d+\$ctl00)&#39;").Groups(1).Value)
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gridEmp\$ctl\d+\$ctl00)&#39;").Groups(1).Value)
        Assert.True(b.Html.IndexOf(">CVV3<") < b.Html.IndexOf(">CVV1<"))
        ' Finds the row that shows the ID without crossing a row end, then takes the name of its
        ' delete image.
        Dim delete = Function(id As String) Regex.Match(Regex.Match(b.Html, "<tr>(?:(?!</tr>).)*>" & id & "<.*?</tr>", RegexOptions.Singleline).Value, "name=""([^""]*imgDeleteButton)""").Groups(1).Value
        ClickImage(b, delete("CVV3"))
        Assert.Contains("assigned as a Project Manager", b.Html)
        ClickImage(b, delete("CVV1"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Employee WHERE EmployeeID='CVV1'"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM Employee WHERE EmployeeID='CVV3'"))
    End Sub

    <Fact>
    Public Sub VendorJoinsAGroupAndIsCloned()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVW", "Walt")
        Site.Query("INSERT INTO EmployeeGroup (EGID, EGName, IsVendorGroup, IsInActive, IncludesAll) VALUES ('CVVG', 'Haulers', -1, 0, 0)")
        b.Get("Vendor/Vendor.aspx")
        ClickImage(b, "cmdFind", "txtFind", "CVW")
        ' Selecting the vendor in the grid is what the group and clone pages then act on.
        b.PostBack(RowLink(b, "gridEmp", "CVW", "Select"))
        b.Get("Vendor/VendorGroup.aspx")
        Dim box = Regex.Match(b.Html, "name=""(gridGroup\$ctl\d+\$chkSel)""(?:(?!<tr).)*?</td><td>CVVG<", RegexOptions.Singleline).Groups(1).Value
        ClickImage(b, "cmdSave", box, "on")
        Assert.Equal("1", Value("SELECT COUNT(*) FROM EmployeeGroupDetail WHERE EmployeeID='CVW' AND EGID='CVVG'"))
        b.Get("Vendor/VendorClone.aspx")
        ClickImage(b, "cmbSave", "txtCloneID", "CVW.2")
        ' An ID with a dot is refused before the clone is made.
        Assert.Contains("Please enter valid VendorID", b.Html)
        b.PostBack("lnkSave", "", Fields("txtCloneID", "CVW2"))
        ' The clone keeps the last name and the vendor flag IsSub -1.
        Assert.Equal("Walt -1", Value("SELECT EmpLName || ' ' || IsSub FROM Employee WHERE EmployeeID='CVW2'"))
    End Sub

    <Fact>
    Public Sub VendorBillIsSavedWithItsLinesAndItsLinesDeleted()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB1", "Bill vendor")
        ' 2 h of design at 40 = 80 and 120 miles at 0.5 = 60, so the total is 140.
        Dim bill = NewBill(b, "CVB1", {"CVDES", "2", "S"}, {"CVMIL", "120", "E"})
        Assert.Contains("Total Amount: $140.00", b.Html)
        Dim id = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "' AND VendorID='CVB1')"
        ' The service line becomes a TimeEntry with the activity's cost rate and isSub -1, linked
        ' to the bill.
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry WHERE TEHours = 2 AND TECostRate = 40 AND isSub = -1 AND ActivityID = 'CVDES' AND VendorBillID = " & id))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ExpenseLog WHERE ELUnits = 120 AND ELCost = 0.5 AND ExpID = 'CVMIL' AND VendorBillID = " & id))
        b.PostBack(RowLink(b, "gridVendorBills", "CVMIL", "Delete"))
        ' Deleting a line asks for confirmation; OK removes the expense, leaving the 80 of time.
        b.Click("cmdAlertOk")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM ExpenseLog WHERE VendorBillID = " & id))
        Assert.Contains("Total Amount: $80.00", b.Html)
        ' Deleting the bill must also remove its time entries.
        ClickImage(b, "cmdDelete")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM VendorBill WHERE VendorID='CVB1'"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID='CVB1'"))
    End Sub

    <Fact>
    Public Sub VendorBillLineWithATypedActivityIsSavedAsTime()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB3", "Typing vendor")
        b.Get("VendorBills/frmVendorBills.aspx")
        Dim bill = BillNumber(b)
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "CVB3"))
        b.PostBack("txtProj", "", Fields("txtProj", "CVP"))
        b.PostBack("txtActivity", "", Fields("txtActivity", "CVDES"))
        ' Built by hand without the service box: a typed activity is still saved as time, and no
        ' expense row is made.
        ClickImage(b, "cmdSave", "txtUnits", "3")
        Dim id = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "' AND VendorID='CVB3')"
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry WHERE TEHours = 3 AND TECostRate = 40 AND ActivityID = 'CVDES' AND VendorBillID = " & id))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM ExpenseLog WHERE VendorBillID = " & id))
    End Sub

    <Fact>
    Public Sub VendorBillLineEditedKeepsItsItemAndChargesTheNewUnits()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB4", "Editing vendor")
        Dim bill = NewBill(b, "CVB4", {"CVMIL", "120", "E"}, {"CVDES", "2", "S"})
        Dim id = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "' AND VendorID='CVB4')"
        b.PostBack(RowLink(b, "gridVendorBills", "CVMIL", "Select"))
        ClickImage(b, "cmdSave", "txtUnits", "100")
        ' In SQLite a true comparison gives 1. 100 units at 0.5 must charge 50, and the line must
        ' keep item CVMIL.
        Assert.Equal("CVMIL|1", Value("SELECT ExpID || '|' || (ELUnits = 100 AND ELChgAmt = 50) FROM ExpenseLog WHERE VendorBillID = " & id))
        b.PostBack(RowLink(b, "gridVendorBills", "CVDES", "Select"))
        ClickImage(b, "cmdSave", "txtUnits", "5")
        Assert.Equal("CVDES|1", Value("SELECT ActivityID || '|' || (TEHours = 5) FROM TimeEntry WHERE VendorBillID = " & id))
    End Sub

    <Fact>
    Public Sub VendorBillExpenseLineEditedKeepsTheTaxOfAnExpenseWithoutMarkup()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVBT", "Taxed vendor")
        ' The expense costs 10 with no markup (NULL) and a 10 tax rate.
        Site.Query("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpMarkup, ExpBillable, IsInactive, Tax1_Rate) VALUES ('CVTAX', 'Permit', 10, NULL, -1, 0, 10)")
        NewBill(b, "CVBT", {"CVTAX", "2", "E"})
        b.PostBack(RowLink(b, "gridVendorBills", "CVTAX", "Select"))
        ClickImage(b, "cmdSave", "txtUnits", "3")
        ' 3 units × 10 = 30, plus 10% tax = 33.00; %g prints 3 and 10 without decimals, so the tax
        ' rate is kept after the edit.
        Assert.Equal("3|10|33.00", Value("SELECT printf('%g|%g|%.2f', ELUnits, ELTax1, ELChgAmt) FROM ExpenseLog WHERE EmployeeID='CVBT'"))
    End Sub

    <Fact>
    Public Sub VendorBillNeedsAProjectAndItemForALine()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVB2", "Lineless")
        b.Get("VendorBills/frmVendorBills.aspx")
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "CVB2"))
        ' Saving with only a reference still stores the bill header, but warns that a line needs a
        ' project and an activity.
        ClickImage(b, "cmdSave", "txtReference", "R1")
        Assert.Contains("Please Enter Project Id and Activity Id", b.Html)
        Assert.Equal("R1", Value("SELECT BillRef FROM VendorBill WHERE VendorID='CVB2'"))
    End Sub

    ''' <summary>A purchase order for the vendor: one service line (10 h at 40) and one expense line (100 at 0.5).</summary>
    Private Sub PurchaseOrder(po As String, vendor As String, n As Integer)
        LinesData()
        ' n is the last digit of the GUIDs, keeping each test's order and detail keys apart; 460
        ' selects order 1's details by that digit.
        Site.Query("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID, ProjectID, ShipToType, ShipToAddress, ApprovalStatus, IsInActive, POMemo) VALUES ('{11111111-1111-1111-1111-11111111111" & n & "}', '" & po & "', '2026-12-01', '" & vendor & "', 'CVP', 0, '1 Main St', 2, 0, 'Order')")
        ' Detail CVDES has ItemType 1 and CVMIL has ItemType 0; the units and rates give 10 × 40
        ' and 100 × 0.5.
        Site.Query("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ItemID, ItemType, ProjectID, Description, Units, Rate) VALUES ('{22222222-2222-2222-2222-22222222222" & n & "}', '{11111111-1111-1111-1111-11111111111" & n & "}', 'CVDES', 1, 'CVP', 'Design hours', 10, 40), ('{33333333-3333-3333-3333-33333333333" & n & "}', '{11111111-1111-1111-1111-11111111111" & n & "}', 'CVMIL', 0, 'CVP', 'Mileage', 100, 0.5)")
    End Sub

    <Fact>
    Public Sub ReceivingCanCreateTheVendorBill()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVR2", "Receiver two") : PurchaseOrder("CVPO2", "CVR2", 2)
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=CVPO2")
        ' Receive puts the CVDES row into edit mode; its Update link and units box are then found
        ' in the new HTML.
        b.PostBack(RowLink(b, "GridPODetail", "CVDES", "Receive"))
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(GridPODetail\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Update").Groups(1).Value, "",
                   Fields(Regex.Match(b.Html, "name=""(GridPODetail\$ctl\d+\$TxtBxunitsRcvd)""").Groups(1).Value, "4", "ChkBxCreateVndrBill", "on"))
        ' Receiving 4 units with the create-bill box ticked must make a bill, a 4-hour billable
        ' time entry (TEBill -1), and a received row of 4, all linked.
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry t JOIN VendorBill v ON v.VendorBillID = t.VendorBillID JOIN PurchaseOrderReceived r ON r.VendorBillID = v.VendorBillID WHERE v.VendorID = 'CVR2' AND t.TEHours = 4 AND r.UnitsReceived = 4 AND t.TEBill = -1"))
    End Sub

    <Fact>
    Public Sub ReceiveOpenedFromTheHistoryLinkEditsTheClickedRow()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVR3", "Receiver three") : PurchaseOrder("CVPO3", "CVR3", 3)
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('CVQ', 'Side St', 'Active')")
        ' Moves the mileage line to a different project before the page is opened from the history
        ' link.
        Site.Query("UPDATE PurchaseOrderDetail SET ProjectID = 'CVQ' WHERE PODetailID = '{33333333-3333-3333-3333-333333333333}'")
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=CVPO3&RIcaldFrm=POHistry")
        b.PostBack(RowLink(b, "GridPODetail", "CVDES", "Receive"))
        ' The one row showing an Update link is the row in edit mode; it must be the clicked CVDES
        ' row.
        Dim edited = Regex.Matches(b.Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().First(Function(r) r.Value.Contains(">Update<")).Value
        Assert.Contains(">CVDES<", edited)
    End Sub

    <Fact>
    Public Sub ItemsAreReceivedBilledAndShownInTheHistory()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("CVR", "Receiver") : PurchaseOrder("CVPO1", "CVR", 1)
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=CVPO1")
        Assert.Contains("value=""CVR""", b.Html)
        b.PostBack("CheckBox1", "", Fields("CheckBox1", "on"))
        ' Rows ctl02 and ctl03 are the first two grid rows; they get 3 and 20 units.
        ClickImage(b, "cmdSave", "GridPODetail$ctl02$ChckApply", "on", "GridPODetail$ctl02$TxtBxunitsRcvd", "3", "GridPODetail$ctl03$ChckApply", "on", "GridPODetail$ctl03$TxtBxunitsRcvd", "20")
        ' 3 + 20 = 23 units received, still with no bill.
        Assert.Equal("23", Value("SELECT SUM(UnitsReceived) FROM PurchaseOrderReceived WHERE VendorBillID IS NULL AND PODetailID LIKE '{%1}'"))
        b.Get("VendorBills/frmVendorBills.aspx")
        Dim bill = BillNumber(b)
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "CVR"))
        Assert.Contains("received items without a bill", b.Html)
        b.Click("cmdPnlOk")
        ' Accepting the received items puts them on the new bill: 3 × 40 = 120 plus 20 × 0.5 = 10
        ' gives 130.
        ClickImage(b, "cmdOk", "HiddenFieldUnReceivedPOs", "True")
        Assert.Contains("Total Amount: $130.00", b.Html)
        Assert.Equal("2", Value("SELECT COUNT(*) FROM PurchaseOrderReceived WHERE VendorBillID = (SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "')"))
        b.Get("PurchaseOrder/POTransHistory.aspx?ParamPONumber=CVPO1")
        ' The history must list both lines as billed and as received.
        Assert.Equal(2, Regex.Matches(b.Html, ">Billed</td>").Count)
        Assert.Equal(2, Regex.Matches(b.Html, ">Received</td>").Count)
    End Sub

    <Fact>
    Public Sub PagesPrintTheirReports()
        Dim b = Session.LoginAsSupervisor(Site)
        For Each page In {"Vendor/Vendor.aspx", "Client/Client_Edit.aspx", "VendorBills/frmVendorBills.aspx", "PurchaseOrder/POTransHistory.aspx"}
            b.Get(page)
            ClickImage(b, "cmdPrint")
            ' Each page's print image must lead to the report viewer.
            Assert.Contains("WebiReports/Report_View.aspx", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub ClientAutoAddedProjectUnderATakenIDJoinsTheAllGroup()
        Dim b = Session.LoginAsSupervisor(Site)
        ' Project ID "CVJ:" is already taken, so the auto-added project is expected under "CVJ:1".
        Site.Query("INSERT INTO Project (ProjectID, ProjectCode, ClientID, ProjectStatus) VALUES ('CVJ:', 'CVJ', 'CVA', 'Active')")
        b.Get("Client/Client_Edit.aspx")
        b.PostBack("chkAutoAdd", "", Fields("chkAutoAdd", "on", "txtCliID", "CVJ", "txtCliCo", "Jay Co"))
        ClickImage(b, "cmdSave", "chkAutoAdd", "on", "txtProjCode", "CVJ", "txtcClientManager", "SUPERVISOR")
        Assert.Equal("CVJ", Value("SELECT ClientID FROM Project WHERE ProjectID='CVJ:1'"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ProjectGroupDetail WHERE ProjectID='CVJ:1' AND PGID='ALL'"))
    End Sub

    <Fact>
    Public Sub VendorBillLineKeepsItsTimeWhenAUserWithoutUpdateRightTurnsItIntoAnExpense()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB6", "Guarded vendor")
        NewBill(b, "CVB6", {"CVDES", "2", "S"})
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('CVNU', 'No update', 'Active')")
        ' The rights rows from SecurityRows("CVNU", 46, 1) are in force for this user only.
        Site.Query(Session.SecurityRows("CVNU", 46, 1))
        Dim u = Session.LoginWithSecurityOn(Site, "CVNU")
        ' The bill ID is passed without its braces.
        u.Get("VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & Value("SELECT VendorBillID FROM VendorBill WHERE VendorID='CVB6'").Trim("{"c, "}"c))
        u.PostBack(RowLink(u, "gridVendorBills", "CVDES", "Select"))
        u.PostBack("txtActivity", "", Fields("txtActivity", "CVMIL"))
        ClickImage(u, "cmdSave", "txtUnits", "7")
        ' After changing the line to an expense item and saving, the original 2-hour time entry
        ' must still be there.
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID='CVB6' AND TEHours = 2"))
    End Sub

    <Fact>
    Public Sub VendorBillLineEditedTakesTheNewBillDate()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB5", "Dating vendor")
        NewBill(b, "CVB5", {"CVDES", "2", "S"})
        b.PostBack(RowLink(b, "gridVendorBills", "CVDES", "Select"))
        ' The day list is posted as "ddday"; editing a line with a new date moves the entry to
        ' 2026-03-04, and date() drops any time part.
        ClickImage(b, "cmdSave", "ddMonth", "3", "ddday", "4", "ddYear", "2026")
        Assert.Equal("2026-03-04", Value("SELECT date(TEDate) FROM TimeEntry WHERE EmployeeID='CVB5'"))
    End Sub

    <Fact>
    Public Sub VendorBillExpenseLineEditedTakesTheNewBillDate()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB7", "Dating expense vendor")
        NewBill(b, "CVB7", {"CVMIL", "120", "E"})
        b.PostBack(RowLink(b, "gridVendorBills", "CVMIL", "Select"))
        ClickImage(b, "cmdSave", "ddMonth", "3", "ddday", "4", "ddYear", "2026")
        Assert.Equal("2026-03-04", Value("SELECT date(ELDate) FROM ExpenseLog WHERE EmployeeID='CVB7'"))
    End Sub

    <Fact>
    Public Sub VendorBillIsDeletedWithItsBillDateMonthOnThePlaceholder()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVBX", "Undated delete vendor")
        NewBill(b, "CVBX", {"CVDES", "2", "S"})
        ' The month list is left on its "MM" placeholder, and the delete must still go through.
        ClickImage(b, "cmdDelete", "ddMonth", "MM")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM VendorBill WHERE VendorID='CVBX'"))
    End Sub

    <Fact>
    Public Sub VendorBillOfAUserWithoutAddNewRightIsRefusedAndNoLineIsSaved()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("CVB8", "Unadded vendor")
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('CVNA', 'No add', 'Active')")
        Site.Query(Session.SecurityRows("CVNA", 46, 2))
        Dim u = Session.LoginWithSecurityOn(Site, "CVNA")
        ' NewBill runs through the restricted browser; the refusal message must show and no time
        ' may be stored.
        NewBill(u, "CVB8", {"CVDES", "3", "S"})
        Assert.Contains("permission to Add New record", u.Html)
        Assert.Equal("0", Value("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID='CVB8'"))
    End Sub
End Class
