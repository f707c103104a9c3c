Imports System.Net
Imports System.Net.Http
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

''' <summary>
''' Starts the built site the way start.sh does (fastcgi-mono-server4 behind nginx) on a free port,
''' from a fresh copy of site/, and drives its pages over HTTP.
''' </summary>
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' A fresh directory per instance, so several sites can run at once; Dispose later finds the
    ''' site's processes by matching this path on their command lines.
    ''' </summary>
    Public ReadOnly Root As String
    Public ReadOnly BaseUrl As String
    Private ReadOnly Server As Process

    Public Sub New()
        Dim repo = FindRepo()
        Root = Path.Combine(Path.GetTempPath(), "rennelin-test-" & Guid.NewGuid().ToString("N"))
        CopyTree(Path.Combine(repo, "site"), Root)
        ' Port 0 lets the OS pick a free loopback port. The listener is stopped at once so the
        ' port is free for start.sh to bind.
        Dim listener = New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        BaseUrl = "http://127.0.0.1:" & port & "/"
        ' The script path is quoted so a repository path with spaces still reaches bash as one
        ' argument.
        Dim info = New ProcessStartInfo("bash", """" & Path.Combine(repo, "start.sh") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        info.EnvironmentVariables("WEB_ROOT") = Root
        info.EnvironmentVariables("PORT") = port.ToString()
        info.EnvironmentVariables("MONO_MANAGED_WATCHER") = "disabled" ' a test site watches no files: each watcher takes inotify instances, of which a user has 128
        Server = Process.Start(info)
        ' Blocks until start.sh prints its first line of output.
        Server.StandardOutput.ReadLine()
        Dim client = NewClient()
        ' Polls up to 120 times with 500 ms pauses, about 60 seconds in all. The constructor
        ' returns after that even if the site never answered.
        For i = 1 To 120
            Try
                ' a static file: Default.aspx would run the program's first-run page before the test does
                If client.Get("RenneLin.js").Contains("function") Then Exit For
                Threading.Thread.Sleep(500)
            Catch ex As Exception
                Threading.Thread.Sleep(500)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Walks up from the test binary's directory, one parent at a time, until a directory holding
    ''' start.sh is found.
    ''' </summary>
    Private Shared Function FindRepo() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until File.Exists(Path.Combine(d.FullName, "start.sh"))
            d = d.Parent
        Loop
        Return d.FullName
    End Function

    ''' <summary>
    ''' Copies recursively, files first and then each subdirectory. File.Copy does not overwrite, so
    ''' the target must be new, as Root is.
    ''' </summary>
    Private Shared Sub CopyTree(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d In Directory.GetDirectories(source)
            CopyTree(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Public Function NewClient() As Browser
        Return New Browser(Me)
    End Function

    ''' <summary>Runs a query on the database that the site's ini names.</summary>
    Public Function Query(sql As String) As DataTable
        ' Reads the database path from the copied site's own ini, so queries hit the same file the
        ' running site uses.
        Dim ini = File.ReadAllText(Path.Combine(Root, "Setting/BQWEBIS2010.ini"))
        ' Takes the text after the first "DBName=" up to the end of that line and turns
        ' backslashes into slashes. For example, "DBName=Data\app.db" becomes "Data/app.db".
        Dim db = Regex.Match(ini, "DBName=(.*)").Groups(1).Value.Trim().Replace("\", "/")
        ' Opens a new connection on each call and closes it on return, so no connection is held
        ' between queries.
        Using cn = New SqliteConnection("Data Source=" & db & ";Journal Mode=Wal")
            cn.Open()
            Dim t = New DataTable()
            Using cmd = New SqliteCommand(sql, cn)
                t.Load(cmd.ExecuteReader())
            End Using
            Return t
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Stops, in turn, every process whose command line contains Root, then nginx by its
            ' port-named path, then the start.sh shell, and then deletes the copies. The empty
            ' Catch means a failing step skips the rest without raising.
            Process.Start("pkill", "-f " & Root).WaitForExit()
            Process.Start("pkill", "-f rennelin-" & New Uri(BaseUrl).Port & "/nginx").WaitForExit()
            Server.Kill()
            Directory.Delete(Root, True)
            ' Removes the sibling "-data" directory only when one exists.
            If Directory.Exists(Root & "-data") Then Directory.Delete(Root & "-data", True)
        Catch
        End Try
    End Sub
End Class

''' <summary>One user's browser: keeps the cookies and the last page, posts back its hidden fields.</summary>
Public Class Browser
    Private ReadOnly Site As Site
    Private ReadOnly Http As HttpClient
    ''' <summary>
    ''' Html and Url hold the last response. Post parses Html and resolves the form action against
    ''' Url, so a Get must come before any Post.
    ''' </summary>
    Public Html As String = ""
    Public Url As String = ""

    Public Sub New(site As Site)
        Me.Site = site
        ' Each Browser has its own CookieContainer, so each one is a separate session on the site.
        Http = New HttpClient(New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = True}) With {.Timeout = TimeSpan.FromMinutes(3)}
        Http.DefaultRequestHeaders.UserAgent.ParseAdd("Mozilla/5.0")
    End Sub

    Public Function [Get](path As String) As String
        ' Waits on the task synchronously; Take records the page for a later Post.
        Return Take(Http.GetAsync(Site.BaseUrl & path).Result)
    End Function

    ''' <summary>Posts the current page's form back with its hidden fields and inputs, changed by the given fields.</summary>
    Public Function Post(fields As Dictionary(Of String, String), Optional file As Tuple(Of String, String, Byte()) = Nothing) As String
        Dim form = New Dictionary(Of String, String)
        ' Collects field values in this order: inputs, then selects, then textareas, then the
        ' caller's fields. Later sources overwrite earlier ones with the same name.
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>", RegexOptions.IgnoreCase)
            Dim name = Attr(m.Value, "name"), type = Attr(m.Value, "type").ToLower()
            If name = "" OrElse type = "submit" OrElse type = "image" OrElse type = "button" Then Continue For
            ' An input is treated as checked when its tag has "checked" anywhere in it. A checked
            ' box with no value attribute is sent as "on".
            If (type = "checkbox" OrElse type = "radio") AndAlso Not m.Value.Contains("checked") Then Continue For
            form(name) = If(type = "checkbox" AndAlso Attr(m.Value, "value") = "", "on", WebUtility.HtmlDecode(Attr(m.Value, "value")))
        Next
        For Each m As Match In Regex.Matches(Html, "<select[^>]*name=""([^""]+)""[^>]*>(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim sel = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*value=""([^""]*)""|<option[^>]*value=""([^""]*)""[^>]*selected", RegexOptions.IgnoreCase)
            ' With no selected option, the first option's value is used.
            If Not sel.Success Then sel = Regex.Match(m.Groups(2).Value, "<option[^>]*value=""([^""]*)""", RegexOptions.IgnoreCase)
            If sel.Success Then form(m.Groups(1).Value) = WebUtility.HtmlDecode(sel.Groups(1).Value & sel.Groups(2).Value)
        Next
        For Each m As Match In Regex.Matches(Html, "<textarea[^>]*name=""([^""]+)""[^>]*>(.*?)</textarea>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            form(m.Groups(1).Value) = Regex.Replace(WebUtility.HtmlDecode(m.Groups(2).Value), "^\r?\n", "") ' a browser drops the line break after <textarea>
        Next
        For Each f In fields
            form(f.Key) = f.Value
        Next
        ' Only the page's first form is used. An empty action resolves to the current Url.
        Dim action = WebUtility.HtmlDecode(Attr(Regex.Match(Html, "<form[^>]*>", RegexOptions.IgnoreCase).Value, "action"))
        Dim target = New Uri(New Uri(Url), action)
        If file Is Nothing Then Return Take(Http.PostAsync(target, New StringContent(String.Join("&", form.Select(Function(f) WebUtility.UrlEncode(f.Key) & "=" & WebUtility.UrlEncode(f.Value))), Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result)
        Dim content = New MultipartFormDataContent()
        For Each f In form
            content.Add(New StringContent(f.Value), f.Key)
        Next
        ' The tuple holds the field name, the file name and the file bytes.
        content.Add(New ByteArrayContent(file.Item3), file.Item1, file.Item2)
        Return Take(Http.PostAsync(target, content).Result)
    End Function

    ''' <summary>Clicks a button: posts the form with the button's name.</summary>
    Public Function Click(button As String, Optional fields As Dictionary(Of String, String) = Nothing) As String
        Dim all = If(fields, New Dictionary(Of String, String))
        ' Any value works here; only the button's name being present in the post matters.
        all(button) = "x"
        Return Post(all)
    End Function

    ''' <summary>Fires a server control's postback (a LinkButton, a grid command) through __EVENTTARGET.</summary>
    Public Function PostBack(target As String, Optional argument As String = "", Optional fields As Dictionary(Of String, String) = Nothing) As String
        Dim all = If(fields, New Dictionary(Of String, String))
        all("__EVENTTARGET") = target
        all("__EVENTARGUMENT") = argument
        Return Post(all)
    End Function

    Private Function Take(r As HttpResponseMessage) As String
        ' RequestMessage is the last request after redirects, so Url is the page actually shown.
        Url = r.RequestMessage.RequestUri.ToString()
        Html = r.Content.ReadAsStringAsync().Result
        Return Html
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        ' Matches only double-quoted attributes preceded by whitespace. A missing attribute yields
        ' "".
        Return Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase).Groups(1).Value
    End Function
End Class
