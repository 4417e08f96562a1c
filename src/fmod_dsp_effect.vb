' Declares the managed bindings for a native audio effect library and for the Windows multimedia
' MIDI output calls. It also defines the Integer-valued enums that serve as effect, parameter,
' format and player selectors. The generic calls such as dsp_getParameter and
' dsp_asio_setPlayerParameter take these selectors as Integer, so each member's position fixes the
' number the native side receives. StringPtr and the Memory class build zero-terminated UTF-16
' buffers in LocalAlloc memory for calls that take a raw string pointer; each StringPtr holds its
' buffer until Free.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
''' <summary>
''' Members of a Module are implicitly Shared and reachable anywhere in the project without
''' qualification, so every declaration below is called by name alone.
''' </summary>
Module fmod_dsp_effect

    ''' <summary>
    ''' Members without an initializer number from 0 in declaration order, so EFFECT_STATISTICAL is
    ''' 0, EFFECT_EQUALIZER is 6 and EFFECT_REVERSER is 18. Inserting or reordering a member shifts
    ''' every later value that the native calls receive.
    ''' </summary>
    Public Enum enEFFECT
        EFFECT_STATISTICAL
        EFFECT_FFT
        EFFECT_BPMDETECTION
        EFFECT_COMPRESSOR
        EFFECT_LIMITER
        EFFECT_FINALSCRATCH
        EFFECT_EQUALIZER
        EFFECT_TEMPOCONTROL
        EFFECT_ECHO
        EFFECT_FLANGER
        EFFECT_CLIPPING
        EFFECT_STEREOEFFECTS
        EFFECT_GAPPER
        EFFECT_REVERB
        EFFECT_DCFILTER
        EFFECT_FILTER
        EFFECT_LOOP
        EFFECT_VOICEREMOVER
        EFFECT_REVERSER
        ''' <summary>
        ''' The explicit 100 keeps this selector fixed however many built-in effects precede it; a
        ''' member added after it would become 101.
        ''' </summary>
        EFFECT_VSTEFFECT = 100
    End Enum
    ''' <summary>
    ''' Implicit values 0 to 6, so RESETMAXIMUM is passed as 6.
    ''' </summary>
    Public Enum enSTATISTICALPARAM
        CLIPPINGPRCNT
        MAXIMUM
        MAXIMUMORIG
        CURRENTL
        CURRENTR
        STAT_OFFSET
        RESETMAXIMUM
    End Enum
    Public Enum enTEMPOCONTROLPARAM
        TEMPO_TEMPO
    End Enum
    Public Enum enSTEREOEFFECTSPARAM
        STEREOFX_VOICEREMOVALSTRENGTH
    End Enum

    ''' <summary>
    ''' Fixed at 100, well above the 0-based indices of the other parameter enums, so it cannot
    ''' collide with them.
    ''' </summary>
    Public Enum enGENERICFILTER
        GENERICFILTER_POSITION = 100
    End Enum

    ''' <summary>
    ''' Implicit values 0 to 7 in this order; ECHO_STEREOOFFSET is 7.
    ''' </summary>
    Public Enum enADVECHOPARAM
        ECHO_PLAYREVERSED
        ECHO_LENGTH
        ECHO_AMOUNT
        ECHO_SOURCEAMOUNT
        ECHO_LOWPASSFREQUENCY
        ECHO_HIGHPASSFREQUENCY
        ECHO_BUFFERLOCKED
        ECHO_STEREOOFFSET
    End Enum

    Public Enum FLANGERPARAM
        FLANGER_LENGTH
        FLANGER_STRENGTH
        FLANGER_AUTOMATIC
        FLANGER_FREQUENCY
        FLANGER_STEREOOFFSET
        FLANGER_MODE
        FLANGER_HIGHPASSFREQUENCY
        FLANGER_SOUND
    End Enum

    Public Enum GAPPERPARAM
        GAP_LENGTH
        GAP_STRENGTH
        GAP_POSITION
        GAP_SHAPE
        GAP_STEREOOFFSET
    End Enum

    Public Enum enAGCPARAM
        AGC_AMPLIFICATION
        AGC_PANNING
        AGC_PANL
        AGC_PANR
        AGC_COMP_THRESHOLD
        AGC_COMP_RATIO
        AGC_COMP_ATTACK
        AGC_COMP_RELEASE
        AGC_LIMIT_FORCENOCLIP
        AGC_LIMIT_ENABLE
    End Enum
    Public Enum enFILTERPARAM
        FILTER_FREQUENCY
        FILTER_SAMPLERATE
        FILTER_SLOPE
        FILTER_BANDWIDTH
        FILTER_TYPE
        FILTER_GAIN
        FILTER_CURGAIN
    End Enum
    ''' <summary>
    ''' Twenty-six members numbered 0 to 25, so FS_LOWERCPUUSE is 25; the position of each member is
    ''' the index the native side receives.
    ''' </summary>
    Public Enum enFINALSCRATCHPARAM
        FS_PITCH
        FS_TIME
        FS_DIRECTION
        FS_TIMECODEA
        FS_TIMECODEB
        FS_LASTSYNCHSAMPLE
        FS_NROFSAMPLES
        FS_NROFPEAKS
        FS_CURRENTVU
        FS_NEWBIT
        FS_NEWCODE
        FS_LATENCY
        FS_CODESDETECTED
        FS_SIGNALSTRENGTH
        FS_RELATIVEMODE
        FS_CODESLOOKEDUP
        FS_SPEEDMULTIPLIER
        FS_LEADIN
        FS_RESETTIME
        FS_GAIN
        FS_VINYLTYPE
        FS_MIN_MINDIFFERENCE
        FS_MAX_MINDIFFERENCE
        FS_STARTANALYSIS
        FS_FILTERNOISE
        FS_LOWERCPUUSE
    End Enum
    Public Enum enMSPINKYPARAM
        MP_PITCH
        MP_TIME
        MP_DIRECTION
        MP_GENERATION
        MP_ERROR
        MP_SPEEDMULTIPLIER
        MP_RELATIVEMODE
        MP_LEADIN
        MP_POWERTHRESHOLD
        MP_CUTOFFSHARPNESS
        MP_RESETTIME
        MP_GAIN
    End Enum
    ''' <summary>
    ''' dsp_asio_getASIOParameter takes its selector as plain Integer, so any enum member passed
    ''' there is converted to its position; ASIO_SAMPLERATE becomes 4.
    ''' </summary>
    Public Enum ASIOPARAM
        ASIO_OUTPUTCHANNELS
        ASIO_INPUTCHANNELS
        ASIO_OUTPUTLATENCY
        ASIO_INPUTLATENCY
        ASIO_SAMPLERATE
        ASIO_OUTPUTTYPE
        ASIO_INPUTTYPE
    End Enum
    Public Enum bpmDetectParam
        BPM_FOUNDBPM
        BPMEN_NROFBEATS
        BPMEN_BEATLOOP
        BPM_CURRENTBEATTIME
        BPM_RESET
        BPM_METHOD_STRIPES
        BPM_METHOD_WAVELIST
    End Enum
    ''' <summary>
    ''' Implicit values 0 to 6; RECFORMAT_WAV is 0 and RECFORMAT_ODDCASTV3 is 6.
    ''' </summary>
    Public Enum RECORDERFORMAT
        RECFORMAT_WAV
        RECFORMAT_MP3
        RECFORMAT_OGG
        RECFORMAT_SHOUTCAST
        RECFORMAT_ODDCASTV1
        RECFORMAT_ODDCASTV2
        RECFORMAT_ODDCASTV3
    End Enum
    Public Enum ANALYSERPARAM
        ANALYSER_PROCESS
        ANALYSER_BPM
        ANALYSER_BPM_CERTAINTY
        ANALYSER_GAINANALYSIS
        ANALYSER_MAXPEAK
        ANALYSER_SONGLENGTH
        ANALYSER_SONGCURRENTPOSITION
        ANALYSER_SONGSAMPLERATE
        ANALYSER_FINALSCRATCH
        ANALYSER_STRIPE
    End Enum
    ''' <summary>
    ''' Thirty-six members numbered 0 to 35; counting from PLAYER_PLAY as 0, PLAYER_SPEED is 5.
    ''' dsp_asio_setPlayerParameter and dsp_asio_getPlayerParameter take their selector as Integer.
    ''' </summary>
    Public Enum PLAYERPARAM
        PLAYER_PLAY
        PLAYER_POSITION
        PLAYER_LENGTH
        PLAYER_OUTPUTRATE
        PLAYER_SOURCERATE
        PLAYER_SPEED
        PLAYER_BPMDETECT
        PLAYER_RECPOS
        PLAYER_LOOP
        PLAYER_STRIPEPOS
        PLAYER_STRIPE
        PLAYER_STRIPE_MAX
        PLAYER_LOOP_START
        PLAYER_LOOP2_LENGTH
        PLAYER_LOOP_END
        PLAYER_LOOP_ENABLE
        PLAYER_SOURCEMONO
        PLAYER_DETAILEDSTRIPE
        PLAYER_DETAILEDSTRIPE2
        PLAYER_DETAILEDSTRIPESPERSECOND
        PLAYER_DETAILEDSTRIPES_MAX
        PLAYER_RESAMPLINGALGORITHM
        PLAYER_FS_TIMEOFFSET
        PLAYER_MUTEONREVERSE
        PLAYER_REPLAYGAIN
        PLAYER_MAXPEAK
        PLAYER_NEEDMOREDATA
        PLAYER_GETMOREDATA
        PLAYER_FS_CALLIBRATE
        PLAYER_FS_PITCHVARIANCE
        PLAYER_CPULOAD
        PLAYER_MONODOWNMIX
        PLAYER_STREAMING_SEEK
        PLAYER_SEPARATELOADINGTHREAD
        PLAYER_MAXBPMDETECTSPEED
        PLAYER_CHANGEVOLUMEWITHPITCH
    End Enum

    ''' <summary>
    ''' Default sequential layout gives offsets mid 0, pid 2, driverVersion 4, name 8 to 39,
    ''' technology 40, voices 42, notes 44, channelMask 46 and support 48, so Marshal.SizeOf returns
    ''' 52. midiOutGetDevCaps fills the structure in place through its ByRef argument.
    ''' </summary>
    Public Structure MidiOutCaps
        Public mid As Short
        Public pid As Short
        Public driverVersion As Integer
        ''' <summary>
        ''' The marshaller copies exactly 32 bytes here. The DllImport uses the default Ansi
        ''' charset, so the bytes hold a single-byte name that ends at its first zero byte.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Public name() As Byte
        Public technology As Short
        Public voices As Short
        Public notes As Short
        Public channelMask As Short
        Public support As Integer
    End Structure

    ''' <summary>
    ''' Four 32-bit integers, 16 bytes in all, filled by dsp_VSTgetGUIRect through ByRef. Sequential
    ''' layout means each field receives the value at its position in declaration order.
    ''' </summary>
    Public Structure RECT
        Public Bottom As Integer
        Public Left As Integer
        Public Right As Integer
        Public Top As Integer
    End Structure

    ''' <summary>
    ''' Wraps one LocalAlloc pointer to a zero-terminated UTF-16 copy of a string. Copying the
    ''' structure copies only the pointer, so every copy shares one buffer and Free must be called
    ''' on just one of them.
    ''' </summary>
    Public Structure StringPtr
        Private szString As IntPtr
        Public Sub New(ByVal s As String)
            ' A Nothing argument leaves the pointer at IntPtr.Zero without allocating; a
            ' default-constructed value is zero as well.
            szString = Memory.StringToHLocalUni(s)
        End Sub
        Public Overrides Function ToString() As String
            ' Reads UTF-16 up to the first zero character; with a zero pointer PtrToStringUni
            ' returns Nothing.
            Return Marshal.PtrToStringUni(szString)
        End Function
        Public Sub Free()
            ' FreeHLocal ignores a zero pointer and throws Win32Exception if LocalFree reports
            ' failure.
            Memory.FreeHLocal(szString)
        End Sub
    End Structure

    ''' <summary>
    ''' The handle comes back through ByRef, and the callback and instance arguments pass as 32-bit
    ''' Integer. The MMRESULT return is 0 on success.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="midiOutOpen")>
    Public Function midiOutOpen(ByRef handle As Integer, _
    ByVal deviceID As Integer, ByVal MidiOutProc As Integer, ByVal instance As Integer, _
    ByVal flags As Integer) As Integer
    End Function

    <DllImport("winmm.dll", EntryPoint:="midiOutClose")>
    Public Function midiOutClose(ByVal handle As Integer) As Integer
    End Function

    ''' <summary>
    ''' sizeOfmidiOutCaps should equal Marshal.SizeOf(GetType(MidiOutCaps)), 52 bytes, so the system
    ''' writes no more than the structure holds.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="midiOutGetDevCaps")>
    Public Function midiOutGetDevCaps(ByVal handle As Integer, ByRef caps As MidiOutCaps, ByVal sizeOfmidiOutCaps As Integer) As Integer
    End Function

    ''' <summary>
    ''' Valid deviceID values for midiOutOpen and midiOutGetDevCaps run from 0 to this count minus
    ''' one.
    ''' </summary>
    <DllImport("winmm.dll", EntryPoint:="midiOutGetNumDevs")>
    Public Function midiOutGetNumDevs() As Integer
    End Function

    ''' <summary>
    ''' Handles and pointers throughout these Declare statements travel as 32-bit Integer, so they
    ''' can carry full address values only in a 32-bit process.
    ''' </summary>
    Public Declare Function fx_create Lib "fmod_dsp_effect.dll" (ByVal Samplerate As Single) As Integer
    Public Declare Function fx_geteffectcallback Lib "fmod_dsp_effect.dll" (ByVal fmSystem As Integer, ByVal nr As Integer) As Integer

    Public Declare Function fx_destroy Lib "fmod_dsp_effect.dll" () As Integer
    ''' <summary>
    ''' A ByRef Single passes the address of one value. To exchange a block of samples, the argument
    ''' has to be the first element of an array large enough for what the native side reads or
    ''' writes.
    ''' </summary>
    Public Declare Function fx_fftGetData Lib "fmod_dsp_effect.dll" (ByRef data As Single, ByRef Data2 As Single, ByVal Offset As Double, ByVal nrSamples As Integer) As Double

    ''' <summary>
    ''' Samplerate defaults to 44100 when omitted. The returned Integer is the kind of value that
    ''' the nr arguments of the later dsp_ functions take.
    ''' </summary>
    Public Declare Function dsp_effect_create Lib "fmod_dsp_effect.dll" (ByVal Stream As Integer, ByVal nr As Integer, Optional ByVal Samplerate As Single = 44100.0F) As Integer
    Public Declare Function dsp_effect_destroy Lib "fmod_dsp_effect.dll" (ByVal nr As Integer) As Integer
    Public Declare Function dsp_SetEqualizerParams Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal low As Single, ByVal low_freq As Single, ByVal mid As Single, ByVal mid_freq As Single, ByVal high As Single, ByVal high_freq As Single, ByVal EQType As Integer) As Integer
    Public Declare Function dsp_SetEchoParams Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal Length As Integer, ByVal strength As Single, ByVal src_strength As Single, ByVal highpass_freq As Single, ByVal lowpass_freq As Single, ByVal stereo_offset As Integer, ByVal lock_buffer As Integer) As Integer
    Public Declare Function dsp_GetFFT_Data Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByRef data As Single, ByRef Data2 As Single, ByVal time As Double, ByVal nrSamples As Integer) As Double
    Public Declare Function dsp_setmonoeffects Lib "fmod_dsp_effect.dll" (ByVal monoeffects As Integer) As Integer
    Public Declare Function dsp_setheadphones Lib "fmod_dsp_effect.dll" (ByVal hp As Integer) As Integer

    Public Declare Function dsp_geteffectcallback Lib "fmod_dsp_effect.dll" (ByVal fmSystem As Integer, ByVal param As Integer) As Integer
    Public Declare Function dsp_getReadCallback Lib "fmod_dsp_effect.dll" () As Integer
    Public Declare Function dsp_effect_add_and_start Lib "fmod_dsp_effect.dll" (ByVal chan As Integer, ByVal Dsp As Integer, ByVal param As Integer) As Integer
    ''' <summary>
    ''' param is Integer, so a member of the parameter enum matching the chosen effect is passed as
    ''' its position. specifier defaults to 0 and returns a Double.
    ''' </summary>
    Public Declare Function dsp_getParameter Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal param As Integer, Optional ByVal specifier As Integer = 0) As Double
    Public Declare Sub dsp_setParameter Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal param As Integer, ByVal Value As Double, Optional ByVal specifier As Integer = 0)
    Public Declare Function dsp_getNbParameters Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT) As Integer
    ''' <summary>
    ''' The name is written through a ByRef Byte, so the argument should be the first element of a
    ''' Byte array large enough for the text. This also holds for dsp_getParamLabel,
    ''' dsp_getParamDisplay, dsp_getPresetName and getAsioDriverName.
    ''' </summary>
    Public Declare Sub dsp_getParamName Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal param As Integer, ByRef strName As Byte)
    Public Declare Sub dsp_getParamLabel Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal param As Integer, ByRef strLabel As Byte)
    Public Declare Sub dsp_getParamDisplay Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal param As Integer, ByRef strDisplay As Byte)
    Public Declare Function dsp_getNbPresets Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT) As Integer
    Public Declare Sub dsp_getPresetName Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal Preset As Integer, ByRef strName As Byte)
    Public Declare Sub dsp_setPreset Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal Preset As Integer)
    Public Declare Function dsp_getCurrentPreset Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT) As Integer
    ''' <summary>
    ''' A ByRef String in a Declare statement is marshalled as a writable single-byte buffer whose
    ''' contents are copied back into the variable after the call.
    ''' </summary>
    Public Declare Sub dsp_loadVSTEffect Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByRef filename As String)
    Public Declare Sub dsp_VSTopenGUI Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal ptr As Integer)
    Public Declare Sub dsp_VSTcloseGUI Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As Integer)
    Public Declare Sub dsp_VSTgetGUIRect Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As Integer, ByRef rct As RECT)
    Public Declare Sub dsp_VSTGUIidle Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As Integer)
    Public Declare Sub dsp_getImpulseResponse Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByRef data As Single, ByVal effect As enEFFECT)
    Public Declare Function dsp_getEffectState Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT) As Integer
    Public Declare Sub dsp_setEffectState Lib "fmod_dsp_effect.dll" (ByVal nr As Integer, ByVal effect As enEFFECT, ByVal enabled As Integer)
    ''' <summary>
    ''' This takes a raw pointer rather than a String, so the caller chooses the encoding and must
    ''' keep the memory allocated for the call. StringPtr supplies zero-terminated UTF-16 buffers of
    ''' this kind.
    ''' </summary>
    Public Declare Function dsp_asio_create Lib "fmod_dsp_effect.dll" (ByVal driverName As IntPtr) As Integer
    Public Declare Sub dsp_asio_destroy Lib "fmod_dsp_effect.dll" ()
    ''' <summary>
    ''' When omitted, RIAACorrect defaults to -1 and RIAAGain to 60.
    ''' </summary>
    Public Declare Sub dsp_asio_initPlayer Lib "fmod_dsp_effect.dll" (ByVal player As Integer, ByVal inputchannel As Integer, Optional ByVal RIAACorrect As Integer = -1, Optional ByVal RIAAGain As Double = 60.0#)
    Public Declare Sub dsp_asio_destroyPlayer Lib "fmod_dsp_effect.dll" (ByVal player As Integer)
    Public Declare Function dsp_asio_getASIOParameter Lib "fmod_dsp_effect.dll" (ByVal param As Integer) As Double
    Public Declare Function dsp_asio_canSamplerate Lib "fmod_dsp_effect.dll" (ByVal Samplerate As Integer) As Integer
    Public Declare Function dsp_asio_setSamplerate Lib "fmod_dsp_effect.dll" (ByVal Samplerate As Integer) As Integer

    Public Declare Function dsp_asio_ShowControlPanel Lib "fmod_dsp_effect.dll" () As Integer
    Public Declare Function dsp_asio_getSampleRate Lib "fmod_dsp_effect.dll" () As Integer
    Public Declare Sub dsp_asio_setVolumes Lib "fmod_dsp_effect.dll" (ByVal inputChan As Integer, ByVal front As Single, ByVal rear As Single, ByVal third As Single)
    Public Declare Sub dsp_asio_setFinalScratchInput Lib "fmod_dsp_effect.dll" (ByVal fs As Integer, ByVal Channel As Integer, ByVal FStype As Integer)
    Public Declare Function dsp_asio_getFinalScratchParameter Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal parameter As Integer) As Double
    ''' <summary>
    ''' Takes twelve channel indices, one left and one right for each of three inputs and three
    ''' outputs, in that order.
    ''' </summary>
    Public Declare Sub dsp_asio_setChannels Lib "fmod_dsp_effect.dll" (ByVal input1Left As Integer, ByVal input1Right As Integer, ByVal input2Left As Integer, ByVal input2Right As Integer, ByVal input3Left As Integer, ByVal input3Right As Integer, ByVal output1Left As Integer, ByVal output1Right As Integer, ByVal output2Left As Integer, ByVal output2Right As Integer, ByVal output3Left As Integer, ByVal output3Right As Integer)

    Public Declare Sub dsp_wave_CreateInput Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal device As Integer, ByVal applyEffects As Integer)
    Public Declare Sub dsp_wave_DestroyInput Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer)

    Public Declare Function dsp_asio_getLineInWaveForm Lib "fmod_dsp_effect.dll" (ByVal player As Integer, ByVal Offset As Integer, ByVal islocal As Integer) As Single
    ''' <summary>
    ''' When omitted, resamplingQuality defaults to 9 and Subsound, monoDownMix and accuratetime to
    ''' 0.
    ''' </summary>
    Public Declare Function dsp_asio_setPlayer Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByRef filename As String, Optional ByVal resamplingQuality As Integer = 9, Optional ByVal Subsound As Integer = 0, Optional ByVal monoDownMix As Double = 0.0#, Optional ByVal accuratetime As Integer = 0) As Integer

    Public Declare Sub dsp_asio_setPlayerBuffer Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal sourceData As Integer, ByVal Bufferlength As Integer)
    Public Declare Function dsp_asio_setPlayer2 Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal sourceData As Integer, ByVal Length As Integer, ByVal resamplingQuality As Integer, ByRef filename As String, Optional ByVal Subsound As Integer = 0, Optional ByVal accuratetime As Integer = 0) As Integer
    Public Declare Sub dsp_asio_closePlayer Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, Optional ByVal deleteObjects As Integer = 0)
    ''' <summary>
    ''' param carries a PLAYERPARAM position as Integer. obj and specifier default to 0; the Value
    ''' argument comes before them, as in dsp_setParameter.
    ''' </summary>
    Public Declare Sub dsp_asio_setPlayerParameter Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal param As Integer, ByVal Value As Double, Optional ByVal obj As Integer = 0, Optional ByVal specifier As Integer = 0)
    Public Declare Function dsp_asio_getPlayerParameter Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal param As Integer, Optional ByVal obj As Integer = 0, Optional ByVal specifier As Integer = 0) As Double

    Public Declare Sub dsp_asio_setLiveRecording Lib "fmod_dsp_effect.dll" (ByVal Channel As Integer, ByVal enabled As Integer)
    Public Declare Function getASIOCPUUsage Lib "fmod_dsp_effect.dll" () As Double

    Public Declare Sub dsp_asio_initRecorder Lib "fmod_dsp_effect.dll" (ByVal format As Integer, ByVal Samplerate As Integer, ByVal quality As Single, Optional ByVal chan1 As Integer = -1, Optional ByVal chan2 As Integer = -1)
    Public Declare Sub dsp_asio_closeRecorder Lib "fmod_dsp_effect.dll" ()
    Public Declare Sub dsp_asio_initShouter Lib "fmod_dsp_effect.dll" (ByVal format As Integer, ByVal Samplerate As Integer, ByVal Hwnd As Single)
    Public Declare Sub dsp_asio_closeShouter Lib "fmod_dsp_effect.dll" ()
    Public Declare Sub setMonoRecording Lib "fmod_dsp_effect.dll" (ByVal doMonoRecording As Integer)
    '         FINALSCRATCH
    Public Declare Sub dsp_fs_initCodes Lib "fmod_dsp_effect.dll" (ByVal vinylType As Integer, ByVal nrOfCodes As Integer)
    Public Declare Sub dsp_fs_addCode Lib "fmod_dsp_effect.dll" (ByVal vinylType As Integer, ByVal pos As Integer, ByVal codeA As Integer, ByVal codeB As Integer, ByVal time As Integer)
    Public Declare Sub dsp_fs_initCodesMono Lib "fmod_dsp_effect.dll" (ByVal nrOfCodes As Integer)
    ''' <summary>
    ''' code is passed by address, so the native side can read more than one Integer if given an
    ''' array's first element.
    ''' </summary>
    Public Declare Sub dsp_fs_addCodeMono Lib "fmod_dsp_effect.dll" (ByVal pos As Integer, ByVal time As Integer, ByRef code As Integer)
    Public Declare Function getAsioDriverName Lib "fmod_dsp_effect.dll" (ByVal index As Integer, ByRef name As Byte) As Integer

    Public Declare Function double_to_int Lib "fmod_dsp_effect.dll" (ByVal d As Double) As Integer
    Public Declare Function float_to_int Lib "fmod_dsp_effect.dll" (ByVal f As Single) As Integer

    ''' <summary>
    ''' The interval is given in milliseconds as a Double, so it can be a fraction of a millisecond.
    ''' </summary>
    Public Declare Function midiClock_Start Lib "fmod_dsp_effect.dll" (ByVal intervalMilliseconds As Double, ByVal midiOutHandle As Integer) As Integer
    Public Declare Function midiClock_Stop Lib "fmod_dsp_effect.dll" () As Integer
    ''' <summary>
    ''' The interval is a Double in milliseconds, like midiClock_Start, so fractions are allowed.
    ''' </summary>
    Public Declare Function midiClock_SetInterval Lib "fmod_dsp_effect.dll" (ByVal intervalMilliseconds As Double) As Integer
    Public Declare Function midiClock_SetMessage Lib "fmod_dsp_effect.dll" (ByVal message As Integer) As Integer

    ''' <summary>
    ''' The returned Integer is the fma argument of every other fmAnalyser_ function and is released
    ''' with fmAnalyser_destroy.
    ''' </summary>
    Public Declare Function fmAnalyser_create Lib "fmod_dsp_effect.dll" () As Integer
    Public Declare Sub fmAnalyser_destroy Lib "fmod_dsp_effect.dll" (ByVal fma As Integer)
    Public Declare Function fmAnalyser_loadSong Lib "fmod_dsp_effect.dll" (ByVal fma As Integer, ByRef FileN As String) As Integer
    Public Declare Sub fmAnalyser_closeSong Lib "fmod_dsp_effect.dll" (ByVal fma As Integer)
    Public Declare Function fmAnalyser_getParameter Lib "fmod_dsp_effect.dll" (ByVal fma As Integer, ByVal param As Integer, ByVal specifier As Integer) As Double
    ''' <summary>
    ''' Unlike fmAnalyser_getParameter, specifier here is a Double and comes before Value, the
    ''' reverse of dsp_setParameter's order.
    ''' </summary>
    Public Declare Sub fmAnalyser_setParameter Lib "fmod_dsp_effect.dll" (ByVal fma As Integer, ByVal param As Integer, ByVal specifier As Double, ByVal Value As Double)
    Public Declare Function fmAnalyser_process Lib "fmod_dsp_effect.dll" (ByVal fma As Integer) As Integer

    Public Declare Function accurateSleep Lib "fmod_dsp_effect.dll" (ByVal milliseconds As Double) As Integer

    ''' <summary>
    ''' Thin wrappers over the kernel32 local-heap calls. They turn failures into exceptions, except
    ''' in AllocHLocal, which returns the raw result.
    ''' </summary>
    Public Class Memory

        Private Const LMEM_FIXED As Int32 = &H0
        Private Const LMEM_MOVEABLE As Int32 = &H2
        Private Const LMEM_ZEROINIT As Int32 = &H40
        ''' <summary>
        ''' LMEM_FIXED together with LMEM_ZEROINIT gives a non-moving block filled with zeros, so
        ''' the returned value is directly a usable pointer.
        ''' </summary>
        Private Const LPTR As Int32 = (LMEM_FIXED Or LMEM_ZEROINIT)

        ''' <summary>
        ''' SetLastError lets Marshal.GetLastWin32Error read the code that LocalFree leaves, which
        ''' FreeHLocal turns into an exception.
        ''' </summary>
        <DllImport("kernel32.dll", EntryPoint:="LocalAlloc", SetLastError:=True)>
        Private Shared Function LocalAlloc(ByVal uFlags As Int32, ByVal uBytes As Int32) As IntPtr
        End Function
        <DllImport("kernel32.dll", EntryPoint:="LocalFree", SetLastError:=True)>
        Private Shared Function LocalFree(ByVal hMem As IntPtr) As IntPtr
        End Function
        <DllImport("kernel32.dll", EntryPoint:="LocalReAlloc", SetLastError:=True)>
        Private Shared Function LocalReAlloc(ByVal hMem As IntPtr, ByVal uBytes As Int32, ByVal fuFlags As Int32) As IntPtr
        End Function

        ''' <summary>
        ''' Returns IntPtr.Zero on failure instead of throwing, so callers must check;
        ''' StringToHLocalUni does this.
        ''' </summary>
        Public Shared Function AllocHLocal(ByVal cb As Int32) As IntPtr
            Return LocalAlloc(LPTR, cb)
        End Function

        ''' <summary>
        ''' A zero pointer is ignored. LocalFree returns NULL on success and the original handle on
        ''' failure, so any nonzero return raises Win32Exception with the last error code.
        ''' </summary>
        Public Shared Sub FreeHLocal(ByVal hlocal As IntPtr)
            If Not hlocal.Equals(IntPtr.Zero) Then
                If Not IntPtr.Zero.Equals(LocalFree(hlocal)) Then
                    Throw New Win32Exception(Marshal.GetLastWin32Error)
                Else
                    hlocal = IntPtr.Zero
                End If
            End If
        End Sub

        ''' <summary>
        ''' LMEM_MOVEABLE lets the block move, so the returned pointer may differ from pv and only
        ''' the returned one may be used afterwards. On failure LocalReAlloc leaves the original
        ''' block intact, and this throws OutOfMemoryException. Without LMEM_ZEROINIT, bytes added
        ''' by growing are not zeroed.
        ''' </summary>
        Public Shared Function ReAllocHLocal(ByVal pv As IntPtr, ByVal cb As Int32) As IntPtr
            Dim p As IntPtr = LocalReAlloc(pv, cb, LMEM_MOVEABLE)
            If p.Equals(IntPtr.Zero) Then
                Throw New OutOfMemoryException()
            End If
            Return p
        End Function

        ''' <summary>
        ''' Produces a pointer the caller owns and must release with FreeHLocal; a Nothing input
        ''' returns IntPtr.Zero without allocating.
        ''' </summary>
        Public Shared Function StringToHLocalUni(ByVal s As String) As IntPtr

            Dim bytes() As Byte
            Dim ptr As IntPtr
            Dim cch As Integer
            Dim cb As Integer

            If s Is Nothing Then
                Return IntPtr.Zero
            End If

            cch = s.Length
            ' Length counts UTF-16 code units, two bytes each, plus one extra unit for the
            ' terminator. A ten-character string gets 2 * (1 + 10) = 22 bytes: 20 for text and 2
            ' left zero.
            cb = 2 * (1 + cch)
            ptr = AllocHLocal(cb)

            If ptr.Equals(IntPtr.Zero) Then
                Throw New OutOfMemoryException()
            End If

            ' Encoding.Unicode is little-endian UTF-16, and GetBytes adds no byte-order mark, so
            ' bytes.Length is 2 * cch and always fits below the terminator.
            bytes = System.Text.Encoding.Unicode.GetBytes(s)

            ' Two bytes are copied per character, UTF-16 as PtrToStringUni reads them. For "abc"
            ' that fills bytes 0 to 5, and bytes 6 and 7 keep the zeros from the LPTR allocation.
            Marshal.Copy(bytes, 0, ptr, bytes.Length)
            Return ptr

        End Function

    End Class

    ''' <summary>
    ''' Declared at module level outside Memory; it takes the sound handle as a 32-bit Integer and
    ''' returns an Integer.
    ''' </summary>
    Public Declare Function fmod_getSoundLength Lib "fmod_dsp_effect.dll" (ByVal Sound As Integer) As Integer

End Module
