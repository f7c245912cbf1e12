Imports System.Threading

''' <summary>
''' The UI thread that the forms run on, as in their host: it runs the Windows Forms message loop,
''' so the forms' timers tick, and the tests act on the forms through it.
''' </summary>
Module UI

    Private ReadOnly invoker As Control = StartThread()

    Private Function StartThread() As Control
        ' System.Drawing opens and closes an X connection as it starts, and Xvfb may reset the
        ' connection that Windows Forms opens right after it: so System.Drawing starts first.
        Using New Bitmap(1, 1)
        End Using
        Thread.Sleep(200)
        Dim created As Control = Nothing
        Dim ready As New ManualResetEventSlim()
        Dim messageLoop As New Thread(
            Sub()
                Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
                created = New Control()
                created.CreateControl()
                Dim handle As IntPtr = created.Handle
                ready.Set()
                Application.Run()
            End Sub)
        messageLoop.IsBackground = True
        messageLoop.Start()
        ready.Wait()
        Return created
    End Function

    Public Function Run(Of T)(ByVal action As Func(Of T)) As T
        Return CType(invoker.Invoke(action), T)
    End Function

    Public Sub Run(ByVal action As Action)
        invoker.Invoke(action)
    End Sub

    ''' <summary>Starts the action on the UI thread without waiting for it, as a click that opens a message box.</summary>
    Public Sub Post(ByVal action As Action)
        invoker.BeginInvoke(action)
    End Sub

    ''' <summary>Lets the UI thread run until the condition holds there; false when it still fails after the timeout.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal milliseconds As Integer = 5000) As Boolean
        Dim watch As Stopwatch = Stopwatch.StartNew()
        Do Until Run(condition)
            If watch.ElapsedMilliseconds > milliseconds Then Return False
            Thread.Sleep(50)
        Loop
        Return True
    End Function

    ''' <summary>Answers the open message box with OK; false when none opened.</summary>
    Public Function AnswerMessageBox() As Boolean
        Dim box As Form = Nothing
        WaitFor(Function()
                    box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Modal)
                    Return box IsNot Nothing
                End Function)
        If box Is Nothing Then Return False
        Run(Sub() box.Close())
        Return True
    End Function

    ''' <summary>A control of the form, by its name.</summary>
    Public Function Find(Of T As Control)(ByVal form As Form, ByVal name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function
End Module
