Namespace Global.FOXEncryptionHelper

    ''' <summary>
    ''' The session's encryption engine: the same AES engine, carrying the session's diagnostics
    ''' object. Diag is typed Object because FOXDiag sits above this part.
    ''' </summary>
    Public Class CEngine_Encryption : Inherits FOXEncryption.CAESEncryption

        Private mobjDiag As Object

        Public Property Diag As Object
            Get
                Return mobjDiag
            End Get
            Set(ByVal value As Object)
                mobjDiag = value
            End Set
        End Property

    End Class

End Namespace
