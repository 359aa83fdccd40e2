Imports System.IO

' The test users' mailboxes of tests/mailservers (which must be started).
Public Module Mailbox
    ''' <summary>
    ''' Root of the mail servers' state: the users' Maildirs sit under mail/&lt;user&gt;/Maildir,
    ''' Doveadm passes the config file below it with -c, and WebApp bind-mounts the resolv.conf kept
    ''' here.
    ''' </summary>
    Public Const State As String = "/tmp/mailbee-mail"

    Public Sub Clear(user As String)
        ' Expunges every message in the user's INBOX. A non-zero exit surfaces as
        ' InvalidOperationException from Doveadm.
        Doveadm(Nothing, "expunge", "-u", user, "mailbox", "INBOX", "all")
    End Sub

    Public Sub Put(user As String, raw As String)
        ' The raw message is written to the tool's standard input, and save stores it in the
        ' user's INBOX.
        Doveadm(raw, "save", "-u", user)
    End Sub

    ' A message from Ann, with a text/plain attachment when one is named.
    Public Function Raw(subject As String, body As String, Optional attachment As String = Nothing,
                        Optional type As String = "text/plain", Optional attached As String = "hello") As String
        ' Lines end with LF only. The header block stops before Content-Type so that each branch
        ' below supplies its own.
        Dim text = $"From: Ann <ann@example.test>{vbLf}To: reader@example.test{vbLf}Subject: {subject}{vbLf}MIME-Version: 1.0{vbLf}"
        ' Without an attachment the body is the single part, in the given type.
        If attachment Is Nothing Then Return text & $"Content-Type: {type}{vbLf}{vbLf}{body}{vbLf}"
        ' With an attachment the boundary is "b": the first part is the body in the given type,
        ' and the second is a text/plain part named attachment whose content is attached. The
        ' default "hello" is 5 bytes, which is why the web tests expect "a.txt [5 bytes]".
        Return text & $"Content-Type: multipart/mixed; boundary=b{vbLf}{vbLf}--b{vbLf}Content-Type: {type}{vbLf}{vbLf}{body}{vbLf}" &
            $"--b{vbLf}Content-Type: text/plain{vbLf}Content-Disposition: attachment; filename={attachment}{vbLf}{vbLf}{attached}{vbLf}--b--{vbLf}"
    End Function

    ' Empties the user's inbox and saves the messages into it.
    Public Sub Fill(user As String, ParamArray messages As String())
        ' Clearing first lets WaitFor's count and the tests' assertions see only these messages.
        Clear(user)
        For Each message In messages
            Put(user, message)
        Next
    End Sub

    ' Raw texts of the messages in the user's inbox once there are at least count of them, oldest first.
    Public Function WaitFor(user As String, Optional count As Integer = 1) As List(Of String)
        ' Reads the delivered files straight from disk; a Maildir keeps unread messages in new and
        ' seen ones in cur, so both are scanned.
        Dim dir = Path.Combine(State, "mail", user, "Maildir")
        Dim deadline = Date.Now.AddSeconds(20)
        Do
            ' Missing subfolders are skipped rather than failing. Ordering by last write time
            ' gives the oldest message first.
            Dim files = {"new", "cur"}.Select(Function(d) Path.Combine(dir, d)).Where(AddressOf Directory.Exists) _
                .SelectMany(AddressOf Directory.GetFiles).OrderBy(Function(f) File.GetLastWriteTimeUtc(f)).ToList()
            If files.Count >= count Then Return files.Select(AddressOf File.ReadAllText).ToList()
            ' After about 20 seconds, polled every 200 ms, the error reports progress, e.g.
            ' "smime2 got 0 of 1 messages".
            If Date.Now > deadline Then Throw New TimeoutException($"{user} got {files.Count} of {count} messages")
            Threading.Thread.Sleep(200)
        Loop
    End Function

    ''' <summary>
    ''' Arguments are joined with spaces and not quoted, so no argument may contain a space.
    ''' </summary>
    Private Sub Doveadm(input As String, ParamArray args As String())
        Dim info As New ProcessStartInfo("doveadm", $"-c {State}/dovecot/dovecot.conf " & String.Join(" ", args)) With {
            .UseShellExecute = False, .RedirectStandardInput = True}
        Using p = Process.Start(info)
            If input IsNot Nothing Then p.StandardInput.Write(input)
            ' Standard input is closed in every case, so a command that reads it sees the end
            ' instead of waiting.
            p.StandardInput.Close()
            p.WaitForExit()
            If p.ExitCode <> 0 Then Throw New InvalidOperationException("doveadm " & String.Join(" ", args) & " failed")
        End Using
    End Sub
End Module
