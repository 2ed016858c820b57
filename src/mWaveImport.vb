' Declares the waveOut functions and structures that cWavePlayer uses, bound to coredll.dll, the
' Windows CE system library. The structures use sequential layout so that they marshal field for
' field into the native WAVEFORMATEX and WAVEHDR. Results come back as IntPtr, and callers treat
' any nonzero value as a failure.
Imports System.Runtime.InteropServices

<CLSCompliant(False)> _
Public Module mWaveImport
    ''' <summary>
    ''' Tells waveOutOpen that dwCallback is a window handle, which then receives the device
    ''' notifications.
    ''' </summary>
    Public Const CALLBACK_WINDOW As UInteger = &H10000
    Public Const WAVE_FORMAT_DIRECT As UInteger = &H8

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure WAVEFORMATEX
        Public wFormatTag As UShort
        Public nChannels As UShort
        Public nSamplesPerSec As UInteger
        Public nAvgBytesPerSec As UInteger
        Public nBlockAlign As UShort
        Public wBitsPerSample As UShort
        Public cbSize As UShort
    End Structure

    <StructLayout(LayoutKind.Sequential)> _
    Public Structure WAVEHDR
        ''' <summary>
        ''' The caller sets the data pointer and length before preparing; the driver uses the later
        ''' fields, so the header must stay at one unmanaged address while it is queued.
        ''' </summary>
        Public lpData As IntPtr
        Public dwBufferLength As UInteger
        Public dwBytesRecorded As UInteger
        Public dwUser As IntPtr
        Public dwFlags As UInteger
        Public dwLoops As UInteger
        Public lpNext As IntPtr
        Public reserved As IntPtr
    End Structure

    ' imports
    Public Declare Function waveOutOpen Lib "coredll.dll" ( _
        ByRef phwo As IntPtr, _
        ByVal uDeviceID As UInteger, _
        ByRef pwfx As WAVEFORMATEX, _
        ByVal dwCallback As UInteger, _
        ByVal dwInstance As UInteger, _
        ByVal fdwOpen As UInteger) As IntPtr

    Public Declare Function waveOutClose Lib "coredll.dll" (ByVal hwo As IntPtr) As IntPtr
    Public Declare Function waveOutReset Lib "coredll.dll" (ByVal hwo As IntPtr) As IntPtr

    Public Declare Function waveOutPrepareHeader Lib "coredll.dll" _
        Alias "waveOutPrepareHeader" (ByVal hwo As IntPtr, _
        ByVal pwh As IntPtr, ByVal cbwh As UInteger) As IntPtr

    Public Declare Function waveOutUnprepareHeader Lib "coredll.dll" _
       Alias "waveOutUnprepareHeader" (ByVal hwo As IntPtr, _
       ByVal pwh As IntPtr, ByVal cbwh As UInteger) As IntPtr

    Public Declare Function waveOutWrite Lib "coredll.dll" _
        Alias "waveOutWrite" (ByVal hwo As IntPtr, _
        ByVal pwh As IntPtr, ByVal cbwh As UInteger) As IntPtr

    Public Declare Function waveOutGetNumDevs Lib "coredll.dll" () As UInteger

    Public Declare Function waveOutPause Lib "coredll.dll" (ByVal hwo As IntPtr) As IntPtr
    Public Declare Function waveOutRestart Lib "coredll.dll" (ByVal hwo As IntPtr) As IntPtr
    ''' <summary>
    ''' dwVolume holds the left channel in its low word and the right channel in its high word.
    ''' </summary>
    Public Declare Function waveOutSetVolume Lib "coredll.dll" (ByVal hwo As IntPtr, ByVal dwVolume As UInteger) As IntPtr
End Module
