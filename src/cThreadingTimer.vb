Imports System.Threading
Public Class cThreadingTimer
    Public Event Fire()

    Private coretimer As Threading.Timer
    Private timeresolution As Integer
    Private timerhandle As New AutoResetEvent(True)
    Private timerrunning As Boolean

    Public Sub New()
        coretimer = New Threading.Timer(AddressOf Me.coretimercallback, Nothing, Timeout.Infinite, Timeout.Infinite)
    End Sub

    Public Sub Run(ByVal resolution As Integer)
        timerhandle.WaitOne()

        timeresolution = resolution
        coretimer.Change(timeresolution, Timeout.Infinite)
        timerrunning = True

        timerhandle.Set()
    End Sub

    Public Sub [Stop]()
        timerhandle.WaitOne()
        coretimer.Change(Timeout.Infinite, Timeout.Infinite)
        timerrunning = False
        timerhandle.Set()
    End Sub

    Public Sub [Close]()
        [Stop]()
        coretimer.Dispose()
    End Sub

    Private Sub coretimercallback(ByVal state As Object)
        timerhandle.WaitOne()
        If timerrunning = False Then
            timerhandle.Set()
            Exit Sub
        End If

        RaiseEvent Fire()
        coretimer.Change(timeresolution, Timeout.Infinite)

        timerhandle.Set()
    End Sub

End Class
