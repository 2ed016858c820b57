' Runs the session side of the viewer form. After a login reply it stores the account data and
' requests the administrator dataset. From that dataset it opens one commander connection for each
' server the user has a profile on. Each server's own dataset is loaded into the cServer entry at
' index id minus 1, and the device tree is built from those datasets with tags that encode both
' server and device. Selecting a device node fills the prepare fields, which selectcontents copies
' into the live or recorded fields when it switches to that view, closing the previous view first.
' Device, stream and preset notifications edit the local dataset copies and rebuild the tree when
' names or membership change.
Imports System.IO

Partial Public Class fObserver
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set while the demo message box is open. A modal box keeps processing messages, so the timer
    ''' can tick again meanwhile, and this flag stops a second box from stacking on the first.
    ''' </summary>
    Private demodialogflag As Boolean

    ''' <summary>
    ''' Device picked in the tree but not yet opened: server context (index into servers, -1 for
    ''' none), device id, and the record offset read from that device's row. treeviewselectcore
    ''' fills these, and openlivevideo and openrecordedvideo copy them.
    ''' </summary>
    Private prepareservercontext As Short
    Private preparedeviceid As Short
    Private prepareoffset As Integer

    ''' <summary>
    ''' Device shown in the live view. closelivevideo sets the context to -1 to mark that no live
    ''' video is open.
    ''' </summary>
    Private liveservercontext As Short
    Private livedeviceid As Short

    ''' <summary>
    ''' Device of the recorded playback. The device id has passed through applyrecordoffset, so it
    ''' can differ from the id picked in the tree, and recordlimit is read for that adjusted id.
    ''' </summary>
    Private recordservercontext As Short
    Private recorddeviceid As Short
    Private recordlimit As Integer

    ''' <summary>
    ''' -1 none yet, 0 list, 1 live, 2 setup, 3 record overview, 4 recorded playback. It is set only
    ''' after the new view has opened.
    ''' </summary>
    Private actualcontents As Integer = -1

    ''' <summary>
    ''' Receives the decoded AES key at the end of a successful login.
    ''' </summary>
    Private audioplayer As cWavePlayer

    Friend WithEvents demotimer As System.Windows.Forms.Timer
    Friend WithEvents panellist As System.Windows.Forms.Panel
    Friend WithEvents panelvideolive As System.Windows.Forms.Panel
    Friend WithEvents UcLiveViewer21 As ucLiveViewer2
    Friend WithEvents panelsetup As System.Windows.Forms.Panel
    Friend WithEvents panelvideorecord As System.Windows.Forms.Panel


    ''' <summary>
    ''' Handles the login reply. A badversion result can still pass: with updatecode 1 when the
    ''' reported server version is at least globalcompatibleversion, or with updatecode 2 when
    ''' acceptlowerversion is set. Any other non-ok result, or the LICENSE edition, closes the main
    ''' commander, shows the localized reason, re-enables the login button and returns. On success
    ''' the account values go to globals and the administrator dataset is requested.
    ''' </summary>
    Private Sub handleuserlogin(ByVal result As String, _
                                ByVal userid As Integer, ByVal userinternalid As Integer, ByVal group As String, ByVal edition As String, ByVal permission As String, ByVal versiontype As String, ByVal updatecode As Integer, _
                                ByVal httpport As Integer, ByVal licensekey As String, ByVal controlcode As String, ByVal version As String, ByVal adminsection As String, ByVal dynamicgroupid As Integer, _
                                ByVal build As Integer, ByVal sessionid As Long, ByVal aesstring As String, ByVal acceptlowerversion As Boolean)

        'Note: acceptlowerversion must have server version 3.42.0.8

        Dim localgatewaysuccess As Boolean

        If result = "badversion" Then
            ' CompareTo returning 0 or more means the reported version is the compatible version
            ' or newer. An empty version string skips the comparison and leaves the flag False.
            If updatecode = 1 And Not version = String.Empty Then
                Dim actualversion As cVersion = cVersion.FromString(version)
                Dim compatibleversion As cVersion = cVersion.FromString(globalcompatibleversion)
                If actualversion.CompareTo(compatibleversion) >= 0 Then
                    localgatewaysuccess = True
                End If
            End If

            'hotfix 3.43.0.1
            If updatecode = 2 And acceptlowerversion Then
                localgatewaysuccess = True
            End If


        End If

        ' Both conditions must hold for a failure. An accepted badversion sets
        ' localgatewaysuccess, so it falls through to the success path even though the result text
        ' is not ok.
        If Not localgatewaysuccess And Not result = "ok" Then
            globaladministratoronline = False
            Call closemaincommander()

            Dim keyvalue As String
            Select Case result
                Case "badlogin"
                    keyvalue = "loginresultbadlogin"
                Case "badlicense"
                    keyvalue = "loginresultbadlicense"
                Case "badversion"
                    keyvalue = "loginresultbadversion"
                Case "badnumber"
                    keyvalue = "loginresultbadnumber"
                Case "badaccess"
                    keyvalue = "loginresultbadaccess"
                Case Else
                    keyvalue = String.Empty
            End Select
            ' Result texts not listed fall to the Else branch and get no dedicated message key.
            Label7.Text = GetText(keyvalue)

            If result = "badaccess" Then
                MsgBox(GetText("loginresultbadaccessinfo"), MsgBoxStyle.Information, "NORTEVIO")
            End If

            If result = "badversion" Then
                MsgBox(GetText("loginresultbadversioninfo"), MsgBoxStyle.Information, "NORTEVIO")
            End If

            Button1.Enabled = True
            Return
        End If

        ' The LICENSE edition is refused even after a successful result, with the same bad-access
        ' text and dialog as a badaccess reply.
        If edition = "LICENSE" Then
            globaladministratoronline = False
            Call closemaincommander()

            Dim keyvalue As String
            keyvalue = "loginresultbadaccess"
            Label7.Text = GetText(keyvalue)
            MsgBox(GetText("loginresultbadaccessinfo"), MsgBoxStyle.Information, "NORTEVIO")
            Button1.Enabled = True
            Return
        End If

        globaluserid = userid
        globaluserinternalid = userinternalid
        globalgroup = group
        globaledition = edition
        globalpermission = permission
        globalversiontype = versiontype

        globalhttpport = httpport
        globalactualsystemversion = version
        globaldynamicgroupid = dynamicgroupid
        globalaesstring = aesstring
        ' A key string that is not valid Base64 does not stop the login. The key becomes an empty
        ' byte array and is still passed to the audio player and the viewers.
        Try
            globalaeskey = Convert.FromBase64String(aesstring)
        Catch ex As System.FormatException
            globalaeskey = New Byte() {}
        End Try

        Select Case globaledition
            Case "HOME" 'Device restriction option. It has been replaced by Professional.

            Case "PROFESSIONAL", "UNLIMITED"


            Case "LICENSE"

        End Select

        If globalversiontype = "DEMO" Then
        End If

        ' globalsessionid is set later, from the session id that comes with the administrator
        ' dataset reply. The audio key update runs after the request has been sent.
        Call getadministratordataset()

        audioplayer.UpdateKey(globalaeskey)

    End Sub

    ''' <summary>
    ''' Asks the main commander for the administrator dataset of the logged-in user, identified by
    ''' the two user ids stored during login.
    ''' </summary>
    Private Sub getadministratordataset()
        Call maincommander.SendCommand({"dataset", "get", "madministrator", cMConvert.ToString(globaluserid), cMConvert.ToString(globaluserinternalid)}, 0, False, 0, False)
    End Sub

    ''' <summary>
    ''' Asks one server's commander for its server dataset. The server id sent is servercontext + 1,
    ''' matching the servers array where index = id - 1. The session id must already be set from the
    ''' administrator dataset.
    ''' </summary>
    Private Sub getserverdataset(ByVal servercontext As Short)
        Call commanders(servercontext).SendCommand({"dataset", "get", "mserver", globalactualsystemversion, cMConvert.ToString(servercontext + 1), cMConvert.ToString(globaluserid), _
                                                    cMConvert.ToString(globaluserinternalid), cMConvert.ToString(globalsessionid)}, 0, False, 0, False)
    End Sub

    ''' <summary>
    ''' Loads the administrator dataset and rebuilds the server list from it. Each SERVERS row the
    ''' user has a USERPROFILES row for gets a fresh cServer entry, any old connection to it is
    ''' closed, and its id is collected. The sorted ids become serverids, each server gets a
    ''' commander that connects according to its profile, and the form then switches to the device
    ''' list.
    ''' </summary>
    Private Sub handledatasetgetmadministrator(ByVal madministratorxml As String, ByVal sessionid As Long)
        Dim permittedserverids As New List(Of Short)
        Dim xmlstream As New StringReader(madministratorxml)
        ' Cleared first so ReadXml does not merge the new rows into stale ones.
        madministratordataset.Clear()
        madministratordataset.ReadXml(xmlstream)
        xmlstream.Close()

        'update data structures on settings change
        Dim j, h As Integer
        Dim k As Short

        ' Null columns from the XML get defaults: group 0 with EMPTY dynamic lists, and record
        ' limit 0. AcceptChanges after each fill returns the row to Unchanged, so these defaults
        ' are not marked as local edits.
        Dim users As cMAdministratorDataSet.USERSRow() = CType(madministratordataset.USERS.Select, cMAdministratorDataSet.USERSRow())
        For j = 0 To UBound(users)
            If users(j).IsgroupidNull Then
                users(j).groupid = 0
                users(j).dynamicgroupids = "EMPTY"
                users(j).dynamicgroupschedule = "EMPTY"
                users(j).AcceptChanges()
            End If
            If users(j).IsrecordlimitNull Then
                users(j).recordlimit = 0
                users(j).AcceptChanges()
            End If
        Next

        Dim usergroups As cMAdministratorDataSet.USERGROUPRow() = CType(madministratordataset.USERGROUP.Select, cMAdministratorDataSet.USERGROUPRow())
        For j = 0 To UBound(usergroups)
            If usergroups(j).IsrecordlimitNull Then
                usergroups(j).recordlimit = 0
                usergroups(j).AcceptChanges()
            End If
        Next

        'Note1.3: userprofiles.level column (server level) was removed in RemoteAdmin 3.
        'If a person was profile 1 on one server, he has to be profile 1 on all servers.
        'This is now not true. User may have different levels on different servers.
        Dim mserverids As cMAdministratorDataSet.USERPROFILESRow()
        globalsessionid = sessionid

        'server count may change
        For h = 0 To madministratordataset.SERVERS.Rows.Count - 1
            'serverid may change
            k = CShort(madministratordataset.SERVERS(h).id)
            ' Example: for server id 4 and user 12 the filter is serverid=4 AND userid=12. An
            ' empty result means the user has no profile there, and server 4 is skipped.
            mserverids = CType(madministratordataset.USERPROFILES.Select("serverid=" + cMConvert.ToString(k) + " AND userid=" + cMConvert.ToString(globaluserid)), cMAdministratorDataSet.USERPROFILESRow())
            If UBound(mserverids) > -1 Then
                'server permitted; a dataset received again first closes the old connection
                If Not servers(k - 1) Is Nothing Then Call closeservercommander(CShort(k - 1))
                ' Entries are indexed by id - 1, so server id 4 lands in servers(3). Server ids
                ' must fit the bounds of servers.
                servers(k - 1) = New cServer
                servers(k - 1).id = k
                servers(k - 1).name = madministratordataset.SERVERS(h).name
                servers(k - 1).lanaddress = madministratordataset.SERVERS(h).lanaddress

                ' Only the first matching profile row counts. The profile decides below whether
                ' the LAN or the WAN address is used.
                servers(k - 1).profile = mserverids(0).profile

                Dim newwanaddress As String = updatewan(madministratordataset.SERVERS(h).wanaddress)
                Dim newwanport As Integer = getnetworkport(newwanaddress, servers(k - 1).wanaddress)
                ' A port of 0 means the WAN address carried no port, so the default SERVERPORT is used.
                If newwanport = 0 Then
                    servers(k - 1).wanport = SERVERPORT
                Else
                    servers(k - 1).wanport = newwanport
                End If
                Call permittedserverids.Add(k)
            End If
        Next

        ' When no server is permitted, serverids is not redimensioned and keeps its earlier
        ' contents.
        If permittedserverids.Count > 0 Then
            ReDim serverids(permittedserverids.Count - 1)
            For h = 0 To permittedserverids.Count - 1
                serverids(h) = permittedserverids(h)
            Next
        End If

        ' The demo reminder timer starts on every dataset load. The tick itself checks whether the
        ' version type is DEMO.
        Me.demotimer.Interval = DEMOINTERVAL
        Me.demotimer.Enabled = True

        'Note2.0: servers dimension changed as a whole
        'next step: get all the datasets, then build the tree
        If Not UBound(serverids) = -1 Then
            ' Sorting makes the connection order and the tree order follow server id. For example,
            ' permitted ids 3 and 1 become {1, 3}, which gives contexts 0 and 2.
            Array.Sort(Of Short)(serverids)
            For h = 0 To UBound(serverids)
                k = CShort(serverids(h) - 1)
                Call openservercommander(k)
                ' A profile other than LOCAL, DEFAULT or REMOTE gets an open commander but no
                ' Connect call.
                Select Case servers(k).profile

                    Case "LOCAL", "DEFAULT"
                        commanders(k).SetConnectionParams(3, connectiondeskey, connectiondesiv, connectionaeskey, connectionaesiv)
                        ' LAN connections always use SERVERPORT. The stored WAN port is used only
                        ' for REMOTE profiles.
                        commanders(k).Connect(servers(k).lanaddress, SERVERPORT, String.Empty)

                    Case "REMOTE"
                        commanders(k).SetConnectionParams(3, connectiondeskey, connectiondesiv, connectionaeskey, connectionaesiv)
                        commanders(k).Connect(servers(k).wanaddress, servers(k).wanport, String.Empty)

                End Select

            Next
        End If
        ' Permissions are refreshed before the menus are enabled and the list view is shown.
        Call refreshbasicpermissions()

        menuitemsetup.Enabled = True
        menuitemfull.Enabled = True
        menuitemrecord.Enabled = True
        menuitemlive.Enabled = True
        menuitemlist.Enabled = True
        panellogin.Visible = False
        ' actualcontents starts at -1 (no view yet), so this call shows the list.
        selectcontents(0, 0)

    End Sub

    ''' <summary>
    ''' Shows the demo reminder on a tick only for DEMO version types, and not while a reminder is
    ''' already open.
    ''' </summary>
    Private Sub demotimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles demotimer.Tick

        If Not demodialogflag AndAlso _
            globalversiontype = "DEMO" Then

            demodialogflag = True

            MsgBox(GetText("demotext"), MsgBoxStyle.Information, "NORTEVIO")

            demodialogflag = False
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the connection to one server. The old commander is always closed. A new one is
    ''' opened and connected only while the administrator is still online, using the same profile
    ''' rules as the initial connect, so after a logout the server stays disconnected.
    ''' </summary>
    Private Sub watchdoghandler(ByVal servercontext As Short)
        Call closeservercommander(servercontext)
        If Not globaladministratoronline Then
            Return
        End If
        Call openservercommander(servercontext)
        Select Case servers(servercontext).profile
            Case "LOCAL", "DEFAULT"
                commanders(servercontext).SetConnectionParams(3, connectiondeskey, connectiondesiv, connectionaeskey, connectionaesiv)
                commanders(servercontext).Connect(servers(servercontext).lanaddress, SERVERPORT, String.Empty)
            Case "REMOTE"
                commanders(servercontext).SetConnectionParams(3, connectiondeskey, connectiondesiv, connectionaeskey, connectionaesiv)
                commanders(servercontext).Connect(servers(servercontext).wanaddress, servers(servercontext).wanport, String.Empty)
        End Select
    End Sub

    ''' <summary>
    ''' When control is ok, loads one server's dataset and then reports the connection with status
    ''' 0. Any other control reports -1 and leaves the dataset as it was.
    ''' </summary>
    Private Sub handledatasetgetmserver(ByVal servercontext As Short, ByVal serverxml As String, ByVal control As String)

        If control = "ok" Then

            Dim serverdataset As cMServerDataSet = servers(servercontext).serverdataset

            ' Tables are cleared one by one so that ReadXml fills the existing cServer dataset
            ' instead of merging into stale rows. The dataset object itself stays the same.
            For Each table As System.Data.DataTable In serverdataset.Tables
                table.Clear()
            Next

            Dim xmlstream As New StringReader(serverxml)
            serverdataset.ReadXml(xmlstream)
            xmlstream.Close()
            ' Only the local reference is dropped. The loaded data stays in
            ' servers(servercontext).serverdataset, which the loops below read.
            serverdataset = Nothing

            'update data structures on settings change
            Dim j As Integer
            ' Null audio device, record offset and record limit columns become 0 and are accepted,
            ' as in the administrator dataset.
            Dim devices As cMServerDataSet.DEVICESRow() = CType(servers(servercontext).serverdataset.DEVICES.Select, cMServerDataSet.DEVICESRow())
            For j = 0 To UBound(devices)
                If devices(j).IsaudiodeviceidNull Then
                    devices(j).audiodeviceid = 0
                    devices(j).AcceptChanges()
                End If
                If devices(j).IsrecordoffsetNull Then
                    devices(j).recordoffset = 0
                    devices(j).AcceptChanges()
                End If
            Next
            Dim restrictions As cMServerDataSet.RESTRICTIONSRow() = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select, cMServerDataSet.RESTRICTIONSRow())
            For j = 0 To UBound(restrictions)
                If restrictions(j).IsrecordlimitNull Then
                    restrictions(j).recordlimit = 0
                    restrictions(j).AcceptChanges()
                End If
            Next

            ' serverconnectedinvoked runs only after the defaults are filled, so it sees complete
            ' rows.
            serverconnectedinvoked(0, servercontext)

        Else

            serverconnectedinvoked(-1, servercontext)

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the device tree from serverids and each server's dataset. Expansion state and
    ''' selection are saved by node tag and restored after the rebuild. Server nodes carry the
    ''' server id as tag, and device nodes carry serverid * 1000 + deviceid.
    ''' </summary>
    Private Sub refreshdevices()
        Dim devices As cMServerDataSet.DEVICESRow()
        Dim nodetext As String
        Dim i, j, selectedtag As Integer
        Dim devicekey As Integer
        Dim deviceid As Short
        Dim servercontext As Short

        ' Only top-level server nodes are recorded, keyed by their tag, which is the server id.
        Dim expansions As New Dictionary(Of Integer, Boolean)

        TreeView1.SuspendLayout()

        For i = 0 To TreeView1.Nodes.Count - 1
            expansions.Add(CInt(TreeView1.Nodes(i).Tag), TreeView1.Nodes(i).IsExpanded)
        Next

        If TreeView1.SelectedNode IsNot Nothing Then
            selectedtag = CInt(TreeView1.SelectedNode.Tag)
        Else
            selectedtag = -1
        End If

        ' The prepared device is cleared first. Setting SelectedNode below raises AfterSelect,
        ' which fills it again if the old selection still exists.
        prepareservercontext = -1
        preparedeviceid = 0
        prepareoffset = 0

        TreeView1.Nodes.Clear()
        For i = 0 To UBound(serverids)
            servercontext = CShort(serverids(i) - 1)

            nodetext = cMConvert.ToString(serverids(i)) + " - " + servers(servercontext).name
            TreeView1.Nodes.Add(nodetext)
            ' Nodes(i) matches serverids(i) because nodes are added in the same order as
            ' serverids.
            TreeView1.Nodes(i).Tag = CInt(serverids(i))
            If serverids(i) = selectedtag Then
                TreeView1.SelectedNode = TreeView1.Nodes(i)
            End If

            'get(allowed)devicenames
            Dim restriction As String = GetRestrictionString(False, servercontext, CameraPermissions.LIVEVIDEO)
            ' GetRestrictionString returns ALL or an id list for the live-video permission. A list
            ' is placed inside an IN (...) filter, so only permitted devices get nodes, sorted by
            ' id.
            If restriction = "ALL" Then
                devices = CType(servers(servercontext).serverdataset.DEVICES.Select(String.Empty, "id ASC"), cMServerDataSet.DEVICESRow())
            Else
                devices = CType(servers(servercontext).serverdataset.DEVICES.Select("id IN (" + restriction + ")", "id ASC"), cMServerDataSet.DEVICESRow())
            End If

            For j = 0 To UBound(devices)
                deviceid = CShort(devices(j).id)
                nodetext = cMConvert.ToString(deviceid) + " - " + devices(j).name
                ' Example: server id 2 and device 15 give key 2015, which treeviewselectcore
                ' decodes back.
                devicekey = serverids(i) * 1000 + deviceid

                TreeView1.Nodes(i).Nodes.Add(nodetext)
                TreeView1.Nodes(i).Nodes(j).Tag = devicekey
                If devicekey = selectedtag Then
                    TreeView1.SelectedNode = TreeView1.Nodes(i).Nodes(j)
                End If
            Next

        Next

        'expand server nodes to show devices
        For i = 0 To TreeView1.Nodes.Count - 1
            ' servercontext holds the node tag here, a server id, which is the key used in
            ' expansions.
            servercontext = CShort(TreeView1.Nodes(i).Tag)
            If expansions.ContainsKey(servercontext) AndAlso expansions(servercontext) Then
                TreeView1.Nodes(i).Expand()
            End If
        Next

        TreeView1.ResumeLayout()

    End Sub

    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        treeviewselectcore()
    End Sub

    Private Sub TreeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeView1.KeyDown
        ' Enter opens the live view only when a device node is prepared. A selected server node
        ' leaves prepareservercontext at -1.
        If (e.KeyCode = Keys.Enter) AndAlso (prepareservercontext > -1) Then
            selectcontents(1)
        End If
    End Sub

    ''' <summary>
    ''' Decodes the selected node's tag into the prepare fields. Tags up to 1000 are server nodes
    ''' and clear the selection. Example: tag 2015 gives servercontext Int(2.015) - 1 = 1 and
    ''' deviceid 2015 - 2000 = 15. The decoding relies on device ids between 1 and 999.
    ''' </summary>
    Private Sub treeviewselectcore()
        If TreeView1.SelectedNode Is Nothing Then
            Return
        End If

        Dim nodetag As Integer
        Dim device As cMServerDataSet.DEVICESRow()

        nodetag = CInt(TreeView1.SelectedNode.Tag)

        If nodetag <= 1000 Then
            prepareservercontext = -1
            preparedeviceid = 0
            prepareoffset = 0
            Return
        End If

        Dim servercontext As Short = CShort(Int(nodetag / 1000) - 1)
        Dim deviceid As Short = CShort(nodetag - (servercontext + 1) * 1000)
        prepareservercontext = servercontext
        preparedeviceid = deviceid

        ' If no row matches, prepareoffset keeps its previous value.
        device = CType(servers(prepareservercontext).serverdataset.DEVICES.Select("id=" + cMConvert.ToString(preparedeviceid)), cMServerDataSet.DEVICESRow())
        If Not UBound(device) = -1 Then
            prepareoffset = CInt(device(0).recordoffset)
        End If
    End Sub

    ''' <summary>
    ''' Opens the prepared device in the live viewer, and does nothing when no device is prepared.
    ''' The viewer is opened with the session AES key before the media. Device context and, if
    ''' permitted, audio are set up only when MediaStatus is positive.
    ''' </summary>
    Private Sub openlivevideo()
        If prepareservercontext = -1 Then Return

        liveservercontext = prepareservercontext
        livedeviceid = preparedeviceid

        UcLiveViewer21.SetVideoStyle(ucBaseViewer.VideoStyles.VIDEOCORRECTRATIO, localaspectratio)
        UcLiveViewer21.SetVideoStyle(ucBaseViewer.VideoStyles.VIDEOUPSAMPLE, localupsampling)
        UcLiveViewer21.SetVideoStyle(ucBaseViewer.VideoStyles.VIDEODIGITALZOOMING, True)
        UcLiveViewer21.Open(globalaeskey)

        If locallivefps = -1 Then
            UcLiveViewer21.OpenMedia(liveservercontext, -1, livedeviceid, 1, -1)
        Else
            UcLiveViewer21.OpenMedia(liveservercontext, -1, livedeviceid, 1, locallivefps)
        End If

        If UcLiveViewer21.MediaStatus > 0 Then

            setuplivedevicecontext(DEVICECONTEXT.ALL)

            If GetCameraPermission(False, liveservercontext, livedeviceid, CameraPermissions.LIVEAUDIO) Then
                tryopenaudio(True, liveservercontext, livedeviceid)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Audio and device context are reset before the viewer closes. Setting the context to -1
    ''' afterwards makes a second call return at once.
    ''' </summary>
    Private Sub closelivevideo()
        If liveservercontext = -1 Then Return

        resetaudio()

        resetdevicecontext(DEVICECONTEXT.ALL)

        UcLiveViewer21.Close()

        liveservercontext = -1
        livedeviceid = 0
    End Sub

    ''' <summary>
    ''' Opens recorded playback for the prepared device. The recorded device id comes from
    ''' applyrecordoffset using the row's record offset, and the record limit is read for that id.
    ''' replayengine.Init runs before the viewer opens, and audio is tried only when the media
    ''' opened.
    ''' </summary>
    Private Sub openrecordedvideo()
        If prepareservercontext = -1 Then Return

        recordservercontext = prepareservercontext
        recorddeviceid = applyrecordoffset(prepareservercontext, preparedeviceid, prepareoffset)
        recordlimit = GetCameraRecordLimit(prepareservercontext, recorddeviceid)

        UcLiveViewer22.SetVideoStyle(ucBaseViewer.VideoStyles.VIDEOCORRECTRATIO, localaspectratio)
        UcLiveViewer22.SetVideoStyle(ucBaseViewer.VideoStyles.VIDEOUPSAMPLE, localupsampling)
        UcLiveViewer22.SetVideoStyle(ucBaseViewer.VideoStyles.VIDEODIGITALZOOMING, True)
        replayengine.Init()

        UcLiveViewer22.Open(globalaeskey)
        UcLiveViewer22.OpenMedia(recordservercontext, -1, recorddeviceid, 5, -1)
        If UcLiveViewer22.MediaStatus > 0 Then

            tryopenaudio(False, recordservercontext, recorddeviceid)

        End If
    End Sub

    ''' <summary>
    ''' Matches closelivevideo for the recorded viewer, except that there is no device context
    ''' reset.
    ''' </summary>
    Private Sub closerecordedvideo()
        If recordservercontext = -1 Then Return

        resetaudio()

        UcLiveViewer22.Close()

        recordservercontext = -1
        recorddeviceid = 0
    End Sub

    ''' <summary>
    ''' Switches the main area between the views listed at actualcontents, and does nothing when the
    ''' current view is requested. The old view is closed first, then the panels and menu checks
    ''' follow the new value, then the new view is opened. Only after that does actualcontents
    ''' change. data matters only for view 3, where 1 refreshes the record overview.
    ''' </summary>
    Private Sub selectcontents(ByVal contents As Integer, Optional ByVal data As Integer = 0)

        If actualcontents = contents Then Return

        Select Case actualcontents
            Case 0
                'do nothing
            Case 1
                Call closelivevideo()
            Case 2
                'do nothing
            Case 3
                'do nothing
            Case 4
                ' Replay is closed before the recorded video, the reverse of the opening order in
                ' case 4.
                Call closereplay()
                Call closerecordedvideo()
        End Select

        panellist.Visible = contents = 0
        panelvideolive.Visible = contents = 1
        panelsetup.Visible = contents = 2
        panelrecord.Visible = contents = 3
        panelvideorecord.Visible = contents = 4

        menuitemlist.Checked = contents = 0
        menuitemlive.Checked = contents = 1
        menuitemsetup.Checked = contents = 2
        ' Record overview and recorded playback share one menu item. Full-screen is enabled only
        ' for the two video views.
        menuitemrecord.Checked = contents = 3 Or contents = 4
        menuitemfull.Enabled = contents = 1 Or contents = 4

        Select Case contents
            Case 0
                'do nothing
            Case 1
                Call openlivevideo()
            Case 2
                Call showlocalsettings()
            Case 3
                If data = 1 Then
                    Call refreshrecordoverview()
                End If
            Case 4
                Call openrecordedvideo()
                Call openreplay()
        End Select

        ' Set even when the open step returned early; with no prepared device, for example, the
        ' live panel shows but no video.
        actualcontents = contents
    End Sub

    Private Sub menuitemlist_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemlist.Click
        selectcontents(0)
    End Sub

    Private Sub menuitemvideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemlive.Click
        selectcontents(1)
    End Sub

    ''' <summary>
    ''' Copies a device added on the server into the local dataset. It adds a DEVICES row with audio
    ''' mode, audio device and record offset at 0, and one STREAMS row with stream id 1 and the
    ''' media type. The rows are added without AcceptChanges, and the tree is then rebuilt, so the
    ''' device appears if the restriction allows it.
    ''' </summary>
    Private Sub handledeviceadd(ByVal servercontext As Short, ByVal deviceid As Short, ByVal devicename As String, ByVal devicetypeid As Integer, ByVal address As String, ByVal port As Integer, ByVal username As String, _
                                ByVal password As String, ByVal ptz As Integer, ByVal mediatypeid As Integer, ByVal primaryframerate As Integer, ByVal secondaryframerate As Integer, ByVal token As String)
        Dim devicesrow As cMServerDataSet.DEVICESRow = servers(servercontext).serverdataset.DEVICES.NewDEVICESRow
        Dim streamrow As cMServerDataSet.STREAMSRow = servers(servercontext).serverdataset.STREAMS.NewSTREAMSRow
        devicesrow.id = deviceid
        devicesrow.name = devicename
        devicesrow.address = address
        devicesrow.port = CShort(port)
        devicesrow.ptz = CShort(ptz)
        devicesrow.audiomode = 0
        devicesrow.audiodeviceid = 0
        devicesrow.recordoffset = 0
        streamrow.deviceid = deviceid
        'streamid allways 1
        streamrow.streamid = 1
        streamrow.mediatypeid = mediatypeid
        servers(servercontext).serverdataset.DEVICES.AddDEVICESRow(devicesrow)
        servers(servercontext).serverdataset.STREAMS.AddSTREAMSRow(streamrow)
        refreshdevices()
    End Sub

    ''' <summary>
    ''' deviceids is a comma-separated list such as 3,7. Each id is removed from the dataset, and
    ''' the tree is rebuilt once after all of them.
    ''' </summary>
    Private Sub handledeviceremovebatch(ByVal servercontext As Short, ByVal deviceids As String)

        Dim todeletes As String() = deviceids.Split(CChar(","))
        Dim i As Integer

        For i = 0 To UBound(todeletes)
            removedevicedataset(servercontext, cMConvert.ToShort(todeletes(i)))
        Next

        refreshdevices()

    End Sub

    ''' <summary>
    ''' Removes a device's presets, then its streams, then the device row itself, so child rows go
    ''' first. The device row must exist, because element 0 of the select result is removed
    ''' directly.
    ''' </summary>
    Private Sub removedevicedataset(ByVal servercontext As Short, ByVal deviceid As Short)

        Dim i As Integer

        Dim presets As cMServerDataSet.PRESETSRow() = CType(servers(servercontext).serverdataset.PRESETS.Select("deviceid=" + cMConvert.ToString(deviceid)), cMServerDataSet.PRESETSRow())
        For i = 0 To UBound(presets)
            servers(servercontext).serverdataset.PRESETS.RemovePRESETSRow(presets(i))
        Next

        'deletable
        Dim streams As cMServerDataSet.STREAMSRow() = CType(servers(servercontext).serverdataset.STREAMS.Select("deviceid=" + cMConvert.ToString(deviceid)), cMServerDataSet.STREAMSRow())
        For i = 0 To UBound(streams)
            servers(servercontext).serverdataset.STREAMS.RemoveSTREAMSRow(streams(i))
        Next

        Dim deletabledevice As cMServerDataSet.DEVICESRow() = CType(servers(servercontext).serverdataset.DEVICES.Select("id=" + cMConvert.ToString(deviceid)), cMServerDataSet.DEVICESRow())
        servers(servercontext).serverdataset.DEVICES.RemoveDEVICESRow(deletabledevice(0))

    End Sub

    Private Sub handledeviceupdatevideostream(ByVal servercontext As Short, ByVal mode As Integer, ByVal deviceids As String, ByVal mediatypeid As Integer, ByVal resolutionid As Integer, ByVal framerate As Integer, _
                                              ByVal primaryframerate As Integer, ByVal secondaryframerate As Integer, ByVal compression As Integer, ByVal profile As String, ByVal bitrate As Integer, ByVal maxbitrate As Integer, _
                                              ByVal bitratepriority As Integer, ByVal rotation As Integer, ByVal customstream As Integer, ByVal virtual As Integer, ByVal token As String)

        ' Only stream 1 of the listed devices changes. NANUMERIC marks a field as unchanged.
        Dim selecteds As cMServerDataSet.STREAMSRow() = CType(servers(servercontext).serverdataset.STREAMS.Select("deviceid IN (" + deviceids + ") AND streamid=1"), cMServerDataSet.STREAMSRow())

        Dim i As Integer

        For i = 0 To UBound(selecteds)
            With selecteds(i)
                If Not mediatypeid = NANUMERIC Then
                    .mediatypeid = mediatypeid
                End If
                ' AcceptChanges returns each row to Unchanged. Of all the stream fields, only
                ' mediatypeid is copied into the local row.
                .AcceptChanges()
            End With
        Next

    End Sub

    ''' <summary>
    ''' Applies a configuration change to one or more devices, given as a comma list for IN filters.
    ''' A field equal to NANUMERIC or NASTRING is left as it is. Only the name affects the tree.
    ''' </summary>
    Private Sub handledeviceupdateconfiguration(ByVal servercontext As Short, ByVal mode As Integer, ByVal deviceids As String, ByVal devicename As String, ByVal ptz As Integer, ByVal recordingruleid As Integer, _
                                                ByVal audiomode As Integer, ByVal persistent As Integer, ByVal geofontset As String, ByVal geosymbol As Integer, ByVal geocolor As Integer, ByVal usessl As Integer, _
                                                ByVal audiodeviceid As Integer, ByVal recordoffset As Integer)

        'device
        Dim devices As cMServerDataSet.DEVICESRow()
        Dim presets As cMServerDataSet.PRESETSRow()

        'presets
        Dim i, j As Integer

        ' A ptz of 0 drops the presets of these devices. NANUMERIC leaves them in place.
        If ptz = 0 Then
            presets = CType(servers(servercontext).serverdataset.PRESETS.Select("deviceid IN (" + deviceids + ")"), cMServerDataSet.PRESETSRow())
            For i = 0 To UBound(presets)
                servers(servercontext).serverdataset.PRESETS.RemovePRESETSRow(presets(i))
            Next
        End If

        Dim refreshneeded As Boolean

        devices = CType(servers(servercontext).serverdataset.DEVICES.Select("id IN (" + deviceids + ")"), cMServerDataSet.DEVICESRow())
        For j = 0 To UBound(devices)
            With devices(j)
                ' NASTRING leaves the name unchanged. The tree is rebuilt only when a name actually
                ' differs.
                If Not devicename = NASTRING Then
                    If Not .name = devicename Then refreshneeded = True
                    .name = devicename
                End If
                If Not ptz = NANUMERIC Then .ptz = CShort(ptz)
                If Not audiomode = NANUMERIC Then .audiomode = CShort(audiomode)
                If Not audiodeviceid = NANUMERIC Then .audiodeviceid = audiodeviceid

                ' recordoffset is narrowed with CShort, so it must fit a Short. treeviewselectcore
                ' later reads it into prepareoffset.
                If Not recordoffset = NANUMERIC Then .recordoffset = CShort(recordoffset)
                .AcceptChanges()
            End With
        Next

        If refreshneeded Then refreshdevices()

    End Sub

    ''' <summary>
    ''' Copies a PTZ preset change for one device into the local dataset. A non-empty name inserts
    ''' the preset when the device and preset id pair is new, or updates its type and name when it
    ''' exists. An empty name deletes an existing preset.
    ''' </summary>
    Private Sub handleptzconfigsetpreset(ByVal servercontext As Short, ByVal deviceid As Short, ByVal presetid As Short, ByVal presettype As Short, ByVal presetname As String, ByVal userid As Integer, ByVal userinternalid As Integer)
        Dim serverdeviceid As String = cMConvert.ToString(deviceid)
        Dim presetrows As cMServerDataSet.PRESETSRow() = CType(servers(servercontext).serverdataset.PRESETS.Select("deviceid=" + serverdeviceid + " AND id=" + cMConvert.ToString(presetid)), cMServerDataSet.PRESETSRow())

        If Not presetname = String.Empty Then
            If UBound(presetrows) = -1 Then
                Dim newpreset As cMServerDataSet.PRESETSRow
                newpreset = servers(servercontext).serverdataset.PRESETS.NewPRESETSRow
                newpreset.deviceid = deviceid
                newpreset.id = presetid
                newpreset.type = presettype
                newpreset.name = presetname
                servers(servercontext).serverdataset.PRESETS.AddPRESETSRow(newpreset)
            Else
                presetrows(0).type = presettype
                presetrows(0).name = presetname
                presetrows(0).AcceptChanges()
            End If
        ElseIf UBound(presetrows) > -1 Then
            ' An empty name for a preset that does not exist changes nothing.
            servers(servercontext).serverdataset.PRESETS.RemovePRESETSRow(presetrows(0))
        End If

        ' The presets list of an open PTZ view follows the change.
        If attachedptz AndAlso liveservercontext = servercontext AndAlso livedeviceid = deviceid Then
            resetdevicecontext(DEVICECONTEXT.PTZ)
            setuplivedevicecontext(DEVICECONTEXT.PTZ)
        End If

    End Sub

End Class
