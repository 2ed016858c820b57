Imports System.Math
Imports System.Runtime.InteropServices
''' <summary>
''' Marked non-CLS-compliant because public members such as cRecstatRow.hours, the two bit masks and
''' the timer imports use UInteger, which the CLS does not include.
''' </summary>
<CLSCompliant(False)> _
Public Module mMain

    Public Delegate Sub ConnectStatusEventHandler(ByVal result As Integer, ByVal servercontext As Short)

    Public Delegate Sub DisconnectedEventHandler(ByVal clientcontext As Short, ByVal servercontext As Short)

    ''' <summary>
    ''' The ordinals run 0 to 11 in declaration order but are not character positions; each
    ''' getcamerapermissioncore overload maps every member to its own position in a permission
    ''' string, and the two layouts differ.
    ''' </summary>
    Public Enum CameraPermissions
        LIVEVIDEO
        LIVEAUDIO
        PTZBASE
        PTZADMIN
        EVENTS
        PUSHTOTALK
        OUTPUTS
        RECORDPREVIEW
        RECORDDOWNLOAD
        MANUALRECORDING
        PTZADVANCED
        CREATEBOOKMARKS
    End Enum

    ''' <summary>
    ''' The values are distinct powers of two, so one cell can carry several at once through Or, as
    ''' cRecstatRow builds them; for example, media plus bookmark gives 5.
    ''' </summary>
    Public Enum CellStatus
        ISMEDIA = 1
        ISEVENT = 2
        ISBOOKMARK = 4
    End Enum

    ''' <summary>
    ''' Per-server record kept in the servers array; id is the 1-based server number, while the
    ''' array slot and the servercontext passed around this module are id minus 1.
    ''' </summary>
    Public Class cServer
        Public id As Short
        Public name As String
        Public lanaddress As String
        Public wanaddress As String
        Public wanport As Integer
        Public profile As String
        Public online As Boolean
        Public firstconnected As Boolean
        Public opened As Boolean
        Public hasdataactual As Boolean
        Public hasdataonce As Boolean
        ''' <summary>
        ''' Holds this server's tables (RESTRICTIONS, DEVICES, DYNAMICEVENT), which the permission
        ''' and text lookups below query with DataTable.Select.
        ''' </summary>
        Public serverdataset As New cMServerDataSet
        ''' <summary>
        ''' Created disabled with a RECONNECTINTERVAL period, so it only ticks after code sets
        ''' Enabled to True, and at most once per enable because the tick handler switches it off
        ''' first.
        ''' </summary>
        Public WithEvents serverwatchdog As New Windows.Forms.Timer
        Sub New()
            serverwatchdog.Interval = RECONNECTINTERVAL
            serverwatchdog.Enabled = False
        End Sub
        ''' <summary>
        ''' Stops the timer before raising WatchDog so each enable yields a single event; the
        ''' 1-based id is converted to the 0-based servercontext, e.g. id 3 raises WatchDog(2).
        ''' </summary>
        Private Sub serverwatchdog_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles serverwatchdog.Tick
            serverwatchdog.Enabled = False
            RaiseEvent WatchDog(CShort(id - 1))
        End Sub
        Public Delegate Sub WatchDogEventHandler(ByVal servercontext As Short)
        Public Event WatchDog As WatchDogEventHandler
    End Class

    ''' <summary>
    ''' Entries live in clusterinfo under the 1-based server id (servercontext + 1); the
    ''' cluster-mode lookups read the RESTRICTIONS table of dataset instead of the server's own
    ''' serverdataset.
    ''' </summary>
    Public Class cClusterInfo
        Public id As Short
        Public dataset As cMServerDataSet
        Public clusterservers As New Dictionary(Of Short, Dictionary(Of Short, Object))
        Sub New(ByVal id As Short)
            Me.id = id
        End Sub
    End Class

    ''' <summary>
    ''' One day of recording status for a single device; each hour holds a UInteger whose top two
    ''' bits are the event and bookmark flags and whose nonzero value marks media.
    ''' </summary>
    Public Class cRecstatRow
        Public day As Integer
        Public deviceid As Short
        ''' <summary>
        ''' An upper bound of 23 gives 24 slots, indexes 0 to 23, one per hour of the day.
        ''' </summary>
        Public hours(23) As UInteger
        ''' <summary>
        ''' Combines all 24 hours with Or, so the row reports a flag if any hour has it; status
        ''' starts at 0, no flags. Example: hour 8 holds 5 and hour 14 holds 2^30, so both give
        ''' ISMEDIA, hour 14 adds ISEVENT, and the result is 3.
        ''' </summary>
        Public ReadOnly Property StatusRow() As CellStatus
            Get
                Dim newstatus, status As CellStatus
                For hour As Integer = 0 To 23
                    newstatus = getstatuscore(hours(hour))
                    status = status Or newstatus
                Next
                Return status
            End Get
        End Property
        ''' <summary>
        ''' Default property, so a row can be read as row(h); an h outside 0 to 23 throws
        ''' IndexOutOfRangeException from the array access.
        ''' </summary>
        Default Public ReadOnly Property StatusHour(ByVal hour As Integer) As CellStatus
            Get
                Return getstatuscore(hours(hour))
            End Get
        End Property
        ''' <summary>
        ''' Any nonzero value counts as media, even one whose only set bit is a flag. Example: 2^31
        ''' + 2^30 gives ISMEDIA Or ISEVENT Or ISBOOKMARK = 7, while 0 gives 0.
        ''' </summary>
        Private Function getstatuscore(ByVal hourvalue As UInteger) As CellStatus
            Dim status As CellStatus
            If hourvalue > 0 Then
                status = status Or CellStatus.ISMEDIA
            End If
            ' The masked result is taken as true whenever the bit is set, i.e. whenever the And
            ' result is nonzero.
            If hourvalue And EVENTBITMASK Then
                status = status Or CellStatus.ISEVENT
            End If
            If hourvalue And BOOKMARKBITMASK Then
                status = status Or CellStatus.ISBOOKMARK
            End If
            Return status
        End Function
    End Class

    Public Const ADMINISTRATORPORT As Integer = 8501
    Public Const SERVERPORT As Integer = 8502

    ''' <summary>
    ''' Used as Timer.Interval, which is in milliseconds, so 30000 is 30 seconds between being
    ''' enabled and the watchdog tick.
    ''' </summary>
    Public Const RECONNECTINTERVAL As Integer = 30000
    Public Const DEMOINTERVAL As Integer = 720000
    ''' <summary>
    ''' PTZSTEPS equals the 20 columns of speedtable and PTZSERVERVALUE equals the 100 that every
    ''' speedtable row reaches in its last column.
    ''' </summary>
    Public Const PTZSTEPS As Integer = 20
    Public Const PTZSERVERVALUE As Integer = 100
    Public Const DEFAULTSPEED As Integer = 80

    ''' <summary>
    ''' The layout must match the native caps structure: two 32-bit fields filled in by
    ''' timeGetDevCaps, which takes the structure's size in bytes, 8 here, as cbtc.
    ''' </summary>
    Public Structure sTimeCaps
        Public wPeriodMin As UInteger
        Public wPeriodMax As UInteger
    End Structure
    Public Declare Function timeGetDevCaps Lib "mmtimer.dll" Alias "timeGetDevCaps" (ByRef ptc As sTimeCaps, ByVal cbtc As UInteger) As UInteger
    Public Declare Function timeBeginPeriod Lib "mmtimer.dll" Alias "timeBeginPeriod" (ByVal uPeriod As UInteger) As UInteger
    Public Declare Function timeEndPeriod Lib "mmtimer.dll" Alias "timeEndPeriod" (ByVal uPeriod As UInteger) As UInteger
    Public Declare Function timeGetTime Lib "mmtimer.dll" Alias "timeGetTime" () As UInteger
    ''' <summary>
    ''' Bit 30 (2^30) and bit 31 (2^31) of an hour value in cRecstatRow.hours; the UI suffix is
    ''' needed because 2^31 exceeds Integer.MaxValue.
    ''' </summary>
    Public Const EVENTBITMASK As UInteger = 1073741824
    Public Const BOOKMARKBITMASK As UInteger = 2147483648UI

    ''' <summary>
    ''' GetText reads the English resources for 0 and the textCZ resources for 1; any other value
    ''' makes every GetText call return an empty string.
    ''' </summary>
    Public globallanguage As Integer
    Public globalactualclientversion As String
    Public globalactualsystemversion As String
    Public globalcompatibleversion As String
    Public globaladministratoronline As Boolean
    Public globaluserid As Integer
    Public globaluserinternalid As Integer
    Public globalgroup As String
    Public globaledition As String
    ''' <summary>
    ''' String of digit characters with one flag per fixed position, read by the one-argument
    ''' getcamerapermissioncore when the user has no restriction rows; a position past its end
    ''' counts as denied.
    ''' </summary>
    Public globalpermission As String
    ''' <summary>
    ''' Returned by GetCameraPTZPriority when the user or group has no restriction rows on the
    ''' server.
    ''' </summary>
    Public globalptzpriority As Integer
    ''' <summary>
    ''' Returned by GetCameraRecordLimit when the user or group has no restriction rows on the
    ''' server.
    ''' </summary>
    Public globalrecordlimit As Integer
    Public globalversiontype As String
    Public globalhttpport As Integer
    Public globalsessionid As Long
    ''' <summary>
    ''' Used by GetMyGroupRow in place of the user's stored groupid whenever the user's
    ''' dynamicgroupids is not "EMPTY".
    ''' </summary>
    Public globaldynamicgroupid As Integer
    Public globalaesstring As String
    Public globalaeskey() As Byte
    Public localptzsensitivity As Integer
    Public locallivefps As Integer
    Public localaspectratio As Boolean
    Public localupsampling As Boolean
    Public localforcedigitalzoom As Boolean
    Public localsnapshotfolder As String
    Public localrecordspanseconds As Integer
    Public maincommander As cMobileCommander
    Public mainopened As Boolean
    ''' <summary>
    ''' Administrator-side tables (USERS, USERGROUP, DEVICEEVENTSOURCES) queried by GetMyGroupRow
    ''' and GetDeviceSourceText.
    ''' </summary>
    Public madministratordataset As New cMAdministratorDataSet
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so UBound gives -1 and loops over it run zero
    ''' times.
    ''' </summary>
    Public serverids() As Short = New Short() {}
    ''' <summary>
    ''' 9999 slots, 0 to 9998, indexed by the 0-based servercontext; a slot left as Nothing is
    ''' treated by the lookups below as an unknown server.
    ''' </summary>
    Public servers(9998) As cServer
    Public commanders(9998) As cMobileCommander
    ''' <summary>
    ''' Keyed by the 1-based server id, servercontext + 1, unlike servers; a missing key makes the
    ''' cluster-mode lookups return their deny or default values.
    ''' </summary>
    Public clusterinfo As New Dictionary(Of Short, cClusterInfo)
    ''' <summary>
    ''' Integer.MinValue, -2^31.
    ''' </summary>
    Public Const NANUMERIC As Integer = -2147483648
    Public Const NASTRING As String = "##NA"

    Public connectiondeskey() As Byte = New Byte() {1, 2, 3, 4, 5, 6, 7, 8}
    Public connectiondesiv() As Byte = New Byte() {8, 7, 6, 5, 4, 3, 2, 1}
    Public connectionaeskey() As Byte = New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 15, 16}
    Public connectionaesiv() As Byte = New Byte() {16, 15, 14, 13, 12, 11, 10, 9, 8, 7, 6, 5, 4, 3, 2, 1}

    Public overviewsessionid As Long
    Public eventssessionid As Long
    ''' <summary>
    ''' Filled once by the module constructor as 11 rows by 20 columns of percentages ending at 100.
    ''' </summary>
    Public speedtable(,) As Integer

    Public Delegate Sub SyncMethodInvoker(ByVal synccontext As Long)

    Public Delegate Sub CommandEventHandler(ByVal sender As cMobileCommander, ByVal values() As String, ByVal clientcontext As Short, ByVal servercontext As Short)

    ''' <summary>
    ''' The module constructor runs once, before the module is first used, and fills speedtable. The
    ''' row (0 to 10) picks a curve and the column (0 to 19) a step. Every row ends at 100; row 0
    ''' starts at 1 and climbs slowly, then steeply; row 9 is linear, 5, 10, up to 100; row 10
    ''' starts at 7 and rises fastest early. Example: row 5, step 9 is 38.
    ''' </summary>
    Sub New()
        Dim t(,) As Integer
        ' ReDim takes upper bounds, so (10, 19) gives 11 by 20 = 220 entries.
        ReDim t(10, 19)
        t(0, 0) = 1
        t(0, 1) = 1
        t(0, 2) = 3
        t(0, 3) = 5
        t(0, 4) = 7
        t(0, 5) = 10
        t(0, 6) = 14
        t(0, 7) = 18
        t(0, 8) = 22
        t(0, 9) = 27
        t(0, 10) = 32
        t(0, 11) = 38
        t(0, 12) = 44
        t(0, 13) = 51
        t(0, 14) = 58
        t(0, 15) = 65
        t(0, 16) = 73
        t(0, 17) = 82
        t(0, 18) = 91
        t(0, 19) = 100
        t(1, 0) = 1
        t(1, 1) = 2
        t(1, 2) = 3
        t(1, 3) = 6
        t(1, 4) = 8
        t(1, 5) = 11
        t(1, 6) = 15
        t(1, 7) = 19
        t(1, 8) = 24
        t(1, 9) = 29
        t(1, 10) = 34
        t(1, 11) = 40
        t(1, 12) = 46
        t(1, 13) = 53
        t(1, 14) = 60
        t(1, 15) = 67
        t(1, 16) = 75
        t(1, 17) = 83
        t(1, 18) = 91
        t(1, 19) = 100
        t(2, 0) = 1
        t(2, 1) = 2
        t(2, 2) = 4
        t(2, 3) = 6
        t(2, 4) = 9
        t(2, 5) = 13
        t(2, 6) = 17
        t(2, 7) = 21
        t(2, 8) = 26
        t(2, 9) = 31
        t(2, 10) = 36
        t(2, 11) = 42
        t(2, 12) = 48
        t(2, 13) = 55
        t(2, 14) = 61
        t(2, 15) = 68
        t(2, 16) = 76
        t(2, 17) = 84
        t(2, 18) = 92
        t(2, 19) = 100
        t(3, 0) = 1
        t(3, 1) = 3
        t(3, 2) = 5
        t(3, 3) = 8
        t(3, 4) = 11
        t(3, 5) = 15
        t(3, 6) = 19
        t(3, 7) = 23
        t(3, 8) = 28
        t(3, 9) = 33
        t(3, 10) = 38
        t(3, 11) = 44
        t(3, 12) = 50
        t(3, 13) = 57
        t(3, 14) = 63
        t(3, 15) = 70
        t(3, 16) = 77
        t(3, 17) = 84
        t(3, 18) = 92
        t(3, 19) = 100
        t(4, 0) = 1
        t(4, 1) = 3
        t(4, 2) = 6
        t(4, 3) = 9
        t(4, 4) = 13
        t(4, 5) = 16
        t(4, 6) = 21
        t(4, 7) = 25
        t(4, 8) = 30
        t(4, 9) = 34
        t(4, 10) = 41
        t(4, 11) = 46
        t(4, 12) = 52
        t(4, 13) = 59
        t(4, 14) = 65
        t(4, 15) = 72
        t(4, 16) = 78
        t(4, 17) = 85
        t(4, 18) = 93
        t(4, 19) = 100
        t(5, 0) = 2
        t(5, 1) = 4
        t(5, 2) = 7
        t(5, 3) = 11
        t(5, 4) = 14
        t(5, 5) = 19
        t(5, 6) = 23
        t(5, 7) = 28
        t(5, 8) = 33
        t(5, 9) = 38
        t(5, 10) = 43
        t(5, 11) = 49
        t(5, 12) = 55
        t(5, 13) = 61
        t(5, 14) = 67
        t(5, 15) = 73
        t(5, 16) = 80
        t(5, 17) = 86
        t(5, 18) = 93
        t(5, 19) = 100
        t(6, 0) = 2
        t(6, 1) = 5
        t(6, 2) = 8
        t(6, 3) = 12
        t(6, 4) = 16
        t(6, 5) = 21
        t(6, 6) = 26
        t(6, 7) = 30
        t(6, 8) = 35
        t(6, 9) = 41
        t(6, 10) = 46
        t(6, 11) = 51
        t(6, 12) = 57
        t(6, 13) = 63
        t(6, 14) = 69
        t(6, 15) = 75
        t(6, 16) = 81
        t(6, 17) = 87
        t(6, 18) = 94
        t(6, 19) = 100
        t(7, 0) = 3
        t(7, 1) = 6
        t(7, 2) = 10
        t(7, 3) = 14
        t(7, 4) = 19
        t(7, 5) = 24
        t(7, 6) = 28
        t(7, 7) = 33
        t(7, 8) = 38
        t(7, 9) = 44
        t(7, 10) = 49
        t(7, 11) = 54
        t(7, 12) = 60
        t(7, 13) = 65
        t(7, 14) = 71
        t(7, 15) = 77
        t(7, 16) = 82
        t(7, 17) = 88
        t(7, 18) = 94
        t(7, 19) = 100
        t(8, 0) = 4
        t(8, 1) = 8
        t(8, 2) = 12
        t(8, 3) = 17
        t(8, 4) = 22
        t(8, 5) = 27
        t(8, 6) = 32
        t(8, 7) = 36
        t(8, 8) = 42
        t(8, 9) = 47
        t(8, 10) = 52
        t(8, 11) = 57
        t(8, 12) = 62
        t(8, 13) = 68
        t(8, 14) = 73
        t(8, 15) = 78
        t(8, 16) = 84
        t(8, 17) = 89
        t(8, 18) = 95
        t(8, 19) = 100
        t(9, 0) = 5
        t(9, 1) = 10
        t(9, 2) = 15
        t(9, 3) = 20
        t(9, 4) = 25
        t(9, 5) = 30
        t(9, 6) = 35
        t(9, 7) = 40
        t(9, 8) = 45
        t(9, 9) = 50
        t(9, 10) = 55
        t(9, 11) = 60
        t(9, 12) = 65
        t(9, 13) = 70
        t(9, 14) = 75
        t(9, 15) = 80
        t(9, 16) = 85
        t(9, 17) = 90
        t(9, 18) = 95
        t(9, 19) = 100
        t(10, 0) = 7
        t(10, 1) = 13
        t(10, 2) = 18
        t(10, 3) = 23
        t(10, 4) = 29
        t(10, 5) = 34
        t(10, 6) = 39
        t(10, 7) = 44
        t(10, 8) = 49
        t(10, 9) = 57
        t(10, 10) = 58
        t(10, 11) = 63
        t(10, 12) = 68
        t(10, 13) = 73
        t(10, 14) = 77
        t(10, 15) = 82
        t(10, 16) = 86
        t(10, 17) = 91
        t(10, 18) = 95
        t(10, 19) = 100
        ' The local table is published in a single assignment only after all 220 entries are set.
        speedtable = t
    End Sub

    ''' <summary>
    ''' Example: with globallanguage 1, GetText("commonserver") reads that key from textCZ.
    ''' ResourceManager.GetString returns Nothing for a key that is not in the resources, and the
    ''' text builders below then join it as an empty string.
    ''' </summary>
    Public Function GetText(ByVal name As String) As String
        Select Case globallanguage
            Case 0
                Return My.Resources.textEN.ResourceManager.GetString(name)
            Case 1
                Return My.Resources.textCZ.ResourceManager.GetString(name)
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Tries each kind test in turn and decodes with the first that matches. Device and time
    ''' sources carry a 1-based server number, so 1 is subtracted to reach the 0-based context the
    ''' text builders expect. An id that matches no test yields an empty string.
    ''' </summary>
    Public Function GetEventSourceText(ByVal eventsourceid As Integer) As String
        If IsEventSourceDevice(eventsourceid) Then
            Dim servercontext, deviceid As Short
            Dim devicesourceid As DeviceSource
            ParseDeviceEventSource(eventsourceid, servercontext, deviceid, devicesourceid)
            Return GetDeviceTextVerySimple(CShort(servercontext - 1), deviceid)
        ElseIf IsEventSourceExternal(eventsourceid) Then
            Dim objectid, elementid As Integer
            ParseExternalEventSource(eventsourceid, objectid, elementid)
            Return GetExternalTextExtended(objectid, elementid)
        ElseIf IsEventSourceTime(eventsourceid) Then
            Dim servercontext As Short
            Dim timeid As Integer
            ParseTimeEventSource(eventsourceid, servercontext, timeid)
            Return GetTimeTextExtended(CShort(servercontext - 1), timeid)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Same device decoding as GetEventSourceText, but it returns the name of the device's event
    ''' source (motion, input, ONVIF event and so on) rather than the device label; other source
    ''' kinds give an empty string.
    ''' </summary>
    Public Function GetEventDeviceSourceText(ByVal eventsourceid As Integer) As String
        If IsEventSourceDevice(eventsourceid) Then
            Dim servercontext, deviceid As Short
            Dim devicesourceid As DeviceSource
            ParseDeviceEventSource(eventsourceid, servercontext, deviceid, devicesourceid)
            Return GetDeviceSourceText(CShort(servercontext - 1), deviceid, devicesourceid)
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Scales sourcesize in place to fit targetsize and sets shift to the offset that centres it. A
    ''' source that already fits is left unscaled unless upsample is True. With aspectratio, both
    ''' sides are divided by the larger ratio; without it, each side is stretched on its own.
    ''' Example: a 640x360 source in a 320x240 target with aspectratio gives factors 2 and 1.5, so
    ''' 320x180 with shift (0,30).
    ''' </summary>
    Public Sub FitVideoArea(ByVal targetsize As Size, ByVal upsample As Boolean, ByVal aspectratio As Boolean, ByRef sourcesize As Size, ByRef shift As Point)
        Dim factorx, factory, factorxy As Double
        Dim sourcesizeold As Size
        factorx = sourcesize.Width / targetsize.Width
        factory = sourcesize.Height / targetsize.Height
        factorxy = Max(factorx, factory)
        sourcesizeold = sourcesize
        ' Early exit for a source that fits: a 160x120 source in 320x240 without upsample keeps
        ' its size and gets shift (80,60); the final clamps are not needed here because both gaps
        ' are non-negative.
        If sourcesize.Width <= targetsize.Width And sourcesize.Height <= targetsize.Height And Not upsample Then
            ' CInt rounds halves to even, so an odd gap of 1 gives 0 and a gap of 3 gives 2, not
            ' always the lower half.
            shift.X = CInt((targetsize.Width - sourcesize.Width) / 2)
            shift.Y = CInt((targetsize.Height - sourcesize.Height) / 2)
            Exit Sub
        End If
        If aspectratio Then
            ' Dividing by the larger factor keeps both sides inside the target. With upsample, a
            ' small source grows: 160x100 into 320x240 gives factors 0.5 and about 0.417, so it
            ' divides by 0.5 to get 320x200 with shift (0,20).
            sourcesize.Width = CInt(sourcesize.Width / factorxy)
            sourcesize.Height = CInt(sourcesize.Height / factorxy)
            shift.X = CInt((targetsize.Width - sourcesize.Width) / 2)
            shift.Y = CInt((targetsize.Height - sourcesize.Height) / 2)
        Else
            ' Each side maps exactly onto its target side; with upsample off, a side that would
            ' grow is then reset to its original length. Example: 640x120 into 320x240 becomes
            ' 320x240, then the height goes back to 120 and shift is (0,60).
            sourcesize.Width = CInt(sourcesize.Width / factorx)
            sourcesize.Height = CInt(sourcesize.Height / factory)
            If Not upsample Then
                If sourcesize.Width > sourcesizeold.Width Then
                    sourcesize.Width = sourcesizeold.Width
                End If
                If sourcesize.Height > sourcesizeold.Height Then
                    sourcesize.Height = sourcesizeold.Height
                End If
            End If
            shift.X = CInt((targetsize.Width - sourcesize.Width) / 2)
            shift.Y = CInt((targetsize.Height - sourcesize.Height) / 2)
        End If
        ' After either scaling branch, these clamps ensure shift is at least 0 and sourcesize is
        ' no larger than targetsize on each side, covering any rounding in the divisions.
        If shift.X < 0 Then
            shift.X = 0
        End If
        If shift.Y < 0 Then
            shift.Y = 0
        End If
        If sourcesize.Width > targetsize.Width Then
            sourcesize.Width = targetsize.Width
        End If
        If sourcesize.Height > targetsize.Height Then
            sourcesize.Height = targetsize.Height
        End If
    End Sub

    ''' <summary>
    ''' Reads one character of globalpermission at the position mapped for the permission and grants
    ''' it when that character converts to 1; a position beyond the string's end returns
    ''' permissionresult, which is False. Example with "110111": LIVEVIDEO reads '1' and is granted,
    ''' PUSHTOTALK at 9 is past the end and denied, and PTZADVANCED falls back to position 4, reads
    ''' '1' and is granted.
    ''' </summary>
    Private Function getcamerapermissioncore(ByVal permission As CameraPermissions) As Boolean
        Dim permissionslength As Integer = globalpermission.Length
        Dim permissionindex As Integer
        Dim permissionresult As Boolean
        Select Case permission
            Case CameraPermissions.LIVEVIDEO
                'PERMISSION_LIVEVIDEO=0;
                permissionindex = 0
            Case CameraPermissions.LIVEAUDIO
                'PERMISSION_LIVEAUDIO=1;
                permissionindex = 1
            Case CameraPermissions.PTZBASE
                'PERMISSION_PTZBASIC=3;
                permissionindex = 3
            Case CameraPermissions.PTZADMIN
                'PERMISSION_PTZADMIN=4;
                permissionindex = 4
            Case CameraPermissions.EVENTS
                'PERMISSION_EVENTS=5;
                permissionindex = 5
            Case CameraPermissions.PUSHTOTALK
                'PERMISSION_PUSHTOTALK=9;
                permissionindex = 9
            Case CameraPermissions.OUTPUTS
                'PERMISSION_OUTPUTS=13;
                permissionindex = 13
            Case CameraPermissions.RECORDPREVIEW
                'PERMISSION_PLAYBACK=7;
                permissionindex = 7
            Case CameraPermissions.RECORDDOWNLOAD
                'PERMISSION_DATABASE=8;
                permissionindex = 8
            Case CameraPermissions.MANUALRECORDING
                'PERMISSION_MANUALRECORDING=17;
                permissionindex = 17
            Case CameraPermissions.PTZADVANCED
                'PERMISSION_PTZADV=22;
                permissionindex = 22
                ' A string too short to hold position 22 makes PTZADVANCED follow the PTZADMIN
                ' flag instead of being denied.
                If permissionindex >= permissionslength Then
                    permissionindex = 4
                End If
            ' Position 23 has no fallback, so any globalpermission of 23 characters or fewer
            ' denies CREATEBOOKMARKS.
            Case CameraPermissions.CREATEBOOKMARKS
                permissionresult = False
                permissionindex = 23
        End Select
        If permissionindex < permissionslength Then
            Return cMConvert.ToInteger(globalpermission.Substring(permissionindex, 1)) = 1
        Else
            Return permissionresult
        End If
    End Function

    ''' <summary>
    ''' Same lookup as the other overload, but on the rights string of a RESTRICTIONS row, whose
    ''' compact layout uses positions 0 to 11. Example with "1111000000" (10 characters):
    ''' PTZADVANCED at 10 is past the end and falls back to position 3, granting it; MANUALRECORDING
    ''' reads '0' and is denied; CREATEBOOKMARKS at 11 is past the end and denied.
    ''' </summary>
    Private Function getcamerapermissioncore(ByVal permission As CameraPermissions, ByVal permissions As String) As Boolean
        Dim permissionslength As Integer = permissions.Length
        Dim permissionindex As Integer
        Dim permissionresult As Boolean
        Select Case permission
            Case CameraPermissions.LIVEVIDEO
                'PERMISSION_LIVEVIDEO=0
                permissionindex = 0
            Case CameraPermissions.LIVEAUDIO
                'PERMISSION_LIVEAUDIO=1
                permissionindex = 1
            Case CameraPermissions.PTZBASE
                'PERMISSION_PTZBASIC=2
                permissionindex = 2
            Case CameraPermissions.PTZADMIN
                'PERMISSION_PTZADMIN=3
                permissionindex = 3
            Case CameraPermissions.EVENTS
                'PERMISSION_EVENTS=4
                permissionindex = 4
            Case CameraPermissions.PUSHTOTALK
                'PERMISSION_PUSHTOTALK=7
                permissionindex = 7
            Case CameraPermissions.OUTPUTS
                'PERMISSION_OUTPUTS=8
                permissionindex = 8
            Case CameraPermissions.RECORDPREVIEW
                'PERMISSION_PLAYBACK=5
                permissionindex = 5
            Case CameraPermissions.RECORDDOWNLOAD
                'PERMISSION_DATABASE=6
                permissionindex = 6
            Case CameraPermissions.MANUALRECORDING
                'PERMISSION_MANUALRECORDING=9
                permissionindex = 9
            Case CameraPermissions.PTZADVANCED
                'PERMISSION_PTZADV=10
                permissionindex = 10
                If permissionindex >= permissionslength Then
                    permissionindex = 3
                End If
            Case CameraPermissions.CREATEBOOKMARKS
                permissionresult = False
                permissionindex = 11
        End Select
        If permissionindex < permissionslength Then
            Return cMConvert.ToInteger(permissions.Substring(permissionindex, 1)) = 1
        Else
            Return permissionresult
        End If
    End Function

    ''' <summary>
    ''' An unknown server or a missing cluster entry denies. Rows are searched for the user's group
    ''' if there is one, otherwise for the user. If that owner has no rows on the server,
    ''' globalpermission decides; once any row exists, only a row for this device can grant, so an
    ''' unlisted device is denied. Only the first matching device row is read.
    ''' </summary>
    Public Function GetCameraPermission(ByVal cluster As Boolean, ByVal servercontext As Short, ByVal deviceid As Short, ByVal permission As CameraPermissions) As Boolean
        If servers(servercontext) Is Nothing Then
            Return False
        End If
        ' In cluster mode the restrictions come from clusterinfo, so its 1-based key has to exist
        ' before it is indexed below.
        If cluster AndAlso Not clusterinfo.ContainsKey(CShort(servercontext + 1)) Then
            Return False
        End If
        Dim searchstring As String
        Dim permissions() As cMServerDataSet.RESTRICTIONSRow
        Dim group As cMAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If group IsNot Nothing Then
            ' Group restrictions are searched under userid = group id + 1000000 with the group's
            ' internalid, e.g. group 7 becomes userid=1000007.
            searchstring = "userinternalid=" & cMConvert.ToString(group.internalid) & " AND userid=" & cMConvert.ToString(group.id + 1000000)
        Else
            searchstring = "userinternalid=" & cMConvert.ToString(globaluserinternalid) & " AND userid=" & cMConvert.ToString(globaluserid)
        End If
        If Not cluster Then
            permissions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
        Else
            permissions = CType(clusterinfo(CShort(servercontext + 1)).dataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
        End If
        ' UBound of -1 means Select returned an empty array, i.e. no restriction rows for this
        ' user or group at all.
        If UBound(permissions) = -1 Then
            Return getcamerapermissioncore(permission)
        Else
            ' The second query narrows the same owner's rows to this device; reaching here means
            ' rows exist, so absence now denies instead of falling back.
            searchstring = searchstring & " AND deviceid=" & cMConvert.ToString(deviceid)
            If Not cluster Then
                permissions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
            Else
                permissions = CType(clusterinfo(CShort(servercontext + 1)).dataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
            End If
            If UBound(permissions) = -1 Then
                Return False
            Else
                Return getcamerapermissioncore(permission, permissions(0).rights)
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the same two-step lookup as GetCameraPermission: 1 for an unknown server, a missing
    ''' cluster entry or an unlisted device; globalptzpriority when the owner has no rows; otherwise
    ''' the first device row's ptzpriority.
    ''' </summary>
    Public Function GetCameraPTZPriority(ByVal cluster As Boolean, ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If servers(servercontext) Is Nothing Then
            Return 1
        End If
        If cluster AndAlso Not clusterinfo.ContainsKey(CShort(servercontext + 1)) Then
            Return 1
        End If
        Dim searchstring As String
        Dim restrictions() As cMServerDataSet.RESTRICTIONSRow
        Dim group As cMAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If group IsNot Nothing Then
            searchstring = "userinternalid=" & cMConvert.ToString(group.internalid) & " AND userid=" & cMConvert.ToString(group.id + 1000000)
        Else
            searchstring = "userinternalid=" & cMConvert.ToString(globaluserinternalid) & " AND userid=" & cMConvert.ToString(globaluserid)
        End If
        If Not cluster Then
            restrictions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
        Else
            restrictions = CType(clusterinfo(CShort(servercontext + 1)).dataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
        End If
        If UBound(restrictions) = -1 Then
            Return globalptzpriority
        Else
            searchstring = searchstring & " AND deviceid=" & cMConvert.ToString(deviceid)
            If Not cluster Then
                restrictions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
            Else
                restrictions = CType(clusterinfo(CShort(servercontext + 1)).dataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
            End If
            If UBound(restrictions) = -1 Then
                Return 1
            Else
                Return restrictions(0).ptzpriority
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads only the server's own dataset, with no cluster mode. It returns 0 for an unknown
    ''' server, globalrecordlimit when the owner has no rows, -1 when rows exist but none for this
    ''' device, and otherwise the first device row's recordlimit.
    ''' </summary>
    Public Function GetCameraRecordLimit(ByVal servercontext As Short, ByVal deviceid As Short) As Integer
        If servers(servercontext) Is Nothing Then
            Return 0
        End If
        Dim searchstring As String
        Dim restrictions() As cMServerDataSet.RESTRICTIONSRow
        Dim group As cMAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If group IsNot Nothing Then
            searchstring = "userinternalid=" & cMConvert.ToString(group.internalid) & " AND userid=" & cMConvert.ToString(group.id + 1000000)
        Else
            searchstring = "userinternalid=" & cMConvert.ToString(globaluserinternalid) & " AND userid=" & cMConvert.ToString(globaluserid)
        End If
        restrictions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
        If UBound(restrictions) = -1 Then
            Return globalrecordlimit
        Else
            searchstring = searchstring & " AND deviceid=" & cMConvert.ToString(deviceid)
            restrictions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, ""), cMServerDataSet.RESTRICTIONSRow())
            If UBound(restrictions) = -1 Then
                Return -1
            Else
                Return restrictions(0).recordlimit
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a device filter for permissions that must all be held: "0" when nothing qualifies or
    ''' the data is unavailable, "ALL" when the owner has no rows and globalpermission grants every
    ''' required permission, otherwise the qualifying device ids joined by commas.
    ''' </summary>
    Public Function GetRestrictionString(ByVal cluster As Boolean, ByVal servercontext As Short, ByVal ParamArray requiredpermissions() As CameraPermissions) As String
        Dim searchstring As String
        Dim globalrights As Boolean
        Dim rights, result As String
        Dim serverid As Short = CShort(servercontext + 1)
        If servers(servercontext) Is Nothing Then
            Return "0"
        End If
        If cluster Then
            If Not clusterinfo.ContainsKey(serverid) Then
                Return "0"
            End If
        Else
            ' In non-cluster mode, while hasdataonce is False the answer is "0", not the "ALL"
            ' that an empty RESTRICTIONS table would otherwise produce.
            If Not servers(servercontext).hasdataonce Then
                Return "0"
            End If
        End If
        Dim group As cMAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If group IsNot Nothing Then
            searchstring = "userinternalid=" & cMConvert.ToString(group.internalid) & " AND userid=" & cMConvert.ToString(group.id + 1000000)
        Else
            searchstring = "userinternalid=" & cMConvert.ToString(globaluserinternalid) & " AND userid=" & cMConvert.ToString(globaluserid)
        End If
        Dim takenrestrictions() As cMServerDataSet.RESTRICTIONSRow
        If Not cluster Then
            ' Sorting on deviceid makes the returned id list ascending.
            takenrestrictions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, "deviceid"), cMServerDataSet.RESTRICTIONSRow())
        Else
            takenrestrictions = CType(clusterinfo(serverid).dataset.RESTRICTIONS.Select(searchstring, "deviceid"), cMServerDataSet.RESTRICTIONSRow())
        End If
        If UBound(takenrestrictions) = -1 Then
            'no camera-related restrictions, all are granted or denied based on globalpermission
            globalrights = True
            ' With no required permissions the loop does not run and globalrights stays True,
            ' giving "ALL" here or every listed device in the branch below.
            For i As Integer = 0 To UBound(requiredpermissions)
                If getcamerapermissioncore(requiredpermissions(i)) = False Then
                    globalrights = False
                    Exit For
                End If
            Next i
            Return CStr(IIf(globalrights, "ALL", "0"))
        Else
            result = String.Empty
            ' Example: rows for device 2 with rights "1000..." and device 5 with "0100...",
            ' requiring LIVEVIDEO and LIVEAUDIO: device 2 lacks position 1 and device 5 lacks
            ' position 0, so the result is "0"; requiring only LIVEVIDEO gives "2".
            For r As Integer = 0 To UBound(takenrestrictions)
                rights = takenrestrictions(r).rights
                globalrights = True
                For p As Integer = 0 To UBound(requiredpermissions)
                    If getcamerapermissioncore(requiredpermissions(p), rights) = False Then
                        globalrights = False
                        Exit For
                    End If
                Next p
                If globalrights Then
                    result = result & cMConvert.ToString(takenrestrictions(r).deviceid) & ","
                End If
            Next r
            If result = String.Empty Then
                Return "0"
            Else
                ' TrimEnd drops the trailing separator, turning "2,5," into "2,5".
                Return result.TrimEnd(",")
            End If
        End If
    End Function

    ''' <summary>
    ''' Dictionary form of GetRestrictionString: a single key 0 means no device is allowed, an empty
    ''' dictionary means all are allowed, and otherwise the keys are the allowed device ids. Values
    ''' are always Nothing; only the keys carry meaning.
    ''' </summary>
    Public Function GetRestrictionDictionary(ByVal cluster As Boolean, ByVal servercontext As Short, ByVal ParamArray requiredpermissions() As CameraPermissions) As Dictionary(Of Short, Object)
        Dim searchstring As String
        Dim globalrights As Boolean
        Dim rights As String
        Dim result As New Dictionary(Of Short, Object)
        Dim serverid As Short = CShort(servercontext + 1)
        If servers(servercontext) Is Nothing Then
            result.Add(0, Nothing)
            Return result
        End If
        If cluster Then
            If Not clusterinfo.ContainsKey(serverid) Then
                result.Add(0, Nothing)
                Return result
            End If
        Else
            If Not servers(servercontext).hasdataonce Then
                result.Add(0, Nothing)
                Return result
            End If
        End If
        Dim group As cMAdministratorDataSet.USERGROUPRow = GetMyGroupRow()
        If group IsNot Nothing Then
            searchstring = "userinternalid=" & cMConvert.ToString(group.internalid) & " AND userid=" & cMConvert.ToString(group.id + 1000000)
        Else
            searchstring = "userinternalid=" & cMConvert.ToString(globaluserinternalid) & " AND userid=" & cMConvert.ToString(globaluserid)
        End If
        Dim takenrestrictions() As cMServerDataSet.RESTRICTIONSRow
        If Not cluster Then
            takenrestrictions = CType(servers(servercontext).serverdataset.RESTRICTIONS.Select(searchstring, "deviceid"), cMServerDataSet.RESTRICTIONSRow())
        Else
            takenrestrictions = CType(clusterinfo(serverid).dataset.RESTRICTIONS.Select(searchstring, "deviceid"), cMServerDataSet.RESTRICTIONSRow())
        End If
        If UBound(takenrestrictions) = -1 Then
            'no camera-related restrictions, all are granted or denied based on globalpermission
            globalrights = True
            For i As Integer = 0 To UBound(requiredpermissions)
                If getcamerapermissioncore(requiredpermissions(i)) = False Then
                    globalrights = False
                    Exit For
                End If
            Next i
            ' Leaving the dictionary empty when every permission is granted is what signals all
            ' devices allowed.
            If Not globalrights Then
                result.Add(0, Nothing)
            End If
        Else
            For r As Integer = 0 To UBound(takenrestrictions)
                rights = takenrestrictions(r).rights
                globalrights = True
                For p As Integer = 0 To UBound(requiredpermissions)
                    If getcamerapermissioncore(requiredpermissions(p), rights) = False Then
                        globalrights = False
                        Exit For
                    End If
                Next p
                If globalrights Then
                    ' Dictionary.Add throws on a repeated key, so each deviceid may appear in at
                    ' most one of the selected rows.
                    result.Add(CShort(takenrestrictions(r).deviceid), Nothing)
                End If
            Next r
            ' Adding key 0 when no device qualified stops an empty result from reading as all
            ' allowed.
            If result.Count = 0 Then
                result.Add(0, Nothing)
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Resolves the current user's group row. It returns Nothing when the user row is missing, the
    ''' resolved group id is 0, or no USERGROUP row has that id; the restriction lookups then search
    ''' by the user's own ids instead.
    ''' </summary>
    Public Function GetMyGroupRow() As cMAdministratorDataSet.USERGROUPRow
        Dim groupid As Integer
        Dim groups() As cMAdministratorDataSet.USERGROUPRow
        Dim users() As cMAdministratorDataSet.USERSRow = CType(madministratordataset.USERS.Select("id=" & cMConvert.ToString(globaluserid)), cMAdministratorDataSet.USERSRow())
        If UBound(users) = -1 Then
            Return Nothing
        End If
        ' Any dynamicgroupids value other than the literal "EMPTY" switches to
        ' globaldynamicgroupid and ignores the stored groupid.
        If users(0).dynamicgroupids <> "EMPTY" Then
            groupid = globaldynamicgroupid
        Else
            groupid = users(0).groupid
        End If
        If groupid = 0 Then
            Return Nothing
        End If
        groups = CType(madministratordataset.USERGROUP.Select("id=" & cMConvert.ToString(groupid)), cMAdministratorDataSet.USERGROUPRow())
        If UBound(groups) > -1 Then
            Return groups(0)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' On any platform other than Windows CE it shows a critical message and returns; otherwise it
    ''' runs fObserver as the main form until that form closes.
    ''' </summary>
    Public Sub Main()
        If System.Environment.OSVersion.Platform <> PlatformID.WinCE Then
            MsgBox("This application must be run on a Windows Mobile platform.", MsgBoxStyle.Critical, "NORTEVIO")
        Else
            Application.Run(New fObserver)
        End If
    End Sub

    ''' <summary>
    ''' Needs no dataset lookup, so it also labels devices on servers not loaded. Example: context 0
    ''' and device 3 give the "commons" text, "1 ", the "commond" text and "3".
    ''' </summary>
    Public Function GetDeviceTextVerySimple(ByVal servercontext As Short, ByVal deviceid As Short) As String
        Return GetText("commons") & CStr(servercontext + 1) & " " & GetText("commond") & deviceid
    End Function

    ''' <summary>
    ''' Example: device 3 with no DEVICES row on a server named "Lab" gives "3  (Lab)", with a
    ''' double space because the device name is empty.
    ''' </summary>
    Public Function GetDeviceTextSimple(ByVal servercontext As Short, ByVal deviceid As Short) As String
        If servers(servercontext) Is Nothing Then
            Return String.Empty
        End If
        Dim servername As String = servers(servercontext).name
        Dim devicename As String
        Dim devices() As cMServerDataSet.DEVICESRow
        devices = CType(servers(servercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid)), cMServerDataSet.DEVICESRow())
        If UBound(devices) > -1 Then
            devicename = devices(0).name
        Else
            devicename = String.Empty
        End If
        Return deviceid & " " & devicename & " (" & servername & ")"
    End Function

    ''' <summary>
    ''' Works even for a missing server, leaving both names blank; + binds tighter than &amp;, so
    ''' servercontext + 1 is added before joining, and context 0 prints 1. The device name in
    ''' brackets is appended only when a row was found.
    ''' </summary>
    Public Function GetDeviceTextExtended(ByVal servercontext As Short, ByVal deviceid As Short) As String
        Dim servername As String = String.Empty
        Dim devicename As String = String.Empty
        If servers(servercontext) IsNot Nothing Then
            servername = servers(servercontext).name
            Dim devices() As cMServerDataSet.DEVICESRow
            devices = CType(servers(servercontext).serverdataset.DEVICES.Select("id=" & cMConvert.ToString(deviceid)), cMServerDataSet.DEVICESRow())
            If UBound(devices) > -1 Then
                devicename = devices(0).name
            End If
        End If
        Dim result As String = GetText("commonserver") & " " & servercontext + 1 & " (" & servername & ")   " & GetText("commondevice") & " " & deviceid
        If devicename <> String.Empty Then
            result = result & " (" & devicename & ")"
        End If
        Return result
    End Function

    ''' <summary>
    ''' Pure formatting of the two numbers between localized labels, with no lookup.
    ''' </summary>
    Public Function GetExternalTextExtended(ByVal objectid As Integer, ByVal elementid As Integer) As String
        Return GetText("commonobject") & " " & objectid & "   " & GetText("commonelement") & " " & elementid
    End Function

    ''' <summary>
    ''' The same precedence applies as in GetDeviceTextExtended: servercontext + 1 is computed
    ''' numerically, so context 4 prints 5.
    ''' </summary>
    Public Function GetTimeTextExtended(ByVal servercontext As Short, ByVal timeid As Integer) As String
        Return GetText("commons") & servercontext + 1 & " " & GetText("commontimesource") & " " & timeid
    End Function

    ''' <summary>
    ''' Maps a device event source to a display name. A Case with To matches every value numerically
    ''' between its bounds, so the DeviceSource members inside each range must stay contiguous.
    ''' Unmatched sources give an empty string.
    ''' </summary>
    Public Function GetDeviceSourceText(ByVal servercontext As Short, ByVal deviceid As Short, ByVal devicesourceid As DeviceSource) As String
        Dim devicesources As cMAdministratorDataSet.DEVICEEVENTSOURCESRow()
        Dim nonbasic As cMServerDataSet.DYNAMICEVENTRow()
        Dim name As String
        Dim inputid As Integer
        Select Case devicesourceid
            Case DeviceSource.BASICMOTION
                name = GetText("commonmotiondetection")
            Case DeviceSource.BASICLOSS
                name = GetText("commondeviceloss")
            Case DeviceSource.BASICINPUT1 To DeviceSource.BASICINPUT4, DeviceSource.ONVIFINPUT1 To DeviceSource.ONVIFINPUT8
                inputid = cDeviceSourceHelp.GetInputForSource(devicesourceid)
                name = GetText("commoninput") & " " & inputid
            Case DeviceSource.BASICLICENSE1 To DeviceSource.BASICLICENSE5
                ' The resource key suffix is the 1-based offset within the range, e.g.
                ' BASICLICENSE1 + 2 reads "commonlicenseplate3"; analytics sources work the same
                ' way up to 12.
                name = GetText("commonlicenseplate" & cMConvert.ToString(devicesourceid - DeviceSource.BASICLICENSE1 + 1))
            Case DeviceSource.BASICANALYTICS1 To DeviceSource.BASICANALYTICS12
                name = GetText("commonanalytics" & cMConvert.ToString(devicesourceid - DeviceSource.BASICANALYTICS1 + 1))
            Case DeviceSource.ONVIFOUTPUT1 To DeviceSource.ONVIFOUTPUT50
                ' The offset 1 to 50 within the output range is used as the id in
                ' DEVICEEVENTSOURCES; a missing row gives an empty name.
                devicesources = CType(madministratordataset.DEVICEEVENTSOURCES.Select("id=" & cMConvert.ToString(devicesourceid - DeviceSource.ONVIFOUTPUT1 + 1)), cMAdministratorDataSet.DEVICEEVENTSOURCESRow())
                If UBound(devicesources) > -1 Then
                    name = devicesources(0).description
                Else
                    name = String.Empty
                End If
            Case DeviceSource.EXTERNALPRIMITIVE
                name = GetText("commonspecial1")
            Case DeviceSource.COMMANDER
                name = GetText("commonserver1")
            Case DeviceSource.ONVIF1 To DeviceSource.ONVIF20
                ' Starts with a generic label such as "Onvif 4" and replaces it with the
                ' DYNAMICEVENT name for this device and source number when one exists.
                ' servercontext > -1 keeps the servers index valid, and a deviceid of 0 or less
                ' skips the lookup and keeps the generic label.
                name = "Onvif " & cMConvert.ToString(devicesourceid - DeviceSource.ONVIF1 + 1)
                If servercontext > -1 And deviceid > 0 Then
                    If servers(servercontext) IsNot Nothing Then
                        nonbasic = CType(servers(servercontext).serverdataset.DYNAMICEVENT.Select("deviceid=" & cMConvert.ToString(deviceid) & " AND " & _
                                                                   "sourceid=" & cMConvert.ToString(devicesourceid - DeviceSource.ONVIF1 + 1)), cMServerDataSet.DYNAMICEVENTRow())
                        If UBound(nonbasic) > -1 Then
                            name = nonbasic(0).name
                        End If
                    End If
                End If
            Case Else
                name = String.Empty
        End Select
        Return name
    End Function

End Module
