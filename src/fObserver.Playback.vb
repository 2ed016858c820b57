' Plays back recorded video around a chosen event, routes audio from one of three sources, and
' keeps the signed-in user's permissions in step with pushed user and group changes. Selecting an
' event sets a window of 60 seconds either side of its stamp. The recorded viewer's Connected
' handler passes that window to replayengine, whose SyncClock callback then drives the time label.
' Direction and speed changes decide, through audiorefuse, whether incoming samples reach
' audioplayer, and audiohandle serializes that flag against the sample handler. User and group
' handlers update madministratordataset rows and, when the current user is affected, call
' refreshbasicpermissions, refreshdevices and refreshviewer in that order.
Imports System
Imports System.Collections.Generic
Imports System.Threading
Imports System.Windows.Forms
Partial Public Class fObserver
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rights string given to every group created by handleuseraddgroup. Its length also sets the
    ''' length of the all-"0" rights string used when the current user's row is missing.
    ''' </summary>
    Private Const DEFAULTUSERPERMISSIONS As String = "11111101110011111001111"

    ''' <summary>
    ''' Read only by the viewer double-click handler, which leaves full screen when this is set.
    ''' </summary>
    Private fullscreenflag As Boolean
    ''' <summary>
    ''' PTZ priority captured by refreshcontext while PTZ stays attached and its permission has not
    ''' changed.
    ''' </summary>
    Private activeptzpriority As Int32
    ''' <summary>
    ''' Base local time for stamp conversion when recordtimesinutc is False. Event selection sets it
    ''' to Date.MinValue because the UTC path is used from then on.
    ''' </summary>
    Private recordfirstdate As Date
    ''' <summary>
    ''' Window start, window end and current position, in 100 ns ticks. UcLiveViewer22_Connected
    ''' passes all three to replayengine.AbsoluteRange.
    ''' </summary>
    Private recordfirststamp As Int64
    Private recordlaststamp As Int64
    Private recordtimestamp As Int64
    ''' <summary>
    ''' Chooses the conversion in syncclockhandler: True reads stamps as UTC file times, False as
    ''' tick offsets from recordfirststamp.
    ''' </summary>
    Private recordtimesinutc As Boolean
    ''' <summary>
    ''' Parallel to ListBox1.Items: both are appended in the same loop, so a list index selects the
    ''' matching raw stamp.
    ''' </summary>
    Private eventtimestamps As New List(Of Int64)
    ''' <summary>
    ''' Open audio path: 0 none, 1 audioreceiver, 2 live viewer, 3 recorded viewer. resetaudio uses
    ''' it to decide what to close.
    ''' </summary>
    Private audiosource As Int32
    ''' <summary>
    ''' When True, audiosamplehandler discards samples. It is read and written only while
    ''' audiohandle is held.
    ''' </summary>
    Private audiorefuseflag As Boolean
    ''' <summary>
    ''' Created signaled so it works as a lock: WaitOne takes it and Set releases it. Every path
    ''' that waits must call Set, or the next sample or audiorefuse call blocks for good.
    ''' </summary>
    Private audiohandle As New AutoResetEvent(True)
    ''' <summary>
    ''' refreshcontext compares these three flags with current camera permissions to find what
    ''' changed since the last refresh.
    ''' </summary>
    Private attachedaudio As Boolean
    Private attachedptz As Boolean
    Private attachedoutputs As Boolean

    ''' <summary>
    ''' Bit flags that refreshcontext ORs into a reset mask. ALL (7) combines PTZ, OUTPUTS and TALK.
    ''' </summary>
    Private Enum DEVICECONTEXT As Int32
        PTZ = 1
        OUTPUTS = 2
        TALK = 4
        ALL = 7
    End Enum

#Region "Playback Handlers"
    ''' <summary>
    ''' Registers the newly connected recorded device with the engine, then applies the window that
    ''' event selection stored.
    ''' </summary>
    Private Sub UcLiveViewer22_Connected(ByVal servercontext As Short, ByVal deviceid As Short, ByVal connectionid As Int64) Handles UcLiveViewer22.Connected
        replayengine.AddDevice(servercontext, deviceid, connectionid, recordlimit)
        replayengine.AbsoluteRange(recordfirststamp, recordlaststamp, recordtimestamp, True, recordtimesinutc)
    End Sub

    Private Sub replayengine_SyncClock(ByVal timestamp As Long) Handles replayengine.SyncClock
        syncclockhandler(timestamp)
    End Sub

    ''' <summary>
    ''' Turns an engine stamp into H:mm:ss for Label13. In UTC mode the stamp is a file time
    ''' converted to local time. Otherwise the tick distance from recordfirststamp is added to
    ''' recordfirstdate. The hour is not padded, so 9:05:07 shows as "9:05:07".
    ''' </summary>
    Private Sub syncclockhandler(ByVal timestamp As Int64)
        Dim localtime As Date
        If recordtimesinutc Then
            localtime = Date.FromFileTimeUtc(timestamp).ToLocalTime
        Else
            localtime = recordfirstdate.AddTicks(timestamp - recordfirststamp)
        End If
        ' Rounds to the nearest second because only seconds are shown. For example, 10:15:42.600
        ' becomes 10:15:43, and AddSeconds carries into the minute and hour.
        If localtime.Millisecond >= 500 Then
            localtime = localtime.AddSeconds(1.0#)
        End If
        Label13.Text = cMConvert.ToString(localtime.Hour) + ":" + cMConvert.ToString(localtime.Minute).PadLeft(2, "0"c) + ":" + cMConvert.ToString(localtime.Second).PadLeft(2, "0"c)
    End Sub

    ''' <summary>
    ''' Direction 0 pauses and any other value is passed to Play. Video is refused only while
    ''' paused. Audio is refused, and audioplayer's buffer reset, for 0 and -1. For other directions
    ''' audio resumes only at speed index 2, which is 1:1.
    ''' </summary>
    Private Sub UcReplayController1_DirectionChanged(ByVal direction As Int32) Handles UcReplayController1.DirectionChanged
        Select Case direction
            Case 0
                replayengine.Pause()
            Case Else
                replayengine.Play(direction)
        End Select
        UcLiveViewer22.RefuseVideo = (direction = 0)
        If (direction = 0) Or (direction = -1) Then
            audiorefuse(True)
            audioplayer.Reset()
        Else
            If ComboBox2.SelectedIndex = 2 Then
                audiorefuse(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Seeks localrecordspanseconds in the given direction and resets the controller direction.
    ''' Video is accepted again, while audio stays refused until a later direction or speed change
    ''' re-enables it.
    ''' </summary>
    Private Sub UcReplayController1_Skip(ByVal direction As Int32) Handles UcReplayController1.Skip
        UcLiveViewer22.RefuseVideo = False
        replayengine.RelativeSeek(New TimeSpan(0, 0, localrecordspanseconds), direction)
        UcReplayController1.ResetDirection()
        audiorefuse(True)
        audioplayer.Reset()
    End Sub

    ''' <summary>
    ''' Maps the speed index to an engine ratio: index 0 gives 1:4, 1 gives 1:2, 2 gives 1:1, 3
    ''' gives 2:1 and 4 gives 4:1. Audio is allowed only at 1:1 while the controller direction is 1.
    ''' Any other speed refuses audio and clears the player. A cleared selection (-1) or an unknown
    ''' index changes nothing.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox2.SelectedIndexChanged
        If ComboBox2.SelectedIndex = -1 Then
            Exit Sub
        End If
        Dim srcrate As Int32
        Dim dstrate As Int32
        Select Case ComboBox2.SelectedIndex
            Case 0
                srcrate = 1 : dstrate = 4
            Case 1
                srcrate = 1 : dstrate = 2
            Case 2
                srcrate = 1 : dstrate = 1
            Case 3
                srcrate = 2 : dstrate = 1
            Case 4
                srcrate = 4 : dstrate = 1
            Case Else
                Exit Sub
        End Select
        replayengine.ChangeSpeed(srcrate, dstrate)
        If (srcrate = 1) And (dstrate = 1) Then
            If UcReplayController1.GetDirection() = 1 Then
                audiorefuse(False)
            End If
        Else
            audiorefuse(True)
            audioplayer.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Resets the engine first, then the controller direction.
    ''' </summary>
    Private Sub closereplay()
        replayengine.Reset()
        UcReplayController1.ResetDirection()
    End Sub

    ''' <summary>
    ''' Setting index 2 raises SelectedIndexChanged, which puts the engine at 1:1 speed.
    ''' </summary>
    Private Sub openreplay()
        ComboBox2.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Replies with a session id below eventssessionid are dropped, so stale results never reach the
    ''' list. Element 0 of the split data is not an event; elements 1 to UBound are. The fields used
    ''' are 2 for the event source id, 3 for the UTC file-time stamp and 4 for the text. Items are appended
    ''' to the list.
    ''' </summary>
    Private Sub handlemedialoadeventsm(ByVal servercontext As Int16, ByVal deviceid As Int16, ByVal firststamp As Int64, ByVal laststamp As Int64, ByVal sessionid As Int64, ByVal eventdata As String)
        If sessionid < eventssessionid Then
            Exit Sub
        End If
        ' Runs only for a current or newer session, so a stale reply leaves the label as it was.
        Label12.Text = String.Empty
        Dim eventcount As Int32
        Dim eventlines() As String = ASplit(1, eventdata)
        ' UBound is the last index. Because element 0 is skipped, the loop covers elements 1 to
        ' UBound, which is eventcount items. A split with a single element adds nothing.
        eventcount = UBound(eventlines)
        Dim i As Int32
        Dim eventfields() As String
        Dim eventsourceid As Int32
        Dim eventstamp As Int64
        Dim eventdate As Date
        Dim eventtext As String
        For i = 0 To eventcount - 1
            eventfields = ASplit(0, eventlines(i + 1))
            eventsourceid = cMConvert.ToInteger(eventfields(2))
            eventstamp = cMConvert.ToLong(eventfields(3))
            eventdate = Date.FromFileTimeUtc(eventstamp).ToLocalTime
            ' Rounded only for display. The stamp stored below is read again from the raw field,
            ' so seeking uses the exact time.
            roundsecond(eventdate)
            eventtext = Format(eventdate, "H:mm:ss") + " " + GetEventSourceText(eventsourceid) + " " + GetEventDeviceSourceText(eventsourceid) + " " + eventfields(4)
            ListBox1.Items.Add(eventtext)
            eventtimestamps.Add(cMConvert.ToLong(eventfields(3)))
        Next i
    End Sub

    ''' <summary>
    ''' Drops the milliseconds and adds one second when they were 500 or more. For example,
    ''' 12:00:59.700 becomes 12:01:00 and 12:00:59.499 becomes 12:00:59. Ticks finer than a
    ''' millisecond are left in place and do not show in the H:mm:ss format.
    ''' </summary>
    Private Sub roundsecond(ByRef datetime As Date)
        If datetime.Millisecond >= 500 Then
            datetime = datetime.AddMilliseconds(-datetime.Millisecond)
            datetime = datetime.AddSeconds(1.0#)
        Else
            datetime = datetime.AddMilliseconds(-datetime.Millisecond)
        End If
    End Sub

    ''' <summary>
    ''' Builds a two-minute window around the selected event. 600000000 ticks of 100 ns is 60 s, so
    ''' a stamp S gives the range S-60 s to S+60 s with the position at S. The clock label is set
    ''' straight away instead of waiting for the engine's first SyncClock.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ListBox1.SelectedIndexChanged
        If ListBox1.SelectedIndex = -1 Then
            Exit Sub
        End If
        recordfirstdate = Date.MinValue
        recordtimestamp = eventtimestamps(ListBox1.SelectedIndex)
        recordfirststamp = recordtimestamp - 600000000L
        recordlaststamp = recordtimestamp + 600000000L
        recordtimesinutc = True
        selectcontents(4, 0)
        syncclockhandler(recordtimestamp)
    End Sub
#End Region

    ''' <summary>
    ''' Unless globaledition is "UNLIMITED", the supplied address is replaced with loginip.
    ''' </summary>
    Private Function updatewan(ByVal wanaddress As String) As String
        If globaledition <> "UNLIMITED" Then
            Return loginip
        End If
        Return wanaddress
    End Function

#Region "Audio Helper Functions"
    ''' <summary>
    ''' Chooses and opens an audio path, clearing the refuse flag first so samples can pass. In live
    ''' mode a separate audio device (audiodeviceid &gt; 0) with audiomode 0 uses audioreceiver.
    ''' Otherwise stream 1's media type decides. Recorded mode always uses the recorded viewer.
    ''' attachedaudio becomes True whenever a device row exists, even in the branch that opens
    ''' nothing, so refreshcontext does not retry until the permission flips.
    ''' </summary>
    Private Sub tryopenaudio(ByVal live As Boolean, ByVal servercontext As Int16, ByVal deviceid As Int16)
        Dim camerarows() As cMServerDataSet.DEVICESRow
        Dim streamrows() As cMServerDataSet.STREAMSRow
        Dim hasaudio As Boolean
        Dim playerrecord As Boolean
        audiorefuse(False)
        camerarows = servers(servercontext).serverdataset.DEVICES.Select("id=" + cMConvert.ToString(deviceid))
        streamrows = servers(servercontext).serverdataset.STREAMS.Select("deviceid=" + cMConvert.ToString(deviceid) + " AND streamid=1")
        ' Without a device row, attachedaudio and audiosource stay unchanged.
        If UBound(camerarows) = -1 Then
            Exit Sub
        End If
        ' A device with audiomode > 0 is never counted as having separate audio, even if
        ' audiodeviceid is set.
        playerrecord = camerarows(0).audiomode > 0
        hasaudio = (camerarows(0).audiodeviceid > 0) And (Not playerrecord)
        If live Then
            If hasaudio Then
                audioreceiver.OpenMedia(servercontext, -1, deviceid)
                audiosource = 1
            Else
                ' With media type 1 on stream 1 (or no stream 1 row), audio comes only from
                ' audioreceiver and only when playerrecord is set. Otherwise it is taken from the
                ' live video stream.
                If UBound(streamrows) = -1 OrElse streamrows(0).mediatypeid = 1 Then
                    If playerrecord Then
                        audioreceiver.OpenMedia(servercontext, -1, deviceid)
                        audiosource = 1
                    End If
                Else
                    UcLiveViewer21.PlayAudio()
                    audiosource = 2
                End If
            End If
        Else
            UcLiveViewer22.PlayAudio()
            audiosource = 3
        End If
        attachedaudio = True
    End Sub

    ''' <summary>
    ''' Closes whichever path audiosource names. Paths 2 and 3 mute both viewers, but only path 3
    ''' clears audioplayer. Clearing attachedaudio lets refreshcontext attach audio again on its
    ''' next pass. When audiosource is already 0, attachedaudio is left as it is.
    ''' </summary>
    Private Sub resetaudio()
        If audiosource = 0 Then
            Exit Sub
        End If
        Select Case audiosource
            Case 1
                audioreceiver.CloseMedia()
            Case 2, 3
                UcLiveViewer21.MuteAudio()
                UcLiveViewer22.MuteAudio()
        End Select
        If audiosource = 3 Then
            audioplayer.Reset()
        End If
        audiosource = 0
        attachedaudio = False
    End Sub

    ''' <summary>
    ''' One handler serves all three sample sources. Holding audiohandle during rendering means that
    ''' once audiorefuse(True) returns, no further sample is rendered until audio is allowed again.
    ''' </summary>
    Private Sub audiosamplehandler(ByVal sampledata() As Byte, ByVal samplesize As Int32) Handles audioreceiver.AudioSample, UcLiveViewer22.AudioSample, UcLiveViewer21.AudioSample
        audiohandle.WaitOne()
        If audiorefuseflag Then
            audiohandle.Set()
            Exit Sub
        End If
        audioplayer.RenderAudioSample(sampledata, samplesize)
        audiohandle.Set()
    End Sub

    ''' <summary>
    ''' Waits for any render in progress before changing the flag.
    ''' </summary>
    Private Sub audiorefuse(ByVal refuse As Boolean)
        audiohandle.WaitOne()
        audiorefuseflag = refuse
        audiohandle.Set()
    End Sub

    ''' <summary>
    ''' Icons 1 and 3 mute, and icons 2 and 4 unmute. muteaudio shows only the opposite icon of each
    ''' pair.
    ''' </summary>
    Private Sub IcFixedPicture1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles IcFixedPicture1.Click
        muteaudio(True)
    End Sub

    Private Sub IcFixedPicture2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles IcFixedPicture2.Click
        muteaudio(False)
    End Sub

    Private Sub IcFixedPicture3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles IcFixedPicture3.Click
        muteaudio(True)
    End Sub

    Private Sub IcFixedPicture4_Click(ByVal sender As Object, ByVal e As EventArgs) Handles IcFixedPicture4.Click
        muteaudio(False)
    End Sub

    Private Sub muteaudio(ByVal mute As Boolean)
        IcFixedPicture1.Visible = Not mute
        IcFixedPicture2.Visible = mute
        IcFixedPicture3.Visible = Not mute
        IcFixedPicture4.Visible = mute
        audioplayer.Mute(mute)
    End Sub

#End Region

#Region "Live Viewer Event Handler"
    ''' <summary>
    ''' A double-click only leaves full screen and does nothing otherwise.
    ''' </summary>
    Private Sub viewerdoubleclickhandler(ByVal sender As Object) Handles UcLiveViewer21.DoubleClick, UcLiveViewer22.DoubleClick
        If fullscreenflag Then
            togglefullscreen()
        End If
    End Sub
#End Region

#Region "Refresh Viewer Logic"
    ''' <summary>
    ''' Works only for contents 1 (live viewer, stream 1) and 4 (recorded viewer, stream 5), and
    ''' exits when no device is chosen for them. refreshcontext runs after every reachable path,
    ''' including one with no reopen.
    ''' </summary>
    Private Sub refreshviewer()
        Dim servercontext As Int16
        Dim deviceid As Int16
        Dim viewer As ucLiveViewer2
        Dim status As Int32
        Select Case actualcontents
            Case 1
                If liveservercontext = -1 Then
                    Exit Sub
                End If
                servercontext = liveservercontext
                deviceid = livedeviceid
                viewer = UcLiveViewer21
                status = viewer.TryOpenMedia(servercontext, -1, deviceid, 1)
            Case 4
                If recordservercontext = -1 Then
                    Exit Sub
                End If
                servercontext = recordservercontext
                deviceid = recorddeviceid
                viewer = UcLiveViewer22
                status = viewer.TryOpenMedia(servercontext, -1, deviceid, 5)
            Case Else
                Exit Sub
        End Select
        ' Reopens when the viewer has no media but TryOpenMedia reports 1, or has media but
        ' TryOpenMedia reports below 1. For example, MediaStatus 0 with status 1 triggers a
        ' reopen, while MediaStatus 1 with status 1 leaves the viewer alone.
        If ((viewer.MediaStatus < 1) And (status = 1)) Or ((viewer.MediaStatus > 0) And (status < 1)) Then
            ' Register or Re-Register
            viewer.Close()
            viewer.Open(globalaeskey)
            If actualcontents = 1 Then
                ' A locallivefps of -1 is passed through as -1. Recorded playback always passes
                ' -1.
                If locallivefps = -1 Then
                    viewer.OpenMedia(servercontext, -1, deviceid, 1, -1)
                Else
                    viewer.OpenMedia(servercontext, -1, deviceid, 1, locallivefps)
                End If
            Else
                viewer.OpenMedia(servercontext, -1, deviceid, 5, -1)
            End If
        End If
        ' NOTE: ALWAYS RUN REFRESH CONTEXT
        refreshcontext(viewer, servercontext, deviceid)
    End Sub

    ''' <summary>
    ''' Each rights flag is True when an attached state differs from the current permission, meaning
    ''' it must change. For example, attachedptz True with PTZBASE now denied sets the PTZ bit in
    ''' the reset mask. Recorded contents always count audio as permitted. Without media, everything
    ''' is detached.
    ''' </summary>
    Private Sub refreshcontext(ByVal viewer As ucLiveViewer2, ByVal servercontext As Int16, ByVal deviceid As Int16)
        Dim contextreset As DEVICECONTEXT
        Dim recorded As Boolean = (actualcontents = 4)
        ' STOP IF NO CONNECTION
        If viewer.MediaStatus < 1 Then
            resetaudio()
            resetdevicecontext(DEVICECONTEXT.ALL)
            Exit Sub
        End If
        ' CHECK PERMISSIONS
        Dim rightsaudio As Boolean = Not (attachedaudio = (recorded Or GetCameraPermission(False, servercontext, deviceid, CameraPermissions.LIVEAUDIO)))
        Dim rightsptz As Boolean = Not (attachedptz = GetCameraPermission(False, servercontext, deviceid, CameraPermissions.PTZBASE))
        Dim rightsoutputs As Boolean = Not (attachedoutputs = GetCameraPermission(False, servercontext, deviceid, CameraPermissions.OUTPUTS))
        ' Always False here, so refreshcontext never sets the TALK bit.
        Dim rightstalk As Boolean = False
        ' SETUP RESET BITS
        If rightsptz Then contextreset = contextreset Or DEVICECONTEXT.PTZ
        If rightsoutputs Then contextreset = contextreset Or DEVICECONTEXT.OUTPUTS
        If rightstalk Then contextreset = contextreset Or DEVICECONTEXT.TALK
        ' RESET AUDIO IF NEEDED
        If rightsaudio Then
            resetaudio()
        End If
        ' RESET DEVICE CONTEXT
        resetdevicecontext(contextreset)
        ' OPEN DEVICE CONTEXT
        If rightsaudio AndAlso (recorded Or GetCameraPermission(False, servercontext, deviceid, CameraPermissions.LIVEAUDIO)) Then tryopenaudio((Not recorded), servercontext, deviceid)
        If Not recorded Then
            setuplivedevicecontext(contextreset)
        End If
        ' IN LIVE REMEMBER PTZ LEVEL
        If (Not rightsptz) AndAlso attachedptz Then activeptzpriority = GetCameraPTZPriority(False, servercontext, deviceid)
    End Sub
#End Region

#Region "User Mutation Handlers"
    ''' <summary>
    ''' New groups start with the default rights, PTZ priority 1 and record limit 0.
    ''' </summary>
    Private Sub handleuseraddgroup(ByVal id As Int32, ByVal internalid As Int32, ByVal name As String, ByVal group As String)
        Dim appendrow As cMAdministratorDataSet.USERGROUPRow
        appendrow = madministratordataset.USERGROUP.NewUSERGROUPRow()
        appendrow.id = id
        appendrow.internalid = internalid
        appendrow.name = name
        appendrow.group = group
        appendrow.rights = DEFAULTUSERPERMISSIONS
        appendrow.mptzpriority = 1
        appendrow.recordlimit = 0
        madministratordataset.USERGROUP.AddUSERGROUPRow(appendrow)
    End Sub

    Private Sub handleuserremovegroup(ByVal groupid As Int32)
        Dim refreshdevicepool As Boolean
        ' Read before the group row is deleted, so the current user's membership can still be
        ' checked.
        Dim mygroup As cMAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If Not mygroup Is Nothing Then
            If mygroup.id = groupid Then
                refreshdevicepool = True
            End If
        End If
        Dim users() As cMAdministratorDataSet.USERSRow
        Dim grouprows() As cMAdministratorDataSet.USERGROUPRow
        Dim i As Int32
        ' Remove from group
        users = CType(madministratordataset.USERS.Select("dynamicgroupids LIKE '*" + cMConvert.ToString(groupid) + "*'"), cMAdministratorDataSet.USERSRow())
        For i = 0 To UBound(users)
            users(i).dynamicgroupids = AReplace(users(i).dynamicgroupids, cMConvert.ToString(groupid), "0", False, False)
            users(i).AcceptChanges()
        Next i
        ' Remove Static Group
        users = CType(madministratordataset.USERS.Select("groupid=" + cMConvert.ToString(groupid)), cMAdministratorDataSet.USERSRow())
        For i = 0 To UBound(users)
            users(i).groupid = 0
            users(i).AcceptChanges()
        Next i
        ' Delete From Memory
        grouprows = CType(madministratordataset.USERGROUP.Select("id=" + cMConvert.ToString(groupid)), cMAdministratorDataSet.USERGROUPRow())
        If UBound(grouprows) > -1 Then madministratordataset.USERGROUP.RemoveUSERGROUPRow(grouprows(0))
        ' Refresh the viewer if necessary at once.
        If refreshdevicepool Then
            refreshbasicpermissions()
            refreshdevices()
            refreshviewer()
        End If
    End Sub

    ''' <summary>
    ''' Copies the rights, PTZ priority and record limit into every static member and into the group
    ''' row. A refresh follows when the current user's effective group matches: the dynamic group
    ''' when dynamicgroupids is not "EMPTY", otherwise the static one.
    ''' </summary>
    Private Sub handleuserrightsgroup(ByVal groupid As Int32, ByVal groupinternalid As Int32, ByVal permission As String, ByVal ptzpriority As Int32, ByVal recordlimit As Int32)
        Dim users() As cMAdministratorDataSet.USERSRow
        Dim grouprows() As cMAdministratorDataSet.USERGROUPRow
        Dim i As Int32
        Dim usergroupid As Int32
        ' Write into users
        users = CType(madministratordataset.USERS.Select("groupid=" + cMConvert.ToString(groupid)), cMAdministratorDataSet.USERSRow())
        For i = 0 To UBound(users)
            users(i).rights = permission
            users(i).mptzpriority = ptzpriority
            users(i).recordlimit = recordlimit
            users(i).AcceptChanges()
        Next i
        ' Write into group
        grouprows = CType(madministratordataset.USERGROUP.Select("id=" + cMConvert.ToString(groupid)), cMAdministratorDataSet.USERGROUPRow())
        If UBound(grouprows) > -1 Then
            grouprows(0).rights = permission
            grouprows(0).mptzpriority = ptzpriority
            grouprows(0).recordlimit = recordlimit
            grouprows(0).AcceptChanges()
        End If
        ' Write into globals if necessary
        users = CType(madministratordataset.USERS.Select("id=" + cMConvert.ToString(globaluserid)), cMAdministratorDataSet.USERSRow())
        If UBound(users) > -1 Then
            If users(0).dynamicgroupids <> "EMPTY" Then
                usergroupid = globaldynamicgroupid
            Else
                usergroupid = users(0).groupid
            End If
            If usergroupid = groupid Then
                refreshbasicpermissions()
                refreshdevices()
                refreshviewer()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A user's rights and PTZ priority come from the static group only when it is above 0,
    ''' dynamicgroupids is "EMPTY" and the group row exists. grouprows is indexed only in that
    ''' resolved case. The refresh requires both id and internal id to match the current user.
    ''' </summary>
    Private Sub handleuserupdategroup(ByVal userid As Int32, ByVal userinternalid As Int32, ByVal staticgroupid As Int32, ByVal dynamicgroupids As String, ByVal dynamicgroupschedule As String)
        Dim users() As cMAdministratorDataSet.USERSRow
        Dim grouprows() As cMAdministratorDataSet.USERGROUPRow = Nothing
        Dim resolved As Boolean
        ' Resolve Static Permissions
        If (staticgroupid > 0) And (dynamicgroupids = "EMPTY") Then
            grouprows = CType(madministratordataset.USERGROUP.Select("id=" + cMConvert.ToString(staticgroupid)), cMAdministratorDataSet.USERGROUPRow())
            If UBound(grouprows) > -1 Then resolved = True
        End If
        users = CType(madministratordataset.USERS.Select("id=" + cMConvert.ToString(userid)), cMAdministratorDataSet.USERSRow())
        If UBound(users) > -1 Then
            If resolved Then
                users(0).rights = grouprows(0).rights
                users(0).mptzpriority = grouprows(0).mptzpriority
            End If
            users(0).groupid = staticgroupid
            users(0).dynamicgroupids = dynamicgroupids
            users(0).dynamicgroupschedule = dynamicgroupschedule
            users(0).AcceptChanges()
        End If
        If (globaluserid = userid) And (globaluserinternalid = userinternalid) Then
            refreshbasicpermissions()
            refreshdevices()
            refreshviewer()
        End If
    End Sub

    ''' <summary>
    ''' Only the current user, matched by id and internal id, switches dynamic group and refreshes.
    ''' </summary>
    Private Sub handleuserdynamicgroup(ByVal groupid As Int32, ByVal userid As Int32, ByVal userinternalid As Int32)
        If (globaluserid <> userid) Or (globaluserinternalid <> userinternalid) Then Exit Sub
        globaldynamicgroupid = groupid
        refreshbasicpermissions()
        refreshdevices()
        refreshviewer()
    End Sub

    ''' <summary>
    ''' Without a user row, every permission becomes "0", with PTZ priority 1 and record limit 0.
    ''' Group 0 takes values from the user row. A group id with no row leaves the globals unchanged.
    ''' </summary>
    Private Sub refreshbasicpermissions()
        Dim usergroupid As Int32
        Dim users() As cMAdministratorDataSet.USERSRow
        Dim grouprows() As cMAdministratorDataSet.USERGROUPRow
        users = CType(madministratordataset.USERS.Select("id=" + cMConvert.ToString(globaluserid) + " AND internalid=" + cMConvert.ToString(globaluserinternalid)), cMAdministratorDataSet.USERSRow())
        If UBound(users) = -1 Then
            globalpermission = StrDup(DEFAULTUSERPERMISSIONS.Length, "0")
            globalptzpriority = 1
            globalrecordlimit = 0
            Exit Sub
        End If
        If users(0).dynamicgroupids <> "EMPTY" Then
            usergroupid = globaldynamicgroupid
        Else
            usergroupid = users(0).groupid
        End If
        If usergroupid = 0 Then
            globalpermission = users(0).rights
            globalptzpriority = users(0).mptzpriority
            globalrecordlimit = users(0).recordlimit
        Else
            grouprows = CType(madministratordataset.USERGROUP.Select("id=" + cMConvert.ToString(usergroupid)), cMAdministratorDataSet.USERGROUPRow())
            If UBound(grouprows) > -1 Then
                globalpermission = grouprows(0).rights
                globalptzpriority = grouprows(0).mptzpriority
                globalrecordlimit = grouprows(0).recordlimit
            End If
        End If
    End Sub
#End Region

#Region "General Menus"
    Private Sub menuitemclose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuitemclose.Click
        ' Closing happens only after the user confirms with Yes.
        If MsgBox(GetText("messageclose"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "NORTEVIO") = MsgBoxResult.No Then
            Exit Sub
        End If
        Close()
    End Sub
#End Region

#Region "General Helpers"
    ''' <summary>
    ''' Splits a trailing port from an address. The last colon counts only when there is no ']' or
    ''' it follows the last ']'. For example, "host:8080" gives 8080 and "host", "[::1]:554" gives
    ''' 554 and "[::1]", and "[::1]" gives 0 and is left unchanged. A non-digit port returns 0 with
    ''' the address unchanged.
    ''' </summary>
    Private Function getnetworkport(ByVal baseaddress As String, ByRef cleanaddress As String) As Int32
        Dim colonlocation As Int32
        Dim bracketlocation As Int32
        Dim locationhaveport As Boolean
        Dim locationportstring As String
        Dim locationportvalue As Int32
        cleanaddress = baseaddress
        colonlocation = baseaddress.LastIndexOf(":"c)
        bracketlocation = baseaddress.LastIndexOf("]"c)
        If colonlocation > -1 Then
            If bracketlocation = -1 Then
                locationhaveport = True
            Else
                locationhaveport = colonlocation > bracketlocation
            End If
        Else
            locationhaveport = False
        End If
        If Not locationhaveport Then Return 0
        locationportstring = baseaddress.Substring(colonlocation + 1)
        locationportvalue = 0
        If ParseValue(locationportstring, locationportvalue) Then
            If locationportvalue <= 65535 Then
                cleanaddress = baseaddress.Substring(0, colonlocation)
            Else
                ' Assigning Nothing to an Int32 gives 0, so a port above 65535 returns 0 and the
                ' address is not trimmed.
                locationportvalue = Nothing
            End If
        End If
        Return locationportvalue
    End Function
#End Region

#Region "User Helpers"
    Private Sub handleuserlogoff(ByVal userid As Int32, ByVal userinternalid As Int32)
        If (globaluserid <> userid) Or (globaluserinternalid <> userinternalid) Then Exit Sub
        ' Ends the whole application, but only when the logoff names the current user.
        Windows.Forms.Application.Exit()
    End Sub
#End Region

#Region "Local Offset Changes"
    ''' <summary>
    ''' Shifts the device id by the offset only when the result lies in 1 to 200 and the recorded
    ''' viewer's TryOpenMedia reports at least 1 for it. For example, device 10 with offset -3 gives
    ''' 7 if available, otherwise 10.
    ''' </summary>
    Private Function applyrecordoffset(ByVal servercontext As Int16, ByVal deviceid As Int16, ByVal offset As Int32) As Int16
        If offset = 0 Then Return deviceid
        Dim modifieddeviceid As Int16 = deviceid + offset
        If modifieddeviceid < 1 OrElse modifieddeviceid > 200 Then Return deviceid
        If UcLiveViewer22.TryOpenMedia(servercontext, -1, CShort(modifieddeviceid), 5) < 1 Then Return deviceid
        Return modifieddeviceid
    End Function
#End Region

End Class
