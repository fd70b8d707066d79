Imports System
Imports System.IO
Imports System.Text
Imports System.IO.Compression


Namespace Utils
    Public Class Compression

#Region " Constants "
        ' The key when the host program's appSettings hold no CompressionKey.
        Private Const c_strPrivateKey As String = "CHANGE_ME_PRIVATE_KEY"

#End Region

#Region " Methods "

        ''' <summary>
        ''' This function compresses and encrypting the p_arrBuffer
        ''' </summary>
        ''' <param name="p_arrBuffer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function funCompress(ByVal p_arrBuffer As Byte()) As Byte()
            Dim gzipStream As GZipStream
            Dim binaryFill As MemoryStream
            Dim arrBuffer, arrFinalBuffer As Byte()
            Dim objAES As AES

            binaryFill = New MemoryStream()
            gzipStream = New GZipStream(binaryFill, CompressionMode.Compress, True)

            'compress
            gzipStream.Write(p_arrBuffer, 0, p_arrBuffer.Length)
            gzipStream.Close()

            binaryFill.Position = 0

            'copy Compressed Array
            ReDim arrBuffer(CInt(binaryFill.Length) - 1)
            binaryFill.Read(arrBuffer, 0, arrBuffer.Length)

            'copy OriginalLenght
            ReDim arrFinalBuffer(arrBuffer.Length + 3)
            Array.Copy(arrBuffer, 0, arrFinalBuffer, 4, arrBuffer.Length)
            Array.Copy(BitConverter.GetBytes(p_arrBuffer.Length), 0, arrFinalBuffer, 0, 4)

            'encrypt the content
            objAES = New AES(AES.KeySize.Bits256, Config.funGet_String(Config.enuSection.AppSettins, "CompressionKey", c_strPrivateKey))

            'because the length of zipped content may vary, the encryption padding may change
            'the ContentLength
            arrFinalBuffer = objAES.funEncrypt(arrFinalBuffer)

            Return arrFinalBuffer
        End Function

        ''' <summary>
        ''' This function decrypts and uncompress the p_arrBuffer
        ''' </summary>
        ''' <param name="p_arrBuffer"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function funDecompress(ByVal p_arrBuffer As Byte()) As Byte()
            Dim arrUncompressed As Byte()
            Dim binaryFill As MemoryStream
            Dim intOriginalLength As Integer

            'decrypt the content
            Dim objAES As New AES(AES.KeySize.Bits256, Config.funGet_String(Config.enuSection.AppSettins, "CompressionKey", c_strPrivateKey))

            p_arrBuffer = objAES.funDecrypt(p_arrBuffer)

            'build the output
            binaryFill = New MemoryStream()
            intOriginalLength = BitConverter.ToInt32(p_arrBuffer, 0)
            binaryFill.Write(p_arrBuffer, 4, p_arrBuffer.Length - 4)
            ReDim arrUncompressed(intOriginalLength - 1)

            binaryFill.Position = 0
            Dim zipStream = New GZipStream(binaryFill, CompressionMode.Decompress)
            Dim intRead As Integer = 0
            Dim intCount As Integer
            Do While intRead < arrUncompressed.Length
                intCount = zipStream.Read(arrUncompressed, intRead, arrUncompressed.Length - intRead)
                If intCount = 0 Then Exit Do
                intRead += intCount
            Loop

            Return arrUncompressed
        End Function

#End Region

    End Class
End Namespace
