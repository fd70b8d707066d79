Imports SytaTra.Helper.Utils
Imports Xunit

Public Class EncryptionTests
    <Fact>
    Public Sub DecryptGivesBackTheText()
        Dim objEncryption As New Encryption()
        Dim strCipher = objEncryption.funEncrypt("Contraseña 123")
        Assert.NotEqual("Contraseña 123", strCipher)
        Assert.Equal("Contraseña 123", objEncryption.funDecrypt(strCipher))
    End Sub

    <Fact>
    Public Sub TextThatIsNotBase64GivesEmpty()
        Assert.Equal("", New Encryption().funDecrypt("not base64!"))
    End Sub
End Class
