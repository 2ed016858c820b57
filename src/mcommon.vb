''' <summary>
''' Shared limits and helpers used across the client. Packed event-source ids are split into device,
''' external or time parts by numeric range. Digit-only parsers guard numeric text. DeviceSource
''' names per-device event slots, and cDeviceSourceHelp maps input slots to input numbers. cVersion
''' orders three-part versions through one packed integer.
''' </summary>
Public Module mCommon

    ' Resource Database Minor
    Public Const MAXSERVERS1 As Int32 = 999
    Public Const MAXSERVERS2 As Int32 = 9999
    Public Const MAXDEVICESPERSERVERBASE As Int32 = 999
    Public Const MAXDEVICESPERSERVERREALA As Int32 = 200
    Public Const MAXDEVICESPERSERVERREALB As Int32 = 128
    Public Const MAXDEVICESPERSERVERMAGIC1 As Int32 = 328
    Public Const MAXDEVICESOURCES As Int32 = 256 ' Must be 256 (224 actual + real time inputs and motion/loss)
    Public Const MAXDEVICESYSTEMSOURCES As Int32 = 50
    Public Const MAXDEVICECUSTOMSOURCES As Int32 = 50
    Public Const MAXOBJECTS As Int32 = 10000
    Public Const MAXELEMENTS As Int32 = 99
    Public Const MAXTIMESOURCESPERSERVER As Int32 = 250

    ' Resource DatabaseImporting
    Private Const EXTERNALEVENTOFFSET As Int32 = 1000000000 '1 billion
    Private Const TIMEEVENTOFFSET As Int32 = 1100000000 ' 1 billion + 100 millions

#Region "Resource Database Logic General"

    ''' <summary>
    ''' The three range tests do not overlap, and zero or negative ids match none of them.
    ''' </summary>
    Public Function IsEventSourceDevice(ByVal eventsourceid As Int32) As Boolean
        Return ((eventsourceid > 0) And (eventsourceid <= EXTERNALEVENTOFFSET))
    End Function

    Public Function IsEventSourceExternal(ByVal eventsourceid As Int32) As Boolean
        Return ((eventsourceid > EXTERNALEVENTOFFSET) And (eventsourceid <= TIMEEVENTOFFSET))
    End Function

    Public Function IsEventSourceTime(ByVal eventsourceid As Int32) As Boolean
        Return ((eventsourceid > TIMEEVENTOFFSET))
    End Function

    ''' <summary>
    ''' Below 260000000 the layout is (server-1)*999*256 + (device-1)*256 + source. For example,
    ''' 256259 gives server 2, device 3, source 3 (BASICINPUT1). Above it, the offset is removed,
    ''' 128 devices fit per server and server ids start at 1000. For example, 260034049 gives server
    ''' 1001, device 6, source 1. Int of the quotient acts as integer division for positive ids.
    ''' </summary>
    Public Sub ParseDeviceEventSource(ByVal eventsourceid As Int32, ByRef serverid As Int16, ByRef deviceid As Int16, ByRef devicesourceid As DeviceSource)
        Dim sourceinserver As Int32
        Dim serverindex As Int32
        Dim deviceindex As Int32
        Dim sourceindex As Int32
        If eventsourceid < 260000000 Then
            serverindex = CInt(Int(eventsourceid / (256 * MAXSERVERS1)))
            sourceinserver = eventsourceid - (serverindex * MAXSERVERS1 * 256)
            deviceindex = Int((sourceinserver) / 256)
            sourceindex = sourceinserver - (deviceindex * 256)
            serverid = CShort(serverindex + 1)
            deviceid = CShort(deviceindex + 1)
            devicesourceid = CType(sourceindex, DeviceSource)
        Else
            eventsourceid = eventsourceid - 260000000
            serverindex = CInt(Int(eventsourceid / (256 * MAXDEVICESPERSERVERREALB)))
            sourceinserver = eventsourceid - (serverindex * MAXDEVICESPERSERVERREALB * 256)
            deviceindex = Int((sourceinserver) / 256)
            sourceindex = sourceinserver - (deviceindex * 256)
            serverid = CShort(serverindex + 1000)
            deviceid = CShort(deviceindex + 1)
            devicesourceid = CType(sourceindex, DeviceSource)
        End If
    End Sub

    ''' <summary>
    ''' The part above the offset is object*100 + element. For example, 1000012345 gives object 123,
    ''' element 45.
    ''' </summary>
    Public Sub ParseExternalEventSource(ByVal eventsourceid As Int32, ByRef objectid As Int32, ByRef elementid As Int32)
        Dim externalid As Int32
        externalid = eventsourceid - EXTERNALEVENTOFFSET
        objectid = CInt(Int(externalid / 100))
        elementid = externalid - (objectid * 100)
    End Sub

    ''' <summary>
    ''' Time ids are 1-based, with 250 per server. Subtracting 1 before dividing keeps id 250 on
    ''' server 1 and moves 251 to server 2 as time id 1.
    ''' </summary>
    Public Sub ParseTimeEventSource(ByVal eventsourceid As Int32, ByRef serverid As Int16, ByRef timeid As Int32)
        Dim timesourceid As Int32
        Dim serverindex As Int32
        timesourceid = eventsourceid - TIMEEVENTOFFSET
        serverindex = CInt(Int((timesourceid - 1) / MAXTIMESOURCESPERSERVER))
        serverid = CShort(serverindex + 1)
        timeid = timesourceid - (serverindex * MAXTIMESOURCESPERSERVER)
    End Sub

#End Region

#Region "Conversion"
    ''' <summary>
    ''' Rejects text longer than 10 characters, empty or non-numeric text, and any non-digit such as
    ''' a sign, space or decimal point. It then rejects values above Int32.MaxValue, such as
    ''' "2147483648". result is changed only on success.
    ''' </summary>
    Public Function ParseValue(ByVal value As String, ByRef result As Int32) As Boolean
        Dim index As Int32
        Dim checkbyte As Char
        Dim checklng As Long
        If value.Length > 10 Then Return False
        If Not IsNumeric(value) Then Return False
        For index = 0 To value.Length - 1
            checkbyte = value.Chars(index)
            If Not Char.IsDigit(checkbyte) Then
                Return False
            End If
        Next index
        checklng = CLng(cMConvert.ToLong(value))
        If checklng > Int32.MaxValue Then
            Return False
        End If
        result = CInt(checklng)
        Return True
    End Function

    ''' <summary>
    ''' Same checks for Short, with 5 characters at most and 32767 as the limit, so "40000" fails.
    ''' </summary>
    Public Function ParseValue(ByVal value As String, ByRef result As Short) As Boolean
        Dim index As Int32
        Dim checkbyte As Char
        Dim checkint As Int32
        If value.Length > 5 Then Return False
        If Not IsNumeric(value) Then Return False
        For index = 0 To value.Length - 1
            checkbyte = value.Chars(index)
            If Not Char.IsDigit(checkbyte) Then
                Return False
            End If
        Next index
        checkint = CInt(cMConvert.ToInteger(value))
        If checkint > Int16.MaxValue Then
            Return False
        End If
        result = CShort(checkint)
        Return True
    End Function
#End Region

#Region "Device Sources Helper"
    Public Class cDeviceSourceHelp

        ''' <summary>
        ''' Basic inputs sit in two blocks: 3 to 6 (inputs 1 to 4) and 12 to 19 (inputs 5 to 12).
        ''' </summary>
        Public Shared Function IsBasicInput(ByVal devicesourceid As DeviceSource) As Boolean
            Return ((devicesourceid >= DeviceSource.BASICINPUT1) And (devicesourceid <= DeviceSource.BASICINPUT4)) Or ((devicesourceid >= DeviceSource.BASICINPUT5) And (devicesourceid <= DeviceSource.BASICINPUT12))
        End Function

        ''' <summary>
        ''' Slots up to BASICINPUT4 subtract 2, so slot 3 gives input 1. Later slots subtract 7, so
        ''' BASICINPUT5 (12) gives input 5 and BASICINPUT12 (19) gives input 12.
        ''' </summary>
        Public Shared Function GetInputForSource(ByVal devicesourceid As DeviceSource) As Int32
            If devicesourceid <= DeviceSource.BASICINPUT4 Then Return devicesourceid - DeviceSource.BASICLOSS
            Return devicesourceid - DeviceSource.LPRUNREGISTERED
        End Function

        ''' <summary>
        ''' Inverse of GetInputForSource: inputs 1 to 4 add 2, and higher inputs add 7, so input 5
        ''' maps to 12.
        ''' </summary>
        Public Shared Function GetSourceForInput(ByVal input As Int32) As DeviceSource
            If input <= 4 Then Return input + DeviceSource.BASICLOSS
            Return input + DeviceSource.LPRUNREGISTERED
        End Function

    End Class
#End Region

#Region "Enums"
    ''' <summary>
    ''' Several names share values: LPR names with BASICLICENSE, BASICINPUT5 to 12 with ONVIFINPUT,
    ''' analytics with BASICANALYTICS, custom slots with ONVIFOUTPUT, and 111 to 130 with ONVIF1 to
    ''' 20. ToString on a shared value may return either name, so compare values rather than text.
    ''' </summary>
    Public Enum DeviceSource As Int32
        BASICMOTION = 1
        BASICLOSS = 2
        BASICINPUT1 = 3
        BASICINPUT2 = 4
        BASICINPUT3 = 5
        BASICINPUT4 = 6
        LPRUNREGISTERED = 7
        LPRWHITELISTED = 8
        LPRBLACKLISTED = 9
        LPRUSER1 = 10
        LPRUSER2 = 11
        BASICINPUT5 = 12
        BASICINPUT6 = 13
        BASICINPUT7 = 14
        BASICINPUT8 = 15
        BASICINPUT9 = 16
        BASICINPUT10 = 17
        BASICINPUT11 = 18
        BASICINPUT12 = 19
        ANALYTICSINTRUSION = 20
        ANALYTICSTRIPWIRE = 21
        ANALYTICSFENCE = 22
        ANALYTICSUNATTENDEDOBJECT = 23
        ANALYTICSREMOVEDOBJECT = 24
        ANALYTICSSTOPPEDVEHICLE = 25
        ANALYTICSLOITERING = 26
        ANALYTICSCAMERASHIFT = 27
        ANALYTICSVIDEOLOSS = 28
        ANALYTICSPTZTRACKING = 29
        ANALYTICSBADSIGNAL = 30
        ANALYTICSFACEDETECTION = 31
        SERVERMOTION = 40
        CUSTOMFIRST = 51
        CUSTOMLAST = 100
        SPECIALMANUALRECORDING = 110
        ONVIFFIRST = 111
        ONVIFLAST = 130
        BASICLICENSE1 = 7
        BASICLICENSE2 = 8
        BASICLICENSE3 = 9
        BASICLICENSE4 = 10
        BASICLICENSE5 = 11
        ONVIFINPUT1 = 12
        ONVIFINPUT2 = 13
        ONVIFINPUT3 = 14
        ONVIFINPUT4 = 15
        ONVIFINPUT5 = 16
        ONVIFINPUT6 = 17
        ONVIFINPUT7 = 18
        ONVIFINPUT8 = 19
        BASICANALYTICS1 = 20
        BASICANALYTICS2 = 21
        BASICANALYTICS3 = 22
        BASICANALYTICS4 = 23
        BASICANALYTICS5 = 24
        BASICANALYTICS6 = 25
        BASICANALYTICS7 = 26
        BASICANALYTICS8 = 27
        BASICANALYTICS9 = 28
        BASICANALYTICS10 = 29
        BASICANALYTICS11 = 30
        BASICANALYTICS12 = 31
        COMMANDER = SERVERMOTION
        ONVIFOUTPUT1 = 51
        ONVIFOUTPUT2 = 52
        ONVIFOUTPUT3 = 53
        ONVIFOUTPUT4 = 54
        ONVIFOUTPUT5 = 55
        ONVIFOUTPUT6 = 56
        ONVIFOUTPUT7 = 57
        ONVIFOUTPUT8 = 58
        ONVIFOUTPUT9 = 59
        ONVIFOUTPUT10 = 60
        ONVIFOUTPUT11 = 61
        ONVIFOUTPUT12 = 62
        ONVIFOUTPUT13 = 63
        ONVIFOUTPUT14 = 64
        ONVIFOUTPUT15 = 65
        ONVIFOUTPUT16 = 66
        ONVIFOUTPUT17 = 67
        ONVIFOUTPUT18 = 68
        ONVIFOUTPUT19 = 69
        ONVIFOUTPUT20 = 70
        ONVIFOUTPUT21 = 71
        ONVIFOUTPUT22 = 72
        ONVIFOUTPUT23 = 73
        ONVIFOUTPUT24 = 74
        ONVIFOUTPUT25 = 75
        ONVIFOUTPUT26 = 76
        ONVIFOUTPUT27 = 77
        ONVIFOUTPUT28 = 78
        ONVIFOUTPUT29 = 79
        ONVIFOUTPUT30 = 80
        ONVIFOUTPUT31 = 81
        ONVIFOUTPUT32 = 82
        ONVIFOUTPUT33 = 83
        ONVIFOUTPUT34 = 84
        ONVIFOUTPUT35 = 85
        ONVIFOUTPUT36 = 86
        ONVIFOUTPUT37 = 87
        ONVIFOUTPUT38 = 88
        ONVIFOUTPUT39 = 89
        ONVIFOUTPUT40 = 90
        ONVIFOUTPUT41 = 91
        ONVIFOUTPUT42 = 92
        ONVIFOUTPUT43 = 93
        ONVIFOUTPUT44 = 94
        ONVIFOUTPUT45 = 95
        ONVIFOUTPUT46 = 96
        ONVIFOUTPUT47 = 97
        ONVIFOUTPUT48 = 98
        ONVIFOUTPUT49 = 99
        ONVIFOUTPUT50 = 100
        EXTERNALPRIMITIVE = SPECIALMANUALRECORDING
        ONVIF1 = 111
        ONVIF2 = 112
        ONVIF3 = 113
        ONVIF4 = 114
        ONVIF5 = 115
        ONVIF6 = 116
        ONVIF7 = 117
        ONVIF8 = 118
        ONVIF9 = 119
        ONVIF10 = 120
        ONVIF11 = 121
        ONVIF12 = 122
        ONVIF13 = 123
        ONVIF14 = 124
        ONVIF15 = 125
        ONVIF16 = 126
        ONVIF17 = 127
        ONVIF18 = 128
        ONVIF19 = 129
        ONVIF20 = 130
    End Enum
#End Region

#Region "Version Support Class"
    ''' <summary>
    ''' Orders versions by major*1000000 + minor*1000 + modification. For example, 3.12.5 becomes
    ''' 3012005. Ordering holds only while minor and modification stay at 999 or below, which
    ''' FromString enforces and the constructor does not.
    ''' </summary>
    Public Class cVersion
        Implements IComparable

        Private versionmajor, versionminor, versionmodification, versionnumber As Int32

        Public Sub New(ByVal major As Int32, ByVal minor As Int32, ByVal modification As Int32)
            versionmajor = major
            versionminor = minor
            versionmodification = modification
            getversionnumbercore()
        End Sub

        ''' <summary>
        ''' Nothing sorts below any version. A non-cVersion argument fails in CType.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Int32 Implements IComparable.CompareTo
            Dim compare As cVersion
            If obj Is Nothing Then Return 1
            compare = CType(obj, cVersion)
            If versionnumber < compare.versionnumber Then Return -1
            If versionnumber > compare.versionnumber Then Return 1
            Return 0
        End Function

        ''' <summary>
        ''' Requires exactly three dot-separated digit parts. Major must be 3 to 999, and minor and
        ''' modification at most 999. For example, "3.1" and "2.0.0" both give Nothing.
        ''' </summary>
        Public Shared Function FromString(ByVal versionstring As String) As cVersion
            Dim buildarray() As String = versionstring.Split(New Char() {"."c})
            Dim vmajor As Short
            Dim vminor As Short
            Dim vmodification As Short
            If UBound(buildarray) <> 2 Then Return Nothing
            If Not ParseValue(buildarray(0), vmajor) Then Return Nothing
            If Not ParseValue(buildarray(1), vminor) Then Return Nothing
            If Not ParseValue(buildarray(2), vmodification) Then Return Nothing
            If vmajor < 3 Then Return Nothing
            If vmajor > MAXSERVERS1 Then Return Nothing
            If vminor > MAXSERVERS1 Then Return Nothing
            If vmodification > MAXSERVERS1 Then Return Nothing
            Return New cVersion(vmajor, vminor, vmodification)
        End Function

        Public Function GetNumber() As Int32
            Return versionnumber
        End Function

        ''' <summary>
        ''' Parts are not zero-padded, so the result reads as "3.12.5".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return cMConvert.ToString(versionmajor) + "." + cMConvert.ToString(versionminor) + "." + cMConvert.ToString(versionmodification)
        End Function

        Private Sub getversionnumbercore()
            versionnumber = 1000000 * versionmajor + 1000 * versionminor + versionmodification
        End Sub

    End Class
#End Region

#Region "Multimedia Waveplayer"

    ''' <summary>
    ''' Windows waveOut callback message ids for device opened, device closed and buffer done.
    ''' </summary>
    Public Const MM_WOM_OPEN As Int32 = &H3BB
    Public Const MM_WOM_CLOSE As Int32 = &H3BC
    Public Const MM_WOM_DONE As Int32 = &H3BD

#End Region

End Module
