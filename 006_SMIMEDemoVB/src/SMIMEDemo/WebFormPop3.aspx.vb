Imports MailBee

Namespace SMIMEDemo
	Public Class WebFormPop3
		Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
			AddHandler Button_GetLastEmail.Click, AddressOf Button_GetLastEmail_Click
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

		Private Sub Button_GetLastEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
			Dim pop As MailBee.Pop3Mail.Pop3 = Nothing
			Try
				' Set license key
				MailBee.Pop3Mail.Pop3.LicenseKey = TextBox_LicenseKey.Text
				MailBee.Security.Powerup.LicenseKey = TextBox_LicenseKey.Text

				' Create S/MIME class instance
				Dim smime As MailBee.Security.Smime = New MailBee.Security.Smime()

				' Create and connect Pop3 object
				pop = New MailBee.Pop3Mail.Pop3()
				pop.Connect(TextBox_ServerName.Text)
				pop.Login(TextBox_AccountName.Text, TextBox_AccountPassword.Text, MailBee.AuthenticationMethods.All, MailBee.AuthenticationOptions.AllowProtectedPasswordAuthentication, Nothing)
				If pop.InboxMessageCount > 0 Then

					' Get the most recent email
					Dim msg As MailBee.Mime.MailMessage = pop.DownloadEntireMessage(pop.InboxMessageCount)

					' Render the message to HTML
					msg.Parser.HeadersAsHtml = True
					msg.Parser.PlainToHtmlMode = MailBee.Mime.PlainToHtmlAutoConvert.IfNoHtml
					msg.Parser.PlainToHtmlOptions = MailBee.Mime.PlainToHtmlConvertOptions.ConvertCRLFToBR

					' Is the message encrypted?
					Response.Write("Is encrypted: " & IIf(msg.IsEncrypted, "Yes", "No") & "<br>")
					If (msg.IsEncrypted) Then

						' Load the recipient's certificate store in order to obtain the private key.
						Dim pvtStore As MailBee.Security.CertificateStore
						Dim pvtStoreType As MailBee.Security.CertStoreType = MailBee.Security.CertStoreType.OsCertStore
						Select Case (DropDownList_PrivateCertStoreType.SelectedValue)
							Case "system"
								pvtStoreType = MailBee.Security.CertStoreType.OsCertStore
							Case "pfx"
								pvtStoreType = MailBee.Security.CertStoreType.PfxFile
						End Select
						pvtStore = New MailBee.Security.CertificateStore( _
								TextBox_PrivateCertStoreLocation.Text, _
								pvtStoreType, _
								TextBox_PfxPassword.Text)
						msg = smime.Decrypt(msg, pvtStore).DecryptedMessage

						' Any decrypted HTML message on the Internet is expected to look reasonable, that's why
						' we now switch to text/html stuff after decryption.
						msg.Parser.HeadersAsHtml = True
						msg.Parser.PlainToHtmlMode = MailBee.Mime.PlainToHtmlAutoConvert.IfNoHtml
						msg.Parser.PlainToHtmlOptions = MailBee.Mime.PlainToHtmlConvertOptions.ConvertCRLFToBR
					End If

					' Verify signature if message is signed
					If (msg.IsSigned) Then

						' Try to load CA store, if specified
						Dim caStore As MailBee.Security.CertificateStore = Nothing
						If (TextBox_CAStoreFilePath.Text.Length > 0) Then
							caStore = New MailBee.Security.CertificateStore( _
								TextBox_CAStoreFilePath.Text, _
								MailBee.Security.CertStoreType.FileCert, _
								Nothing)
						End If

						' Verify signature with even the strictest verification settings
						Dim verificationCode As MailBee.Security.MessageVerificationFlags = _
							smime.Verify(msg, MailBee.Security.MessageVerificationFlags.All, caStore). _
								VerificationResult
						If (verificationCode = MailBee.Security.MessageVerificationFlags.None) Then

							' Display OK message
							Response.Write("<font color=""blue"">Signature is valid.</font><br>")
						Else

							' Build invalid digital signature description string
							Dim invalidInfo As String = String.Empty
							Dim mask As Integer = 1
							Do While (Convert.ToInt32(verificationCode) > 0)

								' ...and  for each flag...
								Dim flag As MailBee.Security.MessageVerificationFlags = _
									CType(verificationCode And mask, MailBee.Security.MessageVerificationFlags)
								If (flag <> MailBee.Security.MessageVerificationFlags.None) Then

									' ...Add failed test name to the list if it failed
									If (invalidInfo.Length > 0) Then
										invalidInfo += ", "
									End If
									invalidInfo += flag.ToString()

									' Exclude flag from verificationCode so that cycle reaches its end soon
									verificationCode = CType(verificationCode And Not mask, MailBee.Security.MessageVerificationFlags)
								End If
								mask <<= 1
							Loop

							' Display error message
							Response.Write("<font color=""red"">Signature is invalid because: " + invalidInfo + ".</font><br>")
						End If
					Else
						Response.Write("No signature found.<br>")
					End If

					' Display basic message information
					Response.Write("<hr>")
					Response.Write("From: " + msg.From.ToString() + "<br>")
					Response.Write("To: " + msg.To.ToString() + "<br>")
					Response.Write("Subject: " + msg.Subject + "<br>")
					Response.Write("Date: " + msg.Date.ToString() + "<br>")
					Response.Write("<br>")

					' Display HTML of the message
					Dim htmlProcessor As New MailBee.Html.Processor()
					htmlProcessor.Dom.OuterHtml = msg.BodyHtmlText
					Response.Write(htmlProcessor.Dom.Process(MailBee.Html.RuleSet.GetSafeHtmlRules(), Nothing))

					' If the message has any attachment?
					If (msg.Attachments.Count > 0) Then

						' Display attachments' information
						Response.Write("<p>Attachments:<br>")
						For i As Integer = 0 To msg.Attachments.Count - 1
							Dim attachment As MailBee.Mime.Attachment = msg.Attachments(i)
							Response.Write(Server.HtmlEncode(attachment.Filename) + " [" + CStr(attachment.Size) + " bytes]")
							Response.Write("<br>")
						Next i
						Response.Write("</p>")
					End If
				Else

					' Mailbox is empty
					Response.Write(String.Format("<font color=""blue"">Mailbox is empty.</font>"))
				End If
			Catch ex As MailBee.MailBeeException
				Response.Write("<font color=""red"">" + ex.Message + "</font>")

				' If it's MailBeeIOException, most likely it means .PFX file is required but not specified.
				If (TypeOf (ex) Is MailBee.MailBeeIOException) Then
					Response.Write("<br><font color=""red"">This error often means you haven't specified (or specified incorrectly) a .PFX filename.</font>")

					' Try to detect other errors via analyzing native Win32 error codes
				ElseIf (TypeOf (ex) Is MailBee.Security.MailBeeSmimeWin32Exception) Then
					Dim win32ex As MailBee.Security.MailBeeSmimeWin32Exception = CType(ex, MailBee.Security.MailBeeSmimeWin32Exception)
					Select Case win32ex.NativeErrorCode
						Case &H8009200C
							Response.Write("<br><font color=""red"">This error means the specified store does not contain the certificate required for decryption.</font>")
							Exit Select
					End Select
				ElseIf (TypeOf (ex) Is MailBee.Security.MailBeeCertificateStoreWin32Exception) Then
					Dim win32ex As MailBee.Security.MailBeeCertificateStoreWin32Exception = CType(ex, MailBee.Security.MailBeeCertificateStoreWin32Exception)
					' http://msdn.microsoft.com/library/default.asp?url=/library/en-us/debug/base/system_error_codes.asp
					Select Case win32ex.NativeErrorCode
						Case 3
							Response.Write("<br><font color=""red"">This error often means you specified an incorrect filename for CA store.</font>")
							Exit Select
						Case 86
							Response.Write("<br><font color=""red"">This error often means the PFX password is incorrect.</font>")
							Exit Select
						Case &H80070057
							Response.Write("<br><font color=""red"">This error often means the specified store path is not valid (for instance, you specified a file path but not selected ""PFX file"" option in the drop-down list.</font>")
							Exit Select
						Case &H80092002
							Response.Write("<br><font color=""red"">This error often means the specified certificate has incorrect format (for instance, you specified a .CER file while .PFX was expected.</font>")
							Exit Select
					End Select
				End If
			Finally
				If (Not pop Is Nothing) Then
					' Make sure Pop3 object is disconnected anyway

					If pop.IsConnected Then
						Try
							pop.Disconnect()
						Catch ex As MailBee.MailBeeException
							Response.Write("<font color=""red"">" + ex.Message + "</font>")
						End Try
					End If

				End If
			End Try
		End Sub
	End Class
End Namespace
