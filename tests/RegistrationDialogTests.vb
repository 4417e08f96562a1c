Imports System.Net.Sockets
Imports Project1

' The registration dialog as Protection_REGCODE opens it at the start.
Public Class RegistrationDialogTests
    ''' <summary>
    ''' A code of this dashed shape is sent to the registration server rather than checked on the
    ''' spot, as the last two tests show.
    ''' </summary>
    Private Const WebId As String = "ABCD-EFGH-IJKL-MNOP"
    Private ReadOnly registry As String = Ui.NewFolder()

    Public Sub New()
        Environment.SetEnvironmentVariable("STUB_REGISTRY", registry)
        Protection.Protection_Product = "lanriBex bpmToMidi"
    End Sub

    ''' <summary>
    ''' Whether OK was still enabled right after its click.
    ''' AWebIdIsSentToTheRegistrationServerWhichRefusesIt reads it to see that the button is
    ''' disabled while the request runs.
    ''' </summary>
    Private okAfterClick As Boolean

    ' Enters the e-mail and code and presses OK, once the dialog is open and has shown that many messages.
    Private Sub EnterCode(ByVal code As String, Optional ByVal afterMessages As Integer = 0)
        ' The message count ties each attempt to the one before. The second entry waits until the
        ' first refusal has been shown and closed by Ui, with the dialog still open.
        Ui.Later(Function() Ui.Dialog().Visible AndAlso Ui.Messages.Count = afterMessages,
                 Sub()
                     Ui.Dialog().Text1.Text = "someone@example.org"
                     Ui.Dialog().Text2.Text = code
                     Ui.Dialog().Command1.PerformClick()
                     ' Read straight after PerformClick, so it reflects the state while the
                     ' request is still pending.
                     okAfterClick = Ui.Dialog().Command1.Enabled
                 End Sub)
    End Sub

    <Fact>
    Public Sub RegisterLaterStartsSharewareMode()
        Ui.Run(Sub()
                   Dim title As String = Nothing, version As String = Nothing
                   ' Steps are queued before Protection_REGCODE runs, because it shows the dialog
                   ' modally and returns only after Register Later. The queue is first in, first
                   ' out, so the title is read before the dialog closes.
                   Ui.Later(Function() Ui.Dialog().Visible, Sub()
                                                                title = Ui.Dialog().Text
                                                                version = Ui.Dialog().Text3.Text
                                                            End Sub)
                   Ui.RegisterLater()
                   ' Cleared so that the True asserted later can only come from Register Later.
                   Protection.Protection_SharewareMode = False

                   Assert.False(Protection.Protection_REGCODE())

                   Assert.Equal("lanriBex bpmToMidi Registration code", title)
                   Assert.Equal("0.71", version)
                   Assert.True(Protection.Protection_SharewareMode)
                   Assert.StartsWith("Don't forget to register!", Assert.Single(Ui.Messages))
               End Sub)
        ' Read after Ui.Run has ended. The date is stored as year/month/day with slashes.
        Dim startUseDate As String = RegKeys.GetKeyValue(RegKeys.HKEY_LOCAL_MACHINE, "Software\lanriBex bpmToMidi", "StartUseDate")
        Assert.Equal(Format(Now, "yyyy/MM/dd"), startUseDate)
    End Sub

    <Fact>
    Public Sub AnEmptyOrWrongLengthCodeIsNotValidatedAndTheDialogStays()
        Ui.Run(Sub()
                   EnterCode("")
                   EnterCode("ABCDEFGHIJ", 1)
                   ' Register Later waits for both refusals, so its reminder is the third message.
                   Ui.RegisterLater(Function() Ui.Messages.Count = 2)
                   Protection.Protection_REGCODE()

                   Assert.Equal(3, Ui.Messages.Count)
                   Assert.StartsWith("Sorry, your registration code could not be validated!", Ui.Messages(0))
                   Assert.StartsWith("Sorry, your registration code could not be validated!", Ui.Messages(1))
                   Assert.StartsWith("Don't forget to register!", Ui.Messages(2))
               End Sub)
    End Sub

    <Fact>
    Public Sub AWebIdIsSentToTheRegistrationServerWhichRefusesIt()
        Dim server As Process = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "RegistrationServer.exe") & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Try
            Assert.True(Ui.WaitFor(AddressOf ServerListens, 20), "the registration server stand-in does not answer at www.lanribex.example:80")
            Ui.Run(Sub()
                       EnterCode(WebId)
                       ' Waits until OK is enabled again, which means the request is over.
                       Ui.RegisterLater(Function() Ui.Dialog().Command1.Enabled)
                       Protection.Protection_REGCODE()

                       Assert.False(okAfterClick)
                       Assert.Equal(2, Ui.Messages.Count)
                       Assert.StartsWith("Sorry, this registration is refused", Ui.Messages(0))
                       Assert.StartsWith("Don't forget to register!", Ui.Messages(1))
                   End Sub)
        Finally
            ' Killed in Finally so that port 80 is freed for the next test even when an assertion
            ' fails.
            server.Kill()
        End Try
        ' The request line is read after the kill. The version is sent as 71 for "0.71", and the
        ' space in the product name as "+".
        Assert.Contains("/register/automatic.php?email=someone@example.org&code=" & WebId & "&version=71&product=lanriBex+bpmToMidi", server.StandardOutput.ReadToEnd())
    End Sub

    <Fact>
    Public Sub AWebIdWithNoServerListeningGivesTheConnectionError()
        ' This test needs nothing listening, so the connection fails.
        Assert.False(ServerListens())
        Ui.Run(Sub()
                   EnterCode(WebId)
                   ' Register Later waits for the connection error, so that message comes first.
                   Ui.RegisterLater(Function() Ui.Messages.Count = 1)
                   Protection.Protection_REGCODE()

                   Assert.StartsWith("An error occured trying to connect to the lanriBex registration page", Ui.Messages(0))
               End Sub)
    End Sub

    Private Shared Function ServerListens() As Boolean
        Try
            ' A completed connect means a listener is there. Both a refused connection and a name
            ' that does not resolve raise SocketException, giving False.
            Using client As New TcpClient("www.lanribex.example", 80)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function
End Class
