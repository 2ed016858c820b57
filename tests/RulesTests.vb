Imports System.IO

Public Class RulesTests

    ''' <summary>
    ''' Builds sample bytes with the server's recording code, encrypted when a key is given.
    ''' Headers, viewers and players are fed the same bytes they receive from a recording.
    ''' </summary>
    Private Function sample(ByVal mediatype As Byte, ByVal subtype As Byte, ByVal data() As Byte, Optional ByVal key() As Byte = Nothing) As Byte()
        Return server.mRecordings.Sample(data, mediatype, subtype, 1, Date.Now, 0, key)
    End Function

    ''' <summary>
    ''' In the first case, 100x50 without upsampling stays at its size and is centred: (240 - 100) /
    ''' 2 = 70 and (212 - 50) / 2 = 81. In the second case, 320x240 with the aspect ratio kept
    ''' becomes 240x180, offset by (212 - 180) / 2 = 16. Without the aspect ratio, the frame fills
    ''' 240x212 whether or not it is upsampled.
    ''' </summary>
    <Theory>
    <InlineData(100, 50, False, True, 100, 50, 70, 81)>
    <InlineData(320, 240, True, True, 240, 180, 0, 16)>
    <InlineData(320, 240, False, False, 240, 212, 0, 0)>
    <InlineData(100, 50, True, False, 240, 212, 0, 0)>
    Public Sub FitVideoAreaKeepsRatioAndUpsamplesOnlyWhenAsked(ByVal width As Integer, ByVal height As Integer, ByVal upsample As Boolean, ByVal aspect As Boolean, ByVal fitwidth As Integer, ByVal fitheight As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim size As New Size(width, height)
        Dim shift As Point
        mMain.FitVideoArea(New Size(240, 212), upsample, aspect, size, shift)
        Assert.Equal(New Size(fitwidth, fitheight), size)
        Assert.Equal(New Point(x, y), shift)
    End Sub

    <Fact>
    Public Sub SampleHeaderChecks()
        Dim header(cSample.HEADERSIZE - 1) As Byte
        ' The first HEADERSIZE bytes of a plain 100-byte sample serve as the header template.
        Buffer.BlockCopy(sample(0, 1, New Byte(99) {}), 0, header, 0, cSample.HEADERSIZE)
        Assert.Equal(128, cSample.FromHeader(header, True).specialdatasize)
        header(1) = &HCD
        ' Encrypted: the data and the 8-byte suffix padded to 16 bytes.
        Assert.Equal(28 + 112, cSample.FromHeader(header, False).specialdatasize)
        ' Each fault changes a single field: byte 0, byte 1, byte 3, the four bytes at offset 14
        ' set to 28, or the eight bytes at offset 6 zeroed. Every one of them must make FromHeader
        ' return Nothing.
        For Each fault As Action In New Action() {Sub() header(0) = 1, Sub() header(1) = 1, Sub() header(3) = 2, Sub() Buffer.BlockCopy(BitConverter.GetBytes(28), 0, header, 14, 4), Sub() Buffer.BlockCopy(BitConverter.GetBytes(0L), 0, header, 6, 8)}
            header(1) = &HCC
            ' Byte 1 is set and the header is copied before each fault, then restored from the
            ' copy afterwards, so each fault is tested alone.
            Dim good() As Byte = CType(header.Clone, Byte())
            fault()
            Assert.Null(cSample.FromHeader(header, True))
            header = good
        Next
    End Sub

    <Fact>
    Public Sub EncryptedFrameIsDecryptedWithTheSessionKeyOnly()
        Dim key() As Byte = cCrypt.GenerateKey()
        Dim jpeg() As Byte
        Using picture As New Bitmap(64, 48), stream As New MemoryStream
            picture.Save(stream, Imaging.ImageFormat.Jpeg)
            jpeg = stream.ToArray
        End Using
        Dim encrypted() As Byte = sample(0, 1, jpeg, key)
        Dim time As Long, size As Integer
        Using viewer As New ucLiveViewer2
            viewer.CreateControl()
            viewer.Open(cCrypt.GenerateKey())
            viewer.RenderSample(encrypted, encrypted.Length)
            ' A viewer opened with a different random key renders nothing, so there is no
            ' snapshot.
            Assert.Null(viewer.Snapshot(time, size))
            viewer.Open(key)
            viewer.RenderSample(encrypted, encrypted.Length)
            ' With the key the sample was encrypted with, the snapshot returns the original JPEG
            ' bytes and their length.
            Assert.Equal(jpeg, viewer.Snapshot(time, size))
            Assert.Equal(jpeg.Length, size)
        End Using
    End Sub

    <Fact>
    Public Sub AFrameThatDoesNotDecryptLeavesTheCipherUsable()
        Dim crypt As New cCrypt(cCrypt.GenerateKey())
        ' A 20-byte zero frame that does not decrypt must throw, and the same cipher object must
        ' then still decode a real frame.
        Assert.ThrowsAny(Of Exception)(Function() cMobileCommander.DecodeFrame(crypt, New Byte(19) {}))
        Dim decoded() As String = Nothing
        ' The first four bytes of the encoded frame are skipped before decoding. Running the
        ' decode in a task with a five-second limit turns a hang into a failure.
        Assert.True(Threading.Tasks.Task.Run(Sub() decoded = cMobileCommander.DecodeFrame(crypt, cMobileCommander.EncodeFrame(crypt, {"user", "logout"}).Skip(4).ToArray)).Wait(5000))
        Assert.Equal({"user", "logout"}, decoded)
    End Sub

    <Fact>
    Public Sub G711DecodersAndThePlayerRules()
        ' Each code becomes a little-endian 16-bit sample: mu-law &HFF gives 0, &H80 gives &H7D7C
        ' = 32124, and &H00 gives &H8284 = -32124.
        Assert.Equal(New Byte() {0, 0, &H7C, &H7D, &H84, &H82}, New cG711MuLawDecoder().Decode({&HFF, &H80, &H0}, 0))
        ' Starting at index 1, two codes are decoded: &HD5 gives 8 and &H55 gives -8, and the
        ' first byte is left out.
        Assert.Equal(New Byte() {8, 0, &HF8, &HFF}, New cG711ALawDecoder().Decode({&H0, &HD5, &H55}, 1, 2))
        Dim player As New cWavePlayer
        Assert.Equal(0, player.Open())
        Dim key() As Byte = cCrypt.GenerateKey()
        player.UpdateKey(key)
        Dim queued As Func(Of Integer) = Function() CInt(cHost.[Get](player, "wavebuffersize"))
        ' The plain samples are 800 + 28 = 828 bytes long. The encrypted ones are 28 + 816 bytes,
        ' because 800 + 8 is padded to 816.
        player.RenderAudioSample(sample(0, 1, New Byte(799) {}), 828)
        player.RenderAudioSample(sample(1, 2, New Byte(799) {}), 828)
        player.RenderAudioSample(sample(1, 1, New Byte(799) {}, cCrypt.GenerateKey()), 844)
        ' None of these three samples is queued: media type 0, subtype 2, and a sample under a
        ' different key.
        Assert.Equal(0, queued())
        player.RenderAudioSample(sample(1, 13, New Byte(799) {}, key), 844)
        ' Subtype 13 under the player's own key is queued, and its 800 bytes become 1600, twice
        ' the encoded size.
        Assert.Equal(1600, queued())
        ' A reset hands its buffers back through their done messages; a sample written before
        ' those arrive stays queued.
        player.Reset()
        player.RenderAudioSample(sample(1, 1, New Byte(199) {}), 228)
        cHost.Wait(100)
        ' The 200 bytes of the new sample become 400 queued.
        Assert.Equal(400, queued())
        ' At most 16384 bytes wait for the device; a sample past that is dropped.
        For i As Integer = 1 To 10
            player.RenderAudioSample(sample(1, 1, New Byte(799) {}), 828)
        Next
        ' Nine of the ten 1600-byte samples fit on top of 400, giving 400 + 9 × 1600 = 14800. The
        ' tenth would reach 16400, which is past 16384.
        Assert.Equal(14800, queued())
        player.Close()
    End Sub

    <Fact>
    Public Sub DeviceSourcesNameTheirEvents()
        ' The English language and the administrator data file supply the source texts checked
        ' below.
        mMain.globallanguage = 0
        mMain.madministratordataset = New cMAdministratorDataSet
        mMain.madministratordataset.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "serverdata", "madministrator.xml"))
        Assert.Equal("Blocked licence plate", mMain.GetDeviceSourceText(-1, 0, DeviceSource.BASICLICENSE3))
        Assert.Equal("Input 5", mMain.GetDeviceSourceText(-1, 0, DeviceSource.ONVIFINPUT1))
        Assert.Equal("Face detection", mMain.GetDeviceSourceText(-1, 0, DeviceSource.BASICANALYTICS12))
        Assert.Equal("Door contact", mMain.GetDeviceSourceText(-1, 0, DeviceSource.ONVIFOUTPUT1))
        Assert.Equal("Onvif 3", mMain.GetDeviceSourceText(-1, 0, DeviceSource.ONVIF3))
        Assert.Equal("External event", mMain.GetDeviceSourceText(-1, 0, DeviceSource.EXTERNALPRIMITIVE))
        ' Server 2, device 3, source 1.
        Assert.Equal("S2 D3", mMain.GetEventSourceText(256 * 999 + 2 * 256 + 1))
    End Sub

    <Fact>
    Public Sub OverviewKeepsTheLast42DaysAndDropsStaleReplies()
        Using host As New cHost
            host.Call("selectlanguage", 0)
            mMain.servers(0) = New cServer With {.hasdataonce = True}
            mMain.globalpermission = "11111101110011111001111"
            mMain.overviewsessionid = 5
            ' The reply starts with the row count 50. Each row holds a date packed as year << 16,
            ' month << 8 and day, then a 1, then 24 hour values with hour 3 set.
            Dim rows As New List(Of String) From {"50"}
            For day As Integer = 1 To 50
                Dim hours() As String = Enumerable.Repeat("0", 24).ToArray
                hours(3) = If(day = 50, CStr(mMain.BOOKMARKBITMASK Or 1UI), "1")
                ' Days past 31 become February days, so day 50 is 19 February.
                rows.Add(AJoin(0, {CStr((2026 << 16) Or (If(day > 31, 2, 1) << 8) Or If(day > 31, day - 31, day)), "1"}.Concat(hours).ToArray))
            Next
            Dim grid As Object = host.Member("UcSimpleGrid1")
            ' A reply with session 4 does not match the current session 5, so it is dropped and
            ' the grid stays empty.
            host.Call("handlemedialoadstatsm", CShort(0), CShort(1), 0, 4L, AJoin(1, rows.ToArray))
            Assert.Empty(CType(cHost.[Get](grid, "celltext"), List(Of String)))
            host.Call("handlemedialoadstatsm", CShort(0), CShort(1), 0, 5L, AJoin(1, rows.ToArray))
            Dim texts As List(Of String) = CType(cHost.[Get](grid, "celltext"), List(Of String))
            ' Only the last 42 of the 50 days are kept. 50 - 42 = 8 are dropped, so the grid runs
            ' from 9 January to 19 February.
            Assert.Equal(42, texts.Count)
            Assert.Equal("9.1", texts(0))
            Assert.Equal("19.2", texts(41))
            ' Day 50's hour 3 carries the bookmark bit, so the last cell gets the bookmark flag.
            Assert.Equal(mMain.CellStatus.ISMEDIA Or mMain.CellStatus.ISBOOKMARK, CType(cHost.[Get](grid, "cellstatus"), List(Of mMain.CellStatus))(41))
        End Using
    End Sub

    <Fact>
    Public Sub ReplayClockIsClampedToItsRange()
        Using host As New cHost
            Dim engine As New cMClientReplayEngine(host.Form)
            Dim clock As New List(Of Long)
            AddHandler engine.SyncClock, Sub(stamp) clock.Add(stamp)
            Dim first As Long = New Date(2026, 12, 15, 8, 0, 0).Ticks
            Dim second As Long = TimeSpan.TicksPerSecond
            engine.Init()
            ' The range runs from first to first + 60 seconds, with the clock placed at first + 55
            ' seconds.
            engine.AbsoluteRange(first, first + 60 * second, first + 55 * second, True, False)
            engine.RelativeSeek(New TimeSpan(0, 0, 10), 1)
            ' The clock reports the starting position, and then the ten-second skip is clamped to
            ' the 60-second end instead of reaching 65 seconds.
            Assert.Equal({first + 55 * second, first + 60 * second}, clock.ToArray)
            engine.RelativeSeek(New TimeSpan(0, 2, 0), -1)
            ' Two minutes back lands on the start of the range.
            Assert.Equal(first, clock.Last)
            engine.ChangeSpeed(4, 1)
            engine.Play(1)
            ' At speed 4, forward play must reach two seconds past the start within 1.5 seconds.
            Assert.True(cHost.Pump(Function() clock.Last >= first + 2 * second, 1500))
            engine.Play(-1)
            ' Running back past the start stops there: the engine pauses at the first stamp.
            Assert.True(cHost.Pump(Function() CBool(cHost.[Get](engine, "replaypaused")), 3000))
            Assert.Equal(first, CLng(cHost.[Get](engine, "replaytimestamp")))
            engine.Close()
        End Using
    End Sub

End Class
