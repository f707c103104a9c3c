''' <summary>
''' The program's first run through its own pages, once per site: Default.aspx sends the user to the start-up
''' options, New makes a new data file (in a folder beside the web root, typed in the form) with its company,
''' then the login as SUPERVISOR in the program's own evaluation.
''' </summary>
Public Class Session
    Public Const CompanyName As String = "Test Company"
    Public Const Password As String = "supervisor"
    Private Shared ReadOnly Started As New HashSet(Of String)
    Private Shared ReadOnly Seeded As New HashSet(Of String)

    ''' <summary>The folder the first run types for the data file, attachments and logs.</summary>
    Public Shared Function DataFolder(site As Site) As String
        Return site.Root & "-data/"
    End Function

    ''' <summary>Returns a browser logged in as SUPERVISOR on wbFrmMain.aspx, after the first run if the site has had none.</summary>
    Public Shared Function LoginAsSupervisor(site As Site) As Browser
        Dim b = site.NewClient()
        SyncLock Started
            If Started.Add(site.Root) Then FirstRun(b, site)
        End SyncLock
        b.Get("Default.aspx")
        b.Click("cmdOK", New Dictionary(Of String, String) From {{"txtID", "SUPERVISOR"}, {"txtPW", Password}})
        If Not b.Url.Contains("wbFrmMain.aspx") Then Throw New Exception("Login failed at " & b.Url & ": " & b.Html)
        Return b
    End Function

    ''' <summary>Logs in as SUPERVISOR and runs the ;-separated statements on the site, once per site.</summary>
    Public Shared Function LoginAndSeed(site As Site, sql As String) As Browser
        Dim b = LoginAsSupervisor(site)
        SyncLock Seeded
            If Seeded.Add(site.Root & sql) Then
                For Each statement In sql.Split(";"c)
                    site.Query(statement)
                Next
            End If
        End SyncLock
        Return b
    End Function

    ''' <summary>Runs a login with security turned on (the SUPERVISOR row's first flag) for that login only.</summary>
    Public Shared Sub WithSecurityOn(site As Site, login As Action)
        site.Query("UPDATE SecurityTable SET Settings = substr(Settings, 1, instr(Settings, '|')) || '1' WHERE EmployeeID = 'SUPERVISOR' AND ModuleID = 0")
        Try
            login()
        Finally
            site.Query("UPDATE SecurityTable SET Settings = substr(Settings, 1, instr(Settings, '|')) || '0' WHERE EmployeeID = 'SUPERVISOR' AND ModuleID = 0")
        End Try
    End Sub

    ''' <summary>
    ''' SQL giving a user a security row for each module 0-46 with every right (module 0 after SUPERVISOR's password, so the
    ''' user logs in with it); with a module and a flag (from 0) given, that one right is denied.
    ''' </summary>
    Public Shared Function SecurityRows(id As String, Optional moduleId As Integer = -1, Optional flag As Integer = 0) As String
        Return "WITH RECURSIVE n(i) AS (SELECT 0 UNION ALL SELECT i + 1 FROM n WHERE i < 46), r(s) AS (SELECT replace(hex(zeroblob(55)), '00', '1|')) " &
            "INSERT INTO SecurityTable (EmployeeID, ModuleID, Settings) SELECT '" & id & "', i, " &
            "CASE i WHEN 0 THEN (SELECT substr(Settings, 1, instr(Settings, '|')) FROM SecurityTable WHERE EmployeeID = 'SUPERVISOR' AND ModuleID = 0) ELSE '' END || " &
            "CASE i WHEN " & moduleId & " THEN substr(s, 1, " & 2 * flag & ") || '0' || substr(s, " & 2 * flag + 2 & ") ELSE s END FROM n, r"
    End Function

    ''' <summary>Returns a browser logged in as the user (SUPERVISOR's password) with security on for that login.</summary>
    Public Shared Function LoginWithSecurityOn(site As Site, id As String) As Browser
        Dim b = site.NewClient()
        WithSecurityOn(site, Sub()
            b.Get("Default.aspx")
            b.Click("cmdOK", Fields("txtID", id, "txtPW", Password))
        End Sub)
        Return b
    End Function

    ''' <summary>Form fields from name, value pairs.</summary>
    Public Shared Function Fields(ParamArray pairs() As String) As Dictionary(Of String, String)
        Dim d = New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    Private Shared Sub FirstRun(b As Browser, site As Site)
        b.Get("Default.aspx")
        b.Click("cmdOK")
        b.Click("cmdOK", New Dictionary(Of String, String) From {
            {"txtCompanyName", CompanyName}, {"txtDatabaseName", DataFolder(site) & "Company.mdb"},
            {"txtFileAttachment", DataFolder(site) & "FileAttachment/"}, {"txtLogPath", DataFolder(site)}})
        If Not b.Url.Contains("DBMode=NEW") Then Throw New Exception("First run failed at " & b.Url & ": " & b.Html)
    End Sub
End Class

<CollectionDefinition("Site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
