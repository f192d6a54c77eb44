' Builds PDF reports of a project's tasks, variables, credentials or lookup lists, then prints the
' result, saves it to a chosen path or opens it in the default viewer. CreateReport is the entry
' point: it starts a fresh PdfDocument, titles it, draws a banner block, then a header and rows
' for each item, and finally stamps footers on every page before saving. Vertical space is handed
' out by AllocateBlock, which owns the shared mobjCurrentPage and its UsedUnits counter and opens
' a new page, with a logo, when a block does not fit. Project, LanguageEngine, ImageList and Theme
' must be set before CreateReport, because the drawing methods read them without checks. The
' methods trap errors by tracing them, printing them and resuming at the next statement, so a
' failed step leaves a partial report rather than stopping it.
Imports FOXDiag

Partial Public Class CReport
    Implements IDisposable

    ''' <summary>
    ''' Lower bound, in points, for the action-name column in task rows. DrawTasksReportGridRow
    ''' widens its measured column to at least this, so a task whose longest action name measures 40
    ''' points still gets a 65-point column.
    ''' </summary>
    Private Const mintMIN_ACTIONNAME_COLWIDTH As Integer = 65
    ''' <summary>
    ''' Horizontal step for each nesting level in task rows. An action two levels deep starts 2 × 17
    ''' = 34 points further right than an action at level 0.
    ''' </summary>
    Private Const mintINDENT_WIDTH As Integer = 17
    Private Const mintLINENUMBER_COLUMN_WIDTH As Integer = 20

    Private mobjProject As FOXProject.CProject
    Private mobjTheme As FOXThemes.CTheme
    Private mobjImageList As ImageList
    Private mobjLanguage As FOXLanguage.CLanguage
    ''' <summary>
    ''' The page being filled, or Nothing before the first allocation of a run. AllocateBlock
    ''' creates it and replaces it at each page break. DrawTasksReportTaskHeader,
    ''' DrawTasksReportGridRow, DrawFooters and the variable loop in CreateReport read it directly,
    ''' so some block must already have been allocated before they run.
    ''' </summary>
    Private mobjCurrentPage As CReportPage
    ''' <summary>
    ''' The document that receives every page. CreateReport replaces it at the start of each run, so
    ''' pages from an earlier report are not carried into the next one.
    ''' </summary>
    Private objPdfDocument As New FOXPDFEngine.Pdf.PdfDocument()
    ''' <summary>
    ''' Width in points of the Name column in the variable, credential and list grids. The type and
    ''' value columns of the variable grid are placed from its right edge, so changing it moves
    ''' those columns in both the header and the rows.
    ''' </summary>
    Private mintNameWidth As Integer = 100

    ''' <summary>
    ''' Tracer used by the error handlers. When it is Nothing or tracing is off, errors are still
    ''' printed through MyPrintErr but are not traced.
    ''' </summary>
    Public Property Diag As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Source of every icon in the report. Images are looked up by key through IndexOfKey, which
    ''' returns -1 for a key the list does not hold, so the keys used below (REPORTICON_DATE,
    ''' REPORTICON_FILE, START_DARK, ERRORTASK_DARK, LOCK, BOOKMARK, BREAKPOINT) need to be present.
    ''' </summary>
    Public Property ImageList As ImageList
        Get
            Return mobjImageList
        End Get
        Set(value As ImageList)
            mobjImageList = value
        End Set
    End Property

    ''' <summary>
    ''' Supplies every caption through Lang with a REPORT_ key. This covers the document title, the
    ''' singular and plural count captions, and the page-of template used by DrawFooters.
    ''' </summary>
    Public Property LanguageEngine As FOXLanguage.CLanguage
        Get
            Return mobjLanguage
        End Get
        Set(value As FOXLanguage.CLanguage)
            mobjLanguage = value
        End Set
    End Property

    ''' <summary>
    ''' The project whose current task group, variables, credentials, lookup lists and action
    ''' definitions the report walks.
    ''' </summary>
    Public Property Project As FOXProject.CProject
        Get
            Return mobjProject
        End Get
        Set(value As FOXProject.CProject)
            mobjProject = value
        End Set
    End Property

    ''' <summary>
    ''' Read only for the action colour swatches in task rows. DrawTasksReportGridRow switches it to
    ''' the report theme to read a colour and then switches it back.
    ''' </summary>
    Public Property Theme As FOXThemes.CTheme
        Get
            Return mobjTheme
        End Get
        Set(value As FOXThemes.CTheme)
            mobjTheme = value
        End Set
    End Property

#Region " Public Methods "

    ''' <summary>
    ''' Draws a report of the chosen type and delivers it. blnPrint takes precedence over
    ''' strSavePath, and with neither set the temporary file is opened in the default viewer.
    ''' Whichever delivery applies, the document is first written to the temporary file.
    ''' </summary>
    Public Sub CreateReport(ByVal venmReportType As FOXEnum.genmReportType, Optional blnPrint As Boolean = False, Optional ByVal strSavePath As String = "")

        Dim strTempFile As String = String.Empty

        ' The handler resumes at the next statement, so a failing drawing step is logged and the
        ' run continues with the step after it.
        On Error GoTo eh

        ' The temporary file has a fixed name in the user's temp folder, so each run overwrites
        ' the file the previous run left there.
        strTempFile = FileIO.FileSystem.CombinePath(IO.Path.GetTempPath, "Temp.pdf")

        ' Each run starts with a new document and allocates its first page afresh.
        objPdfDocument = New FOXPDFEngine.Pdf.PdfDocument()
        mobjCurrentPage = Nothing

        ' The title only sets the document's metadata. The dictionary type has no case here, so it
        ' keeps the document's default title while sharing the variable body below.
        Select Case venmReportType
            Case FOXEnum.genmReportType.gintREPORTTYPE_TASK
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_TASKREPORT", FOXEnum.genmLanguage.Lng_Language)
            Case FOXEnum.genmReportType.gintREPORTTYPE_VARIABLE
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_VARIABLEREPORT", FOXEnum.genmLanguage.Lng_Language)
            Case FOXEnum.genmReportType.gintREPORTTYPE_CREDENTIAL
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_CREDENTIALREPORT", FOXEnum.genmLanguage.Lng_Language)
            Case FOXEnum.genmReportType.gintREPORTTYPE_LIST
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_LISTREPORT", FOXEnum.genmLanguage.Lng_Language)
            Case FOXEnum.genmReportType.gintREPORTTYPE_LOG
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_LOGREPORT", FOXEnum.genmLanguage.Lng_Language)
            Case FOXEnum.genmReportType.gintREPORTTYPE_CONNECTION
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_CONNECTIONREPORT", FOXEnum.genmLanguage.Lng_Language)
            Case FOXEnum.genmReportType.gintREPORTTYPE_BOTFLOW
                objPdfDocument.Info.Title = mobjLanguage.Lang("REPORT_BOTFLOWREPORT", FOXEnum.genmLanguage.Lng_Language)
        End Select

        ' Each body starts with a banner block. That first AllocateBlock call creates page one,
        ' and the later row code relies on that page through mobjCurrentPage.
        Select Case venmReportType
            Case FOXEnum.genmReportType.gintREPORTTYPE_TASK

                DrawTaskHeaderBlock()

                ' For each task the report draws a shaded header with its name, step count and
                ' notes, then the grid of its actions, then a 4-unit gap that can itself spill
                ' onto a new page.
                For Each objTask As FOXProject.CTask In mobjProject.CurrentTaskGroup.Tasks
                    DrawTasksReportTaskHeader(objTask)
                    DrawTasksReportGridRow(objTask)
                    AllocateBlock(4)
                Next

            ' Both types report the project's Variables collection with the same header and rows.
            Case FOXEnum.genmReportType.gintREPORTTYPE_VARIABLE, FOXEnum.genmReportType.gintREPORTTYPE_DICTIONARY

                DrawVarHeaderBlock()
                DrawVariablesReportGridHeader()

                For Each objVariable As FOXCore.CVariable In mobjProject.Variables

                    'check that this row fits onto the page. If not, start a new page
                    Dim intHeight As Integer = 0
                    ' A variable with notes is estimated at 4 more units. The estimate only
                    ' decides whether to repeat the grid header; the row itself allocates its real
                    ' height.
                    If Not String.IsNullOrEmpty(objVariable.Notes) Then
                        intHeight = 4
                    End If

                    ' Drawing the header again passes it to AllocateBlock, which moves it to a new
                    ' page when fewer than its 6 units remain. For example, with 5 units left the
                    ' header opens a new page and the row follows under it.
                    If mobjCurrentPage.UnitsLeft < 4 + intHeight Then
                        DrawVariablesReportGridHeader()
                    End If

                    DrawVariablesReportGridRow(objVariable)
                Next

            Case FOXEnum.genmReportType.gintREPORTTYPE_CREDENTIAL

                DrawCredentialHeaderBlock()
                DrawCredentialReportGridHeader()

                ' Credentials get a single header strip; unlike variables, it is not repeated
                ' after a page break.
                For Each objCredential As FOXCore.CCredential In mobjProject.Credentials
                    DrawCredentialReportGridRow(objCredential)
                Next

            Case FOXEnum.genmReportType.gintREPORTTYPE_LIST

                DrawListHeaderBlock()

                ' LookupLists is read with a 1-based index here. The 4-unit gap goes between
                ' lists, so none follows the last one.
                For intListIndex As Integer = 1 To mobjProject.LookupLists.Count
                    Dim objLookupList As FOXCore.CLookupList = mobjProject.LookupLists(intListIndex)
                    DrawListReportListHeader(objLookupList)
                    DrawListReportGrid(objLookupList)

                    If intListIndex < mobjProject.LookupLists.Count Then
                        AllocateBlock(4)
                    End If

                Next

            ' These three types get a title but no body in this method.
            Case FOXEnum.genmReportType.gintREPORTTYPE_CONNECTION

            Case FOXEnum.genmReportType.gintREPORTTYPE_LOG

            Case FOXEnum.genmReportType.gintREPORTTYPE_BOTFLOW

        End Select

        ' Footers are drawn last because each one shows the total page count, which is known only
        ' once every page has been added.
        DrawFooters()

        'Save the document...
        ' A save that fails (e.g. of a file a viewer keeps open) fails the report, so the previous
        ' run's temp file is not printed or opened and an unsaved report does not pass as saved.
        ' A failed temp save alone still lets the chosen path be saved.
        On Error Resume Next
        objPdfDocument.Save(strTempFile)
        If Err.Number <> 0 AndAlso (blnPrint OrElse String.IsNullOrWhiteSpace(strSavePath)) Then GoTo SaveFailed
        On Error GoTo eh

        ' Printing reads the temporary file saved above. A False result from Print is recorded as
        ' a warning on the project rather than a failure, and the method then ends normally.
        If blnPrint Then

            'show printing
            Dim printer As New FOXPDFEngine.Pdf.Printing.PdfFilePrinter()
            If Not printer.Print(strTempFile) Then
                mobjProject.RunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.gintActionErrorType_Warning, System.Reflection.MethodBase.GetCurrentMethod, mobjLanguage.Lang("REPORT_WARNING_FAILEDPRINTING", FOXEnum.genmLanguage.Lng_Language), False)
            End If
        ElseIf Not String.IsNullOrWhiteSpace(strSavePath) Then
            ' The document is saved a second time, now to the caller's path. A failure there is
            ' recorded as a failed error through SaveFailed.
            On Error Resume Next
            objPdfDocument.Save(strSavePath)
            If Err.Number <> 0 Then GoTo SaveFailed
        Else

            ' Show with the default viewer
            Process.Start(strTempFile)
        End If

        ' Normal exit. The labels below are reached only by GoTo or by a trapped error.
        On Error Resume Next
        Exit Sub

' Reached from a failed save. It records the error on the project's error action with the current
' Err description and leaves without tracing, unlike the general handler below.
SaveFailed:
        mobjProject.RunSettings.Error_Action.SetError(FOXEnum.genmActionErrorType.genmErrorFailed, System.Reflection.MethodBase.GetCurrentMethod, Err.Description, False)
        Exit Sub

        ' Error trapping
eh:
        ' Err is copied before any other call runs. After tracing and printing, Resume Next
        ' continues with the statement after the one that failed, so one broken drawing step does
        ' not stop the rest of the report.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Called by AllocateBlock right after it opens a page and before it reserves the requested
    ''' block. The 6 units taken here therefore sit at the top of the page, and every block lands
    ''' below the logo.
    ''' </summary>
    Private Sub AddHeader()

        On Error GoTo eh

        mobjCurrentPage.UsedUnits += 6
        Dim objGraphics As FOXPDFEngine.Drawing.XGraphics
        ' The logo is drawn 47 by 12 points at the top-left margin corner. Each drawer in this
        ' class opens its own XGraphics on the page and disposes it when done, as this one does.
        objGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(mobjCurrentPage.PDFPage)

        'draw the logo here
        objGraphics.DrawImage(CType(My.Resources.REPORTICON_LOGOLARGE, Image), New RectangleF(mobjCurrentPage.Margins, mobjCurrentPage.Margins, 47, 12))

        objGraphics.Dispose()
        objGraphics = Nothing

        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        ' An error while drawing the logo is logged and skipped; the 6 units have already been
        ' added, so the page layout below is unchanged.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Reserves intUnits rows of vertical space and returns both the page that holds them and the
    ''' rectangle to draw into. For example, on a page with 6 units used by the header,
    ''' AllocateBlock(23) checks MaxUnits − 6 ≥ 23, raises UsedUnits to 29, and returns a rectangle
    ''' whose top is Margins + 6 × UnitHeight, 23 × UnitHeight tall and as wide as the page minus
    ''' both margins.
    ''' </summary>
    Private Function AllocateBlock(ByVal intUnits As Integer) As Tuple(Of CReportPage, RectangleF)

        On Error GoTo eh

        ' The first call of a run opens page one, because CreateReport resets mobjCurrentPage to
        ' Nothing.
        If mobjCurrentPage Is Nothing Then
            mobjCurrentPage = New CReportPage()
            mobjCurrentPage.PDFPage = objPdfDocument.AddPage()
            AddHeader()
        End If

        ' if a block is bigger than a page then bail out
        If intUnits > CReportPage.MaxUnits Then Exit Function

        ' Blocks taller than a whole page have already left through the early exit, which returns
        ' Nothing and adds nothing to UsedUnits. A caller reading Item1 of that result raises an
        ' error into its own handler.
        Dim objRectangleF As RectangleF

        ' Ensure there is enough space on the current page
        If CReportPage.MaxUnits - mobjCurrentPage.UsedUnits >= intUnits Then
            ' An exact fit stays on this page; for example, 4 units free and 4 requested.
            mobjCurrentPage.UsedUnits += intUnits ' the current page can fit the thing so allocate here
        Else
            'go to a new page and do the allocation there
            mobjCurrentPage = New CReportPage()
            ' The previous page keeps its unused space and is not drawn on again, except by
            ' DrawFooters. The new page gets its logo before the block is reserved.
            mobjCurrentPage.PDFPage = objPdfDocument.AddPage()
            AddHeader()
            mobjCurrentPage.UsedUnits += intUnits 'do the allocation here
        End If

        ' The block's top is measured back from the updated UsedUnits, so it starts where the page
        ' stood before this allocation.
        objRectangleF = New RectangleF(mobjCurrentPage.Margins, _
                                       mobjCurrentPage.Margins + ((mobjCurrentPage.UsedUnits - intUnits) * CReportPage.UnitHeight), _
                                       mobjCurrentPage.PDFPage.Width.Point - (mobjCurrentPage.Margins * 2), _
                                       intUnits * CReportPage.UnitHeight)

        ' The page is returned along with the rectangle because the allocation may have moved to a
        ' new page. Callers draw on Item1's PdfPage, not on a page they fetched earlier.
        AllocateBlock = New Tuple(Of CReportPage, RectangleF)(mobjCurrentPage, objRectangleF)

        On Error Resume Next
        Exit Function

        ' Error trapping
eh:
        ' A trapped error is logged against AllocateBlock. Callers continue with whatever the
        ' function returned, which is Nothing if the result was never assigned.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Stamps each page with the current date and time at bottom left and a localized page-of
    ''' caption at bottom right. Margins and page size for every page come from mobjCurrentPage, the
    ''' last page allocated. With no pages the loop body does not run.
    ''' </summary>
    Private Sub DrawFooters()
        On Error GoTo eh

        With objPdfDocument

            ' PageNumber runs from 1 for the caption, while the Pages collection is zero-based,
            ' hence the −1 below.
            For PageNumber As Integer = 1 To .PageCount

                Dim page As FOXPDFEngine.Pdf.PdfPage = .Pages.Item(PageNumber - 1)

                Dim format As New FOXPDFEngine.Drawing.XStringFormat()
                With format
                    .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
                    .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
                End With

                Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(page)

                Dim intIconSize As Integer = 8

                'draw the date icon here
                xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
                ' The 8-point date icon sits at the left margin, 4 units up from the bottom margin
                ' and then 8 points lower, beside the text band.
                xGraph.DrawImage(CType(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("REPORTICON_DATE")), Image), _
                                 New RectangleF(mobjCurrentPage.Margins, mobjCurrentPage.PDFPage.Height.Point - mobjCurrentPage.Margins - (4 * CReportPage.UnitHeight) + intIconSize, intIconSize, intIconSize))

                ' The text starts 12 points right of the margin (8 for the icon, 4 for the gap),
                ' in a 6-unit band whose centre alignment places it level with the icon.
                Dim objRectangleF As RectangleF = New RectangleF(mobjCurrentPage.Margins + intIconSize + 4, _
                                                            mobjCurrentPage.PDFPage.Height.Point - mobjCurrentPage.Margins - (4 * CReportPage.UnitHeight), _
                                                            mobjCurrentPage.PDFPage.Width.Point - (mobjCurrentPage.Margins * 2), _
                                                            6 * CReportPage.UnitHeight)

                ' Date.Now is read separately for the date and the time while each page is
                ' stamped, so all pages carry the time the footers were drawn rather than the time
                ' the report began.
                xGraph.DrawString(Date.Now().ToShortDateString() + " " + Date.Now().ToShortTimeString(), _
                                  New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 7), _
                                  New SolidBrush(Color.Black), _
                                  objRectangleF, _
                                  format)


                ' The template's ~#1 and ~#2 markers are replaced by the page number and the
                ' total; on page 2 of a 5-page report they become 2 and 5.
                Dim strPageOF As String = mobjLanguage.Lang("REPORT_PAGEOF", FOXEnum.genmLanguage.Lng_Language).Replace("~#1", PageNumber.ToString()).Replace("~#2", objPdfDocument.PageCount.ToString())

                Dim objXSize As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(strPageOF, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 7))

                ' Right alignment is done by hand: the caption is measured and its left edge
                ' placed that many points inside the right margin. The wide rectangle does not
                ' matter because the format aligns text to the near edge.
                objRectangleF = New RectangleF(mobjCurrentPage.PDFPage.Width.Point - mobjCurrentPage.Margins - CInt(objXSize.Width), _
                                                            mobjCurrentPage.PDFPage.Height.Point - mobjCurrentPage.Margins - (4 * CReportPage.UnitHeight), _
                                                            mobjCurrentPage.PDFPage.Width.Point - (mobjCurrentPage.Margins * 2), _
                                                            6 * CReportPage.UnitHeight)


                xGraph.DrawString(strPageOF, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 7), _
                                  New SolidBrush(Color.Black), _
                                  objRectangleF, _
                                  format)

                ' Each page's graphics is disposed before the loop moves on to the next page.
                xGraph.Dispose()
                xGraph = Nothing

            Next

        End With

        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

#Region " Block Draw "

    ''' <summary>
    ''' Draws the 23-unit shaded banner for the task report: a large title, the project path beside
    ''' a file icon, and the task count at the right. It then reserves a 4-unit gap. Being the first
    ''' allocation of the run, it also creates page one.
    ''' </summary>
    Private Sub DrawTaskHeaderBlock()

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim strTaskName As String = String.Empty
        Dim objWin32Helper As New FOXWin32.CWin32Helper()

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        Dim TupleA As Tuple(Of CReportPage, RectangleF)
        Dim objPage As FOXPDFEngine.Pdf.PdfPage

        'want two lines tall for 20 point text
        TupleA = AllocateBlock(23)

        objPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        ' The title box starts 4 units below the banner's top and is 8 units tall and 200 points
        ' wide, so the 28-point title is centred in that band.
        Dim objNewRectangle As New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4), 200, CReportPage.UnitHeight * 2 * 4)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_TASKS", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 28), New SolidBrush(Color.Black), objNewRectangle, format)

        'draw the task icon here
        Dim intIconSize As Integer = 8
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        ' The icon and the path line sit 3.5 × 4 = 14 units below the banner's top; the icon is
        ' nudged 4 points lower so it lines up with the centred path text.
        xGraph.DrawImage(CType(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("REPORTICON_FILE")), Image), _
                         New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5) + 4, intIconSize, intIconSize))

        objNewRectangle = New RectangleF(objRectangle.X + 24 + intIconSize + 4, _
                                         objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5), _
                                         objRectangle.Width - 24, CReportPage.UnitHeight * 4)
        ' An unsaved project has no path, so its name is shown followed by the REPORT_UNSAVED
        ' caption in brackets.
        Dim strFullPath As String = mobjProject.FullPath
        If strFullPath = String.Empty Then
            strFullPath = mobjProject.ProjectName + " (" + mobjLanguage.Lang("REPORT_UNSAVED", FOXEnum.genmLanguage.Lng_Language) + ")"
        End If
        xGraph.DrawString(strFullPath, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), New SolidBrush(Color.Black), objNewRectangle, format)


        Dim strOffset As String

        strOffset = mobjProject.CurrentTaskGroup.Tasks.TaskCount(False).ToString

        ' A count of 1 takes the singular caption, and any other count, including 0, takes the
        ' plural.
        If mobjProject.CurrentTaskGroup.Tasks.TaskCount(False) = 1 Then
            strOffset = strOffset + " " + mobjLanguage.Lang("REPORT_TASK", FOXEnum.genmLanguage.Lng_Language)
        Else
            strOffset = strOffset + " " + mobjLanguage.Lang("REPORT_TASKS", FOXEnum.genmLanguage.Lng_Language)
        End If

        Dim objSize As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(strOffset, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), format)

        ' The count caption's left edge is the banner width minus the measured text width. Because
        ' x is measured from the margin-free width, the text ends one margin inside the banner's
        ' right edge. It sits 6 units below the banner's top.
        objNewRectangle = New RectangleF(objRectangle.Width - CInt(objSize.Width), _
                                         objRectangle.Y + (CReportPage.UnitHeight * 4 * 1.5), _
                                         CInt(objSize.Width), _
                                         CReportPage.UnitHeight * 4)
        xGraph.DrawString(strOffset, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), New SolidBrush(Color.Black), objNewRectangle, format)


        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        'allocate another block for the tasks
        AllocateBlock(4)


        On Error Resume Next
        ' The error handler resumes at the next statement, so an error in any caption still
        ' reaches the closing AllocateBlock(4), and the gap below the banner is reserved.
        format = Nothing
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws the shaded header of one task. Its height depends on how many lines the notes wrap to,
    ''' so the notes are measured on the current page before anything is allocated. The block is 7
    ''' units for the title row plus 3 units per note line and 1 more; two note lines give 7 + 7 =
    ''' 14 units.
    ''' </summary>
    Private Sub DrawTasksReportTaskHeader(ByRef objTask As FOXProject.CTask)

        ' this chunk has < UnitCount of horizontal space
        'ensure new block does not break across pages

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim objRectangleF As RectangleF

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        Dim intIconSize As Integer = 12
        On Error GoTo eh

        Dim notes As String = objTask.TaskNotes
        Dim lst As New List(Of String)
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(mobjCurrentPage.PDFPage)

        'work out the number of lines that the notes will take up
        Dim intNotesLines As Integer = 0

        If Not String.IsNullOrEmpty(notes) Then
            ' Note lines are wrapped to the page width minus both margins, minus 12, minus the
            ' 12-point icon indent at which the notes are drawn.
            lst = SplitStringByLineWidth(notes, CInt(mobjCurrentPage.PDFPage.Width.Point) - (mobjCurrentPage.Margins * 2) - 12 - intIconSize, xGraph, New FOXPDFEngine.Drawing.XFont("Segoe UI", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), format)
            intNotesLines = lst.Count
        End If
        ' The measuring graphics is released before allocating, because the allocation may move
        ' drawing to a different page.
        xGraph.Dispose()
        xGraph = Nothing

        Dim TupleA As Tuple(Of CReportPage, RectangleF)

        If intNotesLines > 0 Then
            ' The whole header, notes included, is allocated as one block, so it is not split
            ' across pages.
            TupleA = AllocateBlock(7 + ((3 * intNotesLines) + 1))
        Else
            TupleA = AllocateBlock(7)
        End If

        ' Initialize things
        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2


        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        ' The title row is 7 units high; the notes start one unit above its bottom.
        Dim intTitleHeight As Integer = 7 * CReportPage.UnitHeight

        'get the bounds for the block
        xGraph = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        Dim intOffset As Integer = 0
        ' Start tasks and error tasks get a 10-point icon 10 points in. intOffset then becomes 12,
        ' which pushes the name to X + 24 instead of X + 12.
        If objTask.TaskType = FOXEnum.genmTaskType.gintTASKTYPE_STARTTASK OrElse objTask.IsErrorTask Then
            intOffset = 10
            Dim objImage As Image

            If objTask.TaskType = FOXEnum.genmTaskType.gintTASKTYPE_STARTTASK Then
                objImage = mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("START_DARK"))
            Else
                objImage = mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("ERRORTASK_DARK"))
            End If

            xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
            xGraph.DrawImage(objImage, New RectangleF(objRectangle.X + intOffset, objRectangle.Y + intOffset - 1, intOffset, intOffset))
            intOffset += 2
        Else
            intOffset = 0
        End If

        '---------------------------------------- task name ---------------------------------
        objRectangleF = New RectangleF(objRectangle.X + intIconSize + intOffset, objRectangle.Y, objRectangle.Width - intIconSize - intOffset, intTitleHeight)

        If objTask.TaskType = FOXEnum.genmTaskType.gintTASKTYPE_EXTERNAL Then

            ' friendly name for mouse. Remove the internal name if possible
            Dim strTaskFriendlyName As String = String.Empty

            With objTask.TaskName

                ' For external tasks, the part of the name from the first { to the first }
                ' inclusive is handed to the project for a friendly name; for example, "Sequence
                ' {ab12}" passes "{ab12}". If either brace is missing, Substring raises, the
                ' handler logs it, and drawing continues with an empty title.
                strTaskFriendlyName = mobjProject.GetMouseSequenceFriendlyName(.Substring(.IndexOf("{"), .IndexOf("}") - .IndexOf("{") + 1))

            End With

            xGraph.DrawString(strTaskFriendlyName, _
                          New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                          New SolidBrush(Color.Black), _
                          objRectangleF, _
                          format)

        Else

            xGraph.DrawString(objTask.TaskName, _
                          New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                          New SolidBrush(Color.Black), _
                          objRectangleF, _
                          format)

        End If

        '----------------------------------------------------------------------------------------
        'do the steps measure thing on the next line down 
        objRectangleF = New RectangleF(objRectangle.Width - intIconSize, objRectangle.Y, intIconSize, intTitleHeight)

        ' The step count is ActionCount minus 2, so a task with 5 actions shows 3 steps. A result
        ' of exactly 1 takes the singular caption, and anything else takes the plural.
        Dim intSteps As Integer = objTask.ActionCount - 2

        Dim strSteps As String

        If intSteps = 1 Then
            strSteps = " " & mobjLanguage.Lang("REPORT_STEP", FOXEnum.genmLanguage.Lng_Language)
        Else
            strSteps = " " & mobjLanguage.Lang("REPORT_STEPS", FOXEnum.genmLanguage.Lng_Language)
        End If

        ' draw strings like (30) steps under the title bar
        xGraph.DrawString(intSteps.ToString() + strSteps, _
                          New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                          New SolidBrush(Color.Black), _
                          objRectangleF, _
                          format)

        ' Draw the notes section
        If lst.Count > 0 Then
            ' Each note line gets a 3-unit band. The next band starts at the previous band's
            ' bottom, so lines stack without gaps in the block allocated above.
            objRectangleF = New RectangleF(objRectangle.X + intIconSize, objRectangle.Y + intTitleHeight - CReportPage.UnitHeight, objRectangle.Width, CReportPage.UnitHeight * 3)

            For Each strNote As String In lst
                xGraph.DrawString(strNote, New FOXPDFEngine.Drawing.XFont("Segoe UI", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                          New SolidBrush(Color.FromArgb(27, 169, 210)), _
                          objRectangleF, _
                          format)

                objRectangleF = New RectangleF(objRectangle.X + intIconSize, objRectangleF.Bottom, objRectangle.Width, CReportPage.UnitHeight * 3)
            Next
        End If

        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Draws the 23-unit banner for the list report: title, project path and list count, then a
    ''' 4-unit gap. It follows the task banner's layout, except that the count sits in a fixed
    ''' 75-point box instead of a measured one.
    ''' </summary>
    Private Sub DrawListHeaderBlock()

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim objWin32Helper As New FOXWin32.CWin32Helper()

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        ' Used as a unit count: the title box is 2 × 4 = 8 units tall.
        Dim intFontHeight As Integer = 4
        'want two lines tall for 20 point text
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(23)

        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        Dim objNewRectangle As New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4), 200, CReportPage.UnitHeight * 2 * intFontHeight)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_LISTS", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 28), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, _
                         format)


        'draw the task icon here
        Dim intIconSize As Integer = 8
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        xGraph.DrawImage(CType(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("REPORTICON_FILE")), Image), _
                         New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5) + 4, intIconSize, intIconSize))

        objNewRectangle = New RectangleF(objRectangle.X + 24 + intIconSize + 4, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5), _
                                         objRectangle.Width - 24, CReportPage.UnitHeight * 4)
        Dim strFullPath As String = mobjProject.FullPath
        If strFullPath = String.Empty Then
            strFullPath = mobjProject.ProjectName + " (" + mobjLanguage.Lang("REPORT_UNSAVED", FOXEnum.genmLanguage.Lng_Language) + ")"
        End If
        xGraph.DrawString(strFullPath, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, _
                         format)

        ' The count box is 75 points wide and ends at the margin-free width, so a longer caption
        ' runs past its right edge.
        Dim intWidth As Integer = 75
        objNewRectangle = New RectangleF(objRectangle.Width - intWidth, _
                                         objRectangle.Y + (CReportPage.UnitHeight * 4 * 1.5), _
                                         intWidth, CReportPage.UnitHeight * 4)

        Dim strVariables As String

        ' A single list takes the singular caption; zero or several lists take the plural.
        If mobjProject.LookupLists.Count = 1 Then
            strVariables = " " + mobjLanguage.Lang("REPORT_LIST", FOXEnum.genmLanguage.Lng_Language)
        Else
            strVariables = " " + mobjLanguage.Lang("REPORT_LISTS", FOXEnum.genmLanguage.Lng_Language)
        End If

        xGraph.DrawString(mobjProject.LookupLists.Count & strVariables, _
                         New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, _
                         format)


        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        'allocate another block for the lists
        AllocateBlock(4)


        On Error Resume Next
        format = Nothing
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws the shaded header of one lookup list: its name, its row count at the right, and its
    ''' description wrapped below in the accent colour. The description's line count decides the
    ''' block height, 7 + 3 × lines + 1, and a 1-unit gap is reserved afterwards.
    ''' </summary>
    Private Sub DrawListReportListHeader(ByRef objLookupList As FOXCore.CLookupList)

        ' this chunk has < UnitCount of horizontal space
        'ensure new block does not break across pages

        Dim objFont As New FOXPDFEngine.Drawing.XFont("Segoe UI", 9, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))

        Dim objRectangleF As RectangleF
        Dim format As New FOXPDFEngine.Drawing.XStringFormat()
        Dim intIconSize As Integer = 12

        On Error GoTo eh

        ' The list's description plays the role of notes for this header.
        Dim Notes As String = objLookupList.Description
        Dim lst As New List(Of String)
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(mobjCurrentPage.PDFPage)

        'work out the number of lines that the notes will take up
        Dim intNameLines As Integer = 0
        ' Matches the width used by the task header: the page width minus both margins, minus 12,
        ' minus the 12-point indent.
        Dim intAvailableWidth As Integer = CInt(mobjCurrentPage.PDFPage.Width.Point) - (mobjCurrentPage.Margins * 2) - 12 - intIconSize
        If Not String.IsNullOrEmpty(Notes) Then

            ' The height estimate subtracts one available width at a time, up to three lines. Text
            ' measuring 2.5 widths therefore counts as 3 lines and gives 7 + 10 = 17 units.
            intNameLines = 1
            Dim sz As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(Notes, objFont, format)
            Dim doubleWidth As Double = sz.Width

            'get the number of lines needed (at most three)
            While doubleWidth > intAvailableWidth AndAlso intNameLines < 3
                doubleWidth -= intAvailableWidth
                intNameLines += 1
            End While

            ' Text that fits on one line is kept whole; longer text is wrapped by
            ' SplitStringByLineWidth.
            sz = xGraph.MeasureString(Notes, objFont, format)
            If sz.Width > intAvailableWidth Then
                lst = SplitStringByLineWidth(Notes, intAvailableWidth, xGraph, objFont, format)
            Else
                lst.Add(Notes)
            End If

        End If
        xGraph.Dispose()
        xGraph = Nothing

        Dim TupleA As Tuple(Of CReportPage, RectangleF)

        'want two lines tall for 20 point text
        If intNameLines > 0 Then
            ' An empty description gives a plain 7-unit header.
            TupleA = AllocateBlock(7 + ((3 * intNameLines) + 1))
        Else
            TupleA = AllocateBlock(7)
        End If

        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2


        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        Dim intTitleHeight As Integer = 7 * CReportPage.UnitHeight

        'get the bounds for the block
        xGraph = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        '---------------------------------------- list name ---------------------------------
        objRectangleF = New RectangleF(objRectangle.X + intIconSize, objRectangle.Y, objRectangle.Width - intIconSize, intTitleHeight)
        xGraph.DrawString(objLookupList.Name, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                      New SolidBrush(Color.Black), _
                      objRectangleF, _
                      format)

        '----------------------------------------------------------------------------------------
        'do the rows measure thing on the next line down 
        objRectangleF = New RectangleF(objRectangle.Width - intIconSize, objRectangle.Y, intIconSize, intTitleHeight)

        Dim strRows As String

        ' A row count of 1 takes the singular caption, and any other count takes the plural.
        If objLookupList.RowCount = 1 Then
            strRows = " " & mobjLanguage.Lang("REPORT_ROW", FOXEnum.genmLanguage.Lng_Language)
        Else
            strRows = " " & mobjLanguage.Lang("REPORT_ROWS", FOXEnum.genmLanguage.Lng_Language)
        End If

        xGraph.DrawString(objLookupList.RowCount & strRows, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                      New SolidBrush(Color.Black), _
                      objRectangleF, _
                      format)


        ' Description lines stack in 3-unit bands starting one unit above the title row's bottom,
        ' the same layout as task notes.
        If lst.Count > 0 Then
            objRectangleF = New RectangleF(objRectangle.X + intIconSize, objRectangle.Y + intTitleHeight - CReportPage.UnitHeight, objRectangle.Width, CReportPage.UnitHeight * 3)

            For Each strPhrase As String In lst
                xGraph.DrawString(strPhrase, objFont, _
                      New SolidBrush(Color.FromArgb(27, 169, 210)), _
                      objRectangleF, _
                      format)

                objRectangleF = New RectangleF(objRectangle.X + intIconSize, objRectangleF.Bottom, objRectangle.Width, CReportPage.UnitHeight * 3)
            Next
        End If

        ' Make sure and release the GDI+ resources

        xGraph.Dispose()
        xGraph = Nothing

        'add a little gap between the each block and the start of the next.
        AllocateBlock(1)

        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws a list's grid: a 1-unit gap, a 6-unit unfilled strip with the Name caption and a thin
    ''' rule, then one 4-unit row for each cell of the list.
    ''' </summary>
    Private Sub DrawListReportGrid(ByRef objLookupList As FOXCore.CLookupList)

        Dim objBrush As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.Black)
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular)

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()
        Dim penWidth As Double = 2

        On Error GoTo eh

        ' Header height in units; each cell row below takes 4.
        Dim intHeight As Integer = 6
        'change to allocation
        AllocateBlock(1)

        ' The 1-unit gap is allocated on its own just before this, so the gap and the header may
        ' land on different pages.
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(intHeight)

        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2


        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        Dim intSpacing As Integer = 6
        ' Initialize graphics and draw the name of the column
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed

        Dim objNewRectangle As New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, mintNameWidth, objRectangle.Height)

        xGraph.DrawString(mobjLanguage.Lang("REPORT_NAME", FOXEnum.genmLanguage.Lng_Language), objFont, _
                         objBrush, _
                         objNewRectangle, format)

        ' draw the BreakPointSelectionLineOffset
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        ' The rule is drawn one point wide (penWidth / 2), 2 points above the strip's bottom.
        xGraph.DrawLine(New FOXPDFEngine.Drawing.XPen(Color.FromArgb(238, 242, 245), penWidth / 2), _
                        New Point(objRectangle.X, objRectangle.Bottom - penWidth), New Point(objRectangle.Right, objRectangle.Bottom - penWidth))

        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        'one row per cell of the list
        For Each objRow As KeyValuePair(Of Tuple(Of Integer, Integer), String) In objLookupList.RowsRecordset
            ' Each entry of RowsRecordset becomes its own row, in the order the collection
            ' enumerates them. The entry's key is not drawn.
            DrawListReportGridRow(objLookupList, objRow)
        Next

        On Error Resume Next
        Exit Sub


        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws one list cell as a 4-unit white row. The cell text is top-aligned in the Name column,
    ''' and a faint rule runs along the row's bottom.
    ''' </summary>
    Private Sub DrawListReportGridRow(ByRef objList As FOXCore.CLookupList, ByVal objRow As KeyValuePair(Of Tuple(Of Integer, Integer), String))
        ' Initialize things

        Dim objBrush As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.White)
        On Error GoTo eh

        ' Only the value of the key-value pair is shown.
        Dim strText As String = objRow.Value

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        'set the format for this object
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        '     allocate one block to it 
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(4)

        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        Dim intSpacing As Integer = 6
        Dim penWidth As Double = 1


        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBrush, objRectangle)

        ' The text box is mintNameWidth wide and one pen width shorter than the row, so the rule
        ' below does not overlap it.
        Dim objNewRectangle As New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, mintNameWidth, objRectangle.Height - penWidth)
        xGraph.DrawString(strText, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                          New SolidBrush(Color.Black), _
                          objNewRectangle, _
                          format)

        ' draw the BreakPointSelectionLineOffset
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        ' The faint rule is half a point wide, one point above the row's bottom, and spans the
        ' full row.
        xGraph.DrawLine(New FOXPDFEngine.Drawing.XPen(Color.FromArgb(238, 242, 245), penWidth / 2), _
                        New Point(objRectangle.X, objRectangle.Bottom - penWidth), New Point(objRectangle.Right, objRectangle.Bottom - penWidth))

        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing


        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Draws the 23-unit credential banner with title, project path and a measured credential
    ''' count, then reserves a 4-unit gap. Its layout matches the task banner.
    ''' </summary>
    Private Sub DrawCredentialHeaderBlock()

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim objRectangleF As RectangleF
        Dim objWin32Helper As New FOXWin32.CWin32Helper()

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        'want two lines tall for 20 point text
        Dim intFontHeight As Integer = 4
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(23)
        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        'draw the heading block top left
        Dim objNewRectangle As New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4), 200, CReportPage.UnitHeight * 2 * intFontHeight)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_CREDENTIALS", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 28), New SolidBrush(Color.Black), objNewRectangle, format)

        'draw the file icon here
        Dim intIconSize As Integer = 8
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        xGraph.DrawImage(CType(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("REPORTICON_FILE")), Image), _
                         New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5) + 4, intIconSize, intIconSize))

        'draw the file name (Top left just below the bigger text)
        objNewRectangle = New RectangleF(objRectangle.X + 24 + intIconSize + 4, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5), _
                                         objRectangle.Width - 24, CReportPage.UnitHeight * 4)

        Dim strFullPath As String = mobjProject.FullPath
        If strFullPath = String.Empty Then
            strFullPath = mobjProject.ProjectName + " (" + mobjLanguage.Lang("REPORT_UNSAVED", FOXEnum.genmLanguage.Lng_Language) + ")"
        End If
        xGraph.DrawString(strFullPath, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), New SolidBrush(Color.Black), objNewRectangle, format)

        Dim strCredentials As String
        ' One credential takes the singular caption; any other count takes the plural.
        strCredentials = mobjProject.Credentials.Count.ToString
        If mobjProject.Credentials.Count = 1 Then
            strCredentials = strCredentials + " " + mobjLanguage.Lang("REPORT_CREDENTIAL", FOXEnum.genmLanguage.Lng_Language)
        Else
            strCredentials = strCredentials + " " + mobjLanguage.Lang("REPORT_CREDENTIALS", FOXEnum.genmLanguage.Lng_Language)
        End If

        Dim objCaptionSize As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(strCredentials, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), format)

        ' Right-aligned by measurement, as in the task banner, so the count ends one margin inside
        ' the banner's right edge.
        objNewRectangle = New RectangleF(objRectangle.Width - CInt(objCaptionSize.Width), _
                                         objRectangle.Y + (CReportPage.UnitHeight * 4 * 1.5), _
                                         CInt(objCaptionSize.Width), CReportPage.UnitHeight * 4)
        xGraph.DrawString(strCredentials, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), New SolidBrush(Color.Black), objNewRectangle, format)


        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        'allocate another block for the credentials
        AllocateBlock(4)

        On Error Resume Next
        format = Nothing
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws the 6-unit shaded strip above the credential rows, with a single Name caption placed 6
    ''' points in.
    ''' </summary>
    Private Sub DrawCredentialReportGridHeader()

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        'want two lines tall for 20 point text
        Dim intHeight As Integer = 6
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(intHeight)
        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        Dim intSpacing As Integer = 6

        ' Initialize graphics and draw the name of the column
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        Dim objNewRectangle As New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, mintNameWidth, objRectangle.Height)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_NAME", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), New SolidBrush(Color.Black), objNewRectangle, format)

        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws one credential: its name in a 4-unit white row and, when it has a note, a second block
    ''' below holding the wrapped note. A rule closes whichever block came last.
    ''' </summary>
    Private Sub DrawCredentialReportGridRow(ByRef objCredential As FOXCore.CCredential)
        ' Initialize things

        Dim objBrush As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.White)
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular)

        On Error GoTo eh

        Dim strName As String
        Dim strNote As String
        With objCredential
            strName = .Name
            strNote = .Note
        End With

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        'set the format for this object
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        '     allocate one block to it.. this ensures that a row does not break across pages
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(4)

        ' The name row and the note block are allocated separately, so a note can start on the
        ' page after its name.
        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        Dim intSpacing As Integer = 6
        Dim penWidth As Double = 1


        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBrush, objRectangle)

        ' The name box is mintNameWidth wide; a longer name is not wrapped here.
        Dim objNewRectangle As New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, mintNameWidth, objRectangle.Height - penWidth)

        xGraph.DrawString(strName, objFont, New SolidBrush(Color.Black), _
                          objNewRectangle, format)

        ' now draw the note below if needs be
        If Not String.IsNullOrEmpty(strNote) Then

            'work out the number of lines that the note needs (at most three)
            Dim intNameLines As Integer = 1
            ' Lines are estimated against the full row width, up to three. A note measuring 1.2
            ' widths gives 2 lines and a 3 × 2 + 1 = 7-unit block.
            Dim sz As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(strNote, objFont, format)
            Dim doubleWidth As Double = sz.Width
            While doubleWidth > objRectangle.Width AndAlso intNameLines < 3
                doubleWidth -= objRectangle.Width
                intNameLines += 1
            End While

            'allocate further room for the note
            TupleA = AllocateBlock(3 * intNameLines + 1)
            ' From here on, objRectangle is the note block, so the closing rule is drawn under the
            ' note rather than under the name.
            objRectangle = TupleA.Item2

            objNewRectangle = New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, objRectangle.Width, CReportPage.UnitHeight * 3)

            ' get the lines of the string to show and show them
            Dim lst As List(Of String) = Nothing
            sz = xGraph.MeasureString(strNote, objFont, format)
            ' A note that fits the row is drawn as one line. Otherwise it is wrapped to the row
            ' width and each line gets a 3-unit band.
            If sz.Width > objRectangle.Width Then
                lst = SplitStringByLineWidth(strNote, CInt(objRectangle.Width), xGraph, objFont, format)
            End If

            If lst IsNot Nothing Then
                For Each strPhrase As String In lst
                    xGraph.DrawString(strPhrase, objFont, _
                        New SolidBrush(Color.FromArgb(27, 169, 210)), _
                        objNewRectangle, _
                        format)
                    objNewRectangle = New RectangleF(objRectangle.X + intSpacing, objNewRectangle.Bottom, objRectangle.Width, CReportPage.UnitHeight * 3)
                Next
            Else
                ' just draw the note (it must fit onto one line)
                xGraph.DrawString(strNote, objFont, New SolidBrush(Color.FromArgb(27, 169, 210)), _
                          objNewRectangle, format)

            End If
        End If

        ' draw the BreakPointSelectionLineOffset
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        ' Half-point rule one point above the bottom of the last block allocated for this
        ' credential.
        xGraph.DrawLine(New FOXPDFEngine.Drawing.XPen(Color.FromArgb(238, 242, 245), penWidth / 2), _
                        New Point(objRectangle.X, objRectangle.Bottom - penWidth), New Point(objRectangle.Right, objRectangle.Bottom - penWidth))

        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        On Error Resume Next
        Exit Sub
        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Draws the 23-unit variable banner with title, project path and a measured variable count,
    ''' then reserves a 4-unit gap. The layout is the same as the credential banner.
    ''' </summary>
    Private Sub DrawVarHeaderBlock()

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim objRectangleF As RectangleF
        Dim objWin32Helper As New FOXWin32.CWin32Helper()

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        'want two lines tall for 20 point text
        Dim intFontHeight As Integer = 4
        ' As in the other banners, this allocation creates page one when it is the run's first.
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(23)

        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        Dim objNewRectangle As New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4), 200, CReportPage.UnitHeight * 2 * intFontHeight)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_VARIABLES", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 28), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, format)

        'draw the file icon here
        Dim intIconSize As Integer = 8
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        xGraph.DrawImage(CType(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("REPORTICON_FILE")), Image), _
                         New RectangleF(objRectangle.X + 24, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5) + 4, intIconSize, intIconSize))

        'draw the file name (Top left just below the bigger text)
        objNewRectangle = New RectangleF(objRectangle.X + 24 + intIconSize + 4, objRectangle.Y + (CReportPage.UnitHeight * 4 * 3.5), _
                                         objRectangle.Width - 24, CReportPage.UnitHeight * 4)
        Dim strFullPath As String = mobjProject.FullPath
        If strFullPath = String.Empty Then
            strFullPath = mobjProject.ProjectName + " (" + mobjLanguage.Lang("REPORT_UNSAVED", FOXEnum.genmLanguage.Lng_Language) + ")"
        End If
        xGraph.DrawString(strFullPath, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, format)

        Dim strCaption As String
        ' One variable takes the singular caption; any other count takes the plural.
        strCaption = mobjProject.Variables.Count.ToString
        If mobjProject.Variables.Count = 1 Then
            strCaption = strCaption + " " + mobjLanguage.Lang("REPORT_VARIABLE", FOXEnum.genmLanguage.Lng_Language)
        Else
            strCaption = strCaption + " " + mobjLanguage.Lang("REPORT_VARIABLES", FOXEnum.genmLanguage.Lng_Language)
        End If
        Dim objCaptionSize As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(strCaption, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), format)

        objNewRectangle = New RectangleF(objRectangle.Width - CInt(objCaptionSize.Width), _
                                         objRectangle.Y + (CReportPage.UnitHeight * 4 * 1.5), _
                                         CInt(objCaptionSize.Width), CReportPage.UnitHeight * 4)

        xGraph.DrawString(strCaption, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 16, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, format)


        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        'allocate another block for the variables
        AllocateBlock(4)


        On Error Resume Next
        format = Nothing
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws the 6-unit shaded column strip for the variable grid. CreateReport calls it again
    ''' whenever a row might not fit, so the strip also heads each continued page.
    ''' </summary>
    Private Sub DrawVariablesReportGridHeader()

        Dim objBackgroundColor As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.FromArgb(238, 242, 245))
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        'want two lines tall for 20 point text
        Dim intHeight As Integer = 6
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(intHeight)

        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        Dim intSpacing As Integer = 6

        ' Initialize graphics and draw the name of the column
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBackgroundColor, objRectangle)

        ' Column positions from the row's left X: Name from X + 6 to X + 106, Type from X + 131 to
        ' X + 176, Value from X + 201 to X + 251. The spacer is 25 points and mintNameWidth is
        ' 100.
        Dim objNewRectangle As New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, mintNameWidth, objRectangle.Height)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_NAME", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, format)

        '----------------------------------------------------------
        'this value can be put anywhere to the right of the name 
        Dim intTypeWidth As Integer = 45
        Dim intSpacer As Integer = 25
        ' These offsets match those in DrawVariablesReportGridRow, which keeps the captions over
        ' their columns.
        objNewRectangle = New RectangleF(objNewRectangle.Right + intSpacer, objRectangle.Y, intTypeWidth, objRectangle.Height)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_TYPE", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, format)

        '----------------------------------------------------------
        'this value can be put anywhere to the right of the name 
        Dim intValueWidth As Integer = 50
        objNewRectangle = New RectangleF(objNewRectangle.Right + intSpacer, objRectangle.Y, intValueWidth, objRectangle.Height)
        xGraph.DrawString(mobjLanguage.Lang("REPORT_VALUE", FOXEnum.genmLanguage.Lng_Language), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 9, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                         New SolidBrush(Color.Black), _
                         objNewRectangle, format)


        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing

        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Sub

    ''' <summary>
    ''' Draws every action of a task as one block: a line number or marker, the action name indented
    ''' by nesting level, an optional colour swatch, the detail caption, target text, wrapped notes,
    ''' and lock, bookmark and breakpoint icons, closed by a faint rule. The name column width is
    ''' measured once over all the task's actions, so the detail column starts at the same x for
    ''' every row at a given indent.
    ''' </summary>
    Private Sub DrawTasksReportGridRow(ByRef objTask As FOXProject.CTask)
        ' Initialize things

        Dim objBrush As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.White)
        Dim objFont As New FOXPDFEngine.Drawing.XFont("Verdana", 20, FOXPDFEngine.Drawing.XFontStyle.Regular)

        Dim objTupleA As Tuple(Of CReportPage, RectangleF)
        Dim objRectangle As RectangleF

        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        On Error GoTo eh

        'set the format for this object
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        Dim intSpacing As Integer = 13
        Dim penWidth As Double = 1

        ' The name column starts at 25 points and grows to the widest action name plus 13. It is
        ' then raised to at least 65, so a widest name of 80 points gives 93.
        Dim intMaxWidthOfString As Integer = 25
        Dim objFontString As New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular)
        'Get maximum string length for drawing borders and names (autosize name column)
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(mobjCurrentPage.PDFPage)
        With xGraph

            For Each objAction As FOXProject.CAction In objTask.Actions
                ' Names are measured on the current page's graphics before any row is allocated,
                ' so the page must already exist.
                intMaxWidthOfString = Math.Max(intMaxWidthOfString, .MeasureString(mobjProject.ActionsDefs.RetrieveActionNameFromActionType(objAction.ActionType), objFontString).Width + intSpacing)
            Next


        End With

        xGraph.Dispose()
        xGraph = Nothing
        ' Applied after the loop, so the minimum holds even for a task with no actions.
        intMaxWidthOfString = Math.Max(intMaxWidthOfString, mintMIN_ACTIONNAME_COLWIDTH)

        ' Current nesting level. It carries across actions and is adjusted before each row is laid
        ' out.
        Dim intThisRowIndex As Integer = 0

        ' The line number and name are drawn one unit below their block's top.
        Dim intLineNumberOffset As Integer = CReportPage.UnitHeight
        Dim objFontDetail As New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim objGreyBrush As New SolidBrush(Color.FromArgb(100, 100, 100))

        Dim strNotes As String

        'if name does not fit on one line, scale up the height
        'if text does not fit on a page, ensure that none of the lines fall between pages
        Dim intRows As Integer                                                      'no. of rows available for the name
        Dim lst As List(Of String)

        Dim intSubOffset As Integer

        ' Set when a row would not fit; it makes rows draw a rule at their top edge.
        Dim bolPageBreaks As Boolean

        'display the details for each action/parameter
        For intActionIndex As Integer = 1 To objTask.ActionCount

            ' Actions are read with a 1-based index, matching the loop bounds.
            Dim objAction As FOXProject.CAction = objTask.Item(intActionIndex)

            ' The action's definition supplies its indent behaviour and its fallback name.
            Dim objActionDef As FOXProject.CActionDef = mobjProject.ActionsDefs(objAction.ActionType)

            ' The action is given the report's language engine before its captions are read below.
            objAction.LanguageEngine = mobjLanguage

            'name + title calculation
            intSubOffset = 5

            ' Filled by GetTargetInfoText. When it comes back non-empty, the row grows by 3 units
            ' and the text is drawn under the detail line.
            Dim strTaskDestinations As String = String.Empty
            Dim lstNotes As New List(Of String)
            Dim intNotesLines As Integer = 0

            Dim sngXTarget As Single
            'work out the height of the block for each action. This should allow for Notes to be displayed on the Report..



            ' see if there is a target
            mobjProject.GetTargetInfoText(objAction, strTaskDestinations)
            ' Row height starts at 5 units; each extra line of text adds 3.
            If Not String.IsNullOrEmpty(strTaskDestinations) Then
                intSubOffset += 3  ' basically one unit of extra height
            End If

            ' The level rises on the action after one whose definition starts an indent block and
            ' falls on an action that ends one. For actions A (starts a block), B and C (ends the
            ' block), A is at level 0, B at level 1 and C back at level 0, aligned with A.
            If intActionIndex > 1 Then
                Dim objPreviousActionDef As FOXProject.CActionDef = mobjProject.ActionsDefs(objTask.Action(intActionIndex - 1).ActionType)
                'finally...
                If objPreviousActionDef.StartsIndentBlock Then
                    intThisRowIndex += 1
                End If
            End If

            If objActionDef.EndsIndentBlock Then
                intThisRowIndex -= 1
            End If
            ' Clamped so that an unmatched block end cannot push the level below 0.
            intThisRowIndex = Math.Max(intThisRowIndex, 0)

            'the row at the current position of the page
            objRectangle = New RectangleF(mobjCurrentPage.Margins, _
                                          mobjCurrentPage.Margins + (mobjCurrentPage.UsedUnits * CReportPage.UnitHeight), _
                                          mobjCurrentPage.PDFPage.Width.Point - (mobjCurrentPage.Margins * 2), _
                                          CReportPage.UnitHeight)

            ' Provisional boxes at the current page position, used only to derive x offsets before
            ' the row is allocated.
            Dim objTextRectangle As RectangleF = New RectangleF(objRectangle.X + intSpacing, objRectangle.Y + intLineNumberOffset, 20, objRectangle.Height - penWidth)

            Dim intWidth As Integer = 5
            Dim sngIndentOffset As Single

            If objAction.ActionType = FOXEnum.CommandType.cmdEndTask Then

            ElseIf objAction.ActionType = FOXEnum.CommandType.cmdStartLoop Then
                ' Name x = number box right edge + level × 17 + 8. With the row at X, the number
                ' box ends at X + 33, so level 2 gives X + 33 + 34 + 8 = X + 75.
                sngIndentOffset = objTextRectangle.Right + (intThisRowIndex * mintINDENT_WIDTH) + 8
            Else
                sngIndentOffset = objTextRectangle.Right + (intThisRowIndex * mintINDENT_WIDTH) + 8
            End If

            ' The detail column starts 20 points past the end of the name column. Notes are
            ' wrapped to the space from there to the right margin.
            sngXTarget = sngIndentOffset + 20 + intMaxWidthOfString
            Dim intNoteWidth As Integer = CInt(mobjCurrentPage.PDFPage.Width.Point) - sngXTarget - mobjCurrentPage.Margins

            strNotes = objAction.Notes
            ' Notes are wrapped to the detail column width on a throwaway graphics of the current
            ' page, and each line adds 3 units to the row.
            If Not String.IsNullOrEmpty(strNotes) Then
                intNotesLines = 1
                xGraph = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(mobjCurrentPage.PDFPage)
                With xGraph
                    lstNotes = SplitStringByLineWidth(strNotes, intNoteWidth, xGraph, objFontDetail, format)
                    intNotesLines = lstNotes.Count
                    .Dispose()
                End With

                If intNotesLines > 0 Then
                    intSubOffset = intSubOffset + (3 * intNotesLines)
                End If
                ' Comment-only actions give back 3 units because they have no detail line: their
                ' notes start at the detail line's top.
                If objAction.ActionType = FOXEnum.CommandType.cmdComment_NoOperation Then
                    intSubOffset = intSubOffset - 3
                End If
            End If

            ' Run-application captions keep their own line breaks. Each line after the first adds
            ' 3 units, so a caption of three lines adds 6.
            If objAction.ActionType = FOXEnum.CommandType.cmdRunApplication Then
                'one more line of height for each further line of the parameters
                Dim strCaption As String = objAction.GetDetailLineCaption()
                ' Splits on the system newline, CRLF and LF alike, so captions from any source
                ' break on each newline.
                Dim strCaptionLines() As String = strCaption.Split(New String() {System.Environment.NewLine, vbCrLf, vbLf}, StringSplitOptions.None)
                intSubOffset = intSubOffset + (3 * (strCaptionLines.Length - 1))
            End If

            'is there enough space for the next block? If not then start a new page
            If mobjCurrentPage.UnitsLeft < intSubOffset Then
                ' Marks the current page as full and flags the break. AllocateBlock still makes
                ' its own fit test when the row is requested just below. The flag is not cleared
                ' within this loop, so every later action of the task also gets the top rule.
                mobjCurrentPage.UnitsLeft = 0
                bolPageBreaks = True
            End If

            'allocate the room for the next bit
            objTupleA = AllocateBlock(intSubOffset)
            ' The row's real rectangle, possibly on a new page. Every box below is rebuilt from
            ' it.
            objRectangle = objTupleA.Item2

            objTextRectangle = New RectangleF(objRectangle.X + intSpacing, objRectangle.Y + intLineNumberOffset, 20, objRectangle.Height - penWidth)

            ' Drawing uses the page returned by the allocation, not mobjCurrentPage from before
            ' it.
            xGraph = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objTupleA.Item1.PDFPage)
            With xGraph

                If bolPageBreaks Then
                    'draw the same bottom rule
                    .SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
                    ' The rule sits one pen width above the block, like the rule that closes the
                    ' previous row.
                    .DrawLine(New FOXPDFEngine.Drawing.XPen(Color.FromArgb(238, 242, 245), penWidth / 2), _
                        New Point(objRectangle.X, objRectangle.Y - penWidth), _
                        New Point(objRectangle.Right, objRectangle.Y - penWidth))

                End If


                .SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
                ' The line number is centred horizontally in its 5-point box and top-aligned.
                format.LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
                format.Alignment = FOXPDFEngine.Drawing.XStringAlignment.Center


                objTextRectangle = New RectangleF(objRectangle.X + intSpacing, objRectangle.Y + intLineNumberOffset, 5, CReportPage.UnitHeight * 4)
                ' The number or marker is drawn only when no bookmark or breakpoint icon will
                ' occupy the same spot further down.
                If Not objAction.Bookmarked AndAlso Not objAction.Breakpoint Then
                    ' Comments and remarks show a bold grey dot, raised 11 points, instead of a
                    ' line number.
                    If objAction.ActionType = FOXEnum.CommandType.cmdComment OrElse objAction.ActionType = FOXEnum.CommandType.cmdRemark Then

                        'Draw a comment marker here.
                        objTextRectangle = New RectangleF(objRectangle.X + intSpacing, objRectangle.Y + intLineNumberOffset - 11, 5, CReportPage.UnitHeight * 4)

                        ' draw a dot here in bold and grey in a Times roman font

                        .DrawString(".", New FOXPDFEngine.Drawing.XFont("Times New Roman", 19, FOXPDFEngine.Drawing.XFontStyle.Bold), _
                                New SolidBrush(Color.FromArgb(100, 100, 100)), objTextRectangle, format)

                    Else
                        ' Numbers are intActionIndex − 1, so the first action is shown as 0 and
                        ' the second as 1.
                        .DrawString(CStr(intActionIndex - 1), New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 7, FOXPDFEngine.Drawing.XFontStyle.Regular), _
                                New SolidBrush(Color.FromArgb(100, 100, 100)), objTextRectangle, format)
                    End If
                End If

                ' Draw the Action Name in the next column to the right
                format.LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
                format.Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near

                ' Draw bracket for start loop.
                If objAction.ActionType = FOXEnum.CommandType.cmdEndTask Then


                ElseIf objAction.ActionType = FOXEnum.CommandType.cmdStartLoop Then

                    ' Start-loop rows show a bar instead of a name. intY centres the 5-point bar
                    ' within a 5-unit band, allowing for the pen width.
                    Dim intY As Integer = objRectangle.Y + CInt((CReportPage.UnitHeight * 5 - penWidth - intWidth) / 2)

                    xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
                    ' Two 2-by-5-point dots mark the bar's ends: one at the indent, one at the row
                    ' width. The filled rectangle joins them.
                    xGraph.DrawEllipse(New SolidBrush(Color.FromArgb(27, 169, 210)), sngIndentOffset, intY, intWidth - 3, intWidth)
                    xGraph.DrawEllipse(New SolidBrush(Color.FromArgb(27, 169, 210)), objRectangle.Width, intY, intWidth - 3, intWidth)

                    xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
                    xGraph.DrawRectangle(New SolidBrush(Color.FromArgb(27, 169, 210)), sngIndentOffset + 1, intY, objRectangle.Width - sngIndentOffset, intWidth)

                Else
                    'set the rectangle to draw into here
                    objTextRectangle = New RectangleF(sngIndentOffset, objRectangle.Y + intLineNumberOffset - 1, intMaxWidthOfString, objRectangle.Height - penWidth)

                    ' The name column shows the name from the action definitions; disabled actions
                    ' get a strikeout font.
                    Dim strText1 As String
                    strText1 = mobjProject.ActionsDefs.RetrieveActionNameFromActionType(objAction.ActionType)

                    'disabled action
                    If objAction.Disabled Then
                        .DrawString(strText1, New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Strikeout), _
                                                     New SolidBrush(Color.Black), objTextRectangle, format)

                    Else

                        ' for any other Action, write the action name
                        .DrawString(strText1, objFontString, _
                                           New SolidBrush(Color.Black), objTextRectangle, format)

                    End If
                End If

                ' Draw Action Color here if needed
                If Not objAction.Color = FOXEnum.genmActionColors.genmActionColors_Black Then


                    ' A 6-by-6-point swatch sits 2 points right of the row's left edge, left of
                    ' the line number, and is roughly centred in the first 5 units.
                    Dim RectangleA As RectangleF = New RectangleF(objRectangle.X + intSpacing - 11, objRectangle.Y + (CReportPage.UnitHeight * 5 - penWidth - 4) / 2 - 1.5, 6, 6)
                    Dim colBrush As New SolidBrush(Color.Transparent)
                    ' The current theme type is saved so it can be restored once the colour has
                    ' been read from the report theme.
                    Dim enmThemeType As FOXEnum.genmAppThemes = mobjTheme.ThemeType
                    mobjTheme.SwitchTheme(FOXEnum.genmAppThemes.gintTHEME_REPORT, False)

                    'now set the color of the brush based upon the action color
                    Select Case objAction.Color
                        Case FOXEnum.genmActionColors.genmActionColors_DarkRed
                            colBrush.Color = mobjTheme.ActionColor_DarkRed
                        Case FOXEnum.genmActionColors.genmActionColors_Red
                            colBrush.Color = mobjTheme.ActionColor_Red
                        Case FOXEnum.genmActionColors.genmActionColors_LightRed
                            colBrush.Color = mobjTheme.ActionColor_LightRed
                        Case FOXEnum.genmActionColors.genmActionColors_DarkPurple
                            colBrush.Color = mobjTheme.ActionColor_DarkPurple
                        Case FOXEnum.genmActionColors.genmActionColors_Purple
                            colBrush.Color = mobjTheme.ActionColor_Purple
                        Case FOXEnum.genmActionColors.genmActionColors_LightPurple
                            colBrush.Color = mobjTheme.ActionColor_LightPurple
                        Case FOXEnum.genmActionColors.genmActionColors_DarkBlue
                            colBrush.Color = mobjTheme.ActionColor_DarkBlue
                        Case FOXEnum.genmActionColors.genmActionColors_Blue
                            colBrush.Color = mobjTheme.ActionColor_Blue
                        Case FOXEnum.genmActionColors.genmActionColors_LightBlue
                            colBrush.Color = mobjTheme.ActionColor_LightBlue
                        Case FOXEnum.genmActionColors.genmActionColors_DarkCyan
                            colBrush.Color = mobjTheme.ActionColor_DarkCyan
                        Case FOXEnum.genmActionColors.genmActionColors_Cyan
                            colBrush.Color = mobjTheme.ActionColor_Cyan
                        Case FOXEnum.genmActionColors.genmActionColors_LightCyan
                            colBrush.Color = mobjTheme.ActionColor_LightCyan
                        Case FOXEnum.genmActionColors.genmActionColors_DarkGreen
                            colBrush.Color = mobjTheme.ActionColor_DarkGreen
                        Case FOXEnum.genmActionColors.genmActionColors_Green
                            colBrush.Color = mobjTheme.ActionColor_Green
                        Case FOXEnum.genmActionColors.genmActionColors_LightGreen
                            colBrush.Color = mobjTheme.ActionColor_LightGreen
                        Case FOXEnum.genmActionColors.genmActionColors_DarkLime
                            colBrush.Color = mobjTheme.ActionColor_DarkLime
                        Case FOXEnum.genmActionColors.genmActionColors_Lime
                            colBrush.Color = mobjTheme.ActionColor_Lime
                        Case FOXEnum.genmActionColors.genmActionColors_LightLime
                            colBrush.Color = mobjTheme.ActionColor_LightLime
                        Case FOXEnum.genmActionColors.genmActionColors_DarkYellow
                            colBrush.Color = mobjTheme.ActionColor_DarkYellow
                        Case FOXEnum.genmActionColors.genmActionColors_Yellow
                            colBrush.Color = mobjTheme.ActionColor_Yellow
                        Case FOXEnum.genmActionColors.genmActionColors_LightYellow
                            colBrush.Color = mobjTheme.ActionColor_LightYellow
                        Case FOXEnum.genmActionColors.genmActionColors_DarkOrange
                            colBrush.Color = mobjTheme.ActionColor_DarkOrange
                        Case FOXEnum.genmActionColors.genmActionColors_Orange
                            colBrush.Color = mobjTheme.ActionColor_Orange
                        Case FOXEnum.genmActionColors.genmActionColors_LightOrange
                            colBrush.Color = mobjTheme.ActionColor_LightOrange
                        Case FOXEnum.genmActionColors.genmActionColors_DarkSilver
                            colBrush.Color = mobjTheme.ActionColor_DarkSilver
                        Case FOXEnum.genmActionColors.genmActionColors_Silver
                            colBrush.Color = mobjTheme.ActionColor_Silver
                        Case FOXEnum.genmActionColors.genmActionColors_LightSilver
                            colBrush.Color = mobjTheme.ActionColor_LightSilver
                        Case Else

                            ' A colour without a case takes the theme's gutter background instead.
                            colBrush.Color = mobjTheme.GutterBackcolor
                    End Select
                    'restore this theme
                    mobjTheme.SwitchTheme(enmThemeType, False)

                    ' The swatch is drawn after the theme is switched back, using the colour
                    ' copied into the brush.
                    xGraph.DrawRectangle(colBrush, RectangleA)

                End If


                ' Comment-only actions have no detail line.
                If objAction.ActionType = FOXEnum.CommandType.cmdComment_NoOperation Then

                    ' draw nothing
                Else

                    Dim strFooter As String = String.Empty

                    strFooter = objAction.GetDetailLineCaption()

                    ' An empty caption falls back to the definition's action name, except for
                    ' start-loop and end-task actions, which keep it empty.
                    If strFooter.Trim = "" AndAlso Not objActionDef.ActionType = FOXEnum.CommandType.cmdStartLoop AndAlso Not objActionDef.ActionType = FOXEnum.CommandType.cmdEndTask Then
                        strFooter = objActionDef.ActionName
                    End If

                    ' Draw Command text here nearly at the top of the Draw Rectangle
                    ' adjust font as needs be if command is disabled
                    If objAction.Disabled Then
                        ' The detail font follows the disabled state, matching the strikeout on
                        ' the action name.
                        objFontDetail = New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Strikeout)
                    Else
                        objFontDetail = New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular)
                    End If
                    If objAction.ActionType = FOXEnum.CommandType.cmdRunApplication Then
                        'has parameters we have to do a single line command parameters
                        Dim sz As FOXPDFEngine.Drawing.XSize
                        ' Each caption line is drawn in its own band stepped by its measured
                        ' height, rounded by CInt. Lines measuring 10.4 points land at offsets 0,
                        ' 10 and 20.
                        Dim strLines() As String = strFooter.Split(New String() {System.Environment.NewLine, vbCrLf, vbLf}, StringSplitOptions.None)
                        Dim intNoteHeight As Integer = CReportPage.UnitHeight * 3 * strLines.Length
                        objTextRectangle = New RectangleF(sngXTarget, objTextRectangle.Top, objRectangle.Width - objTextRectangle.Right, intNoteHeight)

                        For i As Integer = 0 To strLines.Length() - 1
                            sz = xGraph.MeasureString(strLines(i), objFontDetail)
                            intNoteHeight = CInt(sz.Height) + 1
                            xGraph.DrawString(strLines(i), objFontDetail, objGreyBrush, New RectangleF(sngXTarget, objTextRectangle.Top + (i * CInt(sz.Height)), objRectangle.Width - objTextRectangle.Right, intNoteHeight), format)
                        Next

                    Else  'For all other commands
                        ' Other captions are wrapped to the space right of the rectangle set just
                        ' above, but only their first line is drawn.
                        lst = SplitStringByLineWidth(strFooter, CInt(objRectangle.Width - objTextRectangle.Right), xGraph, objFontDetail, format)

                        objTextRectangle = New RectangleF(sngXTarget, objTextRectangle.Top, objRectangle.Width - objTextRectangle.Right, _
                                                        CReportPage.UnitHeight * 3)
                        ' SplitStringByLineWidth returns at least one line even for an empty
                        ' caption, so item 0 exists here.
                        xGraph.DrawString(lst(0), objFontDetail, _
                                                    objGreyBrush, objTextRectangle, format)

                        ' When the caption wraps, an ellipsis is drawn just after the first line's
                        ' box to show that text was cut.
                        If lst.Count > 1 Then
                            xGraph.DrawString("...", objFontDetail, _
                                                        objGreyBrush, New RectangleF(objTextRectangle.Right, objTextRectangle.Top, _
                                                        objRectangle.Width - objTextRectangle.Right, CReportPage.UnitHeight * 3), format)
                        End If

                    End If

                End If

                ' draw the strTasks or Variable Changes text here
                If Not String.IsNullOrEmpty(strTaskDestinations) Then

                    ' Target text goes one band below the detail line, in the same grey.
                    objTextRectangle = New RectangleF(sngXTarget, objTextRectangle.Bottom, objRectangle.Width - objTextRectangle.Right, _
                                                  CReportPage.UnitHeight * 3)

                    ' draw the condition statement
                    xGraph.DrawString(strTaskDestinations, objFontDetail, _
                                        objGreyBrush, objTextRectangle, format)

                End If

                ' draw the lock, bookmark and breakpoint here
                If objAction.Locked Then
                    ' The lock is drawn 10 × 10 points, centred on X + 13 + 20 less half its pixel
                    ' width, just right of the number column.
                    Dim bmpImage As FOXPDFEngine.Drawing.XImage = FOXPDFEngine.Drawing.XImage.FromGdiPlusImage(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("LOCK")))
                    ' Interpolation is turned off so the small bitmap is not smoothed when scaled.
                    bmpImage.Interpolate = False
                    xGraph.DrawImage(bmpImage, New RectangleF(objRectangle.X + intSpacing + 20 - (bmpImage.PixelWidth / 2), _
                                                     objRectangle.Y + 4, 10, 10))
                End If
                ' Bookmark and breakpoint icons take the line-number spot, which is why the number
                ' is skipped for such actions.
                If objAction.Bookmarked Then
                    Dim bmpImage As FOXPDFEngine.Drawing.XImage = FOXPDFEngine.Drawing.XImage.FromGdiPlusImage(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("BOOKMARK")))
                    bmpImage.Interpolate = False
                    xGraph.DrawImage(bmpImage, New RectangleF(objRectangle.X + intSpacing - 0.5, _
                                                     objRectangle.Y + 4, 6, 10))
                End If
                If objAction.Breakpoint Then
                    Dim bmpImage As FOXPDFEngine.Drawing.XImage = FOXPDFEngine.Drawing.XImage.FromGdiPlusImage(mobjImageList.Images.Item(mobjImageList.Images.IndexOfKey("BREAKPOINT")))
                    bmpImage.Interpolate = False
                    xGraph.DrawImage(bmpImage, New RectangleF(objRectangle.X + intSpacing - 1.75, _
                                                     objRectangle.Y + 5, 8, 8))
                End If

                ' Draw Action Notes here
                If objAction.ActionType = FOXEnum.CommandType.cmdComment_NoOperation Then
                    ' Comment-only notes start at the top of the detail area, matching the 3 units
                    ' removed from their height; other notes start under the detail line.
                    objTextRectangle = New RectangleF(sngXTarget, objTextRectangle.Top, objRectangle.Width, CReportPage.UnitHeight * 3)
                Else
                    objTextRectangle = New RectangleF(sngXTarget, objTextRectangle.Bottom, objRectangle.Width, CReportPage.UnitHeight * 3)
                End If

                ' lstNotes is created empty for each action, so an action without notes draws no
                ' note lines.
                If lstNotes IsNot Nothing Then
                    For Each strNote As String In lstNotes
                        xGraph.DrawString(strNote, objFontDetail, _
                            New SolidBrush(Color.FromArgb(27, 169, 210)), _
                            objTextRectangle, _
                            format)
                        objTextRectangle = New RectangleF(sngXTarget, objTextRectangle.Bottom, objRectangle.Width, CReportPage.UnitHeight * 3)
                    Next
                Else
                    'just draw the one line of notes
                    xGraph.DrawString(strNotes, objFontDetail, _
                            New SolidBrush(Color.FromArgb(27, 169, 210)), _
                            objTextRectangle, _
                            format)

                End If


                ' draw the BreakPointSelectionLineOffset
                .SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
                ' The closing rule sits one pen width above the block's bottom. CInt rounds the
                ' offset to whole points.
                .DrawLine(New FOXPDFEngine.Drawing.XPen(Color.FromArgb(238, 242, 245), penWidth / 2), _
                        New Point(objRectangle.X, objRectangle.Y + CInt(objRectangle.Height - penWidth)), _
                        New Point(objRectangle.Right, objRectangle.Y + CInt(objRectangle.Height - penWidth)))

                ' The graphics is disposed inside the With block and cleared, so the next action
                ' opens a fresh one on its own page.
                .Dispose()
                xGraph = Nothing
            End With

        Next

        On Error Resume Next
        Exit Sub
        ' Error trapping
eh:
        ' An error while drawing one action is logged, and execution resumes with the next
        ' statement, so the remaining actions of the task are still drawn.
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Draws one variable as a 4-unit white row with Name, Type and Value columns, followed by a
    ''' separate block for wrapped notes when present. A rule closes whichever block came last.
    ''' </summary>
    Private Sub DrawVariablesReportGridRow(ByRef objVariable As FOXCore.CVariable)
        ' Initialize things

        Dim objBrush As FOXPDFEngine.Drawing.XBrush = New SolidBrush(Color.White)
        On Error GoTo eh

        Dim strName As String
        Dim strDataType As String
        Dim strValue As String
        Dim strNotes As String

        With objVariable
            strName = .Name
            strDataType = .DataTypeAsString()
            ' The value is read with Value(True) and converted with CStr for display.
            strValue = CStr(.Value(True))
            strNotes = .Notes
        End With

        Dim objFont As New FOXPDFEngine.Drawing.XFont("Segoe UI Light", 8, FOXPDFEngine.Drawing.XFontStyle.Regular)
        Dim format As New FOXPDFEngine.Drawing.XStringFormat()

        'set the format for this object with center
        With format
            .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
            .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
        End With

        '     allocate one block to it 
        Dim TupleA As Tuple(Of CReportPage, RectangleF) = AllocateBlock(4)

        ' Column x positions follow those of DrawVariablesReportGridHeader so the row lines up
        ' with the captions.
        Dim objPage As FOXPDFEngine.Pdf.PdfPage = TupleA.Item1.PDFPage
        Dim objRectangle As RectangleF = TupleA.Item2

        Dim intSpacing As Integer = 6
        Dim penWidth As Double = 1


        'get the bounds for the block
        Dim xGraph As FOXPDFEngine.Drawing.XGraphics = FOXPDFEngine.Drawing.XGraphics.FromPdfPage(objPage)
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighSpeed
        xGraph.DrawRectangle(objBrush, objRectangle)

        ' draw the first line of the name of the variable
        Dim objNewRectangle As New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, mintNameWidth, objRectangle.Height - penWidth)

        ' The name is wrapped to the Name column, but only the first line is drawn; a name needing
        ' two lines shows its first line followed by an ellipsis.
        Dim lst As List(Of String) = SplitStringByLineWidth(strName, mintNameWidth, xGraph, objFont, format)
        strName = lst(0)

        xGraph.DrawString(strName, objFont, New SolidBrush(Color.Black), objNewRectangle, format)

        ' if the name goes across multiple lines then add a little ellipsis after the name
        If lst.Count > 1 Then
            ' The shared format is switched to top-left for the ellipsis and switched back to
            ' centred afterwards, because the Type and Value columns use it next.
            With format
                .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
                .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
            End With
            ' The ellipsis starts at the column's right edge, 13 points above its bottom.
            xGraph.DrawString("...", objFont, New SolidBrush(Color.Black), _
                              New PointF(objNewRectangle.Right, objNewRectangle.Bottom - 13), format)
            With format
                .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
                .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
            End With
        End If

        '----------------------------------------------------------
        'this value can be put anywhere to the right of the name 
        Dim intSpacer As Integer = 25
        Dim intTypeWidth As Integer = 45
        ' Type column: 25 points after the name column, 45 points wide.
        objNewRectangle = New RectangleF(objNewRectangle.Right + intSpacer, objRectangle.Y, intTypeWidth, objRectangle.Height - penWidth)

        xGraph.DrawString(strDataType, objFont, New SolidBrush(Color.Black), objNewRectangle, format)

        '----------------------------------------------------------
        'the value takes the rest of the row
        objNewRectangle = New RectangleF(objNewRectangle.Right + intSpacer, objRectangle.Y, objRectangle.Width - objNewRectangle.Right - intSpacer, objRectangle.Height - penWidth)

        ' The value is wrapped to the row width minus the value column's left x, and only its
        ' first line is drawn, with an ellipsis when more follow.
        lst = SplitStringByLineWidth(strValue, CInt(objRectangle.Width - objNewRectangle.Left), xGraph, objFont, format)

        xGraph.DrawString(lst(0), objFont, New SolidBrush(Color.Black), objNewRectangle, format)

        If lst.Count > 1 Then
            With format
                .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Near
                .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
            End With
            xGraph.DrawString("...", objFont, New SolidBrush(Color.Black), _
                              New RectangleF(objNewRectangle.Right, objNewRectangle.Bottom - 13, 50, 50), format)
            With format
                .LineAlignment = FOXPDFEngine.Drawing.XLineAlignment.Center
                .Alignment = FOXPDFEngine.Drawing.XStringAlignment.Near
            End With
        End If
        '----------------------------------------------------------


        If Not String.IsNullOrEmpty(strNotes) Then

            'work out the number of lines that the notes need (at most three)
            Dim intNameLines As Integer = 1
            ' Lines are estimated against the row width, up to three. In a 500-point row, notes of
            ' 1100 points become 600 after one subtraction and 100 after a second, giving 3 lines
            ' and a 10-unit block.
            Dim sz As FOXPDFEngine.Drawing.XSize = xGraph.MeasureString(strNotes, objFont, format)
            Dim doubleWidth As Double = sz.Width
            While doubleWidth > objRectangle.Width AndAlso intNameLines < 3
                doubleWidth -= objRectangle.Width
                intNameLines += 1
            End While

            'allocate further room for the notes
            TupleA = AllocateBlock(3 * intNameLines + 1)
            ' The notes get their own allocation, so they may begin on the next page. The closing
            ' rule follows this block.
            objRectangle = TupleA.Item2

            objNewRectangle = New RectangleF(objRectangle.X + intSpacing, objRectangle.Y, objRectangle.Width, CReportPage.UnitHeight * 3)

            ' get the lines of the string to show and show them
            lst = Nothing
            sz = xGraph.MeasureString(strNotes, objFont, format)
            ' Notes that fit are drawn as one line; wider notes are wrapped to the row width in
            ' 3-unit bands.
            If sz.Width > objRectangle.Width Then
                lst = SplitStringByLineWidth(strNotes, CInt(objRectangle.Width), xGraph, objFont, format)
            End If

            If lst IsNot Nothing Then
                For Each strPhrase As String In lst
                    xGraph.DrawString(strPhrase, objFont, _
                        New SolidBrush(Color.FromArgb(27, 169, 210)), _
                        objNewRectangle, _
                        format)
                    objNewRectangle = New RectangleF(objRectangle.X + intSpacing, objNewRectangle.Bottom, objRectangle.Width, CReportPage.UnitHeight * 3)
                Next
            Else
                ' just draw the notes (they must fit onto one line)
                xGraph.DrawString(strNotes, objFont, New SolidBrush(Color.FromArgb(27, 169, 210)), _
                          objNewRectangle, format)

            End If
        End If

        ' draw the BreakPointSelectionLineOffset
        xGraph.SmoothingMode = FOXPDFEngine.Drawing.XSmoothingMode.HighQuality
        ' Half-point rule one point above the bottom of the last block allocated for this
        ' variable.
        xGraph.DrawLine(New FOXPDFEngine.Drawing.XPen(Color.FromArgb(238, 242, 245), penWidth / 2), _
                        New Point(objRectangle.X, objRectangle.Bottom - penWidth), New Point(objRectangle.Right, objRectangle.Bottom - penWidth))

        ' Make sure and release the GDI+ resources
        xGraph.Dispose()
        xGraph = Nothing


        On Error Resume Next
        Exit Sub

        ' Error trapping
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region

    ' Helper functions
    Public Function SplitStringByLineWidth(ByVal strText As String, ByVal intAvailableWidth As Integer, _
                                            ByRef objGraphics As FOXPDFEngine.Drawing.XGraphics, ByRef objFont As FOXPDFEngine.Drawing.XFont, ByRef objStringFormat As FOXPDFEngine.Drawing.XStringFormat) As List(Of String)

        ' Wraps text into lines no wider than intAvailableWidth when drawn with the given font and
        ' format on objGraphics. Line breaks become forced breaks, words are packed greedily, and
        ' a word wider than a whole line is cut letter by letter. An empty string still yields at
        ' least one empty line, which callers rely on when reading item 0.
        Dim lngErrNumber As Integer

        Dim strErrDescription As String
        Dim strWord As String = String.Empty

        On Error GoTo eh

        ' Trim removes leading and trailing whitespace, including line breaks, so the text never
        ' begins or ends with a break marker.
        strText = strText.Trim
        ' Each kind of break becomes a marker padded with spaces, so after splitting it stands as
        ' a word of its own. "a", CRLF, CRLF, "b" yields the words a, marker, empty, marker, b and
        ' the lines "a", "" and "b", keeping the blank line.
        strText = strText.Replace(vbCrLf, " [[[BREAK]]] ")
        strText = strText.Replace(vbLf, " [[[BREAK]]] ")
        strText = strText.Replace(vbCr, " [[[BREAK]]] ")
        strText = strText.Replace(vbNewLine, " [[[BREAK]]] ")

        SplitStringByLineWidth = New List(Of String)

        ' A run of spaces produces empty words. They leave no trace because each joined line is
        ' trimmed, so "a  b" packs to "a b".
        Dim arr() As String = strText.Split(" "c)

        Dim strTemp As String = String.Empty

        For intWordIndex As Integer = 0 To arr.Length - 1

            ' A forced break emits the pending line, even an empty one, and starts a new line.
            strWord = arr(intWordIndex)
            'if there are no words in that line then treat it as a break in the text stream
            If strWord.Trim = " [[[BREAK]]] ".Trim Then
                SplitStringByLineWidth.Add(strTemp)
                strTemp = String.Empty
            Else
                ' ok first see if the width is going to be too wide. if so then we need to split the word
                Dim sz As FOXPDFEngine.Drawing.XSize = objGraphics.MeasureString(strWord, objFont, objStringFormat)

                'go through each newly formed word and see if it fits with the others
                ' if it fits with the other then add it otherwise start a new line
                If sz.Width > intAvailableWidth Then
                    ' A word wider than the whole line is cut character by character. Each chunk
                    ' that fits becomes a line of its own, after the line pending before the word.
                    If strTemp <> String.Empty Then
                        ' The pending line is emitted first so that the cut pieces of the long
                        ' word follow it in order.
                        SplitStringByLineWidth.Add(strTemp)
                        strTemp = String.Empty
                    End If
                    With objGraphics
                        ' Characters are added one at a time. When one makes the piece too wide,
                        ' the piece before it becomes a line and that character starts the next
                        ' one.
                        Dim build As Text.StringBuilder = New Text.StringBuilder(strWord.Length)
                        Dim strPreviousTemp As String = String.Empty
                        For Letterindex As Integer = 0 To strWord.Length - 1
                            build.Append(strWord.Chars(Letterindex))
                            sz = .MeasureString(build.ToString(), objFont, objStringFormat)
                            ' With 50 points available and letters 12 points wide, "ABCDEFG" gives
                            ' "ABCD" (48) and then "EFG".
                            If sz.Width > intAvailableWidth Then
                                SplitStringByLineWidth.Add(strPreviousTemp)
                                build.Clear()
                                build.Append(strWord.Chars(Letterindex))
                                strPreviousTemp = build.ToString()
                            Else
                                strPreviousTemp = build.ToString()
                            End If
                        Next

                        ' The last piece of a long word becomes a line by itself; the words after
                        ' it start a new line.
                        SplitStringByLineWidth.Add(strPreviousTemp)
                    End With
                Else
                    'first lets test the size of the word being tested

                    Dim doublePrevWidth As Double
                    ' The pending line plus one space, plus the new word, is compared with the
                    ' width. At 100 available, a pending width of 70 with a 40-point word gives
                    ' 110, so the word moves to the next line.
                    doublePrevWidth = objGraphics.MeasureString(strTemp + " ", objFont, objStringFormat).Width

                    Dim doubleNewWidth As Double
                    doubleNewWidth = objGraphics.MeasureString(strWord, objFont, objStringFormat).Width

                    If doublePrevWidth + doubleNewWidth > intAvailableWidth Then
                        SplitStringByLineWidth.Add(strTemp)
                        strTemp = strWord
                        ' The final word is flushed here, because nothing after the loop adds the
                        ' pending line.
                        If intWordIndex = arr.Length - 1 Then
                            SplitStringByLineWidth.Add(strTemp)
                        End If
                    Else
                        ' Joining with a space and then trimming means the first word of an empty
                        ' line gets no leading space.
                        strTemp += " " + strWord
                        strTemp = strTemp.Trim
                        If intWordIndex = arr.Length - 1 Then
                            SplitStringByLineWidth.Add(strTemp)
                        End If
                    End If
                End If
            End If

        Next

        On Error Resume Next
        Exit Function

        ' Error trapping
eh:
        ' This handler prints without tracing and resumes, so callers receive whatever lines had
        ' been built when the error occurred.
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Function

#End Region

#Region " IDisposable Support "
    ''' <summary>
    ''' Set once the first Dispose has run; later calls skip the tracing and cleanup.
    ''' </summary>
    Private mblnDisposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        ' Traces entry and whether the call came from code or finalization, then releases the
        ' mobjDiag reference.
        On Error GoTo eh
        If Not mblnDisposedValue Then
            ' If debug/trace is active, trace the current method name
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_DEFAULT, -1)
                If blnDisposing Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically", 0, 0, False, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_DEFAULT, True, False, -1)
                Else
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method", 0, 0, False, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_DEFAULT, True, False, -1)
                End If
            End If
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_DEFAULT, -1)
            End If
            ' Cleared after the exit trace, so tracing in this method still has the tracer to use.
            mobjDiag = Nothing
        End If
        ' Set outside the If, so a repeat call finds it already True and does nothing.
        mblnDisposedValue = True
        On Error Resume Next
        Exit Sub
eh:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.gintTRACELINECOLOR_RED, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the cleanup with blnDisposing True, then tells the garbage collector not to
        ' finalize this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
