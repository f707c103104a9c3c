Imports System.Data
Imports System.Net
Imports System.Text.RegularExpressions

''' <summary>
''' Billing: billing review, invoice review, manual and memorized invoices, invoice templates, chart of accounts,
''' fee schedules, driven from a login. Each billing-review test bills its own client: a review locks the period's
''' entries to its session until it closes.
''' </summary>
<Collection("Site")>
Public Class BillingTests
    ''' <summary>
    ''' Shared site fixture of the "Site" collection, used both to drive pages and to read and write
    ''' its database directly. Settings that a test adds to BQSTable are deleted again in Finally
    ''' blocks, so that other tests against the same site do not see them.
    ''' </summary>
    Private ReadOnly Site As Site

    ' March 2025 work of BLE1 (rate 100) for clients BLC1-BLC8; BLP2 has an entry not yet approved.
    Private Const Lists As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate) VALUES ('BLE1', 'Bill', 'Active', 100, 50);" &
        "INSERT INTO Client (ClientID, ClientCompany, Status) SELECT 'BLC' || n, 'Client ' || n, 'Active' FROM (SELECT 1 n UNION SELECT 2 UNION SELECT 3 UNION SELECT 4 UNION SELECT 5 UNION SELECT 6 UNION SELECT 7 UNION SELECT 8);" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID, EmployeeID) VALUES " &
        "('BLP1','One','Active','Hourly',0,'BLC1','BLE1'), ('BLP2','Two','Active','Hourly',0,'BLC1','BLE1'), ('BLP3','Three','Active','Hourly',0,'BLC2','BLE1'), ('BLP4','Four','Active','Hourly',0,'BLC2','BLE1')," &
        "('BLP5','Five','Active','Hourly',0,'BLC3','BLE1'), ('BLP6','Six','Active','Fixed',300,'BLC4','BLE1'), ('BLP7','Seven','Active','Hourly',0,'BLC5','BLE1'), ('BLP8','Eight','Active','Hourly',0,'BLC6','BLE1'), ('BLP9','Nine','Active','Hourly',0,'BLC7','BLE1');" &
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) SELECT " &
        "'{BBBBBBBB-0000-0000-0000-00000000000' || n || '}', 'BLE1', p, 'GEN:COMP', '2025-03-0' || n || ' 00:00:00', h, h, r, -1, a, 1, 'N', '2025-03-01 00:00:00' FROM (" &
        "SELECT 1 n, 'BLP1' p, 2 h, 100 r, -1 a UNION SELECT 2, 'BLP2', 4, 120, -1 UNION SELECT 3, 'BLP2', 1, 100, 0 UNION SELECT 4, 'BLP3', 2, 100, -1 UNION SELECT 5, 'BLP4', 4, 120, -1 " &
        "UNION SELECT 6, 'BLP5', 1, 100, -1 UNION SELECT 7, 'BLP6', 3, 100, -1 UNION SELECT 8, 'BLP7', 2, 100, -1 UNION SELECT 9, 'BLP9', 1.5, 100, -1);" &
        "INSERT INTO ExpenseLog (ELID, EmployeeID, ProjectID, ExpID, ELDate, ELUnits, ELCost, ELChgAmt, ELBillable, ELPosted, ELBilled, CreatedOn) VALUES " &
        "('{BBBBBBBB-1111-0000-0000-000000000001}', 'BLE1', 'BLP3', 'BLX', '2025-03-04 00:00:00', 1, 40, 50, -1, -1, 'N', '2025-03-04 00:00:00');" &
        "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('BLC9', 'Client 9', 'Active');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID) VALUES ('BLP10', 'Ten', 'Active', 'Hourly', 'BLC9', 'BLE1');" &
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) VALUES " &
        "('{BBBBBBBB-0000-0000-0000-000000000010}', 'BLE1', 'BLP10', 'GEN:COMP', '2025-03-10 00:00:00', 2, 2, 100, -1, -1, 1, 'N', '2025-03-10 00:00:00');" &
        "INSERT INTO FeeSchedule (FSID, FSName, Status) VALUES ('BLFS', 'Billing rates', 'Active');" &
        "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('BLC10', 'Client 10', 'Active'), ('BLC11', 'Client 11', 'Active'), ('BLC12', 'Client 12', 'Active');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID, EmployeeID, ProjectIRate, ProjectIRateDays) VALUES " &
        "('BLP11','Eleven','Active','Hourly',0,'BLC10','BLE1',0,0), ('BLP12','Twelve','Active','Hourly',0,'BLC11','BLE1',0,0), ('BLP13','Thirteen','Active','Hourly',0,'BLC12','BLE1',0,0)," &
        "('BLP14','Fourteen','Active','Fixed',300,'BLC12','BLE1',0,0), ('BLP15','Fifteen','Active','Hourly',0,'BLC12','BLE1',1.5,30);" &
        "INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) VALUES " &
        "('{BBBBBBBB-0000-0000-0000-000000000011}', 'BLE1', 'BLP11', 'GEN:COMP', '2025-03-11 00:00:00', 10, 10, 100, -1, -1, 1, 'N', '2025-03-11 00:00:00')," &
        "('{BBBBBBBB-0000-0000-0000-000000000012}', 'BLE1', 'BLP11', 'GEN:COMP', '2025-03-12 00:00:00', 7.5, 7.5, 100, -1, -1, 1, 'N', '2025-03-12 00:00:00')," &
        "('{BBBBBBBB-0000-0000-0000-000000000013}', 'BLE1', 'BLP12', 'GEN:COMP', '2025-03-13 00:00:00', 2, 2, 100, -1, 0, 1, 'N', '2025-03-13 00:00:00')," &
        "('{BBBBBBBB-0000-0000-0000-000000000014}', 'BLE1', 'BLP13', 'GEN:COMP', '2025-03-14 00:00:00', 7.5, 7.5, 120, -1, -1, 1, 'N', '2025-03-14 00:00:00');" &
        "INSERT INTO FeeScheduleExp (FSExpID, FSName, Status) VALUES ('BLEFS0', 'Travel', 'Active');" &
        "INSERT INTO FeeScheduleDetailExp (FSCounter, FSExpID, ExpID, Amount, FSExpMarkup) VALUES ('{BBBBBBBB-2222-0000-0000-000000000001}', 'BLEFS0', 'BLX', 0.65, 10), ('{BBBBBBBB-2222-0000-0000-000000000002}', 'BLEFS0', 'BLY', 40, 15);" &
        "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('BLC13', 'Client 13', 'Active');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID, EmployeeID) VALUES ('BLP16', 'Sixteen', 'Active', 'Fixed', 1000, 'BLC13', 'BLE1'), ('BLP17', 'Seventeen', 'Active', 'Fixed', 1000, 'BLC6', 'BLE1');" &
        "INSERT INTO BillingScheduleDetail (BSDCounter, ProjectID, BSDBillNum, BSDDate, BSDAmount) VALUES ('{BBBBBBBB-3333-0000-0000-000000000001}', 'BLP16', 1, '2025-03-15 00:00:00', 400), ('{BBBBBBBB-3333-0000-0000-000000000002}', 'BLP17', 1, '2025-03-15 00:00:00', 400);" &
        "INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('BLC14', 'Client 14', 'Active');" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID, ProjectBillSchedRecurrAmt, FixedFee) VALUES ('BLP18', 'Eighteen', 'Active', 'Recurring', 'BLC14', 'BLE1', 100, NULL);" &
        "INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, IsLateFeeInvoice) VALUES " &
        "('{BBBBBBBB-4444-0000-0000-000000000001}', 'BLP18', 'BLC14', 'BL18', strftime('%Y-%m-%d 00:00:00', 'now', 'start of month', '-2 months'), 100, 0)," &
        "('{BBBBBBBB-4444-0000-0000-000000000002}', 'BLP18', 'BLC14', 'BL18L', strftime('%Y-%m-%d 00:00:00', 'now', 'start of month'), 5, -1)"

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>
    ''' Logs in through the session helper with the Lists script as seed data, and returns the
    ''' browser for that session; several tests call it only so the seed rows exist before their own
    ''' inserts.
    ''' </summary>
    Private Function Login() As Browser
        Return Session.LoginAndSeed(Site, Lists)
    End Function

    ''' <summary>
    ''' Runs SQL on the site's database and returns the rows. Many queries multiply columns by 1 so
    ''' each value comes back as a plain number (for example -1 or 250) rather than as the Boolean
    ''' or Decimal that its declared column type is read back as; that keeps the ToString
    ''' comparisons simple.
    ''' </summary>
    Private Function Q(sql As String) As DataRowCollection
        Return Site.Query(sql).Rows
    End Function

    ''' <summary>
    ''' Finds the first input tag whose name attribute equals the given name, with Regex.Escape
    ''' needed because grid names hold "$", and returns its HTML-decoded value attribute. If there
    ''' is no such tag or no value attribute, the result is an empty string rather than an error.
    ''' </summary>
    Private Shared Function Box(b As Browser, name As String) As String
        Dim tag = Regex.Match(b.Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>").Value
        Return WebUtility.HtmlDecode(Regex.Match(tag, "value=""([^""]*)""").Groups(1).Value)
    End Function

    ' Billing review of one client for March 2025.
    Private Function Review(client As String) As Browser
        ' Each call logs in afresh, so each review runs in its own session, and a review locks the
        ' entries it lists to that session.
        Dim b = Login()
        b.Get("Billing/BR.aspx")
        ' The client range From and To both equal the one client, and the custom period covers all
        ' of March 2025, where every seeded time entry and expense falls.
        b.PostBack("lnkRefresh", "", Fields("txtIDFrom", client, "txtIDTo", client, "cmbPeriod", "Custom", "txtDateFrom", "3/1/2025", "txtDateTo", "3/31/2025"))
        Return b
    End Function

    ' A manual invoice of one line for a project; returns its number.
    Private Function ManualInvoice(b As Browser, project As String, units As String, rate As String, tax As String) As String
        ' Opens a blank manual invoice, picks the project, adds one line, then processes it and
        ' confirms the dialog.
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", project))
        ' The new-line row's control prefix, such as grdManualInv$ctl03$, depends on how many
        ' lines the grid already holds. It is read from the page instead of being fixed.
        Dim row = Regex.Match(b.Html, "name=""(grdManualInv\$ctl\d+\$)txtNewDescription""").Groups(1).Value
        ' The amount field is filled in as units times rate, computed in Decimal: "3" and "100"
        ' give "300".
        b.PostBack(row & "lnkInsert", "", Fields(row & "txtNewDescription", "Work", row & "txtNewUnits", units, row & "txtNewRate", rate,
                                              row & "txtNewAmount", CStr(CDec(units) * CDec(rate)), row & "txtNewTaxPerc", tax))
        ' The number is read from the txtInv box before processing, because the queries afterwards
        ' look the saved invoice up by that number.
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        Return number
    End Function

    ' Invoice review listing one invoice, selected.
    Private Function Invoice(b As Browser, number As String) As Browser
        ' Lists only the invoice with the given number and then selects its row; ctl02 is the
        ' first data row after the header row ctl01, which holds only when the filter leaves
        ' exactly that invoice first.
        b.Get("Billing/InvReview.aspx")
        b.PostBack("lnkRefresh", "", Fields("chkInv", "on", "lbInvNo", number))
        b.PostBack("gridIR$ctl02$lnkSelect")
        Return b
    End Function

    ''' <summary>
    ''' BLC1 has BLP1 (2 h × 100 = 200) and BLP2 (4 h × 120 = 480). BLP2's third entry has TEPosted
    ''' 0 (not approved), so it is not listed and no third row exists.
    ''' </summary>
    <Fact>
    Public Sub BillingReviewListsTheClientsApprovedWorkAndRecalculatesAnEditedRow()
        Dim b = Review("BLC1")
        Assert.Equal("200", Box(b, "gridBR$ctl02$txtAmtNextDue"))
        Assert.Equal("480", Box(b, "gridBR$ctl03$txtAmtNextDue"))
        Assert.DoesNotContain("gridBR$ctl04$", b.Html)
        ' A discount of 30 posted on BLP2's row lowers its amount due from 480 to 450. The
        ' reformatted value also shows the currency format the page writes back.
        b.PostBack("gridBR$ctl03$txtDiscount", "", Fields("gridBR$ctl03$txtDiscount", "30"))
        Assert.Equal("$450.00", Box(b, "gridBR$ctl03$txtAmtNextDue"))
        ' Opening the review marks approved entries "L" (locked), while the unapproved entry 3
        ' stays "N".
        Assert.Equal("L", Q("SELECT TEBillStatus FROM TimeEntry WHERE TEID = '{BBBBBBBB-0000-0000-0000-000000000002}'")(0)(0))
        Assert.Equal("N", Q("SELECT TEBillStatus FROM TimeEntry WHERE TEID = '{BBBBBBBB-0000-0000-0000-000000000003}'")(0)(0))
    End Sub

    ''' <summary>
    ''' BLP3 bills 2 h × 100 = 200 of service plus BLX's charge amount of 50, giving 250. BLP4 bills
    ''' 4 h × 120 = 480 of service less the 30 discount, giving 450. Both are ticked and processed
    ''' in one post.
    ''' </summary>
    <Fact>
    Public Sub BillingReviewProcessesTheTickedBillsIntoNumberedInvoices()
        Dim b = Review("BLC2")
        b.PostBack("lnkProcess", "", Fields("gridBR$ctl02$chkBill", "on", "gridBR$ctl03$chkBill", "on", "gridBR$ctl03$txtDiscount", "30"))
        ' ORDER BY ProjectID puts BLP3 at row 0 and BLP4 at row 1, and the indexes below rely on
        ' that order. Column 7, the TransactionID, ties the expense to the BLP3 invoice.
        Dim r = Q("SELECT ProjectID, TransactionInvNum, TransactionInvBillAmt * 1, ServiceAmt * 1, ExpAmt * 1, TransactionInvDiscount * 1, IsDraft * 1, TransactionID FROM TransactionTable WHERE ClientID = 'BLC2' ORDER BY ProjectID")
        Assert.Equal({"BLP3", "250", "200", "50", "0", "0"}, {r(0)(0), r(0)(2), r(0)(3), r(0)(4), r(0)(5), r(0)(6)}.Select(Function(v) v.ToString()))
        Assert.Equal({"BLP4", "450", "480", "0", "30"}, {r(1)(0), r(1)(2), r(1)(3), r(1)(4), r(1)(5)}.Select(Function(v) v.ToString()))
        ' The two invoices get consecutive numbers, and the higher one is stored in braces as the
        ' last invoice number setting.
        Assert.Equal(CInt(r(0)(1)) + 1, CInt(r(1)(1)))
        Assert.Equal("{" & r(1)(1) & "}", Q("SELECT ParamValue FROM BQSTable WHERE ParamName = 'GENERAL_LASTINVNUM'")(0)(0))
        Assert.Equal({"P", r(0)(7).ToString()}, Q("SELECT ELBilled, TransactionID FROM ExpenseLog WHERE ProjectID = 'BLP3'")(0).ItemArray.Select(Function(v) v.ToString()))
        Assert.Equal({"P", "1"}, Q("SELECT TEBillStatus, LineNumber FROM TimeEntry WHERE ProjectID = 'BLP4'")(0).ItemArray.Select(Function(v) v.ToString()))
        ' Processed projects leave the review grid, so no data row remains.
        Assert.DoesNotContain("gridBR$ctl02$", b.Html)
    End Sub

    <Fact>
    Public Sub BillingReviewDraftInvoiceKeepsItsNumberInBrackets()
        ' "Process Draft" stores the invoice with IsDraft -1 and its number in angle brackets, for
        ' example "<42>", while the amount is still BLP5's 1 h × 100.
        Dim b = Review("BLC3")
        b.PostBack("lnkProcessDraft", "", Fields("gridBR$ctl02$chkBill", "on"))
        Dim r = Q("SELECT TransactionInvNum, IsDraft * 1, TransactionInvBillAmt * 1 FROM TransactionTable WHERE ProjectID = 'BLP5'")(0)
        Assert.Matches("^<\d+>$", r(0).ToString())
        Assert.Equal({"-1", "100"}, {r(1).ToString(), r(2).ToString()})
    End Sub

    <Fact>
    Public Sub BillingReviewMarksAFullyBilledProjectCompletedWhenTheUserAgrees()
        ' Login runs first so the seed exists before the setting is added. The Review below logs
        ' in again in a new session.
        Dim b = Login()
        ' Turns on automatic completion for this test only; the Finally removes it even when an
        ' assertion fails.
        Site.Query("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('FRMBILLREV_AUTO_COMPLETED', '-1')")
        Try
            b = Review("BLC4")
            b.PostBack("lnkProcess", "", Fields("gridBR$ctl02$chkBill", "on"))
            ' BLP6 is fixed at 300 and bills 3 h × 100 = 300, which is 100% of its contract, so
            ' the page asks. The project stays Active until hid_f=1 is posted as the user's yes.
            Assert.Contains("have been billed 100% of the Contract Amount", b.Html)
            Assert.Equal("Active", Q("SELECT ProjectStatus FROM Project WHERE ProjectID = 'BLP6'")(0)(0))
            b.Post(Fields("hid_f", "1"))
            Assert.Equal("Completed", Q("SELECT ProjectStatus FROM Project WHERE ProjectID = 'BLP6'")(0)(0))
        Finally
            Site.Query("DELETE FROM BQSTable WHERE ParamName = 'FRMBILLREV_AUTO_COMPLETED'")
        End Try
    End Sub

    <Fact>
    Public Sub BillingReviewCloseReleasesTheLockedEntries()
        ' BLC5's only project, BLP7, has one approved entry, which the review locks to "L".
        ' Closing the review must set it back to "N" and clear its BRID.
        Dim b = Review("BLC5")
        Assert.Equal("L", Q("SELECT TEBillStatus FROM TimeEntry WHERE ProjectID = 'BLP7'")(0)(0))
        b.PostBack("lnkClose")
        Assert.Contains("LogoutNavigator()", b.Html)
        Assert.Equal({"N", ""}, Q("SELECT TEBillStatus, BRID FROM TimeEntry WHERE ProjectID = 'BLP7'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub BillingReviewPrintOpensTheReport()
        ' BLC8 has no project in Lists, so this only checks that Print leads to the report viewer,
        ' with nothing billed.
        Dim b = Review("BLC8")
        b.PostBack("lnkPrint")
        Assert.Contains("Report_View.aspx", b.Html)
    End Sub

    <Fact>
    Public Sub BillingReviewBillsFractionalHours()
        ' BLC10's BLP11 has 10 h and 7.5 h at 100: (10 + 7.5) × 100 = 1750 due, and 17.5 hours are
        ' stored on the invoice. CStr gives "1750" and "17.5", matching the SQL values.
        Dim b = Review("BLC10")
        Assert.Equal(CStr((10 + 7.5) * 100), Box(b, "gridBR$ctl02$txtAmtNextDue"))
        b.PostBack("lnkProcess", "", Fields("gridBR$ctl02$chkBill", "on"))
        Dim r = Q("SELECT TransactionInvBillAmt * 1, calcHoursWorked * 1 FROM TransactionTable WHERE ProjectID = 'BLP11'")(0)
        Assert.Equal({CStr((10 + 7.5) * 100), CStr(10 + 7.5)}, r.ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub BillingReviewMarksTheBilledScheduleInstallment()
        ' BLP16 (fixed 1000) has one 400 installment dated 3/15/2025, so the review's amount due
        ' is the installment, not the contract. Billing it marks that installment "P" and links it
        ' to a 400 invoice.
        Dim b = Review("BLC13")
        Assert.Equal("400", Box(b, "gridBR$ctl02$txtAmtNextDue"))
        b.PostBack("lnkProcess", "", Fields("gridBR$ctl02$chkBill", "on"))
        Assert.Equal({"P", "400"}, Q("SELECT BSDStatus, TransactionInvBillAmt * 1 FROM BillingScheduleDetail JOIN TransactionTable USING (TransactionID) WHERE BSDCounter = '{BBBBBBBB-3333-0000-0000-000000000001}'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub BillingReviewSaysWhatIsMissingAndWhatIsNotApproved()
        ' Refreshing with empty client IDs must raise the missing-client alert instead of listing
        ' anything.
        Dim b = Login()
        b.Get("Billing/BR.aspx")
        b.PostBack("lnkRefresh", "", Fields("txtIDFrom", "", "txtIDTo", "", "cmbPeriod", "Custom", "txtDateFrom", "3/1/2025", "txtDateTo", "3/31/2025"))
        Assert.Contains("alert('You must enter a Client ID before generating bills.')", b.Html)
        ' BLC11's BLP12 has one entry with TEPosted 0, hence "1 Un-Approved Time Record(s)" in the
        ' alert.
        b = Review("BLC11")
        Assert.Contains("alert('Web Suite found 1 Un-Approved Time Record(s) that are within the time\nperiod", b.Html)
    End Sub

    ' Billed two months ago, and a late fee this month: the late fee is no bill of the recurrence, so two months are due.
    <Fact>
    Public Sub BillingReviewListsARecurringProjectDueSinceItsLastBill()
        ' BLP18's recurring amount is 100 and its last regular bill is two months before the
        ' current month. The seed dates are relative to "now", so the test holds in any month.
        ' That gives 2 × 100 = 200 due.
        Dim b = Review("BLC14")
        Assert.Equal("200", Box(b, "gridBR$ctl02$txtAmtNextDue"))
    End Sub

    ''' <summary>Adds a line in the manual invoice grid's new-line row (the amount is units times rate), with more form fields if given.</summary>
    Private Shared Sub AddLine(b As Browser, description As String, units As Integer, rate As Integer, taxPercent As Integer, expense As Boolean, ParamArray more() As String)
        ' Same new-line row lookup as in ManualInvoice, repeated for each call because the row
        ' index moves as lines are added.
        Dim row = Regex.Match(b.Html, "name=""(grdManualInv\$ctl\d+\$)txtNewDescription""").Groups(1).Value
        Dim f = Fields(row & "txtNewDescription", description, row & "txtNewUnits", CStr(units), row & "txtNewRate", CStr(rate), row & "txtNewAmount", CStr(units * rate), row & "txtNewTaxPerc", CStr(taxPercent))
        If expense Then f(row & "chkNewIsExpense") = "on"
        ' The extra arguments are read as name/value pairs, for example "txtRetainage", "10%". An
        ' odd count would make more(i + 1) go out of range.
        For i = 0 To more.Length - 1 Step 2
            f(more(i)) = more(i + 1)
        Next
        b.PostBack(row & "lnkInsert", "", f)
    End Sub

    ''' <summary>
    ''' BLP8 has no time or expenses, so the invoice holds only the two added lines. Design: 2 × 100
    ''' = 200 of service plus 10% tax, which is 20. Prints: an expense of 50 with no tax. 200 + 20 +
    ''' 50 − 25 discount = 245 due.
    ''' </summary>
    <Fact>
    Public Sub ManualInvoiceSavesItsLinesWithTaxAndDiscount()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP8"))
        AddLine(b, "Design", 2, 100, 10, False)
        AddLine(b, "Prints", 1, 50, 0, True)
        b.PostBack("calTotalAmt_Disc", "", Fields("mskDisc", "25"))
        Assert.Equal("$245.00", Box(b, "lblBalDue"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        Assert.Contains("Invoice was Successfully Processed", b.Html)
        Dim r = Q("SELECT TransactionInvBillAmt * 1, ServiceAmt * 1, ServiceTaxAmt * 1, ExpAmt * 1, TransactionInvDiscount * 1, TransactionManInv * 1 FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0)
        ' TransactionManInv -1 marks it as a manual invoice. The lines come back in line-number
        ' order as Design, then Prints.
        Assert.Equal({"245", "200", "20", "50", "25", "-1"}, r.ItemArray.Select(Function(v) v.ToString()))
        Assert.Equal({"Design", "Prints"}, Q("SELECT ManInvDetailDesc FROM ManInvDetail JOIN TransactionTable USING (TransactionID) WHERE TransactionInvNum = '" & number & "' ORDER BY ManInvLineNum").Cast(Of DataRow).Select(Function(d) d(0).ToString()))
    End Sub

    ' A project numbering its own invoices (and putting its memo on them): the manual invoice takes the project's next number and advances it.
    <Fact>
    Public Sub ManualInvoiceOfACustomNumberedProjectTakesTheProjectsNextNumber()
        Dim b = Login()
        ' The stored InvNum 7 becomes 8 and is wrapped as "BLN-" & 8 & "-M". The project's InvNum
        ' is then updated to 8, and its memo is copied to the invoice because UseProjectMemoOnInv
        ' is -1.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID, UseCustomInvNum, InvPrefix, InvNum, InvPostFix, UseProjectMemoOnInv, ProjectMemo) VALUES ('BLPCN', 'Custom', 'Active', 'Hourly', 'BLC6', 'BLE1', -1, 'BLN-', '7', '-M', -1, 'Monthly work')")
        Assert.Equal("BLN-8-M", ManualInvoice(b, "BLPCN", "1", "50", "0"))
        Assert.Equal({"50", "Monthly work", "8"}, Q("SELECT TransactionInvBillAmt * 1, TransactionMemo, InvNum FROM TransactionTable JOIN Project USING (ProjectID) WHERE ProjectID = 'BLPCN'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    ' Back from the time details (as the details page returns), the project's next number is still the one it advances to.
    <Fact>
    Public Sub ManualInvoiceOfACustomNumberedProjectKeepsItsNumberAcrossTheTimeDetails()
        Dim b = Login()
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID, UseCustomInvNum, InvPrefix, InvNum, InvPostFix) VALUES ('BLPCT', 'Custom two', 'Active', 'Hourly', 'BLC6', 'BLE1', -1, 'BLT-', '3', '')")
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLPCT"))
        ' Going to the time details and then loading the page again with lnkRefreshTE follows the
        ' return from the details page. The number must still advance from 3 to 4, giving "BLT-4"
        ' with an empty postfix.
        b.PostBack("lnkTD")
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("lnkRefreshTE")
        AddLine(b, "Work", 1, 50, 0, False)
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        Assert.Equal({"BLT-4", "4"}, Q("SELECT TransactionInvNum, InvNum FROM TransactionTable JOIN Project USING (ProjectID) WHERE ProjectID = 'BLPCT'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    ' The project leaves the expense lines' own taxes out of its main expense tax (10%), not out of its service tax.
    <Fact>
    Public Sub ManualInvoiceMainExpenseTaxLeavesOutTheExpenseLineTaxesWhenTheProjectSaysSo()
        Dim b = Login()
        ' MainExpenseTax is 10% and METNoItemTax is -1, so the tax is 10% of the 100 expense,
        ' which is $10.00. It is not 10% of 100 plus the line's own 10 of tax, which would be
        ' $11.00.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID, MainExpenseTax, METNoItemTax, MSTNoItemTax) VALUES ('BLPMET', 'Met', 'Active', 'Hourly', 'BLC6', 'BLE1', 10, -1, 0)")
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLPMET"))
        AddLine(b, "Prints", 1, 100, 10, True)
        Assert.Equal("$10.00", Box(b, "txtMET"))
    End Sub

    <Fact>
    Public Sub ManualInvoiceTotalsThatCannotBeWorkedOutAreReported()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP8"))
        ' "10%" is not a plain number for retainage, so the totals cannot be computed and the page
        ' alerts.
        AddLine(b, "Design", 1, 50, 0, False, "txtRetainage", "10%")
        Assert.Contains("alert('The invoice totals could not be calculated.", b.Html)
    End Sub

    <Fact>
    Public Sub ManualInvoiceBillsTheApprovedTimeOfItsPeriod()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP9"))
        ' BLP9's only entry is 1.5 h × 100 = 150 in March 2025, which the period loads into the
        ' total.
        b.PostBack("lnkRefreshTE", "", Fields("ddTEMonthFrom", "3", "ddTEDayFrom", "1", "ddTEYearFrom", "2025", "ddTEMonthTo", "3", "ddTEDayTo", "31", "ddTEYearTo", "2025"))
        Assert.Equal("$150.00", Box(b, "lblTotal"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        ' Processing with loaded time first asks whether to mark the entries billed. The yes links
        ' entry 9 to the invoice and marks it "P".
        Assert.Contains("Mark this project's unbilled time and expense entries as billed on this invoice?", b.Html)
        b.Click("btnYes")
        Assert.Equal({"P", number}, Q("SELECT TEBillStatus, TransactionInvNum FROM TimeEntry JOIN TransactionTable USING (TransactionID) WHERE TEID = '{BBBBBBBB-0000-0000-0000-000000000009}'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub ManualInvoiceFromTheBillingScheduleMarksItsInstallmentBilled()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP17"))
        ' Picks installment 1 (BSDBillNum 1) of BLP17's schedule; processing marks that
        ' installment "P" on the new invoice.
        b.PostBack("ddBillingSchedule", "", Fields("ddBillingSchedule", "1"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        Assert.Equal({"P", number}, Q("SELECT BSDStatus, TransactionInvNum FROM BillingScheduleDetail JOIN TransactionTable USING (TransactionID) WHERE BSDCounter = '{BBBBBBBB-3333-0000-0000-000000000002}'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub ManualInvoiceWithoutProjectIsRefused()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        ' Processing with no project must stop at the message, so the confirmation button never
        ' appears.
        b.PostBack("lnkProcess")
        Assert.Contains("You must enter a Project", b.Html)
        Assert.DoesNotContain("btnYes", b.Html)
    End Sub

    <Fact>
    Public Sub ManualInvoicePrintProcessesAndOpensTheInvoice()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP8"))
        Dim row = Regex.Match(b.Html, "name=""(grdManualInv\$ctl\d+\$)txtNewDescription""").Groups(1).Value
        ' One line of 1 × 80. Print without Process must still save the invoice with its 80 and
        ' send flag "B".
        b.PostBack(row & "lnkInsert", "", Fields(row & "txtNewDescription", "Visit", row & "txtNewUnits", "1", row & "txtNewRate", "80", row & "txtNewAmount", "80", row & "txtNewTaxPerc", "0"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkPrint")
        Assert.Contains("Report_View.aspx", b.Html)
        Assert.Equal({"80", "B"}, Q("SELECT TransactionInvBillAmt * 1, TransactionInvSendBillFlag FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub ManualInvoiceOpensASavedInvoiceWithAllItsLines()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP8"))
        ' Two lines of 2 × 40 = 80 each, so the reopened invoice must total 2 × 80 = 160 and show
        ' both descriptions.
        For Each line In {"Survey", "Plans"}
            Dim row = Regex.Match(b.Html, "name=""(grdManualInv\$ctl\d+\$)txtNewDescription""").Groups(1).Value
            b.PostBack(row & "lnkInsert", "", Fields(row & "txtNewDescription", line, row & "txtNewUnits", "2", row & "txtNewRate", "40", row & "txtNewAmount", CStr(2 * 40), row & "txtNewTaxPerc", "0"))
        Next
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP8"))
        ' Reopening goes through a fresh page and the project's previous-invoice list, keyed by
        ' invoice number.
        b.PostBack("ddPrevInvoice", "", Fields("ddPrevInvoice", number))
        Assert.Contains("Survey", b.Html)
        Assert.Contains("Plans", b.Html)
        Assert.Equal("$" & (2 * (2 * 40)).ToString("N2"), Box(b, "lblTotal"))
    End Sub

    <Fact>
    Public Sub ManualInvoiceDeletedLineLeavesTheNextLineItsOwnUnitsAndRate()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP8"))
        AddLine(b, "Survey", 2, 40, 0, False)
        AddLine(b, "Plans", 3, 10, 0, False)
        ' Takes the last delete button before the "Survey" cell, which is the button in Survey's
        ' own row. Posting the image button's .x and .y fields is how a click on it is sent.
        Dim survey = Regex.Matches(b.Html, "name=""(grdManualInv\$ctl\d+\$)btnDel""").Cast(Of Match).Last(Function(m) m.Index < b.Html.IndexOf(">Survey<")).Groups(1).Value
        b.Post(Fields(survey & "btnDel.x", "1", survey & "btnDel.y", "1"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        ' Only Plans remains and it keeps its own 3 units at 10; only the first row is read, so a
        ' leftover Survey line would show here.
        Assert.Equal({"Plans", "3", "10"}, Q("SELECT ManInvDetailDesc, ItemUnits, ItemRate FROM ManInvDetail JOIN TransactionTable USING (TransactionID) WHERE TransactionInvNum = '" & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub ManualInvoiceStoresItsToDateFigures()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        ' BLP13 has 7.5 h at 120 = 900 in March 2025. The first invoice bills that time, with
        ' nothing billed before it, so its to-date amount is 0 and its last bill number is "0".
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP13"))
        b.PostBack("lnkRefreshTE", "", Fields("ddTEMonthFrom", "3", "ddTEDayFrom", "1", "ddTEYearFrom", "2025", "ddTEMonthTo", "3", "ddTEDayTo", "31", "ddTEYearTo", "2025"))
        Dim first = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        ' The second invoice, 2 × 50 = 100, has no time left to bill (0 hours). Its to-date amount
        ' is the first invoice's 900 and its last bill number is the first invoice's number.
        Dim number = ManualInvoice(b, "BLP13", "2", "50", "0")
        Dim sql = "SELECT TransactionInvBillAmt * 1, calcHoursWorked * 1, calcAmtBilledtoDate * 1, calcLastBillInvNum FROM TransactionTable WHERE TransactionInvNum = '"
        Assert.Equal({CStr(7.5 * 120), CStr(7.5), "0", "0"}, Q(sql & first & "'")(0).ItemArray.Select(Function(v) v.ToString()))
        Assert.Equal({CStr(2 * 50), "0", CStr(7.5 * 120), first}, Q(sql & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub ManualInvoiceMarksAFullyBilledProjectCompleted()
        Dim b = Login()
        Site.Query("INSERT INTO BQSTable (ParamName, ParamValue) VALUES ('FRMBILLREV_AUTO_COMPLETED', '-1')")
        Try
            ' BLP14 is fixed at 300 and this line bills 3 × 100 = 300. Unlike the billing review,
            ' the manual invoice completes the project without waiting for a posted answer.
            ManualInvoice(b, "BLP14", "3", "100", "0")
            Assert.Contains("have been billed 100% of the Contract Amount", b.Html)
            Assert.Equal("Completed", Q("SELECT ProjectStatus FROM Project WHERE ProjectID = 'BLP14'")(0)(0))
        Finally
            Site.Query("DELETE FROM BQSTable WHERE ParamName = 'FRMBILLREV_AUTO_COMPLETED'")
        End Try
    End Sub

    <Fact>
    Public Sub InvoiceReviewListsApprovesAndRenumbersAnInvoice()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "3", "100", "0")
        Invoice(b, number)
        Assert.Contains("300.00", b.Html)
        ' Approving the ticked row stores ApprovalStatus 2 and SUPERVISOR as approver. Renumbering
        ' then rewrites the number as "BL-" plus the old one.
        b.PostBack("lnkApprove", "", Fields("gridIR$ctl02$chkSelected", "on"))
        Assert.Equal({"2", "SUPERVISOR"}, Q("SELECT ApprovalStatus, ApprovedBy FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
        b.PostBack("lnkUpdateInvNo", "", Fields("gridIR$ctl02$txtInvoiceNo", "BL-" & number))
        Assert.Equal(1, Q("SELECT * FROM TransactionTable WHERE TransactionInvNum = 'BL-" & number & "'").Count)
    End Sub

    <Fact>
    Public Sub InvoiceReviewPostedInvoiceKeepsItsNumber()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "1", "70", "0")
        ' Marking it printed sets the send flag "B", and after that the number may no longer be
        ' changed. The list is reloaded before each action because each action changes the page.
        Invoice(b, number).PostBack("lnkMarkPrinted")
        Assert.Equal("B", Q("SELECT TransactionInvSendBillFlag FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0)(0))
        Invoice(b, number).PostBack("lnkUpdateInvNo", "", Fields("gridIR$ctl02$txtInvoiceNo", "X" & number))
        Assert.Contains("You can not change invoice number on a posted invoice", b.Html)
        Assert.Equal(0, Q("SELECT * FROM TransactionTable WHERE TransactionInvNum = 'X" & number & "'").Count)
    End Sub

    ' A project numbering its own invoices, with no number stored yet: posting its draft starts at 1.
    <Fact>
    Public Sub InvoiceReviewPostedDraftOfACustomNumberedProjectStartsAtOne()
        Dim b = Login()
        ' InvNum is left unset for BLP22, and the draft is inserted directly with number "<BL22>"
        ' and IsDraft -1.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID, UseCustomInvNum, InvPrefix, InvPostFix) VALUES ('BLP22', 'Twenty-two', 'Active', 'Hourly', 'BLC6', 'BLE1', -1, 'BLQ-', '-A')")
        Site.Query("INSERT INTO TransactionTable (TransactionID, ProjectID, ClientID, TransactionInvNum, InvoiceDate, TransactionInvBillAmt, IsDraft, IsLateFeeInvoice, TransactionInvSendBillFlag) VALUES ('{BBBBBBBB-4444-0000-0000-000000000022}', 'BLP22', 'BLC6', '<BL22>', '2025-03-01 00:00:00', 80, -1, 0, 'Y')")
        b.Get("Billing/InvReview.aspx")
        ' Draft invoices are listed only after the draft check box is posted, so it goes first,
        ' before filtering on "<BL22>".
        b.PostBack("chkDraftInv", "", Fields("chkDraftInv", "on"))
        b.PostBack("lnkRefresh", "", Fields("chkInv", "on", "lbInvNo", "<BL22>"))
        b.PostBack("gridIR$ctl02$lnkSelect")
        b.PostBack("lnkMarkPrinted")
        ' Marking the draft printed posts it: the number becomes "BLQ-" & 1 & "-A", IsDraft
        ' becomes 0, and the project's InvNum is stored as 1.
        Assert.Equal({"BLQ-1-A", "0", "1"}, Q("SELECT TransactionInvNum, IsDraft * 1, InvNum FROM TransactionTable JOIN Project USING (ProjectID) WHERE ProjectID = 'BLP22'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub InvoiceReviewReverseDeletesTheInvoiceAndReleasesItsTime()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP10"))
        ' BLP10's single entry (2 h × 100) is billed, so it is "P" before the reversal.
        b.PostBack("lnkRefreshTE", "", Fields("ddTEMonthFrom", "3", "ddTEDayFrom", "1", "ddTEYearFrom", "2025", "ddTEMonthTo", "3", "ddTEDayTo", "31", "ddTEYearTo", "2025"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess")
        b.Click("btnYes")
        Assert.Equal("P", Q("SELECT TEBillStatus FROM TimeEntry WHERE TEID = '{BBBBBBBB-0000-0000-0000-000000000010}'")(0)(0))
        ' Reversing removes the invoice row, puts the entry back to "N" and clears its
        ' TransactionID.
        Invoice(b, number).PostBack("lnkReverse")
        Assert.Equal(0, Q("SELECT * FROM TransactionTable WHERE TransactionInvNum = '" & number & "'").Count)
        Assert.Equal({"N", ""}, Q("SELECT TEBillStatus, TransactionID FROM TimeEntry WHERE TEID = '{BBBBBBBB-0000-0000-0000-000000000010}'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub InvoiceReviewFilterMatchingNothingEmptiesTheList()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "1", "90", "0")
        Invoice(b, number)
        Assert.Contains("gridIR$ctl02$", b.Html)
        ' The invoice-number filter is kept and a date range of 1/1/2000 to 1/2/2000 is added,
        ' which the invoice's date lies outside, so the grid must have no data row.
        b.PostBack("lnkRefresh", "", Fields("chkInv", "on", "lbInvNo", number, "chkDated", "on", "ddFromMonth", "1", "ddFromDay", "1", "ddFromYear", "2000", "ddToMonth", "1", "ddToDay", "2", "ddToYear", "2000"))
        Assert.DoesNotContain("gridIR$ctl02$", b.Html)
    End Sub

    <Fact>
    Public Sub InvoiceReviewAddsALateFeeToAManualInvoice()
        Dim b = Login()
        b.Get("Billing/ManualInvoice.aspx")
        ' BLP15 carries interest of 1.5% per 30 days (ProjectIRate 1.5, ProjectIRateDays 30). The
        ' line is 3 × 100 = 300, and the invoice date is set to 3/1/2025 on processing.
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP15"))
        Dim row = Regex.Match(b.Html, "name=""(grdManualInv\$ctl\d+\$)txtNewDescription""").Groups(1).Value
        b.PostBack(row & "lnkInsert", "", Fields(row & "txtNewDescription", "Work", row & "txtNewUnits", "3", row & "txtNewRate", "100", row & "txtNewAmount", CStr(3 * 100), row & "txtNewTaxPerc", "0"))
        Dim number = Box(b, "txtInv")
        b.PostBack("lnkProcess", "", Fields("ddMonth", "3", "ddday", "1", "ddYear", "2025"))
        b.Click("btnYes")
        Invoice(b, number).PostBack("lnkCalLateFee", "", Fields("ddLFMonth", "4", "ddLFDay", "30", "ddLFYear", "2025"))
        Assert.Contains("A total of 1 late fee invoice was generated", b.Html)
        ' 1.5% a month on the balance for the 60 days from 3/1 to 4/30.
        Dim r = Q("SELECT LateFee.TransactionInvBillAmt * 1, LateFee.TransactionInvNum FROM TransactionTable LateFee JOIN TransactionTable Inv ON LateFee.LinkedTransactionID = Inv.TransactionID WHERE Inv.TransactionInvNum = '" & number & "' AND LateFee.IsLateFeeInvoice = -1")(0)
        ' 300 × 1.5 / 100 × 60 / 30 = 9, and CStr of that Double gives "9". The late-fee invoice
        ' is linked to the original invoice and numbered "LF-" plus its number.
        Assert.Equal({CStr(3 * 100 * 1.5 / 100 * 60 / 30), "LF-" & number}, r.ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub InvoiceReviewPrintsSubmitsAndMemorizesTheSelectedInvoice()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "1", "60", "0")
        ' Each action leaves the review page (report, memorized invoice, submit form), so the
        ' invoice is listed and selected again before the next one.
        Invoice(b, number).PostBack("lnkPrint")
        Assert.Contains("Report_View.aspx", b.Html)
        Invoice(b, number).PostBack("lnkMemorize")
        Assert.Contains("MemorizedInvoicesMain.aspx?TransactionID=", b.Url)
        Assert.Equal(number, Box(b, "txtInvoice"))
        Invoice(b, number).PostBack("lnkSubmit", "", Fields("gridIR$ctl02$chkSelected", "on"))
        Assert.Contains("SubmitForm.aspx?pIR=InvoiceReview", b.Url)
    End Sub

    <Fact>
    Public Sub MemorizedInvoiceIsScheduledEditedAndProcessedWhenDue()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "2", "50", "0")
        ' TransactionID is stored as brace-GUID text; the braces are trimmed off for the query
        ' string.
        Dim id = Q("SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0)(0).ToString().Trim("{"c, "}"c)
        b.Get("Billing/MemorizedInvoicesMain.aspx?TransactionID=" & id & "&TransactionInvNum=" & number & "&TransactionInvBillAmt=100&CalledFrom=MI")
        ' A monthly schedule starting 3/1/2025 is saved, and its row must hold Monthly, that start
        ' date and AlertType 1.
        b.PostBack("lnkSave", "", Fields("txtName", "BL monthly " & number, "ddFrequency", "Monthly", "ddStartMonth", "3", "ddStartDay", "1", "ddStartYear", "2025", "txtProcessedByEmp", "SUPERVISOR"))
        Assert.Equal({"Monthly", "2025-03-01", "1"}, Q("SELECT Frequency, date(StartDate), AlertType FROM RecurringSchedules WHERE RecurringName = 'BL monthly " & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
        b.Get("Billing/MemorizedInvoicesList.aspx")
        ' Finds the check box of the list row holding this name. The tempered (?:(?!</tr>).)*
        ' keeps the match inside one table row, so another row's box is not taken.
        Dim box = Regex.Match(b.Html, "name=""(gridMI\$ctl\d+\$)chkB""[^>]*>(?:(?!</tr>).)*BL monthly " & number, RegexOptions.Singleline).Groups(1).Value
        b.PostBack("lnkProcess", "", Fields(box & "chkB", "on"))
        ' Processing the due schedule creates a copy of the 2 × 50 = 100 invoice dated on the
        ' start date, and raises the schedule's process counter from 0.
        Assert.Equal({"100", "2025-03-01"}, Q("SELECT TransactionInvBillAmt * 1, date(InvoiceDate) FROM TransactionTable WHERE ProjectID = 'BLP8' AND InvoiceDate = '2025-03-01 00:00:00'")(0).ItemArray.Select(Function(v) v.ToString()))
        Assert.NotEqual("0", Q("SELECT ProcessCounter FROM RecurringSchedules WHERE RecurringName = 'BL monthly " & number & "'")(0)(0).ToString())
    End Sub

    ' The copy made from a memorized invoice stores the project's to-date figures, as a manual invoice does.
    <Fact>
    Public Sub MemorizedInvoiceCopyStoresItsToDateFigures()
        Dim b = Login()
        ' A project of its own, so the copy is the only other invoice of BLPMEM. Its to-date
        ' amount is the first invoice's 2 × 50 = 100, and its last bill number is that invoice's
        ' number.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ClientID, EmployeeID) VALUES ('BLPMEM', 'Memo', 'Active', 'Hourly', 'BLC6', 'BLE1')")
        Dim number = ManualInvoice(b, "BLPMEM", "2", "50", "0")
        Dim id = Q("SELECT TransactionID FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0)(0).ToString().Trim("{"c, "}"c)
        b.Get("Billing/MemorizedInvoicesMain.aspx?TransactionID=" & id & "&TransactionInvNum=" & number & "&TransactionInvBillAmt=100&CalledFrom=MI")
        b.PostBack("lnkSave", "", Fields("txtName", "BL totals " & number, "ddFrequency", "Monthly", "ddStartMonth", "3", "ddStartDay", "1", "ddStartYear", "2025", "txtProcessedByEmp", "SUPERVISOR"))
        b.Get("Billing/MemorizedInvoicesList.aspx")
        Dim box = Regex.Match(b.Html, "name=""(gridMI\$ctl\d+\$)chkB""[^>]*>(?:(?!</tr>).)*BL totals " & number, RegexOptions.Singleline).Groups(1).Value
        b.PostBack("lnkProcess", "", Fields(box & "chkB", "on"))
        Assert.Equal({"100", "100", number}, Q("SELECT TransactionInvBillAmt * 1, calcAmtBilledtoDate * 1, calcLastBillInvNum FROM TransactionTable WHERE ProjectID = 'BLPMEM' AND TransactionInvNum <> '" & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    <Fact>
    Public Sub InvoiceTemplatePickHandsTheFileToTheOpener()
        Dim b = Login()
        b.Get("Billing/InvoiceTemplate.aspx?pInvoiceFolder=Fixed%20Invoices&pInvoiceFile=Fixed%20Invoice.rpc&pTextBox=txtT")
        ' Exactly one "Fixed Invoice(GST).rpc" entry must be listed in the folder named by the
        ' query string.
        Assert.Single(Regex.Matches(b.Html, ">Fixed Invoice\(GST\)\.rpc<"))
        b.PostBack("lnkOk")
        ' OK writes "folder/file" into the opener's text box named by pTextBox (txtT) through
        ' script.
        Assert.Contains("getElementById('txtT').value = 'Fixed Invoices/Fixed Invoice.rpc'", b.Html)
    End Sub

    <Fact>
    Public Sub ChartOfAccountsAddsEditsAndDeletesAccounts()
        Dim b = Login()
        b.Get("ChartofAccounts/ChartofAccounts.aspx")
        ' An empty account name must be refused. BL100 is then added with type 0, and BL110 under
        ' it as a sub-account.
        b.PostBack("lnkSave", "", Fields("txtaccno", "BL100", "txtaccname", ""))
        Assert.Contains("Account Type, Account Number and Account Name are required fields", b.Html)
        b.PostBack("lnkSave", "", Fields("txtaccno", "BL100", "txtaccname", "Bank", "DDAcctype", "0"))
        b.PostBack("lnkSave", "", Fields("txtaccno", "BL110", "txtaccname", "Petty", "DDAcctype", "0", "DDSubAcctOf", "BL100"))
        Assert.Equal("BL100", Q("SELECT ParentAccountID FROM AccountList WHERE AccountID = 'BL110'")(0)(0))
        ' Extracts the tree's postback argument "sel|..." for the node whose text follows it. The
        ' tree is rebuilt after each save, so a node is looked up and selected again before each
        ' action.
        Dim node = Function(name As String) Regex.Match(b.Html, "&#39;TreeView1&#39;,&#39;(sel\|[0-9_]+)&#39;\)[^>]*>\s*" & name).Groups(1).Value
        b.PostBack("TreeView1", node("BL100"))
        b.PostBack("lnkUpdate", "", Fields("txtaccname", "Bank account"))
        Assert.Equal("Bank account", Q("SELECT AccountName FROM AccountList WHERE AccountID = 'BL100'")(0)(0))
        b.PostBack("TreeView1", node("BL100"))
        ' The parent cannot be deleted while BL110 hangs under it (the check uses the page's own
        ' wording); the sub-account itself can be deleted.
        b.PostBack("lnkDelete")
        Assert.Contains("Cannot delete Account because Of Assocaited sub-accounts", b.Html)
        b.PostBack("TreeView1", node("BL110"))
        b.PostBack("lnkDelete")
        Assert.Equal(0, Q("SELECT * FROM AccountList WHERE AccountID = 'BL110'").Count)
    End Sub

    <Fact>
    Public Sub ServiceFeeScheduleAddsEditsAndDeletesARate()
        Dim b = Login()
        b.Get("FeeSchedule/ServiceFeeSchedule.aspx")
        ' Picks schedule BLFS from the seed, starts a new rate, then posts the employee before the
        ' rest of the rate's fields.
        b.PostBack("FSID", "", Fields("FSID", "BLFS"))
        b.PostBack("lnkNew")
        b.PostBack("txtEmp", "", Fields("txtEmp", "BLE1"))
        b.PostBack("lnkSave", "", Fields("txtActivity", "GEN:COMP", "txtNewBillRate", "150", "txtNewBRMult", "", "txtNewCostRate", "60", "txtNewOTMul", "1.5", "txtNewMinHrs", "2", "txtNewMemo", "senior"))
        Assert.Equal({"BLE1", "GEN:COMP", "150", "60", "1.5", "2", "senior"}, Q("SELECT EmployeeId, ActivityId, FSBillRate * 1, FSCostRate * 1, FSOTMulti, FSMinHours, FSMemo FROM FeeScheduleDetail WHERE FSID = 'BLFS'")(0).ItemArray.Select(Function(v) v.ToString()))
        ' The rate is selected as the grid's row ctl01 both before the update to 175 and before
        ' the delete.
        b.PostBack("SFSGrid$ctl01$lnkSelect")
        b.PostBack("lnkUpdate", "", Fields("txtNewBillRate", "175", "txtNewBRMult", ""))
        Assert.Equal("175", Q("SELECT FSBillRate * 1 FROM FeeScheduleDetail WHERE FSID = 'BLFS'")(0)(0).ToString())
        b.PostBack("SFSGrid$ctl01$lnkSelect")
        b.PostBack("lnkDelete")
        Assert.Equal(0, Q("SELECT * FROM FeeScheduleDetail WHERE FSID = 'BLFS'").Count)
    End Sub

    <Fact>
    Public Sub ExpenseFeeScheduleIsAddedOnceWithAnId()
        Dim b = Login()
        b.Get("FeeSchedule/frmAddNewEFS.aspx")
        ' A schedule without an ID must not be saved. One with an ID is saved, and the page asks
        ' its opener to refresh.
        b.PostBack("lnk_Nsave", "", Fields("txtNewScheduleID", "", "txtNewScheduleDesc", "No id"))
        Assert.Equal(0, Q("SELECT * FROM FeeScheduleExp WHERE FSName = 'No id'").Count)
        b.PostBack("lnk_Nsave", "", Fields("txtNewScheduleID", "BLEFS", "txtNewScheduleDesc", "Mileage"))
        Assert.Contains("RefreshOpener()", b.Html)
        Assert.Equal("Mileage", Q("SELECT FSName FROM FeeScheduleExp WHERE FSExpID = 'BLEFS'")(0)(0))
    End Sub

    <Fact>
    Public Sub ExpenseFeeScheduleBasedOnAnotherTakesItsRates()
        Dim b = Login()
        b.Get("FeeSchedule/frmAddNewEFS.aspx")
        ' The new schedule copies both detail rows of BLEFS0: BLX 0.65 with markup 10, and BLY 40
        ' with markup 15.
        b.PostBack("lnk_Nsave", "", Fields("txtNewScheduleID", "BLEFS1", "txtNewScheduleDesc", "Travel copy", "chkBasedOn", "on", "ddbasedOn", "BLEFS0"))
        Assert.Equal({"BLX 0.65 10", "BLY 40 15"}, Q("SELECT ExpID || ' ' || Amount || ' ' || FSExpMarkup FROM FeeScheduleDetailExp WHERE FSExpID = 'BLEFS1' ORDER BY ExpID").Cast(Of DataRow).Select(Function(d) d(0).ToString()))
    End Sub

    <Fact>
    Public Sub VendorBillWithoutADueDateIsSaved()
        Dim b = Login()
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub) VALUES ('BLV1', 'No due', 'Active', -1)")
        b.Get("VendorBills/frmVendorBills.aspx")
        b.PostBack("txtVendorID", "", Fields("txtVendorID", "BLV1"))
        ' The due-date lists are left on their placeholder entries (MM, DD, YYYY), and the bill
        ' must be saved with a NULL due date.
        b.PostBack("lnkSave", "", Fields("txtReference", "R1", "ddDuemonth", "MM", "ddDueDay", "DD", "ddDueYear", "YYYY"))
        Assert.Equal(1, Q("SELECT * FROM VendorBill WHERE VendorID = 'BLV1' AND BillRef = 'R1' AND BillDueDate IS NULL").Count)
    End Sub

    <Fact>
    Public Sub VendorBillOpenedAfterAnotherShowsItsOwnMemo()
        Dim b = Login()
        Site.Query("INSERT INTO VendorBill (VendorBillID, BillNumber, BillDate, BillDueDate, VendorID, BillMemo, BillRef) VALUES " &
                   "('{BBBBBBBB-4444-0000-0000-000000000001}', 'BLVB1', '2026-12-01', '2026-12-01', 'BLE1', 'First memo', ''), ('{BBBBBBBB-4444-0000-0000-000000000002}', 'BLVB2', '2026-12-01', '2026-12-01', 'BLE1', '', '')")
        b.Get("VendorBills/frmVendorBills.aspx")
        b.PostBack("LnkBtnViewVB")
        b.PostBack("txtBillNo", "", Fields("txtBillNo", "BLVB1"))
        Assert.Contains("First memo", b.Html)
        ' BLVB2's memo is empty, so the first bill's memo must not stay on the page.
        b.PostBack("txtBillNo", "", Fields("txtBillNo", "BLVB2"))
        Assert.DoesNotContain("First memo", b.Html)
    End Sub

    ' A memorized invoice whose description is cleared in its edit panel is stored with no description.
    <Fact>
    Public Sub MemorizedInvoiceUpdateClearsTheDescription()
        Dim b = Login()
        ' INSERT OR IGNORE lets the fixed RecurringID already exist without failing. The start
        ' date in 2099 keeps the schedule from being due.
        Site.Query("INSERT OR IGNORE INTO RecurringSchedules (RecurringID, RecurringName, Description, Frequency, StartDate, RecurOption, RecurValue, AlertType, EmployeeID, TransactionOption, NextInvNo, RecMemo, isInActive, UseMemoOnInvoice, BQTableID, ProcessCounter, TransactionID) " &
            "VALUES ('{BBBBBBBB-5555-0000-0000-000000000001}', 'BL described', 'Old note', 'Monthly', '2099-03-01 00:00:00', 1, 0, 1, 'SUPERVISOR', '1', char(254) || char(254), '', -1, 0, 1, 0, '{BBBBBBBB-4444-0000-0000-000000000001}')")
        b.Get("Billing/MemorizedInvoicesMain.aspx")
        ' The edit button may come before or after the name within the row, hence the two
        ' alternatives. Only one group matches, so their values are joined.
        Dim edit = Regex.Match(b.Html, "name=""(gridMI\$ctl\d+\$)imgEdit""(?:(?!</tr>).)*BL described|BL described(?:(?!</tr>).)*name=""(gridMI\$ctl\d+\$)imgEdit""", RegexOptions.Singleline)
        b.Post(Fields(edit.Groups(1).Value & edit.Groups(2).Value & "imgEdit.x", "1", edit.Groups(1).Value & edit.Groups(2).Value & "imgEdit.y", "1"))
        Assert.Equal("Old note", Box(b, "txtDescription"))
        b.PostBack("lnkUpdate", "", Fields("txtDescription", ""))
        Assert.Equal("", Q("SELECT Description FROM RecurringSchedules WHERE RecurringName = 'BL described'")(0)(0).ToString())
    End Sub
    ' Cost + Fixed Fee: 2 hours at 100 on a contract of 1,000 with a fixed fee of 100 carry a fee of 20 (220 due); an
    ' amount due entered as 330 is billed as 330 of service, the fee counted once.
    <Fact>
    Public Sub BillingReviewAmountDueEditKeepsTheFixedFeeOnce()
        ' Logs in only so the seed rows, such as BLE1, exist before the inserts below; the review
        ' then logs in again.
        Login()
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('BLC15', 'Client 15', 'Active')")
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, FixedFee, ClientID, EmployeeID) VALUES ('BLP19', 'Nineteen', 'Active', 'Cost + Fixed Fee', 1000, 100, 'BLC15', 'BLE1')")
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) VALUES " &
                   "('{BBBBBBBB-0000-0000-0000-000000000019}', 'BLE1', 'BLP19', 'GEN:COMP', '2025-03-19 00:00:00', 2, 2, 100, -1, -1, 1, 'N', '2025-03-19 00:00:00')")
        Dim b = Review("BLC15")
        Assert.Equal("220", Box(b, "gridBR$ctl02$txtAmtNextDue"))
        b.PostBack("gridBR$ctl02$txtAmtNextDue", "", Fields("gridBR$ctl02$txtAmtNextDue", "330"))
        b.PostBack("lnkProcess", "", Fields("gridBR$ctl02$chkBill", "on"))
        Dim r = Q("SELECT TransactionInvBillAmt * 1, ServiceAmt * 1, FixedFee * 1 FROM TransactionTable WHERE ProjectID = 'BLP19'")(0)
        Assert.Equal({"330", "330", "20"}, r.ItemArray.Select(Function(v) v.ToString()))
    End Sub

    ' A project ID with an apostrophe is listed with its approved work.
    <Fact>
    Public Sub BillingReviewListsAProjectWhoseIDHasAnApostrophe()
        Login()
        Site.Query("INSERT INTO Client (ClientID, ClientCompany, Status) VALUES ('BLC16', 'Client 16', 'Active')")
        ' The doubled quote in the SQL literal stores the ID as BLP20'S. Its 3 h × 100 must show
        ' as 300 due.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID, EmployeeID) VALUES ('BLP20''S', 'O''Neil', 'Active', 'Hourly', 0, 'BLC16', 'BLE1')")
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) VALUES " &
                   "('{BBBBBBBB-0000-0000-0000-000000000020}', 'BLE1', 'BLP20''S', 'GEN:COMP', '2025-03-20 00:00:00', 3, 3, 100, -1, -1, 1, 'N', '2025-03-20 00:00:00')")
        Dim b = Review("BLC16")
        Assert.Equal("300", Box(b, "gridBR$ctl02$txtAmtNextDue"))
    End Sub

    <Fact>
    Public Sub InvoiceReviewMemorizeAfterSortingAsksForARow()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "1", "40", "0")
        ' Sorting the grid clears the selection while Memorize stays shown.
        Invoice(b, number).PostBack("gridIR$ctl01$ctl00")
        b.PostBack("lnkMemorize")
        Assert.Contains("Please select a row from the grid.", b.Html)
    End Sub

    ' Time grouped by item: an item billed at rate 0 is listed at 0 and the other items still load.
    <Fact>
    Public Sub ManualInvoiceGroupsTimeWithAZeroRateItem()
        Dim b = Login()
        ' GEN:COMP is 2 h at rate 0 = 0, and GEN:DRAW is 3 h × 100 = 300. Grouped by item, the
        ' total is $300.00 with the zero-rate item still listed.
        Site.Query("INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType, ProjectConAmt, ClientID, EmployeeID) VALUES ('BLP21','Twenty-one','Active','Hourly',0,'BLC6','BLE1')")
        Site.Query("INSERT INTO TimeEntry (TEID, EmployeeID, ProjectID, ActivityID, TEDate, TEHours, aHours, TEBillRate, TEBill, TEPosted, WUD, TEBillStatus, CreatedOn) VALUES " &
                   "('{BBBBBBBB-0000-0000-0000-000000000021}', 'BLE1', 'BLP21', 'GEN:COMP', '2025-03-10 00:00:00', 2, 2, 0, -1, -1, 1, 'N', '2025-03-10 00:00:00'), " &
                   "('{BBBBBBBB-0000-0000-0000-000000000022}', 'BLE1', 'BLP21', 'GEN:DRAW', '2025-03-11 00:00:00', 3, 3, 100, -1, -1, 1, 'N', '2025-03-11 00:00:00')")
        b.Get("Billing/ManualInvoice.aspx")
        b.PostBack("txtProjectID", "", Fields("txtProjectID", "BLP21"))
        b.PostBack("lnkRefreshTE", "", Fields("chkGroupbyItem", "on", "ddTEMonthFrom", "3", "ddTEDayFrom", "1", "ddTEYearFrom", "2025", "ddTEMonthTo", "3", "ddTEDayTo", "31", "ddTEYearTo", "2025"))
        Assert.Contains("GEN:COMP", b.Html)
        Assert.Equal("$300.00", Box(b, "lblTotal"))
    End Sub

    ' SUPERVISOR, the last name of the submit page's list, is the invoice's approver.
    <Fact>
    Public Sub InvoiceReviewSubmitsTheInvoiceToTheSupervisorPicked()
        Dim b = Login()
        Dim number = ManualInvoice(b, "BLP8", "1", "30", "0")
        Invoice(b, number).PostBack("lnkSubmit", "", Fields("gridIR$ctl02$chkSelected", "on"))
        ' Submitting to SUPERVISOR stores ApprovalStatus 1 and that approver, whereas approving in
        ' an earlier test stores 2.
        b.PostBack("lnkOK", "", Fields("Submit", "rbSubmitTo", "cmbEmp", "SUPERVISOR"))
        Assert.Equal({"1", "SUPERVISOR"}, Q("SELECT ApprovalStatus, ApprovedBy FROM TransactionTable WHERE TransactionInvNum = '" & number & "'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    ' The first update rebuilds the tree without a selection; a type changed in a second update still reaches the sub-account.
    <Fact>
    Public Sub ChartOfAccountsSecondUpdateCarriesTheTypeToTheSubAccounts()
        Dim b = Login()
        b.Get("ChartofAccounts/ChartofAccounts.aspx")
        b.PostBack("lnkSave", "", Fields("txtaccno", "BL200", "txtaccname", "Cash", "DDAcctype", "0"))
        b.PostBack("lnkSave", "", Fields("txtaccno", "BL210", "txtaccname", "Till", "DDAcctype", "0", "DDSubAcctOf", "BL200"))
        ' BL200 is selected once; the second update is posted without selecting it again, because
        ' the first update rebuilds the tree.
        b.PostBack("TreeView1", Regex.Match(b.Html, "&#39;TreeView1&#39;,&#39;(sel\|[0-9_]+)&#39;\)[^>]*>\s*BL200").Groups(1).Value)
        b.PostBack("lnkUpdate", "", Fields("txtaccname", "Cash box"))
        b.PostBack("lnkUpdate", "", Fields("DDAcctype", "1"))
        ' Type 1 from the second update must reach both BL200 and its sub-account BL210.
        Assert.Equal({"BL200|1", "BL210|1"}, Q("SELECT AccountID || '|' || AccountTypeID FROM AccountList WHERE AccountID IN ('BL200', 'BL210') ORDER BY AccountID").Cast(Of DataRow).Select(Function(r) r(0).ToString()))
    End Sub

    ' A vendor bill submitted by SUPERVISOR to the employee manager goes to the vendor's manager, as a submit to the client manager does.
    <Fact>
    Public Sub VendorBillSubmittedToTheEmployeeManagerBySupervisorGoesToTheVendorsManager()
        Dim b = Login()
        ' BLV2's manager is BLE1, so a submit to the employee manager must store BLE1 as approver
        ' with ApprovalStatus 1.
        Site.Query("INSERT INTO Employee (EmployeeID, EmpLName, Status, IsSub, EmpManager) VALUES ('BLV2', 'Managed', 'Active', -1, 'BLE1')")
        Site.Query("INSERT INTO VendorBill (VendorBillID, BillNumber, BillDate, BillDueDate, VendorID, BillMemo, BillRef) VALUES ('{BBBBBBBB-4444-0000-0000-000000000003}', 'BLVB3', '2026-12-01', '2026-12-01', 'BLV2', '', '')")
        b.Get("VendorBills/frmVendorBills.aspx")
        b.PostBack("LnkBtnViewVB")
        b.PostBack("txtBillNo", "", Fields("txtBillNo", "BLVB3"))
        b.PostBack("lnkSubmit")
        b.PostBack("lnkOK", "", Fields("Submit", "rbEmpManager"))
        Assert.Equal({"1", "BLE1"}, Q("SELECT ApprovalStatus, ApprovedBy FROM VendorBill WHERE BillNumber = 'BLVB3'")(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub
End Class
