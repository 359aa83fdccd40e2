Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

' Starts a WinForms program as it starts itself (its Shared Main, else Application.Run of its startup form) on an
' STA thread under the display in DISPLAY, and drives its forms from the test through Invoke.
Public Class WinFormsDriver
    Implements IDisposable

    Private Shared ReadOnly Timeout As TimeSpan = TimeSpan.FromSeconds(30)
    Private ReadOnly ui As Thread
    Public ReadOnly Form As Form

    ' startupForm: assembly-qualified name of the program's startup form, e.g. "FormMain, POP3Demo2".
    Public Sub New(startupForm As String)
        Dim type = System.Type.GetType(startupForm, True)
        Dim before = Application.OpenForms.Cast(Of Form)().ToList()
        Dim main = type.GetMethod("Main", BindingFlags.Public Or BindingFlags.Static, Nothing, System.Type.EmptyTypes, Nothing)
        ui = New Thread(Sub()
                            PostToThisThread()
                            If main IsNot Nothing Then
                                main.Invoke(Nothing, Nothing)
                            Else
                                Application.Run(CType(Activator.CreateInstance(type), Form))
                            End If
                        End Sub)
        ui.SetApartmentState(ApartmentState.STA)
        ui.IsBackground = True
        ui.Start()
        Form = WaitForForm(Function(f) type.IsInstanceOfType(f) AndAlso f.IsHandleCreated AndAlso Not before.Contains(f))
    End Sub

    ' Mono's WinForms synchronization context posts through one control, made on the first thread that used that
    ' context; each program here runs on a thread of its own, so the control is made anew on this one.
    Private Shared Sub PostToThisThread()
        Dim parking As New Control()
        parking.CreateControl()
        GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", BindingFlags.NonPublic Or BindingFlags.Static).SetValue(Nothing, parking)
    End Sub

    ' Runs action on the thread that owns form (the main form by default), under that thread's own
    ' synchronization context, as from its message loop: the test thread's context does not flow along.
    Public Sub [Do](action As Action, Optional form As Form = Nothing)
        Dim target = If(form, Me.Form)
        Using ExecutionContext.SuppressFlow()
            target.Invoke(action)
        End Using
    End Sub

    Public Function [Get](Of T)(getter As Func(Of T), Optional form As Form = Nothing) As T
        Dim target = If(form, Me.Form)
        Using ExecutionContext.SuppressFlow()
            Return CType(target.Invoke(getter), T)
        End Using
    End Function

    ' The control named name on form (the main form by default); touch it only inside Do or Get.
    Public Function Control(Of T As Control)(name As String, Optional form As Form = Nothing) As T
        Return CType(If(form, Me.Form).Controls.Find(name, True).Single(), T)
    End Function

    Public Function Text(name As String, Optional form As Form = Nothing) As String
        Dim c = Control(Of Control)(name, form)
        Return [Get](Function() c.Text, form)
    End Function

    ' The texts that the control named name takes from now on, each with whether it was set off the form's thread;
    ' read it inside SyncLock.
    Public Function Record(name As String) As List(Of (Text As String, OffThread As Boolean))
        Dim c = Control(Of Control)(name)
        Dim seen As New List(Of (Text As String, OffThread As Boolean))
        [Do](Sub() AddHandler c.TextChanged, Sub()
                                                 SyncLock seen
                                                     seen.Add((c.Text, c.InvokeRequired))
                                                 End SyncLock
                                             End Sub)
        Return seen
    End Function

    ' Clicks without waiting for the handler, which may open a modal box.
    Public Sub Click(name As String, Optional form As Form = Nothing)
        Dim b = Control(Of Button)(name, form)
        Using ExecutionContext.SuppressFlow()
            b.BeginInvoke(New Action(AddressOf b.PerformClick))
        End Using
    End Sub

    Public Sub SetText(name As String, value As String, Optional form As Form = Nothing)
        Dim c = Control(Of Control)(name, form)
        [Do](Sub() c.Text = value, form)
    End Sub

    ' Waits for an open, shown form that matches.
    Public Shared Function WaitForForm(match As Func(Of Form, Boolean)) As Form
        Dim found As Form = Nothing
        WaitUntil(Function()
                      found = Application.OpenForms.Cast(Of Form)().ToList().FirstOrDefault(Function(f) f.Visible AndAlso match(f))
                      Return found IsNot Nothing
                  End Function)
        Return found
    End Function

    ' Waits for a message box, closes it, waits for its modal loop to end and returns its text.
    Public Shared Function AnswerMessageBox() As String
        Dim box = WaitForForm(Function(f) f.GetType().FullName = "System.Windows.Forms.MessageBox+MessageBoxForm")
        Dim message = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        box.Invoke(New Action(AddressOf box.Close))
        ' The box's modal loop may still run what the test sends next (a click re-entering the handler) until it ends.
        WaitUntil(Function() Not box.Modal)
        Return message
    End Function

    Public Shared Sub WaitUntil(condition As Func(Of Boolean))
        Dim deadline = Date.Now + Timeout
        Do Until condition()
            If Date.Now > deadline Then Throw New TimeoutException("condition not met in time")
            Thread.Sleep(100)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Form.IsHandleCreated Then Form.BeginInvoke(New Action(AddressOf Form.Close))
        ' Under Mono, Application.Run may not return when the form closes just as a message box's modal loop ends.
        Dim deadline = Date.Now + Timeout
        Do Until ui.Join(100) OrElse Form.IsDisposed OrElse Date.Now > deadline
        Loop
    End Sub
End Class

' Test classes that drive forms join this collection, so that no two programs' forms run at once.
<Xunit.CollectionDefinition("WinForms", DisableParallelization:=True)>
Public Class WinFormsCollection
End Class
