Imports FOXCore
Imports FOXEnum

Partial Public Class CControlCore
    Private mobjCore As CCore

    Public Property Core As CCore Implements IControlCore.Core
        Get
            Return mobjCore
        End Get
        Set(value As CCore)
            mobjCore = value
        End Set
    End Property

    ''' <summary>
    ''' Lang through IControlCore, whose unset language is the session's (no language).
    ''' </summary>
    Private Function IControlCore_Lang(ByVal strKey As String, Optional ByVal enmLanguage As genmLanguage = genmLanguage.genmNoLanguage) As String Implements IControlCore.Lang
        Return Lang(strKey, enmLanguage)
    End Function
End Class
