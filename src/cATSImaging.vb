Imports System.Drawing
Imports System.IO

''' <summary>
''' MJPEG surface of a window: decodes each JPEG, keeps the last frame and draws the source part
''' of it into the destination rectangle of the window. Source units are the frame's pixels.
''' </summary>
Public Class cATSImaging

    Private surface As Control
    Private frame As Bitmap
    Private framejpeg() As Byte
    Private frametime As Long
    Private source As Rectangle
    Private destination As Rectangle
    Private framelock As New Object

    Public Sub Open(ByVal handle As IntPtr)
        surface = Control.FromHandle(handle)
    End Sub

    Public Sub Close()
        SyncLock framelock
            If frame IsNot Nothing Then frame.Dispose()
            frame = Nothing
            framejpeg = Nothing
            surface = Nothing
        End SyncLock
    End Sub

    ''' <summary>
    ''' Decodes one JPEG and asks the window to repaint. A frame that does not decode leaves the
    ''' sizes untouched.
    ''' </summary>
    Public Sub Process(ByVal coded() As Byte, ByVal size As Integer, ByVal timestamp As Long, ByRef widthpx As Integer, ByRef heightpx As Integer, ByRef widthunits As Integer, ByRef heightunits As Integer)
        Dim decoded As Bitmap
        Try
            decoded = New Bitmap(New MemoryStream(coded, 0, size, False))
        Catch ex As Exception
            Return
        End Try
        Dim target As Control
        SyncLock framelock
            If frame IsNot Nothing Then frame.Dispose()
            frame = decoded
            framejpeg = coded
            frametime = timestamp
            widthpx = decoded.Width
            heightpx = decoded.Height
            widthunits = widthpx
            heightunits = heightpx
            target = surface
        End SyncLock
        If target IsNot Nothing AndAlso target.IsHandleCreated Then target.BeginInvoke(New MethodInvoker(AddressOf target.Invalidate))
    End Sub

    Public Sub SetVideoSource(ByVal rectangle As Rectangle)
        source = rectangle
    End Sub

    Public Sub SetVideoDestination(ByVal rectangle As Rectangle)
        destination = rectangle
    End Sub

    ''' <summary>
    ''' Draws the last frame; -1 when there is none.
    ''' </summary>
    Public Function RepaintVideo() As Integer
        SyncLock framelock
            If frame Is Nothing OrElse surface Is Nothing Then Return -1
            Dim part As Rectangle = IIf(source.Width > 0 And source.Height > 0, source, New Rectangle(0, 0, frame.Width, frame.Height))
            Using graphics As Graphics = surface.CreateGraphics
                graphics.DrawImage(frame, destination, part, GraphicsUnit.Pixel)
            End Using
            Return 0
        End SyncLock
    End Function

    ''' <summary>
    ''' The last JPEG as received, with its time (UTC file time) and size; Nothing before a frame.
    ''' </summary>
    Public Function Snapshot(ByRef timestamp As Long, ByRef size As Integer) As Byte()
        SyncLock framelock
            If framejpeg Is Nothing Then Return Nothing
            timestamp = frametime
            size = framejpeg.Length
            Return framejpeg
        End SyncLock
    End Function

End Class
