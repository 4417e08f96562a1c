Imports System.Reflection
Imports System.Runtime.ExceptionServices
Imports System.Threading
Imports Project1

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs a test on a thread of its own with a message loop, as the program runs, and plays the person in
' front of it: each message box's text is kept and the box closed, and queued steps act on the open
' windows in turn.
Friend Module Ui
    Friend Messages As New List(Of String)
    Private ReadOnly steps As New Queue(Of KeyValuePair(Of Func(Of Boolean), Action))
    Private deadline As Date
    Private invoker As Control

    Friend Sub Run(ByVal body As Action)
        Messages.Clear()
        steps.Clear()
        deadline = Date.Now.AddSeconds(90)
        Dim failure As ExceptionDispatchInfo = Nothing
        Dim thread As New Thread(Sub()
                                     invoker = New Control()
                                     invoker.CreateControl()
                                     Dim person As New System.Windows.Forms.Timer With {.Interval = 100}
                                     AddHandler person.Tick, AddressOf Act
                                     person.Start()
                                     Try
                                         body()
                                     Catch ex As Exception
                                         failure = ExceptionDispatchInfo.Capture(ex)
                                     Finally
                                         person.Stop()
                                         CloseAll()
                                     End Try
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.Start()
        thread.Join()
        If failure IsNot Nothing Then failure.Throw()
        Assert.True(steps.Count = 0, "a step's condition never held")
    End Sub

    ' Once condition holds, action is done (from within whatever modal loop is running then).
    Friend Sub Later(ByVal condition As Func(Of Boolean), ByVal action As Action)
        steps.Enqueue(New KeyValuePair(Of Func(Of Boolean), Action)(condition, action))
    End Sub

    Private Sub Act(ByVal sender As Object, ByVal e As EventArgs)
        For Each window As Form In Application.OpenForms.Cast(Of Form).ToList()
            Dim text As FieldInfo = window.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            If text IsNot Nothing Then
                Messages.Add(CStr(text.GetValue(window)))
                window.Close()
            End If
        Next
        If steps.Count > 0 AndAlso steps.Peek().Key.Invoke() Then
            ' Done from the message loop, not within this tick, so that the timer goes on ticking in
            ' the modal loops that the action opens.
            invoker.BeginInvoke(steps.Dequeue().Value)
        ElseIf steps.Count > 0 AndAlso Date.Now > deadline Then
            CloseAll()
        End If
    End Sub

    Private Sub CloseAll()
        For Each window As Form In Application.OpenForms.Cast(Of Form).ToList()
            window.Close()
        Next
    End Sub

    ' Pumps the message loop until condition holds or the time is up; answers whether it holds.
    Friend Function WaitFor(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not condition() AndAlso Date.Now < deadline
            Application.DoEvents()
            Thread.Sleep(10)
        End While
        Return condition()
    End Function

    Friend Function Dialog() As frmProtection
        Return Project1.My.MyProject.Forms.frmProtection
    End Function

    ' The registration dialog's Register Later, once the dialog is open and condition holds.
    Friend Sub RegisterLater(Optional ByVal condition As Func(Of Boolean) = Nothing)
        Later(Function() Dialog().Visible AndAlso (condition Is Nothing OrElse condition()), Sub() Dialog().Command3.PerformClick())
    End Sub

    ' Starts the main window as Form1.Main does, passing the registration dialog with Register Later.
    Friend Function MainWindow() As Form1
        RegisterLater()
        Dim window As Form1 = Project1.My.MyProject.Forms.Form1
        window.Show()
        Assert.True(WaitFor(Function() window.Visible, 10))
        Return window
    End Function

    ' A new empty folder, as a fresh registry or a place for test files.
    Friend Function NewFolder() As String
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "tests-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(folder)
        Return folder
    End Function
End Module
