Imports SytaTra.Helper.Utils
Imports Xunit

Public Class EncryptionTests
    <Fact>
    Public Sub DecryptGivesBackTheText()
        Dim objEncryption As New Encryption()
        Dim strCipher = objEncryption.funEncrypt("Contraseña 123")
        ' The default constructor's key must give a cipher text different from the input and
        ' decrypt it back.
        Assert.NotEqual("Contraseña 123", strCipher)
        Assert.Equal("Contraseña 123", objEncryption.funDecrypt(strCipher))

        ' A caller's own key must give a different cipher text for the same input and still
        ' decrypt its own output.
        Dim objOwnKey As New Encryption(Nothing, "Clave-Propia-2026")
        Dim strOwnCipher = objOwnKey.funEncrypt("Contraseña 123")
        Assert.NotEqual(strCipher, strOwnCipher)
        Assert.Equal("Contraseña 123", objOwnKey.funDecrypt(strOwnCipher))
    End Sub

    <Fact>
    Public Sub TextThatIsNotBase64Throws()
        ' Characters outside Base64 stop decryption with an exception.
        Assert.ThrowsAny(Of Exception)(Function() New Encryption().funDecrypt("not base64!"))
    End Sub
End Class
