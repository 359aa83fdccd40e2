''' <summary>
''' Shows one mail message in a form: the constructor that takes a message fills the sender,
''' recipients, subject, body and attachment boxes once, and the close button closes the form.
''' </summary>
Public Class FormViewMsg

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal msg As MailBee.Mime.MailMessage)
        MyBase.New()
        InitializeComponent()

        ' Must precede reading BodyPlainText; an HTML-only message then shows its text.
        msg.Parser.HtmlToPlainMode = MailBee.Mime.HtmlToPlainAutoConvert.IfNoPlain
        Me.textBoxFrom.Text = msg.From.AsString
        Me.textBoxTo.Text = msg.To.AsString
        Me.textBoxSubject.Text = msg.Subject
        Me.textBoxBody.Text = msg.BodyPlainText
        Me.textBoxAttachments.Text = String.Empty
        Dim a As MailBee.Mime.Attachment
        For Each a In msg.Attachments
            ' Each filename gets "; " appended, so a.txt and b.pdf give "a.txt; b.pdf; " and no
            ' attachments leave the box empty.
            Me.textBoxAttachments.Text = Me.textBoxAttachments.Text + a.Filename + "; "
        Next a
    End Sub

    Private Sub buttonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonClose.Click
        Close()
    End Sub

End Class
