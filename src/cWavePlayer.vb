' Plays received audio samples through the waveOut API as 8 kHz mono 16-bit PCM. RenderAudioSample
' checks the header, decrypts the sample if it is marked, decodes the G.711 data, copies it to
' unmanaged memory and writes it to the device. Done notifications from the message window later
' unprepare and free those buffers in queue order. The wavehandle event serialises the queue and
' byte count between these two paths, and the count drives pause and restart so that playback
' starts only once enough audio is queued. Close resets the device and pumps messages until the
' buffers and the close notice return.
Imports System.Runtime.InteropServices
Imports System.BitConverter
Imports System.Threading

Public Class cWavePlayer
    ''' <summary>
    ''' 16384 bytes, about one second at 16000 bytes per second; a sample that would push the queued
    ''' total past this is dropped.
    ''' </summary>
    Private Const MAXWAVEBUFFERSIZE As Integer = &H4000

    ''' <summary>
    ''' Hysteresis: 2880 queued bytes (180 ms) restarts playback and 960 bytes (60 ms) or less
    ''' pauses it, so 320-byte samples restart it on the ninth one.
    ''' </summary>
    Private Const PLAYRUNDATAMARK As Integer = &HB40
    Private Const PLAYSTOPDATAMARK As Integer = &H3C0

    Private Class cWaveSample
        Public pcmdata() As Byte
        Public pcmdatalength As Integer
        Public audiodata As IntPtr
        Public wavehdrptr As IntPtr
    End Class

    Private waveformat As mWaveImport.WAVEFORMATEX
    Private waveout As IntPtr = IntPtr.Zero

    Private wavepaused As Boolean

    Private G711MuLawdecoder As New cG711MuLawDecoder
    Private G711ALawdecoder As New cG711ALawDecoder

    ''' <summary>
    ''' Holds the buffers in write order, so each done message frees the oldest one.
    ''' </summary>
    Private wavequeue As New Queue(Of cWavePlayer.cWaveSample)
    Private wavebuffersize As Integer

    ''' <summary>
    ''' Starts signalled so it works as a lock around wavequeue and wavebuffersize; each WaitOne
    ''' needs a Set on every exit path.
    ''' </summary>
    Private wavehandle As New AutoResetEvent(True)
    ''' <summary>
    ''' Reset while any buffer is queued and set when the queue empties; Close waits on it.
    ''' </summary>
    Private pendinghandle As New ManualResetEvent(True)
    Private closehandle As New AutoResetEvent(False)

    Private WithEvents messagewindow As cMessageWindow

    Private decryptor As cCrypt

    Public Function Open() As Integer
        Dim waveoutdevices As Integer

        waveoutdevices = CInt(mWaveImport.waveOutGetNumDevs())

        ' Returns -1 with no output device, -2 if the device fails to open, and 0 on success.
        If waveoutdevices = 0 Then Return -1

        waveformat.wFormatTag = 1
        waveformat.nChannels = 1
        waveformat.nSamplesPerSec = 8000
        waveformat.nAvgBytesPerSec = 16000
        waveformat.nBlockAlign = 2
        waveformat.wBitsPerSample = 16
        waveformat.cbSize = 0

        messagewindow = New cMessageWindow
        messagewindow.RegisterMessages(New Integer() {&H3BB, &H3BC, &H3BD})

        Dim result As IntPtr

        ' Device id &HFFFFFFFF selects the wave mapper, and notifications go to the message
        ' window's handle.
        result = mWaveImport.waveOutOpen(waveout, &HFFFFFFFFUI, waveformat, CUInt(CInt(messagewindow.Hwnd)), 0, mWaveImport.CALLBACK_WINDOW Or mWaveImport.WAVE_FORMAT_DIRECT)

        If result <> IntPtr.Zero Then
            waveout = IntPtr.Zero

            Return -2
        End If

        Mute(False)

        ' Starts paused so that output begins only after PLAYRUNDATAMARK bytes have been queued.
        mWaveImport.waveOutPause(waveout)

        wavepaused = True

        Return 0
    End Function

    Public Sub UpdateKey(ByVal key() As Byte)
        ' A zero-length key clears the decryptor, after which encrypted samples are dropped.
        If UBound(key) > -1 Then
            decryptor = New cCrypt(key)
        Else
            decryptor = Nothing
        End If
    End Sub

    Public Sub RenderAudioSample(ByVal sampledata() As Byte, ByVal samplesize As Integer)
        If sampledata Is Nothing Then Return
        If samplesize = 0 Then Return

        If waveout = IntPtr.Zero Then Return

        ' Header: bytes 0-1 marker, byte 2 subtype, byte 3 media type, bytes 14-17 plain size, and
        ' audio from byte 28 to the end of the array.
        Dim mediatype As MediaTypeEnum = CType(sampledata(3), MediaTypeEnum)

        If mediatype < MediaTypeEnum.Audio Then Return

        Dim marker As UShort = ToUInt16(sampledata, 0)
        Dim audiosubtype As AudioSubTypeEnum = CType(sampledata(2), AudioSubTypeEnum)
        Dim plainsize As Integer = ToInt32(sampledata, 14)

        Dim encrypted As Boolean

        Select Case marker
            Case &HCCCC
                encrypted = False
            Case &HCDCC
                encrypted = True
            Case Else
                Return
        End Select

        Dim audiodata As Byte()
        Dim pcmdata As Byte()

        If encrypted = False Then
            audiodata = sampledata
        Else
            If decryptor Is Nothing Then Return

            audiodata = decryptor.DecryptSampleData(sampledata, samplesize, plainsize)

            If audiodata Is Nothing Then Return
        End If

        Select Case audiosubtype
            Case AudioSubTypeEnum.G711_64, AudioSubTypeEnum.SG711_64
                ' Decoding runs from the header offset to the end of the array and doubles the
                ' byte count.
                pcmdata = G711MuLawdecoder.Decode(audiodata, cSample.HEADERSIZE, -1)
            Case AudioSubTypeEnum.SG711A_64
                pcmdata = G711ALawdecoder.Decode(audiodata, cSample.HEADERSIZE, -1)
            Case Else
                Return
        End Select

        wavehandle.WaitOne()

        If (wavebuffersize + pcmdata.Length) > MAXWAVEBUFFERSIZE Then
            wavehandle.Set()

            Return
        End If

        Dim wavesample As cWavePlayer.cWaveSample
        Dim wavehdr As New mWaveImport.WAVEHDR
        Dim result As IntPtr

        wavesample = New cWavePlayer.cWaveSample()
        wavesample.pcmdata = pcmdata
        wavesample.pcmdatalength = pcmdata.Length
        ' The device reads the data asynchronously, so both the PCM copy and the header stay in
        ' unmanaged memory until the done message frees them.
        wavesample.audiodata = Marshal.AllocHGlobal(wavesample.pcmdatalength)
        wavesample.wavehdrptr = Marshal.AllocHGlobal(Marshal.SizeOf(wavehdr))

        Marshal.Copy(wavesample.pcmdata, 0, wavesample.audiodata, wavesample.pcmdatalength)

        wavehdr.lpData = wavesample.audiodata
        wavehdr.dwBufferLength = CUInt(wavesample.pcmdatalength)
        wavehdr.dwUser = IntPtr.Zero
        wavehdr.dwFlags = 0
        wavehdr.dwLoops = 0

        Marshal.StructureToPtr(wavehdr, wavesample.wavehdrptr, False)

        result = mWaveImport.waveOutPrepareHeader(waveout, wavesample.wavehdrptr, CUInt(Marshal.SizeOf(wavehdr)))

        ' If prepare or write fails, nothing is counted or queued and the memory is released at
        ' once.
        If result <> IntPtr.Zero Then
            Marshal.FreeHGlobal(wavesample.audiodata)
            Marshal.FreeHGlobal(wavesample.wavehdrptr)
        Else
            result = mWaveImport.waveOutWrite(waveout, wavesample.wavehdrptr, CUInt(Marshal.SizeOf(wavehdr)))

            If result <> IntPtr.Zero Then
                mWaveImport.waveOutUnprepareHeader(waveout, wavesample.wavehdrptr, CUInt(Marshal.SizeOf(wavehdr)))
                Marshal.FreeHGlobal(wavesample.audiodata)
                Marshal.FreeHGlobal(wavesample.wavehdrptr)
            Else
                ' Only buffers that were written are counted and queued, so each one has one
                ' matching done message.
                wavebuffersize += wavesample.pcmdatalength

                wavequeue.Enqueue(wavesample)

                pendinghandle.Reset()
            End If
        End If

        If wavebuffersize >= PLAYRUNDATAMARK And wavepaused = True Then
            mWaveImport.waveOutRestart(waveout)

            wavepaused = False
        End If

        ' This check runs only when a sample arrives, so a drained device is paused on the next
        ' render rather than when its last buffer finishes.
        If wavebuffersize <= PLAYSTOPDATAMARK And wavepaused = False Then
            mWaveImport.waveOutPause(waveout)

            wavepaused = True
        End If

        wavehandle.Set()
    End Sub

    Public Sub Reset()
        wavehandle.WaitOne()

        If waveout <> IntPtr.Zero Then
            Dim result As IntPtr

            ' Reset returns every queued buffer; their MM_WOM_DONE messages unprepare, free and
            ' uncount them in order, ahead of any sample written after this.
            result = mWaveImport.waveOutReset(waveout)
            result = mWaveImport.waveOutPause(waveout)

            wavepaused = True
        End If

        wavehandle.Set()
    End Sub

    Public Sub Close()
        If waveout <> IntPtr.Zero Then
            Dim result As IntPtr
            Dim pending As Boolean

            result = mWaveImport.waveOutReset(waveout)

            ' Pumps messages while waiting because done and close notifications arrive through the
            ' message window, which could not handle them if this thread blocked.
            Do
                pending = pendinghandle.WaitOne(50, False)

                If pending = False Then Application.DoEvents()
            Loop Until pending = True

            result = mWaveImport.waveOutClose(waveout)

            Do
                pending = closehandle.WaitOne(50, False)

                If pending = False Then Application.DoEvents()
            Loop Until pending = True
        End If

        waveout = IntPtr.Zero

        wavequeue.Clear()

        wavebuffersize = 0

        If messagewindow IsNot Nothing Then
            messagewindow.UnregisterMessages()
            messagewindow.Dispose()
        End If
    End Sub

    Public Sub Mute(ByVal mute As Boolean)
        If waveout <> IntPtr.Zero Then
            Dim result As IntPtr
            Dim volume As UInteger

            ' All ones sets both channel volumes to maximum, and 0 silences output.
            volume = CUInt(IIf(mute = True, 0, &HFFFFFFFFUI))

            result = mWaveImport.waveOutSetVolume(waveout, volume)
        End If
    End Sub

    Private Sub messagewindow_Message(ByVal msg As Integer) Handles messagewindow.Message
        Select Case msg
            Case &H3BB
            Case &H3BC
                closehandle.Set()
            Case &H3BD
                ' Frees the oldest queued buffer, which is the one the device finished because
                ' both follow write order, and subtracts its bytes; an empty queue signals
                ' pendinghandle for Close.
                wavehandle.WaitOne()

                If wavequeue.Count > 0 Then
                    Dim result As IntPtr
                    Dim wavesample As cWavePlayer.cWaveSample

                    wavesample = wavequeue.Dequeue()

                    result = mWaveImport.waveOutUnprepareHeader(waveout, wavesample.wavehdrptr, CUInt(Marshal.SizeOf(GetType(mWaveImport.WAVEHDR))))
                    Marshal.FreeHGlobal(wavesample.audiodata)
                    Marshal.FreeHGlobal(wavesample.wavehdrptr)

                    wavebuffersize -= wavesample.pcmdatalength
                End If

                If wavequeue.Count = 0 Then pendinghandle.Set()

                wavehandle.Set()
        End Select
    End Sub
End Class
