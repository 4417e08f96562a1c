' Declares the winmm calls and the capability structure used to count audio input devices and read
' each device's name, formats and channels.
Imports System.Runtime.InteropServices
Module modWaveIn
    Public Structure WAVEINCAPS
        Dim wMid As Short
        Dim wPid As Short
        Dim vDriverVersion As Integer
        ''' <summary>
        ''' The device name is an inline fixed array of 32 characters, as the native structure lays
        ''' it out.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=32)> Dim szpName() As Char
        Dim dwFormats As Integer
        Dim wChannels As Short
        Dim wReserved1 As Short
    End Structure

    Public Declare Function waveInGetNumDevs Lib "winmm.dll" () As Integer
    Public Declare Function waveInGetDevCaps Lib "winmm.dll" Alias "waveInGetDevCapsA" (ByVal uDeviceID As Integer, ByRef lpCaps As WAVEINCAPS, ByVal uSize As Integer) As Integer
End Module
