Imports FOXCore
Imports FOXDiag
Imports FOXCollection

''' <summary>
''' The project's Slack connections, keyed by their letter (A to Z).
''' </summary>
Public Class CSlackConnections
    Inherits CGeneric_Collection

    Public Property Diag As CDiag
    Public Property Dirty As CDirty
    Public Property Publish As CPublish

    ''' <summary>
    ''' Nothing when no connection has that letter.
    ''' </summary>
    Public ReadOnly Property SlackConnection(ByVal strLetter As String) As CSlackConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CSlackConnection)
        End Get
    End Property

    Public Function AddSlackConnection(ByVal strLetter As String, ByVal strSlackName As String, ByVal strWebhookURL As String, ByVal strNote As String) As Boolean
        Return AddSlackConnectionByObject(New CSlackConnection With {.Letter = strLetter, .SlackName = strSlackName, .WebhookURL = strWebhookURL, .Note = strNote})
    End Function

    ''' <summary>
    ''' False when the connection's letter is not a single letter A to Z or is already taken.
    ''' </summary>
    Public Function AddSlackConnectionByObject(ByVal objSlackConnection As CSlackConnection) As Boolean
        If objSlackConnection Is Nothing OrElse Not LetterIsAvailable(objSlackConnection.Letter) Then Return False
        objSlackConnection.Letter = objSlackConnection.Letter.Trim.ToUpper
        MyBase.Add(objSlackConnection, objSlackConnection.Letter)
        SetChanged()
        Return True
    End Function

    Public Sub DeleteSlackConnection(ByVal strLetter As String)
        If Not MyBase.ItemExists(strLetter) Then Exit Sub
        MyBase.Remove(strLetter)
        SetChanged()
    End Sub

    ''' <summary>
    ''' Gives the first free letter from A to Z that is not in strExcludedLetters; False when none is free.
    ''' </summary>
    Public Function GetNextAvailableLetter(ByRef strLetter As String, Optional ByVal strExcludedLetters As String = "") As Boolean
        For intChar As Integer = Asc("A") To Asc("Z")
            If LetterIsAvailable(Chr(intChar)) AndAlso InStr(strExcludedLetters.ToUpper, Chr(intChar)) = 0 Then
                strLetter = Chr(intChar)
                Return True
            End If
        Next
        Return False
    End Function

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
    Public Sub UpdateSlackConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strSlackName As String,
                                     ByVal strWebhookURL As String, ByVal strNote As String, Optional ByVal blnUpdateNote As Boolean = True)
        Dim objSlackConnection As CSlackConnection = SlackConnection(strOrigLetter)
        If objSlackConnection Is Nothing Then Exit Sub
        strNewLetter = strNewLetter.Trim.ToUpper
        Dim blnNewLetter As Boolean = Not String.Equals(objSlackConnection.Letter, strNewLetter, StringComparison.OrdinalIgnoreCase)
        If blnNewLetter AndAlso Not LetterIsAvailable(strNewLetter) Then Exit Sub
        objSlackConnection.SlackName = strSlackName
        objSlackConnection.WebhookURL = strWebhookURL
        If blnUpdateNote Then objSlackConnection.Note = strNote
        If blnNewLetter Then
            MyBase.Remove(strOrigLetter)
            objSlackConnection.Letter = strNewLetter
            MyBase.Add(objSlackConnection, strNewLetter)
        End If
        SetChanged()
    End Sub

    Private Sub SetChanged()
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
