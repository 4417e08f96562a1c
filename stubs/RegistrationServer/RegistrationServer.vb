' Stand-in for the registration server behind www.lanribex.example (a licence server, not to be had).
' It listens on port 80, the port that frmProtection.RequestWebpage names, answers every request with a
' <MESSAGE> that refuses the registration, never with a <CODE>, and closes the connection: it always
' refuses. Point www.lanribex.example at this machine (/etc/hosts) to reach it.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module RegistrationServer
    Sub Main()
        Dim listener As New TcpListener(IPAddress.Loopback, 80)
        listener.Start()
        Console.WriteLine("Registration server stand-in: listening on port 80")
        Do
            Using client As TcpClient = listener.AcceptTcpClient()
                Refuse(client.GetStream())
            End Using
        Loop
    End Sub

    Private Sub Refuse(ByVal stream As NetworkStream)
        Dim request As New StringBuilder
        Dim buffer(4095) As Byte
        Do
            Dim count As Integer = stream.Read(buffer, 0, buffer.Length)
            If count = 0 Then Exit Do
            request.Append(Encoding.ASCII.GetString(buffer, 0, count))
        Loop Until request.ToString().Contains(vbCrLf & vbCrLf)
        Console.WriteLine(request.ToString().Split(ControlChars.Cr)(0))

        Dim body As String = "<MESSAGE>Sorry, this registration is refused.</MESSAGE>"
        Dim response As String = "HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/html" & vbCrLf &
            "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf & body
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(response)
        stream.Write(bytes, 0, bytes.Length)
    End Sub
End Module
