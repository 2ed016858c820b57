Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Creates the media receivers and closes whatever is still open when the program ends.
''' </summary>
Public Module mNetManager

    ''' <summary>
    ''' Every receiver made by CreateTCPReceiver stays listed until its own Close calls Forget or
    ''' the module's Close runs. The list is also the lock for all access to it, because receivers
    ''' close from other threads.
    ''' </summary>
    Private receivers As New List(Of cMediaReceiver)

    ''' <summary>
    ''' Drops any receivers still listed without closing them. Only Close closes them.
    ''' </summary>
    Public Sub Open()
        SyncLock receivers
            receivers.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Takes a snapshot and clears the list under the lock, then closes the receivers outside it.
    ''' Each receiver.Close calls Forget, which removes from this list, so closing while iterating
    ''' the list itself would change it under the enumerator and throw.
    ''' </summary>
    Public Sub Close()
        Dim openreceivers() As cMediaReceiver
        SyncLock receivers
            openreceivers = receivers.ToArray
            receivers.Clear()
        End SyncLock
        For Each receiver As cMediaReceiver In openreceivers
            receiver.Close()
        Next
    End Sub

    ''' <summary>
    ''' The receiver has no socket yet. The caller registers its handlers and then calls Connect,
    ''' which starts the work.
    ''' </summary>
    Public Function CreateTCPReceiver(ByVal localendpoint As IPEndPoint, ByVal remoteendpoint As IPEndPoint) As cMediaReceiver
        Dim receiver As New cMediaReceiver(localendpoint, remoteendpoint)
        SyncLock receivers
            receivers.Add(receiver)
        End SyncLock
        Return receiver
    End Function

    ''' <summary>
    ''' Called by cMediaReceiver.Close. Removing a receiver that is no longer listed does nothing,
    ''' so a second Close, or a Close after the module's Close, is harmless.
    ''' </summary>
    Friend Sub Forget(ByVal receiver As cMediaReceiver)
        SyncLock receivers
            receivers.Remove(receiver)
        End SyncLock
    End Sub

End Module

''' <summary>
''' Media connection to a recording server: after its type the server answers an Int64 connection
''' id, then sends samples, each a 28-byte header (all zero for a keep-alive) and its data.
''' </summary>
Public Class cMediaReceiver

    ''' <summary>
    ''' All three handler types are invoked on the receiver's background worker thread, not on the
    ''' thread that called Connect.
    ''' </summary>
    Public Delegate Sub ConnectionIdHandler(ByVal id As Long, ByVal userdata As Object)
    Public Delegate Sub SampleDataHandler(ByVal data() As Byte, ByVal size As Integer, ByVal userdata As Object)
    Public Delegate Sub DisconnectedHandler(ByVal userdata As Object)

    Private localendpoint As IPEndPoint
    Private remoteendpoint As IPEndPoint
    Private socket As Socket
    ''' <summary>
    ''' connectingflag is set from Connect until the 8-byte id arrives or the worker ends.
    ''' connectedflag is set from the id until the receive loop ends or Close runs.
    ''' </summary>
    Private connectedflag As Boolean
    Private connectingflag As Boolean

    Private idhandler As ConnectionIdHandler
    Private samplehandler As SampleDataHandler
    Private losthandler As DisconnectedHandler
    Private userdata As Object

    Public Sub New(ByVal localendpoint As IPEndPoint, ByVal remoteendpoint As IPEndPoint)
        Me.localendpoint = localendpoint
        Me.remoteendpoint = remoteendpoint
    End Sub

    Public ReadOnly Property Connected() As Boolean
        Get
            Return connectedflag
        End Get
    End Property

    Public ReadOnly Property Connecting() As Boolean
        Get
            Return connectingflag
        End Get
    End Property

    ''' <summary>
    ''' Replaces any earlier set of handlers. The id handler is read once, right after the id
    ''' arrives, so it must be registered before that moment to be called.
    ''' </summary>
    Public Sub RegisterEventHandlers(ByVal idhandler As ConnectionIdHandler, ByVal samplehandler As SampleDataHandler, ByVal losthandler As DisconnectedHandler, ByVal userdata As Object)
        Me.idhandler = idhandler
        Me.samplehandler = samplehandler
        Me.losthandler = losthandler
        Me.userdata = userdata
    End Sub

    ''' <summary>
    ''' The arguments are not compared with the registered handlers: all three are cleared whatever
    ''' is passed, and userdata stays.
    ''' </summary>
    Public Sub UnregisterEventHandlers(ByVal idhandler As ConnectionIdHandler, ByVal samplehandler As SampleDataHandler, ByVal losthandler As DisconnectedHandler)
        Me.idhandler = Nothing
        Me.samplehandler = Nothing
        Me.losthandler = Nothing
    End Sub

    ''' <summary>
    ''' Returns at once; connecting, sending the type and reading all run on the worker. Each call
    ''' makes a new socket and replaces the field.
    ''' </summary>
    Public Sub Connect(ByVal connectiontype As Integer)
        connectingflag = True
        socket = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Dim worker As New Thread(Sub() receivecore(connectiontype))
        ' A background thread does not keep the process alive when the program ends.
        worker.IsBackground = True
        worker.Start()
    End Sub

    ''' <summary>
    ''' Closing the socket makes a blocking Connect or Receive in receivecore throw. The empty catch
    ''' absorbs that, and the worker then clears the flags and calls the disconnected handler if one
    ''' is still registered.
    ''' </summary>
    Public Sub Close()
        connectingflag = False
        connectedflag = False
        If socket IsNot Nothing Then socket.Close()
        mNetManager.Forget(Me)
    End Sub

    Private Sub receivecore(ByVal connectiontype As Integer)
        ' One buffer serves both the 8-byte connection id and every sample header.
        Dim header(cSample.HEADERSIZE - 1) As Byte
        Dim sample As cSample
        Try
            socket.Connect(remoteendpoint)
            socket.Send(BitConverter.GetBytes(connectiontype))
            ' A short read becomes an exception so that it reaches the same cleanup as a socket
            ' error.
            If Not cMobileCommander.ReadExact(socket, header, 8) Then Throw New SocketException
            connectedflag = True
            connectingflag = False
            ' The handler is copied first so that an UnregisterEventHandlers on another thread
            ' between the check and the call cannot leave a null delegate to invoke.
            Dim handler As ConnectionIdHandler = idhandler
            If handler IsNot Nothing Then handler(BitConverter.ToInt64(header, 0), userdata)
            Do While cMobileCommander.ReadExact(socket, header, cSample.HEADERSIZE)
                If Array.TrueForAll(header, Function(b) b = 0) Then Continue Do
                ' A header that FromHeader rejects ends the connection rather than being skipped.
                sample = cSample.FromHeader(header, True)
                If sample Is Nothing Then Exit Do
                ' The data lands in samplebuffer after the header, at offset HEADERSIZE, so the
                ' buffer holds the header and data together.
                If Not cMobileCommander.ReadExact(socket, sample.samplebuffer, sample.specialdatasize, cSample.HEADERSIZE) Then Exit Do
                Dim samples As SampleDataHandler = samplehandler
                If samples IsNot Nothing Then samples(sample.samplebuffer, sample.specialdatasize, userdata)
            Loop
        Catch ex As Exception
        End Try
        ' Runs once per worker, whether the loop ended, a read failed or Close broke the socket.
        connectingflag = False
        connectedflag = False
        Dim lost As DisconnectedHandler = losthandler
        If lost IsNot Nothing Then lost(userdata)
    End Sub

End Class
