''' <summary>
''' A flat drawn button with an optional icon from MainImageList. As a form's Accept/Cancel button
''' it closes the form with its DialogResult.
''' </summary>
Public Class ccButton
    Inherits Control
    Implements IButtonControl

    ''' <summary>
    ''' Names that share a value act the same: Default, Left, LeftIcon, LeftOfText and
    ''' defButtonIconAlignmentLeft are interchangeable. OnPaint only tests for Center, which draws
    ''' the icon without text.
    ''' </summary>
    Public Enum genmButtonIconAlignment
        [Default] = 0
        Left = 0
        LeftIcon = 0
        LeftOfText = 0
        defButtonIconAlignmentLeft = 0
        Center = 1
        Right = 2
        RightOfText = 2
    End Enum

    ''' <summary>
    ''' OnPaint only tells Left apart from the rest, so Upper_Center and Lower_Center are drawn
    ''' horizontally centred, the same as Center.
    ''' </summary>
    Public Enum genmButtonTextAlignment
        [Default] = 0
        Center = 0
        Middle = 0
        General_Center = 0
        defButtonTextAlignment_Center = 0
        Upper_Center = 1
        Lower_Center = 2
        Left = 3
    End Enum

    ''' <summary>
    ''' The hover and press flags only affect which back colour OnPaint picks.
    ''' </summary>
    Private mblnHovered As Boolean
    Private mblnDown As Boolean

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.Size = New Size(StandardWidth, StandardHeight)
    End Sub

    Public Property BackcolorDown As Color
    Public Property BackcolorHovered As Color
    Public Property BlackedOut As Boolean
    Public Property BlackOutColor As Color
    Public Property CustomBackcolor As Color
    Public Property DialogResult As DialogResult Implements IButtonControl.DialogResult
    Public Property IconAlignment As genmButtonIconAlignment
    Public Property IconKey As String
    Public Property MainImageList As ImageList
    Public Property RightIconKey As String
    Public Property TextAlignment As genmButtonTextAlignment
    Public Property Theme As Object
    Public Property UseAcceptButtonColors As Boolean
    Public Property UseCustomBackColor As Boolean

    ''' <summary>
    ''' The constructor uses these for the initial size, and ccButtonBar uses them to place each
    ''' button, so changing them changes the layout of every bar.
    ''' </summary>
    Public ReadOnly Property StandardHeight As Integer
        Get
            Return 30
        End Get
    End Property

    Public ReadOnly Property StandardWidth As Integer
        Get
            Return 83
        End Get
    End Property

    ''' <summary>
    ''' Nothing is drawn differently for a form's default button, so this notification is ignored.
    ''' </summary>
    Public Sub NotifyDefault(value As Boolean) Implements IButtonControl.NotifyDefault
    End Sub

    ''' <summary>
    ''' This goes through OnClick, so a blacked-out button ignores PerformClick just as it ignores a
    ''' mouse click.
    ''' </summary>
    Public Sub PerformClick() Implements IButtonControl.PerformClick
        Me.OnClick(EventArgs.Empty)
    End Sub

    Protected Overrides Sub OnClick(e As EventArgs)
        ' Returning before MyBase.OnClick means that, while BlackedOut, neither the form's
        ' DialogResult is set nor the Click event raised.
        If BlackedOut Then Exit Sub
        Dim frmParent As Form = Me.FindForm()
        ' Setting a modal form's DialogResult to anything other than None closes it. With None the
        ' form stays open and only Click fires.
        If frmParent IsNot Nothing AndAlso Me.DialogResult <> DialogResult.None Then frmParent.DialogResult = Me.DialogResult
        MyBase.OnClick(e)
    End Sub

    Protected Overrides Sub OnMouseEnter(e As EventArgs)
        mblnHovered = True
        Me.Invalidate()
        MyBase.OnMouseEnter(e)
    End Sub

    Protected Overrides Sub OnMouseLeave(e As EventArgs)
        mblnHovered = False
        ' The pressed flag is cleared here too, so a press dragged off the button does not stay
        ' drawn as pressed.
        mblnDown = False
        Me.Invalidate()
        MyBase.OnMouseLeave(e)
    End Sub

    Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
        mblnDown = True
        Me.Invalidate()
        MyBase.OnMouseDown(e)
    End Sub

    Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
        mblnDown = False
        Me.Invalidate()
        MyBase.OnMouseUp(e)
    End Sub

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        ' The base colour is CustomBackcolor when UseCustomBackColor is set, otherwise steel blue
        ' for accept buttons and light grey for all others.
        Dim clrBack As Color = If(UseCustomBackColor, CustomBackcolor, If(UseAcceptButtonColors, Color.SteelBlue, Color.Gainsboro))
        ' A press takes priority over a hover. An unset (empty) colour falls through, so hovering
        ' with no BackcolorHovered gives the base colour darkened by 5%.
        If mblnDown AndAlso Not BackcolorDown.IsEmpty Then
            clrBack = BackcolorDown
        ElseIf mblnHovered AndAlso Not BackcolorHovered.IsEmpty Then
            clrBack = BackcolorHovered
        ElseIf mblnHovered Or mblnDown Then
            clrBack = ControlPaint.Dark(clrBack, 0.05F)
        End If
        ' Accept buttons always draw white text, whatever ForeColor is.
        ButtonPainter.Paint(e.Graphics, Me, clrBack, If(UseAcceptButtonColors, Color.White, Me.ForeColor), MainImageList, IconKey, IconAlignment = genmButtonIconAlignment.Center, TextAlignment = genmButtonTextAlignment.Left)
        ' Disabled and blacked-out buttons are both shown by washing the finished drawing with
        ' translucent white (alpha 120).
        If BlackedOut OrElse Not Me.Enabled Then
            Using objBrush As New SolidBrush(Color.FromArgb(120, Color.White))
                e.Graphics.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub
End Class

''' <summary>The plain drawing ccButton, ccInfoButton and the button bars share.</summary>
Friend Module ButtonPainter
    ''' <summary>
    ''' Draws in three steps: fill, then icon, then text. An empty or fully transparent back colour
    ''' skips the fill, so the parent shows through.
    ''' </summary>
    Friend Sub Paint(g As Graphics, objControl As Control, clrBack As Color, clrFore As Color, objImages As ImageList, strIconKey As String, blnIconOnly As Boolean, blnTextLeft As Boolean)
        If Not clrBack.IsEmpty AndAlso clrBack.A > 0 Then
            Using objBrush As New SolidBrush(clrBack)
                g.FillRectangle(objBrush, objControl.ClientRectangle)
            End Using
        End If
        Dim rectText As Rectangle = objControl.ClientRectangle
        ' A missing image list, an empty key, or a key not in the list draws no icon and leaves
        ' the whole client area for the text.
        If objImages IsNot Nothing AndAlso Not String.IsNullOrEmpty(strIconKey) AndAlso objImages.Images.ContainsKey(strIconKey) Then
            Dim objImage As Image = objImages.Images(strIconKey)
            ' When the button has no text, or is icon-only, the icon is centred; otherwise it sits
            ' 6 px from the left edge.
            Dim intX As Integer = If(blnIconOnly OrElse objControl.Text = String.Empty, (objControl.Width - objImage.Width) \ 2, 6)
            g.DrawImage(objImage, intX, (objControl.Height - objImage.Height) \ 2)
            If blnIconOnly Then Exit Sub
            ' The text then starts 4 px past the icon. For example, a 16 px icon on an 83 px
            ' button leaves a 57 px text area starting at x = 26.
            If intX = 6 Then rectText = New Rectangle(objImage.Width + 10, 0, Math.Max(0, objControl.Width - objImage.Width - 10), objControl.Height)
        End If
        TextRenderer.DrawText(g, objControl.Text, objControl.Font, rectText, clrFore,
                              TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis Or If(blnTextLeft, TextFormatFlags.Left, TextFormatFlags.HorizontalCenter))
    End Sub
End Module
