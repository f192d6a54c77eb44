''' <summary>
''' The services a session shares with every part: security, the Access helper, the history
''' logger, the machine facts, encryption, the core file preparation, and string translation
''' (which the session answers through the Translate events).
''' </summary>
Public Class CCore
    Private mobjAppSecurity As New CAppSecurity
    Private mobjGeneric_AccessDatabase As New CGeneric_AccessDatabase
    Private mobjGeneric_Environment As New CGeneric_Environment
    Private mobjEncryption As New FOXEncryption.CAESEncryption
    Private mobjCorePrep As New CCorePrep
    Private mobjHistoryLogger As CHistoryLogger

    Public Event TranslateEntireStringEvent(ByVal strStringToTranslate As String, ByRef strResult As String)
    Public Event TranslateNextTokenOnlyEvent(ByVal strStringToTranslate As String, ByRef strRawToken As String, ByRef strTokenValue As String,
                                             ByRef intTokenStartIndex As Integer, ByRef intTokenLength As Integer, ByRef blnResult As Boolean)

    Public ReadOnly Property AppSecurity As CAppSecurity
        Get
            Return mobjAppSecurity
        End Get
    End Property

    Public ReadOnly Property Generic_AccessDatabase As CGeneric_AccessDatabase
        Get
            Return mobjGeneric_AccessDatabase
        End Get
    End Property

    Public ReadOnly Property Generic_Environment As CGeneric_Environment
        Get
            Return mobjGeneric_Environment
        End Get
    End Property

    Public ReadOnly Property Encryption As FOXEncryption.CAESEncryption
        Get
            Return mobjEncryption
        End Get
    End Property

    Public ReadOnly Property CorePrep As CCorePrep
        Get
            Return mobjCorePrep
        End Get
    End Property

    Public Property HistoryLogger As CHistoryLogger
        Get
            Return mobjHistoryLogger
        End Get
        Set(ByVal value As CHistoryLogger)
            mobjHistoryLogger = value
        End Set
    End Property

    ''' <summary>
    ''' The string with its tokens replaced by their values; the string itself when nobody answers.
    ''' </summary>
    Public Function TranslateEntireString(ByVal strStringToTranslate As String) As String
        Dim strResult As String = strStringToTranslate
        RaiseEvent TranslateEntireStringEvent(strStringToTranslate, strResult)
        Return strResult
    End Function

    Public Function TranslateNextTokenOnly(ByVal strStringToTranslate As String, ByRef strRawToken As String, ByRef strTokenValue As String,
                                           ByRef intTokenStartIndex As Integer, ByRef intTokenLength As Integer) As Boolean
        Dim blnResult As Boolean = False
        RaiseEvent TranslateNextTokenOnlyEvent(strStringToTranslate, strRawToken, strTokenValue, intTokenStartIndex, intTokenLength, blnResult)
        Return blnResult
    End Function
End Class
