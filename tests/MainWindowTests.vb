Imports System.Globalization
Imports Project1

' The main window's work on click tracks that the stand-in devices play, behind the
' registration dialog (passed with Register Later).
Public Class MainWindowTests
    Private ReadOnly folder As String = Ui.NewFolder()
    Private ReadOnly midiOut As String = IO.Path.Combine(folder, "midi.txt")

    Public Sub New()
        ' Set in the constructor, before any window is created, so everything the test starts sees
        ' this test's folder; MidiLines reads midi.txt from there.
        Environment.SetEnvironmentVariable("STUB_REGISTRY", folder)
        Environment.SetEnvironmentVariable("STUB_MIDI_OUT", midiOut)
    End Sub

    ' A 16-bit WAV file of clicks at bpm on the given channels, silence on the others, for STUB_AUDIO_IN.
    Private Sub PlayClickTrack(ByVal bpm As Double, ByVal rate As Integer, ByVal channels As Integer, ByVal clickChannels() As Integer)
        Dim path As String = IO.Path.Combine(folder, "clicks.wav")
        ' Twenty seconds of audio. At 44100 Hz that is 882000 frames.
        Dim frames As Integer = rate * 20
        Using wav As New IO.BinaryWriter(IO.File.Create(path))
            ' The RIFF size is the data bytes plus 36, the header bytes after that field (4 for
            ' "WAVE", 24 for the fmt chunk, 8 for the data chunk header). Each character array is
            ' written one byte per character, and each Integer as 4 little-endian bytes.
            wav.Write("RIFF".ToCharArray()) : wav.Write(36 + frames * channels * 2) : wav.Write("WAVEfmt ".ToCharArray())
            ' fmt chunk: size 16, format 1 (PCM), channel count, sample rate, then bytes per
            ' second, for example 44100 × 2 × 2 = 176400 for stereo.
            wav.Write(16) : wav.Write(CShort(1)) : wav.Write(CShort(channels)) : wav.Write(rate) : wav.Write(rate * channels * 2)
            ' Block align is 2 bytes per channel, 4 for stereo. It is followed by 16 bits per
            ' sample and the data chunk's byte count.
            wav.Write(CShort(channels * 2)) : wav.Write(CShort(16)) : wav.Write("data".ToCharArray()) : wav.Write(frames * channels * 2)
            ' Frames per beat: at 44100 Hz and 120 bpm, 44100 × 60 / 120 = 22050, which is half a
            ' second. The value is a Double, so tempos that don't divide the rate still work.
            Dim period As Double = rate * 60 / bpm
            For frame As Integer = 0 To frames - 1
                Dim sinceClick As Double = frame Mod period
                Dim value As Short = 0
                ' Each click is a 1 kHz sine burst lasting 30 ms (1323 frames at 44100 Hz). Its
                ' peak is 20000, and it falls by a factor of e every 10 ms, so the value always
                ' fits a Short.
                If sinceClick < rate * 0.03 Then value = CShort(20000 * Math.Sin(2 * Math.PI * 1000 * frame / rate) * Math.Exp(-sinceClick / (rate * 0.01)))
                For channel As Integer = 0 To channels - 1
                    ' Samples are interleaved frame by frame. With 4 channels and clickChannels
                    ' {2, 3}, only the second pair hears the clicks.
                    wav.Write(If(clickChannels.Contains(channel), value, CShort(0)))
                Next
            Next
        End Using
        ' Set only after the Using block has closed the file, so the header and data are complete
        ' when anything reads it.
        Environment.SetEnvironmentVariable("STUB_AUDIO_IN", path)
    End Sub

    Private Shared Function Shown(ByVal label As Label, ByVal unit As String) As Double
        ' For example "120.0 BPM" minus " BPM" gives 120.0. The text is parsed in the current
        ' culture.
        Return Double.Parse(label.Text.Replace(unit, ""), CultureInfo.CurrentCulture)
    End Function

    Private Function MidiLines() As String()
        ' No file yet means nothing has been sent, so the result is empty rather than an
        ' exception.
        Return If(IO.File.Exists(midiOut), IO.File.ReadAllLines(midiOut), New String() {})
    End Function

    ' The mean time between the clock messages sent over the last seconds, in milliseconds.
    Private Function ClockInterval(ByVal seconds As Integer) As Double
        ' Each line is a millisecond timestamp followed by a space and the MIDI status byte in
        ' hex.
        Dim lines() As String = MidiLines()
        Dim times = lines.Select(Function(line) Long.Parse(line.Split(" "c)(0))).ToArray()
        ' Keeps only the messages within the last seconds × 1000 ms before the newest one.
        Dim recent = times.Where(Function(time) time >= times.Last() - seconds * 1000).ToArray()
        ' Every line must be F8, the MIDI timing clock, not just the recent ones.
        Assert.All(lines, Sub(line) Assert.EndsWith(" F8", line))
        ' Mean gap = span / (count − 1). At 120 BPM and 24 clocks per quarter note the expected
        ' gap is 60000 / 2880 ≈ 20.83 ms.
        Return (recent.Last() - recent.First()) / (recent.Length - 1)
    End Function

    Private Shared Sub AssertShowsTheTempo(ByVal main As Form1, ByVal bpm As Double)
        ' Polls for up to 20 s until the label is within 1 %, for example 118.8 to 121.2 for 120.
        ' On failure the label text is reported.
        Assert.True(Ui.WaitFor(Function() Math.Abs(Shown(main.lblBPM, " BPM") - bpm) < bpm * 0.01, 20), main.lblBPM.Text)
    End Sub

    Private Sub AssertNothingMoreIsSent()
        Dim sent As Integer = MidiLines().Length
        ' A condition that never holds makes WaitFor pump messages for the full second, which
        ' gives any late clock time to arrive.
        Ui.WaitFor(Function() False, 1)
        Assert.Equal(sent, MidiLines().Length)
    End Sub

    <Fact>
    Public Sub WaveInShowsTheTempoAndTheLevelAndSendsTheClockUntilStopped()
        PlayClickTrack(120, 44100, 2, {0, 1})
        Ui.Run(Sub()
                   Dim main As Form1 = Ui.MainWindow()
                   Dim names = Function(box As ComboBox) box.Items.Cast(Of String).Select(Function(item) item.TrimEnd(ChrW(0)))
                   ' Items are compared with any trailing NUL characters removed.
                   Assert.Equal({"ASIO - Stand-in ASIO", "waveIn - 0 Stand-in Wave In Device"}, names(main.cmbInputDevice))
                   Assert.Equal({"0 - Stand-in MIDI Out"}, names(main.cmbMidiOutputDevice))

                   main.cmbInputDevice.SelectedIndex = 1
                   main.cmbMidiOutputDevice.SelectedIndex = 0
                   main.btnStartProcessing.PerformClick()
                   Assert.False(main.btnStartProcessing.Enabled)
                   Assert.True(main.btnStopProcessing.Enabled)

                   AssertShowsTheTempo(main, 120)
                   Assert.InRange(Shown(main.lblVU, "%"), 5, 100)
                   ' Waits 3 s so the clock has settled. It is then compared with the tempo
                   ' actually shown, not the nominal 120, within ±3 %: at 120.0 that is about
                   ' 20.21 to 21.46 ms.
                   Ui.WaitFor(Function() False, 3)
                   Dim bpm As Double = Shown(main.lblBPM, " BPM")
                   Assert.InRange(ClockInterval(2), 60000 / (bpm * 24) * 0.97, 60000 / (bpm * 24) * 1.03)

                   main.btnStopProcessing.PerformClick()
                   AssertNothingMoreIsSent()
                   Assert.True(main.btnStartProcessing.Enabled)
                   Assert.False(main.btnStopProcessing.Enabled)
               End Sub)
    End Sub

    <Fact>
    Public Sub AsioFindsTheTempoOnTheChosenChannelPairAtItsRateAndClosingTheWindowEndsTheClock()
        ' Four channels at 48 kHz with clicks only on channels 2 and 3, so the pair "0/1" hears
        ' silence.
        PlayClickTrack(120, 48000, 4, {2, 3})
        Ui.Run(Sub()
                   Dim main As Form1 = Ui.MainWindow()
                   main.cmbInputDevice.SelectedIndex = 0
                   Assert.Equal({"0/1", "2/3"}, main.cmbInputChannel.Items.Cast(Of String))
                   main.cmbMidiOutputDevice.SelectedIndex = 0
                   main.btnStartProcessing.PerformClick()

                   Ui.WaitFor(Function() False, 6)
                   ' Before the pair is switched, six seconds of silence must leave the label at
                   ' zero and send no clock.
                   Assert.Equal("000.0 BPM", main.lblBPM.Text)
                   Assert.Empty(MidiLines())

                   main.cmbInputChannel.SelectedIndex = 1
                   AssertShowsTheTempo(main, 120)
                   ' Waits up to 3 s for the first clock; the next assertion is what checks that
                   ' it came.
                   Ui.WaitFor(Function() MidiLines().Length > 0, 3)

                   Assert.NotEmpty(MidiLines())
                   ' Closing the window, not the stop button, has to end the clock.
                   main.Close()
                   AssertNothingMoreIsSent()
               End Sub)
    End Sub

    <Fact>
    Public Sub AnAsioDriverOrMidiOutputThatFailsToOpenIsReported()
        Ui.Run(Sub()
                   Dim main As Form1 = Ui.MainWindow()
                   main.initializeSoundEngine("ASIO - Missing Driver")
                   ' With no MIDI output chosen, the first one opens and there is nothing to report.
                   main.midiOutInitialize()
                   main.cmbMidiOutputDevice.Text = "7 - Missing Port"
                   main.midiOutInitialize()

                   ' The messages must appear in this order: the register reminder left by
                   ' Register Later at start-up, then the ASIO failure, then the MIDI failure.
                   ' Only the text before each message's first carriage return is compared.
                   Assert.Equal({"Don't forget to register!", "Failed to initialize ASIO driver (Error code: -1000)", "An Error Occured trying to open midi device 7 - Missing Port"},
                                Ui.Messages.Select(Function(message) message.Split(ControlChars.Cr)(0)))
               End Sub)
    End Sub
End Class
