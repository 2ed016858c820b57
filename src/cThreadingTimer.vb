Imports System.Threading
''' <summary>
''' Wraps a one-shot Threading.Timer that is re-armed after each Fire, so handler runs never overlap
''' and each interval is counted from the end of the previous handler.
''' </summary>
Public Class cThreadingTimer
    Public Event Fire()

    Private coretimer As Threading.Timer
    Private timeresolution As Integer
    ' A Monitor lock, so that a Fire handler may call Stop or Run on its own thread.
    Private timerhandle As New Object
    Private timerrunning As Boolean

    Public Sub New()
        ' Created disarmed, so nothing fires until Run is called.
        coretimer = New Threading.Timer(AddressOf Me.coretimercallback, Nothing, Timeout.Infinite, Timeout.Infinite)
    End Sub

    Public Sub Run(ByVal resolution As Integer)
        Monitor.Enter(timerhandle)

        timeresolution = resolution
        coretimer.Change(timeresolution, Timeout.Infinite)
        timerrunning = True

        Monitor.Exit(timerhandle)
    End Sub

    Public Sub [Stop]()
        Monitor.Enter(timerhandle)
        coretimer.Change(Timeout.Infinite, Timeout.Infinite)
        timerrunning = False
        Monitor.Exit(timerhandle)
    End Sub

    Public Sub [Close]()
        [Stop]()
        coretimer.Dispose()
    End Sub

    Private Sub coretimercallback(ByVal state As Object)
        Monitor.Enter(timerhandle)
        ' Catches a callback that was already queued when Stop ran.
        If timerrunning = False Then
            Monitor.Exit(timerhandle)
            Exit Sub
        End If

        ' Fire runs under the lock, so a Stop from another thread waits for the handler to return.
        ' If the handler itself calls Stop, the timer is still re-armed below, but the next
        ' callback exits on the cleared flag.
        RaiseEvent Fire()
        coretimer.Change(timeresolution, Timeout.Infinite)

        Monitor.Exit(timerhandle)
    End Sub

End Class
