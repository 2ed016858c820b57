' A Windows Forms control that hands its own window handle to a cATSImaging viewer and forwards
' samples, source and destination rectangles and repaints to it. Open must run before Snapshot
' returns data, and Close releases the viewer only once, however often it is called.
Imports System
Imports System.Drawing

Public Class icImageSurface
Inherits System.Windows.Forms.Control

Public visiblecore As Boolean
Private openflag As Boolean
Private coreviewer As New cATSImaging

Public Sub Open()
   coreviewer.Open(Handle)
   openflag = True
End Sub

Public Sub Close()
   If openflag Then
      openflag = False
      coreviewer.Close
   End If
End Sub

Public Function Snapshot(ByRef timestamp As Long, ByRef size As Integer) As Byte()
   If openflag Then
      Return coreviewer.Snapshot(timestamp, size)
   End If

   Return Nothing
End Function 

Public Sub RenderMJPEGSample(ByVal sampledata() As Byte, ByVal samplesize As Integer, ByRef widthpx As Integer, ByRef heightpx As Integer, ByRef widthmm As Integer, ByRef heightmm As Integer)
   ' Samples shorter than the header, or claiming more bytes than the array holds, are dropped
   ' without output.
   If sampledata Is Nothing OrElse samplesize < cSample.HEADERSIZE OrElse samplesize > sampledata.Length Then
      Return
   End If

   Dim codedsize As Integer
   codedsize = samplesize - cSample.HEADERSIZE

   Dim codedtime As Long
   ' The sample time is the 8-byte value at offset 6 inside the header.
   codedtime = BitConverter.ToInt64(sampledata,  6)

   ' Only the payload after the header goes to the viewer; a 1,000-byte sample yields 1,000 minus
   ' HEADERSIZE bytes.
   Dim coded(codedsize - 1) As Byte
   Buffer.BlockCopy(sampledata, cSample.HEADERSIZE, coded, 0, codedsize)

   coreviewer.Process(coded, codedsize, codedtime, widthpx, heightpx, widthmm, heightmm)
End Sub

Public Sub SetVideoSource(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
   coreviewer.SetVideoSource(New Rectangle( x, y, width, height ))
   coreviewer.RepaintVideo
End Sub

Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
   Dim drawresult As Integer
   drawresult = coreviewer.RepaintVideo
   ' A negative result means the viewer drew nothing, so the clipped area is filled with the back
   ' color.
   If drawresult < 0 Then
      Dim brush As SolidBrush = New SolidBrush(BackColor)
      e.Graphics.FillRectangle(brush, e.ClipRectangle)
      brush.Dispose
   End If
End Sub

Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
   ' The arrow keys reach KeyDown, as on the device, instead of moving the focus.
   Select Case keyData
      Case Keys.Left, Keys.Up, Keys.Right, Keys.Down
         Return True
   End Select
   Return MyBase.IsInputKey(keyData)
End Function

Private Sub icImageSurface_Resize (ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
   ' The destination always covers the whole control and is reset on every resize.
   coreviewer.SetVideoDestination(New Rectangle(0, 0, Width, Height))
End Sub

End Class
