' Part of the server stand-in: the recording statistics and events computed from recordings.txt,
' the media samples it sends and the G.711 mu-law encoder of its tones.
Imports mobserver

Public Module mRecordings

    Private Function fields(ByVal line As String) As String()
        Return line.Split(New Char() {" "c}, 6, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' Day rows, oldest first, of the days within the record limit (days back, 0 = all): for each
    ''' hour bits 0-29 mark the recorded two-minute slots and bit 30 an event in that hour.
    ''' </summary>
    Public Function Statistics(ByVal lines() As String, ByVal deviceid As Short, ByVal today As Date, ByVal limit As Integer) As String
        Dim days As New SortedDictionary(Of Date, UInteger())
        For Each line As String In lines
            Dim f() As String = fields(line)
            If f.Length < 5 OrElse f(1) <> CStr(deviceid) OrElse (limit > 0 AndAlso CInt(f(2)) >= limit) Then Continue For
            Dim day As Date = today.AddDays(-CInt(f(2)))
            If Not days.ContainsKey(day) Then days(day) = New UInteger(23) {}
            Dim masks() As UInteger = days(day)
            Dim start As Date = day + TimeSpan.Parse(f(3))
            If f(0) = "event" Then
                masks(start.Hour) = masks(start.Hour) Or mMain.EVENTBITMASK
            ElseIf f(0) = "period" Then
                Dim finish As Date = start.AddMinutes(CInt(f(4)))
                For slot As Integer = 0 To 719
                    Dim slotstart As Date = day.AddMinutes(slot * 2)
                    If slotstart < finish And slotstart.AddMinutes(2) > start Then masks(slot \ 30) = masks(slot \ 30) Or (1UI << (slot Mod 30))
                Next
            End If
        Next
        Dim rows As New List(Of String)
        rows.Add(CStr(days.Count))
        For Each day As KeyValuePair(Of Date, UInteger()) In days
            Dim row As New List(Of String)
            row.Add(CStr((day.Key.Year << 16) Or (day.Key.Month << 8) Or day.Key.Day))
            row.Add(CStr(deviceid))
            For Each mask As UInteger In day.Value
                row.Add(CStr(mask))
            Next
            rows.Add(AJoin(0, row.ToArray))
        Next
        Return AJoin(1, rows.ToArray)
    End Function

    ''' <summary>
    ''' The events of the device between first and last (local DateTime ticks), each with its event
    ''' source id (server, device, source) and UTC file time.
    ''' </summary>
    Public Function Events(ByVal lines() As String, ByVal serverid As Integer, ByVal deviceid As Short, ByVal first As Long, ByVal last As Long) As String
        Dim rows As New List(Of String)
        rows.Add(String.Empty)
        For Each line As String In lines
            Dim f() As String = fields(line)
            If f.Length < 6 OrElse f(0) <> "event" OrElse f(1) <> CStr(deviceid) Then Continue For
            Dim time As Date = Date.Today.AddDays(-CInt(f(2))) + TimeSpan.Parse(f(3))
            If time.Ticks < first Or time.Ticks >= last Then Continue For
            Dim sourceid As Integer = (serverid - 1) * 999 * 256 + (deviceid - 1) * 256 + CInt(f(4))
            rows.Add(AJoin(0, "0", "0", CStr(sourceid), CStr(time.ToFileTimeUtc), f(5)))
        Next
        rows(0) = CStr(rows.Count - 1)
        Return AJoin(1, rows.ToArray)
    End Function

    ''' <summary>
    ''' One sample: the 28-byte header, then the data; encrypted when a session key is given.
    ''' </summary>
    Public Function Sample(ByVal data() As Byte, ByVal mediatype As Byte, ByVal subtype As Byte, ByVal deviceid As Short, ByVal time As Date, ByVal relative As Long, ByVal key() As Byte) As Byte()
        Dim size As Integer = cSample.HEADERSIZE + data.Length
        Dim plain(size - 1) As Byte
        plain(0) = &HCC
        plain(1) = &HCC
        plain(2) = subtype
        plain(3) = mediatype
        Buffer.BlockCopy(BitConverter.GetBytes(deviceid), 0, plain, 4, 2)
        Buffer.BlockCopy(BitConverter.GetBytes(time.ToFileTimeUtc), 0, plain, 6, 8)
        Buffer.BlockCopy(BitConverter.GetBytes(size), 0, plain, 14, 4)
        Buffer.BlockCopy(BitConverter.GetBytes(relative), 0, plain, 18, 8)
        Buffer.BlockCopy(data, 0, plain, cSample.HEADERSIZE, data.Length)
        If key Is Nothing Then Return plain
        Dim encryptsize As Integer
        Return New cCrypt(key).EncryptSampleData(plain, size, encryptsize)
    End Function

    Public Function MuLaw(ByVal sample As Short) As Byte
        Dim value As Integer = sample
        Dim sign As Integer = 0
        If value < 0 Then
            value = -value
            sign = &H80
        End If
        value = Math.Min(value, 32635) + &H84
        Dim segment As Integer = 7
        While segment > 0 AndAlso (value And (&H80 << segment)) = 0
            segment -= 1
        End While
        Return CByte((Not (sign Or (segment << 4) Or ((value >> (segment + 3)) And &HF))) And &HFF)
    End Function

End Module
