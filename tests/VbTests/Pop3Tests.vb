Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' POP3 Demo 2 (002), POP3 Demo 1 for the web (005) and for Windows (007) against tests/mailservers, which must be started.
<Collection("WinForms")>
Public Class Pop3Tests
    ''' <summary>
    ''' Set for each test instance, before Start or Download reaches any demo.
    ''' </summary>
    Public Sub New()
        MailBee.License.LiftedForTests = True
    End Sub

    ' POP3 Demo 1 for Windows (007) or POP3 Demo 2 (002) with user pop1.
    Private Shared Function Start(program As String, password As String) As WinFormsDriver
        Dim app As New WinFormsDriver("FormMain, " & program)
        ' POP3Demo2 names its user box textBoxPop3User, while POP3Demo1Win names it
        ' textBoxPop3UserName; both sign in as pop1.
        app.SetText(If(program = "POP3Demo2", "textBoxPop3User", "textBoxPop3UserName"), "pop1")
        app.SetText("textBoxPop3Password", password)
        Return app
    End Function

    <Fact>
    Public Sub Pop3Demo1Win_ShowsNewestMessage()
        ' Only the newer message has a.txt, so each checked field shows that the newest message
        ' was chosen.
        Fill("pop1", Raw("Older", "old"), Raw("Newer", "new body", "a.txt"))
        Using app = Start("POP3Demo1Win", "secret")
            app.Click("buttonLastMessage")
            WinFormsDriver.WaitUntil(Function() app.Text("textBoxSubject") <> "")
            Assert.Equal("""Ann"" <ann@example.test>", app.Text("textBoxFrom"))
            Assert.Equal("Newer", app.Text("textBoxSubject"))
            Assert.Equal("new body", app.Text("textBoxBody").Trim())
            Assert.Equal("a.txt; ", app.Text("textBoxAttachments"))
        End Using
    End Sub

    <Fact>
    Public Sub Pop3Demo1Win_WrongPasswordThenEmptyMailbox()
        ' Emptied so the retry with the right password ends at the empty-mailbox box.
        Fill("pop1")
        Using app = Start("POP3Demo1Win", "wrong")
            app.Click("buttonLastMessage")
            Assert.Contains("Authentication failed", WinFormsDriver.AnswerMessageBox())
            app.SetText("textBoxPop3Password", "secret")
            app.Click("buttonLastMessage")
            Assert.Equal("Mailbox is empty", WinFormsDriver.AnswerMessageBox())
        End Using
    End Sub

    ''' <summary>
    ''' The GET fills Html, so Post sends the page's own hidden fields along with the account pop2
    ''' and the given password.
    ''' </summary>
    Private Shared Function Download(web As WebApp, password As String) As String
        web.Get("Default.aspx")
        Return web.Post("Default.aspx", New Dictionary(Of String, String) From {
            {"TextBox_ServerName", "localhost"}, {"TextBox_AccountName", "pop2"}, {"TextBox_AccountPassword", password}},
            "Button_DownloadMail")
    End Function

    <Fact>
    Public Sub Pop3Demo1Web_ShowsNewestMessageAsHtml()
        ' The subject "Q&A" tests header encoding. The body tests that http and ftp URLs become
        ' links, and a.txt holds "hello", 5 bytes.
        Fill("pop2", Raw("Older", "old"), Raw("Q&A", "See http://example.test/page or ftp://ftp.example.test/pub/file.txt", "a.txt"))
        Using web As New WebApp("005_POP3Demo1/src")
            Dim html = Download(web, "secret")
            Assert.Contains("From: &quot;Ann&quot; &lt;ann@example.test&gt;<br>", html)
            Assert.Contains("Subject: Q&amp;A<br>", html)
            Assert.Contains("See <a href=""http://example.test/page"">http://example.test/page</a>", html)
            Assert.Contains("<a href=""ftp://ftp.example.test/pub/file.txt"">", html)
            Assert.Contains("a.txt [5 bytes]", html)
            ' The same WebApp, with its cookies, is reused. The HTML body must keep its safe
            ' markup and lose its script.
            Fill("pop2", Raw("Page", "<p>Safe <b>part</b><script>alert(1)</script></p>", type:="text/html"))
            html = Download(web, "secret")
            Assert.Contains("<p>Safe <b>part</b></p>", html)
            Assert.DoesNotContain("alert(1)", html)
        End Using
    End Sub

    <Fact>
    Public Sub Pop3Demo1Web_EmptyMailboxThenWrongPassword()
        Fill("pop2")
        Using web As New WebApp("005_POP3Demo1/src")
            ' The empty mailbox is checked first, then a wrong password, each through a fresh GET
            ' and POST.
            Assert.Contains("<font color=""red"">Mailbox is empty</font>", Download(web, "secret"))
            Assert.Contains("Authentication failed", Download(web, "wrong"))
        End Using
    End Sub

    Private Shared Function Rows(app As WinFormsDriver, list As ListView) As String()
        ' Each row becomes its subject followed by its StateImageIndex. For example, "Two0" shows
        ' image 0 (attachment) and "One-1" shows none.
        WinFormsDriver.WaitUntil(Function() app.Text("labelStatus") = "Completed successfully")
        Return app.Get(Function() list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(3).Text & i.StateImageIndex).ToArray())
    End Function

    ' Activates a row as a double click does and returns the viewer's subject, body and attachments, closing it.
    Private Shared Function Open(app As WinFormsDriver, list As ListView, row As Integer) As String()
        app.Do(Sub()
                   ' The selection is cleared first, so the activated row is the only one
                   ' selected.
                   list.SelectedItems.Clear()
                   list.Items(row).Selected = True
               End Sub)
        ' Posted with BeginInvoke, so this thread does not wait for the activation and can look
        ' for the viewer at once.
        list.BeginInvoke(New Action(Sub() GetType(ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {EventArgs.Empty})))
        Dim view = WinFormsDriver.WaitForForm(Function(f) f.GetType().Name = "FormViewMsg")
        Dim shown = {"textBoxSubject", "textBoxBody", "textBoxAttachments"}.Select(Function(n) app.Text(n, view).Trim()).ToArray()
        ' The viewer is closed on its own thread through Invoke.
        view.Invoke(New Action(AddressOf view.Close))
        Return shown
    End Function

    <Fact>
    Public Sub Pop3Demo2_ListsAndOpensMessages()
        ' Three messages: plain text, plain text with an attachment, and HTML.
        Fill("pop1", Raw("One", "first"), Raw("Two", "second", "a.txt"), Raw("Three", "<p>html</p>", type:="text/html"))
        Using app = Start("POP3Demo2", "secret")
            Dim list = app.Control(Of ListView)("listViewMsgs")
            app.Click("buttonGetMailList")
            ' Oldest first by default, and only Two shows state image 0.
            Assert.Equal({"One-1", "Two0", "Three-1"}, Rows(app, list))
            ' The state image list holds exactly one image.
            Assert.Equal(1, app.Get(Function() list.StateImageList.Images.Count))
            app.Do(Sub() app.Control(Of CheckBox)("checkBoxNewerFirst").Checked = True)
            app.Click("buttonGetMailList")
            Assert.Equal({"Three-1", "Two0", "One-1"}, Rows(app, list))
            Assert.Equal({"Two", "second", "a.txt;"}, Open(app, list, 1))
            ' Waits until the list is enabled again before the next row is activated.
            WinFormsDriver.WaitUntil(Function() app.Get(Function() list.Enabled))
            ' The HTML body is shown as its text "html", and no attachment gives "".
            Assert.Equal({"Three", "html", ""}, Open(app, list, 0))
        End Using
    End Sub

    <Fact>
    Public Sub Pop3Demo2_OpensALargeMessageShowingRisingByteCountsFromTheFormsThread()
        ' The attachment is 52000 lines of 76 "x" joined by LF: 52000 × 76 + 51999 = 4,003,999
        ' characters, so its download spans many progress updates.
        Fill("pop1", Raw("Big", "See the file.", "big.txt", attached:=String.Join(vbLf, Enumerable.Repeat(New String("x"c, 76), 52000))))
        Using app = Start("POP3Demo2", "secret")
            Dim list = app.Control(Of ListView)("listViewMsgs")
            Dim seen = app.Record("labelStatus")
            app.Click("buttonGetMailList")
            Assert.Equal({"Big0"}, Rows(app, list))
            Assert.Equal({"Big", "See the file.", "big.txt;"}, Open(app, list, 0))
            WinFormsDriver.WaitUntil(Function() app.Text("labelStatus") = "Completed successfully")
            SyncLock seen
                Assert.DoesNotContain(seen, Function(s) s.OffThread)
                ' The single header-progress text must have been recorded on the form's thread
                ' (False).
                Assert.Contains(("Downloading message headers list, approx. 1 of 1 received", False), seen)
                ' Pulls byte counts from texts containing "approx. <n> bytes".
                Dim bytes = seen.Select(Function(s) Text.RegularExpressions.Regex.Match(s.Text, "approx\. (\d+) bytes")).
                    Where(Function(m) m.Success).Select(Function(m) Integer.Parse(m.Groups(1).Value)).ToList()
                ' More than one count is required, and the counts must be in non-decreasing order.
                Assert.True(bytes.Count > 1)
                Assert.Equal(bytes.OrderBy(Function(b) b), bytes)
            End SyncLock
        End Using
    End Sub

    <Fact>
    Public Sub Pop3Demo2_EmptyInbox()
        Fill("pop1")
        Using app = Start("POP3Demo2", "secret")
            app.Click("buttonGetMailList")
            ' The box is answered before the status text is awaited.
            Assert.Equal("Inbox contains no messages", WinFormsDriver.AnswerMessageBox())
            WinFormsDriver.WaitUntil(Function() app.Text("labelStatus") = "Completed successfully")
        End Using
    End Sub
End Class
