''' <summary>
''' Exercises the record overview and playback using the server process's stored data. A grid drills
''' down from days to the 24 hours of a day and then to the two-minute slots of an hour. Each cell
''' carries media, event or bookmark flags, and LinkLabel2 climbs back up one level. Choosing a slot
''' or an event switches to the record video panel, where the replay controller's buttons are
''' checked through the clock label and the lines the server prints.
''' </summary>
Public Class RecordTests

    ''' <summary>
    ''' Reads the grid's private list of cell texts, which holds the current level's labels.
    ''' </summary>
    Private Function cells(ByVal host As cHost) As List(Of String)
        Return CType(cHost.[Get](host.Member("UcSimpleGrid1"), "celltext"), List(Of String))
    End Function

    ''' <summary>
    ''' Reads the status flags of one cell from the grid's private status list, which is indexed
    ''' like the texts.
    ''' </summary>
    Private Function status(ByVal host As cHost, ByVal index As Integer) As mMain.CellStatus
        Return CType(cHost.[Get](host.Member("UcSimpleGrid1"), "cellstatus"), List(Of mMain.CellStatus))(index)
    End Function

    ''' <summary>
    ''' Simulates picking a cell by calling the grid's selection handler with that cell's index and
    ''' text.
    ''' </summary>
    Private Sub choose(ByVal host As cHost, ByVal index As Integer)
        host.Call("UcSimpleGrid1_CellSelected", index, cells(host)(index))
    End Sub

    ''' <summary>
    ''' Signs in, selects device 1 and opens the record overview, then waits until the four day
    ''' cells have arrived.
    ''' </summary>
    Private Function overview(ByVal server As cServerProcess) As cHost
        Dim host As cHost = cHost.SignedIn("admin", 5)
        host.SelectDevice(1001)
        host.Call("menuitemrecord_Click", Nothing, EventArgs.Empty)
        Assert.True(cHost.Pump(Function() cells(host).Count = 4))
        Return host
    End Function

    ''' <summary>
    ''' Parses Label13, the playback clock, as a time of day.
    ''' </summary>
    Private Function clock(ByVal host As cHost) As TimeSpan
        Return TimeSpan.Parse(host.Control("Label13").Text)
    End Function

    <Fact>
    Public Sub OverviewStepsFromDaysToHoursToSlotsAndBack()
        Using server As New cServerProcess, host As cHost = overview(server)
            Dim today As Date = Date.Today
            ' The served data has recordings on four days, labelled day.month: 50 days ago, 3 days
            ' ago, yesterday and today.
            Assert.Equal({today.AddDays(-50), today.AddDays(-3), today.AddDays(-1), today}.Select(Function(d) d.Day & "." & d.Month).ToArray, cells(host).ToArray)
            Assert.Equal(mMain.CellStatus.ISMEDIA Or mMain.CellStatus.ISEVENT, status(host, 3))
            Assert.Equal(mMain.CellStatus.ISMEDIA, status(host, 1))
            ' Index 2 is yesterday. Its 24 hour cells show hour 8 with media and events, hour 9
            ' with media only, and hour 10 empty.
            choose(host, 2)
            Assert.Equal(24, cells(host).Count)
            Assert.Equal(mMain.CellStatus.ISMEDIA Or mMain.CellStatus.ISEVENT, status(host, 8))
            Assert.Equal(mMain.CellStatus.ISMEDIA, status(host, 9))
            Assert.Equal(CType(0, mMain.CellStatus), status(host, 10))
            choose(host, 9)
            ' Hour 9 splits into 30 slots of two minutes each, so slot 14 starts at 14 × 2 = 28
            ' minutes, which is 9:28.
            Assert.Equal(30, cells(host).Count)
            Assert.Equal("9:28", cells(host)(14))
            Assert.Equal(mMain.CellStatus.ISMEDIA, status(host, 14))
            Assert.Equal(CType(0, mMain.CellStatus), status(host, 15))
            host.Call("LinkLabel2_Click", Nothing, EventArgs.Empty)
            Assert.Equal(24, cells(host).Count)
            host.Call("LinkLabel2_Click", Nothing, EventArgs.Empty)
            Assert.Equal(4, cells(host).Count)
            ' In today's hour 8, the two events are listed with time, server, device, source text
            ' and description.
            choose(host, 3)
            choose(host, 8)
            Dim events As ListBox = CType(host.Control("ListBox1"), ListBox)
            Assert.True(cHost.Pump(Function() events.Items.Count = 2))
            Assert.Equal("8:15:30 S1 D1 Motion detection Car at the gate", events.Items(0))
            Assert.Equal("8:40:02 S1 D1 Input 1 Door opened", events.Items(1))
        End Using
    End Sub

    <Fact>
    Public Sub PlaybackFromASlotPlaysPausesRunsBackSkipsAndChangesSpeed()
        Using server As New cServerProcess, host As cHost = overview(server)
            choose(host, 3)
            choose(host, 8)
            ' Slot 5 starts at 5 × 2 = 10 minutes past 8, which matches the 8:10 clock.
            choose(host, 5)
            Dim viewer As ucLiveViewer2 = CType(host.Member("UcLiveViewer22"), ucLiveViewer2)
            Assert.True(host.Control("panelvideorecord").Visible)
            Assert.True(cHost.Pump(Function() CInt(cHost.[Get](viewer, "nativesizeflag")) = 1))
            Assert.Equal(New TimeSpan(8, 10, 0), clock(host))
            Dim controller As Object = host.Member("UcReplayController1")
            ' Button 3 plays, button 2 pauses, button 5 skips ten seconds forward and button 1
            ' runs backwards, as the clock checks below show.
            cHost.CallOn(controller, "UcImageButton3_Click", Nothing, EventArgs.Empty)
            Assert.True(cHost.Pump(Function() clock(host) >= New TimeSpan(8, 10, 2)))
            Assert.True(cHost.Pump(Function() server.Printed("media loadsamplem 1 ") AndAlso server.Printed(" 65536 0 0 0")))
            ' Recorded audio plays at 1:1 forward.
            Dim start As Long = cHost.PcmLength()
            Assert.True(cHost.Pump(Function() cHost.PcmLength() - start > 4000))
            Assert.True(cHost.Played(start).Max() > 5000)
            cHost.CallOn(controller, "UcImageButton2_Click", Nothing, EventArgs.Empty)
            Dim paused As TimeSpan = clock(host)
            cHost.Wait(1200)
            Assert.Equal(paused, clock(host))
            cHost.CallOn(controller, "UcImageButton5_Click", Nothing, EventArgs.Empty)
            Assert.Equal(paused.Add(New TimeSpan(0, 0, 10)), clock(host))
            cHost.CallOn(controller, "UcImageButton1_Click", Nothing, EventArgs.Empty)
            ' Running backwards takes the clock at least two seconds below the point reached by
            ' the ten-second skip.
            Assert.True(cHost.Pump(Function() clock(host) <= paused.Add(New TimeSpan(0, 0, 8))))
            cHost.CallOn(controller, "UcImageButton2_Click", Nothing, EventArgs.Empty)
            CType(host.Control("ComboBox2"), ComboBox).SelectedIndex = 4
            Dim before As TimeSpan = clock(host)
            cHost.CallOn(controller, "UcImageButton3_Click", Nothing, EventArgs.Empty)
            cHost.Wait(1000)
            ' At speed index 4, one second of waiting moves the clock forward by at least three
            ' seconds.
            Assert.True(clock(host) - before >= New TimeSpan(0, 0, 3))
            host.Call("LinkLabel1_Click", Nothing, EventArgs.Empty)
            ' LinkLabel1 leaves playback and returns to the overview panel.
            Assert.True(host.Control("panelrecord").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub PlaybackFromAnEventStartsAtItsTime()
        Using server As New cServerProcess, host As cHost = overview(server)
            choose(host, 3)
            choose(host, 8)
            Dim events As ListBox = CType(host.Control("ListBox1"), ListBox)
            Assert.True(cHost.Pump(Function() events.Items.Count = 2))
            ' Selecting the second event starts playback at that event's own time, 8:40:02.
            events.SelectedIndex = 1
            Assert.True(host.Control("panelvideorecord").Visible)
            Assert.Equal(New TimeSpan(8, 40, 2), clock(host))
            Dim viewer As ucLiveViewer2 = CType(host.Member("UcLiveViewer22"), ucLiveViewer2)
            Assert.True(cHost.Pump(Function() CInt(cHost.[Get](viewer, "nativesizeflag")) = 1))
            Assert.True(server.Printed(" 0 0 1 0"))
        End Using
    End Sub

End Class
