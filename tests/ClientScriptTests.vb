''' <summary>
''' What the site's client script (RenneLin.js) writes into a page's hidden fields, posted as a browser posts it, and
''' what the server stores from it.
''' </summary>
<Collection("Site")>
Public Class ClientScriptTests
    Private ReadOnly Site As Site

    ' One employee, one project and a non-billable activity for the time card.
    Private Const Lists As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, EmpBillRate, EmpCostRate, StandardDayHours, StandardHours) VALUES ('TS1', 'Script', 'Active', 100, 50, 8, 40);" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('TSP1', 'TS Project', 'Active', 'Hourly');" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable) VALUES ('TSA1', 'Calls', 0)"

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ' The simple time card: on a day's box the script keeps TEMemo<day> from the memo box and hdnSTCMoreOptions<day>
    ' from the Billable, Overtime and Extra boxes ("TEBill,TEOT,TEXtraWork" as -1/0); Save stores them, new and changed.
    <Fact>
    Public Sub SimpleTimeCardSavesTheMemoAndDayOptionsTheScriptFills()
        Dim b = LoginAndSeed(Site, Lists)
        b.Get("TimeExpense/SimpleTE.aspx")
        b.PostBack("txtEmpProj", "", Fields("txtEmpProj", "TS1", "ddMonth", "1", "ddDay", "12", "ddYear", "2026"))
        Const Row As String = "gridTESimple$ctl02$"
        b.PostBack("lnkSave", "", Fields(Row & "txtProjectID", "TSP1", Row & "txtActivityID", "TSA1", Row & "H1", "3",
                                         Row & "TEMemo1", "met the client", Row & "hdnSTCMoreOptions1", "-1,-1,0"))
        Const Saved As String = "SELECT TEMemo, TEBill * 1, TEOT * 1, TEXtraWork * 1 FROM TimeEntry WHERE EmployeeID='TS1'"
        Assert.Equal({"met the client", "-1", "-1", "0"}, Site.Query(Saved).Rows(0).ItemArray.Select(Function(v) v.ToString()))
        b.PostBack("lnkSave", "", Fields(Row & "TEMemo1", "met the client twice", Row & "hdnSTCMoreOptions1", "0,0,-1"))
        Assert.Equal({"met the client twice", "0", "0", "-1"}, Site.Query(Saved).Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    ' A user whose message rights deny Send (module 37, second flag) gets the Send image disabled, and the Send link with it:
    ' the link kept its __doPostBack, and clicking it sent the message.
    <Fact>
    Public Sub MessageComposeWithoutSendRightOffersNoSendLink()
        Session.LoginAndSeed(Site, "INSERT INTO Employee (EmployeeID, EmpFName, Status) VALUES ('MSGNS', 'No send', 'Active');" & Session.SecurityRows("MSGNS", 37, 1))
        Dim b = Session.LoginWithSecurityOn(Site, "MSGNS")
        b.Get("Message/MessageCompose.aspx")
        Assert.Matches("<a id=""lnkSend""[^>]*>Send</a>", b.Html)
        Assert.DoesNotMatch("<a id=""lnkSend""[^>]*href", b.Html)
    End Sub
End Class
