Imports System.Text.RegularExpressions

''' <summary>Reports: More Reports with filters, the navigator's canned reports, a list page's print.</summary>
<Collection("Site")>
Public Class ReportsTests
    Private ReadOnly Site As Site

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    ''' <summary>The report text that the print left for the Report_View.aspx popup it opens.</summary>
    Private Shared Function ReportView(b As Browser) As String
        Assert.Contains("Report_View.aspx", b.Html)
        Return b.Get("WebiReports/Report_View.aspx").Replace("\(", "(").Replace("\)", ")")
    End Function

    ''' <summary>Logs in and picks in More Reports a Company report that reads these fields.</summary>
    Private Function OpenReport(name As String, ParamArray fields As String()) As Browser
        Dim b = Session.LoginAsSupervisor(Site)
        File.WriteAllLines(Path.Combine(Site.Root, "Reports/Company/" & name & ".rpt"), fields)
        b.Get("WebiReports/MoreReports.aspx")
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""><img alt=""Expand Company""").Groups(1).Value)
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""[^>]*>" & name & ".rpt<").Groups(1).Value)
        Return b
    End Function

    ''' <summary>Range filters on a date and a Yes/No field, picked items of another: the new data file's GEN activities.</summary>
    <Fact>
    Public Sub MoreReportsPreviewsThePickedReportWithTheFiltersSet()
        Dim b = OpenReport("Activities", "Activity.ActivityID", "Activity.ActivityBillable", "TimeEntry.TEDate")
        b.PostBack("cmbDate1", "", Fields("cmbField1", "{TimeEntry.TEDate}", "cmbDate1", "Last Year"))
        b.PostBack("cmbField3", "", Fields("cmbField3", "{Activity.ActivityBillable} "))
        b.PostBack("cmbField4", "", Fields("cmbField4", "{Activity.ActivityID}", "cmbFrom3", "-1", "cmbTo3", "0"))
        b.PostBack("OptDiscrete2", "", Fields("Mode2", "OptDiscrete2"))
        b.Post(Fields("btnSelectItems2.x", "1", "btnSelectItems2.y", "1"))
        Dim boxes = Regex.Matches(b.Html, "name=""(gridSI\$\w+\$chkSel)""")
        b.Post(Fields("btnSelectItems2.x", "1", "btnSelectItems2.y", "1", boxes(0).Groups(1).Value, "on", boxes(2).Groups(1).Value, "on"))
        Assert.Contains("2 Items Selected", b.Html)
        b.Post(Fields("cmdViewReports.x", "1", "cmdViewReports.y", "1", "txtQuery", ""))

        Dim report = ReportView(b)
        Dim y = Today.Year - 1
        Assert.Contains("(Activities)", report)
        Assert.Contains("Selection: ({TimeEntry.TEDate} >= Date(" & y & ", 1, 1) AND {TimeEntry.TEDate} <= Date(" & y & ", 12, 31))  AND ({Activity.ActivityBillable} >= -1 AND {Activity.ActivityBillable} <= 0)  AND ({Activity.ActivityID} IN {?PARAM4})", report)
        Assert.Contains("PARAM4: GEN:COMP, GEN:SICK", report)
    End Sub

    <Fact>
    Public Sub MoreReportsGroupFilterPassesTheGroupsMembers()
        Dim b = OpenReport("Activity Groups", "Activity.ActivityID")
        b.PostBack("cmbField7", "", Fields("cmbField7", "{ActivityGroup.AGID}^Activity ID"))
        b.Post(Fields("cmdViewReports.x", "1", "cmdViewReports.y", "1", "txtQuery", "", "TxtFrom5", "ALL", "TxtTo5", "ALL"))

        Dim report = ReportView(b)
        Assert.Contains("Selection: ({Activity.ActivityID} IN {?PARAM7})", report)
        Assert.Contains("PARAM7: GEN:COMP, GEN:HOL, GEN:SICK, GEN:VAC", report)
    End Sub

    <Fact>
    Public Sub NavigatorPrintsACannedReport()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("ReportsNavigator.aspx")
        b.PostBack("LinkAgingNormal")
        Assert.Contains("'AgingReport'", b.Html)
        Assert.Contains("(Aging Report)", ReportView(b))
    End Sub

    <Fact>
    Public Sub TermsListPrintsItsReport()
        Dim b = Session.LoginAsSupervisor(Site)
        b.Get("Terms.aspx")
        b.PostBack("lnkPrint")
        Assert.Contains("(Terms)", ReportView(b))
    End Sub

    <Fact>
    Public Sub PrintOfAMissingReportFileAlertsInsteadOfOpeningTheViewer()
        Dim b = Session.LoginAsSupervisor(Site)
        File.Delete(Path.Combine(Site.Root, "Reports/Payment/Cash Receipt Journal.rpt"))
        b.Get("ReportsNavigator.aspx")
        b.PostBack("LinkCashReceipt")
        Assert.Contains("alert('Could not locate the report file", b.Html)
        Assert.DoesNotContain("Report_View.aspx", b.Html)
    End Sub
End Class
