Imports System.Security.Cryptography.X509Certificates
Imports System.Text.RegularExpressions
Imports Xunit

' 011_SSLDemoVBSSLDemo through its pages, against tests/mailservers (self-signed certificate CN=localhost).
Public Class SslDemoApp
    Inherits WebApp

    ''' <summary>
    ''' Hands WebApp the folder of the demo's source; because SslDemoTests takes this class as an
    ''' xUnit class fixture, one instance is built and shared by every test in that class.
    ''' </summary>
    Public Sub New()
        MyBase.New("011_SSLDemoVBSSLDemo/src")
    End Sub
End Class

Public Class SslDemoTests
    Implements IClassFixture(Of SslDemoApp)

    Private ReadOnly app As SslDemoApp

    Public Sub New(app As SslDemoApp)
        Me.app = app
    End Sub

    ''' <summary>
    ''' Reads the arguments as name, value, name, value; Fields("a", "1", "b", "2") gives a→1 and
    ''' b→2, a repeated name keeps its last value, and an odd count throws on pairs(i + 1).
    ''' </summary>
    Private Shared Function Fields(ParamArray pairs As String()) As Dictionary(Of String, String)
        Dim d As New Dictionary(Of String, String)
        For i = 0 To pairs.Length - 1 Step 2
            d(pairs(i)) = pairs(i + 1)
        Next
        Return d
    End Function

    ''' <summary>
    ''' "on" is what a browser posts for a ticked checkbox.
    ''' </summary>
    Private Shared Function Check(checked As Boolean) As String
        Return If(checked, "on", Nothing)
    End Function

    ' Connected by IP address, the host name check fails too.
    Private Sub AssertCertificateReport(shown As Boolean, Optional host As String = "localhost")
        ' When the report is not expected, only the absence of this prefix is checked.
        Dim report = "Server certificate issued to ""localhost"" by ""localhost"" and expires at "
        If Not shown Then
            Assert.DoesNotContain(report, app.Html)
            Return
        End If
        ' The expiry comes from the server's own certificate file and is formatted with ToString
        ' in the test's culture, so the page must print it the same way.
        Dim expires = New X509Certificate2(Mailbox.State & "/ssl/cert.pem").NotAfter
        Assert.Contains(report & expires.ToString() & ".", app.Html)
        Assert.Contains("Server certificate is invalid because: UntrustedRoot" & If(host = "localhost", "", ", NameMismatch") & ".", app.Html)
    End Sub

    <Fact>
    Public Sub DefaultPageLinksOpenTheForms()
        app.Get("default.aspx")
        ' Collects, in page order, the href of each anchor whose id is HyperLink plus one digit.
        Dim links = Regex.Matches(app.Html, "<a id=""HyperLink\d"" href=""([^""]+)""", RegexOptions.IgnoreCase) _
            .Cast(Of Match)().Select(Function(m) m.Groups(1).Value).ToList()
        Assert.Equal(3, links.Count)
        ' The first link must open the form with Button_Send and the next two forms with
        ' Button_DownloadMail; RemoveAt(0) moves on to the next link.
        For Each button In {"Button_Send", "Button_DownloadMail", "Button_DownloadMail"}
            app.Get(links(0))
            links.RemoveAt(0)
            Assert.Contains("id=""" & button & """", app.Html)
        Next
    End Sub

    <Theory>
    <InlineData("465", False, False)>
    <InlineData("25", True, True)>
    Public Sub SmtpSendsWithAuthentication(port As String, tls As Boolean, showCert As Boolean)
        Mailbox.Clear("ssl1")
        Dim subject = "SSL demo " & Guid.NewGuid().ToString()
        app.Get("WebFormSMTP.aspx")
        ' Setting __EVENTTARGET to the checkbox stands in for its automatic postback, after which
        ' the user box must no longer be disabled.
        app.Post("WebFormSMTP.aspx", Fields("__EVENTTARGET", "CheckBox_UseAuthentication", "CheckBox_UseAuthentication", "on"))
        Assert.DoesNotMatch("id=""TextBox_User""[^>]*disabled|disabled[^>]*id=""TextBox_User""", app.Html)
        ' An empty __EVENTTARGET with the button name makes this the Send click rather than a
        ' checkbox postback.
        app.Post("WebFormSMTP.aspx", Fields("__EVENTTARGET", "", "TextBox_LicenseKey", "any", "TextBox_ServerName", "localhost",
            "TextBox_PortNumber", port, "CheckBox_TLS", Check(tls), "CheckBox_ShowServerCert", Check(showCert),
            "TextBox_User", "ssl2", "TextBox_Password", "secret", "TextBox_From", "ssl2@example.test",
            "TextBox_To", "ssl1@example.test", "TextBox_Subject", subject, "TextBox_Body", "Sent over TLS"), "Button_Send")
        Assert.Contains("E-Mail sent successfully", app.Html)
        AssertCertificateReport(showCert)
        ' Single fails if no message or more than one arrived, which is why the mailbox was
        ' cleared first.
        Dim raw = Mailbox.WaitFor("ssl1").Single()
        Assert.Contains(subject, raw)
        Assert.Contains("Sent over TLS", raw)
    End Sub

    <Theory>
    <InlineData("WebFormPop3.aspx", "995", False, True, "localhost")>
    <InlineData("WebFormPop3.aspx", "110", True, False, "localhost")>
    <InlineData("WebFormImap.aspx", "993", False, False, "localhost")>
    <InlineData("WebFormImap.aspx", "143", True, True, "127.0.0.1")>
    Public Sub NewestMessageShown(page As String, port As String, tls As Boolean, showCert As Boolean, host As String)
        ' The newest message carries HTML with a script and an attachment whose name has an
        ' ampersand, so the page must keep the markup, drop the script and encode the name.
        Mailbox.Fill("ssl2", Raw("Older one", "Body of Older one"),
                     Raw("Newest one", "<p>Body of Newest one</p><script>alert(1)</script>", "Q&A.txt", type:="text/html"))
        app.Get(page)
        app.Post(page, Fields("TextBox_LicenseKey", "any", "TextBox_ServerName", host, "TextBox_PortNumber", port,
            "CheckBox_TLS", Check(tls), "CheckBox_ShowServerCert", Check(showCert),
            "TextBox_AccountName", "ssl2", "TextBox_AccountPassword", "secret"), "Button_DownloadMail")
        Assert.Contains("Subject: Newest one<br>", app.Html)
        Assert.Contains("<p>Body of Newest one</p>", app.Html)
        Assert.DoesNotContain("alert(1)", app.Html)
        Assert.Contains("Q&amp;A.txt [5 bytes]", app.Html)
        Assert.DoesNotContain("Older one", app.Html)
        AssertCertificateReport(showCert, host)
    End Sub

    <Theory>
    <InlineData("WebFormSMTP.aspx", "Button_Send", "x25", "Invalid port number.")>
    <InlineData("WebFormPop3.aspx", "Button_DownloadMail", "", "Invalid port number.")>
    <InlineData("WebFormImap.aspx", "Button_DownloadMail", "1 43", "Invalid port number.")>
    <InlineData("WebFormSMTP.aspx", "Button_Send", "25", "connect to a regular port as it was SSL port")>
    <InlineData("WebFormPop3.aspx", "Button_DownloadMail", "110", "connect to a regular port as it was SSL port")>
    <InlineData("WebFormImap.aspx", "Button_DownloadMail", "143", "connect to a regular port as it was SSL port")>
    Public Sub ErrorsShown(page As String, button As String, port As String, message As String)
        app.Get(page)
        ' CheckBox_TLS is never posted here, so on the plain ports 25, 110 and 143 the expected
        ' error is the one quoted in the data, while "x25", "" and "1 43" are rejected as invalid
        ' ports.
        app.Post(page, Fields("TextBox_LicenseKey", "any", "TextBox_ServerName", "localhost", "TextBox_PortNumber", port,
            "TextBox_AccountName", "ssl2", "TextBox_AccountPassword", "secret", "TextBox_From", "ssl2@example.test",
            "TextBox_To", "ssl1@example.test"), button)
        Assert.Contains(message, app.Html)
    End Sub
End Class
