Imports System.IO
Imports Xunit

' 006_SMIMEDemoVB served, with certificates from tests/smime/make-certs; smime1 writes to smime2.
Public Class SMIMEDemoVBApp
    Inherits WebApp

    ''' <summary>
    ''' A unique folder for each fixture instance. The make-certs script fills it with the smime1
    ''' and smime2 PFX files, smime2.cer and ca.cer that the tests name.
    ''' </summary>
    Public ReadOnly Certs As String = Path.Combine(Path.GetTempPath(), "smime-vb-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        MyBase.New("006_SMIMEDemoVB/src")
        Directory.CreateDirectory(Certs)
        ' The script must finish before any test reads the certificates, hence the wait.
        Process.Start("sh", $"'{Root}/tests/smime/make-certs' '{Certs}'").WaitForExit()
    End Sub
End Class

''' <summary>
''' Through IClassFixture, every test here shares one served app and one certificate folder, created
''' before the first test and disposed after the last.
''' </summary>
Public Class SMIMEDemoVBTests
    Implements IClassFixture(Of SMIMEDemoVBApp)

    Private ReadOnly app As SMIMEDemoVBApp

    Public Sub New(app As SMIMEDemoVBApp)
        Me.app = app
    End Sub

    ''' <summary>
    ''' The defaults send a valid signed and encrypted message from smime1 to smime2. Each error
    ''' test overrides one value, and the result is the page returned by the send.
    ''' </summary>
    Private Function Send(Optional encrypt As Boolean = True, Optional pfxPassword As String = "smime1",
                          Optional [to] As String = "smime2@example.test", Optional from As String = "smime1@example.test") As String
        ' Clearing the inbox makes WaitFor and Read see only the message sent here.
        Mailbox.Clear("smime2")
        app.Get("SMIMEDemo/WebFormSmtp.aspx")
        Dim fields As New Dictionary(Of String, String) From {
            {"TextBox_ServerName", "127.0.0.1"}, {"TextBox_From", from}, {"TextBox_To", [to]},
            {"TextBox_Subject", "Signed news"}, {"TextBox_Body", "Hello"}, {"CheckBox_Sign", "on"},
            {"TextBox_PrivateFilename", app.Certs & "/smime1.pfx"}, {"TextBox_PrivatePfxPassword", pfxPassword},
            {"DropDownList_PublicFileType", "file"}, {"TextBox_PublicFilename", app.Certs & "/smime2.cer"}}
        ' Left out unless encrypting, which Post sends as an unchecked box.
        If encrypt Then fields("CheckBox_Encrypt") = "on"
        Return app.Post("SMIMEDemo/WebFormSmtp.aspx", fields, "Button_SendEmail")
    End Function

    ''' <summary>
    ''' pfx names both the store file and its password, so "smime2" means smime2.pfx with password
    ''' smime2. An empty ca sends an empty CA path.
    ''' </summary>
    Private Function Read(page As String, Optional pfx As String = "smime2", Optional ca As String = "ca.cer") As String
        app.Get("SMIMEDemo/" & page)
        Return app.Post("SMIMEDemo/" & page, New Dictionary(Of String, String) From {
            {"TextBox_ServerName", "127.0.0.1"}, {"TextBox_AccountName", "smime2"}, {"TextBox_AccountPassword", "secret"},
            {"DropDownList_PrivateCertStoreType", "pfx"}, {"TextBox_PrivateCertStoreLocation", $"{app.Certs}/{pfx}.pfx"},
            {"TextBox_PfxPassword", pfx}, {"TextBox_CAStoreFilePath", If(ca = "", "", app.Certs & "/" & ca)}}, "Button_GetLastEmail")
    End Function

    <Fact>
    Public Sub SignedAndEncryptedMessageIsReadOverPop3AndImap()
        Assert.Contains("The message was sent successfully.", Send())
        ' Reading waits for delivery, or else the page could find the inbox empty.
        Mailbox.WaitFor("smime2")
        For Each page In {"WebFormPop3.aspx", "IMAP.aspx"}
            Dim html = Read(page)
            Assert.Contains("Is encrypted: Yes<br>", html)
            Assert.Contains("Signature is valid.", html)
            Assert.Contains("From: smime1@example.test<br>To: smime2@example.test<br>Subject: Signed news<br>", html)
            Assert.Contains("Hello", html)
        Next
        ' With no CA store, the same message's signature fails on its trusted root.
        Assert.Contains("Signature is invalid because: TrustedRoot.", Read("IMAP.aspx", ca:=""))
    End Sub

    <Fact>
    Public Sub SignedOnlyMessageIsNotEncrypted()
        Send(encrypt:=False)
        Mailbox.WaitFor("smime2")
        Dim html = Read("WebFormPop3.aspx")
        Assert.Contains("Is encrypted: No<br>", html)
        Assert.Contains("Signature is valid.", html)
        Assert.Contains("Hello", html)
    End Sub

    <Fact>
    Public Sub WrongPfxPasswordIsNamed()
        Assert.Contains("the PFX password is incorrect", Send(pfxPassword:="wrong"))
    End Sub

    <Fact>
    Public Sub RecipientWithoutCertificateIsNamed()
        ' smime2.cer is the only public certificate given, so the second recipient has none.
        Assert.Contains("No certificate found for smime1@example.test recipient.", Send(to:="smime2@example.test, smime1@example.test"))
    End Sub

    <Fact>
    Public Sub SenderWithoutPrivateCertificateIsNamed()
        ' The page HTML-encodes the address, so "&" appears as "&amp;".
        Assert.Contains("No private certificate found for the sender (q&amp;a@example.test).", Send(from:="q&a@example.test"))
    End Sub

    <Fact>
    Public Sub MissingSenderOrRecipientAndMalformedAddressAreNamed()
        ' A sender of only a space counts as no sender.
        Assert.Contains("<font color=""red"">No sender specified.</font>", Send(from:=" "))
        Assert.Contains("<font color=""red"">No recipients specified.</font>", Send(to:=""))
        Assert.Contains("<font color=""red"">Not an e-mail address list: smime2@</font>", Send(to:="smime2@"))
    End Sub

    <Fact>
    Public Sub StoreWithoutRecipientsKeyCannotDecrypt()
        Send()
        Mailbox.WaitFor("smime2")
        ' smime1's store lacks the key the message was encrypted for.
        Assert.Contains("does not contain the certificate required for decryption", Read("IMAP.aspx", pfx:="smime1"))
    End Sub

    <Fact>
    Public Sub UnsafeHtmlLosesItsScriptAndAttachmentNamesAreEncoded()
        ' Fill puts in a plain, unsigned message directly. Its attachment "Q&A.txt" holds "hello",
        ' 5 bytes.
        Fill("smime2", Raw("Page", "<p>Safe <b>part</b><script>alert(1)</script></p>", "Q&A.txt", type:="text/html"))
        For Each page In {"WebFormPop3.aspx", "IMAP.aspx"}
            Dim html = Read(page)
            Assert.Contains("<p>Safe <b>part</b></p>", html)
            Assert.DoesNotContain("script", html)
            Assert.Contains("Q&amp;A.txt [5 bytes]", html)
        Next
    End Sub
End Class
