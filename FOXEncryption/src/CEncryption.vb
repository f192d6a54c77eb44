Namespace Global.FOXEncrypt

    ''' <summary>
    ''' The name FoxHub and FOXTarget create under FOXEncrypt; it is the same AES engine.
    ''' </summary>
    Public Class CEncryption : Inherits FOXEncryption.CAESEncryption
    End Class

End Namespace
