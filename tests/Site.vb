' Starts the site (start.sh) on a fresh database for the tests, drives it over HTTP and reads the database
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Root is found once by walking up from the test binaries to the folder holding start.sh; the
    ''' upload path and ew.js are built from it.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' Each Site gets its own new temp database file, which start.sh receives through SITE_DB.
    ''' </summary>
    Public ReadOnly DbPath As String = Path.Combine(Path.GetTempPath(), "site-test-" & Guid.NewGuid().ToString("N") & ".db")
    ''' <summary>
    ''' Every relative request URL resolves under /admin/, which is why the expected Location values
    ''' start with /admin/.
    ''' </summary>
    Public Const Url As String = "http://127.0.0.1:8088/admin/"

    Public Sub New()
        ' The constructor blocks until start.sh exits with status 0.
        Run("start.sh")
    End Sub

    Private Shared Function FindRoot() As String
        Dim sDir As String = AppContext.BaseDirectory
        ' If no folder up to the drive root holds start.sh, GetDirectoryName returns Nothing and
        ' the next Path.Combine throws.
        Do Until File.Exists(Path.Combine(sDir, "start.sh"))
            sDir = Path.GetDirectoryName(sDir)
        Loop
        Return sDir
    End Function

    Private Sub Run(ParamArray args() As String)
        ' bash runs the script from the project root, and each argument is added separately so
        ' that none is split or re-quoted.
        Dim psi As New ProcessStartInfo("bash") With {.WorkingDirectory = Root}
        For Each a As String In args
            psi.ArgumentList.Add(a)
        Next
        ' SITE_DB is set only in the child process's environment.
        psi.Environment("SITE_DB") = DbPath
        Using p As Process = Process.Start(psi)
            ' Waiting for exit means start.sh must return once the site is up; a non-zero status
            ' fails the fixture, and with it every test in the collection.
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New Exception("start.sh failed: " & p.ExitCode)
        End Using
    End Sub

    ' Stops the processes start.sh started, by the ids it kept
    Public Sub Dispose() Implements IDisposable.Dispose
        Run("start.sh", "stop")
        ' SQLite's -wal and -shm side files are removed with the database; File.Delete does
        ' nothing for a file that does not exist.
        For Each sFile As String In {DbPath, DbPath & "-wal", DbPath & "-shm"}
            File.Delete(sFile)
        Next
    End Sub

    Public Function Scalar(sql As String) As String
        ' A new connection is opened on each call to the same file the site writes, so every query
        ' sees the site's committed changes.
        Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & DbPath)
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = sql
                ' Convert.ToString turns both Nothing (no row) and DBNull into "", so a missing
                ' row or a NULL reads as an empty string.
                Return Convert.ToString(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    Public Shared Function UploadPath(name As String) As String
        ' Uploaded files are expected in src/upload under the project root.
        Return Path.Combine(Root, "src", "upload", name)
    End Function
End Class

' A browser: cookies kept, redirects not followed
Public Class Browser
    Public ReadOnly Cookies As New CookieContainer
    Public ReadOnly Client As HttpClient

    Public Sub New(Optional user As String = Nothing)
        ' Redirects are not followed so that tests can read each 302's Location; the long timeout
        ' allows for slow responses.
        Client = New HttpClient(New HttpClientHandler With {.CookieContainer = Cookies, .AllowAutoRedirect = False}) With {.BaseAddress = New Uri(Site.Url), .Timeout = TimeSpan.FromMinutes(3)}
        ' The user name doubles as the password, and the response is dropped, so a failed login
        ' shows up only later as a redirect to login.
        If user IsNot Nothing Then Post("login.aspx", "username", user, "password", user)
    End Sub

    Public Function [Get](url As String) As HttpResponseMessage
        Return Client.GetAsync(url).Result
    End Function

    Public Function Post(url As String, ParamArray fields() As String) As HttpResponseMessage
        Dim values As New List(Of KeyValuePair(Of String, String))
        ' fields alternate name and value; an odd count makes fields(i + 1) run past the end.
        For i As Integer = 0 To fields.Length - 1 Step 2
            values.Add(New KeyValuePair(Of String, String)(fields(i), fields(i + 1)))
        Next
        Return Client.PostAsync(url, New FormUrlEncodedContent(values)).Result
    End Function

    ' Multipart post with one file
    Public Function PostFile(url As String, fileField As String, fileName As String, data() As Byte, ParamArray fields() As String) As HttpResponseMessage
        Dim content As New MultipartFormDataContent
        For i As Integer = 0 To fields.Length - 1 Step 2
            content.Add(New StringContent(fields(i + 1)), fields(i))
        Next
        ' With fileName Nothing no file part is added, so data may be Nothing too.
        If fileName IsNot Nothing Then content.Add(New ByteArrayContent(data), fileField, fileName)
        Return Client.PostAsync(url, content).Result
    End Function

    Public Shared Function Text(r As HttpResponseMessage) As String
        Return r.Content.ReadAsStringAsync().Result
    End Function

    ' Runs the page's scripts after ew.js in node, then its form's onsubmit, in a browser's handler scope, on the given fields (a JS object literal); returns the alerts and the result
    Public Shared Function Submit(page As String, fields As String) As String
        ' One script is built around a fake form that carries the page's form id, an alert that
        ' records messages, and a getElementById that returns this form for any id.
        Dim js As New System.Text.StringBuilder("var alerts = [], form = {id: """ & Regex.Match(page, "<form[^>]* id=""([^""]*)""").Groups(1).Value & """, elements: {}};" & vbLf)
        js.Append("function alert(m) { alerts.push(m); }" & vbLf & "var document = {getElementById: function() { return form; }};" & vbLf)
        ' The jQuery stub wraps one element or a list; filter keeps checked or hidden items, and
        ' val returns the first one's value, which is enough for radio lists.
        js.Append("function jQuery(e) { var a = e.tagName ? [e] : Array.prototype.slice.call(e); return {filter: function() { a = a.filter(function(x) { return x.checked || x.type == ""hidden""; }); return this; }, val: function() { return a.length ? a[0].value : undefined; }}; }" & vbLf)
        js.Append(File.ReadAllText(Path.Combine(Site.Root, "src", "admin", "ew.js")) & vbLf)
        ' Only inline scripts are taken; tags with src are skipped, since ew.js is appended
        ' directly above.
        For Each m As Match In Regex.Matches(page, "<script(?![^>]*src=)[^>]*>([\s\S]*?)</script>")
            js.Append(m.Groups(1).Value & vbLf)
        Next
        ' String values become text inputs, while object values such as radio lists or hidden
        ' inputs are used as written.
        js.Append("var f = {" & fields & "};" & vbLf & "for (var k in f) form.elements[k] = typeof f[k] == ""string"" ? {tagName: ""INPUT"", type: ""text"", value: f[k], form: form} : f[k];" & vbLf)
        js.Append("document[""" & Regex.Match(page, "<form[^>]* name=""([^""]*)""").Groups(1).Value & """] = form;" & vbLf)
        ' The two with blocks let the onsubmit code name the document's members and the form's
        ' fields bare, as in a browser's handler scope, and call(form) sets this.
        js.Append("var r; with (document) with (form) r = (function() { " & Regex.Match(page, "<form[^>]* onsubmit=""([^""]*)""").Groups(1).Value & " }).call(form);" & vbLf & "console.log(alerts.join(""|"") + ""="" + r);" & vbLf)
        ' The "-" argument makes node read the script from standard input.
        Dim psi As New ProcessStartInfo("node", "-") With {.RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using p As Process = Process.Start(psi)
            p.StandardInput.Write(js.ToString())
            ' Closing input tells node the script is complete so that it runs.
            p.StandardInput.Close()
            ' Output is read to the end before WaitForExit so that a full pipe cannot stall node.
            Dim sOut As String = p.StandardOutput.ReadToEnd().Trim()
            p.WaitForExit()
            Return sOut
        End Using
    End Function

    Public Shared Function Location(r As HttpResponseMessage) As String
        ' Any status other than 302 fails the test here, before the header is read.
        Assert.Equal(HttpStatusCode.Found, r.StatusCode)
        Return r.Headers.Location.OriginalString
    End Function
End Class

''' <summary>
''' Binds the Site fixture to the "site" collection: xUnit starts one Site for all classes marked
''' with it, runs them one after another and disposes it at the end.
''' </summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of Site)
End Class
