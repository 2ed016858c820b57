' Opens a TCP media connection to a selected server and re-raises the audio sample data that
' arrives on it. OpenMedia fixes the server context and device id, then openmediacore builds the
' receiver, registers its handlers and starts connecting. The first connection id reported makes
' connectionidhandler send a "media open" command through that server's commander. The attached
' flag gates sample delivery and lets CloseMedia run only once, which unregisters, closes and
' sends a matching "media close".
Imports System.Net

Public Class cAudioReceiver
    Public Event AudioSample(ByVal sampledata() As Byte, ByVal samplesize As Integer)

    Private servercontext As Short = -1
    Private deviceid As Short

    Private mediareceiver As cMediaReceiver

    Private localendpoint As IPEndPoint
    Private remoteendpoint As IPEndPoint

    Private connecting As Boolean
    Private connectionid As Int64

    Private attached As Boolean

    ''' <summary>
    ''' A cluster context above -1 overrides the base one and adds 200 to the device id: base 0,
    ''' cluster 3, device 5 gives context 3 and device 205, while cluster -1 gives context 0 and
    ''' device 5.
    ''' </summary>
    Public Sub OpenMedia(ByVal baseservercontext As Short, ByVal clusterservercontext As Short, ByVal deviceid As Short)
        Dim iscluster As Boolean = clusterservercontext > -1

        Me.servercontext = CShort(IIf(iscluster = True, clusterservercontext, baseservercontext))
        Me.deviceid = CShort(IIf(iscluster = True, deviceid + 200, deviceid))

        openmediacore()
    End Sub

    Public Sub CloseMedia()
        If attached = False Then Return

        ' Cleared first so that samples still arriving are dropped by sampledatahandler.
        attached = False

        mediareceiver.UnregisterEventHandlers(AddressOf connectionidhandler, AddressOf sampledatahandler, Nothing)

        mediareceiver.Close()

        Dim commandex(6) As String

        commandex(0) = "media"
        commandex(1) = "close"
        commandex(2) = cMConvert.ToString(mMain.globaluserid)
        commandex(3) = cMConvert.ToString(mMain.globaluserinternalid)
        commandex(4) = cMConvert.ToString(Me.deviceid)
        commandex(5) = cMConvert.ToString(connectionid)
        commandex(6) = "2"

        mMain.commanders(Me.servercontext).SendCommand(commandex, 0, False, 0, False)

        connectionid = 0
    End Sub

    Private Sub openmediacore()
        Dim server As String

        Select Case mMain.servers(Me.servercontext).profile
            Case "LOCAL", "DEFAULT"
                server = mMain.servers(Me.servercontext).lanaddress
                ' LAN profiles use SERVERPORT at both ends. REMOTE uses the server's wanport at
                ' both ends.
                localendpoint = New IPEndPoint(IPAddress.Any, mMain.SERVERPORT)
                remoteendpoint = New IPEndPoint(IPAddress.Parse(server), mMain.SERVERPORT)
                mediareceiver = mNetManager.CreateTCPReceiver(localendpoint, remoteendpoint)
            Case "REMOTE"
                server = mMain.servers(Me.servercontext).wanaddress
                localendpoint = New IPEndPoint(IPAddress.Any, mMain.servers(Me.servercontext).wanport)
                remoteendpoint = New IPEndPoint(IPAddress.Parse(server), mMain.servers(Me.servercontext).wanport)
                mediareceiver = mNetManager.CreateTCPReceiver(localendpoint, remoteendpoint)
        End Select

        mediareceiver.RegisterEventHandlers(AddressOf connectionidhandler, AddressOf sampledatahandler, Nothing, Nothing)

        ' Stays Int64.MaxValue until connectionidhandler records the receiver's id; CloseMedia
        ' sends whatever value is current at that point.
        connectionid = Int64.MaxValue

        ' Connect is started only if the receiver is idle, and the connecting flag marks that the
        ' next id report should send the open command.
        If mediareceiver.Connected = False And mediareceiver.Connecting = False Then
            connecting = True
            mediareceiver.Connect(4)
        End If

        attached = True
    End Sub

    Private Sub connectionidhandler(ByVal id As Int64, ByVal userdata As Object)
        ' Only the first id after a Connect started here is acted on, so "media open" is sent once
        ' per attempt.
        If connecting = False Then Return

        connecting = False
        connectionid = id

        Dim commandex(8) As String

        commandex(0) = "media"
        commandex(1) = "open"
        commandex(2) = cMConvert.ToString(mMain.globaluserid)
        commandex(3) = cMConvert.ToString(mMain.globaluserinternalid)
        commandex(4) = cMConvert.ToString(Me.deviceid)
        commandex(5) = cMConvert.ToString(connectionid)
        commandex(6) = "2"
        commandex(7) = "-1"
        commandex(8) = "1"

        mMain.commanders(Me.servercontext).SendCommand(commandex, 0, False, 0, False)
    End Sub

    Private Sub sampledatahandler(ByVal data() As Byte, ByVal size As Integer, ByVal userdata As Object)
        If attached = False Then Return

        RaiseEvent AudioSample(data, size)
    End Sub
End Class
