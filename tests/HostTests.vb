Imports System.Text.RegularExpressions

''' <summary>Where the site meets Mono's ASP.NET: pages as a browser gets and posts them.</summary>
<Collection("Site")>
Public Class HostTests
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>A two-line journal note in its multi-line box (inside panels), saved twice untouched.</summary>
    <Fact>
    Public Sub UntouchedMultiLineBoxPostsBackItsText()
        Dim b = Session.LoginAndSeed(Site,
            "INSERT INTO Project (ProjectID, ProjectCode, ProjectName, ProjectStatus, ProjectIsPhase) VALUES ('HTJ1:', 'HTJ1', 'Host journal', 'Active', 0);" &
            "INSERT INTO ProjectJournal (JournalID, ProjectID, JDate, EmployeeID, Notes, Status, jType, LinkID) VALUES ('{7E000000-0000-4000-8000-0000001D0001}', 'HTJ1:', '2026-01-10', 'SUPERVISOR', 'Line one' || char(13, 10) || 'Line two', -1, 4, '')")
        b.Get("Project/ProjectJournal.aspx?jProjectID=HTJ1:&ViewBy=4")
        b.PostBack("ddPeriod", "", Session.Fields("ddPeriod", "All"))
        For i = 1 To 2
            b.PostBack("grdProjectJournal$ctl02$ctl00")
            b.PostBack("lnkSave")
        Next
        Assert.Equal("Line one" & vbCrLf & "Line two", Site.Query("SELECT Notes FROM ProjectJournal WHERE ProjectID='HTJ1:'").Rows(0)(0))
    End Sub

    ' HMEL has every right (the SUPERVISOR password), HMD no security rows; they log expenses on HMP1 against HMX1 and HMX2 (with a markup).
    Private Shared ReadOnly Mobile As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, Status, IsSub) VALUES ('HMEL', 'Mo', 'Active', 0), ('HMD', 'Day', 'Active', 0);" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus, ProjectConType) VALUES ('HMP1', 'Host mobile', 'Active', 'Hourly');" &
        "INSERT INTO Expense (ExpID, ExpDescription, ExpCost, ExpMarkup, ExpBillable, IsInactive) VALUES ('HMX1', 'Fare', 20, 0, -1, 0), ('HMX2', 'Hotel', 50, 15, -1, 0);" &
        Session.SecurityRows("HMEL")

    ''' <summary>Security on, a user with every right (expense log right 13: dates beyond the limits) logs an expense two years back on the mobile page (the default limit is 365 days).</summary>
    <Fact>
    Public Sub MobileExpenseBeyondTheDateLimitsIsSavedForAUserFreeOfThem()
        Session.LoginAndSeed(Site, Mobile)
        Dim b = Site.NewClient()
        Session.WithSecurityOn(Site, Sub()
            b.Get("Mobile/Default.aspx")
            b.Click("bn_login", Session.Fields("Txt_Userid", "HMEL", "Txt_Passcode", Session.Password))
        End Sub)
        b.Get("Mobile/mAddEditEL.aspx")
        b.Click("cmdSave", Session.Fields("ddProjID", "HMP1 |. Host mobile", "ddExpID", Regex.Match(b.Html, "value=""(HMX1 [^""]*)""").Groups(1).Value, "txtUnits", "1", "ddYear", (Today.Year - 2).ToString()))
        Assert.Equal(Today.AddYears(-2).ToString("yyyy-MM-dd"), Site.Query("SELECT substr(ELDate, 1, 10) FROM ExpenseLog WHERE EmployeeID = 'HMEL'").Rows(0)(0))
    End Sub

    ''' <summary>On the mobile expense page the user picks last month, then the 10th (a browser posts the month as it is picked only if the list posts back), and an expense with a markup (the markup box still shows the first expense's, as loaded), and saves.</summary>
    <Fact>
    Public Sub MobileExpenseKeepsTheDayPickedAfterTheMonthAndThePickedExpensesMarkup()
        Session.LoginAndSeed(Site, Mobile)
        Dim b = Site.NewClient()
        b.Get("Mobile/Default.aspx")
        b.Click("bn_login", Session.Fields("Txt_Userid", "HMD", "Txt_Passcode", "HMD"))
        b.Get("Mobile/mAddEditEL.aspx")
        Dim day = New Date(Today.AddMonths(-1).Year, Today.AddMonths(-1).Month, 10), month = day.ToString("MMM", Globalization.CultureInfo.InvariantCulture)
        If b.Html.Contains("<select name=""ddMonth"" onchange=") Then b.PostBack("ddMonth", "", Session.Fields("ddMonth", month))
        b.Click("cmdSave", Session.Fields("ddProjID", "HMP1 |. Host mobile", "ddExpID", Regex.Match(b.Html, "value=""(HMX2 [^""]*)""").Groups(1).Value, "txtUnits", "1", "ddMonth", month, "ddDay", "10", "ddYear", day.Year.ToString()))
        Assert.Equal({day.ToString("yyyy-MM-dd"), "15"}, Site.Query("SELECT substr(ELDate, 1, 10), ELMarkup * 1 FROM ExpenseLog WHERE EmployeeID = 'HMD'").Rows(0).ItemArray.Select(Function(v) v.ToString()))
    End Sub

    ''' <summary>Pages are sent as UTF-8 (the memorized invoice list's þ separators), and say so: a browser would read them as Latin-1.</summary>
    <Fact>
    Public Sub PagesSayTheyAreUtf8()
        Using http As New Net.Http.HttpClient()
            Assert.Equal("utf-8", http.GetAsync(Site.BaseUrl & "Default.aspx").Result.Content.Headers.ContentType.CharSet)
        End Using
    End Sub
End Class
