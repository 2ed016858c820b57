''' <summary>
''' Expands 8-bit G.711 A-law codes to 16-bit signed PCM. The constructor precomputes all 256
''' results with decodecore. Decode then looks up each input byte and stores the result as two
''' little-endian bytes, doubling the length.
''' </summary>
Public Class cG711ALawDecoder
    Private decodermap(255) As Short

    Public Sub New()
        For i As Integer = 0 To 255
            decodermap(i) = decodecore(CByte(i))
        Next
    End Sub

    Public Function Decode(ByVal input() As Byte, ByVal offset As Integer, Optional ByVal size As Integer = -1) As Byte()
        ' Size -1 decodes through the array's last byte, e.g. offset 28 in a 188-byte array gives
        ' 160 samples and 320 output bytes.
        If size = -1 Then size = UBound(input) - offset + 1

        Dim output((size * 2) - 1) As Byte
        Dim sampleds16 As Short

        For i As Integer = 0 To (size - 1)
            sampleds16 = decodermap(input(offset + i))

            output((i * 2)) = CByte(sampleds16 And &HFF)
            output((i * 2) + 1) = CByte((sampleds16 >> 8) And &HFF)
        Next

        Return output
    End Function

    Private Function decodecore(ByVal input As Byte) As Short
        Dim muinput As Integer
        Dim sign As Integer
        Dim segment As Integer
        Dim quantization As Integer

        muinput = input
        ' &HD5 also flips bit 7, so input bytes with bit 7 set decode as positive.
        muinput = muinput Xor &HD5

        sign = muinput And &H80

        segment = (muinput And &H70) >> 4

        quantization = muinput And &HF
        quantization = quantization << 4
        quantization = quantization + &H8

        ' After the XOR, 0x35 has segment 3 and mantissa 5: (5 << 4) + 8 = 88, plus 256 = 344,
        ' shifted by 2 = 1376; segment 0 gets neither step, so 0x00 gives 8.
        If segment <> 0 Then quantization = quantization + &H100
        If segment > 1 Then quantization = quantization << (segment - 1)

        Return CShort(IIf(sign = 0, quantization, -quantization))
    End Function
End Class
