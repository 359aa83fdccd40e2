Imports MailBee
Imports MailBee.ImapMail
Imports MailBee.Mime
Imports System.Threading
Imports System.ComponentModel
Imports System.Windows.Forms

''' <summary>
''' Main form of the demo application.
''' Shows MailBee.NET IMAP .NET component ability of downloading envelopes and messages
''' from a remote IMAP4 server asynchronously.
''' </summary><remarks>
''' Create a new Windows Forms-based VB.NET project and call it IMAPDemo2.
''' Then copy MainForm.vb and MainForm.Designer.vb to the project's directory
''' and add it to the project. Finally, add references to MailBee.NET.dll.
''' </remarks>
Public Class FormMain

	Public Sub New()
		MyBase.New()

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.

	End Sub


#Region " Variables and Constants "

	''' --- Events / Delegates --------------------------------------------------------
	Private Delegate Sub UpdateUIDelegate(ByVal ctl As Control, ByVal propertyValue As Object)
	Private Delegate Sub FillMessageListDelegate()
	Private Delegate Sub UnlockControlsDelegate()


	''' --- Variables -----------------------------------------------------------------
	Private imp As Imap = Nothing				' IMAP4 object
	Private envelopes As EnvelopeCollection = Nothing
	Private aborted As Boolean = False
	Private currentMsgIndex, msgCountTotal, msgCountDownloaded As Integer

#End Region


#Region " Event Handlers "

	''' <summary>
	''' Raised when an envelope is downloaded
	''' </summary>
	Private Sub OnEnvelopeDownloaded(ByVal sender As Object, ByVal e As ImapEnvelopeDownloadedEventArgs)
		msgCountDownloaded = msgCountDownloaded + 1
		labelStatus.Text = String.Format("Downloading message headers list, approx. {0} of {1} received", msgCountDownloaded, msgCountTotal)
	End Sub


	''' <summary>
	''' Raised when some message's data is is received
	''' </summary>
	Private Sub OnEnvelopeDataChunkReceived(ByVal sender As Object, ByVal e As ImapEnvelopeDataChunkReceivedEventArgs)
		labelStatus.Text = String.Format("Downloading entire message, approx. {0} bytes of {1} received", e.TotalBytesReceived, envelopes(currentMsgIndex).Size)
	End Sub


	''' <summary>
	''' Prepares the listViewMsgs control and invokes BeginConnect method
	''' </summary>
	Private Sub buttonGetMailList_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
		Handles buttonGetMailList.Click
		' Cleared first so that a search with no results leaves it Nothing, and the callback then
		' skips filling the list.
		envelopes = Nothing
		If Not InitializeMailBee() Then Return
		' The default is written back to the box, so the later per-message connect uses the same
		' host.
		If textBoxImapServer.Text.Length = 0 Then textBoxImapServer.Text = "localhost"
		buttonGetMailList.Enabled = False
		listViewMsgs.Enabled = False
		listViewMsgs.Items.Clear()
		labelStatus.Text = "Connecting..."
		' Port 143 is the standard IMAP port. The callback runs on a worker thread, so its label
		' and list updates go through Invoke.
		imp.BeginConnect(textBoxImapServer.Text, 143, AddressOf ConnectCallbackAndGetMessageList, Nothing)
	End Sub


	''' <summary>
	''' Show selected message
	''' </summary>
	Private Sub listViewMsgs_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) _
		Handles listViewMsgs.ItemActivate
		buttonGetMailList.Enabled = False
		listViewMsgs.Enabled = False
		labelStatus.Text = "Connecting..."
		' The row position is used as an index into envelopes. It matches because FillMessageList
		' adds one row per envelope in collection order, and any reversal happens before filling.
		currentMsgIndex = CType(sender, ListView).SelectedIndices(0)
		' The index travels as the async state and is read back through result.AsyncState.
		' Envelopes must still hold the list that filled the view.
		imp.BeginConnect(textBoxImapServer.Text, 143, AddressOf ConnectCallbackAndGetEntireMessage, currentMsgIndex)
	End Sub


	''' <summary>
	''' If the form is closing first we set abort flag, then abort connection,
	''' we must wait for all working threads to stop.
	''' </summary>
	Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing
		' The flag is set before Abort so that callbacks failing because of the abort see it and
		' skip their error reporting and unlocking.
		aborted = True
		If Not imp Is Nothing Then imp.Abort()
	End Sub


	''' <summary>
	''' Abort any operation and close form
	''' </summary>
	Private Sub buttonAbortAndClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
		Handles buttonAbortAndClose.Click
		Me.Close()
	End Sub

#End Region


#Region " Custom Methods "

	''' <summary>
	''' Creates new MailBee.NET.Imap instance and assigns a license key
	''' </summary><remarks>
	''' This method is outside of other threads so if a trial warning occurred
	''' it will be displayed in the main thread.
	''' </remarks>
	Private Function InitializeMailBee() As Boolean
		' The instance is created once and reused for every connect. The license key is applied
		' only on that first call, so later edits to textBoxKey have no effect.
		If imp Is Nothing Then
			Try
				Imap.LicenseKey = textBoxKey.Text
				imp = New Imap()
			Catch ex As MailBeeException
				MessageBox.Show(ex.Message, "Error")
				Return False
			End Try
		End If
		Return True
	End Function


	''' <summary>
	''' Update specified control text from another thread
	''' </summary>
	Private Sub UpdateControlText(ByVal ctl As Control, ByVal propertyValue As Object)
		ctl.Text = CStr(propertyValue)
	End Sub


	''' <summary>
	''' Enable GUI controls that are locked during normal processing
	''' </summary>
	Private Sub UnlockControls()
		buttonGetMailList.Enabled = True
		listViewMsgs.Enabled = True
	End Sub


	''' <summary>
	''' Create ListViewItem and add it to the listViewMsgs control
	''' </summary>
	Private Sub FillMessageList()
		For Each env As Envelope In envelopes
			Dim li As New ListViewItem()
			Dim hasAttachments As Boolean = False
			Dim bodyPart As ImapBodyStructure
			' A part counts as an attachment if its disposition is attachment, it has a file name,
			' or it is an embedded message. The first match ends the scan.
			For Each bodyPart In env.BodyStructure.GetAllParts()
				If (bodyPart.Disposition IsNot Nothing AndAlso bodyPart.Disposition.ToLower() = "attachment") OrElse _
					(bodyPart.Filename IsNot Nothing AndAlso bodyPart.Filename <> String.Empty) OrElse _
					(bodyPart.ContentType IsNot Nothing AndAlso bodyPart.ContentType.ToLower() = "message/rfc822") Then
					hasAttachments = True
					Exit For
				End If
			Next bodyPart
			' Index 0 is the first image in imageListMsgIcons, the list's StateImageList.
			If hasAttachments Then li.StateImageIndex = 0
			' The item's own text fills the narrow first column and stays empty. The sub-items
			' follow the From, To, Subject, Date, Size column order.
			li.SubItems.Add(env.From.AsString)
			li.SubItems.Add(env.To.AsString)
			li.SubItems.Add(env.Subject)
			li.SubItems.Add(env.Date.ToString())
			li.SubItems.Add(env.Size.ToString())
			listViewMsgs.Items.Add(li)
			' This runs on the UI thread through Invoke. DoEvents lets a Close click set aborted
			' during a long fill, and the flag is checked after each row.
			Application.DoEvents()
			If aborted Then Exit Sub
		Next env
	End Sub


	''' <summary>
	''' Callback function, sends GETMAILLIST command to the remote IMAP4 server
	''' </summary>
	Private Sub ConnectCallbackAndGetMessageList(ByVal result As IAsyncResult)
		Dim uids As UidCollection = Nothing
		Try
			imp.EndConnect()
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Logging in an account..."})
			Dim authMethod As AuthenticationMethods = CType(IIf(checkBoxTrySecureAuth.Checked, AuthenticationMethods.Auto, _
				AuthenticationMethods.Regular), AuthenticationMethods)
			imp.Login(textBoxImapUser.Text, textBoxImapPassword.Text, authMethod)
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Selecting Inbox..."})
			imp.SelectFolder("Inbox")
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Message Search..."})
			If checkBoxNewOnly.Checked Then
				uids = CType(imp.Search(True, "NEW", Nothing), UidCollection)
			Else
				uids = CType(imp.Search(True, "ALL", Nothing), UidCollection)
			End If
			If uids.Count > 0 Then
				' Download list of messages within the Inbox
				msgCountTotal = uids.Count
				' Reset for each list download, since the counter feeds the progress text.
				msgCountDownloaded = 0
				' The handler is attached only around the download and removed in Finally, so
				' handlers do not pile up across repeated clicks. RemoveHandler with a new
				' delegate works because delegates with the same target and method are equal.
				AddHandler imp.EnvelopeDownloaded, New ImapEnvelopeDownloadedEventHandler(AddressOf OnEnvelopeDownloaded)
				Try
					' Download envelopes all at once
					envelopes = imp.DownloadEnvelopes(uids.ToString(), True, EnvelopeParts.All, 0)
				Finally
					RemoveHandler imp.EnvelopeDownloaded, New ImapEnvelopeDownloadedEventHandler(AddressOf OnEnvelopeDownloaded)
				End Try
				' Reversed before filling, so row order and envelope order stay the same for
				' ItemActivate.
				If checkBoxNewerFirst.Checked Then envelopes.Reverse()
			Else
				If checkBoxNewOnly.Checked Then
					MessageBox.Show("Inbox contains no new messages")
				Else
					MessageBox.Show("Inbox contains no messages")
				End If
			End If
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Disconnecting..."})
			' The session is closed before populating. Opening a message connects and logs in
			' again.
			imp.Disconnect()
			If Not envelopes Is Nothing Then
				Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Populating the list with messages..."})
				Invoke(New FillMessageListDelegate(AddressOf FillMessageList))
			End If
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Completed successfully"})
		Catch errImap As MailBeeException
			' Exit silently if form is closing.
			If aborted Then
				' No message box or Invoke while the form is closing.
				Application.Exit()
			Else
				If imp.IsConnected Then
					Try
						imp.Disconnect()
					Catch eDisc As MailBeeException
						MessageBox.Show(eDisc.Message, "Error")
					End Try
				End If
				Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Failed"})
				MessageBox.Show(errImap.Message, "Error")
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
			If imp.IsConnected Then
				Try
					imp.Disconnect()
				Catch ex_Disc As MailBeeException
					MessageBox.Show(ex_Disc.Message, "Error")
				End Try
			End If
		Finally
			' Skipped when aborted, to avoid invoking onto a form that is closing.
			If Not aborted Then Invoke(New UnlockControlsDelegate(AddressOf UnlockControls))
		End Try
	End Sub

	''' <summary>
	''' Callback function, sends GET command for a specific message and
	''' shows it to the user
	''' </summary>
	Private Sub ConnectCallbackAndGetEntireMessage(ByVal result As IAsyncResult)
		Dim mail As MailMessage = Nothing
		Try
			imp.EndConnect()
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Logging in an account..."})
			Dim authMethod As AuthenticationMethods = CType(IIf(checkBoxTrySecureAuth.Checked, AuthenticationMethods.Auto, _
				AuthenticationMethods.Regular), AuthenticationMethods)
			imp.Login(textBoxImapUser.Text, textBoxImapPassword.Text, authMethod)
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Selecting Inbox..."})
			imp.SelectFolder("Inbox")

			' Attached only for this download and removed in Finally, like the envelope handler.
			AddHandler imp.EnvelopeDataChunkReceived, New ImapEnvelopeDataChunkReceivedEventHandler(AddressOf OnEnvelopeDataChunkReceived)
			Try
				' Fetched by UID rather than by list position.
				mail = imp.DownloadEntireMessage(envelopes(CInt(result.AsyncState)).Uid, True)
			Finally
				RemoveHandler imp.EnvelopeDataChunkReceived, New ImapEnvelopeDataChunkReceivedEventHandler(AddressOf OnEnvelopeDataChunkReceived)
			End Try
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Disconnecting..."})
			imp.Disconnect()
			Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Completed successfully"})
		Catch errImap As MailBeeException
			' Exit silently if form is closing.
			If aborted Then
				Application.Exit()
			Else
				If imp.IsConnected Then
					Try
						imp.Disconnect()
					Catch eDisc As MailBeeException
						MessageBox.Show(eDisc.Message, "Error")
					End Try
				End If
				Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {labelStatus, "Failed"})
				MessageBox.Show(errImap.Message, "Error")
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
			If imp.IsConnected Then
				Try
					imp.Disconnect()
				Catch ex_Disc As MailBeeException
					MessageBox.Show(ex_Disc.Message, "Error")
				End Try
			End If
		Finally
			If Not aborted Then Invoke(New UnlockControlsDelegate(AddressOf UnlockControls))
		End Try
		' Shown after the Try block, so the viewer opens only once the session is closed and the
		' controls are unlocked.
		If Not mail Is Nothing Then
			Dim formViewMsg As New FormViewMsg(mail)
			formViewMsg.ShowDialog()
		End If
	End Sub

#End Region

End Class
