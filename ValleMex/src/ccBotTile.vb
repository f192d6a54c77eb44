''' <summary>
''' A tile showing one bot: its computer name and run state, read from the bot object it holds.
''' </summary>
Public Class ccBotTile
    Inherits Control

    Public Sub New(objBot As Object)
        Me.Bot = objBot
        Me.DoubleBuffered = True
        Me.BackColor = Color.WhiteSmoke
    End Sub

    Public ReadOnly Property Bot As Object

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim strName As String = String.Empty
        Dim strState As String = String.Empty
        Try
            strName = CStr(Bot.BotComputerName)
            strState = Bot.BotRunState.ToString()
        Catch ex As Exception
        End Try
        e.Graphics.DrawRectangle(Pens.Silver, 0, 0, Me.Width - 1, Me.Height - 1)
        TextRenderer.DrawText(e.Graphics, strName & vbCrLf & strState, Me.Font, Me.ClientRectangle, Me.ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.WordBreak)
    End Sub
End Class
