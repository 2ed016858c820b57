Imports System.Security.Cryptography
Imports System.Threading
Imports System.Net.Sockets

''' <summary>
''' Keeps the state of one mobile client connection, and QueueCommand hands outgoing commands to its
''' cMobileSocketSender with a queue limit that depends on priority.
''' </summary>
Class cMobileCommState

    Public Const BUFFERSIZE As Integer = 20 * 1024
    ''' <summary>
    ''' Queue limit for non-negative priority: up to 256 buffers may wait behind the one being
    ''' transmitted.
    ''' </summary>
    Public Const MAXCOMMANDS As Integer = 256
    ''' <summary>
    ''' Queue limit for negative priority: once 4 buffers are waiting, further ones are dropped
    ''' instead of queued.
    ''' </summary>
    Public Const DROPLEVEL As Integer = 4

    Public context As Short
    Public commandsocket As Socket
    Public commandsender As cMobileSocketSender

    Public commanddata(BUFFERSIZE - 1) As Byte
    Public commandtext As String = String.Empty

    Public userstring As String
    Public userid1 As Integer
    Public userid2 As Integer
    Public userdictionary2 As New Generic.Dictionary(Of Long, Integer)

    Public keepalivetimer As Threading.Timer

    Public closecounter As Integer
    Public connected As Integer
    Public reuseflag As Boolean
    Public reusetime As DateTime
    Public datastatus As Boolean
    Public connectionvalidated As Boolean
    Public candisconnectflag As Boolean

    ' all responses have negative priority.  default  command has positive priority
    ' if priority < 0, then  command doesn't need to be queued and should be ignored if the queue is full
    Public Function QueueCommand(ByVal command As Byte(), ByVal priority As Integer) As Integer
        Dim limit As Integer
        Dim result As Boolean

        ' Without a sender the command is discarded and 0 is returned, the same as on success.
        If Me.commandsender Is Nothing Then Return 0

        If priority < 0 Then
            limit = DROPLEVEL
        Else
            limit = MAXCOMMANDS
        End If

        result = commandsender.SendAsync(command, command.Length, limit, 0)
        ' Only a rejected non-negative-priority command returns -1. Example: priority -1 with 4
        ' buffers waiting returns 0, and priority 1 with 256 waiting returns -1. A stopped sender
        ' also makes SendAsync return False.
        If result = False Then
            If priority < 0 Then
                Return 0
            Else
                Return -1
            End If
        End If

        Return 0
    End Function
End Class

''' <summary>
''' Sends data on one socket. SendAsync queues buffers that go out one at a time through BeginSend.
''' SendSync sends directly once any buffer already in flight has finished. After a failed
''' asynchronous send, no more data is accepted.
''' </summary>
Public Class cMobileSocketSender
    Private coresocket As Socket
    Private coretype As SocketType
    Private bufferqueue As New Queue(Of Byte())
    Private sizequeue As New Queue(Of Integer)
    ''' <summary>
    ''' Both events start signaled and serve as locks. queuehandle guards the queues and
    ''' asyncrunning, and syncasynchandle is held for one whole send, so the two paths never
    ''' interleave bytes on the socket.
    ''' </summary>
    Private syncasynchandle As New AutoResetEvent(True)
    Private queuehandle As New AutoResetEvent(True)
    ''' <summary>
    ''' Cleared when an asynchronous send fails and never set again, so every later send call
    ''' returns False at once.
    ''' </summary>
    Private sendflag As Boolean

    Private asyncdata As Byte()
    Private asyncsize As Integer
    Private asyncoffset As Integer
    Private asynctotal As Integer
    Private asyncrunning As Boolean

    Public Sub New(ByVal socket As Socket, ByVal type As SocketType)
        coresocket = socket
        coretype = type
        sendflag = True
    End Sub

    ' returns true if the send operation was successful
    Public Function SendSync(ByVal data() As Byte, ByVal size As Integer) As Boolean

        If sendflag = False Then Return False

        syncasynchandle.WaitOne()
        Try
            coresocket.Send(data, size, SocketFlags.None)
            SendSync = True
        Catch ex As Exception
            SendSync = False
        End Try
        syncasynchandle.Set()
    End Function

    ' initiates the asynchronous send operation if the queue is not greater than limit
    ' returns true if the queueing of the data was successful
    Public Function SendAsync(ByVal data() As Byte, ByVal size As Integer, ByVal limit As Integer, Optional ByVal userdata As Integer = 0) As Boolean

        If sendflag = False Then Return False

        queuehandle.WaitOne()
        ' A limit of 0 or less disables the check; the count excludes the buffer already being
        ' sent.
        If limit > 0 Then
            If bufferqueue.Count >= limit Then
                queuehandle.Set()
                Return False
            End If
        End If

        ' The array is queued by reference, so the caller must leave it unchanged until it has
        ' been sent.
        bufferqueue.Enqueue(data)
        sizequeue.Enqueue(size)

        queuehandle.Set()
        Call sendnextbuffer()
        Return True
    End Function

    Private Sub sendnextbuffer()
        queuehandle.WaitOne()
        ' Keeps a single BeginSend chain active; finishing a buffer calls back here to pick up the
        ' next one.
        If asyncrunning = True Or bufferqueue.Count = 0 Then
            queuehandle.Set()
            Exit Sub
        End If

        asyncdata = bufferqueue.Dequeue
        asyncsize = sizequeue.Dequeue
        asyncoffset = 0
        asynctotal = 0
        asyncrunning = True

        ' Released before waiting on syncasynchandle so other threads can keep queueing during a
        ' synchronous send.
        queuehandle.Set()

        ' Released again only on failure or, in socketasynccallback, once the whole buffer has
        ' gone out.
        syncasynchandle.WaitOne()
        Call startsending()
    End Sub

    Private Sub startsending()

        Try
            coresocket.BeginSend(asyncdata, asyncoffset, asyncsize - asyncoffset, SocketFlags.None, AddressOf sendcallback, Nothing)
        Catch e As Exception

            syncasynchandle.Set()
            asyncrunning = False
            sendflag = False
        End Try
    End Sub

    Private Sub sendcallback(ByVal ar As IAsyncResult)
        Dim bytessent As Integer
        Dim iserror As Boolean

        Try
            bytessent = coresocket.EndSend(ar)
        Catch ex As Exception
            iserror = True
        End Try

        ' Zero bytes sent is handled as a failure, like an exception; any buffers still queued are
        ' then never sent.
        If iserror = True Or bytessent = 0 Then
            syncasynchandle.Set()
            asyncrunning = False
            sendflag = False
            Exit Sub
        End If

        socketasynccallback(bytessent)
    End Sub

    Private Sub socketasynccallback(ByVal sent As Integer)


        ' Example: a 1000-byte buffer goes out as 600 then 400 bytes. asynctotal reaches 600,
        ' asyncoffset moves to 600 and BeginSend covers the last 400. asynctotal then reaches 1000
        ' and the buffer is done.
        asynctotal += sent
        If asynctotal < asyncsize Then
            'still not complete, attempt to re-send what remains of teh packet

            ' if the packet was not completely sent and the socket is UDP
            ' then the packet is dropped and we have an error
            If coretype = SocketType.Dgram Then
                syncasynchandle.Set()
                asyncrunning = False
                sendflag = False
                Exit Sub
            End If

            asyncoffset += sent
            Call startsending()
            Exit Sub
        End If

        syncasynchandle.Set()
        asyncrunning = False
        Call sendnextbuffer()

    End Sub
End Class
