Imports System.Text.RegularExpressions

''' <summary>
''' The type-ahead lists: the engines answer the requests that RenneLin.js sends from the pages' boxes (the page fills the
''' Session list that the script names, the engine filters it by the typed prefix), and a pick saved as the script writes it.
''' </summary>
<Collection("Site")>
Public Class TypeAheadTests
    Private ReadOnly Site As Site

    ' TAE1 an employee, TAP1 a project, TAA1 an activity, TAG1 an activity group.
    Private Const Data As String =
        "INSERT INTO Employee (EmployeeID, EmpFName, EmpLName, EmpTitle, Status, IsSub) VALUES ('TAE1', 'Tara', 'Lane', 'Clerk', 'Active', 0);" &
        "INSERT INTO Project (ProjectID, ProjectName, ProjectStatus) VALUES ('TAP1', 'Typed project', 'Active');" &
        "INSERT INTO Activity (ActivityID, ActivityDescription, ActivityBillable, IsInActive) VALUES ('TAA1', 'Typed activity', -1, 0);" &
        "INSERT INTO ActivityGroup (AGID, AGDesc) VALUES ('TAG1', 'Typed group')"

    Public Sub New(site As Site)
        Me.Site = site
    End Sub

    Private Function Login() As Browser
        Return Session.LoginAndSeed(Site, Data)
    End Function

    <Fact>
    Public Sub ProjectEngineListsTheTimersProjects()
        Dim b = Login()
        b.Get("TimeExpense/WbfrmTimer.aspx")
        Assert.Equal("[{""ID"":""TAP1 |. Typed project""}]", b.Get("ServerEngines/getProjects.aspx?SnName=TimerProjectTableAJAX&ids=TAP").Trim())
    End Sub

    <Fact>
    Public Sub ActivityEngineListsTheAllocationsGroupsAsGroups()
        Dim b = Login()
        b.Get("Project/ProjectControl2.aspx")
        Assert.Equal("[{""ID"":""TAG1 |. Typed group |. IsGroup""}]", b.Get("ServerEngines/ActEngine.aspx?SnName=ProjCtrl2Act&ids=TAG").Trim())
    End Sub

    <Fact>
    Public Sub ExpenseEngineListsTheBudgetsEmployees()
        Dim b = Login()
        b.Get("Budget/Budget.aspx")
        Assert.Equal("[{""ID"":""TAE1 |. Lane |. Tara |. Clerk""}]", b.Get("ServerEngines/ExpEngine.aspx?SnName=BudgetEmployeeTableAJAX&ids=TAE").Trim())
    End Sub

    <Fact>
    Public Sub ReportEngineListsTheValuesOfTheFilterField()
        Dim b = Login()
        File.WriteAllLines(Path.Combine(Site.Root, "Reports/Company/Type ahead.rpt"), {"Activity.ActivityID"})
        b.Get("WebiReports/MoreReports.aspx")
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""><img alt=""Expand Company""").Groups(1).Value)
        b.PostBack("tv", Regex.Match(b.Html, "&#39;tv&#39;,&#39;([^&]+)&#39;\)""[^>]*>Type ahead.rpt<").Groups(1).Value)
        b.PostBack("cmbField4", "", Fields("cmbField4", "{Activity.ActivityID}"))
        Assert.Equal("[{""ID"":""TAA1 |. Typed activity""}]", b.Get("ServerEnginesRpt/getProjects.aspx?SnName=FilterComboTableAjax&ids=TAA").Trim())
    End Sub

    ''' <summary>A picked group leaves IsGroup in txtIsGroup; an activity typed without a pick leaves it empty.</summary>
    <Fact>
    Public Sub AllocationSavesAPickedGroupAsAGroupAndATypedActivityAsAnActivity()
        For Each pick In {({"TAG1", "IsGroup"}), ({"TAA1", ""})}
            Dim b = Login()
            b.Get("Project/ProjectControl2.aspx")
            b.PostBack("txtProject", "", Fields("txtProject", "TAP1"))
            b.Post(Fields("btnSave.x", "1", "btnSave.y", "1", "txtEmployee", "TAE1", "txtActivity", pick(0), "txtIsGroup", pick(1), "txtControlHours", "4"))
            Assert.Contains("Record saved successfully.", b.Html)
        Next
        Dim rows = Site.Query("SELECT ID, IsItemGroup * 1 FROM EmployeeProjectData WHERE ProjectID='TAP1' ORDER BY ID").Rows
        Assert.Equal({"TAA1", "0", "TAG1", "-1"}, rows.Cast(Of DataRow)().SelectMany(Function(r) r.ItemArray.Select(Function(v) v.ToString())))
    End Sub
End Class
