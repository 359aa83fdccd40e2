Imports MailBee
Imports MailBee.SmtpMail
Imports MailBee.Mime
Imports MailBee.Security

''' <summary>
''' Web page that sends one plain-text message through a single SMTP server using SSL or STARTTLS,
''' with optional authentication and an optional display of the server certificate.
''' </summary>
Public Class WebFormSmtp
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    Protected Overrides Sub OnInit(ByVal e As System.EventArgs)
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
        MyBase.OnInit(e)
    End Sub

    'This call is required by the Web Form Designer.
    Private Sub InitializeComponent()
        AddHandler Button_Send.Click, AddressOf Button_Send_Click
        AddHandler Me.Load, AddressOf Page_Load
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Runs on every request, so the credential boxes follow the authentication checkbox on
        ' each postback.
        EnableUserCredentialsControls(CheckBox_UseAuthentication.Checked)
    End Sub

    Private mailer As Smtp = Nothing

    ''' <summary>
    ''' Raised during Send once TLS is up; reads certificates from the first server entry, which is
    ''' the only one Button_Send_Click adds.
    ''' </summary>
    Private Sub smtp_TlsStarted(ByVal sender As Object, ByVal e As TlsStartedEventArgs)
        Dim curSmtp As Smtp = CType(sender, Smtp)
        Response.Write(Common.DisplayServerCertInfo(Server, TextBox_LicenseKey.Text, curSmtp.SmtpServers(0).SslCertificates) & "<br><br>")
    End Sub

    Private Sub Button_Send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' The static license key must be set before the Smtp object is constructed.
            Smtp.LicenseKey = TextBox_LicenseKey.Text

            mailer = New Smtp()

            ' The From and To strings are parsed into address objects through AsString, so the To
            ' box can hold a list of addresses.
            mailer.Message.From.AsString = TextBox_From.Text
            mailer.Message.To.AsString = TextBox_To.Text
            mailer.Message.Subject = TextBox_Subject.Text
            mailer.Message.BodyPlainText = TextBox_Body.Text

            Dim srv As New SmtpServer()

            srv.Name = TextBox_ServerName.Text

            ' Checked means STARTTLS on a plain connection; unchecked means SSL from the first
            ' byte.
            If CheckBox_TLS.Checked Then
                srv.SslMode = SslStartupMode.UseStartTls
            Else
                srv.SslMode = SslStartupMode.OnConnect
            End If

            Try
                ' A non-numeric or out-of-range port stops the send after the error is written.
                srv.Port = Integer.Parse(TextBox_PortNumber.Text)
            Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Response.Write("<font color=""red"">Invalid port number. " & ex.Message & "</font>")
                Return
            End Try

            ' Without authentication the server entry gets no credentials or methods.
            If CheckBox_UseAuthentication.Checked Then
                srv.AuthMethods = AuthenticationMethods.All
                srv.AuthOptions = AuthenticationOptions.AllowProtectedPasswordAuthentication
                srv.AccountName = TextBox_User.Text
                srv.Password = TextBox_Password.Text
            End If

            mailer.SmtpServers.Add(srv)

            ' The handler is attached before Send so that the certificate is written out while the
            ' TLS handshake is taking place during sending.
            If CheckBox_ShowServerCert.Checked Then
                AddHandler mailer.TlsStarted, AddressOf smtp_TlsStarted
            End If

            ' Send does the whole session, and any failure comes back as a MailBeeException caught
            ' below.
            mailer.Send()

            Response.Write("<font color=""blue"">E-Mail sent successfully</font>")
        Catch ex As MailBeeException
            Response.Write("<font color=""red"">" & ex.Message & "</font>")

            ' A Win32 SSL error gets a hint about using SSL on a port that expects plain text.
            If TypeOf ex Is MailBeeSslWin32Exception Then
                Response.Write("<br><font color=""red"">This error often means you're attempting to connect to a regular port as it was SSL port. To connect to regular port 25 in SSL mode, use TLS Over Regular Port option.</font>")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Greys out and disables the user and password boxes when authentication is off, and makes
    ''' them white and enabled when it is on.
    ''' </summary>
    Private Sub EnableUserCredentialsControls(ByVal enable As Boolean)
        If enable Then
            TextBox_User.BackColor = Drawing.Color.White
            TextBox_Password.BackColor = Drawing.Color.White
        Else
            TextBox_User.BackColor = Drawing.Color.LightGray
            TextBox_Password.BackColor = Drawing.Color.LightGray
        End If

        TextBox_User.Enabled = enable
        TextBox_Password.Enabled = enable
    End Sub

End Class
