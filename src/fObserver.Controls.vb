' Handles the viewer form's controls: it applies rights changes pushed by an administrator,
' switches the live and recording panels in and out of full screen, and sends PTZ, preset and
' output commands for the live device. It also saves snapshots, stores local display settings, and
' drives a three-level recording browser (days, hours, two-minute slots). The browser sends
' "loadstatsm" and "loadeventsm" requests, and replies arrive through handlemedialoadstatsm.
' Requests and replies are matched by session counters, and the grid level lives in recordcontext.
' attachmediatime and detachmediatime are a pair that share mediatimeresolution.
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class fObserver
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Per-day statistics from the last accepted overview reply, at most 42 entries after trimming,
  ''' and only devices the user may preview.
  ''' </summary>
  Private recordstatistics As cRecstatRow() = New cRecstatRow() {}
  ''' <summary>
  ''' Current browser level: 0 shows days, 1 shows the 24 hours of recordactualindex, and 2 shows
  ''' the 30 two-minute slots of recordactualhour. LinkLabel2 and the grid's CellSelected handler
  ''' both branch on it.
  ''' </summary>
  Private recordcontext As Integer
  Private recordactualindex As Integer
  Private recordactualhour As Integer
  ''' <summary>
  ''' Hour window for the events request, in DateTime ticks. It is set when an hour cell is chosen,
  ''' and eventslaststamp is one hour after eventsfirststamp.
  ''' </summary>
  Private eventsfirstdate As Date
  Private eventsfirststamp As Long
  Private eventslaststamp As Long
  ''' <summary>
  ''' Timer period in milliseconds that was passed to timeBeginPeriod. It is kept so timeEndPeriod
  ''' gets the same value.
  ''' </summary>
  Private mediatimeresolution As UInteger

  ' ##################################
  ' Rights Distribution
  ' ##################################

  ' Handle System Restrict (system restrictions updated by admin)
  Private Sub handlesystemrestrict(ByVal servercontext As Short, ByVal userid As Integer, ByVal userinternalid As Integer, ByVal devices As String, ByVal permissions As String, ByVal ptzpriorities As String, ByVal recordlimits As String)
    Dim devicesarray() As String
    Dim permissionsarray() As String
    Dim ptzprioritiesarray() As String
    Dim recordlimitsarray() As String
    Dim range As Boolean
    Dim newrestriction As cMServerDataSet.RESTRICTIONSRow
    Dim actualrestrictions() As cMServerDataSet.RESTRICTIONSRow
    Dim index As Integer

    ' Check whether we are in the range
    If (userid <= 1000000) Then
      ' A plain user id (up to 1000000) affects this client only when both the id and the internal
      ' id match the logged-in user.
      If (globaluserid = userid And globaluserinternalid = userinternalid) Then
        range = True
      End If
    Else
      ' Ids above 1000000 name a group as 1000000 plus the group id. They concern this client when
      ' that group is the user's current group.
      Dim users() As cMAdministratorDataSet.USERSRow
      users = madministratordataset.USERS.Select("id=" & cMConvert.ToString(globaluserid) & " AND internalid=" & cMConvert.ToString(globaluserinternalid))

      Dim actualgroupid As Integer = 0
      If UBound(users) > -1 Then
        ' Any value other than "EMPTY" means dynamic groups are in use, so the session's dynamic
        ' group id counts instead of the stored group. If no user row is found, actualgroupid
        ' stays 0. It then never matches, because userid - 1000000 is at least 1 here.
        If users(0).dynamicgroupids <> "EMPTY" Then
          actualgroupid = globaldynamicgroupid
        Else
          actualgroupid = users(0).groupid
        End If
      End If

      If actualgroupid = userid - 1000000 Then
        range = True
      End If
    End If

    ' Group restrictions are always rewritten, even for other groups, so the local copy stays
    ' current. A plain user's rows change only when that user is the local one.
    If range Or userid > 1000000 Then
      ' Remove all restrictions for this user
      actualrestrictions = servers(servercontext).serverdataset.RESTRICTIONS.Select("userid=" & cMConvert.ToString(userid) & " AND userinternalid=" & cMConvert.ToString(userinternalid))
      For index = 0 To UBound(actualrestrictions)
        servers(servercontext).serverdataset.RESTRICTIONS.RemoveRESTRICTIONSRow(actualrestrictions(index))
      Next

      ' "ALL" adds no rows, so after the removal above the user or group has no entries in
      ' RESTRICTIONS.
      Select Case devices
        Case "ALL"
        Case Else
          ' The four lists are parallel by position. For example, devices "3,5" with ptzpriorities
          ' "1,2" gives two rows: device 3 at priority 1 and device 5 at priority 2.
          devicesarray = devices.Split(","c)
          permissionsarray = permissions.Split(","c)
          ptzprioritiesarray = ptzpriorities.Split(","c)

          ' This might be null which means everything is the lowest :)
          If (recordlimits <> "") Then
            recordlimitsarray = recordlimits.Split(","c)
          Else
            recordlimitsarray = Nothing
          End If

          For index = 0 To UBound(devicesarray)
            newrestriction = servers(servercontext).serverdataset.RESTRICTIONS.NewRESTRICTIONSRow
            newrestriction.userinternalid = userinternalid
            newrestriction.userid = userid
            newrestriction.deviceid = cMConvert.ToInteger(devicesarray(index))
            newrestriction.rights = permissionsarray(index)
            newrestriction.ptzpriority = cMConvert.ToInteger(ptzprioritiesarray(index))

            newrestriction.recordlimit = 0
            If Not recordlimitsarray Is Nothing Then
              newrestriction.recordlimit = cMConvert.ToInteger(recordlimitsarray(index))
            End If

            servers(servercontext).serverdataset.RESTRICTIONS.AddRESTRICTIONSRow(newrestriction)
          Next
      End Select

    End If

    ' Update tree view and the user if he's affected
    ' This will only happen if we're at our range
    If Not range Then Return

    ' The refreshes run only for the local user or their group, since only they change what this
    ' client may show.
    refreshdevices()
    refreshviewer()
  End Sub

  ' Handle User Rights (user rights updated by admin)
  Private Sub handleuserrights(ByVal userid As Integer, ByVal userinternalid As Integer, ByVal permission As String, ByVal ptzpriority As Integer, ByVal recordlimit As Integer)
    Dim users() As cMAdministratorDataSet.USERSRow

    ' Just 1 user for our local user so we don't need any checks
    If Not userid = globaluserid Or Not userinternalid = globaluserinternalid Then Return

    users = madministratordataset.USERS.Select("id=" & cMConvert.ToString(userid))

    users(0).rights = permission
    users(0).mptzpriority = ptzpriority
    users(0).recordlimit = recordlimit
    ' AcceptChanges marks the edited row as unchanged, so these pushed values count as already
    ' saved.
    users(0).AcceptChanges()

    ' Basic permissions are refreshed first, so the device tree and viewer are rebuilt against the
    ' new rights.
    refreshbasicpermissions()
    refreshdevices()
    refreshviewer()
  End Sub

  ' ##################################
  ' Main Layout
  ' ##################################
  Private Sub menuitemfull_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemfull.Click
    togglefullscreen()
  End Sub

  Private Sub togglefullscreen()
    fullscreenflag = Not fullscreenflag
    menuitemfull.Checked = fullscreenflag

    ' Suspending layout applies the window state, menu, panel visibility and viewer bounds as one
    ' layout pass.
    Me.SuspendLayout()

    Me.WindowState = IIf(fullscreenflag, FormWindowState.Maximized, FormWindowState.Normal)
    Me.Menu = IIf(fullscreenflag, Nothing, MainMenu1)

    ' Only the live view (1) and the recording view (4) have bars to hide. Other content values
    ' only change the window state and the menu.
    Select Case actualcontents
      Case 1
        ' Live
        Me.panelvideoliveptz.Visible = Not fullscreenflag
        Me.panelvideoliveoutput.Visible = Not fullscreenflag

        If fullscreenflag Then
          Me.UcLiveViewer21.Top = 0
          Me.UcLiveViewer21.Height = Me.panelvideolive.Height
        Else
          Me.UcLiveViewer21.Top = Me.panelvideoliveptz.Height
          ' In normal mode the viewer sits under the PTZ bar and fills the panel minus both bars.
          ' In full screen it fills the whole panel.
          Me.UcLiveViewer21.Height = Me.panelvideolive.Height - Me.panelvideoliveptz.Height - Me.panelvideoliveoutput.Height
        End If
      Case 4
        ' Recording
        Me.panelvideorecordptz.Visible = Not fullscreenflag
        Me.panelvideorecordcontrol.Visible = Not fullscreenflag

        If fullscreenflag Then
          Me.UcLiveViewer22.Top = 0
          Me.UcLiveViewer22.Height = Me.panelvideorecord.Height
        Else
          Me.UcLiveViewer22.Top = Me.panelvideorecordptz.Height
          Me.UcLiveViewer22.Height = Me.panelvideorecord.Height - Me.panelvideorecordptz.Height - Me.panelvideorecordcontrol.Height
        End If

    End Select

    Me.ResumeLayout()

  End Sub

  Private Sub fObserver_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If Me.panelwelcome.Visible Then
      ' On the welcome panel, keys 1 and 2 choose the first or second language.
      If e.KeyCode = Keys.D1 Then
        selectlanguage(0)
      End If
      If e.KeyCode = Keys.D2 Then
        selectlanguage(1)
      End If
    End If

    ' Enter leaves full screen. With the menu hidden, this key is the way back besides the mouse.
    ' Marking it handled stops further processing of the key.
    If fullscreenflag And e.KeyCode = Keys.Enter Then
      togglefullscreen()
      e.Handled = True
    End If
  End Sub

  Private Sub UcImageButton1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UcImageButton1.MouseDown
    ' The Tag is set by setupzoombuttons: 0 means digital zoom in the viewer, and 1 means the
    ' button drives the camera's PTZ zoom.
    Dim context As Integer = CType(CType(sender, ucImageButton).Tag, Integer)
    If context = 0 Then
      ' Digital Zoom
      Me.UcLiveViewer21.ExternalDigitalZoom(True)
    Else
      ' PTZ Zoom
      ptzzoomhandler(10, 3)
    End If
  End Sub

  Private Sub UcImageButton1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UcImageButton1.MouseUp
    Dim context As Integer = CType(CType(sender, ucImageButton).Tag, Integer)
    If context = 1 Then
      ' Releasing the button sends zoom 0, which stops the camera. Digital zoom needs no release
      ' action.
      ptzzoomhandler(0, 3)
    End If
  End Sub

  Private Sub UcImageButton2_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UcImageButton2.MouseDown
    Dim context As Integer = CType(CType(sender, ucImageButton).Tag, Integer)
    If context = 0 Then
      ' Digital Zoom
      Me.UcLiveViewer21.ExternalDigitalZoom(False)
    Else
      ' PTZ Zoom
      ptzzoomhandler(-10, 3)
    End If
  End Sub

  Private Sub UcImageButton2_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UcImageButton2.MouseUp
    Dim context As Integer = CType(CType(sender, ucImageButton).Tag, Integer)
    If context = 1 Then
      ptzzoomhandler(0, 3)
    End If
  End Sub

  Private Sub setuplivedevicecontext(ByVal context As DEVICECONTEXT)
    Dim servercontext As Short = liveservercontext
    Dim deviceid As Short = livedeviceid

    ' Ptz Context
    If Not localforcedigitalzoom AndAlso (context And DEVICECONTEXT.PTZ) > 0 Then
      If mMain.GetCameraPermission(False, servercontext, deviceid, mMain.CameraPermissions.PTZBASE) Then
        Me.setupptzcontext(servercontext, deviceid)
      End If
    End If

    ' Outputs Context
    If (context And DEVICECONTEXT.OUTPUTS) > 0 Then
      If mMain.GetCameraPermission(False, servercontext, deviceid, mMain.CameraPermissions.OUTPUTS) Then
        Me.setupoutputscontext(servercontext, deviceid)
      End If
    End If
  End Sub

  Private Sub resetdevicecontext(ByVal context As DEVICECONTEXT)
    ' Ptz Context
    If (context And DEVICECONTEXT.PTZ) > 0 Then
      Me.resetptzcontext()
    End If

    ' Outputs Context
    If (context And DEVICECONTEXT.OUTPUTS) > 0 Then
      Me.resetoutputscontext()
    End If
  End Sub

  Private Sub setupptzcontext(ByVal servercontext As Short, ByVal deviceid As Short)
    Dim caminfo() As cMServerDataSet.DEVICESRow
    Dim presets() As cMServerDataSet.PRESETSRow
    Dim value As String
    Dim index As Integer

    caminfo = servers(servercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid))
    ' For a camera without PTZ this returns early, so the zoom buttons stay in digital mode and
    ' the preset list stays disabled.
    If caminfo(0).ptz = 0 Then Return

    ' Get CameraPTZPriority
    activeptzpriority = mMain.GetCameraPTZPriority(False, servercontext, deviceid)

    ' Activate Ptz Functions
    Me.UcLiveViewer21.ActivatePTZ(True)

    ' Format zoom buttons for ptz
    Me.setupzoombuttons(True)

    ' Get presets
    presets = servers(servercontext).serverdataset.PRESETS.Select("deviceid=" & cMConvert.ToString(deviceid), "id ASC")
    For index = 0 To UBound(presets)
      ' Items use the form "id - name", and extractidfromitem reads the id back from that form.
      ' Items are appended here; only resetptzcontext empties the list.
      value = cMConvert.ToString(presets(index).id) & " - " & presets(index).name
      Me.ComboBox1.Items.Add(value)
    Next
    Me.ComboBox1.Enabled = True

    attachedptz = True
  End Sub

  Private Sub setupzoombuttons(ByVal ptz As Boolean)
    ' Both image sets and the Tag change together, so the picture on each button always matches
    ' the zoom mode its MouseDown handler uses.
    UcImageButton1.Images1 = IIf(ptz, mzoominimages1, dzoominimages1)
    UcImageButton1.Images2 = IIf(ptz, mzoominimages2, dzoominimages2)
    UcImageButton2.Images1 = IIf(ptz, mzoomoutimages1, dzoomoutimages1)
    UcImageButton2.Images2 = IIf(ptz, mzoomoutimages2, dzoomoutimages2)

    UcImageButton1.Tag = IIf(ptz, 1, 0)
    UcImageButton2.Tag = IIf(ptz, 1, 0)
  End Sub

  Private Sub resetptzcontext()
    Me.UcLiveViewer21.ActivatePTZ(False)

    ' Format zoom buttons for ptz
    Me.setupzoombuttons(False)

    ' Clearing the presets leaves no selection, and the SelectedIndexChanged handler ignores that
    ' state.
    Me.ComboBox1.Items.Clear()
    Me.ComboBox1.Enabled = False

    attachedptz = False
  End Sub

  Private Sub setupoutputscontext(ByVal servercontext As Short, ByVal deviceid As Short)
    ' The eight output buttons and the pulse time field are enabled and disabled as one group.
    Me.Button3.Enabled = True
    Me.Button4.Enabled = True
    Me.Button5.Enabled = True
    Me.Button6.Enabled = True
    Me.Button9.Enabled = True
    Me.Button10.Enabled = True
    Me.Button11.Enabled = True
    Me.Button12.Enabled = True
    Me.NumericUpDown2.Enabled = True

    attachedoutputs = True
  End Sub

  Private Sub resetoutputscontext()
    Me.Button3.Enabled = False
    Me.Button4.Enabled = False
    Me.Button5.Enabled = False
    Me.Button6.Enabled = False
    Me.Button9.Enabled = False
    Me.Button10.Enabled = False
    Me.Button11.Enabled = False
    Me.Button12.Enabled = False
    Me.NumericUpDown2.Enabled = False

    attachedoutputs = False
  End Sub

  Private Sub UcLiveViewer21_PTZPanTilt(ByVal panvalue As Integer, ByVal tiltvalue As Integer, ByVal source As Integer) Handles UcLiveViewer21.PTZPanTilt
    ptzpantilthandler(panvalue, tiltvalue, source)
  End Sub

  Private Sub UcLiveViewer21_PTZZoom(ByVal zoomvalue As Integer, ByVal source As Integer) Handles UcLiveViewer21.PTZZoom
    ptzzoomhandler(zoomvalue, source)
  End Sub

  ' Please also make sure that ptzpantilthandler and UcLiveViewer21_PTZPanTilt handle the same cases
  Private Sub ptzpantilthandler(ByVal panvalue As Integer, ByVal tiltvalue As Integer, ByVal source As Integer)
    Dim deviceid As Short
    Dim arguments(7) As String
    Dim internalservercontext As Short
    Dim internalpanvalue, internaltiltvalue, commandpriority As Integer

    ' Nothing is sent while the viewer's MediaStatus is below 2.
    If Me.UcLiveViewer21.MediaStatus < 2 Then Return

    internalservercontext = liveservercontext
    deviceid = livedeviceid

    ' Get speed from table according to ptz zoom
    If panvalue > 0 Then
      ' The viewer value picks a column in the speed table, and the sensitivity setting picks the
      ' row. A pan of 3 reads column 2. A pan of -3 reads column 2 too, via -(-3 + 1), and the
      ' result is negated to keep the direction.
      internalpanvalue = mMain.speedtable(localptzsensitivity - 1, panvalue - 1)
    End If
    If panvalue < 0 Then
      internalpanvalue = 0 - mMain.speedtable(localptzsensitivity - 1, (-(panvalue + 1)))
    End If

    If tiltvalue > 0 Then
      internaltiltvalue = mMain.speedtable(localptzsensitivity - 1, tiltvalue - 1)
    End If
    If tiltvalue < 0 Then
      internaltiltvalue = 0 - mMain.speedtable(localptzsensitivity - 1, (-(tiltvalue + 1)))
    End If

    arguments(0) = "ptz"
    arguments(1) = "pantilt"
    arguments(2) = cMConvert.ToString(deviceid)
    arguments(3) = cMConvert.ToString(internalpanvalue)
    arguments(4) = cMConvert.ToString(internaltiltvalue)
    arguments(5) = cMConvert.ToString(globaluserid)
    arguments(6) = cMConvert.ToString(globaluserinternalid)
    arguments(7) = cMConvert.ToString(activeptzpriority)

    ' A stop (both speeds 0) is sent with priority 0, and a movement with -1.
    commandpriority = IIf(internalpanvalue = 0 And internaltiltvalue = 0, 0, -1)

    mMain.commanders(internalservercontext).SendCommand(arguments, 0, True, commandpriority, False)
  End Sub

  ' Please also make sure that ptzzoomhandler and UcLiveViewer21_PTZZoom handle the same cases
  Private Sub ptzzoomhandler(ByVal zoomvalue As Integer, ByVal source As Integer)
    Dim deviceid As Short
    Dim arguments(6) As String
    Dim internalzoomvalue As Integer
    Dim internalservercontext As Short
    Dim commandpriority As Integer

    If Me.UcLiveViewer21.MediaStatus < 2 Then Return

    internalservercontext = liveservercontext
    deviceid = livedeviceid

    ' The viewer's zoom value is scaled by five, so the buttons' 10 and -10 become 50 and -50.
    internalzoomvalue = CInt(zoomvalue * 5.0)

    arguments(0) = "ptz"
    arguments(1) = "zoom"
    arguments(2) = cMConvert.ToString(deviceid)
    arguments(3) = cMConvert.ToString(internalzoomvalue)
    arguments(4) = cMConvert.ToString(globaluserid)
    arguments(5) = cMConvert.ToString(globaluserinternalid)
    arguments(6) = cMConvert.ToString(activeptzpriority)

    ' As with pan/tilt, a stop (0) is sent with priority 0 and any zoom movement with -1.
    commandpriority = IIf(zoomvalue = 0, 0, -1)

    mMain.commanders(internalservercontext).SendCommand(arguments, 0, True, commandpriority, False)
  End Sub

  Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
    Dim arguments(8) As String
    Dim deviceid As Short
    Dim presetid As Integer
    Dim internalservercontext As Short

    ' The no-selection state is skipped, so clearing the list sends no preset command.
    If Me.ComboBox1.SelectedIndex = -1 Then Return

    internalservercontext = liveservercontext
    deviceid = livedeviceid

    ' An item such as "12 - Door" gives preset id 12.
    presetid = extractidfromitem(CStr(Me.ComboBox1.SelectedItem))

    arguments(0) = "ptz"
    arguments(1) = "gotopreset"
    arguments(2) = cMConvert.ToString(deviceid)
    arguments(3) = cMConvert.ToString(presetid)
    arguments(4) = "0"
    ' The preset is requested with a fixed "0" argument and DEFAULTSPEED. It is sent with the same
    ' user ids and PTZ priority as the other PTZ commands.
    arguments(5) = cMConvert.ToString(DEFAULTSPEED)
    arguments(6) = cMConvert.ToString(globaluserid)
    arguments(7) = cMConvert.ToString(globaluserinternalid)
    arguments(8) = cMConvert.ToString(activeptzpriority)

    mMain.commanders(internalservercontext).SendCommand(arguments, 0, False, 0, False)
  End Sub

  Private Function extractidfromitem(ByVal item As String) As Integer
    ' The text before the first " - " is taken as the id.
    Dim location As Integer = item.IndexOf(" - ")
    Return cMConvert.ToInteger(item.Substring(0, location))
  End Function

  Private Sub menuitemsetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemsetup.Click
    Me.selectcontents(2, 0)
  End Sub

  Private Sub showlocalsettings()
    ' -1 is shown as RadioButton1. Any other value selects RadioButton2 and fills the numeric
    ' field.
    If locallivefps = -1 Then
      RadioButton1.Checked = True
    Else
      RadioButton2.Checked = True
      NumericUpDown1.Value = locallivefps
    End If

    CheckBox1.Checked = localaspectratio
    CheckBox2.Checked = localupsampling
    CheckBox3.Checked = localforcedigitalzoom

    TextBox4.Text = localsnapshotfolder
  End Sub

  Private Sub applylocalsettings()
    ' The live FPS value returns to -1 whenever RadioButton1 is checked, which is the same
    ' convention showlocalsettings reads.
    If RadioButton1.Checked Then
      locallivefps = -1
    Else
      locallivefps = NumericUpDown1.Value
    End If

    localaspectratio = CheckBox1.Checked
    localupsampling = CheckBox2.Checked
    localforcedigitalzoom = CheckBox3.Checked

    ' A blank folder keeps the previous snapshot folder. The settings above have already been
    ' applied at this point.
    If TextBox4.Text.Trim = String.Empty Then Return
    TextBox4.Text = TextBox4.Text.Trim
    ' The trailing backslash lets takesnapshotcore and getsnapshotfilename join the folder and the
    ' file name directly.
    If Not TextBox4.Text.EndsWith("\") Then
      TextBox4.Text += "\"
    End If

    localsnapshotfolder = TextBox4.Text
  End Sub

  Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
    ' The FPS number is editable only when the custom rate option is chosen.
    NumericUpDown1.Enabled = RadioButton2.Checked
  End Sub

  Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
    applylocalsettings()
  End Sub

  Private Sub outputbuttonclick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button3.Click, Button6.Click, Button5.Click, Button4.Click, Button12.Click, Button11.Click, Button10.Click, Button9.Click
    Dim arguments(4) As String
    Dim deviceid As Short
    Dim outputnumber As Integer
    Dim pulsetime As Integer
    Dim internalservercontext As Short

    internalservercontext = liveservercontext
    deviceid = livedeviceid

    ' Each output button's Tag holds the output number it pulses. The pulse time is read from
    ' NumericUpDown2 at click time.
    outputnumber = CType(CType(sender, System.Windows.Forms.Button).Tag, Integer)
    pulsetime = CType(NumericUpDown2.Value, Integer)

    arguments(0) = "output"
    arguments(1) = "pulse"
    arguments(2) = cMConvert.ToString(deviceid)
    arguments(3) = cMConvert.ToString(outputnumber)
    arguments(4) = cMConvert.ToString(pulsetime)

    mMain.commanders(internalservercontext).SendCommand(arguments, 0, False, 0, False)
  End Sub

  Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
    Me.takesnapshotcore(UcLiveViewer21)
  End Sub

  Private Sub takesnapshotcore(ByVal viewer As ucBaseViewer)
    Dim errorflag As Boolean
    Dim data() As Byte
    Dim filestream As System.IO.FileStream
    Dim timestamp As Long
    Dim size As Integer
    Dim filename As String

    ' Snapshot fills timestamp and the number of bytes to write.
    data = viewer.Snapshot(timestamp, size)
    ' No image data: the user is told and nothing is written.
    If data Is Nothing Then
      MsgBox(GetText("messagenosnapshot"), MsgBoxStyle.Critical, "NORTEVIO")
      Return
    End If

    ' The name is chosen from the frame's own timestamp, not from the current clock.
    filename = Me.getsnapshotfilename(timestamp)

    If Not Directory.Exists(localsnapshotfolder) Then
      Try
        Directory.CreateDirectory(localsnapshotfolder)
      Catch ex As Exception
        errorflag = True
        ' A folder or file that cannot be created jumps straight to the error message, skipping
        ' the write and close.
        GoTo errorpoint
      End Try
    End If

    Try
      filestream = New FileStream(localsnapshotfolder & filename, FileMode.Create, FileAccess.ReadWrite, FileShare.None)
    Catch ex As Exception
      errorflag = True
      GoTo errorpoint
    End Try

    Try
      ' Only size bytes are written, as reported by Snapshot, which need not be the array's full
      ' length.
      filestream.Write(data, 0, size)
    Catch ex As Exception
      errorflag = True
    End Try

    Try
      ' Close runs even after a failed write. A failure while closing does not change the outcome
      ' shown to the user.
      filestream.Close()
    Catch ex As Exception

    End Try

errorpoint:
    If errorflag Then
      MsgBox(GetText("messagesnapshoterror"), MsgBoxStyle.Critical, "NORTEVIO")
    Else
      MsgBox(GetText("messagesnapshotsaved") & filename & ".", MsgBoxStyle.Information, "NORTEVIO")
    End If
  End Sub

  Private Function getsnapshotfilename(ByVal timestamp As Long) As String
    Dim localtime As System.DateTime
    Dim filename As String
    Dim duplicatecounter As Integer

    ' The timestamp is treated as a UTC file time and converted to local time. It is then
    ' formatted as yyMMdd_HHmmss, with the year cut to its last two digits.
    localtime = System.DateTime.FromFileTimeUtc(timestamp).ToLocalTime

    filename = cMConvert.ToString(localtime.Year).Substring(2) & cMConvert.ToString(localtime.Month).PadLeft(2, "0"c) & cMConvert.ToString(localtime.Day).PadLeft(2, "0"c) & "_" & cMConvert.ToString(localtime.Hour).PadLeft(2, "0"c) & cMConvert.ToString(localtime.Minute).PadLeft(2, "0"c) & cMConvert.ToString(localtime.Second).PadLeft(2, "0"c)

    ' When the name is taken, a suffix is added. The counter is raised before the first check, so
    ' the first free candidate tried is name_2.jpg, then name_3.jpg, and so on.
    If File.Exists(localsnapshotfolder & filename & ".jpg") Then
      filename = filename & "_"
      duplicatecounter = 1
      Do
        duplicatecounter = duplicatecounter + 1
      Loop While File.Exists(localsnapshotfolder & filename & cMConvert.ToString(duplicatecounter) & ".jpg")
      filename = filename & cMConvert.ToString(duplicatecounter) & ".jpg"
    Else
      filename = filename & ".jpg"
    End If

    Return filename
  End Function

  Private Sub menuitemrecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuitemrecord.Click
    Me.selectcontents(3, 1)
  End Sub

  Private Sub refreshrecordoverview()
    Dim arguments(5) As String
    Dim deviceid As Short
    Dim recordlimit As Integer
    Dim load As String

    ' The grid, the events list, the stored timestamps and the statistics are cleared first, and
    ' the grid goes back to day level. Without a prepared server the view is left empty.
    UcSimpleGrid1.Reset()
    ListBox1.Items.Clear()

    Me.eventtimestamps.Clear()
    recordstatistics = New cRecstatRow() {}
    recordcontext = 0

    If prepareservercontext = -1 Then Return

    ' The prepared device id is turned into the id used for recordings by applyrecordoffset before
    ' the record limit is looked up.
    deviceid = applyrecordoffset(prepareservercontext, preparedeviceid, prepareoffset)
    recordlimit = mMain.GetCameraRecordLimit(prepareservercontext, deviceid)
    ' A record limit of -1 is sent as 0, so the range becomes "0:0".
    If recordlimit = -1 Then recordlimit = 0
    load = "0:" & cMConvert.ToString(recordlimit)

    ' Raising the session id makes replies to any earlier overview request stale;
    ' handlemedialoadstatsm drops them.
    overviewsessionid += 1
    arguments(0) = "media"
    arguments(1) = "loadstatsm"
    arguments(2) = cMConvert.ToString(deviceid)
    arguments(3) = "0"
    arguments(4) = cMConvert.ToString(overviewsessionid)
    arguments(5) = load

    ' A result of -1 means the command could not be sent. The loading text is then not shown.
    If mMain.commanders(prepareservercontext).SendCommand(arguments, 0, False, 0, False) = -1 Then
      MsgBox(GetText("commonservernotconnected"), MsgBoxStyle.Critical, "NORTEVIO")
      Return
    End If

    Me.Label12.Text = GetText("messageloadingoverview")
  End Sub

  Private Sub refreshrecordevents()
    Dim arguments(5) As String
    Dim recorddeviceid As Short

    If prepareservercontext = -1 Then Return

    recorddeviceid = applyrecordoffset(prepareservercontext, preparedeviceid, prepareoffset)

    ' The events session id is raised before each request, the same way as the overview session
    ' id.
    eventssessionid += 1
    arguments(0) = "media"
    arguments(1) = "loadeventsm"
    arguments(2) = cMConvert.ToString(recorddeviceid)
    arguments(3) = cMConvert.ToString(eventsfirststamp)
    arguments(4) = cMConvert.ToString(eventslaststamp)
    arguments(5) = cMConvert.ToString(eventssessionid)

    If commanders(prepareservercontext).SendCommand(arguments, 0, False, 0, False) = -1 Then
      MsgBox(GetText("commonservernotconnected"), MsgBoxStyle.Critical, "NORTEVIO")
      Return
    End If

    Me.Label12.Text = GetText("messageloadingevents")
  End Sub

  Public Sub handlemedialoadstatsm(ByVal servercontext As Short, ByVal deviceid As Short, ByVal usercontext As Integer, ByVal sessionid As Long, ByVal readdata As String)
    Dim splits() As String
    Dim parts() As String
    Dim index As Integer
    Dim count As Integer
    Dim permitted As Boolean
    Dim activerestrictions As Dictionary(Of Short, Object)

    ' Each overview request raises overviewsessionid. Any reply carrying a lower session id is out of
    ' date and is dropped, so an older request cannot overwrite a newer result.
    If sessionid < overviewsessionid Then Return

    ' The first element of the reply is skipped. Each later element splits into day, device id and
    ' 24 hourly values.
    splits = ASplit(1, readdata)

    ' We are working with donw day to up (7,6,5,4,3,2,1) so higher index, higher the day
    ReDim recordstatistics(UBound(splits) - 1)
    ' An empty restriction dictionary means no RECORDPREVIEW limits. Otherwise only devices
    ' present as keys are kept.
    activerestrictions = mMain.GetRestrictionDictionary(False, servercontext, mMain.CameraPermissions.RECORDPREVIEW)
    For index = 0 To UBound(splits) - 1
      parts = ASplit(0, splits(index + 1))
      ' The deviceid parameter is overwritten with the device id of each entry in the reply.
      deviceid = cMConvert.ToShort(parts(1))
      permitted = ((activerestrictions.Count = 0) Or (activerestrictions.ContainsKey(deviceid)))
      If permitted Then
        ' Permitted rows are packed to the front through count, and the array is then shrunk to
        ' count entries. With none left, it becomes empty.
        recordstatistics(count) = New cRecstatRow
        recordstatistics(count).day = cMConvert.ToInteger(parts(0))
        recordstatistics(count).deviceid = cMConvert.ToShort(parts(1))

        Dim i As Integer
        For i = 0 To 23
          recordstatistics(count).hours(i) = cMConvert.ToUInteger(parts(i + 2))
        Next

        count += 1
      End If
    Next
    ReDim Preserve recordstatistics(count - 1)

    Me.Label12.Text = String.Empty
    If count = 0 Then Me.Label12.Text = GetText("messagenodata")

    ' Only the final 42 entries are kept. For example, 50 rows give an offset of 8, so entries 8
    ' to 49 move to positions 0 to 41.
    If count > 42 Then
      Dim loaded As cRecstatRow() = recordstatistics
      Dim offset As Integer = count - 42
      ReDim recordstatistics(41)
      For i As Integer = 0 To 41
        recordstatistics(i) = loaded(i + offset)
      Next
      count = 42
    End If

    Me.displaydayview()
  End Sub

  Private Function getdaydate(ByVal statday As Integer) As System.DateTime
    Dim year As Integer
    Dim month As Integer
    Dim day As Integer

    ' The day value packs the year above bit 16, the month in bits 8 to 15 and the day in bits 0
    ' to 7.
    year = statday >> 16
    month = (statday And &HFF00) >> 8
    day = statday And &HFF

    Return New System.DateTime(year, month, day)
  End Function

  Private Sub displaydayview()
    Dim text As String
    Dim status As mMain.CellStatus

    ' The browser is set to day level. Each day cell gets its status from the row's StatusRow and
    ' is labelled day.month with no leading zeros.
    recordcontext = 0
    UcSimpleGrid1.Reset()

    For i As Integer = 0 To UBound(recordstatistics)
      status = recordstatistics(i).StatusRow
      text = Format(getdaydate(recordstatistics(i).day), "d.M")
      UcSimpleGrid1.SetCell(i, status, text)
    Next
  End Sub

  Private Sub displayhourview()
    Dim status As mMain.CellStatus
    Dim text As String
    Dim index As Integer

    recordcontext = 1
    UcSimpleGrid1.Reset()

    For index = 0 To 23
      ' The row's default indexer gives the status of each hour for the chosen day.
      status = recordstatistics(recordactualindex)(index)
      text = cMConvert.ToString(index).PadLeft(2, "0"c)
      UcSimpleGrid1.SetCell(index, status, text)
    Next
  End Sub

  Private Sub displayatomview()
    Dim status As mMain.CellStatus
    Dim text As String
    Dim index As Integer

    recordcontext = 2
    UcSimpleGrid1.Reset()

    ' Each hour value is a bit mask. Bit i marks media in the two-minute slot starting at minute 2
    ' × i, so cell 7 is labelled hour:14 and tests bit 7.
    For index = 0 To 29
      status = IIf(isbitset(recordstatistics(recordactualindex).hours(recordactualhour), index), mMain.CellStatus.ISMEDIA, 0)
      text = cMConvert.ToString(recordactualhour) & ":" & cMConvert.ToString(index * 2).PadLeft(2, "0"c)
      UcSimpleGrid1.SetCell(index, status, text)
    Next
  End Sub

  Private Function isbitset(ByVal value As UInteger, ByVal bit As Integer) As Boolean
    Dim testvalue As UInteger

    ' For bit 3 the mask is 8. A value of 12 then has the bit set, because 12 And 8 = 8.
    testvalue = CUInt(1 << bit)
    Return (testvalue = (value And testvalue))
  End Function

  Private Sub UcSimpleGrid1_CellSelected(ByVal index As Integer, ByVal text As String) Handles UcSimpleGrid1.CellSelected
    Select Case recordcontext
      Case 0
        recordactualindex = index
        Me.displayhourview()
      Case 1
        ' To preview again, we just click, then checked datetime is set but we do not jump to it
        recordactualhour = index
        Me.displayatomview()

        ' The events window runs from the chosen hour on that day to one hour later, which is
        ' 36,000,000,000 ticks at 10,000,000 ticks per second.
        eventsfirstdate = getdaydate(recordstatistics(recordactualindex).day).AddHours(recordactualhour)
        eventsfirststamp = eventsfirstdate.Ticks
        eventslaststamp = eventsfirststamp + (New TimeSpan(1, 0, 0)).Ticks
        refreshrecordevents()
      Case 2
        ' We can deviate from seconds to minutes to save space.
        recordfirstdate = getdaydate(recordstatistics(recordactualindex).day).AddHours(recordactualhour).AddMinutes(index * 2)
        ' The window starts 10000 ticks (one millisecond) before the slot start and spans two
        ' minutes. It is marked as local time, not UTC.
        recordfirststamp = recordfirstdate.Ticks - 10000

        recordlaststamp = recordfirststamp + (New TimeSpan(0, 2, 0)).Ticks
        recordtimestamp = recordfirststamp
        recordtimesinutc = False

        ' The recording content is selected before the clock is synced to the start of the window.
        selectcontents(4, 0)

        syncclockhandler(recordtimestamp)

    End Select
  End Sub

  Private Sub LinkLabel2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel2.Click
    Select Case recordcontext
      ' Goes back one level: from slots to hours (and clears the loaded events), and from hours to
      ' days. At day level there is nowhere to go, so it beeps.
      Case 2
        ListBox1.Items.Clear()
        Me.eventtimestamps.Clear()
        Me.displayhourview()
      Case 1
        Me.displaydayview()
      Case 0
        Beep()
    End Select
  End Sub

  Private Sub LinkLabel1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
    Me.selectcontents(3, 0)
  End Sub

  Private Sub UcImageButton4_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UcImageButton4.MouseDown
    ' These zoom buttons act only on the recording viewer's digital zoom. No PTZ path exists here.
    Me.UcLiveViewer22.ExternalDigitalZoom(True)
  End Sub

  Private Sub UcImageButton3_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UcImageButton3.MouseDown
    Me.UcLiveViewer22.ExternalDigitalZoom(False)
  End Sub

  Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
    Me.takesnapshotcore(UcLiveViewer22)
  End Sub

  Private Sub attachmediatime()
    Dim timecaps As mMain.sTimeCaps
    Dim result As UInteger

    ' Timer resolution we want
    mediatimeresolution = 5

    ' Check minimum resolution on this device and apply our own resolution when it is allowed
    result = mMain.timeGetDevCaps(timecaps, CUInt(Marshal.SizeOf(timecaps)))
    If timecaps.wPeriodMin > mediatimeresolution Then mediatimeresolution = timecaps.wPeriodMin

    ' Set multimedia timer resolution
    mMain.timeBeginPeriod(mediatimeresolution)
  End Sub

  Private Sub detachmediatime()
    mMain.timeEndPeriod(mediatimeresolution)
  End Sub

End Class
