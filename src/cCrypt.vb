Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Threading

Public Class cCrypt

    Private rijndael As RijndaelManaged
    Private encryptor As ICryptoTransform
    Private decryptor As ICryptoTransform

    Private aeskey() As Byte
    Private aesiv() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
    Private coresuffix() As Byte = System.Text.Encoding.ASCII.GetBytes("ATEAS123")

    Private protecthandle As New AutoResetEvent(True)

    ' constructor used by communications channel.  requires key
    Public Sub New(ByVal key() As Byte)
        aeskey = key
    End Sub

    Public Shared Function GenerateKey() As Byte()
        Dim rn_res As RijndaelManaged
        Dim genkey() As Byte

        rn_res = New RijndaelManaged
        rn_res.BlockSize = 128
        rn_res.KeySize = 128
        rn_res.Mode = CipherMode.CBC
        rn_res.Padding = PaddingMode.Zeros

        rn_res.GenerateKey()
        genkey = rn_res.Key

        rn_res.Clear()
        Return genkey
    End Function


    Public Function EncryptSampleData(ByVal sampledata As Byte(), ByVal samplesize As Integer, ByRef encryptsize As Integer) As Byte()
        Dim instream As CryptoStream
        Dim memstream As MemoryStream
        Dim encbuff() As Byte

        'create rijndael and encryptor/decryptor state
        openrijndael()
        Try
            'calculate result size = header gap + (sample gap + space for suffix) padded to a 16 byte boundary
            encryptsize = cSample.HEADERSIZE + alignvalue(samplesize - cSample.HEADERSIZE + cSample.CRYPTSIZE, 16)

            'allocate memory and copy sample header
            ReDim encbuff(encryptsize - 1)
            System.Buffer.BlockCopy(sampledata, 0, encbuff, 0, cSample.HEADERSIZE)

            ' slightly hacky to encode the fact it's encrypted
            encbuff(1) = &HCD

            'create encrypted data
            memstream = New MemoryStream(encbuff, cSample.HEADERSIZE, encryptsize - cSample.HEADERSIZE)
            instream = New CryptoStream(memstream, encryptor, CryptoStreamMode.Write)
            instream.Write(sampledata, cSample.HEADERSIZE, samplesize - cSample.HEADERSIZE)  'write the sample data itself
            instream.Write(coresuffix, 0, cSample.CRYPTSIZE)    'write the suffix
            instream.FlushFinalBlock()
            instream.Close()
            memstream.Close()
        Finally
            'release rijndael object, also when the data does not fit
            closerijndael()
        End Try

        Return encbuff
    End Function

    Public Function EncryptBlockData(ByVal data() As Byte, ByVal size As Integer) As Byte()
        Dim memstream As MemoryStream
        Dim instream As CryptoStream
        Dim encbuff() As Byte

        'create rijndael and encryptor/decryptor state
        openrijndael()
        Try
            'allocate memory
            ReDim encbuff(size - 1)

            'create encrypted data
            memstream = New MemoryStream(encbuff, 0, size)
            instream = New CryptoStream(memstream, encryptor, CryptoStreamMode.Write)
            instream.Write(data, 0, size)  'write the data itself
            instream.FlushFinalBlock()
            instream.Close()
            memstream.Close()
        Finally
            'release rijndael object, also when the data does not fit
            closerijndael()
        End Try

        Return encbuff
    End Function

    Public Function DecryptSampleData(ByVal sampledata() As Byte, ByVal samplesize As Integer, ByVal decryptsize As Integer) As Byte()
        Dim instream As CryptoStream
        Dim memstream As MemoryStream

        Dim imagebuffer() As Byte
        Dim checkbuffer() As Byte
        Dim i, testvalue As Integer

        'quick checks, very first, because these are going to indicate a serious error
        testvalue = samplesize - cSample.HEADERSIZE
        If testvalue Mod 16 > 0 Then Return Nothing

        testvalue = samplesize - decryptsize - cSample.CRYPTSIZE
        If testvalue < 0 Or testvalue > 15 Then Return Nothing

        'create rijndael and encryptor/decryptor state
        openrijndael()
        Try
            'allocate memory
            ReDim imagebuffer(decryptsize - 1)
            ReDim checkbuffer(cSample.CRYPTSIZE - 1)

            'decrypt data
            System.Buffer.BlockCopy(sampledata, 0, imagebuffer, 0, cSample.HEADERSIZE)
            imagebuffer(1) = &HCC
            memstream = New MemoryStream(sampledata, cSample.HEADERSIZE, samplesize - cSample.HEADERSIZE)
            instream = New CryptoStream(memstream, decryptor, CryptoStreamMode.Read)
            instream.Read(imagebuffer, cSample.HEADERSIZE, decryptsize - cSample.HEADERSIZE)  'read the sample data itself
            instream.Read(checkbuffer, 0, cSample.CRYPTSIZE)    'read the suffix
            instream.Close()
            memstream.Close()
        Finally
            'release rijndael object, also when the data does not fit
            closerijndael()
        End Try

        ' make sure suffix is correct.  If not, then decryption failed.
        For i = 0 To cSample.CRYPTSIZE - 1
            If checkbuffer(i) <> coresuffix(i) Then Return Nothing
        Next

        'return decrypted sample
        Return imagebuffer
    End Function

    Public Function DecryptBlockData(ByVal data() As Byte, ByVal size As Integer) As Byte()
        Dim instream As CryptoStream
        Dim memstream As MemoryStream

        Dim imagebuffer() As Byte

        'create rijndael and encryptor/decryptor state
        openrijndael()
        Try
            'allocate memory
            ReDim imagebuffer(size - 1)

            'decrypt data
            memstream = New MemoryStream(data, 0, size)
            instream = New CryptoStream(memstream, decryptor, CryptoStreamMode.Read)
            instream.Read(imagebuffer, 0, size)  'read the data itself
            instream.Close()
            memstream.Close()
        Finally
            'release rijndael object, also when the data does not fit
            closerijndael()
        End Try

        'return decrypted data
        Return imagebuffer
    End Function

    Private Sub openrijndael()
        protecthandle.WaitOne()

        rijndael = New RijndaelManaged
        rijndael.BlockSize = 128
        rijndael.KeySize = 128
        rijndael.Mode = CipherMode.CBC
        rijndael.Padding = PaddingMode.Zeros

        rijndael.Key = aeskey
        rijndael.IV = aesiv

        encryptor = rijndael.CreateEncryptor()
        decryptor = rijndael.CreateDecryptor()
    End Sub

    Private Sub closerijndael()
        encryptor.Dispose()
        decryptor.Dispose()
        rijndael.Clear()

        protecthandle.Set()
    End Sub

    Private Shared Function alignvalue(ByVal source As Integer, ByVal block As Integer) As Integer
        Dim m As Integer
        m = source Mod block
        If m = 0 Then Return source
        Return source + block - m
    End Function

End Class
