' Stand-in for the administration server (port 8501) and the recording servers' services (port
' 8502): logins and datasets from the files in serverdata/, generated MJPEG frames and G.711 tones
' for live and recorded media (encrypted with the session key handed out at login), statistics and
' events computed from serverdata/recordings.txt. Every command received is printed, and a line
' typed at the console is sent to every connected program ("@N line": to recording server N only).
' It always presents itself as a demo installation.
'   mono server.exe [admin|record|all] [data folder]
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports mobserver

Module mServer

    Private datafolder As String
    Private sessionsfile As String = Path.Combine(Path.GetTempPath(), "mobserver-server-sessions.txt")
    Private clients As New List(Of cClient)
    Private links As New Dictionary(Of Long, cLink)
    Private lastconnectionid As Long = 1000
    Private random As New Random

    ''' <summary>A command connection (type 2 administration, 3 recording server).</summary>
    Private Class cClient
        Public socket As Socket
        Public crypt As New cCrypt(mMain.connectionaeskey)
        Public kind As Integer
        Public serverid As Integer = 1
        Public sessionkey() As Byte
        Public sessionid As String

        Public Sub Send(ByVal ParamArray values() As String)
            Dim fields(UBound(values) + 2) As String
            fields(0) = "server"
            fields(1) = "stand-in"
            Array.Copy(values, 0, fields, 2, values.Length)
            Dim frame() As Byte = cMobileCommander.EncodeFrame(crypt, fields)
            SyncLock Me
                Try
                    socket.Send(frame)
                Catch ex As Exception
                End Try
            End SyncLock
        End Sub
    End Class

    ''' <summary>A media connection (type 4 live, 6 replay) with the stream running on it.</summary>
    Private Class cLink
        Public socket As Socket
        Public streaming As Boolean
        Public tonephase As Integer
    End Class

    Sub Main(ByVal args() As String)
        Dim mode As String = If(args.Length > 0, args(0), "all")
        datafolder = If(args.Length > 1, args(1), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "serverdata"))
        If mode <> "record" Then
            File.Delete(sessionsfile)
            listen(mMain.ADMINISTRATORPORT)
        End If
        If mode <> "admin" Then listen(mMain.SERVERPORT)
        Console.WriteLine("server stand-in ({0}) ready; a line typed here is sent to every connected program", mode)
        Do
            Dim line As String = Console.ReadLine()
            If line Is Nothing Then
                Thread.Sleep(Timeout.Infinite)
            ElseIf line.Trim <> String.Empty Then
                ' "@N line" goes only to the connections of recording server N.
                Dim target As Integer = If(line.StartsWith("@"), CInt(line.Substring(1, line.IndexOf(" ") - 1)), 0)
                If target > 0 Then line = line.Substring(line.IndexOf(" ") + 1)
                For Each client As cClient In clientlist()
                    If target = 0 OrElse (client.kind = 3 AndAlso client.serverid = target) Then client.Send(ASplit(0, line.Trim))
                Next
            End If
        Loop
    End Sub

    Private Function clientlist() As cClient()
        SyncLock clients
            Return clients.ToArray
        End SyncLock
    End Function

    Private Sub listen(ByVal port As Integer)
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim acceptor As New Thread(Sub()
                                       Do
                                           Dim socket As Socket = listener.AcceptSocket()
                                           Dim worker As New Thread(Sub() serve(socket, port))
                                           worker.IsBackground = True
                                           worker.Start()
                                       Loop
                                   End Sub)
        acceptor.IsBackground = True
        acceptor.Start()
    End Sub

    Private Sub serve(ByVal socket As Socket, ByVal port As Integer)
        Dim word(7) As Byte
        If Not cMobileCommander.ReadExact(socket, word, 4) Then Return
        Dim kind As Integer = BitConverter.ToInt32(word, 0)
        If kind = 4 Or kind = 6 Then
            Dim link As New cLink With {.socket = socket}
            Dim id As Long = Interlocked.Increment(lastconnectionid)
            SyncLock links
                links(id) = link
            End SyncLock
            socket.Send(BitConverter.GetBytes(id))
            While cMobileCommander.ReadExact(socket, word, 1)
            End While
            link.streaming = False
            SyncLock links
                links.Remove(id)
            End SyncLock
        Else
            Dim client As New cClient With {.socket = socket, .kind = kind}
            SyncLock clients
                clients.Add(client)
            End SyncLock
            Dim body() As Byte
            While cMobileCommander.ReadExact(socket, word, 4)
                ReDim body(BitConverter.ToInt32(word, 0) - 1)
                If Not cMobileCommander.ReadExact(socket, body, body.Length) Then Exit While
                Dim values() As String = cMobileCommander.DecodeFrame(client.crypt, body)
                Console.WriteLine("[{0}] {1}", port, String.Join(" ", values, 2, values.Length - 2))
                Try
                    handle(client, values)
                Catch ex As Exception
                    Console.WriteLine("  refused: " & ex.Message)
                End Try
            End While
            SyncLock clients
                clients.Remove(client)
            End SyncLock
        End If
        socket.Close()
    End Sub

    Private Sub handle(ByVal client As cClient, ByVal values() As String)
        Select Case values(2) & " " & values(3)
            Case "user login"
                login(client, values(4), values(5))
            Case "dataset get"
                If values(4) = "madministrator" Then
                    client.Send("dataset", "get", "madministrator", File.ReadAllText(Path.Combine(datafolder, "madministrator.xml")), client.sessionid)
                ElseIf values(4) = "mserver" Then
                    client.serverid = CInt(values(6))
                    client.sessionkey = findsessionkey(values(9))
                    Dim datafile As String = Path.Combine(datafolder, "mserver" & values(6) & ".xml")
                    If File.Exists(datafile) And client.sessionkey IsNot Nothing Then
                        client.Send("dataset", "get", "mserver", File.ReadAllText(datafile), "ok")
                    Else
                        client.Send("dataset", "get", "mserver", String.Empty, "refused")
                    End If
                End If
            Case "media open"
                Dim link As cLink = findlink(CLng(values(7)))
                If link IsNot Nothing Then
                    link.streaming = True
                    Dim stream As Integer = CInt(values(8))
                    Dim worker As New Thread(Sub() streamlive(client, link, CShort(values(6)), CInt(values(9)), stream = 2, stream <> 2 And values(10) <> "1"))
                    worker.IsBackground = True
                    worker.Start()
                End If
            Case "media close"
                Dim link As cLink = findlink(CLng(values(7)))
                If link IsNot Nothing Then link.streaming = False
            Case "media loadstatsm"
                Dim limit As Integer = CInt(ASplit(0, values(7).Replace(":", " "))(1))
                client.Send("media", "loadstatsm", values(4), values(5), values(6), mRecordings.Statistics(loadrecordings, CShort(values(4)), Date.Today, limit))
            Case "media loadeventsm"
                client.Send("media", "loadeventsm", values(4), values(5), values(6), values(7), mRecordings.Events(loadrecordings, client.serverid, CShort(values(4)), CLng(values(5)), CLng(values(6))))
            Case "media loadsamplem"
                Dim link As cLink = findlink(CLng(values(6)))
                Dim time As Date = If(values(9) = "1", Date.FromFileTimeUtc(CLng(values(5))), New Date(CLng(values(5)), DateTimeKind.Local))
                If link IsNot Nothing Then
                    SyncLock link
                        sendsample(client, link, makeframe(CShort(values(4)), "REC", time), 0, 1, CShort(values(4)), time)
                        If (CInt(values(7)) And 65536) <> 0 Then sendsample(client, link, maketone(link, 400), 1, 1, CShort(values(4)), time)
                    End SyncLock
                End If
        End Select
    End Sub

    Private Sub login(ByVal client As cClient, ByVal name As String, ByVal password As String)
        Dim administrator As New cMAdministratorDataSet
        administrator.ReadXml(Path.Combine(datafolder, "madministrator.xml"))
        For Each line As String In File.ReadAllLines(Path.Combine(datafolder, "logins.txt"))
            Dim login() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
            If line.StartsWith("#") OrElse login.Length < 3 OrElse login(0) <> name OrElse login(1) <> password Then Continue For
            Dim user As cMAdministratorDataSet.USERSRow = CType(administrator.USERS.Select("id=" & login(2))(0), cMAdministratorDataSet.USERSRow)
            Dim sessionid As Long = random.Next(1, Integer.MaxValue)
            client.sessionid = CStr(sessionid)
            Dim key As String = Convert.ToBase64String(cCrypt.GenerateKey())
            File.AppendAllText(sessionsfile, sessionid & " " & key & Environment.NewLine)
            client.Send("user", "login", "ok", login(2), CStr(user.internalid), CStr(user.groupid), If(login.Length > 3, login(3), "PROFESSIONAL"), user.rights, "DEMO", _
                        "0", "8080", String.Empty, String.Empty, "3.43.0", String.Empty, "0", "0", CStr(sessionid), key, String.Empty, String.Empty, String.Empty, "0")
            Return
        Next
        client.Send("user", "login", "badlogin", "0", "0", String.Empty, String.Empty, String.Empty, "DEMO")
    End Sub

    Private Function findsessionkey(ByVal sessionid As String) As Byte()
        If Not File.Exists(sessionsfile) Then Return Nothing
        For Each line As String In File.ReadAllLines(sessionsfile)
            Dim parts() As String = line.Split(" "c)
            If parts(0) = sessionid Then Return Convert.FromBase64String(parts(1))
        Next
        Return Nothing
    End Function

    Private Function findlink(ByVal connectionid As Long) As cLink
        SyncLock links
            If links.ContainsKey(connectionid) Then Return links(connectionid)
        End SyncLock
        Return Nothing
    End Function

    Private Function loadrecordings() As String()
        Return File.ReadAllLines(Path.Combine(datafolder, "recordings.txt"))
    End Function

    ''' <summary>
    ''' Live stream: a frame at the asked rate (5 per second by default) and, where wanted, 100 ms of
    ''' tone every 100 ms, until media close or the connection ends.
    ''' </summary>
    Private Sub streamlive(ByVal client As cClient, ByVal link As cLink, ByVal deviceid As Short, ByVal framerate As Integer, ByVal audioonly As Boolean, ByVal withaudio As Boolean)
        Dim interval As Integer = 1000 \ If(framerate > 0, framerate, 5)
        Dim nextframe As Date = Date.Now
        Dim relative As Long
        While link.streaming
            SyncLock link
                If audioonly Or withaudio Then sendsample(client, link, maketone(link, 800), 1, 1, deviceid, Date.Now, relative)
                If Not audioonly AndAlso Date.Now >= nextframe Then
                    sendsample(client, link, makeframe(deviceid, "LIVE", Date.Now), 0, 1, deviceid, Date.Now, relative)
                    nextframe = nextframe.AddMilliseconds(interval)
                End If
            End SyncLock
            relative += 1000000
            Thread.Sleep(If(audioonly Or withaudio, 100, interval))
        End While
    End Sub

    Private Sub sendsample(ByVal client As cClient, ByVal link As cLink, ByVal data() As Byte, ByVal mediatype As Byte, ByVal subtype As Byte, ByVal deviceid As Short, ByVal time As Date, Optional ByVal relative As Long = 0)
        Dim sample() As Byte = mRecordings.Sample(data, mediatype, subtype, deviceid, time, relative, client.sessionkey)
        Try
            link.socket.Send(sample)
        Catch ex As Exception
            link.streaming = False
        End Try
    End Sub

    Private Function makeframe(ByVal deviceid As Short, ByVal label As String, ByVal time As Date) As Byte()
        Using picture As New Bitmap(320, 240)
            Using graphics As Graphics = Graphics.FromImage(picture)
                graphics.Clear(Color.FromArgb(40, 60 + deviceid * 30 Mod 160, 90))
                graphics.FillRectangle(Brushes.Orange, CInt(time.Millisecond / 1000 * 300), 200, 20, 20)
                Using font As New Font(FontFamily.GenericSansSerif, 14)
                    graphics.DrawString(label & " device " & deviceid, font, Brushes.White, 10, 20)
                    graphics.DrawString(time.ToString("yyyy-MM-dd HH:mm:ss"), font, Brushes.White, 10, 60)
                End Using
            End Using
            Using jpeg As New MemoryStream
                picture.Save(jpeg, ImageFormat.Jpeg)
                Return jpeg.ToArray
            End Using
        End Using
    End Function

    ''' <summary>
    ''' G.711 mu-law 8 kHz samples of a 440 Hz tone, continuing the phase of the link.
    ''' </summary>
    Private Function maketone(ByVal link As cLink, ByVal count As Integer) As Byte()
        Dim tone(count - 1) As Byte
        For i As Integer = 0 To count - 1
            tone(i) = mRecordings.MuLaw(CShort(8000 * Math.Sin(2 * Math.PI * 440 * (link.tonephase + i) / 8000)))
        Next
        link.tonephase = (link.tonephase + count) Mod 8000
        Return tone
    End Function

End Module
