Imports System.IO

Public Class LiveTests

    ''' <summary>
    ''' Gets the timestamp of the frame the viewer holds by calling Snapshot and keeping only its
    ''' ByRef time. Comparing two reads shows whether a newer frame has arrived.
    ''' </summary>
    Private Function frametime(ByVal viewer As ucLiveViewer2) As Long
        Dim time As Long
        viewer.Snapshot(time, 0)
        Return time
    End Function

    <Fact>
    Public Sub LiveShowsTheFramesOfTheChosenCamera()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim viewer As ucLiveViewer2 = host.OpenLive(1001)
            Assert.True(server.Printed("media open 1 101 1 "))
            Dim first As Long = frametime(viewer)
            ' Pumping until the time grows shows that frames keep arriving after the first one.
            Assert.True(cHost.Pump(Function() frametime(viewer) > first))
            ' Frames are fitted to the panel with their aspect ratio kept (320x240 in 240x212).
            Dim surface As Control = CType(cHost.[Get](viewer, "IcImageSurface1"), Control)
            Assert.True(surface.Visible)
            ' Width is the limit: 240 / 320 = 0.75, so the height becomes 240 × 0.75 = 180, which
            ' is under the 212 available.
            Assert.Equal(New Size(240, 180), surface.Size)
            host.Call("selectcontents", 0, 0)
            ' The close for camera 1 must be printed before the view of camera 2 is opened.
            Assert.True(cHost.Pump(Function() server.Printed("media close 1 101 1 ")))
            host.OpenLive(1002)
            Assert.True(server.Printed("media open 1 101 2 "))
        End Using
    End Sub

    <Fact>
    Public Sub StatusTextsForNoServerNotConnectedAndNoDevice()
        Using admin As New cServerProcess("admin"), host As New cHost
            ' The record server is created outside the Using, so it can be disposed partway
            ' through the test.
            Dim record As New cServerProcess("record")
            host.SignIn("guard", "guard")
            host.WaitForDevices(2)
            Dim viewer As ucLiveViewer2 = CType(host.Member("UcLiveViewer21"), ucLiveViewer2)
            Dim label As Control = CType(cHost.[Get](viewer, "Label1"), Control)
            viewer.OpenMedia(0, -1, 2, 1)
            Assert.Equal("No device", label.Text)
            viewer.OpenMedia(5, -1, 1, 1)
            Assert.Equal("No server", label.Text)
            record.Dispose()
            ' Disposing the record server takes servers(0) offline, which the pump waits for.
            Assert.True(cHost.Pump(Function() Not mMain.servers(0).online))
            host.SelectDevice(1001)
            host.Call("selectcontents", 1, 0)
            ' Once the server is offline, opening a device shows the not-connected text in the
            ' same label.
            Assert.Equal("Server not connected", label.Text)
            Assert.True(label.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub DigitalZoomButtonsKeysArrowsAndDragging()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim viewer As ucLiveViewer2 = host.OpenLive(1001)
            Dim source As Func(Of Rectangle) = Function() New Rectangle(CInt(cHost.[Get](viewer, "sourcex")), CInt(cHost.[Get](viewer, "sourcey")), CInt(cHost.[Get](viewer, "sourcewidth")), CInt(cHost.[Get](viewer, "sourceheight")))
            Assert.Equal(New Rectangle(0, 0, 320, 240), source())
            host.Call("UcImageButton1_MouseDown", host.Member("UcImageButton1"), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            ' One zoom step keeps 90% of the source and centres it: 320 × 0.9 = 288 with 16 pixels
            ' cut on each side, and 240 × 0.9 = 216 with 12 cut on each side.
            Assert.Equal(New Rectangle(16, 12, 288, 216), source())
            Dim surface As Control = CType(cHost.[Get](viewer, "IcImageSurface1"), Control)
            cHost.Press(surface, Keys.D1)
            ' Key 1 zooms in again, from 288 to 260 and from 216 to 194, re-centred at (320 - 260)
            ' / 2 = 30 and (240 - 194) / 2 = 23.
            Assert.Equal(New Rectangle(30, 23, 260, 194), source())
            cHost.Press(surface, Keys.Left)
            ' Left moves X from 30 to 0 and keeps the size.
            Assert.Equal(New Rectangle(0, 23, 260, 194), source())
            cHost.Press(surface, Keys.Up)
            ' Up moves Y from 23 to 46 and keeps the size.
            Assert.Equal(46, source().Y)
            ' Dragging right of the centre pans right while the button is held.
            cHost.CallOn(viewer, "mouseleftdownhandler", 0, 230, 90)
            Assert.True(cHost.Pump(Function() source().X > 0))
            ' Releasing the button ends the drag pan before the zoom-out button is pressed.
            cHost.CallOn(viewer, "mouseleftuphandler", 0)
            host.Call("UcImageButton2_MouseDown", host.Member("UcImageButton2"), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            ' The zoom-out button widens the source beyond the 260 set by the last zoom in.
            Assert.True(source().Width > 260)
        End Using
    End Sub

    <Fact>
    Public Sub PtzCommandsUseTheSpeedTableAndThePriority()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim viewer As ucLiveViewer2 = host.OpenLive(1002)
            Dim presets As ComboBox = CType(host.Control("ComboBox1"), ComboBox)
            ' The PTZ camera's presets are listed as number, dash, name.
            Assert.Equal({"1 - Gate", "2 - Road"}, presets.Items.Cast(Of String).ToArray)
            Dim surface As Control = CType(cHost.[Get](viewer, "IcImageSurface1"), Control)
            cHost.Press(surface, Keys.Up)
            cHost.Press(surface, Keys.Up, True)
            cHost.Press(surface, Keys.Left)
            host.Call("UcImageButton1_MouseDown", host.Member("UcImageButton1"), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            host.Call("UcImageButton1_MouseUp", host.Member("UcImageButton1"), New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
            ' A drag three steps right of the centre reads column 2 of the sensitivity 9 row.
            ' Moving commands may be dropped while four are queued, so the drag comes a moment later.
            cHost.Wait(300)
            host.Call("ptzpantilthandler", 3, -3, 1)
            presets.SelectedIndex = 1
            ' The expected lines follow the actions in order: Up gives 0 47, the second Up press 0
            ' 0, Left -47 0, the zoom button down 50 and up 0, the drag 12 -12, and preset index 1
            ' gives gotopreset 2. Every line ends with 1 101 5.
            For Each line As String In {"ptz pantilt 2 0 47 1 101 5", "ptz pantilt 2 0 0 1 101 5", "ptz pantilt 2 -47 0 1 101 5", "ptz zoom 2 50 1 101 5", "ptz zoom 2 0 1 101 5", "ptz pantilt 2 12 -12 1 101 5", "ptz gotopreset 2 2 0 80 1 101 5"}
                ' Each line is waited for separately, and the server output is shown if the wait
                ' fails.
                Assert.True(cHost.Pump(Function() server.Printed(line)), server.Output())
            Next
        End Using
    End Sub

    <Fact>
    Public Sub OutputButtonPulsesItsOutput()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            host.OpenLive(1001)
            CType(host.Member("NumericUpDown2"), NumericUpDown).Value = 7
            CType(host.Control("Button11"), Button).PerformClick()
            ' The value 7 set in NumericUpDown2 appears in the pulse command printed for device 1.
            Assert.True(cHost.Pump(Function() server.Printed("output pulse 1 7 7")))
        End Using
    End Sub

    <Fact>
    Public Sub SnapshotSavesTheFrameNamedByItsTime()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim viewer As ucLiveViewer2 = host.OpenLive(1001)
            ' Refusing video keeps the held frame fixed, so the time read below still belongs to
            ' the frame that the button saves.
            viewer.RefuseVideo = True
            ' Each run gets a new folder, so the first save takes the plain name and the second
            ' save gets the _2 suffix.
            mMain.localsnapshotfolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "snapshots" & Guid.NewGuid.ToString("N")) & "\"
            Dim time As Long = frametime(viewer)
            ' The frame time is a UTC file time, and the file name is that time in local time,
            ' formatted as yyMMdd_HHmmss.
            Dim name As String = Date.FromFileTimeUtc(time).ToLocalTime.ToString("yyMMdd_HHmmss")
            CType(host.Control("Button7"), Button).PerformClick()
            CType(host.Control("Button7"), Button).PerformClick()
            Assert.Equal({"Snapshot saved: " & name & ".jpg.", "Snapshot saved: " & name & "_2.jpg."}, cHost.Messages.ToArray)
            Using picture As New Bitmap(mMain.localsnapshotfolder & name & "_2.jpg")
                ' The saved picture keeps the full 320-pixel width of the frame.
                Assert.Equal(320, picture.Width)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub SettingsApplyToTheNextLiveView()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            host.Call("menuitemsetup_Click", Nothing, EventArgs.Empty)
            Assert.True(host.Control("panelsetup").Visible)
            CType(host.Member("RadioButton2"), RadioButton).Checked = True
            CType(host.Member("NumericUpDown1"), NumericUpDown).Value = 3
            CType(host.Member("CheckBox1"), CheckBox).Checked = False
            host.Control("TextBox4").Text = " pictures "
            CType(host.Control("Button2"), Button).PerformClick()
            ' The folder text is trimmed and ends with a backslash.
            Assert.Equal("pictures\", mMain.localsnapshotfolder)
            Dim viewer As ucLiveViewer2 = host.OpenLive(1001)
            ' The 3 entered in NumericUpDown1 appears in the stream parameters printed when the
            ' next live view opens.
            Assert.True(server.Printed("media open 1 101 1 ") AndAlso server.Printed(" 1 3 1"))
            ' Without the aspect ratio the frame fills the panel.
            Assert.Equal(New Size(240, 212), CType(cHost.[Get](viewer, "IcImageSurface1"), Control).Size)
        End Using
    End Sub

    <Fact>
    Public Sub FullScreenByMenuLeftByEnterOrDoubleClick()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim viewer As ucLiveViewer2 = host.OpenLive(1001)
            host.Call("menuitemfull_Click", Nothing, EventArgs.Empty)
            ' Full screen removes the form's menu and hides the PTZ panel, so the viewer takes the
            ' whole height of the live panel.
            Assert.Null(host.Form.Menu)
            Assert.False(host.Control("panelvideoliveptz").Visible)
            Assert.Equal(host.Control("panelvideolive").Height, viewer.Height)
            host.Call("fObserver_KeyDown", host.Form, New KeyEventArgs(Keys.Enter))
            Assert.NotNull(host.Form.Menu)
            ' Enter brings back the menu and the viewer's normal height of 212.
            Assert.Equal(212, viewer.Height)
            host.Call("menuitemfull_Click", Nothing, EventArgs.Empty)
            ' Double-clicking the viewer also leaves full screen.
            host.Call("viewerdoubleclickhandler", viewer)
            Assert.NotNull(host.Form.Menu)
        End Using
    End Sub

End Class
