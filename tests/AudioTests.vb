Imports System.IO

Public Class AudioTests

    ''' <summary>The 16-bit samples the device stand-in played since the given file length.</summary>
    Private Function played(ByVal since As Long) As Short()
        Dim bytes() As Byte = File.ReadAllBytes(Environment.GetEnvironmentVariable("COREDLL_WAVEOUT_FILE"))
        Dim samples((bytes.Length - since) \ 2 - 1) As Short
        Buffer.BlockCopy(bytes, CInt(since), samples, 0, samples.Length * 2)
        Return samples
    End Function

    Private Function length() As Long
        Dim info As New FileInfo(Environment.GetEnvironmentVariable("COREDLL_WAVEOUT_FILE"))
        Return If(info.Exists, info.Length, 0)
    End Function

    <Theory>
    <InlineData(1003, "media open 1 101 3 ", " 2 -1 1")>
    <InlineData(1004, "media open 1 101 4 ", " 1 -1 2")>
    Public Sub LiveAudioPlaysTheToneAndMuteSilencesIt(ByVal tag As Integer, ByVal open As String, ByVal stream As String)
        Using server As New cServerProcess, host As New cHost
            host.SignIn("admin", "admin")
            host.WaitForDevices(5)
            host.SelectDevice(tag)
            host.Call("selectcontents", 1, 0)
            Assert.True(cHost.Pump(Function() server.Printed(open) AndAlso server.Printed(stream)), server.Output())
            Dim start As Long = length()
            Assert.True(cHost.Pump(Function() length() - start > 8000))
            Assert.True(played(start).Max() > 5000)
            host.Call("IcFixedPicture1_Click", Nothing, EventArgs.Empty)
            Assert.True(host.Control("IcFixedPicture2").Visible)
            cHost.Wait(400)
            start = length()
            Assert.True(cHost.Pump(Function() length() - start > 4000))
            Assert.Equal(0, played(start).Max())
            host.Call("IcFixedPicture2_Click", Nothing, EventArgs.Empty)
            cHost.Wait(400)
            start = length()
            Assert.True(cHost.Pump(Function() length() - start > 4000))
            Assert.True(played(start).Max() > 5000)
            host.Call("selectcontents", 0, 0)
            Assert.Equal(0, host.Member("audiomodeex"))
        End Using
    End Sub

End Class
