' Shows one camera's live or preview stream inside the base viewer and turns mouse drags and arrow
' or digit keys into PTZ events. OpenMedia checks the server, the cluster entry and the user's
' device permissions, and records the result in MediaStatus. When that status is 1, openmediacore
' builds a TCP receiver from the server profile and connects it. connectionidhandler then either
' sends a "media open" command (streams up to 2) or raises Connected, and sampledatahandler routes
' each incoming sample to audio or rendering. closemediacore undoes this and resets the PTZ state;
' cMessageWindow separately turns registered window messages into an event.
Imports System.IO
Imports System.Net


Imports System.Windows.Forms
Imports System.Data
Imports System.Drawing

Imports mobserver.ucBaseViewer
Imports mobserver.mMain

''' <summary>
''' Connection state lives in fields set by OpenMedia, so openmediacore, the handlers and
''' closemediacore all act on the most recent OpenMedia call.
''' </summary>
Public Class ucLiveViewer2
    Inherits ucBaseViewer

    ''' <summary>
    ''' The source argument is 1 for mouse drags and 3 for keyboard input in this class.
    ''' </summary>
    Public Event PTZPanTilt(ByVal panvalue As Integer, ByVal tiltvalue As Integer, ByVal source As Integer)
    Public Event PTZZoom(ByVal zoomvalue As Integer, ByVal source As Integer)
    ''' <summary>
    ''' Raised only for streams above 2, in place of sending the "media open" command.
    ''' </summary>
    Public Event Connected(ByVal servercontext As Short, ByVal deviceid As Short, ByVal connectionid As Long)
    ''' <summary>
    ''' Raised only when PlayAudio is on and the sample's byte 3 is 1; the whole received buffer is
    ''' passed, header included.
    ''' </summary>
    Public Event AudioSample(ByVal sampledata() As Byte, ByVal samplesize As Integer)
    
    ' displayed control properties
    ' ============================
    Private mediastatusproperty As Integer
    ''' <summary>
    ''' While True, sampledatahandler drops every sample, audio included; OpenMedia sets it back to
    ''' False.
    ''' </summary>
    Private refusevideoproperty As Boolean

    ' internal stream properties
    ' ==========================
    Private servercontext As Short
    ''' <summary>
    ''' For cluster devices this holds the argument plus 200, and that shifted id is what the open
    ''' and close commands send; device lookups use the unshifted argument.
    ''' </summary>
    Private deviceid As Short
    ''' <summary>
    ''' Streams up to 2 are treated as live (LIVEVIDEO permission, open/close commands, Connect(4));
    ''' higher streams as preview (RECORDPREVIEW, Connected event, Connect(6)).
    ''' </summary>
    Private stream As Integer
    Private framerate As Integer
    Private mediatypeid As Integer

    ' internal streaming properties
    ' =============================
    Private localendpoint As System.Net.IPEndPoint
    Private remoteendpoint As System.Net.IPEndPoint
  
    Private receiving As Boolean

    ''' <summary>
    ''' Long.MaxValue while waiting for the receiver's id, the receiver's id once it arrives, and 0
    ''' after close.
    ''' </summary>
    Private connectionid As Long
    ''' <summary>
    ''' Lets connectionidhandler act only on the first id after Connect is called.
    ''' </summary>
    Private connecting As Boolean

    Private mediareceiver As cMediaReceiver 

    '  internal playback properties
    ' =============================
    Private playaudioflag As Boolean

    ''' <summary>
    ''' Set while the left button is held with PTZ active; mouse moves raise pan/tilt only while it
    ''' is set.
    ''' </summary>
    Private ptzactive As Boolean
    Private ptzmouseflag As Boolean
    Private ptzpanvalue As Integer
    Private ptztiltvalue As Integer
    Private ptzzoomvalue As Integer
    ''' <summary>
    ''' Set on any key down while PTZ is active, mapped or not, and cleared on key up.
    ''' </summary>
    Private ptzkeyflag As Boolean

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' -1 no usable server, -2 server offline, -3 device missing or not permitted, 1 opening, 2
    ''' samples arriving, 0 closed.
    ''' </summary>
    Public ReadOnly Property MediaStatus() As Integer
        Get
            Return mediastatusproperty
        End Get
    End Property

    Public Property RefuseVideo() As Boolean
        Get
            Return refusevideoproperty
        End Get
        Set(ByVal value As Boolean)
            refusevideoproperty = value
        End Set
    End Property

    ''' <summary>
    ''' Passes the opposite flag to SetVideoStyle, so the digital-zooming style is set only while
    ''' PTZ is off; closemediacore turns PTZ off.
    ''' </summary>
    Public Sub ActivatePTZ(ByVal active As Boolean)
        ptzactive = active
        SetVideoStyle(VideoStyles.VIDEODIGITALZOOMING, Not active)
    End Sub

    Public Function IsPTZActive() As Boolean
        Return ptzactive
    End Function

    Public Overrides Sub Open(ByVal key() As Byte)
        MyBase.Open(key)
    End Sub

    ' methods affecting the view
    ' ==========================
    Public Sub OpenMedia(ByVal baseservercontext As Short, ByVal clusterservercontext As Short, ByVal deviceid As Short, ByVal stream As Integer, Optional ByVal framerate As Integer = -1)
        RefuseVideo = False
        ' Example: base 0, cluster 3, device 5 gives servercontext 3, Me.deviceid 205, and the
        ' cluster dataset is looked up under key 1.
        Dim hascluster As Boolean = (clusterservercontext > -1)
        servercontext = IIf(hascluster, clusterservercontext, baseservercontext)
        Me.deviceid = IIf(hascluster, deviceid + 200, deviceid)
        Me.stream = stream
        Me.framerate = framerate

        If servers(servercontext) Is Nothing Then servercontext = -1
        ' A server whose profile is "NO" counts as no server, giving status -1.
        If servercontext >= 0 AndAlso servers(servercontext).profile = "NO" Then servercontext = -1
        ' Cluster data is keyed by the base context plus 1, matching the lookups below.
        If hascluster And Not clusterinfo.ContainsKey(CShort(baseservercontext + 1)) Then servercontext = -1

        If servercontext < 0 Then
            mediastatusproperty = -1
        Else
            If servers(servercontext).online Then

                Dim restrictions As String
                If stream <= 2 Then
                    restrictions = GetRestrictionString(hascluster, baseservercontext, CameraPermissions.LIVEVIDEO)
                Else
                    restrictions = GetRestrictionString(hascluster, baseservercontext, CameraPermissions.RECORDPREVIEW)
                End If

                Dim rowarray() As cMServerDataSet.DEVICESRow
                If Not hascluster Then
                    ' "ALL" means no restriction; any other string is placed inside the IN (...)
                    ' list of the DataTable.Select filter.
                    If restrictions = "ALL" Then
                        rowarray = servers(baseservercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid))
                    Else
                        rowarray = servers(baseservercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid) & " AND id IN (" & restrictions & ")")
                    End If
                Else
                    If restrictions = "ALL" Then
                        rowarray = clusterinfo(CShort(baseservercontext + 1)).dataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid))
                    Else
                        rowarray = clusterinfo(CShort(baseservercontext + 1)).dataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid) & " AND id IN (" & restrictions & ")")
                    End If
                End If

                ' Select returns an empty array when nothing matches, so UBound -1 means the
                ' device is absent or not permitted.
                If UBound(rowarray) = -1 Then
                    mediastatusproperty = -3
                Else
                    mediastatusproperty = 1
                End If

            Else
                mediastatusproperty = -2
            End If
        End If

        ' The status text is shown only while no video is visible.
        If Not videovisible Then
            Dim resname As String
            Select Case mediastatusproperty
                Case -3
                    resname = "liveviewnodevice"
                Case -2
                    resname = "liveviewservernotconnected"
                Case -1
                    resname = "liveviewernoserver"
                Case 1
                    resname = "liveviewwaiting"
                Case Else
                    resname = String.Empty
            End Select
            Label1.Text = GetText(resname)
            Label1.Visible = True
        End If

        If mediastatusproperty = 1 Then
            ' start media
            Dim rowserver() As cMServerDataSet.STREAMSRow
            If Not hascluster Then
                ' The media type always comes from the device's stream 1 row, whichever stream was
                ' requested; without that row it is 1.
                rowserver = servers(baseservercontext).serverdataset.STREAMS.Select("deviceid=" & cMConvert.ToString(deviceid) & " AND streamid=1")
            Else
                rowserver = clusterinfo(CShort(baseservercontext + 1)).dataset.STREAMS.Select("deviceid=" & cMConvert.ToString(deviceid) & " AND streamid=1")
            End If

            ' Only the first matching row is used.
            If UBound(rowserver) = -1 Then mediatypeid = 1 Else mediatypeid = rowserver(0).mediatypeid

            ' openmediacore reads servercontext, stream and mediatypeid from the fields set above.
            openmediacore()
        End If

    End Sub

    ''' <summary>
    ''' Runs the same server, online and permission checks as OpenMedia and returns the same codes,
    ''' but always against the base server and without changing any field, label or connection.
    ''' </summary>
    Public Function TryOpenMedia(ByVal baseservercontext As Short, ByVal clusterservercontext As Short, ByVal deviceid As Short, ByVal stream As Integer) As Integer
        Dim tempservercontext As Short = baseservercontext

        If servers(tempservercontext) Is Nothing Then tempservercontext = -1
        If tempservercontext >= 0 AndAlso servers(tempservercontext).profile = "NO" Then tempservercontext = -1

        If tempservercontext < 0 Then
            TryOpenMedia = -1
        Else
            If servers(tempservercontext).online Then

                Dim restrictions As String
                If stream <= 2 Then
                    restrictions = GetRestrictionString(False, tempservercontext, CameraPermissions.LIVEVIDEO)
                Else
                    restrictions = GetRestrictionString(False, tempservercontext, CameraPermissions.RECORDPREVIEW)
                End If

                Dim rowarray() As cMServerDataSet.DEVICESRow
                If restrictions = "ALL" Then
                    rowarray = servers(tempservercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid))
                Else
                    rowarray = servers(tempservercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid) & " AND id IN (" & restrictions & ")")
                End If

                If UBound(rowarray) = -1 Then
                    TryOpenMedia = -3
                Else
                    TryOpenMedia = 1
                End If

            Else
                TryOpenMedia = -2
            End If
        End If
    End Function

    Public Sub CloseMedia()
        closemediacore()
    End Sub

    ''' <summary>
    ''' Media is torn down before the base viewer closes.
    ''' </summary>
    Public Overrides Sub Close()
        closemediacore()
        MyBase.Close()
    End Sub

    ''' <summary>
    ''' Only sets the flag; it takes effect from the next audio sample.
    ''' </summary>
    Public Sub PlayAudio()
        playaudioflag = True
    End Sub

    Public Sub MuteAudio()
        playaudioflag = False
    End Sub


    ''' <summary>
    ''' The base handler runs first and wins if it handles the press. With PTZ active, the press
    ''' itself is then treated as a move, so pan/tilt for the press position is raised at once.
    ''' </summary>
    Protected Overrides Function mouseleftdownhandler(ByVal source As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean
        If MyBase.mouseleftdownhandler(source, x, y) Then Return True
        If ptzactive Then ptzmouseflag = True
        mousemovehandler(source, x, y)
        Return False
    End Function

    Protected Overrides Function mousemovehandler(ByVal source As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean
        If MyBase.mousemovehandler(source, x, y) Then Return True
        If ptzactive And ptzmouseflag Then
            Dim newpanvalue As Integer = getintervalvaluex(x)
            Dim newtiltvalue As Integer = getintervalvaluey(y)
            ' Raising only on a change keeps small moves within the same interval from repeating
            ' the event.
            If (newpanvalue <> ptzpanvalue) Or (newtiltvalue <> ptztiltvalue) Then
                ptzpanvalue = newpanvalue
                ptztiltvalue = newtiltvalue
                RaiseEvent PTZPanTilt(newpanvalue, newtiltvalue, 1)
            End If
        End If
        Return False
    End Function

    Protected Overrides Function mouseleftuphandler(ByVal source As Integer) As Boolean
        If MyBase.mouseleftuphandler(source) Then Return True
        ' Releasing the button sends a 0,0 stop and resets the stored values, also for a drag that
        ' PTZ being turned off interrupted.
        If ptzmouseflag Then
            ptzmouseflag = False

            ptzpanvalue = 0
            ptztiltvalue = 0
            RaiseEvent PTZPanTilt(0, 0, 1)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Keys give a fixed speed of 10. For example, Right raises PTZPanTilt(10, 0, 3) and D2 raises
    ''' PTZZoom(-10, 3). Other keys raise nothing.
    ''' </summary>
    Protected Overrides Function keydownhandler(ByVal source As Integer, ByVal keycode As System.Windows.Forms.Keys) As Boolean
        If MyBase.keydownhandler(source, keycode) Then Return True

        If Not ptzactive Then Return False

        Dim motionfactor As Integer = 10

        Select Case keycode
            ' =======
            ' pan-tilt
            ' =======
            Case Keys.Up
                ptzpanvalue = 0
                ptztiltvalue = motionfactor
                RaiseEvent PTZPanTilt(0, motionfactor, 3)
            Case Keys.Right
                ptzpanvalue = motionfactor
                ptztiltvalue = 0
                RaiseEvent PTZPanTilt(motionfactor, 0, 3)
            Case Keys.Down
                ptzpanvalue = 0
                ptztiltvalue = -motionfactor
                RaiseEvent PTZPanTilt(0, -motionfactor, 3)
            Case Keys.Left
                ptzpanvalue = -motionfactor
                ptztiltvalue = 0
                RaiseEvent PTZPanTilt(-motionfactor, 0, 3)
                ' ======
                ' zoom
                ' ======
            Case Keys.D2
                ptzzoomvalue = -motionfactor
                RaiseEvent PTZZoom(-motionfactor, 3)
            Case Keys.D1
                ptzzoomvalue = motionfactor
                RaiseEvent PTZZoom(motionfactor, 3)
        End Select
        ptzkeyflag = True

        Return False
    End Function

    ''' <summary>
    ''' Releasing any arrow key stops both axes with 0,0, and releasing D1 or D2 stops the zoom,
    ''' whichever key was pressed.
    ''' </summary>
    Protected Overrides Function keyuphandler(ByVal source As Integer, ByVal keycode As System.Windows.Forms.Keys) As Boolean
        If MyBase.keyuphandler(source, keycode) Then Return True

        If Not ptzactive Then Return False

        Select Case keycode
            ' =======
            ' pan-tilt
            ' =======
            Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
                ptzpanvalue = 0
                ptztiltvalue = 0
                RaiseEvent PTZPanTilt(0, 0, 3)
                ' ======
                ' zoom
                ' ======
            Case Keys.D1, Keys.D2
                ptzzoomvalue = 0
                RaiseEvent PTZZoom(0, 3)
        End Select
        ptzkeyflag = False

        Return False
    End Function

    Private Sub openmediacore()

        Dim serverip As String

        Dim profile As String = servers(servercontext).profile
        ' Previews never use the LOCAL profile. LOCAL and DEFAULT both go to the LAN address on
        ' the fixed SERVERPORT.
        If stream > 2 Then
            If profile = "LOCAL" Then profile = "DEFAULT"
        End If

        Select Case profile
            Case "LOCAL", "DEFAULT"
                serverip = servers(servercontext).lanaddress
                localendpoint = New System.Net.IPEndPoint(IPAddress.Any, SERVERPORT)
                remoteendpoint = New System.Net.IPEndPoint(IPAddress.Parse(serverip), SERVERPORT)
                mediareceiver = mNetManager.CreateTCPReceiver(localendpoint, remoteendpoint)
            Case "REMOTE"
                serverip = servers(servercontext).wanaddress
                ' REMOTE uses the WAN address, and the server's WAN port for both the local and
                ' the remote endpoint.
                localendpoint = New System.Net.IPEndPoint(IPAddress.Any, servers(servercontext).wanport)
                remoteendpoint = New System.Net.IPEndPoint(IPAddress.Parse(serverip), servers(servercontext).wanport)
                mediareceiver = mNetManager.CreateTCPReceiver(localendpoint, remoteendpoint)
        End Select

        ' Handlers are registered and connectionid is marked pending before Connect is called.
        mediareceiver.RegisterEventHandlers(AddressOf connectionidhandler, AddressOf sampledatahandler, Nothing, Nothing)
        connectionid = Long.MaxValue

        ' No new connect is started while the receiver is already connected or connecting.
        If (Not mediareceiver.Connected) And (Not mediareceiver.Connecting) Then
            connecting = True
            mediareceiver.Connect(IIf(stream <= 2, 4, 6))
        End If

    End Sub

    Private Sub connectionidhandler(ByVal id As Long, ByVal userdata As Object)

        ' Nine slots, indices 0 to 8, for the "media open" command.
        Dim command(8) As String

        If Not connecting Then Return
        connecting = False
        connectionid = id

        ' Live streams request the media from the server's commander. The command carries the user
        ' ids, the shifted device id, the receiver's connection id, the stream, the frame rate (-1
        ' by default) and the media type.
        If stream <= 2 Then
            command(0) = "media"
            command(1) = "open"
            command(2) = cMConvert.ToString(globaluserid)
            command(3) = cMConvert.ToString(globaluserinternalid)
            command(4) = cMConvert.ToString(deviceid)
            command(5) = cMConvert.ToString(connectionid)
            command(6) = cMConvert.ToString(stream)
            command(7) = cMConvert.ToString(framerate)
            command(8) = cMConvert.ToString(mediatypeid)
            commanders(servercontext).SendCommand(command, 0, False, 0, False)
        Else
            RaiseEvent Connected(servercontext, deviceid, connectionid)
        End If

    End Sub

    Private Sub sampledatahandler(ByVal data() As Byte, ByVal size As Integer, ByVal userdata As Object)

        If refusevideoproperty Then Return

        ' The first sample accepted after an open moves MediaStatus from 1 to 2.
        If Not receiving Then
            receiving = True
            mediastatusproperty = 2
        End If
        ' Byte 3 of each sample holds its type: 1 is audio and 0 is video. Samples of any other
        ' type are dropped.
        Dim samplemediatypeid As Short = data(3)

        Select Case samplemediatypeid
            Case 1
                If playaudioflag Then RaiseEvent AudioSample(data, size)
            Case 0
                RenderSample(data, size)
        End Select
    End Sub

    Private Sub closemediacore()
        Dim command(6) As String

        ' The label is hidden on every call, even when nothing is open.
        Label1.Visible = False

        ' Status 0 or below means nothing was opened or it is already closed, so a repeated call
        ' only hides the label.
        If mediastatusproperty <= 0 Then Return


        ' The handlers are removed before the receiver is closed.
        mediareceiver.UnregisterEventHandlers(AddressOf connectionidhandler, AddressOf sampledatahandler, Nothing)

        mediastatusproperty = 0
        mediareceiver.Close()
        ptzmouseflag = False
        ptzkeyflag = False
        ptzpanvalue = 0
        ptztiltvalue = 0
        ptzzoomvalue = 0
        ' The close command mirrors the open command for live streams. It sends connectionid,
        ' which is still Long.MaxValue if no id arrived.
        If stream <= 2 Then
            command(0) = "media"
            command(1) = "close"
            command(2) = cMConvert.ToString(globaluserid)
            command(3) = cMConvert.ToString(globaluserinternalid)
            command(4) = cMConvert.ToString(deviceid)
            command(5) = cMConvert.ToString(connectionid)
            command(6) = cMConvert.ToString(stream)
            commanders(servercontext).SendCommand(command, 0, False, 0, False)
        End If

        connectionid = 0
        receiving = False
        ' Also restores the digital-zooming style through ActivatePTZ.
        ActivatePTZ(False)
    End Sub

End Class

''' <summary>
''' Raises Message for window messages whose ids were registered, and passes every message on to the
''' base WndProc either way.
''' </summary>
Public Class cMessageWindow
    Inherits Microsoft.WindowsCE.Forms.MessageWindow

    Public Event Message(ByVal msg As Integer)
    Private messages As New List(Of Integer)

    ''' <summary>
    ''' Appends the ids; duplicates are kept, and UnregisterMessages clears them all.
    ''' </summary>
    Public Sub RegisterMessages(ByVal ParamArray msg() As Integer)
        For i As Integer = 0 To UBound(msg)
            messages.Add(msg(i))
        Next
    End Sub

    Public Sub UnregisterMessages()
        messages.Clear()
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Microsoft.WindowsCE.Forms.Message)
        If messages.Contains(m.Msg) Then
            RaiseEvent Message(m.Msg)
        End If
        MyBase.WndProc(m)
    End Sub
End Class
