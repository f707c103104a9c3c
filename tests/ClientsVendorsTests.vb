Imports System.Text.RegularExpressions

''' <summary>Clients, vendors, vendor bills and purchase orders, driven through the served pages.</summary>
<Collection("Site")>
Public Class ClientsVendorsTests
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>Clicks an image button (posted as name.x / name.y).</summary>
    Private Shared Function ClickImage(b As Browser, name As String, ParamArray pairs() As String) As String
        Dim d = Fields(pairs)
        d(name & ".x") = "1"
        d(name & ".y") = "1"
        Return b.Post(d)
    End Function

    ''' <summary>The postback target of the link labelled label in the grid row that holds key.</summary>
    Private Shared Function RowLink(b As Browser, grid As String, key As String, label As String) As String
        Dim table = Regex.Match(b.Html, "<table[^>]*id=""" & grid & """.*?</table>", RegexOptions.Singleline).Value
        For Each row As Match In Regex.Matches(table, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            If row.Value.Contains(">" & key & "<") OrElse row.Value.Contains(">" & key & " ") Then
                Return Regex.Match(row.Value, "__doPostBack\(&#39;([^&]*)&#39;,&#39;&#39;\)"">" & label).Groups(1).Value
            End If
        Next
        Return ""
    End Function

    Private Shared Function BillNumber(b As Browser) As String
        Return Regex.Match(Regex.Match(b.Html, "<input[^>]*name=""txtBillNo""[^>]*>").Value, "value=""([^""]*)""").Groups(1).Value
    End Function

    Private Function Value(sql As String) As String
        Dim t = Site.Query(sql)
        Return If(t.Rows.Count = 0, "", t.Rows(0)(0).ToString())
    End Function

    Private Sub Vendor(id As String, name As String)
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub, LastUpdated) VALUES ('" & id & "', '" & name & "', 'Active', -1, '2026-01-01')")
    End Sub

    Private Sub LinesData()
        If Value("SELECT COUNT(*) FROM Project WHERE ProjectID='T11P'") = "1" Then Return
        Site.Query("INSERT INTO Activity (ActivityID, ActivityDescription, AC_CostRate, ActivityBillable, IsInactive) VALUES ('T11DES', 'Design', 40, -1, 0)")
        Site.Query("INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpBillable, IsInactive) VALUES ('T11MIL', 'Mileage', 0.5, -1, 0)")
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ClientID, EmployeeID, ProjectStatus) VALUES ('T11P', 'Main St', 'T11C', 'SUPERVISOR', 'Active')")
    End Sub

    ''' <summary>Opens a new bill for the vendor and saves one line per (item, units, service) on it; returns the bill number.</summary>
    Private Shared Function NewBill(b As Browser, vendor As String, ParamArray lines()() As String) As String
        b.Get("VendorBills/frmVendorBills.aspx")
        Dim bill = BillNumber(b)
        b.PostBack("txtVendorID", "", Fields("txtVendorID", vendor))
        For i = 0 To lines.Length - 1
            If i > 0 Then ClickImage(b, Regex.Match(b.Html, "name=""(gridVendorBills[^""]*btnAdd)""").Groups(1).Value)
            Dim service = lines(i)(2) = "S"
            b.PostBack("txtProj", "", Fields("txtProj", "T11P"))
            b.PostBack("txtActivity", "", If(service, Fields("txtActivity", lines(i)(0), "chkdServiceOrExp", "on"), Fields("txtActivity", lines(i)(0))))
            ClickImage(b, "cmdSave", If(service, {"txtUnits", lines(i)(1), "chkdServiceOrExp", "on"}, {"txtUnits", lines(i)(1)}))
        Next
        Return bill
    End Function

    <Fact>
    Public Sub ClientIsAddedOnlyWithAnID()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliCo", "No ID Inc")
        Assert.Contains("Client ID is a required field", b.Html)
        ClickImage(b, "cmdSave", "txtCliID", "T11A", "txtCliCo", "Acme Corp", "txtCliCity", "Springfield", "txtOther1", "blue")
        Assert.Contains("Client_Edit.aspx?ClientID=T11A", b.Url)
        Assert.Equal("Acme Corp|Springfield|blue|Active", Value("SELECT ClientCompany || '|' || ClientCity || '|' || ClientOther1 || '|' || Status FROM Client WHERE ClientID='T11A'"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ClientGroupDetail WHERE ClientID='T11A' AND CGID='ALL'"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Client WHERE ClientCompany='No ID Inc'"))
    End Sub

    <Fact>
    Public Sub ClientIsShownAndUpdated()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "T11B", "txtCliCo", "Bolt Ltd")
        Assert.Contains("value=""Bolt Ltd""", b.Html)
        ClickImage(b, "cmdUpdate", "txtCliCo", "Bolt Limited", "txtMsgOnInvoice", "Thanks")
        Assert.DoesNotContain("Error! Ocurred", b.Html)
        Assert.Equal("Bolt Limited|Thanks", Value("SELECT ClientCompany || '|' || MessageOnInvoice FROM Client WHERE ClientID='T11B'"))
    End Sub

    <Fact>
    Public Sub ClientUpdateKeepsADateTypedInACustomFieldAsTyped()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "T11U", "txtCliCo", "Umber", "txtOther1", "3/4/2020")
        ClickImage(b, "cmdUpdate", "txtOther1", "5/6/2021")
        Assert.Equal("5/6/2021", Value("SELECT ClientOther1 FROM Client WHERE ClientID='T11U'"))
    End Sub

    <Fact>
    Public Sub ClientSaveAutoAddsItsProject()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        b.PostBack("chkAutoAdd", "", Fields("chkAutoAdd", "on", "txtCliID", "T11E", "txtCliCo", "Elm Co"))
        Assert.DoesNotContain("You do not have Permission to Add new project", b.Html)
        ClickImage(b, "cmdSave", "chkAutoAdd", "on", "txtProjCode", "T11E", "txtcClientManager", "SUPERVISOR")
        Assert.Equal("T11E|Elm Co|SUPERVISOR", Value("SELECT ClientID || '|' || ProjectName || '|' || EmployeeID FROM Project WHERE ProjectID='T11E:'"))
    End Sub

    <Fact>
    Public Sub ClientAccountShowsItsHours()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('T11H', 'Hours Co', 'Active')")
        Site.Query("INSERT INTO Project (ProjectID, ClientID, ProjectStatus) VALUES ('T11HP', 'T11H', 'Active')")
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, TEDate, TEHours, aHours) VALUES ('{11111111-1111-1111-1111-1111111111C1}', 'SUPERVISOR', 'T11HP', '2026-01-05', 2.5, 3)")
        b.Get("Client/Client_Edit.aspx?ClientID=T11H")
        Assert.Contains("value=""2.50""", Regex.Match(b.Html, "<input[^>]*name=""lblTEHours""[^>]*>").Value)
    End Sub

    <Fact>
    Public Sub ClientIsClonedUnderANewID()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "T11K", "txtCliCo", "Kite Co", "txtCliCity", "Ogden")
        b.Get("Client/ClientClone.aspx")
        ClickImage(b, "cmbSave", "txtCloneID", "T11K")
        Assert.Contains("duplicate Client ID", b.Html)
        ClickImage(b, "cmbSave", "txtCloneID", "T11K2")
        Assert.Equal("Kite Co|Ogden", Value("SELECT ClientCompany || '|' || ClientCity FROM Client WHERE ClientID='T11K2'"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ClientGroupDetail WHERE ClientID='T11K2'"))
    End Sub

    <Fact>
    Public Sub ClientContactIsCloned()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO ClientContact (CliConID, ClientID, CliConMain, CliConFName, CliConLName) VALUES ('T11CC', 'T11A', -1, 'Bob', 'Smith')")
        b.Get("Client/Client_Edit.aspx")
        b.Get("Client/ClientContactClone.aspx")
        ClickImage(b, "cmbSave", "txtcClientConID", "T11CC", "txtCloneID", "T11CC2")
        Assert.Equal("Bob Smith 0", Value("SELECT CliConFName || ' ' || CliConLName || ' ' || CliConMain FROM ClientContact WHERE CliConID='T11CC2'"))
    End Sub

    <Fact>
    Public Sub ClientJoinsAGroup()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO ClientGroup (CGID, CGName, IsInActive, IncludesAll) VALUES ('T11G', 'East', 0, 0)")
        b.Get("Client/Client_Edit.aspx")
        ClickImage(b, "cmdSave", "txtCliID", "T11D", "txtCliCo", "Dune")
        b.Get("Client/ClientGroup.aspx")
        Dim box = Regex.Match(b.Html, "name=""(gridGroup\$ctl\d+\$chkSel)""(?:(?!<tr).)*?</td><td>T11G<", RegexOptions.Singleline).Groups(1).Value
        ClickImage(b, "cmdSave", box, "on", "Hidden1", "1")
        ClickImage(b, "cmdSave", "Hidden1", "1") ' saved again: the client stays once in each group
        Assert.Equal("ALL,T11G", Value("SELECT group_concat(CGID) FROM (SELECT CGID FROM ClientGroupDetail WHERE ClientID='T11D' ORDER BY CGID)"))
    End Sub

    ''' <summary>The tag of the box in the grid row whose cell shows the text.</summary>
    Private Shared Function GroupBox(b As Browser, box As String, text As String) As String
        Return Regex.Match(b.Html, "<input[^>]*name=""gridGroup\$ctl\d+\$" & box & """[^>]*>(?=(?:(?!<tr).)*?<td>" & text & "<)", RegexOptions.Singleline).Value
    End Function

    <Fact>
    Public Sub ClientGroupsShowTheClientsGroupsAfterSorting()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO ClientGroup (CGID, CGName, IsInActive, IncludesAll) VALUES ('T11S', 'Sorted', 0, 0)")
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('T11SC', 'Sorted client', 'Active')")
        Site.Query("INSERT INTO ClientGroupDetail (CGDetailID, CGID, ClientID) VALUES ('{11111111-1111-1111-1111-1111111111A1}', 'T11S', 'T11SC')")
        b.Get("Client/ClientGroup.aspx")
        b.PostBack("txtcClientIDGr", "", Fields("txtcClientIDGr", "T11SC"))
        Assert.Contains("checked", GroupBox(b, "chkSel", "T11S"))
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;([^&]+)&#39;,&#39;&#39;\)"">Group ID<").Groups(1).Value)
        Assert.Contains("checked", GroupBox(b, "chkSel", "T11S"))
    End Sub

    ''' <summary>Ten groups T11Zn (client) or T11Yn (vendor), so that the last ones fall on the second page.</summary>
    Private Sub TenGroups(prefix As String, vendor As Boolean)
        For n = 1 To 10
            Site.Query(If(vendor, "INSERT INTO EmployeeGroup (EGID, EGName, IsVendorGroup, IsInActive, IncludesAll) VALUES ('", "INSERT INTO ClientGroup (CGID, CGName, IsInActive, IncludesAll) VALUES ('") & prefix & n.ToString("00") & "', 'Paged', " & If(vendor, "-1, ", "") & "0, 0)")
        Next
    End Sub

    Private Shared Function SecondPage(b As Browser) As String
        Return Regex.Match(b.Html, "__doPostBack\(&#39;(gridGroup\$ctl\d+\$ctl\d+)&#39;,&#39;&#39;\)"">2</a>").Groups(1).Value
    End Function

    <Fact>
    Public Sub ClientGroupsPastTheFirstPageCanBeTicked()
        Dim b = Session.LoginAsSupervisor(Site)
        TenGroups("T11Z", False)
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('T11PC', 'Paged client', 'Active')")
        b.Get("Client/Client_Edit.aspx")
        b.Get("Client/ClientGroup.aspx")
        b.PostBack("txtcClientIDGr", "", Fields("txtcClientIDGr", "T11PC"))
        b.PostBack(SecondPage(b))
        ClickImage(b, "cmdSave", Regex.Match(GroupBox(b, "chkSel", "T11Z10"), "name=""([^""]+)""").Groups(1).Value, "on", "Hidden1", "1")
        Assert.Equal("T11Z10", Value("SELECT group_concat(CGID) FROM ClientGroupDetail WHERE ClientID='T11PC'"))
    End Sub

    <Fact>
    Public Sub VendorGroupsPastTheFirstPageCanBeTicked()
        Dim b = Session.LoginAsSupervisor(Site)
        TenGroups("T11Y", True)
        Vendor("T11PV", "Paged vendor")
        b.Get("Vendor/Vendor.aspx")
        b.Get("Vendor/VendorGroup.aspx")
        b.PostBack("txtEmpGrp", "", Fields("txtEmpGrp", "T11PV"))
        b.PostBack(SecondPage(b))
        ClickImage(b, "cmdSave", Regex.Match(GroupBox(b, "chkSel", "T11Y10"), "name=""([^""]+)""").Groups(1).Value, "on")
        Assert.Equal("T11Y10", Value("SELECT group_concat(EGID) FROM EmployeeGroupDetail WHERE EmployeeID='T11PV'"))
    End Sub

    <Fact>
    Public Sub VendorGroupsRemovesEveryUntickedGroup()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11RV", "Regrouped vendor")
        Site.Query("INSERT INTO EmployeeGroup (EGID, EGName, IsVendorGroup, IsInActive, IncludesAll) VALUES ('T11R1', 'One', -1, 0, 0), ('T11R2', 'Two', -1, 0, 0), ('T11R3', 'Three', -1, 0, 0)")
        Site.Query("INSERT INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID) VALUES ('{11111111-1111-1111-1111-1111111111B1}', 'T11RV', 'T11R1'), ('{11111111-1111-1111-1111-1111111111B2}', 'T11RV', 'T11R2'), ('{11111111-1111-1111-1111-1111111111B3}', 'T11RV', 'T11R3')")
        b.Get("Vendor/Vendor.aspx")
        b.Get("Vendor/VendorGroup.aspx")
        b.PostBack("txtEmpGrp", "", Fields("txtEmpGrp", "T11RV"))
        Dim name = Function(id As String) Regex.Match(GroupBox(b, "chkSel", id), "name=""([^""]+)""").Groups(1).Value
        ClickImage(b, "cmdSave", name("T11R1"), Nothing, name("T11R2"), Nothing)
        Assert.Equal("T11R3", Value("SELECT group_concat(EGID) FROM EmployeeGroupDetail WHERE EmployeeID='T11RV'"))
    End Sub

    <Fact>
    Public Sub VendorsAreFoundSortedAndDeleted()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11V1", "Adams") : Vendor("T11V2", "Brown") : Vendor("T11V3", "Clark")
        Site.Query("INSERT INTO Project (ProjectID, EmployeeID) VALUES ('T11MGR', 'T11V3')")
        b.Get("Vendor/Vendor.aspx")
        ClickImage(b, "cmdFind", "txtFind", "T11V2")
        Assert.Contains(">T11V2<", b.Html)
        Assert.DoesNotContain(">T11V1<", b.Html)
        ClickImage(b, "cmdFind", "txtFind", "")
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gridEmp\$ctl\d+\$ctl00)&#39;").Groups(1).Value)
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(gridEmp\$ctl\d+\$ctl00)&#39;").Groups(1).Value)
        Assert.True(b.Html.IndexOf(">T11V3<") < b.Html.IndexOf(">T11V1<"))
        Dim delete = Function(id As String) Regex.Match(Regex.Match(b.Html, "<tr>(?:(?!</tr>).)*>" & id & "<.*?</tr>", RegexOptions.Singleline).Value, "name=""([^""]*imgDeleteButton)""").Groups(1).Value
        ClickImage(b, delete("T11V3"))
        Assert.Contains("assigned as a Project Manager", b.Html)
        ClickImage(b, delete("T11V1"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM Employee WHERE EmployeeID='T11V1'"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM Employee WHERE EmployeeID='T11V3'"))
    End Sub

    <Fact>
    Public Sub VendorJoinsAGroupAndIsCloned()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11W", "Walt")
        Site.Query("INSERT INTO EmployeeGroup (EGID, EGName, IsVendorGroup, IsInActive, IncludesAll) VALUES ('T11VG', 'Haulers', -1, 0, 0)")
        b.Get("Vendor/Vendor.aspx")
        ClickImage(b, "cmdFind", "txtFind", "T11W")
        b.PostBack(RowLink(b, "gridEmp", "T11W", "Select"))
        b.Get("Vendor/VendorGroup.aspx")
        Dim box = Regex.Match(b.Html, "name=""(gridGroup\$ctl\d+\$chkSel)""(?:(?!<tr).)*?</td><td>T11VG<", RegexOptions.Singleline).Groups(1).Value
        ClickImage(b, "cmdSave", box, "on")
        Assert.Equal("1", Value("SELECT COUNT(*) FROM EmployeeGroupDetail WHERE EmployeeID='T11W' AND EGID='T11VG'"))
        b.Get("Vendor/VendorClone.aspx")
        ClickImage(b, "cmbSave", "txtCloneID", "T11W.2")
        Assert.Contains("Please enter valid VendorID", b.Html)
        b.PostBack("lnkSave", "", Fields("txtCloneID", "T11W2"))
        Assert.Equal("Walt -1", Value("SELECT EmpLName || ' ' || IsSub FROM Employee WHERE EmployeeID='T11W2'"))
    End Sub

    <Fact>
    Public Sub VendorBillIsSavedWithItsLinesAndItsLinesDeleted()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B1", "Bill vendor")
        Dim bill = NewBill(b, "T11B1", {"T11DES", "2", "S"}, {"T11MIL", "120", "E"})
        Assert.Contains("Total Amount: $140.00", b.Html)
        Dim id = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "' AND VendorID='T11B1')"
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry WHERE TEHours = 2 AND TECostRate = 40 AND isSub = -1 AND ActivityID = 'T11DES' AND VendorBillID = " & id))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ExpenseLog WHERE ELUnits = 120 AND ELCost = 0.5 AND ExpID = 'T11MIL' AND VendorBillID = " & id))
        b.PostBack(RowLink(b, "gridVendorBills", "T11MIL", "Delete"))
        b.Click("cmdAlertOk")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM ExpenseLog WHERE VendorBillID = " & id))
        Assert.Contains("Total Amount: $80.00", b.Html)
        ClickImage(b, "cmdDelete")
        Assert.Equal("0", Value("SELECT COUNT(*) FROM VendorBill WHERE VendorID='T11B1'"))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID='T11B1'"))
    End Sub

    <Fact>
    Public Sub VendorBillLineWithATypedActivityIsSavedAsTime()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B3", "Typing vendor")
        b.Get("VendorBills/frmVendorBills.aspx")
        Dim bill = BillNumber(b)
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "T11B3"))
        b.PostBack("txtProj", "", Fields("txtProj", "T11P"))
        b.PostBack("txtActivity", "", Fields("txtActivity", "T11DES"))
        ClickImage(b, "cmdSave", "txtUnits", "3")
        Dim id = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "' AND VendorID='T11B3')"
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry WHERE TEHours = 3 AND TECostRate = 40 AND ActivityID = 'T11DES' AND VendorBillID = " & id))
        Assert.Equal("0", Value("SELECT COUNT(*) FROM ExpenseLog WHERE VendorBillID = " & id))
    End Sub

    <Fact>
    Public Sub VendorBillLineEditedKeepsItsItemAndChargesTheNewUnits()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B4", "Editing vendor")
        Dim bill = NewBill(b, "T11B4", {"T11MIL", "120", "E"}, {"T11DES", "2", "S"})
        Dim id = "(SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "' AND VendorID='T11B4')"
        b.PostBack(RowLink(b, "gridVendorBills", "T11MIL", "Select"))
        ClickImage(b, "cmdSave", "txtUnits", "100")
        Assert.Equal("T11MIL|1", Value("SELECT ExpID || '|' || (ELUnits = 100 AND ELChgAmt = 50) FROM ExpenseLog WHERE VendorBillID = " & id))
        b.PostBack(RowLink(b, "gridVendorBills", "T11DES", "Select"))
        ClickImage(b, "cmdSave", "txtUnits", "5")
        Assert.Equal("T11DES|1", Value("SELECT ActivityID || '|' || (TEHours = 5) FROM TimeEntry WHERE VendorBillID = " & id))
    End Sub

    <Fact>
    Public Sub VendorBillNeedsAProjectAndItemForALine()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11B2", "Lineless")
        b.Get("VendorBills/frmVendorBills.aspx")
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "T11B2"))
        ClickImage(b, "cmdSave", "txtReference", "R1")
        Assert.Contains("Please Enter Project Id and Activity Id", b.Html)
        Assert.Equal("R1", Value("SELECT BillRef FROM VendorBill WHERE VendorID='T11B2'"))
    End Sub

    ''' <summary>A purchase order for the vendor: one service line (10 h at 40) and one expense line (100 at 0.5).</summary>
    Private Sub PurchaseOrder(po As String, vendor As String, n As Integer)
        LinesData()
        Site.Query("INSERT INTO PurchaseOrder (POID, PONumber, PODate, VendorID, ProjectID, ShipToType, ShipToAddress, ApprovalStatus, IsInActive, POMemo) VALUES ('{11111111-1111-1111-1111-11111111111" & n & "}', '" & po & "', '2026-12-01', '" & vendor & "', 'T11P', 0, '1 Main St', 2, 0, 'Order')")
        Site.Query("INSERT INTO PurchaseOrderDetail (PODetailID, POID, ItemID, ItemType, ProjectID, Description, Units, Rate) VALUES ('{22222222-2222-2222-2222-22222222222" & n & "}', '{11111111-1111-1111-1111-11111111111" & n & "}', 'T11DES', 1, 'T11P', 'Design hours', 10, 40), ('{33333333-3333-3333-3333-33333333333" & n & "}', '{11111111-1111-1111-1111-11111111111" & n & "}', 'T11MIL', 0, 'T11P', 'Mileage', 100, 0.5)")
    End Sub

    <Fact>
    Public Sub ReceivingCanCreateTheVendorBill()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11R2", "Receiver two") : PurchaseOrder("T11PO2", "T11R2", 2)
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=T11PO2")
        b.PostBack(RowLink(b, "GridPODetail", "T11DES", "Receive"))
        b.PostBack(Regex.Match(b.Html, "__doPostBack\(&#39;(GridPODetail\$ctl\d+\$ctl00)&#39;,&#39;&#39;\)"">Update").Groups(1).Value, "",
                   Fields(Regex.Match(b.Html, "name=""(GridPODetail\$ctl\d+\$TxtBxunitsRcvd)""").Groups(1).Value, "4", "ChkBxCreateVndrBill", "on"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry t JOIN VendorBill v ON v.VendorBillID = t.VendorBillID JOIN PurchaseOrderReceived r ON r.VendorBillID = v.VendorBillID WHERE v.VendorID = 'T11R2' AND t.TEHours = 4 AND r.UnitsReceived = 4 AND t.TEBill = -1"))
    End Sub

    <Fact>
    Public Sub ReceiveOpenedFromTheHistoryLinkEditsTheClickedRow()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11R3", "Receiver three") : PurchaseOrder("T11PO3", "T11R3", 3)
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('T11Q', 'Side St', 'Active')")
        Site.Query("UPDATE PurchaseOrderDetail SET ProjectID = 'T11Q' WHERE PODetailID = '{33333333-3333-3333-3333-333333333333}'")
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=T11PO3&RIcaldFrm=POHistry")
        b.PostBack(RowLink(b, "GridPODetail", "T11DES", "Receive"))
        Dim edited = Regex.Matches(b.Html, "<tr[^>]*>(.*?)</tr>", RegexOptions.Singleline).Cast(Of Match)().First(Function(r) r.Value.Contains(">Update<")).Value
        Assert.Contains(">T11DES<", edited)
    End Sub

    <Fact>
    Public Sub ItemsAreReceivedBilledAndShownInTheHistory()
        Dim b = Session.LoginAsSupervisor(Site)
        Vendor("T11R", "Receiver") : PurchaseOrder("T11PO1", "T11R", 1)
        b.Get("PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=T11PO1")
        Assert.Contains("value=""T11R""", b.Html)
        b.PostBack("CheckBox1", "", Fields("CheckBox1", "on"))
        ClickImage(b, "cmdSave", "GridPODetail$ctl02$ChckApply", "on", "GridPODetail$ctl02$TxtBxunitsRcvd", "3", "GridPODetail$ctl03$ChckApply", "on", "GridPODetail$ctl03$TxtBxunitsRcvd", "20")
        Assert.Equal("23", Value("SELECT SUM(UnitsReceived) FROM PurchaseOrderReceived WHERE VendorBillID IS NULL AND PODetailID LIKE '{%1}'"))
        b.Get("VendorBills/frmVendorBills.aspx")
        Dim bill = BillNumber(b)
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "T11R"))
        Assert.Contains("received items without a bill", b.Html)
        b.Click("cmdPnlOk")
        ClickImage(b, "cmdOk", "HiddenFieldUnReceivedPOs", "True")
        Assert.Contains("Total Amount: $130.00", b.Html)
        Assert.Equal("2", Value("SELECT COUNT(*) FROM PurchaseOrderReceived WHERE VendorBillID = (SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & bill & "')"))
        b.Get("PurchaseOrder/POTransHistory.aspx?ParamPONumber=T11PO1")
        Assert.Equal(2, Regex.Matches(b.Html, ">Billed</td>").Count)
        Assert.Equal(2, Regex.Matches(b.Html, ">Received</td>").Count)
    End Sub

    <Fact>
    Public Sub PagesPrintTheirReports()
        Dim b = Session.LoginAsSupervisor(Site)
        For Each page In {"Vendor/Vendor.aspx", "Client/Client_Edit.aspx", "VendorBills/frmVendorBills.aspx", "PurchaseOrder/POTransHistory.aspx"}
            b.Get(page)
            ClickImage(b, "cmdPrint")
            Assert.Contains("WebiReports/Report_View.aspx", b.Html)
        Next
    End Sub

    <Fact>
    Public Sub ClientAutoAddedProjectUnderATakenIDJoinsTheAllGroup()
        Dim b = Session.LoginAsSupervisor(Site)
        Site.Query("INSERT INTO Project (ProjectID, ProjectCode, ClientID, ProjectStatus) VALUES ('T11J:', 'T11J', 'T11A', 'Active')")
        b.Get("Client/Client_Edit.aspx")
        b.PostBack("chkAutoAdd", "", Fields("chkAutoAdd", "on", "txtCliID", "T11J", "txtCliCo", "Jay Co"))
        ClickImage(b, "cmdSave", "chkAutoAdd", "on", "txtProjCode", "T11J", "txtcClientManager", "SUPERVISOR")
        Assert.Equal("T11J", Value("SELECT ClientID FROM Project WHERE ProjectID='T11J:1'"))
        Assert.Equal("1", Value("SELECT COUNT(*) FROM ProjectGroupDetail WHERE ProjectID='T11J:1' AND PGID='ALL'"))
    End Sub

    <Fact>
    Public Sub VendorBillLineKeepsItsTimeWhenAUserWithoutUpdateRightTurnsItIntoAnExpense()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B6", "Guarded vendor")
        NewBill(b, "T11B6", {"T11DES", "2", "S"})
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('T11NU', 'No update', 'Active')")
        Site.Query(Session.SecurityRows("T11NU", 46, 1))
        Dim u = Session.LoginWithSecurityOn(Site, "T11NU")
        u.Get("VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & Value("SELECT VendorBillID FROM VendorBill WHERE VendorID='T11B6'").Trim("{"c, "}"c))
        u.PostBack(RowLink(u, "gridVendorBills", "T11DES", "Select"))
        u.PostBack("txtActivity", "", Fields("txtActivity", "T11MIL"))
        ClickImage(u, "cmdSave", "txtUnits", "7")
        Assert.Equal("1", Value("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID='T11B6' AND TEHours = 2"))
    End Sub

    <Fact>
    Public Sub VendorBillLineEditedTakesTheNewBillDate()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B5", "Dating vendor")
        NewBill(b, "T11B5", {"T11DES", "2", "S"})
        b.PostBack(RowLink(b, "gridVendorBills", "T11DES", "Select"))
        ClickImage(b, "cmdSave", "ddMonth", "3", "ddday", "4", "ddYear", "2026")
        Assert.Equal("2026-03-04", Value("SELECT date(TEDate) FROM TimeEntry WHERE EmployeeID='T11B5'"))
    End Sub

    <Fact>
    Public Sub VendorBillExpenseLineEditedTakesTheNewBillDate()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B7", "Dating expense vendor")
        NewBill(b, "T11B7", {"T11MIL", "120", "E"})
        b.PostBack(RowLink(b, "gridVendorBills", "T11MIL", "Select"))
        ClickImage(b, "cmdSave", "ddMonth", "3", "ddday", "4", "ddYear", "2026")
        Assert.Equal("2026-03-04", Value("SELECT date(ELDate) FROM ExpenseLog WHERE EmployeeID='T11B7'"))
    End Sub

    <Fact>
    Public Sub VendorBillOfAUserWithoutAddNewRightIsRefusedAndNoLineIsSaved()
        Dim b = Session.LoginAsSupervisor(Site)
        LinesData() : Vendor("T11B8", "Unadded vendor")
        Site.Query("INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('T11NA', 'No add', 'Active')")
        Site.Query(Session.SecurityRows("T11NA", 46, 2))
        Dim u = Session.LoginWithSecurityOn(Site, "T11NA")
        NewBill(u, "T11B8", {"T11DES", "3", "S"})
        Assert.Contains("permission to Add New record", u.Html)
        Assert.Equal("0", Value("SELECT COUNT(*) FROM TimeEntry WHERE EmployeeID='T11B8'"))
    End Sub
End Class
