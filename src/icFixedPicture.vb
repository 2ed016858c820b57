Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class icFixedPicture
    Inherits System.Windows.Forms.PictureBox

    ''' <summary>
    ''' Width is the distance kept from the parent's left or right edge, and Height the distance
    ''' from the top or bottom edge; a value of 0 leaves that axis to normal anchoring.
    ''' </summary>
    Private anchormarginproperty As Size

    Public Property AnchorMargin() As Size
        Get
            Return anchormarginproperty
        End Get
        Set(ByVal value As Size)
            anchormarginproperty = value
        End Set
    End Property

    Protected Overrides Sub OnResize(ByVal eventg As System.EventArgs)
        MyBase.OnResize(eventg)

        'resize to the size of the internal image
        If Not Image Is Nothing Then
            ' The control always takes the image's size, whatever size layout asked for.
            SuspendLayout()
            Width = Image.Width
            Height = Image.Height
            ResumeLayout()
        End If

        ' fix left anchoring
        If anchormarginproperty.Width > 0 Then
            If (Anchor And AnchorStyles.Left) = AnchorStyles.Left Then
                Left = anchormarginproperty.Width
            End If

            ' Checked after the left case, so with both Left and Right anchors the right margin
            ' wins. Example: parent width 300, control width 50 and margin 10 give Left 240.
            If (Anchor And AnchorStyles.Right) = AnchorStyles.Right And Not Parent Is Nothing Then
                Left = Parent.Width - Width - anchormarginproperty.Width
            End If

        End If

        ' fix top anchoring
        If anchormarginproperty.Height > 0 Then
            If (Anchor And AnchorStyles.Top) = AnchorStyles.Top Then
                Top = anchormarginproperty.Height
            End If

            ' As in the horizontal case, bottom wins over top when both anchors are set.
            If (Anchor And AnchorStyles.Bottom) = AnchorStyles.Bottom And Not Parent Is Nothing Then
                Top = Parent.Height - Height - anchormarginproperty.Height
            End If
        End If
    End Sub


End Class
