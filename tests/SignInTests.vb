''' <summary>
''' Drives the sign-in window through cHost and checks the texts, focus, tree contents and mMain
''' globals that result. Most tests run against a server process from cServerProcess and sign in
''' with cHost.SignIn or cHost.SignedIn, both of which select English first, so the asserted texts
''' are the English ones. LoginResultsAndTheirRescues runs without a server and calls
''' handleuserlogin directly with each reply. Where a test uses both a server and a host in one
''' Using, the server is listed first, so the window is disposed before the process is killed.
''' </summary>
Public Class SignInTests

    <Fact>
    Public Sub EmptyFieldTakesTheFocusAndNothingIsSent()
        Using host As New cHost
            ' Index 0 is the language SignIn also selects (English), which brings up the login
            ' fields.
            host.Call("selectlanguage", 0)
            host.Control("TextBox1").Text = "admin"
            ' Only the user name is filled, so this click meets an empty password field.
            CType(host.Control("Button1"), Button).PerformClick()
            ' A short pump lets the click's focus change, and any sign-in work it queued, run
            ' before the asserts.
            cHost.Wait(100)
            ' TextBox2 is the field SignIn fills with the password, so focus lands on the empty
            ' one.
            Assert.Same(host.Control("TextBox2"), host.Form.ActiveControl)
            Assert.False(mMain.mainopened)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsTheBadLoginText()
        ' The server runs in its default all mode, so the refusal comes from the password and not
        ' from a missing server.
        Using server As New cServerProcess, host As New cHost
            ' SignIn's result is not asserted: it also returns True when Button1 is enabled again
            ' after a refusal.
            host.SignIn("admin", "wrong")
            Assert.Equal("Wrong user name or password.", host.Control("Label7").Text)
            ' Of the two conditions SignIn waits on, only the enabled button holds here; the list
            ' panel stays hidden.
            Assert.True(host.Control("Button1").Enabled)
            Assert.False(host.Control("panellist").Visible)
        End Using
    End Sub

    <Fact>
    Public Sub UnknownServerAndNoServerShowTheirTexts()
        Using host As New cHost
            ' The .invalid top-level domain is reserved and never resolves, which gives the
            ' not-found text.
            host.SignIn("admin", "admin", "no-such-server.invalid")
            Assert.Equal("Server not found.", host.Control("Label7").Text)
            host.SignIn("admin", "admin", "127.0.0.1")
            Assert.Equal("The server is not responding.", host.Control("Label7").Text)
            Assert.True(host.Control("Button1").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub TreeShowsPermittedServersByProfileAndTheirCameras()
        ' SignedIn has already waited until five devices show across the whole tree.
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim tree As TreeView = host.Tree()
            ' Server and camera nodes read as the id, a dash and the name.
            Assert.Equal({"1 - Building A", "2 - Building B", "3 - Archive"}, tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
            Assert.Equal({"1 - Entrance", "2 - Parking PTZ", "3 - Hall", "4 - Office"}, tree.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
            ' Building B connects by its REMOTE profile; the Archive's profile NO never connects.
            Assert.Equal(1, tree.Nodes(1).Nodes.Count)
            Assert.False(mMain.servers(2).online)
            ' The tag follows SelectDevice's rule, server id * 1000 + device id, so 2001 is device
            ' 1 of server id 2.
            host.SelectDevice(2001)
            Assert.Equal(CShort(1), host.Member("prepareservercontext"))
            Assert.Equal(CShort(1), host.Member("preparedeviceid"))
            ' The administration dataset sent again (a settings change) replaces the old rows.
            host.Call("handledatasetgetmadministrator", IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "serverdata", "madministrator.xml")), mMain.globalsessionid)
            Assert.Equal(3, mMain.madministratordataset.SERVERS.Rows.Count)
            ' After the replay, both connected servers must come back online and the count must
            ' return to exactly five devices, so none are lost or duplicated.
            Assert.True(cHost.Pump(Function() mMain.servers(0).online AndAlso mMain.servers(1).online AndAlso host.WaitForDevices(5)))
            Assert.Equal(3, tree.Nodes.Count)
        End Using
    End Sub

    <Fact>
    Public Sub RestrictionsLimitTheCamerasOfAUser()
        ' The password is again the user name; the restrictions leave this user two cameras on one
        ' server.
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("guard", 2)
            Assert.Equal(1, host.Tree().Nodes.Count)
            Assert.Equal({"1 - Entrance", "4 - Office"}, host.Tree().Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray)
            ' Camera 4 (Office) is listed in the tree but lacks OUTPUTS, while camera 1 has it, so
            ' being shown and holding output rights are separate checks.
            Assert.False(mMain.GetCameraPermission(False, 0, 4, mMain.CameraPermissions.OUTPUTS))
            Assert.True(mMain.GetCameraPermission(False, 0, 1, mMain.CameraPermissions.OUTPUTS))
        End Using
    End Sub

    ''' <summary>
    ''' Each row gives the reply's result word, update code, server version, lower-version flag and
    ''' edition, then the expected sign-in and text. The first two rows sign in despite badversion:
    ''' update code 1 with 3.9.5, and code 2 with 3.1.0 when lower versions are accepted. Row three,
    ''' code 1 with 3.9.4, is refused. An ok result on the LICENSE edition still ends in Access
    ''' denied.
    ''' </summary>
    <Theory>
    <InlineData("badversion", 1, "3.9.5", False, "PROFESSIONAL", True, "")>
    <InlineData("badversion", 2, "3.1.0", True, "PROFESSIONAL", True, "")>
    <InlineData("badversion", 1, "3.9.4", False, "PROFESSIONAL", False, "Incompatible version.")>
    <InlineData("badnumber", 0, "3.9.5", False, "PROFESSIONAL", False, "Too many users are signed in.")>
    <InlineData("badlicense", 0, "3.9.5", False, "PROFESSIONAL", False, "The server licence does not allow this login.")>
    <InlineData("badaccess", 0, "3.9.5", False, "PROFESSIONAL", False, "Access denied.")>
    <InlineData("ok", 0, "3.9.5", False, "LICENSE", False, "Access denied.")>
    Public Sub LoginResultsAndTheirRescues(ByVal result As String, ByVal updatecode As Integer, ByVal version As String, ByVal acceptlower As Boolean, ByVal edition As String, ByVal signedin As Boolean, ByVal text As String)
        Using host As New cHost
            host.Call("selectlanguage", 0)
            ' The cHost constructor set maincommander to Nothing, so a commander is put there
            ' before the reply is handled.
            mMain.maincommander = New cMobileCommander(1, "test", "test", 0)
            ' The label is cleared and the button disabled, as a click would leave them, so the
            ' asserts see only what handleuserlogin sets.
            host.Control("Label7").Text = String.Empty
            host.Control("Button1").Enabled = False
            ' 7 is the user id that must appear in globaluserid on success; cHost reset it to 0,
            ' which stays on failure.
            host.Call("handleuserlogin", result, 7, 107, "", edition, "1111", "DEMO", updatecode, 8080, "", "", version, "", 0, 0, 5L, "", acceptlower)
            Assert.Equal(If(signedin, 7, 0), mMain.globaluserid)
            Assert.Equal(text, host.Control("Label7").Text)
            Assert.Equal(Not signedin, host.Control("Button1").Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub LostRecordingServerReturnsByItsWatchdog()
        ' Only the admin process is in the Using; the record process is held in a variable so it
        ' can be killed and started again mid-test.
        Using admin As New cServerProcess("admin"), host As New cHost
            Dim record As New cServerProcess("record")
            Assert.True(host.SignIn("admin", "admin"))
            Assert.True(host.WaitForDevices(5))
            record.Dispose()
            Assert.True(cHost.Pump(Function() Not mMain.servers(0).online))
            ' Shortening the watchdog interval lets the reconnection happen within Pump's default
            ' 8000 ms.
            mMain.servers(0).serverwatchdog.Interval = 300
            record = New cServerProcess("record")
            ' Being online is not enough: the first server node must list its four cameras again.
            Assert.True(cHost.Pump(Function() mMain.servers(0).online AndAlso host.Tree().Nodes(0).Nodes.Count = 4))
            ' The restarted process is outside the Using, so it is disposed here.
            record.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub LostAdministrationServerShowsItsMessage()
        Using record As New cServerProcess("record"), host As New cHost
            ' Here the record process stays up and only the admin process is killed after sign-in.
            Dim admin As New cServerProcess("admin")
            Assert.True(host.SignIn("admin", "admin"))
            admin.Dispose()
            ' The loss message is caught by cHost's answerer timer while Pump runs the message
            ' loop.
            Assert.True(cHost.Pump(Function() cHost.Messages.Contains("The connection to the administration server was lost.")))
            Assert.False(mMain.globaladministratoronline)
        End Using
    End Sub

    <Fact>
    Public Sub DemoInstallationRemindsEveryTwelveMinutes()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            Dim timer As Timer = CType(host.Member("demotimer"), Timer)
            Assert.True(timer.Enabled)
            ' 720000 ms is 12 minutes; the test invokes the tick handler directly instead of
            ' waiting that long.
            Assert.Equal(720000, timer.Interval)
            host.Call("demotimer_Tick", timer, EventArgs.Empty)
            Assert.Contains("This is a demo installation.", cHost.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub CloseAsksThenLogsOut()
        Using server As New cServerProcess, host As cHost = cHost.SignedIn("admin", 5)
            ' The first answer is No, so the form must stay shown; the second is Yes and goes on
            ' to log out.
            cHost.Answer = DialogResult.No
            host.Call("menuitemclose_Click", Nothing, EventArgs.Empty)
            Assert.True(host.Form.Visible)
            cHost.Answer = DialogResult.Yes
            host.Call("menuitemclose_Click", Nothing, EventArgs.Empty)
            ' The question was asked once per click, so it appears twice.
            Assert.Equal({"Do you want to close the application?", "Do you want to close the application?"}, cHost.Messages.ToArray)
            ' The logout counts only once the server process has printed the line it received.
            Assert.True(cHost.Pump(Function() server.Printed("user logout 1 101")))
        End Using
    End Sub

End Class
