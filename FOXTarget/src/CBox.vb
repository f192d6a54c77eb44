Imports FOXEnum

''' <summary>
''' The Box action's frame: a coloured border drawn around every screen for the display time.
''' </summary>
Public Class CBox
    Private mptrHwnd As IntPtr = IntPtr.Zero
    Private menmBoxColor As genmBoxColor = genmBoxColor.Red
    Private menmBoxThickness As genmBoxThickness = genmBoxThickness.Medium
    Private menmBoxTransparency As genmBoxTransparency = genmBoxTransparency.Some
    Private menmBoxDisplayTimeType As genmBoxDisplayTimeType = genmBoxDisplayTimeType.Seconds
    ''' <summary>
    ''' With the default Seconds type and a value of 1, the frame stays up for 1000 ms.
    ''' </summary>
    Private mdblDisplayTime As Double = 1
    Private mobjDiag As FOXDiag.CDiag
    Private mobjRunSettings As FOXCore.CRunSettings

    ''' <summary>Raised once the frames are shown, so the caller can keep its own small window on top.</summary>
    Public Event BringTinyFormToFront()

    Public Property hwnd As IntPtr
        Get
            Return mptrHwnd
        End Get
        Set(value As IntPtr)
            mptrHwnd = value
        End Set
    End Property

    Public Property BoxColor As genmBoxColor
        Get
            Return menmBoxColor
        End Get
        Set(value As genmBoxColor)
            menmBoxColor = value
        End Set
    End Property

    Public Property BoxThickness As genmBoxThickness
        Get
            Return menmBoxThickness
        End Get
        Set(value As genmBoxThickness)
            menmBoxThickness = value
        End Set
    End Property

    Public Property BoxTransparency As genmBoxTransparency
        Get
            Return menmBoxTransparency
        End Get
        Set(value As genmBoxTransparency)
            menmBoxTransparency = value
        End Set
    End Property

    Public Property BoxDisplayTimeType As genmBoxDisplayTimeType
        Get
            Return menmBoxDisplayTimeType
        End Get
        Set(value As genmBoxDisplayTimeType)
            menmBoxDisplayTimeType = value
        End Set
    End Property

    Public Property DisplayTime As Double
        Get
            Return mdblDisplayTime
        End Get
        Set(value As Double)
            mdblDisplayTime = value
        End Set
    End Property

    Public WriteOnly Property Diag As FOXDiag.CDiag
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    Public WriteOnly Property RunSettings As FOXCore.CRunSettings
        Set(value As FOXCore.CRunSettings)
            mobjRunSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the frame on each screen and waits out the display time. False, with strError set,
    ''' when no frame could be shown.
    ''' </summary>
    Public Function DisplayBoxOnAllScreens(ByRef strError As String) As Boolean
        Dim lstForms As New List(Of Form)
        Try
            ' The enum's integer value, floored at 1, times three gives the band width in pixels:
            ' a value of 2 gives 6 pixels, while 0 or a negative value still gives 3.
            Dim intThickness As Integer = Math.Max(1, CInt(menmBoxThickness)) * 3
            For Each objScreen As Screen In Screen.AllScreens
                ' Opacity falls by a quarter for each transparency step above 1: values of 1 or
                ' below give 1.0, and a value of 3 gives 0.5.
                Dim objForm As New Form With {
                    .FormBorderStyle = FormBorderStyle.None, .ShowInTaskbar = False, .TopMost = True,
                    .StartPosition = FormStartPosition.Manual, .Bounds = objScreen.Bounds,
                    .BackColor = BoxDrawingColor(), .Opacity = 1.0 - 0.25 * Math.Max(0, CInt(menmBoxTransparency) - 1)}
                Dim objRegion As New Region(New Rectangle(0, 0, objScreen.Bounds.Width, objScreen.Bounds.Height))
                ' Cutting the inner rectangle out of the full-screen region leaves only a band
                ' intThickness wide on each edge, so the rest of the screen stays visible and
                ' mouse input inside the band reaches the windows beneath.
                objRegion.Exclude(New Rectangle(intThickness, intThickness, objScreen.Bounds.Width - 2 * intThickness, objScreen.Bounds.Height - 2 * intThickness))
                objForm.Region = objRegion
                objForm.Show()
                ' Added only after Show, so the Finally block closes every frame already shown
                ' even if a later screen throws.
                lstForms.Add(objForm)
            Next
            RaiseEvent BringTinyFormToFront()

            ' Milliseconds uses the value as given; any other type is read as seconds, so 1.5
            ' becomes 1500 ms.
            Dim dblMillisecs As Double = If(menmBoxDisplayTimeType = genmBoxDisplayTimeType.Milliseconds, mdblDisplayTime, mdblDisplayTime * 1000)
            Dim objWatch As Stopwatch = Stopwatch.StartNew
            ' Waits on the calling thread, pumping messages with DoEvents so the frames paint and
            ' sleeping 10 ms per pass; a zero or negative time skips the loop.
            While objWatch.ElapsedMilliseconds < dblMillisecs
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
            ' With no screens the list is empty, so the result is False and strError is left as
            ' the caller passed it.
            Return lstForms.Count > 0
        Catch ex As Exception
            strError = ex.Message
            Return False
        Finally
            For Each objForm As Form In lstForms
                objForm.Close()
                objForm.Dispose()
            Next
        End Try
    End Function

    Private Function BoxDrawingColor() As Color
        ' Looks up the enum's name as a known colour; an unknown name gives a colour with alpha 0,
        ' as Transparent does, and both fall back to red.
        Dim objColor As Color = Color.FromName(menmBoxColor.ToString)
        If objColor.A = 0 Then objColor = Color.Red
        Return objColor
    End Function
End Class
