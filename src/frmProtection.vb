Option Strict Off
Option Explicit On

''' <summary>
''' Runs the registration dialog that decides whether the program starts registered or in shareware
''' mode. Command1_Click checks the entered code by length: a 30-character code goes to
''' Protection_CheckRegistrationCode together with the e-mail, and a 19-character ID is first sent
''' over the Winsock control as an HTTP GET. The request runs through RequestWebpage, then
''' ConnectEvent, then DataArrival. When a full CODE tag arrives, DataArrival stores the entered ID
''' and e-mail, puts the returned code in Text2 and calls Command1_Click again. AllowedToExit must
''' be set before Me.Close, because FormClosing cancels closes whose reason is None until then.
''' </summary>
Friend Class frmProtection
	Inherits System.Windows.Forms.Form
    '**************************************
    'Windows API/Global Variable Declarations
    '**************************************
    Const CR As String = vbCrLf

    ''' <summary>
    ''' The request line "GET path", built by RequestWebpage and read by ConnectEvent once the
    ''' socket connects.
    ''' </summary>
    Dim cmd As String
    Dim action As String
    ''' <summary>
    ''' The HTTP response gathered across DataArrival calls. ConnectEvent clears it before each
    ''' request is sent.
    ''' </summary>
    Dim log As String

    ''' <summary>
    ''' Lets FormClosing allow a close with reason None. Every path that calls Me.Close sets it
    ''' first.
    ''' </summary>
    Dim AllowedToExit As Boolean
    Private Sub Command1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command1.Click
        ' Trim the code if there are still spaces
        Text2.Text = Trim(Text2.Text)

        ' Is it our validation code ?
        If Len(Text2.Text) = 30 Then
            ' The Tag marks a code as locally acceptable. DataArrival also sets it before calling
            ' this handler again.
            Text2.Tag = "OK"
        Else
            ' It could be a web registration : send the ID to our webserver to obtain the primary key then
            If Len(Text2.Text) = 19 Then
                ' The 19-character ID is sent with the e-mail, the minor version and the product
                ' name. The reply is handled later in DataArrival, so the handler ends here.
                Call RequestWebpage("http://www.lanribex.example/register/automatic.php?email=" & Me.Text1.Text & "&code=" & Me.Text2.Text & "&version=" & My.Application.Info.Version.Minor & "&product=" & Protection_Product, "getregistration")
                ' Stops repeat submissions while the request is pending. Winsock1_CloseEvent turns
                ' the button back on.
                Me.Command1.Enabled = False
                Exit Sub
            Else
                Protection.Wait(1)

                MsgBox("Sorry, your registration code could not be validated!" & CR & "Make sure you entered the correct code!", MsgBoxStyle.Exclamation, "Error")
                Exit Sub
            End If
        End If

        Label5.Text = "Validating registration code..."

        Call Wait(3)

        ' Shareware mode stays set unless the registration check below succeeds and clears it at
        ' 67.
        Protection_SharewareMode = True

        ' Is there an e-mail and a registration code ?
        If Text1.Text = "" And Text2.Text = "" Then
            Label5.Text = "Waiting to launch shareware mode..."
            Call Wait(2)
            MsgBox("Don't forget to register!" & CR & "The program will now be started in shareware mode", MsgBoxStyle.Information)
            ' Launch in shareware mode
            Protection_SharewareMode = True
            AllowedToExit = True
            Me.Close()
            Exit Sub
        End If

        ' The user is not registered
        If Text2.Tag <> "OK" Then
            ' End terminates the whole application, not just this form.
            MsgBox("Sorry, your registration code could not be validated!" & CR & "Make sure you entered the correct code!", MsgBoxStyle.Exclamation, "Error")
            End
        End If

        ' Registration
        If Not Protection_CheckRegistrationCode(Text2.Text, Text1.Text) Then
            MsgBox("Sorry, your registration code could not be validated!" & CR & "Make sure you entered the correct code!", MsgBoxStyle.Exclamation, "Error")
            End
        Else
            Protection_SharewareMode = False
        End If
        ' Reached only after a successful check, so the form closes with shareware mode off.
        AllowedToExit = True
        Me.Close()
    End Sub

    Private Sub Command2_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command2.Click
        ' End quits the application. The flag only matters if FormClosing runs during shutdown.
        AllowedToExit = True
        End
    End Sub

    Private Sub Command3_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Command3.Click
        Label5.Text = "Waiting to launch shareware mode..."
        Call Wait(2)
        MsgBox("Don't forget to register!" & CR & "The program will now be started in shareware mode", MsgBoxStyle.Information)
        ' Launch in shareware mode
        Protection_SharewareMode = True
        AllowedToExit = True
        Me.Close()
    End Sub

    Private Sub frmProtection_Activated(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Me.Activated
        If Text1.Text <> "" And Text2.Text <> "" And Me.Visible = True Then
            ' Submits without a click when both fields are already filled and the form is visible.
            Command1_Click(Command1, New System.EventArgs())
        End If
    End Sub

    Private Sub frmProtection_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        If Protection_Product = "" Then Protection_Product = "lanriBex"


        ' Shows the version as Major.Minor; for example, version 3.2 displays as "3.2".
        Text3.Text = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor
        Me.Text = Protection_Product & " Registration code"
        Label1.Text = "Thank you for downloading " & Protection_Product
        Label7.Text = Protection_Product
        ' Short names get " version" appended. The default name has eight characters, so it gets
        ' no suffix.
        If Len(Protection_Product) <= 7 Then Label7.Text = Label7.Text & " version"
    End Sub
    Private Sub frmProtection_FormClosing(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        ' Only closes with reason None are blocked, and only until AllowedToExit is set. Other
        ' reasons pass through unchanged.
        If UnloadMode = System.Windows.Forms.CloseReason.None Then
            If AllowedToExit = False Then
                Cancel = True
            End If
        End If
        eventArgs.Cancel = Cancel
    End Sub

    Private Sub Label6_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label6.Click
        ' Launch the web page
        Process.Start(Label6.Text)
    End Sub

    ''' <summary>
    ''' Splits the URL into host and path, then opens port 80. The GET itself is sent from
    ''' ConnectEvent. The action argument is kept in the field of the same name.
    ''' </summary>
    Sub RequestWebpage(ByVal url As String, ByVal strAction As String)
        action = strAction
        Dim myUrl As String = url

        If Microsoft.VisualBasic.Left(myUrl, 7) = "http://" Then myUrl = Mid(myUrl, 8)

        Dim website As String
        url = myUrl
        'get the website
        website = Mid(myUrl, 1, InStr(1, myUrl, "/") - 1)
        url = Mid(url, InStr(1, url, "/"))

        ' From here on, runtime errors in this sub are ignored.
        On Error Resume Next

        ' An open or busy socket is closed first so that Connect can be called again.
        If Winsock1.CtlState <> 0 Then Winsock1.Close()
        Winsock1.RemoteHost = website
        Winsock1.RemotePort = 80

        'prepare a combined request
        cmd = "GET " & Replace(url, " ", "+")

        Me.Label5.Text = "Connecting..."
        Winsock1.Connect()
    End Sub
    Private Sub Label8_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Label8.Click
        Process.Start("http://www.lanribex.example/index.php?sub_selected=sub_register.php&sub_title=Register")
    End Sub
    Private Sub Winsock1_CloseEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Winsock1.CloseEvent
        ' Re-enables the register button that was disabled while the web request was pending.
        Me.Command1.Enabled = True
    End Sub

    Private Sub Winsock1_ConnectEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Winsock1.ConnectEvent
        'prepare our request string here
        Dim request As String
        ' Builds an HTTP/1.1 request. It must end with an empty line, or the server keeps waiting
        ' for more headers.
        request = cmd & " HTTP/1.1" & vbCrLf
        request = request & "Accept: */*" & vbCrLf
        request = request & "Accept-Language: en-us" & vbCrLf
        request = request & "Accept-Encoding: gzip, deflate" & vbCrLf
        request = request & "User-Agent: Mozilla/4.0 (compatible; MSIE 6.0; Windows NT 5.1)" & vbCrLf
        request = request & "Host: www.lanribex.example" & vbCrLf
        request = request & "Connection: Keep-Alive" & vbCrLf
        request = request & vbCrLf '<- the blank line is very important
        request = request & vbCrLf
        ' Resets the gathered response so that tags from an earlier reply are not found again.
        log = ""
        Winsock1.SendData(request)
        Me.Label5.Text = "Requesting data..."
    End Sub

    Private Sub Winsock1_DataArrival(ByVal eventSender As System.Object, ByVal eventArgs As AxMSWinsockLib.DMSWinsockControlEvents_DataArrivalEvent) Handles Winsock1.DataArrival
        'dim the data variable, its 4096 bytes big
        'this buffer is never filled completely, because the webserver
        'cuts the data into smaller pieces and sends it seperatly
        'recieving all code can take quite some time, due to small data "pieces"
        'to avoid long code, i do not sort the data in this sub

        Dim data As New String(CChar(" "), 4096)
        Dim s As Integer
        Dim e As Integer

        ' This local variable shadows the form-level field, which keeps the value set by
        ' RequestWebpage.
        Dim action As String

        'read data from the stack
        Winsock1.GetData(data)

        'put the recieved data in the log
        'beware, if you log large webpages, this will cause extreme high memory usage
        log = log & data

        'recieve message if any
        s = InStr(1, log, "<MESSAGE>")
        If s > 0 Then
            e = InStr(s, log, "</MESSAGE>")
            If e > 0 Then
                ' Skips the 9-character opening tag. Example: with s=1 and e=15, Mid(log, 10, 5)
                ' returns the 5 characters between the tags.
                MsgBox(Mid(log, s + 9, e - s - 9))
            End If
        End If
        
        s = InStr(1, log, "<CODE>")
        If s > 0 Then
            e = InStr(s, log, "</CODE>")
            If e > 0 Then


                action = "Software\lanriBex"

                ' Update the primary key's value
                Call UpdateKey(&H80000002, action, "RegistrationCode", Me.Text2.Text)
                Call UpdateKey(&H80000002, action, "EMail", Me.Text1.Text)

                ' ready!
                Text2.Text = Mid(log, s + 6, e - s - 6)
                Text2.Tag = "OK"
                Command1_Click(Command1, New System.EventArgs())
            End If
        End If
    End Sub

    Private Sub Winsock1_Error(ByVal eventSender As System.Object, ByVal eventArgs As AxMSWinsockLib.DMSWinsockControlEvents_ErrorEvent) Handles Winsock1.Error
        ' Shows the socket error description. No retry is made, and the register button stays as
        ' it is.
        MsgBox("An error occured trying to connect to the lanriBex registration page : " & vbCrLf & eventArgs.description & vbCrLf & "Please try again later, make an internet connection first, or go to http://www.lanribex.example/register")
    End Sub

    Private Sub Label2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label2.Click

    End Sub
End Class
