Imports System.IO
Imports System.Security.Cryptography.X509Certificates

Namespace SMIMEDemo
	Public Class WebFormSmtp
		Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			AddHandler Button_SendEmail.Click, AddressOf Button_SendEmail_Click
			AddHandler Me.Load, AddressOf Page_Load
		End Sub

		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
			If (Me.Page.IsPostBack) Then
				Me.Page.Controls.Clear()
			End If
		End Sub

		'NOTE: The following procedure is required by the Web Form Designer
		'Do not modify it using the code editor.
		Protected Overrides Sub OnInit(ByVal e As EventArgs)
			'
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			'
			InitializeComponent()
			MyBase.OnInit(e)
		End Sub

#End Region

		Private Sub Button_SendEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Try
				' Set license key
				MailBee.SmtpMail.Smtp.LicenseKey = TextBox_LicenseKey.Text
				MailBee.Security.Powerup.LicenseKey = TextBox_LicenseKey.Text

				' Create S/MIME class instance
				Dim smime As MailBee.Security.Smime = New MailBee.Security.Smime()

				' Create instance of SMTP and set common message fields
				Dim smtp As MailBee.SmtpMail.Smtp = New MailBee.SmtpMail.Smtp()
				smtp.Message.From.AsString = TextBox_From.Text
				smtp.Message.To.AsString = TextBox_To.Text
				smtp.Message.Subject = TextBox_Subject.Text
				smtp.Message.BodyPlainText = TextBox_Body.Text

				' If sign
				If (CheckBox_Sign.Checked) Then

					' Check input
					If (smtp.Message.From.Email = String.Empty) Then
						Response.Write("<font color=""red"">No sender specified.</font>")
						Exit Sub
					End If

					' Load the sender's certificate in order to obtain its private key.
					Dim pvtStore As New MailBee.Security.CertificateStore( _
						TextBox_PrivateFilename.Text, _
						MailBee.Security.CertStoreType.PfxFile, _
						TextBox_PrivatePfxPassword.Text)

					' Find sender certificate in just loaded store. Note that certificate store may contain
					' information about several persons, so you need to make sure here that certificate you
					' cite is one for the current From email.
					Dim senderCertCollection As MailBee.Security.CertificateCollection = _
						pvtStore.FindCertificates(smtp.Message.From.Email, MailBee.Security.CertificateFields.EmailAddress)
					Dim foundPvtKey As Boolean = False
					Dim senderCert As MailBee.Security.Certificate
					For Each senderCert In senderCertCollection
						If (senderCert.HasPrivateKey) Then
							' Sign and store message to output one
							smtp.Message = smime.Sign(smtp.Message, senderCert)
							foundPvtKey = True
							Exit For
						End If
					Next senderCert

					If (Not foundPvtKey) Then
						Response.Write("<font color=""red"">No private certificate found for the sender (" + Server.HtmlEncode(smtp.Message.From.Email) + ").</font>")
						Exit Sub
					End If
				End If

				' If encrypt
				If (CheckBox_Encrypt.Checked) Then

					' Determine the type of the target certificate store
					Dim pubStoreType As MailBee.Security.CertStoreType = MailBee.Security.CertStoreType.FileCert
					Select Case DropDownList_PublicFileType.SelectedValue
						Case "file"
							pubStoreType = MailBee.Security.CertStoreType.FileCert
						Case "pfx"
							pubStoreType = MailBee.Security.CertStoreType.PfxFile
					End Select

					' Load certificates' store
					Dim pubStore As New MailBee.Security.CertificateStore( _
						TextBox_PublicFilename.Text, _
						pubStoreType, _
						TextBox_PublicPfxPassword.Text)

					' Make sure all the recipients of the message have appropriate public certificates
					Dim certBucket As MailBee.Security.CertificateCollection = New MailBee.Security.CertificateCollection()
					Dim allRecipients As MailBee.Mime.EmailAddressCollection
					allRecipients = smtp.Message.GetAllRecipients()
					If (allRecipients.Count = 0) Then
						Response.Write("<font color=""red"">No recipients specified.</font>")
						Exit Sub
					End If
					Dim recipient As MailBee.Mime.EmailAddress
					For Each recipient In allRecipients
						Dim recipientCertificates As MailBee.Security.CertificateCollection = _
							pubStore.FindCertificates(recipient.Email, MailBee.Security.CertificateFields.EmailAddress)
						If (recipientCertificates.Count = 0) Then
							Response.Write("<font color=""red"">No certificate found for " + Server.HtmlEncode(recipient.Email) + " recipient.</font>")
							Exit Sub
						End If
						certBucket.Add(recipientCertificates(0))
					Next recipient

					' Encrypt the message
					smtp.Message = smime.Encrypt(smtp.Message, certBucket)
				End If

				' Set authentication method and options for the SMTP server to -- optionally -- use
				Dim authMethods As MailBee.AuthenticationMethods = CType(IIf(CheckBox_UseAuthentication.Checked, MailBee.AuthenticationMethods.All, MailBee.AuthenticationMethods.None), MailBee.AuthenticationMethods)

				' Add server to the collection
				Dim smtpServer As MailBee.SmtpMail.SmtpServer = smtp.SmtpServers.Add(TextBox_ServerName.Text, TextBox_User.Text, TextBox_Password.Text, authMethods)

				' Set authentication options
				smtpServer.AuthOptions = MailBee.AuthenticationOptions.AllowProtectedPasswordAuthentication

				' Send mail
				smtp.Send()

				' Display result
				Response.Write("<font color=""blue"">The message was sent successfully.</font>")
			Catch ex As MailBee.MailBeeException
				Response.Write(String.Format("<font color=""red"">{0}</font>", ex.Message))

				' If it's MailBeeIOException, most likely it means .PFX file is required but not specified.
				If (TypeOf (ex) Is MailBee.MailBeeIOException) Then
					Response.Write("<br><font color=""red"">This error often means you haven't specified (or specified incorrectly) a .PFX filename.</font>")

					' Try to detect other errors via analyzing native Win32 error codes
				ElseIf (TypeOf (ex) Is MailBee.Security.MailBeeCertificateStoreWin32Exception) Then
					' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/debug/base/system_error_codes.asp
					Dim win32ex As MailBee.Security.MailBeeCertificateStoreWin32Exception = CType(ex, MailBee.Security.MailBeeCertificateStoreWin32Exception)
					Select Case win32ex.NativeErrorCode
						Case 3
							Response.Write("<br><font color=""red"">This error often means you specified an incorrect filename for recipients certificate store.</font>")
							Exit Select
						Case 86
							Response.Write("<br><font color=""red"">This error often means the PFX password is incorrect.</font>")
							Exit Select
						Case &H80092003
							Response.Write("<br><font color=""red"">This error often means the specified certificate has incorrect format (for instance, you specified a .CER file while .PFX was expected.</font>")
							Exit Select
					End Select
				End If
			End Try
		End Sub
	End Class
End Namespace
