' A Windows Forms POP3 client that connects without blocking the form, fills a list view with the
' inbox's message headers, and, when a row is activated, reconnects to download that single
' message in full and show it in a viewer form. Each operation starts on the UI thread with
' BeginConnect and finishes in a completion callback, which logs in, downloads, disconnects and
' sends status text and list updates back through Invoke using the private delegates. The header
' collection msgs is kept between operations, and the single-message download indexes into it, so
' the header list has to be fetched first. Closing the form sets aborted and aborts the Pop3
' object; the callbacks then call Application.Exit on the resulting library error and leave the
' controls disabled.
#Region "Using directives"
Imports System.ComponentModel
Imports System.Resources

Imports MailBee.Pop3Mail
Imports MailBee.Mime
#End Region

Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Constructor"

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#End Region

#Region "Main"

    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(New FormMain())
    End Sub

#End Region

#Region "Data"

    ''' <summary>
    ''' Created lazily by InitializeMailBee on the first Get click and reused for every later
    ''' connection; it stays Nothing while the license key is rejected.
    ''' </summary>
    Private pop As Pop3 = Nothing
    ''' <summary>
    ''' Headers from the last list download, kept in list view order (reversed when newer-first is
    ''' checked), so a row index is also an index into this collection.
    ''' </summary>
    Private msgs As MailMessageCollection = Nothing
    ''' <summary>
    ''' Set only in FormMain_Closing; checked by the FillMessageList loop and by both callbacks.
    ''' </summary>
    Private aborted As Boolean = False
    ''' <summary>
    ''' Row index of the activated item, read by the chunk progress handler to look up the expected
    ''' message size.
    ''' </summary>
    Private currentMsgIndex As Integer
    Private msgCountTotal As Integer
    ''' <summary>
    ''' Reset to zero before each header download and incremented once per MessageDownloaded event.
    ''' </summary>
    Private msgCountDownloaded As Integer

#End Region

#Region "Methods"

    ''' <summary>
    ''' Target of UpdateUIDelegate, so callbacks can set label text through Invoke.
    ''' </summary>
    Private Sub UpdateControlText(ByVal ctl As Control, ByVal propertyValue As Object)

        ctl.Text = CStr(propertyValue)

    End Sub

    Private Sub UnlockControls()

        Me.buttonGetMailList.Enabled = True
        Me.listViewMsgs.Enabled = True

    End Sub

    ''' <summary>
    ''' Each row has empty main text with state image 0 when the message has attachments, followed
    ''' by From, To, Subject, Date and server size. DoEvents after each row keeps the form
    ''' responsive and lets a Close click run FormMain_Closing, and the loop stops early once
    ''' aborted is set.
    ''' </summary>
    Private Sub FillMessageList()

        Dim msg As MailMessage
        Dim item As ListViewItem
        For Each msg In msgs
            item = New ListViewItem()
            If (msg.HasAttachments) Then
                item.StateImageIndex = 0
            End If
            item.SubItems.Add(msg.From.AsString)
            item.SubItems.Add(msg.[To].AsString)
            item.SubItems.Add(msg.Subject)
            item.SubItems.Add(msg.Date.ToString())
            item.SubItems.Add(msg.SizeOnServer.ToString())
            Me.listViewMsgs.Items.Add(item)

            System.Windows.Forms.Application.DoEvents()
            If (Me.aborted) Then
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' With 40 messages in the inbox, the third event shows "approx. 3 of 40 received".
    ''' </summary>
    Private Sub OnMessageDownloaded(ByVal sender As Object, ByVal e As Pop3MessageDownloadedEventArgs)

        Me.msgCountDownloaded += 1
        Me.labelStatus.Text = String.Format("Downloading message headers list, approx. {0} of {1} received", Me.msgCountDownloaded, msgCountTotal)

    End Sub

    ''' <summary>
    ''' Completion callback of the BeginConnect started by the Get button; EndConnect rethrows any
    ''' connection failure into the handlers below.
    ''' </summary>
    Private Sub ConnectCallbackAndGetMessageList(ByVal result As IAsyncResult)

        Try
            ' Connecting to the POP3 server.
            Me.pop.EndConnect()

            ' Logging in an account.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Logging in an account..."})
            ' Auto lets the library pick the authentication method and Regular forces plain login;
            ' IIf returns Object, hence the CType.
            Dim authMethods As MailBee.AuthenticationMethods = CType( _
                IIf(Me.checkBoxTrySecureAuth.Checked, MailBee.AuthenticationMethods.Auto, MailBee.AuthenticationMethods.Regular) _
                , MailBee.AuthenticationMethods)
            Me.pop.Login(Me.textBoxPop3User.Text, Me.textBoxPop3Password.Text, authMethods)
            ' An empty inbox leaves msgs Nothing (the click handler cleared it), which skips the
            ' fill step below.
            If (Me.pop.InboxMessageCount > 0) Then

                ' Getting the message header list
                Me.msgCountTotal = Me.pop.InboxMessageCount
                Me.msgCountDownloaded = 0
                ' The handler is attached only for this download and removed in Finally, even if
                ' the download throws, so later downloads on the same Pop3 object don't change the
                ' counter.
                AddHandler Me.pop.MessageDownloaded, AddressOf OnMessageDownloaded
                Try : Me.msgs = Me.pop.DownloadMessageHeaders()
                Finally : RemoveHandler Me.pop.MessageDownloaded, AddressOf OnMessageDownloaded
                End Try

                ' The collection is reversed before the list is filled, so row indices keep
                ' matching positions in msgs for later item activation.
                If (Me.checkBoxNewerFirst.Checked) Then
                    Me.msgs.Reverse()
                End If
            Else

                ' Publishing the result.
                MessageBox.Show("Inbox contains no messages")
            End If

            ' Disconnecting from the POP3 server.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Disconnecting..."})
            Me.pop.Disconnect()
            If (Not msgs Is Nothing) Then
                Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Populating the list with messages..."})
                Me.Invoke(New FillMessageListDelegate(AddressOf FillMessageList), Nothing)
            End If

            ' Publishing the result.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Completed successfully"})

            ' Handling the exception thrown by a background thread.
        Catch ex As MailBee.MailBeeException
            ' After a close, any library error goes to Application.Exit; otherwise a still-open
            ' session is disconnected so the next BeginConnect starts clean.
            If (Me.aborted) Then
                System.Windows.Forms.Application.Exit()

            Else
                If (Me.pop.IsConnected) Then
                    Try : Me.pop.Disconnect()
                    Catch ex2 As MailBee.MailBeeException
                        MessageBox.Show(ex2.Message, "Error")
                    End Try
                End If
            End If

            ' Publishing the error status.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Failed"})

            ' Publishing the error.
            MessageBox.Show(ex.Message, "Error")

            ' Handling whatever exception can be thrown by a background thread.
        Catch ex As Exception

            ' Publishing the error.
            MessageBox.Show(ex.Message)

            If (Me.pop.IsConnected) Then
                Try : Me.pop.Disconnect()
                Catch ex2 As MailBee.MailBeeException
                    MessageBox.Show(ex2.Message, "Error")
                End Try
            End If
        Finally
            ' While the form is closing, the controls are left disabled.
            If (Not Me.aborted) Then

                ' Unlocking all controls.
                Me.Invoke(New UnlockControlsDelegate(AddressOf UnlockControls), Nothing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' msgs is cleared first, so a failed or empty download leaves no stale collection for item
    ''' activation.
    ''' </summary>
    Private Sub buttonGetMailList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonGetMailList.Click

        ' Lazy initialization of MailBee.NET.
        msgs = Nothing
        If (Not Me.InitializeMailBee()) Then
            Return
        End If

        ' Preparing for the file transfer.
        If (Me.textBoxPop3Server.Text.Length = 0) Then
            ' The default is written back into the text box because item activation reads the
            ' server name from it.
            Me.textBoxPop3Server.Text = "localhost"
        End If
        ' Both controls stay disabled until the callback's Finally runs UnlockControls.
        Me.buttonGetMailList.Enabled = False
        Me.listViewMsgs.Enabled = False
        Me.listViewMsgs.Items.Clear()
        Me.labelStatus.Text = "Connecting..."

        ' Connecting to the server.
        Me.pop.BeginConnect(Me.textBoxPop3Server.Text, 110, True, AddressOf ConnectCallbackAndGetMessageList, Nothing)
    End Sub

    ''' <summary>
    ''' Shows, for example, "approx. 12000 bytes of 48000 received" for a message whose server size
    ''' is 48000.
    ''' </summary>
    Private Sub OnMessageDataChunkReceived(ByVal sender As Object, ByVal e As Pop3MessageDataChunkReceivedEventArgs)

        Me.labelStatus.Text = String.Format("Downloading entire message, approx. {0} bytes of {1} received", e.TotalBytesReceived, Me.msgs(Me.currentMsgIndex).SizeOnServer)

    End Sub

    ''' <summary>
    ''' Follows the same login and disconnect flow as the header callback but fetches one complete
    ''' message; msg stays Nothing if any step fails, so the viewer opens only after a successful
    ''' download.
    ''' </summary>
    Private Sub ConnectCallbackAndGetEntireMessage(ByVal result As IAsyncResult)

        Dim msg As MailMessage = Nothing
        Try
            ' Connecting to the POP3 server.
            Me.pop.EndConnect()

            ' Logging in an account.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Logging in an account..."})
            Dim authMethods As MailBee.AuthenticationMethods = CType( _
                IIf(Me.checkBoxTrySecureAuth.Checked, MailBee.AuthenticationMethods.Auto, MailBee.AuthenticationMethods.Regular) _
                , MailBee.AuthenticationMethods)
            Me.pop.Login(Me.textBoxPop3User.Text, Me.textBoxPop3Password.Text, authMethods)

            ' Searching for the message.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Message Search..."})

            ' Downloading the message.
            AddHandler Me.pop.MessageDataChunkReceived, AddressOf OnMessageDataChunkReceived
            ' AsyncState holds the boxed row index passed by item activation, and IndexOnServer
            ' turns it into the server's message number, since the row index counts positions in
            ' the possibly reversed collection.
            Try : msg = Me.pop.DownloadEntireMessage(Me.msgs(CType(result.AsyncState, Integer)).IndexOnServer)
            Finally : RemoveHandler Me.pop.MessageDataChunkReceived, AddressOf OnMessageDataChunkReceived
            End Try

            ' Disconnecting from the POP3 server.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Disconnecting..."})
            Me.pop.Disconnect()

            ' Publishing the result.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Completed successfully"})

            ' Handling the exception thrown by a background thread.
        Catch ex As MailBee.MailBeeException
            If (Me.aborted) Then
                System.Windows.Forms.Application.Exit()

            Else
                If (Me.pop.IsConnected) Then
                    Try : Me.pop.Disconnect()
                    Catch ex2 As MailBee.MailBeeException
                        MessageBox.Show(ex2.Message, "Error")
                    End Try
                End If
            End If

            ' Publishing the error status.
            Me.Invoke(New UpdateUIDelegate(AddressOf UpdateControlText), New Object() {Me.labelStatus, "Failed"})

            ' Publishing the error.
            MessageBox.Show(ex.Message, "Error")

            ' Handling whatever exception can be thrown by a background thread.
        Catch ex As Exception

            ' Publishing the error.
            MessageBox.Show(ex.Message)

            If (Me.pop.IsConnected) Then
                Try : Me.pop.Disconnect()
                Catch ex2 As MailBee.MailBeeException
                    MessageBox.Show(ex2.Message, "Error")
                End Try
            End If
        Finally
            If (Not Me.aborted) Then

                ' Unlocking all controls.
                Me.Invoke(New UnlockControlsDelegate(AddressOf UnlockControls), Nothing)
            End If
        End Try

        ' Publishing the message.
        If (Not msg Is Nothing) Then
            ' The viewer is modal, so the callback returns only after it is closed.
            Dim frmViewMsg As FormViewMsg = New FormViewMsg(msg)
            frmViewMsg.ShowDialog()
        End If

    End Sub

    ''' <summary>
    ''' Reuses the Pop3 object and the server text from the last list download, and relies on msgs
    ''' being filled by it.
    ''' </summary>
    Private Sub listViewMsgs_ItemActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewMsgs.ItemActivate

        ' Preparing for the file transfer.
        Me.buttonGetMailList.Enabled = False
        Me.listViewMsgs.Enabled = False
        Me.labelStatus.Text = "Connecting..."

        'Getting the index of selected element.
        currentMsgIndex = CType(sender, System.Windows.Forms.ListView).SelectedIndices(0)

        ' Connecting to the server.
        Me.pop.BeginConnect(Me.textBoxPop3Server.Text, 110, True, AddressOf ConnectCallbackAndGetEntireMessage, currentMsgIndex)
    End Sub

    ''' <summary>
    ''' aborted is set before Abort so that any exception the abort raises in a running callback is
    ''' handled as a close; pop is Nothing if MailBee was never initialized.
    ''' </summary>
    Private Sub FormMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Me.aborted = True
        If (Not Me.pop Is Nothing) Then
            Me.pop.Abort()
        End If

    End Sub

    Private Sub buttonAbortAndClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAbortAndClose.Click

        ' Closing goes through FormMain_Closing, which aborts any transfer in progress.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Returns True once a Pop3 object exists; a rejected key leaves pop Nothing, so the next click
    ''' retries with the key box's current text.
    ''' </summary>
    Private Function InitializeMailBee() As Boolean

        If (pop Is Nothing) Then
            Try
                ' The license key is assigned before the object is created, and a rejection raises
                ' MailBeeException within this block.
                Pop3.LicenseKey = Me.textBoxKey.Text
                pop = New Pop3()
            Catch ex As MailBee.MailBeeException
                MessageBox.Show(ex.Message, "Error")
                Return False
            End Try
        End If
        Return True

    End Function

#End Region

#Region "Delegates"

    ''' <summary>
    ''' These delegates match FillMessageList, UnlockControls and UpdateControlText so the callbacks
    ''' can pass them to Control.Invoke.
    ''' </summary>
    Private Delegate Sub FillMessageListDelegate()
    Private Delegate Sub UnlockControlsDelegate()
    Private Delegate Sub UpdateUIDelegate(ByVal ctl As Control, ByVal propertyValue As Object)

#End Region

End Class
