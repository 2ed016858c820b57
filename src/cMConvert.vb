''' <summary>
''' Converts between strings and numbers or booleans, in both directions, with one shared
''' culture-independent number format so the same text parses the same on any machine. Empty or
''' Nothing text parses as zero, and booleans are encoded as "1" and "0". Date conversion is not
''' provided.
''' </summary>
<CLSCompliant(False)> _
Public Class cMConvert

    ''' <summary>
    ''' A new NumberFormatInfo is culture-invariant, so "1.5" always uses "." as the decimal
    ''' separator, and values written by ToString parse back through the To* methods.
    ''' </summary>
    Private Shared formatinfo As New System.Globalization.NumberFormatInfo

    Public Shared Function ToShort(ByVal value As String) As Short
        ' VB string equality treats Nothing as equal to String.Empty, so both Nothing and ""
        ' return 0.
        If value = String.Empty Then
            Return 0
        Else
            ' NumberStyles.None allows digits only: "42" parses, while "-42" or " 42" throws
            ' FormatException.
            Return Short.Parse(value, Globalization.NumberStyles.None, formatinfo)
        End If
    End Function

    Public Shared Function ToInteger(ByVal value As String) As Integer
        If value = String.Empty Then
            Return 0
        Else
            ' Unlike ToShort, the default Integer style accepts a leading sign and surrounding
            ' whitespace, so " -7" gives -7.
            Return Integer.Parse(value, formatinfo)
        End If
    End Function

    Public Shared Function ToUInteger(ByVal value As String) As UInteger
        If value = String.Empty Then
            Return 0
        Else
            Return UInteger.Parse(value, Globalization.NumberStyles.None, formatinfo)
        End If
    End Function

    Public Shared Function ToLong(ByVal value As String) As Long
        If value = String.Empty Then
            Return 0
        Else
            Return Long.Parse(value, Globalization.NumberStyles.None, formatinfo)
        End If
    End Function

    Public Shared Function ToDouble(ByVal value As String) As Double
        If value = String.Empty Then
            Return 0
        Else
            ' The default Float and AllowThousands style applies, so "1,234.5" gives 1234.5.
            Return Double.Parse(value, formatinfo)
        End If
    End Function

    Public Shared Function ToDateNOTSUPPORTED(ByVal value As String) As DateTime
        Dim result As DateTime
        Return result
    End Function

    Public Shared Function ToBool(ByVal value As String) As Boolean
        ' Only the exact text "1" is True; "true", "01" and " 1" all give False.
        Return value = "1"
    End Function

    Public Shared Function ToString(ByVal value As Byte) As String
        Return value.ToString(formatinfo)
    End Function

    Public Shared Function ToString(ByVal value As Short) As String
        Return value.ToString(formatinfo)
    End Function

    Public Shared Function ToString(ByVal value As Integer) As String
        Return value.ToString(formatinfo)
    End Function

    Public Shared Function ToString(ByVal value As UInteger) As String
        Return value.ToString(formatinfo)
    End Function

    Public Shared Function ToString(ByVal value As Long) As String
        Return value.ToString(formatinfo)
    End Function

    Public Shared Function ToString(ByVal value As Double) As String
        Return value.ToString(formatinfo)
    End Function

    Public Shared Function ToString(ByVal value As DateTime) As String
        Throw New NotSupportedException
    End Function

    Public Shared Function ToString(ByVal value As String) As String
        Return value
    End Function

    Public Shared Function ToString(ByVal value As Boolean) As String
        ' Mirrors ToBool, so True is written as "1" and read back as True.
        Return IIf(value, "1", "0")
    End Function

    Public Shared Function ToString(ByVal value As Object) As String
        ' Convert.ToString returns an empty string for Nothing, which the To* parsers then read as
        ' 0.
        Return System.Convert.ToString(value, formatinfo)
    End Function


End Class
