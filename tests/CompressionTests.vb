Imports SytaTra.Helper.Utils
Imports Xunit

Public Class CompressionTests
    Private Shared Function funGet_Buffer() As Byte()
        Return Text.Encoding.ASCII.GetBytes(String.Concat(Enumerable.Repeat("SytaTra compression test line. ", 200)))
    End Function

    <Fact>
    Public Sub RoundTripGivesTheSameBytesInLessSpace()
        Dim arrBuffer = funGet_Buffer()
        Dim arrCompressed = Compression.funCompress(arrBuffer)
        ' The buffer is one line repeated 200 times, so real compression must make it shorter even
        ' with the extra bytes the output carries.
        Assert.True(arrCompressed.Length < arrBuffer.Length)
        Assert.Equal(arrBuffer, Compression.funDecompress(arrCompressed))
        ' The key comes from App.config's CompressionKey.
        Dim arrOpened = New AES(AES.KeySize.Bits256, "helper-tests-key").funDecrypt(arrCompressed)
        ' Decrypted with the AES class, the output starts with a 4-byte Int32 holding the
        ' uncompressed length, so the data is length-prefixed and then encrypted.
        Assert.Equal(arrBuffer.Length, BitConverter.ToInt32(arrOpened, 0))
    End Sub

    <Fact>
    Public Sub OutputIsNotReadableGzip()
        Dim arrCompressed = Compression.funCompress(funGet_Buffer())
        ' 1F 8B are the magic bytes that open a gzip stream. Finding them right after a 4-byte
        ' prefix would mean the compressed data is stored in the clear.
        Assert.False(arrCompressed(4) = &H1F AndAlso arrCompressed(5) = &H8B)
    End Sub

    <Fact>
    Public Sub TamperedBufferThrows()
        Dim arrCompressed = Compression.funCompress(funGet_Buffer())
        ' Byte 4 lies in the 16-byte IV that AES.funEncrypt writes first. In CBC a changed IV byte
        ' flips the same byte of the first plain block, so decryption yields a broken stream and
        ' decompression must throw.
        arrCompressed(4) = arrCompressed(4) Xor CByte(&HFF)
        Assert.ThrowsAny(Of Exception)(Function() Compression.funDecompress(arrCompressed))
    End Sub
End Class
