Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports MailBee
Imports MailBee.ImapMail
Imports MailBee.Mime
Imports MailBee.Security
Imports MailBee.Html

Namespace SMIMEDemo
''' <summary>
''' Web page that, on a button click, logs into an IMAP account and downloads the newest Inbox
''' message. It decrypts and verifies the message with S/MIME when needed, then writes the result
''' straight into the response with Response.Write.
''' </summary>
Public Class WebFormImap
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    ''' <summary>
    ''' Fields bound by name to the server controls in the page markup; the click handler reads
    ''' their text at click time, so every setting comes from the submitted form.
    ''' </summary>
    Protected WithEvents TextBox_LicenseKey As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_ServerName As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_PfxPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_AccountName As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_AccountPassword As System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBox_CAStoreFilePath As System.Web.UI.WebControls.TextBox
    Protected WithEvents DropDownList_PrivateCertStoreType As System.Web.UI.WebControls.DropDownList
    Protected WithEvents TextBox_PrivateCertStoreLocation As System.Web.UI.WebControls.TextBox
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents Button_GetLastEmail As System.Web.UI.WebControls.Button

    ''' <summary>
    ''' On a postback every control is removed from the page, so the response carries only the text
    ''' the click handler writes, not the form again. This runs on Load, before the postback Click
    ''' event is raised.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.Page.IsPostBack Then
            Me.Page.Controls.Clear()
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent attaches the Load and Click handlers before the base OnInit runs, so
    ''' they are in place before the page raises those events.
    ''' </summary>
    Protected Overrides Sub OnInit(ByVal e As EventArgs)
        'Required for Designer support
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

    'NOTE: the following procedure is required by the Web Form Designer
    'Do not modify it using the code editor
    Private Sub InitializeComponent()
        AddHandler Button_GetLastEmail.Click, AddressOf Button_GetLastEmail_Click
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

#End Region

    ''' <summary>
    ''' Does the whole round trip in one pass: license, connect, login, select Inbox, download,
    ''' optional decrypt, optional verify, then render headers, body and attachments. MailBee errors
    ''' become red messages with hints, and the connection is closed in Finally whatever happened.
    ''' </summary>
    Private Sub Button_GetLastEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Declared outside Try so the Finally block can reach it; it stays Nothing if anything
        ' throws before the Imap object is created, and Finally checks for that.
        Dim Imap1 As Imap = Nothing

        Try

            ' Set license key.
            Imap.LicenseKey = TextBox_LicenseKey.Text
            ' Both static keys come from the same text box and are set before any MailBee object
            ' is built.
            Powerup.LicenseKey = TextBox_LicenseKey.Text

            ' Create instance of Smime class so we could decrypt and verify S/MIME messages.
            Dim Smime1 As New Smime

            ' Create instance of Imap class.
            Imap1 = New Imap

            ' Connect to IMAP server.
            Imap1.Connect(TextBox_ServerName.Text)

            ' Authenticate.
            Imap1.Login(TextBox_AccountName.Text, TextBox_AccountPassword.Text, AuthenticationMethods.All, AuthenticationOptions.AllowProtectedPasswordAuthentication, Nothing)

            ' Select "Inbox" IMAP folder.
            Imap1.SelectFolder("Inbox")

            ' If mailbox is not empty...
            If Imap1.MessageCount > 0 Then
                ' Message sequence numbers start with 1. Download the last message in the folder, 
                ' but do not mark it as read not to lose new mail notification in real-life applications.
                Dim mess As MailMessage = Imap1.DownloadEntireMessage(Imap1.MessageCount, False)

                ' Set ShowHeadersAsHtml to true not to care about Unicode conversion.
                mess.Parser.HeadersAsHtml = True

                ' Convert a plain-text body to HTML as PlainToHtmlAutoConvert and PlainToHtmlConvertOptions settings say.
                mess.Parser.PlainToHtmlMode = PlainToHtmlAutoConvert.IfNoHtml
                mess.Parser.PlainToHtmlOptions = PlainToHtmlConvertOptions.ProcessUrls

                Response.Write("Is encrypted: " & IIf(mess.IsEncrypted, "Yes", "No") & "<br>")
                If mess.IsEncrypted Then
                    ' Let's assume it's encrypted with a certificate having RSA private key.
                    Dim privateStoreType As CertStoreType = CertStoreType.WinCurrentUserMy

                    Dim myDecryptStore As CertificateStore
                    ' Any value other than "system" or "pfx" leaves the default current-user store
                    ' type chosen above.
                    Select Case DropDownList_PrivateCertStoreType.SelectedValue
                        Case "system"
                            privateStoreType = CertStoreType.WinCurrentUserMy
                            Exit Select
                        Case "pfx"
                            privateStoreType = CertStoreType.FileStoreFile
                            Exit Select
                    End Select

                    ' The location text is read as a store name or as a file path depending on the
                    ' chosen type; the password text is passed in either case.
                    myDecryptStore = New CertificateStore(TextBox_PrivateCertStoreLocation.Text, privateStoreType, _
                     TextBox_PfxPassword.Text)
                    ' mess now refers to the DecryptedMessage from the result, so the parser
                    ' settings below are set again on that object before its headers and body are
                    ' read.
                    mess = Smime1.Decrypt(mess, New CertificateStore() {myDecryptStore}).DecryptedMessage

                    ' Set ShowHeadersAsHtml to true not to care about Unicode conversion.
                    mess.Parser.HeadersAsHtml = True

                    ' Convert a plain-text body to HTML as PlainToHtmlAutoConvert and PlainToHtmlConvertOptions settings say.
                    mess.Parser.PlainToHtmlMode = PlainToHtmlAutoConvert.IfNoHtml
                    mess.Parser.PlainToHtmlOptions = PlainToHtmlConvertOptions.ProcessUrls
                End If

                ' Tested after the decryption step, so for an encrypted message the signature
                ' check runs on the decrypted message.
                If mess.IsSigned Then
                    ' Load CA store if specified.

                    Dim caStore As CertificateStore = Nothing

                    ' An empty path leaves caStore as Nothing, and that Nothing is passed to
                    ' Verify as is.
                    If TextBox_CAStoreFilePath.Text.Length > 0 Then
                        caStore = New CertificateStore(TextBox_CAStoreFilePath.Text, CertStoreType.FileStoreCertFile, Nothing)
                    End If
                    ' Verify signature and check certificate validity, if verification fails set messageVerificationResultCode to
                    ' MessageVerificationFlags indicating failure reason.
                    Dim messageVerificationResultCode As MessageVerificationFlags = _
                        Smime1.Verify(mess, MessageVerificationFlags.All, caStore).VerificationResult


                    ' Zero means Verify reported no failure flags at all.
                    If messageVerificationResultCode = 0 Then
                        Response.Write("<font color=""blue"">Signature is valid.</font><br>")

                    Else
                        Dim reason As String = String.Empty
                        Dim i As Integer = 1
                        ' Walks the bits from the lowest up, appending the name of each set flag
                        ' and then clearing it, so the loop ends once no bits remain. Example: a
                        ' result with bits 2 and 8 set skips i = 1, adds the name for 2 and leaves
                        ' 8, skips 4, adds the name for 8 and leaves 0, giving the two names
                        ' joined by a comma.
                        While messageVerificationResultCode > 0
                            Dim flag As MessageVerificationFlags = _
                                CType(messageVerificationResultCode And i, MessageVerificationFlags)
                            If flag <> 0 Then
                                If reason.Length > 0 Then
                                    reason += ", "
                                End If
                                reason += flag.ToString()
                                ' Clearing the handled bit is what lets the While condition reach
                                ' zero; without it the condition would stay true after the last
                                ' set bit was reported.
                                messageVerificationResultCode = CType(messageVerificationResultCode And (Not i), MessageVerificationFlags)
                            End If
                            i = i << 1
                        End While

                        Response.Write("<font color=""red"">Signature is invalid because: " & reason & ".</font><br>")
                    End If

                Else
                    Response.Write("No signature found.<br>")
                End If

                Response.Write("<hr>")
                Response.Write("From: " + mess.From.ToString() + "<br>")
                Response.Write("To: " + mess.[To].ToString() + "<br>")
                Response.Write("Subject: " + mess.Subject + "<br>")
                Response.Write("Date: " + mess.[Date].ToString() + "<br>")

                ' Iterate through the Attachments collection and display their name (Filename property)
                ' and size (Size property).
                Response.Write("<br>")

                ' The HTML body, which for a plain-text-only message is the converted text because
                ' of the IfNoHtml setting, is loaded into a Processor DOM, processed with the rule
                ' set from RuleSet.GetSafeHtmlRules, and the resulting markup is written out.
                Dim bodyProcessor As New Processor
                bodyProcessor.Dom.OuterHtml = mess.BodyHtmlText
                bodyProcessor.Dom.Process(RuleSet.GetSafeHtmlRules(), Nothing)
                Response.Write(bodyProcessor.Dom.OuterHtml)


                If mess.Attachments.Count > 0 Then
                    Response.Write("<p>Attachments:<br>")
                    ' Attachments are indexed from 0; each file name passes through
                    ' Server.HtmlEncode before being written, followed by its size in bytes.
                    For i As Integer = 0 To mess.Attachments.Count - 1
                        Dim Attachment As Attachment = mess.Attachments(i)

                        Response.Write(Server.HtmlEncode(Attachment.Filename) & " [" & Attachment.Size & " bytes]")
                        Response.Write("<br>")
                    Next
                    Response.Write("</p>")
                End If
            Else
                ' String.Format here has no arguments, so the text is written unchanged.
                Response.Write(String.Format("<font color=""blue"">Mailbox is empty.</font>"))
            End If

        Catch ex As MailBeeException
            ' Only MailBeeException and its subclasses are caught here; the exception message is
            ' written first, then an extra hint chosen by the exception's type.
            Response.Write("<font color=""red"">" & ex.Message & "</font>")
            If TypeOf ex Is MailBeeIOException Then
                Response.Write("<br><font color=""red"">This error often means you haven't specified (or specified incorrectly) a .PFX filename.</font>")
            ElseIf TypeOf ex Is MailBeeSmimeWin32Exception Then
                Dim smimeException As MailBeeSmimeWin32Exception = DirectCast(ex, MailBeeSmimeWin32Exception)

                ' The hint is tied to this one native error code; any other code from this
                ' exception type gets no extra line.
                If smimeException.NativeErrorCode = &H8009200C Then
                    Response.Write("<br><font color=""red"">This error means the specified store does not contain the certificate required for decryption.</font>")
                End If
            ElseIf TypeOf ex Is MailBeeCertificateStoreWin32Exception Then
                Dim resStoreException As MailBeeCertificateStoreWin32Exception = DirectCast(ex, MailBeeCertificateStoreWin32Exception)

                ' Each listed code writes the hint shown beside it; any other code gets only the
                ' message written above.
                Select Case resStoreException.NativeErrorCode
                    Case 3
                        Response.Write("<br><font color=""red"">This error often means you specified an incorrect filename for CA store.</font>")
                        Exit Select
                    Case 86
                        Response.Write("<br><font color=""red"">This error often means the PFX password is incorrect.</font>")
                        Exit Select
                    Case &H80070057
                        Response.Write("<br><font color=""red"">This error often means the specified store path is not valid " & _
                         "(for instance, you specified a file path but not selected ""PFX file"" " & _
                         "option in the drop-down list.</font>")
                        Exit Select
                    Case &H80092002
                        Response.Write("<br><font color=""red"">This error often means the specified certificate has " & _
                         "incorrect format (for instance, you specified a " & ".CER file while .PFX was expected.</font>")
                        Exit Select
                End Select
            End If
        Finally
            ' Disconnect runs only when the object exists and is still connected; a failure here
            ' is written to the page instead of thrown, so it does not replace the output already
            ' produced.
            If (Not (Imap1) Is Nothing) AndAlso Imap1.IsConnected Then
                Try
                    Imap1.Disconnect()
                Catch ex As MailBeeException
                    Response.Write("<font color=""red"">" & ex.Message & "</font>")
                End Try
            End If
        End Try
    End Sub
End Class
End Namespace
