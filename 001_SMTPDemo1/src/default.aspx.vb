Imports MailBee
Imports MailBee.SmtpMail

Partial Public Class _default
    Inherits System.Web.UI.Page

    Dim mailer As Smtp = Nothing

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        EnableUserCredentialsControls(Not RadioButton_NoAuth.Checked)
    End Sub

    'Send button click event handler
    Private Sub Button_Send_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Send.Click
        Try
            'Set your MailBee.NET license key here.
            Smtp.LicenseKey = TextBox_LicenseKey.Text
            'Create "Smtp" object. This object is used to define outgoing SMTP server
            'settings and message fields, and to send the message.
            mailer = New Smtp

            'Define message sender and receiver, subject and body text.
            'In order to avoid spam filters, always include the following fields:
            'From - message sender. Usually you should clearly identify who you are in
            'the email's From field.
            'To - message recipient(s)
            'Subject - message subject
            'BodyPlainText - plain-text message body. If you plan sending HTML messages
            'only, then use BodyHtmlText instead.
            mailer.Message.From.AsString = TextBox_From.Text
            mailer.Message.To.AsString = TextBox_To.Text
            mailer.Message.Subject = TextBox_Subject.Text
            If CheckBox_AsHtml.Checked Then
                mailer.Message.BodyHtmlText = TextBox_Body.Text
            Else
                mailer.Message.BodyPlainText = TextBox_Body.Text
            End If
            'Define outgoing server settings using the "mailer" object's "SmtpServers"
            'or "DnsServers" collections.
            'If no server name is given, "DnsServers.Autodetect()" detects the current
            'DNS server(s) and uses them for direct delivery.
            'Otherwise the specified SMTP server is used, with the selected
            'authentication mode.
            '"Add" method takes a string containing either an IP address or fully qualified
            'host name of a single server.
            If TextBox_ServerName.Text.Length = 0 Then
                mailer.DnsServers.Autodetect()
            Else
                If RadioButton_BestAuth.Checked Then
                    mailer.SmtpServers.Add(TextBox_ServerName.Text, TextBox_User.Text, TextBox_Password.Text)
                ElseIf RadioButton_PlainTextAuth.Checked Then
                    mailer.SmtpServers.Add(TextBox_ServerName.Text, TextBox_User.Text, TextBox_Password.Text, MailBee.AuthenticationMethods.TrySimple)
                Else
                    mailer.SmtpServers.Add(TextBox_ServerName.Text)
                End If
            End If

            'Send the message
            mailer.Send()
        Catch ex As MailBeeException
            Label_Output.ForeColor = System.Drawing.Color.Red
            Label_Output.Text = ex.Message
            Return
        End Try

        'If the message was sent successully, display the text below.
        Label_Output.ForeColor = System.Drawing.Color.Blue
        Label_Output.Text = "E-Mail sent successfully"
    End Sub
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
