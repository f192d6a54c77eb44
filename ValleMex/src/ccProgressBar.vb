''' <summary>
''' A drawn progress bar from MinValue to MaxValue with an optional text.
''' </summary>
Public Class ccProgressBar
    Inherits Control

    ''' <summary>
    ''' Names that share a value are interchangeable. Amber, color_Yellow and genmColorMode3_Orange
    ''' all draw orange, and Custom, SetValueBarColor and User all use ValueBarColor.
    ''' </summary>
    Public Enum genmColorMode
        Primary = 0
        Secondary = 1
        Block = 2
        Green = 3
        Amber = 4
        color_Yellow = 4
        genmColorMode3_Orange = 4
        Red = 5
        color_Red = 5
        genmColorMode4_Red = 5
        color_Grey = 6
        Custom = 7
        SetValueBarColor = 7
        User = 7
    End Enum

    ''' <summary>
    ''' Normal and PercentComplete share a value and both show a percentage; Number shows the raw
    ''' Value instead.
    ''' </summary>
    Public Enum genmDisplayTextStyle
        NoDisplay = 0
        Normal = 1
        PercentComplete = 1
        Number = 2
    End Enum

    ''' <summary>
    ''' Inside and Over both draw the text on the bar. Below makes the bar half height and puts the
    ''' text in the lower half.
    ''' </summary>
    Public Enum genmDisplayTextLocation
        Inside = 0
        Over = 0
        Below = 1
    End Enum

    Private mintValue As Integer
    ''' <summary>
    ''' Empty means there is no override, so the base control paints its own background.
    ''' </summary>
    Private mclrParentBackcolor As Color = Color.Empty

    Public Sub New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Public Property BlackedOut As Boolean
    Public Property BlackOutColor As Color
    Public Property ColorMode As genmColorMode
    Public Property DisplayTextForecolor As Color = Color.Black
    Public Property DisplayTextLocation As genmDisplayTextLocation
    Public Property DisplayTextStyle As genmDisplayTextStyle
    Public Property MaxValue As Integer = 100
    Public Property MinValue As Integer
    Public Property TextPrefix As String = String.Empty
    Public Property TextSuffix As String = String.Empty
    Public Property Theme As Object
    Public Property TrackColor As Color = Color.Gainsboro
    Public Property ValueBarColor As Color = Color.SteelBlue

    Public Property Value As Integer
        Get
            Return mintValue
        End Get
        Set(value As Integer)
            ' The value is clamped only when it is set, so changing MinValue or MaxValue later
            ' does not re-clamp it. For example, with a range of 0 to 100, setting 150 stores 100.
            mintValue = Math.Max(MinValue, Math.Min(MaxValue, value))
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>Paints the area around the bar in clrBackcolor instead of the parent's colour.</summary>
    Public Sub OverrideParentBackcolor(blnOverride As Boolean, clrBackcolor As Color)
        ' Passing False returns to the default background.
        mclrParentBackcolor = If(blnOverride, clrBackcolor, Color.Empty)
        Me.Invalidate()
    End Sub

    Friend Shared Function ModeColor(venmMode As genmColorMode, clrCustom As Color) As Color
        Select Case venmMode
            Case genmColorMode.Green : Return Color.SeaGreen
            Case genmColorMode.Amber : Return Color.Orange
            Case genmColorMode.Red : Return Color.Firebrick
            Case genmColorMode.color_Grey : Return Color.Gray
            Case genmColorMode.Secondary : Return Color.SlateGray
            Case genmColorMode.Block : Return Color.Black
            Case genmColorMode.Custom : Return clrCustom
            ' Primary, and any value without a case of its own, gives steel blue.
            Case Else : Return Color.SteelBlue
        End Select
    End Function

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim g As Graphics = e.Graphics
        ' The control is cleared first so the override colour shows wherever the bar does not
        ' cover, which is the lower half when the text sits below.
        If Not mclrParentBackcolor.IsEmpty Then g.Clear(mclrParentBackcolor)
        Dim intBarHeight As Integer = If(DisplayTextLocation = genmDisplayTextLocation.Below, Me.Height \ 2, Me.Height)
        Dim rectBar As New Rectangle(0, 0, Me.Width, intBarHeight)
        Using objBrush As New SolidBrush(TrackColor)
            g.FillRectangle(objBrush, rectBar)
        End Using
        ' Kept at least 1 so that equal MinValue and MaxValue do not cause a division by zero.
        Dim intRange As Integer = Math.Max(1, MaxValue - MinValue)
        Using objBrush As New SolidBrush(ModeColor(ColorMode, ValueBarColor))
            ' The width is widened to Long before multiplying to avoid overflow. With Width 200, a
            ' range of 0 to 100 and Value 37, the filled part is 200 * 37 \ 100 = 74 px.
            g.FillRectangle(objBrush, 0, 0, CInt(Me.Width * CLng(mintValue - MinValue) \ intRange), intBarHeight)
        End Using
        If DisplayTextStyle <> genmDisplayTextStyle.NoDisplay Then
            ' The same example gives 100 * 37 \ 100 = "37%". Integer division rounds down, so a
            ' Value of 999 in a range of 0 to 1000 shows as 99%.
            Dim strText As String = If(DisplayTextStyle = genmDisplayTextStyle.Number, mintValue.ToString(), CInt(100L * (mintValue - MinValue) \ intRange).ToString() & "%")
            Dim rectText As Rectangle = If(DisplayTextLocation = genmDisplayTextLocation.Below, New Rectangle(0, intBarHeight, Me.Width, Me.Height - intBarHeight), rectBar)
            TextRenderer.DrawText(g, TextPrefix & strText & TextSuffix, Me.Font, rectText, DisplayTextForecolor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
        End If
        If BlackedOut Then
            ' A blacked-out bar is darkened by an almost opaque black wash (alpha 200), unlike the
            ' white wash used by the buttons.
            Using objBrush As New SolidBrush(Color.FromArgb(200, Color.Black))
                g.FillRectangle(objBrush, Me.ClientRectangle)
            End Using
        End If
    End Sub
End Class
