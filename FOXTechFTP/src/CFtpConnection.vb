''' <summary>
''' One saved FTP connection of a project: a letter (A-Z) naming a host, its port, how to log in
''' and the credential (by GUID) to log in with; the FTP actions address it by FTP_LETTER.
''' </summary>
<Serializable()>
Public Class CFtpConnection

    Public Property Letter As String = String.Empty
    Public Property Host As String = String.Empty
    Public Property Port As String = String.Empty
    Public Property LoginType As Integer
    Public Property CredentialGUID As String = String.Empty
    Public Property Note As String = String.Empty
    Public Property LinkedToProject As Boolean
    Public Property LinkedProject As String = String.Empty

    Public Function CopyFromFtpConnectionObject(ByVal objSource As CFtpConnection) As Boolean
        If objSource Is Nothing Then Return False
        With objSource
            Letter = .Letter
            Host = .Host
            Port = .Port
            LoginType = .LoginType
            CredentialGUID = .CredentialGUID
            Note = .Note
            LinkedToProject = .LinkedToProject
            LinkedProject = .LinkedProject
        End With
        Return True
    End Function

End Class
