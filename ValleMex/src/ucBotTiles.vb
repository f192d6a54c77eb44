Imports FOXEnum

''' <summary>
''' A flowing set of ccBotTiles, one per bot added. A right click on a tile raises
''' ShowBotTileContextMenu with the tile and the screen point.
''' </summary>
Public Class ucBotTiles
    Inherits UserControl

    Public Event ShowBotTileContextMenu(objBotTile As ccBotTile, objPoint As Point)

    ''' <summary>
    ''' Tiles wrap in rows to fill the control, and a scrollbar appears when they overflow it.
    ''' </summary>
    Private mpnlTiles As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True}
    Private menmBotTileSize As genmBotTileSize = genmBotTileSize.Small
    Private mblnRedraw As Boolean = True

    Public Sub New()
        Me.Controls.Add(mpnlTiles)
    End Sub

    Public Property BlackedOut As Boolean
    Public Property Diag As Object
    Public Property ExperienceLevel As genmExperienceLevel
    Public Property Language As Object
    Public Property MainImageList As ImageList
    Public Property Session As Object
    Public Property ShowFutureFeatures As Boolean
    Public Property Theme As Object

    Public Property BotTileSize As genmBotTileSize
        Get
            Return menmBotTileSize
        End Get
        Set(value As genmBotTileSize)
            ' Changing the size does not touch existing tiles; RefreshBotTiles has to run
            ' afterwards to resize them.
            menmBotTileSize = value
        End Set
    End Property

    Public Property Redraw As Boolean
        Get
            Return mblnRedraw
        End Get
        Set(value As Boolean)
            mblnRedraw = value
            ' Maps onto the panel's SuspendLayout and ResumeLayout, so many tiles can be added
            ' with a single layout pass when Redraw goes back to True.
            If value Then mpnlTiles.ResumeLayout() Else mpnlTiles.SuspendLayout()
        End Set
    End Property

    Public Sub AddBotTile(objBot As Object)
        ' New tiles take the current BotTileSize.
        Dim objTile As New ccBotTile(objBot) With {.Size = TileSize()}
        AddHandler objTile.MouseUp, Sub(s, e)
                                        ' Only right-button releases raise the event, with the
                                        ' point converted to screen coordinates so a context menu
                                        ' can be shown there directly.
                                        If e.Button = MouseButtons.Right Then RaiseEvent ShowBotTileContextMenu(objTile, objTile.PointToScreen(e.Location))
                                    End Sub
        mpnlTiles.Controls.Add(objTile)
    End Sub

    Public Sub ClearBotTiles()
        ' The controls are copied to a list first, because disposing a control removes it from the
        ' panel's Controls collection while the loop walks it.
        For Each objTile As Control In mpnlTiles.Controls.Cast(Of Control).ToList()
            objTile.Dispose()
        Next
    End Sub

    ''' <summary>Sizes every tile to BotTileSize and repaints them.</summary>
    Public Sub RefreshBotTiles()
        For Each objTile As Control In mpnlTiles.Controls
            objTile.Size = TileSize()
            objTile.Invalidate()
        Next
    End Sub

    Private Function TileSize() As Size
        ' Large gives 200x120; every other size value gives 140x60.
        Return If(menmBotTileSize = genmBotTileSize.Large, New Size(200, 120), New Size(140, 60))
    End Function
End Class
