Imports FOXEncryption

Public Class CAESEncryptionTests

    <Fact>
    Public Sub EncryptThenDecryptGivesThePlainTextBack()
        ' The default-key cipher text must differ from the plain text. An FOXEncrypt.CEncryption
        ' instance with its own defaults must read it back, so both classes have to agree on key
        ' and format.
        Dim objWriter As New CAESEncryption()
        Dim strCipher As String = objWriter.Encrypt("p@ssw0rd é")
        Assert.NotEqual("p@ssw0rd é", strCipher)
        ' Another instance (as another part creates it) reads it back.
        Assert.Equal("p@ssw0rd é", New FOXEncrypt.CEncryption().Decrypt(strCipher))
    End Sub

    <Fact>
    Public Sub DecryptWithAnotherKeyNeverGivesThePlainText()
        Dim strCipher As String = New CAESEncryption().Encrypt("secret")
        Dim strResult As String = Nothing
        Try
            ' A wrong key may throw a CryptographicException, which is caught and leaves strResult
            ' as Nothing, or it may return other text. Either way the test only refuses the
            ' original plain text.
            strResult = New CAESEncryption("another key").Decrypt(strCipher)
        Catch ex As Security.Cryptography.CryptographicException
        End Try
        Assert.NotEqual("secret", strResult)
    End Sub

End Class
