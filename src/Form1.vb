' Turns a detected tempo from live audio input into a running MIDI clock or tap signal. Form1_Load
' fills the input and MIDI combo boxes, and the start button runs this chain:
' initializeSoundEngine, then startProcessing, then the effects on slot 0 are enabled, then
' midiOutInitialize. Timer1 then polls the detected BPM on each tick, shows it with a level
' reading, and retunes the MIDI clock interval. Teardown runs in the reverse order: MIDI,
' processing, then the engine. The Boolean flags guard each stage, so calling a teardown step
' twice does nothing.
Imports System.Runtime.InteropServices

Imports Project1.fmod_dsp_effect
Imports Project1.modWaveIn

Friend Class Form1
	<System.Diagnostics.DebuggerNonUserCode()> _
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
    '******************************************* declarations ************************************

    Dim soundEngineInitialized As Boolean
    ''' <summary>
    ''' Holds the combo text of the open device; its "ASIO" or "waveIn" prefix later chooses the
    ''' teardown call and whether the BPM correction applies.
    ''' </summary>
    Dim soundEngineDriver As String
    ''' <summary>
    ''' Kept as "first/second" text because asioSetChannels splits it on "/".
    ''' </summary>
    Dim soundEngineChannel As String = "0/1"
    Dim soundEngineProcessing As Boolean

    Dim midiOutDevice As String
    Dim midiOutHandle As Integer
    Dim midiOutInitialized As Boolean
    ''' <summary>
    ''' While False, midiOutUpdate sends clock bytes rather than tap notes.
    ''' </summary>
    Dim midiOutSendTapInsteadOfClock As Boolean = False

    ''' <summary>
    ''' Start point for the 30 minute limit checked in Timer1_Tick.
    ''' </summary>
    Dim programStartTime As Date


    '******************************************* program entry point *****************************
    <STAThread()> _
    Public Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

    '******************************************* form events *************************************
    Private Sub Form1_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        'close midi output
        midiOutDestroy()
        ' MIDI is shut first so the clock stops before the engine goes away.
        stopProcessing()
        closeSoundEngine()
    End Sub
    Private Sub Form1_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        '********************************* Copy Protection *********************************************
        Protection.Protection_Product = "lanriBex bpmToMidi"
        programStartTime = Date.Now
        Call Protection.Protection_BETA()
        Call Protection.Protection_REGCODE()
        '********************************* Copy Protection *********************************************

        'enumerate input and midi devices
        enumerateDevices()
    End Sub

    '******************************************* enumerate sound devices *************************
    Private Sub enumerateDevices()
        'enumerate asio drivers
        Dim arrDriverNames(0) As String
        ' asioEnumDrivers leaves slot 0 empty, so this loop starts at 1.
        asioEnumDrivers(arrDriverNames)
        cmbInputDevice.Items.Clear()
        For x As Long = 1 To UBound(arrDriverNames)
            cmbInputDevice.Items.Add("ASIO - " & arrDriverNames(x))
        Next
        'enumerate wave in devices
        Dim devCaps As WAVEINCAPS
        For x As Long = 0 To waveInGetNumDevs() - 1
            ' Every element of szpName is appended, without stopping at a terminator.
            Call waveInGetDevCaps(x, devCaps, Marshal.SizeOf(devCaps))
            Dim strName As String = ""
            For y As Long = 0 To UBound(devCaps.szpName)
                strName = strName & devCaps.szpName(y)
            Next
            ' The "waveIn - " prefix is nine characters, so initializeSoundEngine reads the id
            ' from character 10: "waveIn - 3 Mic" gives "3 " and so 3, "waveIn - 12 Mic" gives 12.
            cmbInputDevice.Items.Add("waveIn - " & x & " " & strName)
        Next

        'enumerate midi out devices
        cmbMidiOutputDevice.Items.Clear()
        Dim mocp As MidiOutCaps
        For x As Long = 0 To midiOutGetNumDevs() - 1
            Call midiOutGetDevCaps(x, mocp, Marshal.SizeOf(mocp))
            ' The "index - name" form is what midiOutInitialize parses back into a device id.
            Dim strName As String = x & " - " & New String(System.Text.Encoding.UTF8.GetChars(mocp.name))
            cmbMidiOutputDevice.Items.Add(strName)
        Next
    End Sub
    ''' <summary>
    ''' Queries drivers with ids 0, 1, 2 and so on until getAsioDriverName stops returning 1, adding
    ''' one array slot per driver after the empty slot 0.
    ''' </summary>
    Sub asioEnumDrivers(ByRef driverNames() As String)
        ReDim driverNames(0)
        ' Has 33 bytes (0 to 32), while the copy loop below reads at most 32 of them.
        Dim strName(32) As Byte
        Dim d As Long = 0
        Dim y As Long
        While getAsioDriverName(d, strName(0)) = 1
            ReDim Preserve driverNames(UBound(driverNames) + 1)
            Dim cDriverName As String = ""
            y = 0
            Do
                ' A zero byte ends the name; each nonzero byte becomes one character through Chr.
                If strName(y) > 0 Then
                    cDriverName = cDriverName & Chr(strName(y))
                Else
                    Exit Do
                End If
                y = y + 1
            Loop While y <= 31
            driverNames(UBound(driverNames)) = cDriverName
            d = d + 1
        End While
    End Sub

    '******************************************* initialize sound engine *************************
    Sub initializeSoundEngine(ByVal driverName As String)
        ' Reinitializing always closes the previous engine, which also stops processing.
        If soundEngineInitialized Then closeSoundEngine()
        If IsLeft(driverName, "ASIO") Then
            'asio
            Dim x As Integer
            ' Substring(7) drops the "ASIO - " label added in enumerateDevices. The ANSI copy is
            ' freed as soon as dsp_asio_create returns.
            Dim driverNamePtr As IntPtr = Marshal.StringToHGlobalAnsi(driverName.Substring(7))
            Dim ioRes As Integer = dsp_asio_create(driverNamePtr)
            Marshal.FreeHGlobal(driverNamePtr)
            If ioRes <> 0 Then
                Call MsgBox("Failed to initialize ASIO driver (Error code: " & ioRes & ")", MsgBoxStyle.Exclamation, "Failed to initialize ASIO Driver")
            Else
                'handle input devices
                cmbInputChannel.Items.Clear()
                ' Inputs are offered in pairs: 4 channels give "0/1" and "2/3".
                For x = 0 To dsp_asio_getASIOParameter(ASIOPARAM.ASIO_INPUTCHANNELS) - 1 Step 2
                    cmbInputChannel.Items.Add(x & "/" & CStr(x + 1))
                Next
                ' Brings back the previous pair. When the text matches an item, this can select it
                ' and so raise SelectedIndexChanged, which applies the channels.
                cmbInputChannel.Text = soundEngineChannel
                soundEngineDriver = driverName
                soundEngineInitialized = True
            End If
        ElseIf IsLeft(driverName, "waveIn") Then
            'wavein
            Dim deviceId As Integer = Val(Mid(driverName, 10, 2))
            dsp_wave_CreateInput(0, deviceId, 1)
            soundEngineDriver = driverName
            soundEngineInitialized = True
        End If
    End Sub

    Sub asioSetChannels()
        ' "2/3" is split into 2 and 3, which become the first two arguments below.
        Dim strChannels() As String = soundEngineChannel.Split("/"c)
        'set asio channels
        dsp_asio_setChannels(CInt(strChannels(0)), CInt(strChannels(1)), 0, 1, 0, 1, 0, 1, 0, 1, 0, 1)
    End Sub


    '******************************************* close sound engine *****************************
    Sub closeSoundEngine()
        ' Returns at once when nothing is open, so the close paths can all call it.
        If soundEngineInitialized = False Then Exit Sub
        'stop processing if processing
        If soundEngineProcessing Then stopProcessing()
        'close sound engine
        If IsLeft(soundEngineDriver, "ASIO") Then
            ' Which destroy call runs depends on the prefix stored when the engine was opened.
            dsp_asio_destroy()
        ElseIf IsLeft(soundEngineDriver, "waveIn") Then
            dsp_wave_DestroyInput(0)
        End If
        soundEngineInitialized = False
    End Sub

    '******************************************* left string *************************************
    Public Function IsLeft(ByVal str As String, ByVal prefix As String) As Boolean
        ' Returns False when prefix is longer than str; the comparison ignores case.
        If prefix.Length > str.Length Then Exit Function
        ' Both strings are lowered, so "asio - x" matches "ASIO".
        If str.ToLower.StartsWith(prefix.ToLower) Then Return True Else Return False
    End Function

    Private Sub cmbInputChannel_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbInputChannel.SelectedIndexChanged
        soundEngineChannel = cmbInputChannel.Text
        asioSetChannels()
    End Sub

    '******************************************* start and stop processing *************************
    Sub startProcessing()
        ' Needs an open engine and restarts the player if one is already running.
        If soundEngineInitialized = False Then Exit Sub
        'stop first if processing
        If soundEngineProcessing Then stopProcessing()


        'Mute all outputs
        dsp_asio_setVolumes(0, 0, 0, 0)
        dsp_asio_setVolumes(1, 0, 0, 0)
        dsp_asio_setVolumes(2, 0, 0, 0)
        dsp_asio_initPlayer(0, 0, -1, 60)
        dsp_asio_setVolumes(0, 0, 0, 0)
        dsp_asio_setVolumes(1, 0, 0, 0)
        dsp_asio_setVolumes(2, 0, 0, 0)

        soundEngineProcessing = True
    End Sub
    ''' <summary>
    ''' Closes and then destroys player slot 0, the reverse of startProcessing.
    ''' </summary>
    Sub stopProcessing()
        If soundEngineProcessing = False Then Exit Sub
        dsp_asio_closePlayer(0, 1)
        dsp_asio_destroyPlayer(0)
        soundEngineProcessing = False
    End Sub

    Private Sub btnStartProcessing_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStartProcessing.Click
        'initialize sound engine
        initializeSoundEngine(cmbInputDevice.Text)
        ' A failed driver open leaves the flag False and the buttons unchanged.
        If soundEngineInitialized = False Then Exit Sub

        'start processing
        startProcessing()

        'enable effects
        If soundEngineProcessing Then
            ' The timer later reads the BPM and statistical effects on this slot.
            dsp_setEffectState(0, enEFFECT.EFFECT_FFT, 1)
            dsp_setEffectState(0, enEFFECT.EFFECT_BPMDETECTION, 1)
            dsp_setEffectState(0, enEFFECT.EFFECT_STATISTICAL, 1)

            btnStartProcessing.Enabled = False
            btnStopProcessing.Enabled = True

            '******************************************* initialize midi out 
            midiOutInitialize()
        End If
    End Sub

    Private Sub btnStopProcessing_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStopProcessing.Click
        ' Same teardown order as when the form closes.
        midiOutDestroy()
        stopProcessing()
        closeSoundEngine()
        btnStopProcessing.Enabled = False
        btnStartProcessing.Enabled = True
    End Sub

    '******************************************* update UI timer *********************************
    Private Sub Timer1_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles Timer1.Tick
        If soundEngineProcessing Then
            ' The BPM is read fresh on every tick. Nothing is smoothed here.
            Dim fBPM As Double = dsp_getParameter(0, enEFFECT.EFFECT_BPMDETECTION, bpmDetectParam.BPM_FOUNDBPM, 0)
            'apply correction factor for asio 
            If IsLeft(soundEngineDriver, "ASIO") Then
                ' Scaled by the ASIO sample rate over 44100: a reading of 120 at 48000 becomes 120
                ' × 48000 / 44100 ≈ 130.6.
                fBPM = fBPM * dsp_asio_getSampleRate() / 44100.0
            End If

            lblBPM.Text = Format(fBPM, "000.0") & " BPM"
            ' A reading of 32768 divided by 655.37 shows as "50.0%".
            lblVU.Text = Format(dsp_getParameter(0, enEFFECT.EFFECT_STATISTICAL, enSTATISTICALPARAM.CURRENTL, 0) / 655.37, "00.0") & "%"

            '**************************************** update midi 
            midiOutUpdate(fBPM)
        End If


        '********************************* Copy Protection *********************************************
        If Protection.Protection_SharewareMode = True Then
            Dim nowd, startd As Date
            Dim ts, ShTime As TimeSpan
            startd = programStartTime
            nowd = Date.Now
            ts = nowd.Subtract(startd)
            ShTime = New TimeSpan(0, 30, 0)
            ' Fires once more than 30 minutes have passed since Form1_Load. The timer is stopped
            ' first so the message box is not shown again, and End then stops the program.
            If ts.CompareTo(ShTime) > 0 Then 'this code fires when 30 minutes have passed
                Timer1.Enabled = False
                MessageBox.Show("Shareware time is up, please register")
                End
            End If
        End If
        '********************************* Copy Protection *********************************************
    End Sub

    '******************************************* midiOut control  ********************************
    Sub midiOutInitialize()
        ' Any open port is closed before the combo's current device is opened.
        If midiOutInitialized Then midiOutDestroy()

        'open midi out
        midiOutDevice = cmbMidiOutputDevice.Text
        ' Items are built as "index - name", so the first two characters hold the device index; "3
        ' - Port" gives 3, "12 - Port" gives 12. A shorter text gives what it holds, an empty one 0.
        Dim devId As Integer = Val(Mid(midiOutDevice, 1, 2))
        ' midiOutOpen returns 0 on success and writes the handle into midiOutHandle.
        If midiOutOpen(midiOutHandle, devId, 0, 0, 0) = 0 Then
            'start sending midi clock signal
            midiClock_Start(0.002, midiOutHandle)
            midiOutInitialized = True
        Else
            Call MsgBox("An Error Occured trying to open midi device " & midiOutDevice, MsgBoxStyle.Exclamation, "Failed to initialize MIDI device")
        End If
    End Sub
    ''' <summary>
    ''' Stops the clock before closing the handle it sends on.
    ''' </summary>
    Sub midiOutDestroy()
        If midiOutInitialized = False Then Exit Sub

        'stop midi clock signal
        midiClock_Stop()
        'stop midi output
        midiOutClose(midiOutHandle)

        midiOutInitialized = False
    End Sub
    ''' <summary>
    ''' Intervals are in milliseconds. At 120 BPM, tap mode gives 1000 / 2 = 500 ms and clock mode
    ''' gives 1000 / 48 ≈ 20.8 ms. A BPM of 0 gives an infinite interval, because this is Double
    ''' division.
    ''' </summary>
    Sub midiOutUpdate(ByVal bpm As Double)
        If midiOutInitialized = False Then Exit Sub
        If midiOutSendTapInsteadOfClock Then
            'send midi tap on every bpm
            midiClock_SetInterval(1000.0 / (bpm / 60.0))
            ' A packed short message: status 0x91 (note on, channel 2), note 0x01, velocity 0x7F.
            midiClock_SetMessage(&H7F0191)
        Else
            'send midi clock 24 tps
            midiClock_SetInterval(1000.0 / (bpm * 24.0 / 60.0))
            ' 0xF8 is the MIDI timing clock byte, sent 24 times per beat.
            midiClock_SetMessage(&HF8)
        End If
    End Sub

    ''' <summary>
    ''' Changing the device stops a running session and opens the new engine, but processing waits
    ''' for the start button.
    ''' </summary>
    Private Sub cmbInputDevice_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbInputDevice.SelectedIndexChanged
        'initialize sound engine
        If soundEngineProcessing Then btnStopProcessing_Click(btnStopProcessing, EventArgs.Empty)
        initializeSoundEngine(cmbInputDevice.Text)
    End Sub
End Class
