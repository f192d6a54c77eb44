''' <summary>
''' The PDF engine the report draws with: PDFsharp's document and drawing types under the names the
''' report uses, taking the System.Drawing brushes, colours, images and rectangles it passes.
''' </summary>
Namespace Global.FOXPDFEngine.Pdf

    Public Class PdfDocument
        ''' <summary>
        ''' Holds one PDFsharp document for the wrapper's whole life. Pages come from AddPage, and
        ''' the bytes come from the first call to Save.
        ''' </summary>
        Private ReadOnly mobjDocument As New PdfSharp.Pdf.PdfDocument
        ''' <summary>
        ''' Starts as Nothing and is filled by the first Save only. Pages added or drawn after that
        ''' first save never reach a file.
        ''' </summary>
        Private mabytSaved As Byte()

        ''' <summary>
        ''' Runs once, before the first PdfDocument is created, and installs CFontResolver only if
        ''' no resolver is set yet. An XFont built before any PdfDocument exists does not get the
        ''' DejaVu mapping from this line.
        ''' </summary>
        Shared Sub New()
            If PdfSharp.Fonts.GlobalFontSettings.FontResolver Is Nothing Then PdfSharp.Fonts.GlobalFontSettings.FontResolver = New Drawing.CFontResolver
        End Sub

        Public ReadOnly Property Info As PdfSharp.Pdf.PdfDocumentInformation
            Get
                Return mobjDocument.Info
            End Get
        End Property

        Public ReadOnly Property PageCount As Integer
            Get
                Return mobjDocument.PageCount
            End Get
        End Property

        ''' <summary>
        ''' Builds new wrappers over the current pages on each read. The list is a snapshot: adding
        ''' to it or removing from it leaves the document unchanged.
        ''' </summary>
        Public ReadOnly Property Pages As List(Of PdfPage)
            Get
                Return mobjDocument.Pages.Cast(Of PdfSharp.Pdf.PdfPage).Select(Function(p) New PdfPage(p)).ToList
            End Get
        End Property

        Public Function AddPage() As PdfPage
            ' The returned wrapper shares the PDFsharp page, so drawing on it through
            ' XGraphics.FromPdfPage draws on this document.
            Return New PdfPage(mobjDocument.AddPage())
        End Function

        ''' <summary>Writes the document to strPath; a later save writes the same file again.</summary>
        Public Sub Save(ByVal strPath As String)
            ' Serialises only once. Every later call reuses the cached bytes, whatever path it is
            ' given.
            If mabytSaved Is Nothing Then
                Using objStream As New IO.MemoryStream
                    ' False leaves the memory stream open; the Using block disposes it after the
                    ' bytes are copied out.
                    mobjDocument.Save(objStream, False)
                    mabytSaved = objStream.ToArray
                End Using
            End If
            ' Creates the file or overwrites an existing one with the cached bytes.
            IO.File.WriteAllBytes(strPath, mabytSaved)
        End Sub
    End Class

    Public Class PdfPage
        ''' <summary>
        ''' Friend so that XGraphics can reach the underlying PDFsharp page while callers outside
        ''' the assembly cannot.
        ''' </summary>
        Friend ReadOnly Page As PdfSharp.Pdf.PdfPage

        Friend Sub New(ByVal objPage As PdfSharp.Pdf.PdfPage)
            Page = objPage
        End Sub

        Public ReadOnly Property Width As PdfSharp.Drawing.XUnit
            Get
                Return Page.Width
            End Get
        End Property

        Public ReadOnly Property Height As PdfSharp.Drawing.XUnit
            Get
                Return Page.Height
            End Get
        End Property
    End Class

End Namespace

Namespace Global.FOXPDFEngine.Pdf.Printing

    ''' <summary>Prints a PDF file on the default printer through the system's lp command.</summary>
    Public Class PdfFilePrinter
        ''' <summary>
        ''' Returns True only when lp exits with code 0 within 30 seconds. A timeout, a non-zero
        ''' code, or any exception (for example no lp on the machine) gives False.
        ''' </summary>
        Public Function Print(ByVal strFile As String) As Boolean
            Try
                ' The path is wrapped in quotes so a name containing spaces reaches lp as one
                ' argument.
                Using objProcess As Process = Process.Start(New ProcessStartInfo("lp", """" & strFile & """") With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
                    ' Waits at most 30000 ms. If lp is still running then, HasExited is False and
                    ' the process is left running.
                    objProcess.WaitForExit(30000)
                    Return objProcess.HasExited AndAlso objProcess.ExitCode = 0
                End Using
            Catch
                Return False
            End Try
        End Function
    End Class

End Namespace

Namespace Global.FOXPDFEngine.Drawing

    ''' <summary>
    ''' Each member takes its PDFsharp XFontStyleEx value, so the CType in XFont's constructor maps
    ''' it one to one.
    ''' </summary>
    Public Enum XFontStyle
        Regular = PdfSharp.Drawing.XFontStyleEx.Regular
        Bold = PdfSharp.Drawing.XFontStyleEx.Bold
        Italic = PdfSharp.Drawing.XFontStyleEx.Italic
        BoldItalic = PdfSharp.Drawing.XFontStyleEx.BoldItalic
        Underline = PdfSharp.Drawing.XFontStyleEx.Underline
        Strikeout = PdfSharp.Drawing.XFontStyleEx.Strikeout
    End Enum

    ''' <summary>
    ''' Declared in the same order as PDFsharp's XStringAlignment (0, 1, 2), which the cast in
    ''' XStringFormat.ToFormat depends on.
    ''' </summary>
    Public Enum XStringAlignment
        Near
        Center
        Far
    End Enum

    ''' <summary>
    ''' Its implicit values 0 to 3 must line up with PDFsharp's XLineAlignment for the cast in
    ''' ToFormat.
    ''' </summary>
    Public Enum XLineAlignment
        Near
        Center
        Far
        BaseLine
    End Enum

    Public Enum XSmoothingMode
        [Default] = PdfSharp.Drawing.XSmoothingMode.Default
        HighSpeed = PdfSharp.Drawing.XSmoothingMode.HighSpeed
        HighQuality = PdfSharp.Drawing.XSmoothingMode.HighQuality
        None = PdfSharp.Drawing.XSmoothingMode.None
        AntiAlias = PdfSharp.Drawing.XSmoothingMode.AntiAlias
    End Enum

    ''' <summary>
    ''' A plain copy of PDFsharp's size, filled by MeasureString.
    ''' </summary>
    Public Structure XSize
        Public Width As Double
        Public Height As Double
    End Structure

    Public Class XFont
        Friend ReadOnly Font As PdfSharp.Drawing.XFont

        Public Sub New(ByVal strFamily As String, ByVal dblSize As Double, Optional ByVal venmStyle As XFontStyle = XFontStyle.Regular)
            Font = New PdfSharp.Drawing.XFont(strFamily, dblSize, CType(venmStyle, PdfSharp.Drawing.XFontStyleEx))
        End Sub
    End Class

    Public Class XBrush
        Friend ReadOnly Brush As PdfSharp.Drawing.XBrush

        ''' <summary>
        ''' Private, so every XBrush comes from the widening conversion below.
        ''' </summary>
        Private Sub New(ByVal objColor As Color)
            Brush = New PdfSharp.Drawing.XSolidBrush(ToXColor(objColor))
        End Sub

        ''' <summary>
        ''' Lets the report pass System.Drawing brushes directly. Only a SolidBrush keeps its
        ''' colour; any other brush (gradient, texture) or Nothing is drawn black. Brushes.Red, for
        ''' example, becomes a solid brush of A 255, R 255, G 0, B 0.
        ''' </summary>
        Public Shared Widening Operator CType(ByVal objBrush As Brush) As XBrush
            Dim objSolid As SolidBrush = TryCast(objBrush, SolidBrush)
            Return New XBrush(If(objSolid Is Nothing, Color.Black, objSolid.Color))
        End Operator

        Friend Shared Function ToXColor(ByVal objColor As Color) As PdfSharp.Drawing.XColor
            ' Alpha is copied too, so a semi-transparent GDI colour stays semi-transparent in the
            ' PDF.
            Return PdfSharp.Drawing.XColor.FromArgb(objColor.A, objColor.R, objColor.G, objColor.B)
        End Function
    End Class

    Public Class XPen
        Friend ReadOnly Pen As PdfSharp.Drawing.XPen

        Public Sub New(ByVal objColor As Color, ByVal dblWidth As Double)
            ' Colour goes through the same ARGB conversion as brushes; the width is handed
            ' unchanged to PDFsharp.
            Pen = New PdfSharp.Drawing.XPen(XBrush.ToXColor(objColor), dblWidth)
        End Sub
    End Class

    Public Class XStringFormat
        Public Property Alignment As XStringAlignment = XStringAlignment.Near
        Public Property LineAlignment As XLineAlignment = XLineAlignment.Near

        ''' <summary>
        ''' Builds a new PDFsharp format on each call, so changing these properties later affects
        ''' only later draws.
        ''' </summary>
        Friend Function ToFormat() As PdfSharp.Drawing.XStringFormat
            Return New PdfSharp.Drawing.XStringFormat With {
                .Alignment = CType(Alignment, PdfSharp.Drawing.XStringAlignment),
                .LineAlignment = CType(LineAlignment, PdfSharp.Drawing.XLineAlignment)}
        End Function
    End Class

    Public Class XImage
        Friend ReadOnly Image As PdfSharp.Drawing.XImage

        ''' <summary>
        ''' Private, so images enter only through FromGdiPlusImage or the conversion from Image.
        ''' </summary>
        Private Sub New(ByVal objImage As PdfSharp.Drawing.XImage)
            Image = objImage
        End Sub

        Public Property Interpolate As Boolean
            Get
                Return Image.Interpolate
            End Get
            Set(value As Boolean)
                Image.Interpolate = value
            End Set
        End Property

        Public ReadOnly Property PixelWidth As Integer
            Get
                Return Image.PixelWidth
            End Get
        End Property

        ''' <summary>
        ''' Re-encodes any GDI+ image as PNG in memory and lets PDFsharp load that.
        ''' </summary>
        Public Shared Function FromGdiPlusImage(ByVal objImage As Image) As XImage
            Dim objStream As New IO.MemoryStream
            objImage.Save(objStream, Imaging.ImageFormat.Png)
            ' Save leaves the position at the end of the stream; without the rewind PDFsharp would
            ' start reading past the image data.
            objStream.Position = 0
            Return New XImage(PdfSharp.Drawing.XImage.FromStream(objStream))
        End Function

        Public Shared Widening Operator CType(ByVal objImage As Image) As XImage
            Return FromGdiPlusImage(objImage)
        End Operator
    End Class

    Public Class XGraphics : Implements IDisposable
        Private ReadOnly mobjGraphics As PdfSharp.Drawing.XGraphics

        ''' <summary>
        ''' Private; FromPdfPage is the only way to get an instance.
        ''' </summary>
        Private Sub New(ByVal objGraphics As PdfSharp.Drawing.XGraphics)
            mobjGraphics = objGraphics
        End Sub

        ''' <summary>
        ''' Graphics drawn through the result land on the page wrapped by objPage.
        ''' </summary>
        Public Shared Function FromPdfPage(ByVal objPage As Pdf.PdfPage) As XGraphics
            Return New XGraphics(PdfSharp.Drawing.XGraphics.FromPdfPage(objPage.Page))
        End Function

        Public Property SmoothingMode As XSmoothingMode
            Get
                Return CType(mobjGraphics.SmoothingMode, XSmoothingMode)
            End Get
            Set(value As XSmoothingMode)
                mobjGraphics.SmoothingMode = CType(value, PdfSharp.Drawing.XSmoothingMode)
            End Set
        End Property

        Public Sub DrawString(ByVal strText As String, ByVal objFont As XFont, ByVal objBrush As XBrush, ByVal objRect As RectangleF, Optional ByVal objFormat As XStringFormat = Nothing)
            ' Null or empty text is skipped, so PDFsharp is never asked to draw it.
            If String.IsNullOrEmpty(strText) Then Exit Sub
            ' Without a format, a new XStringFormat (Near, Near) is used, placing text at the
            ' rectangle's top-left.
            mobjGraphics.DrawString(strText, objFont.Font, objBrush.Brush, ToXRect(objRect), If(objFormat, New XStringFormat).ToFormat)
        End Sub

        Public Sub DrawString(ByVal strText As String, ByVal objFont As XFont, ByVal objBrush As XBrush, ByVal objPoint As PointF, Optional ByVal objFormat As XStringFormat = Nothing)
            If String.IsNullOrEmpty(strText) Then Exit Sub
            ' The PointF coordinates widen from Single to Double on the way to PDFsharp.
            mobjGraphics.DrawString(strText, objFont.Font, objBrush.Brush, objPoint.X, objPoint.Y, If(objFormat, New XStringFormat).ToFormat)
        End Sub

        Public Function MeasureString(ByVal strText As String, ByVal objFont As XFont, Optional ByVal objFormat As XStringFormat = Nothing) As XSize
            ' Null text is measured as the empty string. Only text and font feed the result, so
            ' the format passed here has no effect on it.
            Dim objSize As PdfSharp.Drawing.XSize = mobjGraphics.MeasureString(If(strText, String.Empty), objFont.Font)
            Return New XSize With {.Width = objSize.Width, .Height = objSize.Height}
        End Function

        Public Sub DrawImage(ByVal objImage As XImage, ByVal objRect As RectangleF)
            mobjGraphics.DrawImage(objImage.Image, ToXRect(objRect))
        End Sub

        Public Sub DrawRectangle(ByVal objBrush As XBrush, ByVal objRect As RectangleF)
            ' Fills the rectangle with the brush; no outline is drawn.
            mobjGraphics.DrawRectangle(objBrush.Brush, ToXRect(objRect))
        End Sub

        Public Sub DrawRectangle(ByVal objBrush As XBrush, ByVal dblX As Double, ByVal dblY As Double, ByVal dblWidth As Double, ByVal dblHeight As Double)
            mobjGraphics.DrawRectangle(objBrush.Brush, dblX, dblY, dblWidth, dblHeight)
        End Sub

        Public Sub DrawLine(ByVal objPen As XPen, ByVal objStart As PointF, ByVal objEnd As PointF)
            ' Draws with the pen's colour and width between the two points.
            mobjGraphics.DrawLine(objPen.Pen, objStart.X, objStart.Y, objEnd.X, objEnd.Y)
        End Sub

        Public Sub DrawEllipse(ByVal objBrush As XBrush, ByVal dblX As Double, ByVal dblY As Double, ByVal dblWidth As Double, ByVal dblHeight As Double)
            ' Fills the ellipse inscribed in the given box; no outline is drawn.
            mobjGraphics.DrawEllipse(objBrush.Brush, dblX, dblY, dblWidth, dblHeight)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Releases the PDFsharp graphics for the page; call it when drawing on that page is
            ' done.
            mobjGraphics.Dispose()
        End Sub

        ''' <summary>
        ''' A System.Drawing rectangle may have a negative width or height (the report gives its target
        ''' line one); PDFsharp's may not, so such a side counts as 0 and text starts at the left edge.
        ''' </summary>
        Private Shared Function ToXRect(ByVal objRect As RectangleF) As PdfSharp.Drawing.XRect
            ' For example, RectangleF(100, 50, -20, 12) becomes XRect(100, 50, 0, 12).
            Return New PdfSharp.Drawing.XRect(objRect.X, objRect.Y, Math.Max(0, objRect.Width), Math.Max(0, objRect.Height))
        End Function
    End Class

    ''' <summary>
    ''' Maps the report's font families (Segoe UI, Verdana, Times New Roman and the rest) to the
    ''' DejaVu fonts of the machine (Debian's fonts-dejavu).
    ''' </summary>
    Friend Class CFontResolver : Implements PdfSharp.Fonts.IFontResolver
        ''' <summary>
        ''' GetFont expects each face as a .ttf file in this folder.
        ''' </summary>
        Private Const mstrFONT_FOLDER As String = "/usr/share/fonts/truetype/dejavu/"

        Public Function ResolveTypeface(ByVal strFamilyName As String, ByVal blnBold As Boolean, ByVal blnItalic As Boolean) As PdfSharp.Fonts.FontResolverInfo Implements PdfSharp.Fonts.IFontResolver.ResolveTypeface
            ' Any family whose name contains "Times", in any case, maps to the serif face. Every
            ' other family maps to the sans face.
            Dim strFace As String = If(strFamilyName.IndexOf("Times", StringComparison.OrdinalIgnoreCase) >= 0, "DejaVuSerif", "DejaVuSans")
            If blnBold Then strFace &= "-Bold"
            ' Bold picks a real bold file, while italic is passed as the simulate-italic flag. So
            ' "Times New Roman", bold and italic, resolves to DejaVuSerif-Bold with a slanted
            ' rendering.
            Return New PdfSharp.Fonts.FontResolverInfo(strFace, False, blnItalic)
        End Function

        Public Function GetFont(ByVal strFaceName As String) As Byte() Implements PdfSharp.Fonts.IFontResolver.GetFont
            ' For DejaVuSerif-Bold this reads
            ' /usr/share/fonts/truetype/dejavu/DejaVuSerif-Bold.ttf. A missing file throws from
            ' ReadAllBytes.
            Return IO.File.ReadAllBytes(mstrFONT_FOLDER & strFaceName & ".ttf")
        End Function
    End Class

End Namespace
