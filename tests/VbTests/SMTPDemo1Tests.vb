Imports System.IO
Imports Xunit

' 001_SMTPDemo1/default.aspx as a user fills it in; tests/mailservers must be started.
Public Class SMTPDemo1Tests
    ''' <summary>
    ''' The send tests read only what is appended to this log after their sends.
    ''' </summary>
    Private Const Log As String = Mailbox.State & "/postfix.log"

    Private Shared Sub Send(app As WebApp, auth As String, user As String, password As String, server As String,
                            toUser As String, body As String, Optional asHtml As Boolean = False,
                            Optional toAddress As String = Nothing)
        app.Get("default.aspx")
        ' This postback selects the authentication mode: the Auth group is set to the radio's id
        ' and __EVENTTARGET names it, with no button.
        app.Post("default.aspx", New Dictionary(Of String, String) From {{"Auth", auth}, {"__EVENTTARGET", auth}})
        ' Nothing for CheckBox_AsHtml removes it, sending it unchecked. toAddress, "" included,
        ' replaces the default "<toUser>@example.test".
        app.Post("default.aspx", New Dictionary(Of String, String) From {
            {"TextBox_From", "Sender <smtp1@example.test>"}, {"TextBox_To", If(toAddress, toUser & "@example.test")},
            {"TextBox_Subject", "Hi " & toUser}, {"TextBox_Body", body}, {"CheckBox_AsHtml", If(asHtml, "on", Nothing)},
            {"TextBox_ServerName", server}, {"TextBox_User", user}, {"TextBox_Password", password}}, "Button_Send")
    End Sub

    <Fact>
    Public Sub SendsWithoutAuthenticationWithPlainTextAndWithBestAuthentication()
        Using app As New WebApp("001_SMTPDemo1/src")
            ' Each case gives the radio button, the recipient user, the expected log fragment (""
            ' means none), the content type and the body.
            For Each c In {("RadioButton_NoAuth", "pop1", "", "text/plain", "Hello there"),
                           ("RadioButton_PlainTextAuth", "pop2", "sasl_method=PLAIN, sasl_username=smtp1", "text/plain", "Hello again"),
                           ("RadioButton_BestAuth", "imap1", "sasl_method=CRAM-MD5, sasl_username=smtp1", "text/html", "<p>Hello <b>HTML</b></p>")}
                Mailbox.Clear(c.Item2)
                ' Recording the length first limits the check below to entries this send appends.
                Dim logStart = New FileInfo(Log).Length
                Send(app, c.Item1, "smtp1", "secret", "127.0.0.1", c.Item2, c.Item5, c.Item4 = "text/html")
                Assert.Equal(("E-Mail sent successfully", "Blue"), app.Label("Label_Output"))
                ' Single requires exactly one message, since the inbox was cleared.
                Dim message = Mailbox.WaitFor(c.Item2).Single()
                Assert.Contains("From: Sender <smtp1@example.test>", message)
                Assert.Contains($"To: {c.Item2}@example.test", message)
                Assert.Contains($"Subject: Hi {c.Item2}", message)
                Assert.Contains("Content-Type: " & c.Item4, message)
                Assert.Contains(c.Item5, message)
                ' FileShare.ReadWrite lets the open succeed while the log is held open for writing
                ' elsewhere.
                Using r As New StreamReader(New FileStream(Log, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                    r.BaseStream.Position = logStart
                    Dim entries = r.ReadToEnd()
                    ' No authentication must leave no sasl_method entry; the other modes must log
                    ' their method and user.
                    If c.Item3 = "" Then Assert.DoesNotContain("sasl_method", entries) Else Assert.Contains(c.Item3, entries)
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub SendsDirectlyToTheMxHostWhenNoServerIsGiven()
        Mailbox.Clear("smtp3")
        ' mailDns gives the app the test DNS, and the empty server name makes it send directly to
        ' the recipient domain's mail host.
        Using app As New WebApp("001_SMTPDemo1/src", mailDns:=True)
            Send(app, "RadioButton_NoAuth", "", "", "", "smtp3", "Direct")
            Assert.Equal(("E-Mail sent successfully", "Blue"), app.Label("Label_Output"))
            Assert.Contains("Subject: Hi smtp3", Mailbox.WaitFor("smtp3").Single())
        End Using
    End Sub

    <Fact>
    Public Sub ShowsTheServersReasonForAWrongPasswordMissingOrMalformedRecipientAndTheLicenceMessageWithoutTheLift()
        Using app As New WebApp("001_SMTPDemo1/src")
            Send(app, "RadioButton_BestAuth", "smtp1", "wrong", "127.0.0.1", "pop1", "x")
            Dim label = app.Label("Label_Output")
            Assert.Equal("Red", label.Color)
            Assert.Contains("authentication failed", label.Text)
            ' An empty toAddress sends no recipients at all.
            Send(app, "RadioButton_NoAuth", "", "", "127.0.0.1", "pop1", "x", toAddress:="")
            Assert.Equal(("The message has no sender or no recipients.", "Red"), app.Label("Label_Output"))
            Send(app, "RadioButton_NoAuth", "", "", "127.0.0.1", "pop1", "x", toAddress:="<pop1@")
            Assert.Equal(("Not an e-mail address list: <pop1@", "Red"), app.Label("Label_Output"))
        End Using
        ' Without the lift, Web.config and bin stay as copied, so the served app keeps its licence
        ' check.
        Using app As New WebApp("001_SMTPDemo1/src", lift:=False)
            Send(app, "RadioButton_NoAuth", "", "", "127.0.0.1", "pop1", "x")
            Assert.Equal(("The license key is not valid.", "Red"), app.Label("Label_Output"))
        End Using
    End Sub
End Class
