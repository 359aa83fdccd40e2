Imports MailBee
Imports MailBee.Mime
Imports MailBee.Pop3Mail

Public Class FormMain

    <STAThread()> Public Shared Sub Main()
        Application.Run(New FormMain())
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Additional declarations"
    Private pop As Pop3 = Nothing
#End Region

    Private Sub buttonLastMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonLastMessage.Click
        If Me.InitializeMailBee() Then
            If textBoxPop3Server.Text.Length = 0 Then
                textBoxPop3Server.Text = "localhost"
            End If

            ' Fields are cleared before connecting so a failed attempt doesn't leave the previous
            ' message showing.
            textBoxFrom.Text = ""
            textBoxTo.Text = ""
            textBoxSubject.Text = ""
            textBoxBody.Text = ""
            textBoxAttachments.Text = ""

            Try
                pop.Connect(textBoxPop3Server.Text, 110)

                ' Login to the server looking for APOP, CRAM-MD5, CRAM-SHA1, SASL LOGIN, PLAIN, POP3 USER/PASS,
                ' whatever the server reports (if checkBoxTrySecureAuth.Checked = True),
                ' or using plain-text authentication (if checkBoxTrySecureAuth.Checked = False).
                If checkBoxTrySecureAuth.Checked Then
                    pop.Login(textBoxPop3UserName.Text, textBoxPop3Password.Text)
                Else
                    pop.Login(textBoxPop3UserName.Text, textBoxPop3Password.Text, AuthenticationMethods.Regular)
                End If

                If pop.InboxMessageCount > 0 Then

                    ' POP3 numbers messages from 1, so the count is the newest one's index: with 5
                    ' messages, message 5 is downloaded.
                    Dim msg As MailMessage = pop.DownloadEntireMessage(pop.InboxMessageCount)

                    ' Do not convert HTML to plain text when the body is downloaded
                    ' (otherwise HTML body wouldn't be available to the app).
                    msg.Parser.HtmlToPlainMode = HtmlToPlainAutoConvert.Never

                    textBoxFrom.Text = msg.From.AsString
                    textBoxTo.Text = msg.To.AsString
                    textBoxSubject.Text = msg.Subject
                    ' It's all ok for text-only message but a better way is to process BodyHtml property.
                    textBoxBody.Text = msg.BodyPlainText

                    textBoxAttachments.Text = ""
                    Dim attachment As Attachment
                    For Each attachment In msg.Attachments
                        ' Every name gets a trailing separator, e.g. "a.txt; b.pdf; ".
                        textBoxAttachments.Text += attachment.Filename + "; "
                    Next attachment
                Else
                    MessageBox.Show("Mailbox is empty")
                End If

                pop.Disconnect()
            Catch exception As MailBeeException
                MessageBox.Show(exception.Message, "Error")
                ' A failed Connect leaves no session, so Disconnect is only tried when one is
                ' open.
                If pop.IsConnected Then
                    Try
                        pop.Disconnect()
                    Catch exceptionOnDisconnect As MailBeeException
                        MessageBox.Show(exceptionOnDisconnect.Message, "Error")
                    End Try
                End If
            End Try
        End If
    End Sub

    Private Function InitializeMailBee() As Boolean
        ' The Pop3 object is created once and reused. The licence key is read only on the first
        ' successful creation, and a failed creation leaves pop Nothing so the next click tries
        ' again.
        If Not pop Is Nothing Then
            Return True
        End If

        Try
            ' The key is set before constructing Pop3 so the new instance is created with it.
            Pop3.LicenseKey = textBoxLicenseKey.Text
            pop = New Pop3()
        Catch exceptionOnCreate As MailBeeException
            MessageBox.Show(exceptionOnCreate.Message, "Error")
            Return False
        End Try

        Return True
    End Function
End Class
