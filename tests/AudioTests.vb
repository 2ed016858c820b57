''' <summary>
''' Drives a signed-in client against a server process to check live audio. Selecting a device's
''' contents opens its media, and the captured PCM output is then sampled three times: for a loud
''' tone, for silence after the mute picture is clicked, and for the tone again after the unmute
''' picture. Closing the contents sets the audio source back to zero. Removing the device's STREAMS
''' row before opening the live view also leaves the audio source at zero.
''' </summary>
Public Class AudioTests

    <Theory>
    <InlineData(1003, "media open 1 101 3 ", " 2 -1 1")>
    <InlineData(1004, "media open 1 101 4 ", " 1 -1 2")>
    Public Sub LiveAudioPlaysTheToneAndMuteSilencesIt(ByVal tag As Integer, ByVal open As String, ByVal stream As String)
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            host.SelectDevice(tag)
            host.Call("selectcontents", 1, 0)
            Assert.True(cHost.Pump(Function() server.Printed(open) AndAlso server.Printed(stream)), server.Output())
            ' Each window is measured from the PCM length taken just before it, so Played sees
            ' only samples written after that point.
            Dim start As Long = cHost.PcmLength()
            Assert.True(cHost.Pump(Function() cHost.PcmLength() - start > 8000))
            Assert.True(cHost.Played(start).Max() > 5000)
            host.Call("IcFixedPicture1_Click", Nothing, EventArgs.Empty)
            Assert.True(host.Control("IcFixedPicture2").Visible)
            cHost.Wait(400)
            start = cHost.PcmLength()
            Assert.True(cHost.Pump(Function() cHost.PcmLength() - start > 4000))
            Assert.Equal(0, cHost.Played(start).Max())
            host.Call("IcFixedPicture2_Click", Nothing, EventArgs.Empty)
            cHost.Wait(400)
            start = cHost.PcmLength()
            Assert.True(cHost.Pump(Function() cHost.PcmLength() - start > 4000))
            Assert.True(cHost.Played(start).Max() > 5000)
            host.Call("selectcontents", 0, 0)
            Assert.Equal(0, host.Member("audiosource"))
        End Using
    End Sub

    <Fact>
    Public Sub LiveWithoutAStreamRowShowsVideoWithoutAudio()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim streams As cMServerDataSet.STREAMSDataTable = mMain.servers(0).serverdataset.STREAMS
            streams.RemoveSTREAMSRow(CType(streams.Select("deviceid=1")(0), cMServerDataSet.STREAMSRow))
            host.OpenLive(1001)
            Assert.Equal(0, host.Member("audiosource"))
        End Using
    End Sub

End Class
