' Hosts a video surface that decodes MJPEG samples and lets the user zoom and pan inside the
' decoded picture. Open readies the surface and an optional decryptor. RenderSample parses each
' sample's header, decrypts when flagged and hands MJPEG data to the surface; the reported frame
' size then drives checknativesize, which marshals to the UI thread to lay out the surface and
' show it. Keyboard, mouse, timer and external calls adjust a source rectangle held in the
' surface's reported rectangle units, clamp it to the native frame and pass it to the surface.
' Close resets all this state and invalidates layout requests still queued.
Imports System.Drawing
Imports System.Windows.Forms

Public Class ucBaseViewer

    ''' <summary>
    ''' Raised by the control itself, by PictureBox2 and by the surface's left press and
    ''' double-click, always with this control as sender.
    ''' </summary>
    Public Event Click(ByVal sender As Object)
    Public Event DoubleClick(ByVal sender As Object)

    'dichiarazione
    'nativesizeflag
    ' 0 non ancora acquisita la dimensione nativa
    ' 1 dimensione nativa acquisita

    Public Enum VideoStyles
        ''' <summary>
        ''' Keys for SetVideoStyle; each selects one of the three Boolean style fields below.
        ''' </summary>
        VIDEOUPSAMPLE = 0
        VIDEOCORRECTRATIO = 1
        VIDEODIGITALZOOMING = 2
    End Enum
    ''' <summary>
    ''' Frame size in pixels as last reported by the surface; all zero until the first MJPEG frame
    ''' and again after Close.
    ''' </summary>
    Protected nativewidthpx, nativeheightpx As Integer
    ''' <summary>
    ''' Filled from the rectangle values the surface reports with each frame; the source rectangle's
    ''' coordinates and clamping limits use these units.
    ''' </summary>
    Protected nativewidthmm, nativeheightmm As Integer
    ''' <summary>
    ''' Rectangle units per pixel, used to turn surface pixels into source rectangle units, for
    ''' example 1280 / 640 gives 2.
    ''' </summary>
    Protected nativewidthratio, nativeheightratio As Double
    Protected nativesizeflag As Integer

    Protected videovisible As Boolean

    ''' <summary>
    ''' ResetVideoStyle restores these same three defaults.
    ''' </summary>
    Protected upsamplestyle As Boolean = False
    Protected correctratiostyle As Boolean = True
    Protected digitalzoomingstyle As Boolean = True

    ''' <summary>
    ''' Current source rectangle sent to the surface; reset to the whole native rectangle on each
    ''' layout and narrowed or moved by digital zoom and pan.
    ''' </summary>
    Private sourcex, sourcey, sourcewidth, sourceheight As Integer
    ''' <summary>
    ''' Fraction of the source size removed or added per full-speed zoom step.
    ''' </summary>
    Private Const DIGITALFACTOR As Double = 0.1
    ''' <summary>
    ''' Serves both as the timer interval in milliseconds and as the full zoom step magnitude.
    ''' </summary>
    Private Const DIGITALSPEED As Integer = 120
    Private lastmediasubtype As VideoSubTypeEnum

    Private mjpegopen As Boolean
    Private digitalmouseflag As Boolean
    Private digitalpanvalue, digitaltiltvalue, digitalzoomvalue As Integer
    ''' <summary>
    ''' Raised by every Close; layout requests carrying an older value are dropped by
    ''' nativesizehandler.
    ''' </summary>
    Private synchronouscontext As Long
    Private decryptor As cCrypt

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows.Forms Form Designer.
        InitializeComponent()
    End Sub

#Region " methods here "

    ''' <summary>
    ''' Passes straight through to the surface, which fills timestamp and size.
    ''' </summary>
    Public Function Snapshot(ByRef timestamp As Long, ByRef size As Int32) As Byte()
        Return IcImageSurface1.Snapshot(timestamp, size)
    End Function

    Public Sub SetVideoStyle(ByVal style As VideoStyles, ByVal value As Boolean)
        Select Case style
            Case VideoStyles.VIDEOUPSAMPLE
                upsamplestyle = value
            Case VideoStyles.VIDEOCORRECTRATIO
                correctratiostyle = value
            Case VideoStyles.VIDEODIGITALZOOMING
                digitalzoomingstyle = value
        End Select
    End Sub

    Public Sub ResetVideoStyle()
        upsamplestyle = False
        correctratiostyle = True
        digitalzoomingstyle = True
    End Sub

    ''' <summary>
    ''' An empty key array leaves decryptor unset, so encrypted samples are then dropped by
    ''' RenderSample.
    ''' </summary>
    Public Overridable Sub Open(ByVal key As Byte())
        If UBound(key) > -1 Then
            decryptor = New cCrypt(key)
        End If
        IcImageSurface1.Open()
        mjpegopen = True
    End Sub

    ''' <summary>
    ''' Close may run without a prior Open; the surface is only closed when Open set mjpegopen,
    ''' while the reset below always runs.
    ''' </summary>
    Public Overridable Sub Close()
        If (mjpegopen) Then
            IcImageSurface1.Close()
            IcImageSurface1.Visible = False
            IcImageSurface1.visiblecore = False
            mjpegopen = False
        End If
        Label1.Visible = False
        PictureBox2.Visible = True

        videovisible = False
        nativewidthpx = 0
        nativeheightpx = 0
        nativewidthmm = 0
        nativeheightmm = 0
        nativesizeflag = 0
        lastmediasubtype = 0
        ' Runs after the mm fields are zeroed, so the source rectangle becomes empty.
        resetvideosourcerectangle()

        digitaltimer.Enabled = False
        ' Any nativesizehandler call already queued with the old value will now return without
        ' touching the layout.
        synchronouscontext += 1
    End Sub

    Public Sub ShowVideo()
        PictureBox2.Visible = False
        videovisible = True
        ' Only MJPEG content makes the surface visible; other subtypes leave PictureBox2 hidden
        ' and the surface hidden too.
        IcImageSurface1.visiblecore = (lastmediasubtype = VideoSubTypeEnum.MJPEG)
        IcImageSurface1.Visible = IcImageSurface1.visiblecore
        IcImageSurface1.Focus()
    End Sub

    Public Sub HideVideo()
        IcImageSurface1.Visible = False
        IcImageSurface1.visiblecore = False
        PictureBox2.Visible = True
        videovisible = False
    End Sub

    ''' <summary>
    ''' Can run on a non-UI thread; UI work is deferred through checknativesize.
    ''' </summary>
    Public Sub RenderSample(ByVal sampledata As Byte(), ByVal samplesize As Int32)

        If sampledata Is Nothing Then Return
        If samplesize = 0 Then Return
        ' The header is 18 bytes: type at bytes 0-1, subtype at byte 2, plain size as Int32 at bytes
        ' 14-17. A size beyond the array length is refused before any read.
        If samplesize < 18 OrElse samplesize > sampledata.Length Then Return
        Dim encrypted As Boolean
        Dim mediaSubType As VideoSubTypeEnum
        Dim sizex, sizey, rectx, recty As Integer
        Dim sampletype As UInt16
        Dim plainsize As Integer
        'renderizza il sample video mjpeg
        sampletype = BitConverter.ToUInt16(sampledata, 0)
        ' The subtype byte is read before the type check, but nothing uses it for rejected
        ' samples.
        mediaSubType = sampledata(2)
        plainsize = BitConverter.ToInt32(sampledata, 14)
        Dim bufferdata() As Byte
        Dim buffersize As Integer
        ' The type marker chooses between the plain and encrypted paths; any other value drops the
        ' sample.
        Select Case sampletype
            Case &HCCCC
                encrypted = False
            Case &HCDCC
                encrypted = True
            Case Else
                Return
        End Select

        If encrypted Then
            If decryptor Is Nothing Then Return
            ' A negative plain size is refused before decryption is attempted.
            If plainsize < 0 Then Return
            Dim unencrypted() As Byte = decryptor.DecryptSampleData(sampledata, samplesize, plainsize)
            If unencrypted Is Nothing Then Return
            ' Ensures buffersize never claims more bytes than the decrypted array holds.
            If plainsize > unencrypted.Length Then Return
            bufferdata = unencrypted
            ' For encrypted samples the header's plain size is the length of usable decrypted
            ' data, so it replaces samplesize.
            buffersize = plainsize
        Else
            bufferdata = sampledata
            buffersize = samplesize
        End If

        ' sizex, sizey, rectx and recty stay zero unless the surface fills them, so non-MJPEG
        ' samples never reach checknativesize.
        If mediaSubType = VideoSubTypeEnum.MJPEG Then
            'transferisce il sample mjpeg alla surface
            IcImageSurface1.RenderMJPEGSample(bufferdata, buffersize, sizex, sizey, rectx, recty)
        End If

        If sizex > 0 And sizey > 0 Then
            checknativesize(mediaSubType, sizex, sizey, rectx, recty)
        End If
    End Sub

    ''' <summary>
    ''' Needs only a visible surface; unlike the key handler it does not check digitalzoomingstyle.
    ''' </summary>
    Public Sub ExternalDigitalZoom(ByVal inout As Boolean)
        'API per il comando esterno del digital zooming
        If Not IcImageSurface1.visiblecore Then Return
        ' True zooms in by one full step, False zooms out.
        digitalzoomvalue = IIf(inout, DIGITALSPEED, -DIGITALSPEED)
        digitalzoom()
    End Sub


#End Region

#Region " virtual handling methods "

    ''' <summary>
    ''' Returns True when the key was consumed; every action here requires digitalzoomingstyle.
    ''' </summary>
    Protected Overridable Function keydownhandler(ByVal source As Integer, ByVal keycode As Keys) As Boolean
        If digitalzoomingstyle Then
            If keycode = Keys.D1 Then
                digitalzoomvalue = DIGITALSPEED
                digitalzoom()
                Return True
            ElseIf keycode = Keys.D2 Then
                digitalzoomvalue = -DIGITALSPEED
                digitalzoom()
                Return True
            ElseIf keycode = Keys.Left Then
                ' Pan step scales with surface width: a 750-pixel surface at ratio 2 gives 10 *
                ' (1500 / 75) = 200 units per press.
                digitalpanvalue = -10 * (IcImageSurface1.Width * nativewidthratio / 75)
                digitaltiltvalue = 0
                digitalmove()
                Return True
            ElseIf keycode = Keys.Right Then
                digitalpanvalue = 10 * (IcImageSurface1.Width * nativewidthratio / 75)
                digitaltiltvalue = 0
                digitalmove()
                Return True
            ElseIf keycode = Keys.Up Then
                digitalpanvalue = 0
                digitaltiltvalue = 10 * (IcImageSurface1.Height * nativeheightratio / 75)
                digitalmove()
                Return True
            ElseIf keycode = Keys.Down Then
                digitalpanvalue = 0
                digitaltiltvalue = -10 * (IcImageSurface1.Height * nativeheightratio / 75)
                digitalmove()
                Return True
            End If
        End If
        Return False
    End Function

    Protected Overridable Function keyuphandler(ByVal source As Integer, ByVal keycode As Keys) As Boolean

        Return False
    End Function

    ''' <summary>
    ''' A left press starts continuous panning: the press point sets the speed, and the timer
    ''' repeats digitalmove every 120 ms until the button is released.
    ''' </summary>
    Protected Overridable Function mouseleftdownhandler(ByVal source As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean
        RaiseEvent Click(Me)

        If (digitalzoomingstyle) Then
            digitalmouseflag = True
            ' Seeds pan and tilt from the press point so the first tick already moves.
            mousemovehandler(source, x, y)
            digitaltimer.Interval = DIGITALSPEED
            digitaltimer.Enabled = True
            Return True
        End If
        Return False
    End Function

    Protected Overridable Function mouserightdownhandler(ByVal source As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean

        Return False
    End Function

    ''' <summary>
    ''' Stops the timer and clears all three speeds so a later key or external zoom starts from
    ''' zero.
    ''' </summary>
    Protected Overridable Function mouseleftuphandler(ByVal source As Integer) As Boolean

        If (digitalzoomingstyle And digitalmouseflag) Then
            digitaltimer.Enabled = False
            digitalmouseflag = False
            digitalpanvalue = 0
            digitaltiltvalue = 0
            digitalzoomvalue = 0
            Return True
        End If

        Return False
    End Function

    Protected Overridable Function mouserightuphandler(ByVal source As Integer) As Boolean

        Return False
    End Function

    ''' <summary>
    ''' Only while the left button is held for digital panning; otherwise moves are ignored.
    ''' </summary>
    Protected Overridable Function mousemovehandler(ByVal source As Integer, ByVal x As Integer, ByVal y As Integer) As Boolean
        If digitalmouseflag Then
            digitalpanvalue = getintervalvaluex(x) * (IcImageSurface1.Width * nativewidthratio / 75)
            digitaltiltvalue = getintervalvaluey(y) * (IcImageSurface1.Height * nativeheightratio / 75)
        End If
        Return False
    End Function

    Protected Overridable Function mousedoubleclickhandler(ByVal source As Integer) As Boolean
        RaiseEvent DoubleClick(Me)
        Return False
    End Function

    ''' <summary>
    ''' Maps a mouse x to a speed from -20 to 20 relative to the surface centre; width 400, x 300
    ''' gives 20 * (300 - 200) / 200 = 10.
    ''' </summary>
    Protected Function getintervalvaluex(ByVal mousex As Integer) As Integer
        Dim middlebase As Integer = Int(IcImageSurface1.Width / 2)
        ' The Double quotient is rounded when stored into the Integer.
        Dim value As Integer = 20 * (mousex - middlebase) / middlebase
        ' Points outside the surface can exceed the range, for example x 500 on width 400 gives
        ' 30, clamped to 20.
        If value > 20 Or value < -20 Then
            value = Math.Sign(value) * 20
        End If
        Return value
    End Function

    Protected Function getintervalvaluey(ByVal mousey As Integer) As Integer
        Dim middlebase As Integer = Int(IcImageSurface1.Height / 2)
        ' Inverted against x: a point above the centre gives a positive tilt, the same sign as the
        ' Up key.
        Dim value As Integer = 20 * (middlebase - mousey) / middlebase
        If value > 20 Or value < -20 Then
            value = Math.Sign(value) * 20
        End If
        Return value
    End Function

#End Region

#Region " private methods here "

    ''' <summary>
    ''' Invoked directly or through BeginInvoke with the context current when the new size was
    ''' detected.
    ''' </summary>
    Private Sub nativesizehandler(ByVal synccontext As Long)
        ' A request queued before the last Close is stale and ignored.
        If synccontext < synchronouscontext Then Return
        sizechangedhandler()
        Select Case lastmediasubtype
            Case VideoSubTypeEnum.MJPEG
                ' When the MJPEG surface is already shown, only the relayout above is needed.
                If IcImageSurface1.visiblecore Then Return
            Case Else
        End Select

        Label1.Visible = False
        ShowVideo()
    End Sub

    Private Function getvideosurface(ByVal mediasubtype As VideoSubTypeEnum) As Control

        Select Case mediasubtype
            Case VideoSubTypeEnum.MJPEG
                Return IcImageSurface1
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Without a native size the surface fills the control at the origin; with one, FitVideoArea
    ''' receives the frame and style flags, the native size after the call becomes the surface size,
    ''' and margin offsets it.
    ''' </summary>
    Private Sub sizechangedhandler()
        Dim position As Point = New Point(0, 0)
        Dim frame As Size
        frame.Width = Width
        frame.Height = Height
        PictureBox2.Size = frame
        Select Case nativesizeflag
            Case 1
                Dim native As Size
                native.Width = nativewidthpx
                native.Height = nativeheightpx
                Dim margin As Point
                FitVideoArea(frame, upsamplestyle, correctratiostyle, native, margin)
                frame = native
                position.Offset(margin.X, margin.Y)
                ' Each relayout resets the source rectangle to the full native area, discarding
                ' any digital zoom or pan.
                resetvideosourcerectangle()
                IcImageSurface1.SetVideoSource(sourcex, sourcey, sourcewidth, sourceheight)
        End Select
        setlayout(IcImageSurface1, position, frame)
    End Sub

    ''' <summary>
    ''' Layout is suspended so location and size are applied together, then the control is redrawn
    ''' at once.
    ''' </summary>
    Private Sub setlayout(ByVal control As Control, ByVal location As Point, ByVal size As Size)
        control.SuspendLayout()
        control.Location = location
        control.Size = size
        control.ResumeLayout()
        control.Refresh()
    End Sub

    Private Sub ucBaseViewer_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        sizechangedhandler()
    End Sub

    Private Sub surfacekeydownhandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IcImageSurface1.KeyDown
        keydownhandler(0, e.KeyCode)
    End Sub

    Private Sub surfacekeyuphandler(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles IcImageSurface1.KeyUp
        keyuphandler(0, e.KeyCode)
    End Sub

    Private Sub surfacemousedownhandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IcImageSurface1.MouseDown
        Dim control As Control = CType(sender, Control)
        control.Focus()

        If e.Button = MouseButtons.Left Then
            mouseleftdownhandler(0, e.X, e.Y)
        End If
        If e.Button = MouseButtons.Right Then
            mouserightdownhandler(0, e.X, e.Y)
        End If
    End Sub

    Private Sub surfacemouseuphandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IcImageSurface1.MouseUp
        If e.Button = MouseButtons.Left Then
            mouseleftuphandler(0)
        End If
        If e.Button = MouseButtons.Right Then
            mouserightuphandler(0)
        End If
    End Sub

    Private Sub surfacemousemovehandler(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles IcImageSurface1.MouseMove
        mousemovehandler(0, e.X, e.Y)
    End Sub

    Private Sub surfacemousedoubleclickhandler(ByVal sender As Object, ByVal e As EventArgs) Handles IcImageSurface1.DoubleClick
        mousedoubleclickhandler(0)
    End Sub

    ''' <summary>
    ''' Runs from RenderSample for each frame but acts only when the subtype or pixel size changes,
    ''' so steady streams cause no relayout.
    ''' </summary>
    Private Sub checknativesize(ByVal mediasubtype As VideoSubTypeEnum, ByVal widthpx As Integer, ByVal heightpx As Integer, ByVal widthmm As Integer, ByVal heightmm As Integer)
        Dim sp(0) As Object
        Dim refreshing As Boolean
        ' Only pixel size and subtype are compared; a change in the mm values alone does not
        ' trigger a refresh.
        If lastmediasubtype <> mediasubtype Then refreshing = True
        If nativewidthpx <> widthpx Then refreshing = True
        If nativeheightpx <> heightpx Then refreshing = True
        If refreshing Then
            nativewidthpx = widthpx
            nativeheightpx = heightpx
            nativewidthmm = widthmm
            nativeheightmm = heightmm
            ' widthpx and heightpx are above zero here because RenderSample checks them before
            ' calling.
            nativewidthratio = widthmm / widthpx
            nativeheightratio = heightmm / heightpx
            lastmediasubtype = mediasubtype
            nativesizeflag = 1
            ' Off the UI thread the layout is marshalled with BeginInvoke, carrying the current
            ' context so a Close in between cancels it.
            If Me.InvokeRequired Then
                Dim d As New mMain.SyncMethodInvoker(AddressOf nativesizehandler)
                sp(0) = synchronouscontext
                Me.BeginInvoke(d, sp)
            Else
                nativesizehandler(synchronouscontext)
            End If
        End If
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click
        RaiseEvent Click(Me)
    End Sub

    Private Sub PictureBox2_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.DoubleClick
        RaiseEvent DoubleClick(Me)
    End Sub

    Private Sub ucBaseViewer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click(Me)
    End Sub

    Private Sub ucBaseViewer_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DoubleClick
        RaiseEvent DoubleClick(Me)
    End Sub

    ''' <summary>
    ''' Makes the source rectangle cover the whole native area in the surface's rectangle units.
    ''' </summary>
    Private Sub resetvideosourcerectangle()
        sourcex = 0
        sourcey = 0
        sourcewidth = nativewidthmm
        sourceheight = nativeheightmm
    End Sub

    ''' <summary>
    ''' Zooms about the rectangle's centre by a step proportional to digitalzoomvalue and keeps the
    ''' result within the native area and no smaller than the surface's own size in rectangle units.
    ''' </summary>
    Private Sub digitalzoom()
        If nativesizeflag = 0 Then Return

        ' At full speed 120 the coefficient is 1 - 0.1 * 1 = 0.9.
        Dim zoomcoefX As Double = 1 - DIGITALFACTOR * (Math.Abs(digitalzoomvalue) / DIGITALSPEED)

        Dim rctSource As Rectangle = New Rectangle(sourcex, sourcey, sourcewidth, sourceheight)

        Dim XX As Integer
        Dim YY As Integer
        ' Zooming in, a width of 640 gives XX = -(640 - 576) / 2 = -32, shrinking it to 576;
        ' zooming out gives (640 / 0.9 - 640) / 2, about 36, growing it to 712.
        If digitalzoomvalue > 0 Then
            XX = -(sourcewidth - sourcewidth * zoomcoefX) / 2
            YY = -(sourceheight - sourceheight * zoomcoefX) / 2
        Else
            XX = (sourcewidth / zoomcoefX - sourcewidth) / 2
            YY = (sourceheight / zoomcoefX - sourceheight) / 2
        End If

        ' Inflate changes each side by the given amount, so the rectangle stays centred.
        rctSource.Inflate(XX, YY)

        ' A positive delta means the rectangle is smaller than the surface measured in rectangle
        ' units, that is, zoomed past one unit per pixel.
        Dim DeltaX As Integer = CType(IcImageSurface1.Width * nativewidthratio - rctSource.Width, Integer)
        Dim DeltaY As Integer = CType(IcImageSurface1.Height * nativeheightratio - rctSource.Height, Integer)

        ' With ratio correction, both axes are reset together if either is too small, keeping the
        ' aspect; otherwise each axis is corrected on its own.
        If correctratiostyle Then
            If DeltaX > 0 Or DeltaY > 0 Then
                rctSource.X = rctSource.X - DeltaX / 2
                rctSource.Y = rctSource.Y - DeltaY / 2
                rctSource.Width = CType(IcImageSurface1.Width * nativewidthratio, Integer)
                rctSource.Height = CType(IcImageSurface1.Height * nativeheightratio, Integer)
            End If
        Else
            If DeltaX > 0 Then
                rctSource.X = rctSource.X - DeltaX / 2
                rctSource.Width = CType(IcImageSurface1.Width * nativewidthratio, Integer)
            End If
            If DeltaY > 0 Then
                rctSource.Y = rctSource.Y - DeltaY / 2
                rctSource.Height = CType(IcImageSurface1.Height * nativeheightratio, Integer)
            End If
        End If


        ' Size is capped to the native area before position clamping so the position checks below
        ' see the final size.
        If rctSource.Width > nativewidthmm Then
            rctSource.Width = nativewidthmm
        End If

        If rctSource.Height > nativeheightmm Then
            rctSource.Height = nativeheightmm
        End If
        ' Left and top are clamped first, then right and bottom pull the rectangle back inside the
        ' native area.
        If rctSource.X < 0 Then
            rctSource.X = 0
        End If
        If rctSource.Y < 0 Then
            rctSource.Y = 0
        End If
        If rctSource.X + rctSource.Width > nativewidthmm Then
            rctSource.X = nativewidthmm - rctSource.Width
        End If
        If rctSource.Y + rctSource.Height > nativeheightmm Then
            rctSource.Y = nativeheightmm - rctSource.Height
        End If

        ' Unchanged rectangles are not resent, so holding zoom at a limit costs nothing.
        If sourcex = rctSource.X And sourcey = rctSource.Y And sourcewidth = rctSource.Width And sourceheight = rctSource.Height Then Return
        sourcex = rctSource.X
        sourcey = rctSource.Y
        sourcewidth = rctSource.Width
        sourceheight = rctSource.Height

        If IcImageSurface1.visiblecore Then
            IcImageSurface1.SetVideoSource(sourcex, sourcey, sourcewidth, sourceheight)
        End If
    End Sub

    ''' <summary>
    ''' Shifts the source rectangle by the current pan and tilt without changing its size, then
    ''' clamps it inside the native area.
    ''' </summary>
    Private Sub digitalmove()
        If nativesizeflag = 0 Then Return

        Dim rctSource As Rectangle = New Rectangle(sourcex, sourcey, sourcewidth, sourceheight)

        ' The rectangle is moved by the raw speeds, for example pan 200 moves X by 200 units.
        rctSource.Offset(digitalpanvalue, digitaltiltvalue)

        If rctSource.X < 0 Then
            rctSource.X = 0
        End If
        If rctSource.Y < 0 Then
            rctSource.Y = 0
        End If
        If rctSource.X + rctSource.Width > nativewidthmm Then
            rctSource.X = nativewidthmm - rctSource.Width
        End If
        If rctSource.Y + rctSource.Height > nativeheightmm Then
            rctSource.Y = nativeheightmm - rctSource.Height
        End If

        ' No call to the surface when clamping leaves the position unchanged, such as at an edge.
        If sourcex = rctSource.X And sourcey = rctSource.Y Then Return
        sourcex = rctSource.X
        sourcey = rctSource.Y

        If IcImageSurface1.visiblecore Then
            IcImageSurface1.SetVideoSource(sourcex, sourcey, sourcewidth, sourceheight)
        End If
    End Sub

    ''' <summary>
    ''' Fires every 120 ms only while the left button is held, repeating the move at the last
    ''' computed speed.
    ''' </summary>
    Private Sub digitaltimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles digitaltimer.Tick
        digitalmove()
    End Sub

#End Region

End Class
