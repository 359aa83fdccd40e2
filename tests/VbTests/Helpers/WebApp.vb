Imports System.IO
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Xml.Linq

' Serves a copy of a web app folder through ./serve on a free loopback port and posts its forms like a browser.
Public Class WebApp
    Implements IDisposable

    ''' <summary>
    ''' Computed once per process by walking up from the test binaries. Every instance copies its
    ''' app from below this folder, and the SMIME fixture finds its certificate script here.
    ''' </summary>
    Public Shared ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' Unique per instance. The sibling file "&lt;dir&gt;.log" receives the server's output, and
    ''' Dispose removes both.
    ''' </summary>
    Private ReadOnly dir As String = Path.Combine(Path.GetTempPath(), "webapp-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As Process
    Private ReadOnly url As String
    ''' <summary>
    ''' Shared by every request of this instance, so session cookies carry across Get and Post.
    ''' </summary>
    Private ReadOnly cookies As New CookieContainer()
    ''' <summary>
    ''' Body of the last successful response. Post reads the form's current values from it, and
    ''' Label parses it.
    ''' </summary>
    Public Property Html As String = ""

    ' app: folder under the repository root, e.g. "001_SMTPDemo1/src". lift: register LicenceLift.
    ' mailDns: run inside a mount namespace whose /etc/resolv.conf names tests/mailservers' dnsmasq.
    Public Sub New(app As String, Optional lift As Boolean = True, Optional mailDns As Boolean = False)
        ' obj folders are left out of the copy. Web.config is edited only in the copy, never in
        ' the repository.
        CopyDir(Path.Combine(Root, app), dir)
        If lift Then
            Dim configFile = Path.Combine(dir, "Web.config")
            ' A missing Web.config becomes a bare configuration element, so the module can still
            ' be registered.
            Dim config = If(File.Exists(configFile), XDocument.Load(configFile), New XDocument(New XElement("configuration")))
            Dim web = config.Root.Element("system.web")
            If web Is Nothing Then web = New XElement("system.web") : config.Root.Add(web)
            ' Registers LicenceLift by its assembly-qualified name. The assembly is copied into
            ' the app's bin below so the served app can load it, which assumes the copied app has
            ' a bin folder.
            web.Add(New XElement("httpModules", New XElement("add", New XAttribute("name", "LicenceLift"),
                                                            New XAttribute("type", "VbTests.LicenceLift, VbTests"))))
            config.Save(configFile)
            File.Copy(GetType(WebApp).Assembly.Location, Path.Combine(dir, "bin", "VbTests.dll"), True)
        End If
        ' Port 0 makes the OS choose a free loopback port. The listener is stopped at once so
        ' serve can bind that port.
        Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' exec makes serve replace the shell, so the process started below becomes the server
        ' itself and Dispose's kill reaches it. Both stdout and stderr go to "<dir>.log".
        Dim serve = $"exec '{Root}/serve' '{dir}' {port} >'{dir}.log' 2>&1"
        ' unshare -m gives the server its own mount namespace. The bind mount therefore changes
        ' /etc/resolv.conf only for this server and its children.
        If mailDns Then serve = $"mount --bind {Mailbox.State}/resolv.conf /etc/resolv.conf && " & serve
        server = Process.Start(New ProcessStartInfo("unshare", $"-m sh -c ""{serve}""") With {.UseShellExecute = False})
        url = $"http://127.0.0.1:{port}/"
        ' Ready once a plain TCP connect succeeds; connection attempts are retried every 200 ms
        ' for up to 30 seconds.
        Dim deadline = Date.Now.AddSeconds(30)
        Do
            Try
                Using c As New Sockets.TcpClient("127.0.0.1", port)
                End Using
                Exit Do
            Catch ex As Sockets.SocketException When Date.Now < deadline AndAlso Not server.HasExited
                Threading.Thread.Sleep(200)
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Brackets are needed because Get is a keyword. Passing a null body makes Send issue a GET.
    ''' </summary>
    Public Function [Get](page As String) As String
        Return Send(page, Nothing)
    End Function

    ' Posts the form of the last page with its current values, changed by fields (Nothing removes one);
    ' submitButton is the clicked button's name, or Nothing for a postback of fields("__EVENTTARGET").
    Public Function Post(page As String, fields As Dictionary(Of String, String), Optional submitButton As String = Nothing) As String
        ' Rebuilt like a browser would: enabled, named inputs only; checkboxes and radios only
        ' when checked; submit inputs never, because only the clicked button is sent.
        Dim form As New Dictionary(Of String, String)
        For Each input As Match In Regex.Matches(Html, "<input\b[^>]*>", RegexOptions.IgnoreCase)
            ' An input without a type attribute counts as text.
            Dim name = Attr(input.Value, "name"), type = If(Attr(input.Value, "type"), "text").ToLowerInvariant()
            If name Is Nothing OrElse input.Value.Contains("disabled=") OrElse type = "submit" Then Continue For
            If (type = "checkbox" OrElse type = "radio") AndAlso Not input.Value.Contains("checked=") Then Continue For
            ' A checked checkbox with no value sends "on", and any other input with no value sends
            ' "".
            form(name) = If(Attr(input.Value, "value"), If(type = "checkbox", "on", ""))
        Next
        For Each area As Match In Regex.Matches(Html, "<textarea\b([^>]*)>(.*?)</textarea>", RegexOptions.Singleline)
            ' Leading CR then LF are trimmed, matching the newline HTML drops after the start tag.
            ' The content is then HTML-decoded.
            If Not area.Groups(1).Value.Contains("disabled=") Then form(Attr(area.Value, "name")) = WebUtility.HtmlDecode(area.Groups(2).Value.TrimStart(ChrW(13)).TrimStart(ChrW(10)))
        Next
        ' Caller values override the scraped ones. Nothing removes a field, which is how a
        ' checkbox is sent unchecked.
        For Each field In fields
            If field.Value Is Nothing Then form.Remove(field.Key) Else form(field.Key) = field.Value
        Next
        ' Only the presence of the button's name marks the click, so the value is arbitrary.
        If submitButton IsNot Nothing Then form(submitButton) = "x"
        ' Keys are sent unescaped and values are percent-escaped, in the dictionary's insertion
        ' order.
        Return Send(page, String.Join("&", form.Select(Function(f) f.Key & "=" & Uri.EscapeDataString(f.Value))))
    End Function

    ' The text and colour of a Label (span) of the last page.
    Public Function Label(id As String) As (Text As String, Color As String)
        ' For <span id="Label_Output" style="color:Blue;">E-Mail sent successfully</span> this
        ' yields ("E-Mail sent successfully", "Blue"). With no inline colour, or no such span, the
        ' missing parts come back as "".
        Dim m = Regex.Match(Html, $"<span id=""{id}""(?: style=""color:(\w+);"")?[^>]*>(.*?)</span>", RegexOptions.Singleline)
        Return (WebUtility.HtmlDecode(m.Groups(2).Value), m.Groups(1).Value)
    End Function

    Private Function Send(page As String, body As String) As String
        ' url ends in "/", so page is a relative path such as "SMIMEDemo/IMAP.aspx".
        Dim request = CType(WebRequest.Create(url & page), HttpWebRequest)
        request.CookieContainer = cookies
        request.Timeout = 120000
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using w As New StreamWriter(request.GetRequestStream())
                w.Write(body)
            End Using
        End If
        Try
            ' Html changes only when a response arrives successfully.
            Using response = request.GetResponse(), r As New StreamReader(response.GetResponseStream())
                Html = r.ReadToEnd()
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Using r As New StreamReader(ex.Response.GetResponseStream())
                Throw New InvalidOperationException(r.ReadToEnd(), ex)
            End Using
        End Try
        Return Html
    End Function

    Private Shared Function Attr(tag As String, name As String) As String
        ' Only double-quoted attributes match, case-insensitively, and the value is HTML-decoded.
        ' For example, value="A &amp; B" gives "A & B"; an absent attribute gives Nothing.
        Dim m = Regex.Match(tag, $"\b{name}=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    Private Shared Sub CopyDir(source As String, target As String)
        Directory.CreateDirectory(target)
        For Each f In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        ' obj folders are skipped at every depth, not just at the top.
        For Each d In Directory.GetDirectories(source).Where(Function(x) Path.GetFileName(x) <> "obj")
            CopyDir(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    Private Shared Function FindRoot() As String
        Dim d = AppDomain.CurrentDomain.BaseDirectory
        ' BaseDirectory ends with "/", so the trim is needed; without it, GetDirectoryName would
        ' only strip the separator instead of moving up a folder.
        Do Until File.Exists(Path.Combine(d, "MailBeeSamples.slnx"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        Loop
        Return d
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not server.HasExited Then
            ' SIGTERM lets serve stop on its own, with up to 20 seconds to exit before the copied
            ' folder and log are deleted.
            Process.Start("kill", "-TERM " & server.Id).WaitForExit()
            server.WaitForExit(20000)
        End If
        Directory.Delete(dir, True)
        File.Delete(dir & ".log")
    End Sub
End Class
