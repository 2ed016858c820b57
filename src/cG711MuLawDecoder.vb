''' <summary>
''' Expands 8-bit G.711 mu-law codes to 16-bit signed PCM. The constructor precomputes all 256
''' results with decodecore. Decode then looks up each input byte and stores the result as two
''' little-endian bytes, doubling the length.
''' </summary>
Public Class cG711MuLawDecoder
    Private Const BIAS As Integer = &H84

    Private decodermap(255) As Short

    Public Sub New()
        For i As Integer = 0 To 255
            decodermap(i) = decodecore(CByte(i))
        Next
    End Sub

    Public Function Decode(ByVal input() As Byte, ByVal offset As Integer, Optional ByVal size As Integer = -1) As Byte()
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
        ' Not acts on all 32 bits and sets the bits above 7, but every mask below keeps only
        ' low-byte bits.
        muinput = (Not muinput)

        sign = muinput And &H80

        segment = (muinput And &H70) >> 4

        quantization = muinput And &HF
        quantization = quantization Or &H10
        quantization = quantization << 1
        quantization = quantization + 1
        quantization = quantization << (segment + 2)
        ' Input 0x00 inverts to sign set, segment 7 and mantissa 15: ((15 Or 16) << 1) + 1 = 63,
        ' shifted by 9 = 32256, minus 132 = 32124, returned as -32124; 0xFF decodes to 0.
        quantization = quantization - BIAS

        Return CShort(IIf(sign = 0, quantization, -quantization))
    End Function
End Class
