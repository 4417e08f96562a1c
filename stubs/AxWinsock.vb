' Stand-in for AxMSWinsockLib.AxWinsock, the Winsock ActiveX control (no COM here): the members that
' frmProtection and its designer use, doing real TCP through System.Net.Sockets. Its events are raised
' on the thread that owns the control (the form's).
Imports System.ComponentModel
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms

Namespace AxMSWinsockLib
    ''' <summary>
    ''' The real control's DataArrival arguments carry bytesTotal, the count of bytes waiting. These
    ''' carry nothing, so a handler learns the amount only from what GetData hands over.
    ''' </summary>
    Public Class DMSWinsockControlEvents_DataArrivalEvent
        Inherits EventArgs
    End Class

    ''' <summary>
    ''' Only the description is carried here. The real control's error arguments also give number,
    ''' scode, source and cancelDisplay.
    ''' </summary>
    Public Class DMSWinsockControlEvents_ErrorEvent
        Inherits EventArgs
        Public description As String
        Public Sub New(ByVal description As String)
            Me.description = description
        End Sub
    End Class

    Public Class AxWinsock
        Inherits Control
        Implements ISupportInitialize

        ' Winsock's StateConstants: sckClosed, sckConnecting, sckConnected, sckClosing, sckError.
        Private Const sckClosed As Short = 0, sckConnecting As Short = 6, sckConnected As Short = 7, sckClosing As Short = 8, sckError As Short = 9

        Private client As TcpClient
        Private received As New StringBuilder
        Private ReadOnly latin1 As Encoding = Encoding.GetEncoding(28591)

        Public Event CloseEvent(ByVal sender As Object, ByVal e As EventArgs)
        Public Event ConnectEvent(ByVal sender As Object, ByVal e As EventArgs)
        Public Event DataArrival(ByVal sender As Object, ByVal e As DMSWinsockControlEvents_DataArrivalEvent)
        Public Event [Error](ByVal sender As Object, ByVal e As DMSWinsockControlEvents_ErrorEvent)

        Public Property OcxState As AxHost.State
        Public Property RemoteHost As String
        Public Property RemotePort As Integer
        Public Property CtlState As Short

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' Any open connection is closed first. The real control instead raises an error when
        ''' Connect is called in any state but closed.
        ''' </summary>
        Public Sub Connect()
            Close()
            If Not IsHandleCreated Then CreateHandle() ' BeginInvoke raises the events through it
            Dim connection As New TcpClient
            client = connection
            CtlState = sckConnecting
            Dim worker As New Thread(Sub() Receive(connection))
            worker.IsBackground = True
            worker.Start()
        End Sub

        Private Sub Receive(ByVal connection As TcpClient)
            Try
                connection.Connect(RemoteHost, RemotePort)
                OnOwnerThread(Sub()
                                  CtlState = sckConnected
                                  RaiseEvent ConnectEvent(Me, EventArgs.Empty)
                              End Sub)
                Dim buffer(4095) As Byte
                Dim count As Integer = connection.GetStream().Read(buffer, 0, buffer.Length)
                While count > 0
                    Dim text As String = latin1.GetString(buffer, 0, count)
                    OnOwnerThread(Sub()
                                      received.Append(text)
                                      RaiseEvent DataArrival(Me, New DMSWinsockControlEvents_DataArrivalEvent)
                                  End Sub)
                    count = connection.GetStream().Read(buffer, 0, buffer.Length)
                End While
                OnOwnerThread(Sub()
                                  CtlState = sckClosing
                                  RaiseEvent CloseEvent(Me, EventArgs.Empty)
                              End Sub)
            Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is IO.IOException
                If client IsNot connection Then Return
                OnOwnerThread(Sub()
                                  CtlState = sckError
                                  RaiseEvent [Error](Me, New DMSWinsockControlEvents_ErrorEvent(ex.Message))
                              End Sub)
            Catch ex As ObjectDisposedException
                ' Closed by Close while connecting or reading.
            End Try
        End Sub

        Private Sub OnOwnerThread(ByVal action As MethodInvoker)
            If Not IsDisposed Then BeginInvoke(action)
        End Sub

        Public Sub SendData(ByVal data As Object)
            Dim bytes() As Byte = latin1.GetBytes(CStr(data))
            client.GetStream().Write(bytes, 0, bytes.Length)
        End Sub

        ' Hands over what has arrived since the last call.
        Public Sub GetData(ByRef data As Object)
            data = received.ToString()
            received.Clear()
        End Sub

        Public Shadows Sub Close()
            If client IsNot Nothing Then client.Close()
            client = Nothing
            received.Clear()
            CtlState = sckClosed
        End Sub
    End Class
End Namespace
