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
End Class
