' Drives a timed replay of recorded media: a fast timer advances a replay timestamp from the
' system millisecond clock, scaled by direction and a speed fraction, and sends each new position
' as a media command to the server context set by AddDevice. A slower UI timer raises SyncClock
' with the same timestamp. replayhandle serves as a lock: the public methods and timer handlers
' that read or move the position wait on it and set it again on every exit path. Callers run Init,
' AddDevice, then AbsoluteRange before Play; Reset clears the state and Close stops both timers.
Imports System.Threading

Public Class cMClientReplayEngine

Private replayservercontext As Short=-1
Private replaydeviceid As Short
Private replayconnectionid As Long
Private replayrecordlimit As String
Const MEDIARESOLUTION As Integer = 50
Const CLOCKRESOLUTION As Integer = 200
Const MAXDWORD As Long = &HFFFFFFFFL
''' <summary>
''' One full wrap of the 32-bit millisecond counter, in the 100-nanosecond ticks used by every
''' timestamp here.
''' </summary>
Const MAXDWORDSTAMP As Long = &HFFFFFFFFL * 10000

Private WithEvents mediatimer As cThreadingTimer
Private WithEvents showtimer As System.Windows.Forms.Timer
Private replaysystemabsolutereference As Long
Private replaysystemrelativereference As Long
Private replaytimestamp As Long
Private replaytimeoverflow As Long
Private replaylasttimestamp As Long
Private replayfirststamp As Long
Private replaylaststamp As Long
Private replaytimesinutc As Boolean
''' <summary>
''' Created signalled so the first WaitOne passes; it admits one holder at a time.
''' </summary>
Private replayhandle As New AutoResetEvent(True)
Private replayopened As Boolean
Private replaypaused As Boolean = True
Private playdirection As Integer
Private speednumerator As Integer
Private speeddenominator As Integer

Private hostingform As Form

Public Event SyncClock( ByVal timestamp As Long )

Public Sub New (ByVal host As Form )
   hostingform = host

   mediatimer = New cThreadingTimer
   showtimer = New System.Windows.Forms.Timer
   showtimer.Interval = CLOCKRESOLUTION
   showtimer.Enabled = False

   ' Starting at normal speed also records the first reference times.
   ChangeSpeed( 1, 1)
End Sub

Public Sub Init() 
   replayopened = True
End Sub

Public Sub AddDevice(ByVal servercontext As  Short ,ByVal deviceid As Short,ByVal connectionid As Long, ByVal recordlimit As Integer)
   replayhandle.WaitOne

   ' Devices are ignored until Init runs, including after Reset has cleared replayopened.
   If Not replayopened Then
      replayhandle.Set
      Return
   End If

   replayservercontext = servercontext
   replaydeviceid = deviceid
   replayconnectionid = connectionid
   ' Kept as text because it goes unchanged into the last command argument.
   replayrecordlimit = cMConvert.ToString(recordlimit)
   replayhandle.Set
End Sub

Public Sub Reset()
   ' Pause stops both timers first, so no tick moves the position while it is being cleared.
   Pause

   replayhandle.WaitOne

   replayservercontext = -1
   replaydeviceid = Nothing
   replayconnectionid = 0
   replaytimestamp = 0
   replaylasttimestamp = Nothing
   ' Assigning Nothing here yields False, and yields 0 for the timestamp above.
   replayopened = Nothing   

   replayhandle.Set
End Sub

Public Sub Close 
   mediatimer.Close

   showtimer.Enabled = False
   showtimer.Dispose
End Sub 

Public Sub Play(ByVal direction As Integer)
   replayhandle.WaitOne

   ' A zero timestamp means AbsoluteRange has not set a position, so there is nothing to play.
   If replaytimestamp = 0 Then
      replayhandle.Set
      Return
   End If

   playdirection = direction
   ' Rebases elapsed time on the current position, so a new direction continues from here without
   ' a jump.
   resetreferencetimes

   replayhandle.Set

   ' Timers start only when leaving pause; Play while already playing only changes direction.
   If replaypaused Then
      replaypaused = False

      mediatimer.Run(MEDIARESOLUTION)
      showtimer.Enabled = True
   End If
End Sub

Public Sub ChangeSpeed(ByVal numerator As Integer, ByVal denominator As Integer)
   replayhandle.WaitOne

   speednumerator = numerator
   speeddenominator = denominator  
   ' Rebasing makes the new speed apply from the current position instead of rescaling time
   ' already played.
   resetreferencetimes

   replayhandle.Set
End Sub

Public Function Pause() As Boolean
   ' Returns True only when this call stopped playback, which the seek methods hand back as
   ' wasplaying.
   If replaypaused Then Return False

   replaypaused = True

   mediatimer.Stop
   showtimer.Enabled = False

   Return True
End Function

Public Function AbsoluteRange(ByVal firststamp As Long, ByVal laststamp As Long, ByVal starttimestamp As Long, ByVal synchronize As Boolean, ByVal timesinutc As Boolean) As Boolean
   Dim wasplaying As Boolean = Pause

   replayhandle.WaitOne

   replayfirststamp = firststamp
   replaylaststamp = laststamp
   replaytimestamp = starttimestamp
   replaytimesinutc = timesinutc

   If synchronize Then
      syncmediacore(False)
   End If

   ' SyncClock is raised here only on the form's thread; otherwise this call raises none.
   If Not hostingform.InvokeRequired Then
      syncclockcore
   End If

   replayhandle.Set

   Return wasplaying
End Function

Public Function RelativeSeek(ByVal timespan As TimeSpan, ByVal direction As Integer ) As Boolean
   Dim wasplaying As Boolean = Pause

   replayhandle.WaitOne

   If replaytimestamp = 0 Then
      replayhandle.Set
      Return wasplaying
   End If

   Dim timestamp As Long
   ' For example, at 50,000,000 seeking back 10 seconds (100,000,000 ticks) gives -50,000,000,
   ' clamped up to replayfirststamp.
   timestamp = replaytimestamp + direction * timespan.Ticks
   If timestamp < replayfirststamp Then timestamp = replayfirststamp
   If timestamp > replaylaststamp Then timestamp = replaylaststamp
   ' An unchanged position sends no command.
   If timestamp = replaytimestamp Then
      replayhandle.Set
      Return wasplaying
   End If
  
   replaytimestamp = timestamp
   syncmediacore(False)
   syncclockcore

   replayhandle.Set

   Return wasplaying
End Function

Private Sub resetreferencetimes 
   replaysystemabsolutereference = replaytimestamp
   ' Milliseconds times 10000 gives ticks, matching the timestamp unit.
   replaysystemrelativereference = timeGetTime * 10000
   replaytimeoverflow = 0
End Sub

Private Sub syncmediacore(ByVal allowaudio As Boolean)
   ' 1 flags that the position moved backwards from the last one sent.
   Dim syncreset As Integer = IIf( replaytimestamp >= replaylasttimestamp, 0, 1 )
   If replayconnectionid = 0 Then Return

   Dim synctype As Integer
   synctype = syncreset

   ' The extra flag bit is set only for ticks from the media timer, going forward at speed 1/1
   ' with no backwards jump.
   If allowaudio AndAlso playdirection = 1 AndAlso speednumerator=1 AndAlso speeddenominator=1 AndAlso syncreset = 0 Then
      synctype = syncreset Or 65536
   End If

   Dim argument(8) As String
   argument(0) = "media"
   argument(1) = "loadsamplem"
   argument(2) = cMConvert.ToString(replaydeviceid)
   argument(3) = cMConvert.ToString(replaytimestamp)
   argument(4) = cMConvert.ToString(replayconnectionid)
   argument(5) = cMConvert.ToString(synctype)
   argument(6) = "0"
   argument(7) = IIf( replaytimesinutc, "1", "0")
   argument(8) = replayrecordlimit

   mMain.commanders(replayservercontext).SendCommand(argument, 0, True, -1, False)
   ' Recorded after sending, so the next call compares against the position actually sent.
   replaylasttimestamp = replaytimestamp
End Sub

Private Sub showtimer_Tick (ByVal sender As Object, ByVal e As EventArgs ) Handles showtimer.Tick 
   replayhandle.WaitOne

   syncclockcore

   replayhandle.Set
End Sub

Private Sub syncclockcore 
   If replaytimestamp = 0 Then Return
   RaiseEvent SyncClock(replaytimestamp)
End Sub

Private Delegate Function PauseMethodInvoker () As Boolean

Private Sub mediatimer_Fire() Handles mediatimer.Fire
   replayhandle.WaitOne

   If replaypaused Then
      replayhandle.Set
      Return
   End If
     
   Dim systemtime As Long
   ' Adds one counter wrap per overflow already seen, so time keeps rising past the 32-bit limit.
   systemtime = replaytimeoverflow * MAXDWORDSTAMP + timeGetTime * 10000

   ' A reading below the reference means the counter wrapped since the last rebase.
   If systemtime < replaysystemrelativereference Then
      replaytimeoverflow = replaytimeoverflow + 1
      systemtime = systemtime + MAXDWORDSTAMP
   End If

   ' With speed 2/1 and direction -1, one elapsed second (10,000,000 ticks) moves the position
   ' back 20,000,000 ticks; "/" divides as Double and the result is stored back as Long.
   replaytimestamp=replaysystemabsolutereference + playdirection * ((systemtime - replaysystemrelativereference)*speednumerator)/speeddenominator

   If replaytimestamp < replayfirststamp Then 
      replaytimestamp = replayfirststamp
      ' Pause is posted to the hosting form's thread with BeginInvoke, not called from the timer
      ' handler.
      hostingform.BeginInvoke(New PauseMethodInvoker(AddressOf Pause))
   End If

   If replaytimestamp > replaylaststamp Then 
      replaytimestamp = replaylaststamp
      hostingform.BeginInvoke(New PauseMethodInvoker(AddressOf Pause))
   End If

   syncmediacore(True)
  
   replayhandle.Set
End Sub

End Class
