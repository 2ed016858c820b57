''' <summary>
''' Checks how the client follows lines that the server process pushes while a live view is open.
''' Device add, update and removal show in the tree and in the STREAMS table. Preset changes update
''' the PTZ list. Rights and group changes empty or refill the tree and close or reopen the picture,
''' and a logoff hides the form. Each test pushes lines and then pumps the message loop until the
''' visible state matches.
''' </summary>
Public Class PushTests

    ''' <summary>
    ''' This is the text form of Integer.MinValue, used as filler fields in the pushed configuration
    ''' update.
    ''' </summary>
    Private Const NA As String = "-2147483648"

    Private Function live(ByVal server As cServerProcess, ByVal user As String, ByVal devices As Integer, ByVal tag As Integer) As cHost
        Dim host As cHost = cHost.SignedIn(user, devices)
        host.OpenLive(tag)
        Return host
    End Function

    ''' <summary>
    ''' Returns the texts of the first root's child nodes in the device tree.
    ''' </summary>
    Private Function devices(ByVal host As cHost) As String()
        Return host.Tree().Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray
    End Function

    <Fact>
    Public Sub DeviceAddUpdateAndRemoveFollowInTheTree()
        Using server As New cServerProcess, host As cHost = live(server, "admin", 5, 1001)
            server.Push("@1 device add 7 Garden 1 10.0.0.17 80 user pass 0 1 10 5 token")
            Assert.True(cHost.Pump(Function() devices(host).Contains("7 - Garden")))
            host.SelectDevice(1007)
            ' Selecting tag 1007 prepares device 7, and the second root then holds one node.
            Assert.Equal(CShort(7), host.Member("preparedeviceid"))
            Assert.Equal(1, host.Tree().Nodes(1).Nodes.Count)
            ' The update places runs of the NA value around ##NA, and only the new name is
            ' checked.
            server.Push("@1 device update configuration 0 7 Lawn " & String.Join(" ", Enumerable.Repeat(NA, 4)) & " ##NA " & String.Join(" ", Enumerable.Repeat(NA, 6)))
            Assert.True(cHost.Pump(Function() devices(host).Contains("7 - Lawn")))
            server.Push("@1 device update videostream 0 7 2 " & String.Join(" ", Enumerable.Repeat("0", 12)))
            ' Device 7's STREAMS row takes media type 2 from the videostream update.
            Assert.True(cHost.Pump(Function() mMain.servers(0).serverdataset.STREAMS.Select("deviceid=7")(0)("mediatypeid").Equals(2)))
            server.Push("@1 device removebatch 7")
            Assert.True(cHost.Pump(Function() Not devices(host).Contains("7 - Lawn")))
            ' After the removal, four devices are left.
            Assert.Equal(4, devices(host).Length)
        End Using
    End Sub

    <Fact>
    Public Sub PresetSetAndDeletedFollowInTheOpenPtzView()
        Using server As New cServerProcess, host As cHost = live(server, "admin", 5, 1002)
            Dim presets As ComboBox = CType(host.Control("ComboBox1"), ComboBox)
            server.Push("@1 ptzconfig setpreset 2 3 0 Tower 1 101")
            Assert.True(cHost.Pump(Function() presets.Items.Contains("3 - Tower")))
            ' Two spaces leave the name empty, which deletes the preset.
            server.Push("@1 ptzconfig setpreset 2 3 0  1 101")
            ' Deleting preset 1 as well leaves only preset 2.
            server.Push("@1 ptzconfig setpreset 2 1 0  1 101")
            Assert.True(cHost.Pump(Function() presets.Items.Count = 1 AndAlso presets.Items(0).Equals("2 - Road")))
        End Using
    End Sub

    <Theory>
    <InlineData("@1 system restrict 1 101 1 000000000000 1", "@1 system restrict 1 101 ALL 0 0")>
    <InlineData("user rights 1 101 00000000000000000000000 1 0", "user rights 1 101 11111101110011111001111 5 0")>
    Public Sub TakingTheLiveRightEmptiesTheTreeAndClosesThePicture(ByVal take As String, ByVal give As String)
        Using server As New cServerProcess, host As cHost = live(server, "admin", 5, 1001)
            Dim viewer As ucLiveViewer2 = CType(host.Member("UcLiveViewer21"), ucLiveViewer2)
            Dim label As Control = CType(cHost.[Get](viewer, "Label1"), Control)
            server.Push(take)
            Assert.True(cHost.Pump(Function() host.Tree().Nodes(0).Nodes.Count = 0))
            ' Losing the right sets MediaStatus to -3 and the label to No device. The second push
            ' restores the four devices and brings the status back to 2.
            Assert.Equal(-3, viewer.MediaStatus)
            Assert.Equal("No device", label.Text)
            server.Push(give)
            Assert.True(cHost.Pump(Function() host.Tree().Nodes(0).Nodes.Count = 4 AndAlso viewer.MediaStatus = 2))
        End Using
    End Sub

    <Fact>
    Public Sub GroupChangesReachTheirMembers()
        Using server As New cServerProcess, host As cHost = live(server, "operator", 4, 1001)
            Dim count As Func(Of Integer) = Function() host.Tree().Nodes(0).Nodes.Count
            ' Without its group the operator has only its own rights, which show nothing.
            server.Push("user removegroup 1")
            Assert.True(cHost.Pump(Function() count() = 0))
            server.Push("user addgroup 5 205 Night Night")
            server.Push("user updategroup 3 103 5 EMPTY EMPTY")
            ' Putting user 3 into group 5 brings back the four devices.
            Assert.True(cHost.Pump(Function() count() = 4))
            server.Push("user rightsgroup 5 205 00000000000000000000000 1 0")
            Assert.True(cHost.Pump(Function() count() = 0))
            server.Push("user addgroup 6 206 Day Day")
            ' The user is moved to groups 5 and 6 before group 6 is made dynamic, after which the
            ' four devices return.
            server.Push("user updategroup 3 103 5 6 EMPTY")
            server.Push("user dynamicgroup 6 3 103")
            Assert.True(cHost.Pump(Function() count() = 4))
            Assert.Equal(6, mMain.globaldynamicgroupid)
        End Using
    End Sub

    <Fact>
    Public Sub LogoffEndsTheProgramOnlyForThisUser()
        Using server As New cServerProcess, host As cHost = live(server, "admin", 5, 1001)
            server.Push("user logoff 2 102")
            ' A logoff for user 2 102 leaves the form visible after half a second.
            cHost.Wait(500)
            Assert.True(host.Form.Visible)
            server.Push("user logoff 1 101")
            Assert.True(cHost.Pump(Function() Not host.Form.Visible))
            ' The client answers its own logoff with a logout for 1 101.
            Assert.True(cHost.Pump(Function() server.Printed("user logout 1 101")))
        End Using
    End Sub

End Class
