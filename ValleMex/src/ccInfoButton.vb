''' <summary>
''' A drawn status button: text and/or an icon on a coloured block. A press raises MouseDownEvent.
''' </summary>
Public Class ccInfoButton
    Inherits Control

    ''' <summary>
    ''' Color and Fill_Solid share a value. Color draws only the coloured block with no icon, while
    ''' Image draws the icon with no back fill.
    ''' </summary>
    Public Enum genmButtonType
        Button = 0
        Color = 1
        Fill_Solid = 1
        Image = 2
        ColorAndImage = 3
    End Enum

    Public Enum genmButtonColorProperty
        Primary = 0
        Secondary = 1
        Tertiary = 2
        Block = 3
        BackcolorLabel = 4
        BackcolorHovered = 5
        BackcolorDown = 6
        ForecolorHovered = 7
        ForecolorDown = 8
    End Enum

    Public Enum genmButtonIconAlignment
        LeftOfText = 0
        Center = 1
        RightOfText = 2
    End Enum

    ''' <summary>
    ''' Only Left changes the drawing; every other value centres the text.
    ''' </summary>
    Public Enum genmButtonTextAlignment
        Center = 0
        General_Center = 0
        Upper_Center = 1
        Lower_Center = 2
        Left = 3
    End Enum

    ''' <summary>
    ''' Raised from OnMouseDown, so it fires on press rather than release, and not at all while
    ''' BlackedOut. The base MouseDown event still fires either way.
    ''' </summary>
    Public Event MouseDownEvent(sender As Object, e As EventArgs)

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property BackcolorDown As Color
    Public Property BackcolorHovered As Color
    Public Property BlackedOut As Boolean
    Public Property BlackOutColor As Color
    Public Property ButtonType As genmButtonType
    Public Property ColorProperty As genmButtonColorProperty
    Public Property DividerLineColor As Color
    Public Property IconAlignment As genmButtonIconAlignment
    Public Property IconKey As String
    Public Property MainImageList As ImageList
    Public Property TextAlignment As genmButtonTextAlignment
    Public Property Theme As Object

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        If Not BlackedOut Then RaiseEvent MouseDownEvent(Me, e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' An Image button gets an empty back colour, which ButtonPainter treats as no fill.
        Dim clrBack As Color = If(ButtonType = genmButtonType.Image, Color.Empty, Me.BackColor)
        ' A Color button passes no image list, so no icon is drawn. The icon replaces the text
        ' only for an Image button with Center alignment.
        ButtonPainter.Paint(e.Graphics, Me, clrBack, Me.ForeColor, If(ButtonType = genmButtonType.Color, Nothing, MainImageList), IconKey,
                            IconAlignment = genmButtonIconAlignment.Center AndAlso ButtonType = genmButtonType.Image, TextAlignment = genmButtonTextAlignment.Left)
        If Not DividerLineColor.IsEmpty Then
            Using objPen As New Pen(DividerLineColor)
                ' The divider is a 1 px line along the right edge, drawn only when a colour is
                ' set.
                e.Graphics.DrawLine(objPen, Me.Width - 1, 0, Me.Width - 1, Me.Height)
            End Using
        End If
        ' A blacked-out button is shown by a translucent white wash over everything drawn before
        ' it.
        If BlackedOut Then
            Using objBrush As New SolidBrush(Color.FromArgb(120, Color.White))
                e.Graphics.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub
End Class
