Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' AES-256 in CBC mode with PKCS7 padding over UTF-8 text. The key is the SHA-256 hash of the key
''' string (by default the suite's master key); each cipher text is the Base64 of a fresh random IV
''' followed by the encrypted bytes, so only an instance with the same key string can decrypt it.
''' </summary>
Public Class CAESEncryption : Implements IDisposable

    Private mobjAES As Aes
    Private mbytKey As Byte()
    Private ReadOnly mobjLock As New Object

    Public Sub New()
        Me.New(FOXConstants.gstrFOXTROT_MASTER_CYPHER_KEY)
    End Sub

    Public Sub New(ByVal strKey As String)
        MyBase.New()
        mobjAES = Aes.Create()
        mobjAES.Mode = CipherMode.CBC
        mobjAES.Padding = PaddingMode.PKCS7
        Using objSHA As SHA256 = SHA256.Create()
            mbytKey = objSHA.ComputeHash(Encoding.UTF8.GetBytes(If(strKey, String.Empty)))
        End Using
    End Sub

    Public Function Encrypt(ByVal strPlainText As String) As String

        Dim bytPlain As Byte() = Encoding.UTF8.GetBytes(If(strPlainText, String.Empty))
        Dim bytIV(15) As Byte
        Dim bytCipher As Byte()

        Using objRNG As RandomNumberGenerator = RandomNumberGenerator.Create()
            objRNG.GetBytes(bytIV)
        End Using

        SyncLock mobjLock
            Using objEncryptor As ICryptoTransform = mobjAES.CreateEncryptor(mbytKey, bytIV)
                bytCipher = objEncryptor.TransformFinalBlock(bytPlain, 0, bytPlain.Length)
            End Using
        End SyncLock

        Return Convert.ToBase64String(bytIV.Concat(bytCipher).ToArray())

    End Function

    ''' <summary>
    ''' An empty or Nothing cipher text gives "". Text that was not made with this key throws a
    ''' CryptographicException (or a FormatException when it is not Base64).
    ''' </summary>
    Public Function Decrypt(ByVal strCipherText As String) As String

        Dim bytAll As Byte()
        Dim bytPlain As Byte()

        If String.IsNullOrEmpty(strCipherText) Then Return String.Empty

        bytAll = Convert.FromBase64String(strCipherText)
        If bytAll.Length < 32 Then Throw New CryptographicException("The cipher text is too short.")

        SyncLock mobjLock
            Using objDecryptor As ICryptoTransform = mobjAES.CreateDecryptor(mbytKey, bytAll.Take(16).ToArray())
                bytPlain = objDecryptor.TransformFinalBlock(bytAll, 16, bytAll.Length - 16)
            End Using
        End SyncLock

        Return Encoding.UTF8.GetString(bytPlain)

    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If mobjAES IsNot Nothing Then
            mobjAES.Dispose()
            mobjAES = Nothing
        End If
        GC.SuppressFinalize(Me)
    End Sub

End Class
