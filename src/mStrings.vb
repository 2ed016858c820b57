Public Module mStrings
    'string manipulation functions, slightly improved
    'to be a bit more efficient

    Private Const ESCAPESTRING As String = "/"
    Private Const INCREASEBY As Integer = 10

    Private limiters() As String = {" ", "|"}

    Public Function AJoin(ByVal level As Integer, ByVal ParamArray svalues() As String) As String

        Dim lim As String
        Dim i, count As Integer
        Dim v As String
        Dim buffer As System.Text.StringBuilder

        lim = limiters(level)

        count = UBound(svalues) + 1
        If count > 0 Then
            buffer = New System.Text.StringBuilder(count * 32)
        Else
            buffer = Nothing
        End If

        For i = 0 To count - 1
            If i > 0 Then
                buffer = buffer.Append(lim)
            End If
            If Not svalues(i) Is Nothing Then
                v = svalues(i)
            Else
                v = String.Empty
            End If
            v = AReplace(v, ESCAPESTRING, ESCAPESTRING & ESCAPESTRING, False, False)
            v = AReplace(v, lim, ESCAPESTRING & lim, False, False)
            buffer = buffer.Append(v)
        Next

        If count = 0 Then
            AJoin = ESCAPESTRING
        Else
            AJoin = buffer.ToString
        End If

    End Function

    Public Function ASplit(ByVal level As Integer, ByVal svalue As String) As String()
        Dim list(INCREASEBY - 1) As String
        Dim ch As String
        Dim isescape As Boolean
        Dim fieldpos As Integer
        Dim lim As String

        lim = limiters(level)

        list(0) = String.Empty
        fieldpos = 0
        isescape = False

        If svalue = ESCAPESTRING Then
            ASplit = New String(-1) {}
            Return ASplit
        End If

        'walk through each character in target string
        For i As Integer = 0 To svalue.Length - 1
            ch = svalue.Substring(i, 1)

            'handle escapes first
            If isescape Then
                list(fieldpos) &= ch
                isescape = False
                Continue For
            End If

            'then test character as field delimiter
            If ch = lim Then
                fieldpos += 1
                If fieldpos > UBound(list) Then
                    ReDim Preserve list(UBound(list) + INCREASEBY)
                End If
                list(fieldpos) = String.Empty

                'then as an escape character
            ElseIf ch = ESCAPESTRING Then
                isescape = True

                'otherwise is just a normal character, so append it
            Else
                list(fieldpos) &= ch
            End If
        Next

        'resize the array to be as small as possible
        ReDim Preserve list(fieldpos)

        If svalue = String.Empty Then list(fieldpos) = String.Empty

        'NOTES:
        ' - if the source string was a single escape character, then the result array will have a size of 0.
        ' - if the source string was empty, then result array will have a size of 1, and list(0) is empty string

        ' if the first entry in the list is nothing, then make it empty string
        If list(0) Is Nothing Then list(0) = String.Empty

        ASplit = list
    End Function

    'replacement function, slightly faster than standard visual basic version
    Public Function AReplace(ByVal source As String, _
                            ByVal oldstring As String, _
                            ByVal newstring As String, _
                            Optional ByVal onlyonce As Boolean = False, _
                            Optional ByVal ignorecase As Boolean = False) As String

        Dim startpos, pos As Integer
        Dim oldlen As Integer

        oldlen = oldstring.Length
        AReplace = String.Empty


        'first instance of substring
        If ignorecase Then
            pos = source.IndexOf(oldstring, startpos, StringComparison.OrdinalIgnoreCase)
        Else
            pos = source.IndexOf(oldstring, startpos, StringComparison.Ordinal)
        End If

        'replace each instance until the end
        Do Until pos <= -1
            AReplace = AReplace & source.Substring(startpos, pos - startpos) & newstring
            startpos = pos + oldlen

            If ignorecase Then
                pos = source.IndexOf(oldstring, startpos, StringComparison.OrdinalIgnoreCase)
            Else
                pos = source.IndexOf(oldstring, startpos, StringComparison.Ordinal)
            End If

            If onlyonce Then Exit Do
        Loop

        AReplace &= source.Substring(startpos)

    End Function


End Module
