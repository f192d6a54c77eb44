Imports FOXCore
Imports FOXDiag
Imports FOXCollection

''' <summary>
''' The project's Slack connections, keyed by their letter (A to Z).
''' </summary>
Public Class CSlackConnections
    Inherits CLetterConnections(Of CSlackConnection)

    ''' <summary>
    ''' No member of this class reads Diag. Dirty and Publish may be Nothing, and SetChanged then
    ''' skips them.
    ''' </summary>
    Public Property Diag As CDiag
    Public Property Dirty As CDirty
    Public Property Publish As CPublish

    Public Sub New()
        ' Letter is the base collection's lookup key and the value rewritten when a connection's
        ' letter changes.
        MyBase.New(Function(o) o.Letter, Sub(o, s) o.Letter = s)
    End Sub

    ''' <summary>
    ''' Nothing when no connection has that letter.
    ''' </summary>
    Public ReadOnly Property SlackConnection(ByVal strLetter As String) As CSlackConnection
        Get
            Return DirectCast(MyBase.ItemByKey(strLetter), CSlackConnection)
        End Get
    End Property

    Public Function AddSlackConnection(ByVal strLetter As String, ByVal strSlackName As String, ByVal strWebhookURL As String, ByVal strNote As String) As Boolean
        ' Builds the connection with an object initializer, so LinkedToProject stays False and
        ' LinkedProject stays empty. The result of AddConnection is returned unchanged.
        Return AddConnection(New CSlackConnection With {.Letter = strLetter, .SlackName = strSlackName, .WebhookURL = strWebhookURL, .Note = strNote})
    End Function

    Public Function AddSlackConnectionByObject(ByVal objSlackConnection As CSlackConnection) As Boolean
        Return AddConnection(objSlackConnection)
    End Function

    Public Sub DeleteSlackConnection(ByVal strLetter As String)
        DeleteConnection(strLetter)
    End Sub

    Public Sub UpdateSlackConnection(ByVal strOrigLetter As String, ByVal strNewLetter As String, ByVal strSlackName As String,
                                     ByVal strWebhookURL As String, ByVal strNote As String, Optional ByVal blnUpdateNote As Boolean = True)
        ' The Slack name and webhook are written, plus the note when blnUpdateNote is True; the
        ' link fields keep their values. No publish flag is passed here.
        UpdateConnection(strOrigLetter, strNewLetter, Sub(o)
                                                          o.SlackName = strSlackName
                                                          o.WebhookURL = strWebhookURL
                                                          If blnUpdateNote Then o.Note = strNote
                                                      End Sub)
    End Sub

    ''' <summary>
    ''' Dirty is set whenever present. RequiresPublishing is set only when requested and Publish is
    ''' present, so a collection with neither still accepts edits.
    ''' </summary>
    Protected Overrides Sub SetChanged(ByVal blnRequiresPublishing As Boolean)
        If Dirty IsNot Nothing Then Dirty.Dirty = True
        If blnRequiresPublishing AndAlso Publish IsNot Nothing Then Publish.RequiresPublishing = True
    End Sub

End Class
