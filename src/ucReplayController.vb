' A replay control that holds a current direction of -1, 0 or 1, changed by three buttons and
' announced only when it actually changes, while two other buttons raise one-step skip events
' forward or back.
Option Strict On
Option Explicit On
Imports System.Windows.Forms

Public Class ucReplayController

    ''' <summary>
    ''' Starts at 0, and only 0, 1 and -1 are ever stored.
    ''' </summary>
    Private replaydirection As Integer = 0
    Public Event DirectionChanged(ByVal direction As Integer)
    Public Event Skip(ByVal direction As Integer)
    Public Function GetDirection() As Integer
        Return replaydirection
    End Function
    ''' <summary>
    ''' Resets silently, since no DirectionChanged is raised here.
    ''' </summary>
    Public Sub ResetDirection()
        replaydirection = 0
    End Sub
    Private Sub UcImageButton2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcImageButton2.Click

        ' A repeated click on the active button raises nothing.
        If replaydirection = 0 Then Exit Sub
        replaydirection = 0
        RaiseEvent DirectionChanged(0)

    End Sub

    Private Sub UcImageButton3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcImageButton3.Click

        If replaydirection = 1 Then Exit Sub
        replaydirection = 1
        RaiseEvent DirectionChanged(1)


    End Sub

    Private Sub UcImageButton1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcImageButton1.Click

        If replaydirection = -1 Then Exit Sub
        replaydirection = -1
        RaiseEvent DirectionChanged(-1)


    End Sub

    ''' <summary>
    ''' A skip leaves the stored direction unchanged.
    ''' </summary>
    Private Sub UcImageButton5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcImageButton5.Click
        RaiseEvent Skip(1)
    End Sub

    Private Sub UcImageButton4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles UcImageButton4.Click
        RaiseEvent Skip(-1)
    End Sub
End Class
