Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' IMAP Demo 2 (003) and IMAP Demo 1 (004) against tests/mailservers, which must be started.
<Collection("WinForms")>
Public Class ImapTests
    ''' <summary>
    ''' Set in the constructor, so it is in place before each test creates a demo form or a mail
    ''' client.
    ''' </summary>
    Public Sub New()
        MailBee.License.LiftedForTests = True
    End Sub

    ' IMAP Demo 1 (004) with user imap1 or IMAP Demo 2 (003) with user imap2.
    Private Shared Function Start(demo As Integer, password As String) As WinFormsDriver
        ' The type name gives the form class and then the demo's assembly. Demo 1 names its user
        ' box textBoxImapUserName and demo 2 names it textBoxImapUser; the user is imap1 or imap2
        ' accordingly.
        Dim app As New WinFormsDriver($"FormMain, IMAPDemo{demo}")
        app.SetText(If(demo = 1, "textBoxImapUserName", "textBoxImapUser"), $"imap{demo}")
        app.SetText("textBoxImapPassword", password)
        Return app
    End Function

    <Fact>
    Public Sub ImapDemo1_ShowsNewestMessage()
        ' Only the newer of the two messages carries the attachment a.txt, so every field checked
        ' below proves the newest message was shown.
        Fill("imap1", Raw("Older", "Older body"), Raw("Newer", "Newer body", "a.txt"))
        Using app = Start(1, "secret")
            app.Click("buttonLastMessage")
            ' The click returns before the message is displayed, so the test waits for the subject
            ' before reading any field.
            WinFormsDriver.WaitUntil(Function() app.Text("textBoxSubject") <> "")
            Assert.Equal("""Ann"" <ann@example.test>", app.Text("textBoxFrom"))
            Assert.Equal("reader@example.test", app.Text("textBoxTo"))
            Assert.Equal("Newer", app.Text("textBoxSubject"))
            Assert.Equal("Newer body", app.Text("textBoxBody").Trim())
            ' Each attachment name is followed by "; ", so one attachment gives "a.txt; ".
            Assert.Equal("a.txt; ", app.Text("textBoxAttachments"))
        End Using
    End Sub

    <Fact>
    Public Sub ImapDemo1_WrongPasswordThenEmptyInbox()
        ' Emptied so the second click, with the right password, reaches the empty-inbox box.
        Fill("imap1")
        Using app = Start(1, "wrong")
            app.Click("buttonLastMessage")
            Assert.Contains("Authentication failed", WinFormsDriver.AnswerMessageBox())
            app.SetText("textBoxImapPassword", "secret")
            app.Click("buttonLastMessage")
            Assert.Equal("Inbox is empty", WinFormsDriver.AnswerMessageBox())
        End Using
    End Sub

    ' Clicks "Get List of Messages" and waits until the list is done; expectedBox is the message box it must show.
    Private Shared Function List(app As WinFormsDriver, Optional expectedBox As String = Nothing) As String()
        Dim button = app.Control(Of Button)("buttonGetMailList")
        app.Do(AddressOf button.PerformClick)
        ' When a box is expected it is answered before the test waits for the button to be enabled
        ' again, which marks the end of the listing.
        If expectedBox IsNot Nothing Then Assert.Equal(expectedBox, WinFormsDriver.AnswerMessageBox())
        WinFormsDriver.WaitUntil(Function() app.Get(Function() button.Enabled))
        Dim rows = app.Control(Of ListView)("listViewMsgs")
        ' Sub-item 3 of each row holds the subject. It is read through app.Get.
        Return app.Get(Function() rows.Items.Cast(Of ListViewItem)().Select(Function(r) r.SubItems(3).Text).ToArray())
    End Function

    <Fact>
    Public Sub ImapDemo2_ListsAllOrNewOnly()
        Fill("imap2", Raw("First", "First body"), Raw("Second", "Second body"))
        Using app = Start(2, "secret")
            app.Do(Sub() app.Control(Of CheckBox)("checkBoxTrySecureAuth").Checked = True)
            ' seen collects each labelStatus text with an OffThread flag, and is read only under
            ' its lock.
            Dim seen = app.Record("labelStatus")
            Assert.Equal({"First", "Second"}, List(app))
            SyncLock seen
                Assert.DoesNotContain(seen, Function(s) s.OffThread)
                ' A progress text such as "Downloading message headers list, approx. 1 of 2
                ' received" is split on "approx. " and " received", leaving "1 of 2". The exact
                ' sequence therefore requires one update per message, in order.
                Assert.Equal({"1 of 2", "2 of 2"}, seen.Select(Function(s) s.Text).Where(Function(t) t.StartsWith("Downloading message headers")).
                    Select(Function(t) t.Split({"approx. ", " received"}, StringSplitOptions.None)(1)))
            End SyncLock
            Assert.Equal("Completed successfully", app.Text("labelStatus"))
            ' Third arrives after the first listing. New-only then lists only it, and a second
            ' new-only listing lists nothing and shows the box.
            Mailbox.Put("imap2", Raw("Third", "Third body"))
            app.Do(Sub() app.Control(Of CheckBox)("checkBoxNewOnly").Checked = True)
            Assert.Equal({"Third"}, List(app))
            Assert.Empty(List(app, "Inbox contains no new messages"))
        End Using
    End Sub

    ' Each envelope is reported while the fetch goes on, so an abort at the first one stops the listing.
    <Fact>
    Public Sub EnvelopesAreReportedAsTheyArrive()
        ' Forty messages keep the fetch running long enough for an abort at the first envelope to
        ' cut it short.
        Fill("imap2", Enumerable.Range(1, 40).Select(Function(i) Raw($"Message {i}", "body")).ToArray())
        Threading.SynchronizationContext.SetSynchronizationContext(Nothing)
        Dim imp As New MailBee.ImapMail.Imap()
        imp.Connect("localhost")
        imp.Login("imap2", "secret")
        imp.SelectFolder("Inbox")
        ' A UID search (True) over ALL; its string form is the UID set passed to
        ' DownloadEnvelopes.
        Dim uids = imp.Search(True, "ALL", Nothing).ToString()
        AddHandler imp.EnvelopeDownloaded, Sub() imp.Abort()
        ' The handler aborts on the first envelope. The call must then throw, which holds only if
        ' envelopes are reported during the fetch rather than after it.
        Assert.Throws(Of MailBee.MailBeeException)(Function() imp.DownloadEnvelopes(uids, True, MailBee.ImapMail.EnvelopeParts.All, 0))
    End Sub

    <Fact>
    Public Sub ImapDemo2_NewerFirstAndOpenMessage()
        Fill("imap2", Raw("Older", "Older body", "a.txt"), Raw("Newer", "Newer body"))
        Using app = Start(2, "secret")
            ' Newer-first reverses the listing order, as the next assertion checks.
            app.Do(Sub() app.Control(Of CheckBox)("checkBoxNewerFirst").Checked = True)
            Assert.Equal({"Newer", "Older"}, List(app))
            Dim rows = app.Control(Of ListView)("listViewMsgs")
            app.Do(Sub()
                       rows.Items(1).Selected = True
                       ' OnItemActivate is protected, so it is invoked by reflection; this acts
                       ' like a double click on the selected row, Older.
                       GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(rows, {EventArgs.Empty})
                   End Sub)
            Dim view = WinFormsDriver.WaitForForm(Function(f) f.Name = "FormViewMsg")
            Assert.Equal("Older", app.Text("textBoxSubject", view))
            Assert.Equal("Older body", app.Text("textBoxBody", view).Trim())
            Assert.Equal("a.txt; ", app.Text("textBoxAttachments", view))
            app.Click("buttonClose", view)
            ' Closing must hide the viewer; WaitUntil fails the test otherwise.
            WinFormsDriver.WaitUntil(Function() Not view.Visible)
        End Using
    End Sub
End Class
