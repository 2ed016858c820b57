Imports mobserver.mStrings
Imports System.Drawing.Image
Imports System.Windows.Forms
Imports System.Drawing

''' <summary>
''' A button made of one PictureBox. It shows a normal image and swaps to a pressed image while the
''' mouse is down, picking between two image lists by the control's width.
''' </summary>
Public Class ucImageButton
    ''' <summary>
    ''' Shadows the inherited events so handlers receive the button, not the inner PictureBox, as
    ''' sender.
    ''' </summary>
    Public Shadows Event MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Shadows Event MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
    Public Shadows Event Click(ByVal sender As Object, ByVal e As EventArgs)

    Private images1property As ImageList   ' holds normal image as item 0, pressed image as item 1
    Private images2property As ImageList   ' holds normal image, pressed image
    ''' <summary>
    ''' 0 selects Images1 and 1 selects Images2; only OnResize sets it, and the mouse handlers read
    ''' it.
    ''' </summary>
    Private imagelistindex As Integer

    Public Property Images1() As ImageList
        Get
            Return images1property
        End Get

        Set(ByVal value As ImageList)
            images1property = value
            ' Re-runs the layout so the new list shows at once instead of at the next resize.
            OnResize(New EventArgs)
        End Set
    End Property

    Public Property Images2() As ImageList
        Get
            Return images2property
        End Get

        Set(ByVal value As ImageList)
            images2property = value
            OnResize(New EventArgs)
        End Set
    End Property

    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)

        ' Without at least one image in Images1, nothing is laid out and imagelistindex keeps its
        ' previous value.
        If images1property Is Nothing Then Exit Sub
        If images1property.Images.Count = 0 Then Exit Sub

        If Not images2property Is Nothing Then
            If images2property.Images.Count > 0 Then
                ' Images2 is used once the control is at least as wide as its images. Example: an
                ' ImageSize width of 64 with a control width of 70 picks index 1, while width 60
                ' falls back to Images1.
                If Width >= images2property.ImageSize.Width Then
                    imagelistindex = 1
                Else
                    imagelistindex = 0
                End If
            Else
                imagelistindex = 0
            End If
        Else
            imagelistindex = 0
        End If

        Dim s As Size

        If imagelistindex = 0 Then
            s = images1property.ImageSize
        Else
            s = images2property.ImageSize
        End If
        ' Centres the picture, clamped at 0 so an image larger than the control sits at the top
        ' left. Example: width 100 and image width 48 give Left 26.
        PictureBox1.Left = CInt(Math.Max((Width - s.Width) / 2, 0))
        PictureBox1.Top = CInt(Math.Max((Height - s.Height) / 2, 0))
        PictureBox1.Width = s.Width
        PictureBox1.Height = s.Height

        If imagelistindex = 0 Then
            PictureBox1.Image = images1property.Images(0)
        Else
            PictureBox1.Image = images2property.Images(0)
        End If


    End Sub

    Private Sub PictureBox1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseDown
        If imagelistindex = 0 Then
            ' Item 1 of the active list is the pressed image, so the mouse handlers need that list
            ' to hold two images.
            PictureBox1.Image = images1property.Images(1)
        Else
            PictureBox1.Image = images2property.Images(1)
        End If
        RaiseEvent MouseDown(Me, e)
    End Sub

    Private Sub PictureBox1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox1.MouseUp
        ' Restores the normal image, item 0.
        If imagelistindex = 0 Then
            PictureBox1.Image = images1property.Images(0)
        Else
            PictureBox1.Image = images2property.Images(0)
        End If
        RaiseEvent MouseUp(Me, e)
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click
        RaiseEvent Click(Me, e)
    End Sub

End Class
