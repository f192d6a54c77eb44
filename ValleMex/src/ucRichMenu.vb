Imports FOXEnum

''' <summary>
''' A panel of actions, each with a name and a description, under a header. A click on one raises
''' ActionSelected with its action number, permission and feature.
''' </summary>
Public Class ucRichMenu
    Inherits UserControl

    ''' <summary>
    ''' Action, PermissionType and FeatureID are handed back unchanged through ActionSelected; Name
    ''' and Description are only drawn.
    ''' </summary>
    Public Class CRichMenuItem
        Public Property Action As Integer
        Public Property Name As String
        Public Property Description As String
        Public Property PermissionType As genmFeaturePermissionType2
        Public Property FeatureID As genmFeatureID
    End Class

    Public Event ActionSelected(intAction As Integer, venmPermissionType As genmFeaturePermissionType2, venmFeatureId As genmFeatureID)

    ''' <summary>
    ''' The header and row heights are shared by painting, AddItem's height calculation and
    ''' OnMouseUp's hit test, so they must stay in step.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 40
    Private Const mintITEM_HEIGHT As Integer = 56

    Public Sub New()
        Me.DoubleBuffered = True
        Me.BackColor = Color.White
        Me.BorderStyle = BorderStyle.FixedSingle
    End Sub

    Public Property ControlCore As Object
    Public Property CurrentUser As Object
    Public Property DarkIcon As String
    Public Property LightIcon As String
    Public Property Header As String = String.Empty
    Public Property MainImageList As ImageList
    Public Property Theme As Object
    ''' <summary>
    ''' Painting looks up only the LightIcon key in this list, and it draws that same icon on every
    ''' row; DarkIcon is not read here.
    ''' </summary>
    Public ReadOnly Property IconImagelist36x36 As New ImageList With {.ImageSize = New Size(36, 36), .ColorDepth = ColorDepth.Depth32Bit}
    Public ReadOnly Property Items As New List(Of CRichMenuItem)

    Public Property PanelWidth As Integer
        Get
            Return Me.Width
        End Get
        Set(value As Integer)
            Me.Width = value
        End Set
    End Property

    ''' <summary>
    ''' Only builds the item; it appears in the menu once passed to AddItem.
    ''' </summary>
    Public Function CreateItem(intAction As Integer, strName As String, strDescription As String, venmPermissionType As genmFeaturePermissionType2, venmFeatureId As genmFeatureID) As CRichMenuItem
        Return New CRichMenuItem With {.Action = intAction, .Name = strName, .Description = strDescription, .PermissionType = venmPermissionType, .FeatureID = venmFeatureId}
    End Function

    Public Sub AddItem(objItem As CRichMenuItem)
        Items.Add(objItem)
        ' The control grows to fit every row. For example, three items give 40 + 3 * 56 + 2 = 212
        ' pixels.
        Me.Height = mintHEADER_HEIGHT + Items.Count * mintITEM_HEIGHT + 2
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Height is left at its last value, so the emptied rows stay as blank space.
    ''' </summary>
    Public Sub ClearItems()
        Items.Clear()
        Me.Invalidate()
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        TextRenderer.DrawText(g, Header, New Font(Me.Font, FontStyle.Bold), New Rectangle(8, 0, Me.Width - 8, mintHEADER_HEIGHT), Me.ForeColor, TextFormatFlags.VerticalCenter)
        For i As Integer = 0 To Items.Count - 1
            Dim intY As Integer = mintHEADER_HEIGHT + i * mintITEM_HEIGHT
            Dim intX As Integer = 8
            ' When the icon exists, the name and description shift right by 44 pixels, which is
            ' the 36-pixel icon plus an 8-pixel gap.
            If IconImagelist36x36.Images.ContainsKey(If(LightIcon, "")) Then
                g.DrawImage(IconImagelist36x36.Images(LightIcon), intX, intY + 10, 36, 36)
                intX += 44
            End If
            TextRenderer.DrawText(g, Items(i).Name, New Font(Me.Font, FontStyle.Bold), New Point(intX, intY + 8), Me.ForeColor)
            ' The description sits 26 pixels below the row top in a 30-pixel box and is cut with
            ' an ellipsis when it is too wide.
            TextRenderer.DrawText(g, Items(i).Description, Me.Font, New Rectangle(intX, intY + 26, Me.Width - intX, mintITEM_HEIGHT - 26), Color.Gray, TextFormatFlags.EndEllipsis)
        Next
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        MyBase.OnMouseUp(e)
        ' For example, e.Y = 100 gives (100 - 40) \ 56 = 1, the second item. Integer division
        ' truncates toward zero, so header clicks at Y 0–39 also give 0, which is why the next
        ' line checks e.Y itself.
        Dim intIndex As Integer = (e.Y - mintHEADER_HEIGHT) \ mintITEM_HEIGHT
        If e.Y < mintHEADER_HEIGHT OrElse intIndex >= Items.Count Then Exit Sub
        With Items(intIndex)
            RaiseEvent ActionSelected(.Action, .PermissionType, .FeatureID)
        End With
    End Sub
End Class
