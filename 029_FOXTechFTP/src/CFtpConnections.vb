Imports FOXCore
Imports FOXCollection

''' <summary>
''' The project's FTP connections, keyed by their letter (A to Z).
''' </summary>
Public Class CFtpConnections
    Inherits CGeneric_Collection

    Public Property Dirty As CDirty
    Public Property Publish As CPublish

    ''' <summary>
    ''' Nothing when no connection has that letter.
    ''' </summary>
    Public ReadOnly Property FtpConnection(ByVal strLetter As String) As CFtpConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CFtpConnection)
        End Get
    End Property

    ''' <summary>
    ''' False when the connection's letter is not a single letter A to Z or is already taken.
    ''' </summary>
    Public Function AddFtpConnectionByObject(ByVal objFtpConnection As CFtpConnection) As Boolean
        If objFtpConnection Is Nothing OrElse Not LetterIsAvailable(objFtpConnection.Letter) Then Return False
        objFtpConnection.Letter = objFtpConnection.Letter.Trim.ToUpper
        MyBase.Add(objFtpConnection, objFtpConnection.Letter)
        SetChanged()
        Return True
    End Function

    Public Sub DeleteFtpConnection(ByVal strLetter As String)
        If Not MyBase.ItemExists(strLetter) Then Exit Sub
        MyBase.Remove(strLetter)
        SetChanged()
    End Sub

    Public Function LetterIsAvailable(ByVal strLetter As String) As Boolean
        If strLetter Is Nothing Then Return False
        strLetter = strLetter.Trim.ToUpper
        If strLetter.Length <> 1 OrElse strLetter < "A" OrElse strLetter > "Z" Then Return False
        Return Not MyBase.ItemExists(strLetter)
    End Function

    ''' <summary>
    ''' Changes the connection under strOrigLetter and moves it to strNewLetter when that differs;
    ''' nothing changes when strNewLetter is taken by another connection.
    ''' </summary>
    Public Sub UpdateFtpConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strHost As String,
                                   ByVal strPort As String, ByVal intLoginType As Integer, ByVal strCredentialGUID As String,
                                   ByVal strNote As String, Optional ByVal blnUpdateNote As Boolean = True)
        Dim objFtpConnection As CFtpConnection = FtpConnection(strOrigLetter)
        If objFtpConnection Is Nothing Then Exit Sub
        strNewLetter = strNewLetter.Trim.ToUpper
        Dim blnNewLetter As Boolean = Not String.Equals(objFtpConnection.Letter, strNewLetter, StringComparison.OrdinalIgnoreCase)
        If blnNewLetter AndAlso Not LetterIsAvailable(strNewLetter) Then Exit Sub
        With objFtpConnection
            .Host = strHost
            .Port = strPort
            .LoginType = intLoginType
            .CredentialGUID = strCredentialGUID
            If blnUpdateNote Then .Note = strNote
        End With
        If blnNewLetter Then
            MyBase.Remove(strOrigLetter)
            objFtpConnection.Letter = strNewLetter
            MyBase.Add(objFtpConnection, strNewLetter)
        End If
        SetChanged()
    End Sub

    Private Sub SetChanged()
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
