Imports MailBee
Imports MailBee.ImapMail
Imports MailBee.Mime
Imports MailBee.Security

''' <summary>
''' Web page that connects to an IMAP server with SSL from the start or through STARTTLS, can show
''' the server certificate, logs in, and renders the last message in the Inbox with its attachment
''' list.
''' </summary>
Public Class WebFormImap
    Inherits System.Web.UI.Page


#Region " Web Form Designer Generated Code "

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        ' InitializeComponent runs before the base OnInit, so the Load handler is attached before
        ' the Load event fires.
        MyBase.OnInit(e)
    End Sub

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()
        AddHandler Button_DownloadMail.Click, AddressOf Button_DownloadMail_Click
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' On postback the page's controls are removed, so the rendered result holds only what the
        ' click handler writes with Response.Write.
        If Page.IsPostBack Then Page.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Kept as a field so the Finally block can disconnect whatever was opened, wherever the click
    ''' handler fails.
    ''' </summary>
    Private imp As Imap = Nothing

    Private Sub Button_DownloadMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The license key is static and is set before the Imap instance is created.
            Imap.LicenseKey = TextBox_LicenseKey.Text

            imp = New Imap()

            ' Checked means a plain connection upgraded with STARTTLS, usually on the regular
            ' port; unchecked means SSL from the moment of connecting.
            If CheckBox_TLS.Checked Then
                imp.SslMode = SslStartupMode.UseStartTls
            Else
                imp.SslMode = SslStartupMode.OnConnect
            End If

            Dim portNumber As Integer

            Try
                ' Text that is not a number, or lies outside the Int32 range, is reported and the
                ' handler returns before any connection is made.
                portNumber = Integer.Parse(TextBox_PortNumber.Text)
            Catch fe As Exception When TypeOf fe Is FormatException OrElse TypeOf fe Is OverflowException
                Response.Write("<font color=""red"">Invalid port number. " & fe.Message & "</font>")
                Return
            End Try

            imp.Connect(TextBox_ServerName.Text, portNumber)

            If CheckBox_ShowServerCert.Checked Then
                ' In STARTTLS mode the channel stays plain until StartTls, so it is called first
                ' here to have a certificate to show.
                If CheckBox_TLS.Checked Then
                    imp.StartTls()
                End If

                Response.Write(Common.DisplayServerCertInfo(Server, TextBox_LicenseKey.Text, imp.SslCertificates) & "<br><br>")
            End If

            ' Any authentication method may be used, and protected password methods are allowed.
            imp.Login(TextBox_AccountName.Text, TextBox_AccountPassword.Text, _
                AuthenticationMethods.All, AuthenticationOptions.AllowProtectedPasswordAuthentication, Nothing)

            imp.SelectFolder("Inbox")

            ' Message indexes start at 1, so downloading index MessageCount fetches the last
            ' message in the folder.
            If imp.MessageCount > 0 Then

                Dim ml As MailMessage = imp.DownloadEntireMessage(imp.MessageCount, False)

                ' These parser settings come before BodyHtmlText is read, so a plain-text-only
                ' message is turned into HTML with its links made clickable.
                ml.Parser.HeadersAsHtml = True
                ml.Parser.PlainToHtmlMode = PlainToHtmlAutoConvert.IfNoHtml
                ml.Parser.PlainToHtmlOptions = PlainToHtmlConvertOptions.UriToLink

                Response.Write("From: " & ml.From.ToString & "<br>")
                Response.Write("To: " & ml.To.ToString & "<br>")
                Response.Write("Subject: " & ml.Subject & "<br>")
                Response.Write("Date: " & ml.Date.ToString & "<br>")
                Response.Write("<br>")

                Dim htmlProcessor As New MailBee.Html.Processor()
                htmlProcessor.Dom.OuterHtml = ml.BodyHtmlText
                ' The body is filtered through the library's safe HTML rule set before it is
                ' written into the page.
                Response.Write(htmlProcessor.Dom.Process(MailBee.Html.RuleSet.GetSafeHtmlRules(), Nothing))

                If ml.Attachments.Count > 0 Then
                    Response.Write("<p>Attachments:<br>")

                    Dim i As Integer
                    For i = 0 To ml.Attachments.Count - 1
                        Dim a As Attachment = ml.Attachments(i)
                        ' Attachment file names are HTML-encoded before they are written into the
                        ' page.
                        Response.Write(Server.HtmlEncode(a.Filename) & " [" & CStr(a.Size) & " bytes]")
                        Response.Write("<br>")
                    Next

                    Response.Write("</p>")
                End If
            Else
                Response.Write("<font color=""red"">Mailbox is empty</font>")
            End If
        Catch ex As MailBeeException
            Response.Write("<font color=""red"">" & ex.Message & "</font>")

            ' An SSL failure raised from Win32 gets an extra hint about connecting in SSL mode to
            ' a port that expects plain text.
            If TypeOf ex Is MailBeeSslWin32Exception Then
                Response.Write("<br><font color=""red"">This error often means you're attempting to connect to a regular port as it was SSL port. To connect to regular port 143 in SSL mode, use TLS Over Regular Port option.</font>")
            End If
        Finally
            ' Disconnects only if a connection is still open; an error from Disconnect is written
            ' out instead of replacing any earlier error.
            If Not (imp Is Nothing) AndAlso imp.IsConnected Then
                Try
                    imp.Disconnect()
                Catch ex As MailBeeException
                    Response.Write("<font color=""red"">" & ex.Message & "</font>")
                End Try
            End If
        End Try
    End Sub

End Class
