Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Command connection to the administration server or a recording server. A connection first
''' sends its type as an Int32; every command then travels as an Int32 length followed by the
''' AES-encrypted, zero-padded UTF-8 text of AJoin(0, product, application, values...).
''' </summary>
Public Class cMobileCommander

    ''' <summary>
    ''' ConnectStatus, Command and Disconnected are raised on the worker thread that Connect starts,
    ''' so handlers that touch UI controls must marshal to the UI thread themselves.
    ''' </summary>
    Public Event ConnectStatus(ByVal sender As cMobileCommander, ByVal result As Integer, ByVal address As String, ByVal servercontext As Short)
    Public Event Disconnected(ByVal sender As cMobileCommander, ByVal clientcontext As Short, ByVal servercontext As Short)
    Public Event Command(ByVal sender As cMobileCommander, ByVal values() As String, ByVal clientcontext As Short, ByVal servercontext As Short)

    ''' <summary>
    ''' This is the timeout in milliseconds that connectcore passes to WaitOne.
    ''' </summary>
    Private Const CONNECTTIMEOUT As Integer = 5000

    Private clientcontext As Short
    Private servercontext As Short
    Private product As String
    Private application As String

    Private connectiontype As Integer
    Private crypt As cCrypt
    ''' <summary>
    ''' state holds the socket, the sender and the connected flag (1 when connected, 0 otherwise)
    ''' that the send, receive and close paths all share.
    ''' </summary>
    Private state As New cMobileCommState
    Private connectedaddress As String = String.Empty
    Private closing As Boolean

    Public Sub New(ByVal clientcontext As Short, ByVal product As String, ByVal application As String, ByVal servercontext As Short)
        Me.clientcontext = clientcontext
        Me.servercontext = servercontext
        Me.product = product
        Me.application = application
        ' state.context gets the same servercontext value that the events report.
        state.context = servercontext
    End Sub

    ''' <summary>
    ''' connectiontype is sent as the first four bytes after connecting, and crypt encodes and
    ''' decodes every frame, so this must be called before Connect.
    ''' </summary>
    Public Sub SetConnectionParams(ByVal connectiontype As Integer, ByVal deskey() As Byte, ByVal desiv() As Byte, ByVal aeskey() As Byte, ByVal aesiv() As Byte)
        Me.connectiontype = connectiontype
        crypt = New cCrypt(aeskey)
    End Sub

    Public ReadOnly Property ServerConnected() As Boolean
        Get
            Return state.connected = 1
        End Get
    End Property

    Public ReadOnly Property RemoteAddress() As String
        Get
            Return connectedaddress
        End Get
    End Property

    ''' <summary>
    ''' Resolves and connects on a worker thread, then raises ConnectStatus with 0 (connected),
    ''' -1 (name not found) or -2 (refused or no answer).
    ''' </summary>
    Public Sub Connect(ByVal address As String, ByVal port As Integer, ByVal proxy As String)
        Dim worker As New Thread(Sub() connectcore(address, port))
        worker.IsBackground = True
        ' The thread is a background thread, so a blocked receive does not keep the process alive
        ' on exit.
        worker.Start()
    End Sub

    Private Sub connectcore(ByVal address As String, ByVal port As Integer)
        Dim addresses() As IPAddress
        Try
            ' A lookup failure is treated the same as a name with no addresses, so both lead to
            ' the -1 result.
            addresses = Dns.GetHostAddresses(address)
        Catch ex As Exception
            addresses = New IPAddress() {}
        End Try
        ' UBound returns -1 for an empty array.
        If UBound(addresses) = -1 Then
            RaiseEvent ConnectStatus(Me, -1, address, servercontext)
            Return
        End If

        Dim socket As New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            ' The socket is InterNetwork, so the first IPv4 address is chosen from the lookup
            ' result.
            Dim ipv4 As IPAddress = Array.Find(addresses, Function(a) a.AddressFamily = AddressFamily.InterNetwork)
            Dim pending As IAsyncResult = socket.BeginConnect(ipv4, port, Nothing, Nothing)
            ' After 5000 ms without a connection the TimeoutException goes to the Catch block,
            ' which reports -2 just as it does for a refused connection.
            If Not pending.AsyncWaitHandle.WaitOne(CONNECTTIMEOUT, False) Then Throw New TimeoutException
            socket.EndConnect(pending)
            socket.NoDelay = True
            ' BitConverter uses machine byte order, which is little-endian on x86, so
            ' connectiontype 1 goes out as 01 00 00 00.
            socket.Send(BitConverter.GetBytes(connectiontype))
        Catch ex As Exception
            socket.Close()
            RaiseEvent ConnectStatus(Me, -2, address, servercontext)
            Return
        End Try

        ' If Close ran while the connection was being made, the new socket is dropped without
        ' raising any event.
        If closing Then
            socket.Close()
            Return
        End If
        state.commandsocket = socket
        state.commandsender = New cMobileSocketSender(socket, SocketType.Stream)
        connectedaddress = CType(socket.RemoteEndPoint, IPEndPoint).Address.ToString
        state.connected = 1
        RaiseEvent ConnectStatus(Me, 0, address, servercontext)
        ' receivecore blocks on this same worker thread until the connection ends.
        receivecore(socket)
    End Sub

    Private Sub receivecore(ByVal socket As Socket)
        Dim length(3) As Byte
        Dim body() As Byte
        Do
            If Not ReadExact(socket, length, 4) Then Exit Do
            ' With length bytes 20 00 00 00 the body is 32 bytes long, indexes 0 to 31.
            ReDim body(BitConverter.ToInt32(length, 0) - 1)
            If Not ReadExact(socket, body, body.Length) Then Exit Do
            RaiseEvent Command(Me, DecodeFrame(crypt, body), clientcontext, servercontext)
        Loop
        ' Close sets connected to 0 before closing the socket, so this branch is skipped after
        ' Close and Disconnected is raised only for connections the peer ended.
        If state.connected = 1 Then
            state.connected = 0
            socket.Close()
            If Not closing Then RaiseEvent Disconnected(Me, clientcontext, servercontext)
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 when the command went out (or was queued), -1 when not connected or the queue
    ''' refused it.
    ''' </summary>
    Public Function SendCommand(ByVal values() As String, ByVal userdata As Integer, ByVal queued As Boolean, ByVal priority As Integer, ByVal wait As Boolean) As Integer
        If state.connected <> 1 Then Return -1
        ' For values {"a", "b"}, UBound is 1, so fields has four slots: product, application, "a"
        ' and "b".
        Dim fields(UBound(values) + 2) As String
        fields(0) = product
        fields(1) = application
        Array.Copy(values, 0, fields, 2, values.Length)
        Dim frame() As Byte = EncodeFrame(crypt, fields)
        ' A queued command returns whatever result QueueCommand gives for this frame and priority.
        If queued Then Return state.QueueCommand(frame, priority)
        Return IIf(state.commandsender.SendSync(frame, frame.Length), 0, -1)
    End Function

    Public Sub Close()
        ' Setting closing before the socket is closed makes the blocked ReadExact fail quietly and
        ' keeps connectcore from publishing a socket it has just opened.
        closing = True
        If state.commandsocket IsNot Nothing Then
            state.connected = 0
            state.commandsocket.Close()
        End If
    End Sub

    ''' <summary>
    ''' Length-prefixed, zero-padded and encrypted frame of AJoin(0, fields).
    ''' </summary>
    Public Shared Function EncodeFrame(ByVal crypt As cCrypt, ByVal fields() As String) As Byte()
        Dim text() As Byte = System.Text.Encoding.UTF8.GetBytes(AJoin(0, fields))
        ' Padding rounds the text up to a multiple of 16 bytes: 20 bytes become (35 \ 16) * 16 =
        ' 32, 32 bytes stay 32, and an empty text stays 0.
        Dim padded(((text.Length + 15) \ 16) * 16 - 1) As Byte
        Buffer.BlockCopy(text, 0, padded, 0, text.Length)
        Dim body() As Byte = crypt.EncryptBlockData(padded, padded.Length)
        Dim frame(body.Length + 3) As Byte
        ' The prefix is the length of the encrypted body only, not including the four prefix
        ' bytes.
        Buffer.BlockCopy(BitConverter.GetBytes(body.Length), 0, frame, 0, 4)
        Buffer.BlockCopy(body, 0, frame, 4, body.Length)
        Return frame
    End Function

    Public Shared Function DecodeFrame(ByVal crypt As cCrypt, ByVal body() As Byte) As String()
        Dim plain() As Byte = crypt.DecryptBlockData(body, body.Length)
        Dim size As Integer = plain.Length
        ' Trailing zero bytes are stripped to undo the padding, so a text that itself ends in NUL
        ' characters loses them.
        While size > 0 AndAlso plain(size - 1) = 0
            size -= 1
        End While
        Return ASplit(0, System.Text.Encoding.UTF8.GetString(plain, 0, size))
    End Function

    ''' <summary>
    ''' Fills buffer from offset up to size; False when the connection ends first.
    ''' </summary>
    Public Shared Function ReadExact(ByVal socket As Socket, ByVal buffer() As Byte, ByVal size As Integer, Optional ByVal offset As Integer = 0) As Boolean
        Dim count As Integer
        Try
            ' Receive can return fewer bytes than requested, so the loop keeps reading until size
            ' bytes have arrived.
            While offset < size
                count = socket.Receive(buffer, offset, size - offset, SocketFlags.None)
                ' A count of 0 means the peer closed the connection.
                If count = 0 Then Return False
                offset += count
            End While
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

End Class
