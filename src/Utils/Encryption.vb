Imports System
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

Namespace Utils
    Public Class Encryption

#Region " Constants "
        'Key
        Private Const c_strKey As String = "CHANGEME"
#End Region

#Region " Private Properties "

        ''' <summary>
        ''' Plain value carried under the MyValue key by funSerialize and proDeSerialize.
        ''' </summary>
        Private g_strValue As String

#End Region

#Region " Constructors "
        ''' <summary>
        ''' Default key plus an expiry one minute after construction, taken from the local clock.
        ''' </summary>
        Public Sub New()
            g_strKey = "avaKey_Encrypt"
            g_datExpireDateTime = DateAdd(DateInterval.Minute, 1, Now())
        End Sub

        ''' <summary>
        ''' Leaves the expiry at DateTime.MinValue unless ExpireDateTime is set afterwards.
        ''' </summary>
        Public Sub New(ByVal p_strValue As String, ByVal p_strEncryptionKey As String)
            g_strValue = p_strValue
            g_strKey = p_strEncryptionKey
        End Sub
#End Region

#Region " Properties "

        'User inputs
        Public Property MyValue() As String
            Get
                Return g_strValue
            End Get

            Set(ByVal Value As String)
                g_strValue = Value
            End Set
        End Property

        ''' <summary>
        ''' Only the first eight characters are used by funEncrypt and funDecrypt; they must encode
        ''' to exactly eight UTF-8 bytes for a 64-bit DES key, so a shorter key or non-ASCII
        ''' characters make those calls throw.
        ''' </summary>
        Public Property EncryptionKey() As String
            Get
                Return g_strKey
            End Get

            Set(ByVal Value As String)
                g_strKey = Value
            End Set
        End Property

        'The MyDateTime
        Public Property ExpireDateTime() As DateTime
            Get
                Return g_datExpireDateTime
            End Get

            Set(ByVal Value As DateTime)
                g_datExpireDateTime = Value
            End Set
        End Property

#End Region

#Region " Private Methods "
        Private g_strKey As String
        Private g_datExpireDateTime As DateTime
        'InitializationVector
        Private IV() As Byte = {&HF0, &H3, &H2D, &H1D, &H0, &H4C, &HAD, &H3B}

        ''' <summary>
        ''' Parses the layout funSerialize writes: pairs split on "&amp;", each split on "=",
        ''' unknown keys ignored and a later duplicate key overwriting an earlier one.
        ''' </summary>
        Private Sub proDeSerialize(ByVal decryptedQueryString As String)
            'fill values of class with decrpted querystring
            Dim pairs As String()
            pairs = decryptedQueryString.Split(New Char() {"&"c})
            'Loop through querystring values until we find a match with
            'the ikey
            For Each pair As String In pairs
                'split key value pair
                Dim keyvalue As String()
                keyvalue = pair.Split(New Char() {"="c})
                ' Pairs without exactly one "=" are skipped, e.g. "MyValue=a=b" splits into three
                ' parts and leaves g_strValue unchanged.
                If keyvalue.Length = 2 Then
                    If keyvalue(0) = "MyValue" Then
                        g_strValue = keyvalue(1)
                    End If
                    If keyvalue(0) = "TimeStamp" Then
                        ' CDate parses with the current culture, as funSerialize wrote it;
                        ' malformed text throws InvalidCastException.
                        g_datExpireDateTime = CDate(keyvalue(1))
                    End If
                End If
            Next pair
            'Expiration rules
            If g_datExpireDateTime < Now Then
                ' Compared with local Now, so any past expiry, including one left in the field
                ' when no TimeStamp pair was read, replaces the value with this marker.
                g_strValue = "Expired Key"
            End If
            If String.IsNullOrEmpty(g_datExpireDateTime.ToString) Then
                Throw New Exception("Expiration Date has an error")
            End If
        End Sub

        ''' <summary>
        ''' Builds "MyValue=&lt;value&gt;&amp;TimeStamp=&lt;expiry&gt;" with no escaping, the
        ''' inverse of proDeSerialize.
        ''' </summary>
        Private Function funSerialize() As String
            'The key/value group itself
            Dim sbResult As New StringBuilder()
            sbResult.Append("MyValue")
            sbResult.Append("="c)
            sbResult.Append(g_strValue)
            'group1&group2...
            sbResult.Append("&"c)
            sbResult.Append("TimeStamp")
            sbResult.Append("="c)
            ' Appending a Date formats it in the current culture, so it parses back through CDate
            ' only under the same culture, and sub-second precision is lost.
            sbResult.Append(g_datExpireDateTime)
            Return sbResult.ToString()
        End Function

#End Region

#Region " Public Methods "

        ''' <summary>
        ''' Encrypts UTF-8 text with DES in the provider's default CBC mode and PKCS7 padding,
        ''' returning Base64; e.g. a 5-byte input pads to one 8-byte block, which becomes 12 Base64
        ''' characters.
        ''' </summary>
        Public Function funEncrypt(ByVal str_pEncriptar As String) As String
            Dim objDES As DESCryptoServiceProvider
            Dim arrData() As Byte
            Dim ms As MemoryStream
            Dim cs As CryptoStream
            ' This local array hides the class field IV, and funDecrypt must use the same bytes.
            Dim IV() As Byte = {69, 50, 165, 24, 103, 88, 172, 186}
            Dim Key() As Byte = {}
            Dim encstr As String

            Try
                Key = Encoding.UTF8.GetBytes(g_strKey.Substring(0, 8))

                objDES = New DESCryptoServiceProvider()
                arrData = Encoding.UTF8.GetBytes(str_pEncriptar)
                ms = New MemoryStream()
                cs = New CryptoStream(ms, objDES.CreateEncryptor(Key, IV), CryptoStreamMode.Write)
                cs.Write(arrData, 0, arrData.Length)
                ' Writes the final padded block; without it the last block would be missing from
                ' ms.
                cs.FlushFinalBlock()
                encstr = Convert.ToBase64String(ms.ToArray())
            Catch ex As Exception
                Throw
            Finally
                objDES = Nothing
                ms = Nothing
                cs = Nothing
            End Try

            Return encstr
        End Function

        ''' <summary>
        ''' Reverses funEncrypt with the same key prefix and IV; invalid Base64 raises
        ''' FormatException, and a wrong key or damaged data usually surfaces as a
        ''' CryptographicException, all rethrown to the caller.
        ''' </summary>
        Public Function funDecrypt(ByVal str_pDesEncriptar As String) As String
            Dim objDES As DESCryptoServiceProvider
            Dim arrData As Byte()
            Dim ms As MemoryStream
            Dim cs As CryptoStream
            Dim IV() As Byte = {69, 50, 165, 24, 103, 88, 172, 186}
            Dim Key() As Byte = {}
            Dim desencstr As String

            Try
                Key = Encoding.UTF8.GetBytes(g_strKey.Substring(0, 8))
                objDES = New DESCryptoServiceProvider()
                arrData = Convert.FromBase64String(str_pDesEncriptar)
                ms = New MemoryStream()
                cs = New CryptoStream(ms, objDES.CreateDecryptor(Key, IV), CryptoStreamMode.Write)
                cs.Write(arrData, 0, arrData.Length)
                ' Checks and strips the PKCS7 padding, leaving exactly the original UTF-8 bytes.
                cs.FlushFinalBlock()
                desencstr = Encoding.UTF8.GetString(ms.ToArray())
            Catch ex As Exception
                Throw
            Finally
                objDES = Nothing
                ms = Nothing
                cs = Nothing
            End Try

            Return desencstr
        End Function

#End Region

    End Class
End Namespace
