Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Utils
    ''' <summary>
    ''' AES (CBC, PKCS7) over byte arrays. The key is the SHA-256 hash of the given string, cut to
    ''' the size asked for. Each call to funEncrypt makes a new IV and writes it before the
    ''' cipher text, so funDecrypt needs only the same key.
    ''' </summary>
    Public Class AES

#Region " Public Items "
        Public Enum KeySize
            Bits256 = 256
        End Enum
#End Region

#Region " Private Variables "
        Private g_arrKey As Byte()
#End Region

#Region " Constructors "
        Public Sub New(ByVal p_enuKeySize As KeySize, ByVal p_strKey As String)
            Using objSHA As SHA256 = SHA256.Create()
                g_arrKey = objSHA.ComputeHash(Encoding.UTF8.GetBytes(p_strKey))
            End Using
            ReDim Preserve g_arrKey(CInt(p_enuKeySize) \ 8 - 1)
        End Sub
#End Region

#Region " Methods "
        Public Function funEncrypt(ByVal p_arrBuffer As Byte()) As Byte()
            Using objAES As New AesManaged(), objStream As New MemoryStream()
                objAES.Key = g_arrKey
                objAES.GenerateIV()
                objStream.Write(objAES.IV, 0, objAES.IV.Length)
                Using objCrypto As New CryptoStream(objStream, objAES.CreateEncryptor(), CryptoStreamMode.Write)
                    objCrypto.Write(p_arrBuffer, 0, p_arrBuffer.Length)
                    objCrypto.FlushFinalBlock()
                    Return objStream.ToArray()
                End Using
            End Using
        End Function

        Public Function funDecrypt(ByVal p_arrBuffer As Byte()) As Byte()
            Using objAES As New AesManaged(), objStream As New MemoryStream()
                Dim arrIV(objAES.BlockSize \ 8 - 1) As Byte
                Array.Copy(p_arrBuffer, arrIV, arrIV.Length)
                Using objCrypto As New CryptoStream(objStream, objAES.CreateDecryptor(g_arrKey, arrIV), CryptoStreamMode.Write)
                    objCrypto.Write(p_arrBuffer, arrIV.Length, p_arrBuffer.Length - arrIV.Length)
                    objCrypto.FlushFinalBlock()
                    Return objStream.ToArray()
                End Using
            End Using
        End Function
#End Region

    End Class
End Namespace
