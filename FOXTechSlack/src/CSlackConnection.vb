''' <summary>
''' One saved Slack connection of a project: a letter (A-Z) naming a Slack channel's incoming
''' webhook; the Slack actions address it by SLACK_LETTER.
''' </summary>
<Serializable()>
Public Class CSlackConnection

    Public Property Letter As String = String.Empty
    Public Property SlackName As String = String.Empty
    Public Property WebhookURL As String = String.Empty
    Public Property Note As String = String.Empty
    Public Property LinkedToProject As Boolean
    Public Property LinkedProject As String = String.Empty

    Public Function CopyFromSlackConnectionObject(ByVal objSource As CSlackConnection) As Boolean
        If objSource Is Nothing Then Return False
        With objSource
            Letter = .Letter
            SlackName = .SlackName
            WebhookURL = .WebhookURL
            Note = .Note
            LinkedToProject = .LinkedToProject
            LinkedProject = .LinkedProject
        End With
        Return True
    End Function

End Class
