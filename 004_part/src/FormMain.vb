' Shows the newest Inbox message of an IMAP account in a Windows Forms window. A button click
' connects on port 143, logs in and selects Inbox. It then fills text boxes with the last
' message's sender, recipients, subject, plain-text body and attachment names. The Imap object is
' created once and reused, and each click connects and disconnects again.
Imports MailBee
Imports MailBee.ImapMail

Public Class FormMain

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    <STAThread()> _
    Shared Sub Main()
        Application.Run(New FormMain())
    End Sub

    ''' <summary>
    ''' Stays Nothing until InitializeMailBee succeeds, then is reused by every later click.
    ''' </summary>
    Private imp As Imap = Nothing

    Private Sub buttonLastMessage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonLastMessage.Click
        If (InitializeMailBee()) Then
            If (textBoxImapServer.Text.Length = 0) Then
                textBoxImapServer.Text = "localhost"
            End If
            textBoxFrom.Text = ""
            textBoxTo.Text = ""
            textBoxSubject.Text = ""
            textBoxBody.Text = ""
            textBoxAttachments.Text = ""
            Try
                imp.Connect(textBoxImapServer.Text, 143)
                If checkBoxTrySecureAuth.Checked Then
                    imp.Login(textBoxImapUserName.Text, textBoxImapPassword.Text)
                Else
                    ' Unchecked forces the regular login method instead of the library's choice.
                    imp.Login(textBoxImapUserName.Text, textBoxImapPassword.Text, AuthenticationMethods.Regular)
                End If
                If (imp.SelectFolder("Inbox")) Then
                    If (imp.MessageCount > 0) Then
                        ' IMAP sequence numbers start at 1, so MessageCount is the newest message:
                        ' with 5 messages, message 5 is downloaded.
                        Dim msg As MailBee.Mime.MailMessage = imp.DownloadEntireMessage(imp.MessageCount, False)
                        ' Set before reading BodyPlainText so the plain body is not converted from
                        ' HTML.
                        msg.Parser.HtmlToPlainMode = MailBee.Mime.HtmlToPlainAutoConvert.No
                        textBoxFrom.Text = msg.From.AsString
                        textBoxTo.Text = msg.To.AsString
                        textBoxSubject.Text = msg.Subject
                        textBoxBody.Text = msg.BodyPlainText
                        textBoxAttachments.Text = ""
                        Dim Attachment As MailBee.Mime.Attachment
                        For Each Attachment In msg.Attachments
                            textBoxAttachments.Text += Attachment.Filename + "; "
                        Next
                    Else
                        MessageBox.Show("Inbox is empty")
                    End If
                End If
                ' Also reached when SelectFolder returns False, so the connection is still closed.
                imp.Disconnect()
            Catch ex As MailBeeException
                MessageBox.Show(ex.Message, "Error")
                If (imp.IsConnected) Then
                    imp.Disconnect()
                End If
            End Try
        End If
    End Sub

    Private Function InitializeMailBee() As Boolean
        If imp Is Nothing Then
            Try
                ' The key is set before construction; if construction throws, imp stays Nothing
                ' and the next click tries again.
                Imap.LicenseKey = textBoxLicenseKey.Text
                imp = New Imap()
            Catch ex As MailBeeException
                MessageBox.Show(ex.Message, "Error")
                Return False
            End Try
        End If
        Return True
    End Function

End Class
