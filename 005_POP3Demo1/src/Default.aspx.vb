Option Explicit On
Option Strict On

Imports System

Public Class MainPage
	Inherits System.Web.UI.Page

	' Some global variables.
	Dim pop As MailBee.Pop3Mail.Pop3 = Nothing

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'NOTE: The following placeholder declaration is required by the Web Form Designer.
	'Do not delete or move it.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) _
		Handles MyBase.Init

		'Required by the Web Form Designer
		InitializeComponent()

	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
		Handles MyBase.Load

		If (Me.Page.IsPostBack) Then
			Me.Page.Controls.Clear()
		End If

	End Sub

	Private Sub Button_DownloadMail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
		Handles Button_DownloadMail.Click

		Try
			MailBee.Pop3Mail.Pop3.LicenseKey = TextBox_LicenseKey.Text
			pop = New MailBee.Pop3Mail.Pop3
			pop.Connect(TextBox_ServerName.Text)
			If (CheckBox_TrySecureAuth.Checked) Then
				pop.Login(TextBox_AccountName.Text, TextBox_AccountPassword.Text)
			Else
				pop.Login(TextBox_AccountName.Text, TextBox_AccountPassword.Text, MailBee.AuthenticationMethods.Regular)
			End If

			If (pop.InboxMessageCount > 0) Then

				' Enable HeadersAsHtml property to reproduce HTML formatting in headers.
				Dim mail As MailBee.Mime.MailMessage = pop.DownloadEntireMessage(pop.InboxMessageCount)
				mail.Parser.HeadersAsHtml = True
				mail.Parser.PlainToHtmlMode = MailBee.Mime.PlainToHtmlAutoConvert.IfNoHtml
				mail.Parser.PlainToHtmlOptions = MailBee.Mime.PlainToHtmlConvertOptions.UriToLink

				' Display the last mail message with its attachments 
				Response.Write("From: " & mail.From.ToString() & "<br>")
				Response.Write("To: " & mail.To.ToString() & "<br>")
				Response.Write("Subject: " & mail.Subject & "<br>")
				Response.Write("Date: " & mail.Date.ToString() & "<br>")
				Response.Write("<br>")
				Dim htmlProcessor As New MailBee.Html.Processor()
				htmlProcessor.Dom.OuterHtml = mail.BodyHtmlText
				Response.Write(htmlProcessor.Dom.Process(MailBee.Html.RuleSet.GetSafeHtmlRules(), Nothing))

				' Some variables.
				Dim i As Integer
				Dim att As MailBee.Mime.Attachment

				' Display attachments (if any)
				If (mail.Attachments.Count > 0) Then
					Response.Write("<p>Attachments:<br>")
					For i = 0 To mail.Attachments.Count - 1
						att = mail.Attachments(i)
						Response.Write(Server.HtmlEncode(att.Filename) & " [" & att.Size & " bytes]")
						Response.Write("<br>")
					Next
					Response.Write("</p>")
				End If

			Else
				Response.Write("<font color=""red"">Mailbox is empty</font>")
			End If

		Catch ex As MailBee.MailBeeException
			Response.Write("<font color=""red"">" & Server.HtmlEncode(ex.Message) & "</font>")

		Finally

			' Don't call IDisposable.Dispose() on Pop3 object, as it will
			' neither destroy context variables (session-specific variables)
			' nor quit unfinished POP3 session with server (it will just
			' close socket similarly to what GC is doing with unreferenced
			' objects), so server may preserve 'locks' until the connection
			' timer on server expires.
			If (Not pop Is Nothing) Then
				If (pop.IsConnected) Then
					Try
						pop.Disconnect()
					Catch ex As MailBee.MailBeeException
						Response.Write("<font color=""red"">" & Server.HtmlEncode(ex.Message) & "</font>")
					End Try
				End If
			End If

		End Try

	End Sub

End Class
