''' <summary>All site tests share one server: nginx + fastcgi-mono-server4 over a fresh database.</summary>
<CollectionDefinition("site")>
Public Class SiteCollection
    Implements ICollectionFixture(Of SiteFixture)
End Class

''' <summary>Starts start.sh (SKIP_BUILD=1) on free loopback ports with its own run dir and database.</summary>
Public Class SiteFixture
    Implements IDisposable

    Public ReadOnly RepoDir As String
    Public ReadOnly RunDir As String
    Public ReadOnly DatabaseFile As String
    Public ReadOnly Port As Integer
    Public ReadOnly BaseUrl As String
    ''' <summary>
    ''' Setsid makes the started process the leader of a new process group, so Signal can address
    ''' that whole group by this process's Id.
    ''' </summary>
    Private ReadOnly Server As Process

    Public Sub New()
        RepoDir = FindRepo()
        ' The folder name is "apptests-" plus a GUID without hyphens, so each fixture gets its own
        ' run folder and database. Start.sh receives it as RUN_DIR, Logs reads from it and Dispose
        ' deletes it.
        RunDir = Path.Combine(Path.GetTempPath(), "apptests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(RunDir)
        ' The SQLite file the site receives as APP_DATABASE; DbScalar opens the same file to
        ' inspect what the site wrote.
        DatabaseFile = Path.Combine(RunDir, "app.db")
        Port = FreePort()
        ' Each FreePort call closes its listener at once, so two calls can return the same number.
        ' The loop draws again until the FastCGI port differs from the HTTP port.
        Dim fastcgiPort = FreePort()
        While fastcgiPort = Port
            fastcgiPort = FreePort()
        End While
        BaseUrl = "http://127.0.0.1:" & Port & "/"

        Dim logFile = Path.Combine(RunDir, "start.log")
        ' Setsid gives start.sh and everything it spawns a process group of its own, which Dispose
        ' signals as a unit. Exec keeps the inner bash as that same process, and both stdout and
        ' stderr go to start.log in RunDir.
        Dim psi As New ProcessStartInfo("setsid", "bash -c 'exec bash start.sh > """ & logFile & """ 2>&1'")
        psi.WorkingDirectory = RepoDir
        psi.UseShellExecute = False
        ' These variables tell start.sh to skip the build and which ports, run folder and database
        ' file to use.
        psi.EnvironmentVariables("SKIP_BUILD") = "1"
        psi.EnvironmentVariables("PORT") = Port.ToString()
        psi.EnvironmentVariables("FASTCGI_PORT") = fastcgiPort.ToString()
        psi.EnvironmentVariables("RUN_DIR") = RunDir
        psi.EnvironmentVariables("APP_DATABASE") = DatabaseFile
        Server = Process.Start(psi)

        ' Ready once Mono answers a signed-in page request (nginx alone answers 401 or 502).
        Dim deadline = DateTime.Now.AddSeconds(120)
        ' The probe client signs in as "admin", so any status other than 502, 503 or 504 ends the
        ' wait, including a redirect. Connection errors are swallowed and retried every 500 ms
        ' until the deadline.
        Using http = Client("admin")
            Do
                ' If start.sh exits before the site answers, its logs go into the exception.
                If Server.HasExited Then Throw New Exception("start.sh ended early." & vbLf & Logs())
                Try
                    Dim r = http.GetAsync("WFInicioform.aspx").Result
                    Dim code = CInt(r.StatusCode)
                    If code <> 502 AndAlso code <> 503 AndAlso code <> 504 Then Exit Do
                Catch ex As Exception
                End Try
                If DateTime.Now > deadline Then
                    ' The logs are read before Dispose because Dispose deletes RunDir. Dispose
                    ' runs here because a constructor that throws leaves no instance for anyone to
                    ' dispose.
                    Dim shown = Logs()
                    Dispose()
                    Throw New Exception("The site did not answer within 120 s." & vbLf & shown)
                End If
                Threading.Thread.Sleep(500)
            Loop
        End Using
    End Sub

    Private Shared Function FindRepo() As String
        Dim d = New DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        ' The search climbs parent folders until one contains start.sh. Passing the root leaves d
        ' as Nothing, which raises the error below.
        While d IsNot Nothing AndAlso Not File.Exists(Path.Combine(d.FullName, "start.sh"))
            d = d.Parent
        End While
        If d Is Nothing Then Throw New Exception("start.sh not found above " & AppDomain.CurrentDomain.BaseDirectory)
        Return d.FullName
    End Function

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the OS pick a free loopback port. The listener stops right away so start.sh
        ' can bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim p = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Return p
    End Function

    ''' <summary>The start script's output and the server logs, for failure messages.</summary>
    Public Function Logs() As String
        Dim sb As New StringBuilder()
        ' The files are read in a fixed order: start script, FastCGI log, error log. Missing files
        ' are skipped, so before anything is written the result is an empty string.
        For Each name In {"start.log", "fastcgi.log", "error.log"}
            Dim f = Path.Combine(RunDir, name)
            If File.Exists(f) Then sb.Append("--- " & name & vbLf & File.ReadAllText(f) & vbLf)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>A client signed in with basic auth (seed users' password is their login), keeping cookies, not following redirects.</summary>
    Public Function Client(login As String, Optional password As String = Nothing) As HttpClient
        Dim handler As New HttpClientHandler()
        ' Each client has its own cookie jar, so cookies the site sets carry over between that
        ' client's requests. Redirects are not followed, which lets tests assert on Location.
        handler.CookieContainer = New CookieContainer()
        handler.UseCookies = True
        handler.AllowAutoRedirect = False
        Dim http As New HttpClient(handler)
        http.BaseAddress = New Uri(BaseUrl)
        http.Timeout = TimeSpan.FromSeconds(180)
        ' Without a password the login is also the password, e.g. Client("admin") sends the base64
        ' of "admin:admin".
        Dim token = Convert.ToBase64String(Encoding.UTF8.GetBytes(login & ":" & If(password, login)))
        http.DefaultRequestHeaders.Authorization = New AuthenticationHeaderValue("Basic", token)
        Return http
    End Function

    Public Function GetPage(http As HttpClient, url As String) As (Status As Integer, Html As String, Location As String)
        ' This blocks until the response arrives. The url is resolved against BaseUrl.
        Return Answer(http.GetAsync(url).Result)
    End Function

    Private Shared Function Answer(r As HttpResponseMessage) As (Status As Integer, Html As String, Location As String)
        Dim html = r.Content.ReadAsStringAsync().Result
        ' OriginalString keeps a relative Location as the server sent it; with no Location header
        ' the value is Nothing.
        Dim location = If(r.Headers.Location Is Nothing, Nothing, r.Headers.Location.OriginalString)
        Return (CInt(r.StatusCode), html, location)
    End Function

    ''' <summary>
    ''' Posts the page's form back as a browser does: every input (hidden, text, checked box/radio),
    ''' each select's selected options and each textarea, then the overrides in fields (a value of
    ''' Nothing removes the field), then the clicked button's name=value. A clickedButton that is no
    ''' submit button of the form becomes __EVENTTARGET (a link button or auto postback).
    ''' </summary>
    Public Function PostBack(http As HttpClient, url As String, html As String, fields As Dictionary(Of String, String), clickedButton As String, Optional upload As (Field As String, FileName As String, Content As Byte()) = Nothing) As (Status As Integer, Html As String, Location As String)
        ' The lazy match takes the first form up to its first closing tag. A page with no form tag
        ' is scanned whole.
        Dim form = Regex.Match(html, "<form\b.*?</form>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Dim body = If(form.Success, form.Value, html)
        Dim values As New List(Of KeyValuePair(Of String, String))
        Dim buttonValue As String = Nothing

        For Each m As Match In Regex.Matches(body, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            Dim a = Attributes(m.Value)
            If Not a.ContainsKey("name") OrElse a.ContainsKey("disabled") Then Continue For
            ' An input without a type attribute counts as a text box.
            Dim kind = If(a.ContainsKey("type"), a("type").ToLowerInvariant(), "text")
            Dim value = If(a.ContainsKey("value"), a("value"), "")
            Select Case kind
                Case "image"
                    ' An image button posts name.x and name.y and clears clickedButton, so no
                    ' button pair or __EVENTTARGET is added for it later.
                    If a("name") = clickedButton Then values.Add(Pair(clickedButton & ".x", "1")) : values.Add(Pair(clickedButton & ".y", "1")) : clickedButton = Nothing
                Case "submit", "button", "reset"
                    ' A submit-type input sends nothing unless it was clicked. Its value is kept
                    ' until after the overrides so that its pair comes last.
                    If a("name") = clickedButton Then buttonValue = value
                Case "checkbox", "radio"
                    ' A checked box or radio without a value attribute sends "on".
                    If a.ContainsKey("checked") Then values.Add(Pair(a("name"), If(a.ContainsKey("value"), value, "on")))
                ' File inputs are left out here; a file is sent only through upload.
                Case "file"
                Case Else
                    values.Add(Pair(a("name"), value))
            End Select
        Next

        For Each m As Match In Regex.Matches(body, "<select\b([^>]*)>(.*?)</select>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim a = Attributes("<select " & m.Groups(1).Value & ">")
            If Not a.ContainsKey("name") OrElse a.ContainsKey("disabled") Then Continue For
            Dim chosen As New List(Of String)
            Dim first As String = Nothing
            ' The option pattern lets ">" appear inside quoted attribute values. An option without
            ' a value attribute posts its trimmed, decoded text.
            For Each o As Match In Regex.Matches(m.Groups(2).Value, "<option\b((?:[^>""']|""[^""]*""|'[^']*')*)>(.*?)</option>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
                Dim oa = Attributes("<option " & o.Groups(1).Value & ">")
                Dim v = If(oa.ContainsKey("value"), oa("value"), HttpUtility.HtmlDecode(o.Groups(2).Value.Trim()))
                If first Is Nothing Then first = v
                If oa.ContainsKey("selected") Then chosen.Add(v)
            Next
            ' A single select with nothing selected sends its first option: options A and B,
            ' neither selected, post A. A multiple select in that case sends nothing.
            If chosen.Count = 0 AndAlso first IsNot Nothing AndAlso Not a.ContainsKey("multiple") Then chosen.Add(first)
            For Each v In chosen
                values.Add(Pair(a("name"), v))
            Next
        Next

        For Each m As Match In Regex.Matches(body, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline Or RegexOptions.IgnoreCase)
            Dim a = Attributes("<textarea " & m.Groups(1).Value & ">")
            If Not a.ContainsKey("name") OrElse a.ContainsKey("disabled") Then Continue For
            Dim text = HttpUtility.HtmlDecode(m.Groups(2).Value)
            ' A line break right after the opening tag is dropped, as HTML parsing does, so
            ' "\nabc" posts as "abc".
            If text.StartsWith(vbCrLf) Then
                text = text.Substring(2)
            ElseIf text.StartsWith(vbLf) Then
                text = text.Substring(1)
            End If
            values.Add(Pair(a("name"), text))
        Next

        If fields IsNot Nothing Then
            For Each f In fields
                ' An override removes every pair with that key, including all values of a
                ' multi-select. A Nothing value only removes.
                values.RemoveAll(Function(p) p.Key = f.Key)
                If f.Value IsNot Nothing Then values.Add(Pair(f.Key, f.Value))
            Next
        End If

        If Not String.IsNullOrEmpty(clickedButton) Then
            If buttonValue IsNot Nothing Then
                values.Add(Pair(clickedButton, buttonValue))
            Else
                ' The fallback looks for a button element whose name attribute is double-quoted
                ' and matches exactly. It posts that button's value, or "" if it has none.
                Dim b = Regex.Match(body, "<button\b[^>]*\bname=""" & Regex.Escape(clickedButton) & """[^>]*>", RegexOptions.IgnoreCase)
                If b.Success Then
                    Dim a = Attributes(b.Value)
                    values.Add(Pair(clickedButton, If(a.ContainsKey("value"), a("value"), "")))
                Else
                    ' When no input or button matched, the name becomes the only __EVENTTARGET. An
                    ' empty __EVENTARGUMENT is added only if the form has none.
                    values.RemoveAll(Function(p) p.Key = "__EVENTTARGET")
                    values.Add(Pair("__EVENTTARGET", clickedButton))
                    If Not values.Any(Function(p) p.Key = "__EVENTARGUMENT") Then values.Add(Pair("__EVENTARGUMENT", ""))
                End If
            End If
        End If

        ' By default upload's Field is Nothing, so the post is url-encoded. With a file given,
        ' every pair becomes a UTF-8 string part, followed by the file part.
        If upload.Field IsNot Nothing Then
            Dim multipart As New MultipartFormDataContent()
            For Each p In values
                multipart.Add(New StringContent(p.Value, Encoding.UTF8), p.Key)
            Next
            multipart.Add(New ByteArrayContent(upload.Content), upload.Field, upload.FileName)
            Return Answer(http.PostAsync(url, multipart).Result)
        End If
        Dim encoded = String.Join("&", values.Select(Function(p) HttpUtility.UrlEncode(p.Key) & "=" & HttpUtility.UrlEncode(p.Value)))
        Dim content As New StringContent(encoded, Encoding.UTF8, "application/x-www-form-urlencoded")
        Return Answer(http.PostAsync(url, content).Result)
    End Function

    Private Shared Function Pair(k As String, v As String) As KeyValuePair(Of String, String)
        Return New KeyValuePair(Of String, String)(k, v)
    End Function

    ''' <summary>The attributes of one tag, names lower-cased, values HTML-decoded ("" for bare ones).</summary>
    Public Shared Function Attributes(tag As String) As Dictionary(Of String, String)
        Dim result As New Dictionary(Of String, String)
        ' The tag name and the closing ">" or "/>" are removed, leaving only attributes.
        Dim inner = Regex.Replace(tag, "^<\w+|/?>$", "")
        ' A value is double-quoted, single-quoted or bare, so exactly one of groups 2 to 4
        ' captures it. Joining them yields that value, or "" for an attribute with no value.
        For Each m As Match In Regex.Matches(inner, "([\w:.\-]+)(?:\s*=\s*(?:""([^""]*)""|'([^']*)'|([^\s>]+)))?")
            Dim name = m.Groups(1).Value.ToLowerInvariant()
            Dim value = m.Groups(2).Value & m.Groups(3).Value & m.Groups(4).Value
            ' When an attribute repeats, the first occurrence wins.
            If Not result.ContainsKey(name) Then result(name) = HttpUtility.HtmlDecode(value)
        Next
        Return result
    End Function

    ''' <summary>One value from the fixture's database (to check what the site wrote).</summary>
    Public Function DbScalar(sql As String) As Object
        ' Each call opens a new connection and returns the first column of the first row. Tests
        ' also use it for UPDATE statements and ignore the result.
        Using cn As New SqliteConnection("Data Source=" & DatabaseFile)
            cn.Open()
            Using cmd = cn.CreateCommand()
                cmd.CommandText = sql
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The group first gets TERM and up to 15 s to exit. Only then does KILL follow, with 5 s
        ' more.
        If Not Server.HasExited Then
            Signal("TERM")
            If Not Server.WaitForExit(15000) Then Signal("KILL")
            Server.WaitForExit(5000)
        End If
        Try
            ' A failed delete is swallowed, so Dispose does not throw over leftover files.
            Directory.Delete(RunDir, True)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Signal(name As String)
        ' "-- -Id" passes a negative pid, which makes kill signal every process in the group with
        ' that id. The call waits for kill to finish.
        Using k = Process.Start("kill", "-" & name & " -- -" & Server.Id)
            k.WaitForExit()
        End Using
    End Sub
End Class
