Public Class cSample

    Public Const HEADERSIZE As Integer = 28
    Public Const CRYPTSIZE As Integer = 8
    Public Const MAXSIZE As Integer = 20 * 1024 * 1024

    Public Shared ZEROHEADER() As Byte = New Byte(HEADERSIZE - 1) {}

    Public isencrypted As Boolean
    Public mediatype As Short
    Public mediasubtype As Short
    Public deviceid As Short
    Public absolutetimestamp As Long
    Public size As Integer
    Public relativetimestamp As Long
    Public flags As Short

    Public specialdatasize As Integer
    Public specialvideokeyframe As Boolean
    Public specialignoreframerate As Boolean
    Public specialiszero As Boolean

    Public eventsourceidlist As List(Of Integer)
    Public eventrecorderidlist As List(Of Long)
    Public eventdatalist As List(Of String)

    Public samplebuffer() As Byte

    'faster check for zero header bytes when reading data from network
    Public Shared Function IsZeroHeader(ByVal header() As Byte) As Boolean
        Return BitConverter.ToInt16(header, 0) = 0
    End Function

    ' copy data from one sample and into a new sample.  
    Public Shared Function FromSample(ByVal sample As cSample) As cSample
        Dim dest As New cSample

        dest.isencrypted = sample.isencrypted
        dest.mediatype = sample.mediatype
        dest.mediasubtype = sample.mediasubtype
        dest.deviceid = sample.deviceid
        dest.absolutetimestamp = sample.absolutetimestamp
        dest.size = sample.size
        dest.relativetimestamp = sample.relativetimestamp
        dest.flags = sample.flags

        dest.specialdatasize = sample.specialdatasize
        dest.specialvideokeyframe = sample.specialvideokeyframe
        dest.specialignoreframerate = sample.specialignoreframerate
        dest.specialiszero = sample.specialiszero

        Return dest
    End Function


    ' Create a new sample based on the header. Then allocate memory for the sample buffer if requested.
    Public Shared Function FromHeader(ByVal header() As Byte, ByVal allocatememory As Boolean) As cSample
        Dim isencrypted As Boolean
        Dim flags As Short
        Dim deviceid As Short
        Dim absolutetimestamp As Long
        Dim size As Integer
        Dim relativetimestamp As Long
        Dim mediasubtype As Short
        Dim mediatype As MediaTypeEnum

        Dim marker As Byte

        ' conversion process from raw byte array into the relevent properties of the sample object
        marker = header(0)
        deviceid = BitConverter.ToInt16(header, 4)
        absolutetimestamp = BitConverter.ToInt64(header, 6)
        size = BitConverter.ToInt32(header, 14)
        relativetimestamp = BitConverter.ToInt64(header, 18)
        flags = BitConverter.ToInt16(header, 26)

        ' Abort under the follow conditions:
        ' 1. The message marker is not correct
        ' 2. The decrypted flag is not true or false
        ' 3. Media type is not just "image" or "metadata"
        ' 4. Data size is out of bounds
        ' 5. Absolute timestamp or relative timestamp are out of bounds

        If marker <> &HCC Then Return Nothing

        If header(1) = &HCC Then
            isencrypted = False
        ElseIf header(1) = &HCD Then
            isencrypted = True
        Else
            Return Nothing
        End If

        mediatype = header(3)
        mediasubtype = header(2)
        If mediatype < 0 Or mediatype > 1 Then Return Nothing


        If size <= HEADERSIZE Or size > MAXSIZE Then Return Nothing
        If absolutetimestamp <= 0 Or relativetimestamp < 0 Then Return Nothing

        ' create a new sample with the known properties

        Dim sample As New cSample
        sample.isencrypted = isencrypted
        sample.mediatype = mediatype
        sample.mediasubtype = mediasubtype
        sample.deviceid = deviceid
        sample.absolutetimestamp = absolutetimestamp
        sample.size = size
        sample.relativetimestamp = relativetimestamp
        sample.flags = flags

        ' calculate the special data size
        If Not sample.isencrypted Then
            sample.specialdatasize = sample.size
        Else
            sample.specialdatasize = HEADERSIZE + alignvalue(sample.size - HEADERSIZE + CRYPTSIZE, 16)
        End If

        ' if allocate memory is specified, then allocate memory and copy header
        If allocatememory Then
            ReDim sample.samplebuffer(sample.specialdatasize - 1)
            System.Buffer.BlockCopy(header, 0, sample.samplebuffer, 0, HEADERSIZE)
        End If

        Return sample
    End Function

    ' allocate a zero header sample and return the sample
    Public Shared Function Zero() As cSample
        Dim sample As New cSample

        sample.specialiszero = True
        ReDim sample.samplebuffer(HEADERSIZE - 1)

        Return sample
    End Function

    Private Shared Function alignvalue(ByVal source As Integer, ByVal block As Integer) As Integer
        Dim m As Integer
        m = source Mod block
        If m = 0 Then Return source
        Return source + block - m
    End Function


End Class
