Imports FOXCore
Imports FOXCollection

''' <summary>
''' The project's FTP connections, keyed by their letter (A to Z).
''' </summary>
Public Class CFtpConnections
    Inherits CLetterConnections(Of CFtpConnection)

    ''' <summary>
    ''' Dirty and Publish may be left Nothing; SetChanged then skips whichever flag it cannot reach,
    ''' so edits still work on a collection that is not yet wired to a project.
    ''' </summary>
    Public Property Dirty As CDirty
    Public Property Publish As CPublish

    Public Sub New()
        ' Tells the base collection how to read and write a connection's key: Letter is both the
        ' lookup key and the value a change of letter rewrites.
        MyBase.New(Function(o) o.Letter, Sub(o, s) o.Letter = s)
    End Sub

    ''' <summary>
    ''' Nothing when no connection has that letter.
    ''' </summary>
    Public ReadOnly Property FtpConnection(ByVal strLetter As String) As CFtpConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CFtpConnection)
        End Get
    End Property

    Public Function AddFtpConnectionByObject(ByVal objFtpConnection As CFtpConnection) As Boolean
        Return AddConnection(objFtpConnection)
    End Function

    Public Sub DeleteFtpConnection(ByVal strLetter As String)
        DeleteConnection(strLetter)
    End Sub

    Public Sub UpdateFtpConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strHost As String,
                                   ByVal strPort As String, ByVal intLoginType As Integer, ByVal strCredentialGUID As String,
                                   ByVal strNote As String, Optional ByVal blnUpdateNote As Boolean = True)
        ' Only host, port, login type and credential are copied in, plus the note when
        ' blnUpdateNote is True; passing False keeps the existing note. Both letters go to
        ' UpdateConnection, so the connection is found by its old letter even while the letter
        ' changes.
        UpdateConnection(strOrigLetter, strNewLetter, Sub(o)
                                                          o.Host = strHost
                                                          o.Port = strPort
                                                          o.LoginType = intLoginType
                                                          o.CredentialGUID = strCredentialGUID
                                                          If blnUpdateNote Then o.Note = strNote
                                                      End Sub)
    End Sub

    ''' <summary>
    ''' Marks the project dirty whenever Dirty is set. Publishing is flagged only when the caller
    ''' asks for it and Publish is set; a missing collaborator is skipped rather than raising an
    ''' error.
    ''' </summary>
    Protected Overrides Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If blnRequiresPublishing AndAlso Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
