''' <summary>
''' An invisible owner for the session's message boxes, so that a box shown from any thread sits
''' above the main form.
''' </summary>
Public Class frmMsgBoxDisplayer
    Inherits Form

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.ShowInTaskbar = False
        Me.Opacity = 0
        Me.Size = New Size(1, 1)
        Me.StartPosition = FormStartPosition.Manual
        Me.Location = New Point(-32000, -32000)
    End Sub

    ''' <summary>
    ''' Shows the message with this form as owner and returns the button chosen.
    ''' </summary>
    Public Function ShowMsgBox(ByVal strMessage As String, ByVal venmMessageStyle As MsgBoxStyle, ByVal strTitle As String) As MsgBoxResult
        Me.Activate()
        Return MsgBox(strMessage, venmMessageStyle, strTitle)
    End Function
End Class
