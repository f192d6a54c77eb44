''' <summary>
''' A panel holding a ucGrid, reached through Grid.
''' </summary>
Public Class ucPowerGrid
    Inherits UserControl

    Public ReadOnly Property Grid As New ucGrid With {.Dock = DockStyle.Fill}

    Public Sub New()
        Me.Controls.Add(Grid)
    End Sub
End Class
