' Shows the botflows registered under one product key in a themed grid below a painted header
' band, and lets the user add, edit and delete them through the license object. Data comes from
' the license server into the mobjBotflows array through UpdateBotflowInfo, and
' RefreshPublishedBotflows then turns each entry into a grid row whose tag holds that entry.
' ApplyLang sizes and builds the columns from the same array. The form mode passed to the
' constructor decides the window width, which columns appear, whether the header shows an add
' button and which delete routine runs. Setting Theme runs ApplyTheme and ApplyLang, which load
' data and build columns, so the language engine, product key info and license object must be set
' before Theme. Most routines log an error through MyPrintErr and then resume at the statement
' after the failure instead of stopping.
Imports ValleMex.ccScrollbar
Imports ValleMex.CGridCol
Imports ValleMex.ucGrid
Imports FOXDiag.modDiag
Imports FOXLanguage.modLanguage
Imports FOXClientLicense.modLicenseConstants
Imports FOXEnum.modEnum

Public Class frmBotflows

    ''' <summary>
    ''' Height in pixels of the painted header band. It also sets the grid's top offset and the side
    ''' of the square add button, so changing it moves all three together.
    ''' </summary>
    Private mintHEADER_HEIGHT As Integer = 30
    Private mstrHEADER_TEXT As String = "Botflows"

    ''' <summary>
    ''' Column keys link each AddColumn call to the later ColumnNoByColumnKey lookups that write and
    ''' read cells. Each key must stay unique and must be spelled the same way in both places.
    ''' </summary>
    Private Const mstrCOLUMNKEY_BOTFLOWID As String = "strBotflowID"
    Private Const mstrCOLUMNKEY_BOTFLOWNAME As String = "strBotflowFileName"
    Private Const mstrCOLUMNKEY_DATEPUBLISHED As String = "strDatePublished"
    Private Const mstrCOLUMNKEY_STATUS As String = "strStatus"
    Private Const mstrCOLUMNKEY_SIGNATURE As String = "strSignatrure"
    Private Const mstrCOLUMNKEY_MACHINE As String = "strMachine"
    Private Const mstrCOLUMNKEY_DOMAIN As String = "strDomain"
    Private Const mstrCOLUMNKEY_PRODUCTKEYID As String = "strProductKeyID"

    ''' <summary>
    ''' Services handed in through the properties below. Several routines call them directly, so
    ''' they must be assigned before the form loads or paints.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As FOXThemes.CTheme = Nothing
    Private mobjLanguage As FOXLanguage.CLanguage = Nothing
    Private mobjLicenseActivation As FOXClientLicense.CLicense = Nothing
    ''' <summary>
    ''' Supplies the product key and BotflowCoolDownDays. The cool-down drives the Status column and
    ''' every lock check on delete.
    ''' </summary>
    Private mobjProductkeyInfo As FOXClientLicense.CProductKeyInfo = Nothing
    ''' <summary>
    ''' Cached result of the last QueryBotflows call. Each grid row's tag points to one element, so
    ''' the array has to match the rows until the next refresh.
    ''' </summary>
    Private mobjBotflows() As FOXClientLicense.modLicenseConstants.BotflowInfo = Nothing
    Private mobjCore As FOXCore.CCore = Nothing

    ''' <summary>
    ''' Shared brush whose Color is reassigned before each fill or text draw in OnPaint.
    ''' </summary>
    Private mobjBrush As New SolidBrush(Color.White)
    Private mobjFont As New Font("Segoe UI", 10)
    ''' <summary>
    ''' Format for header text. LineLimit drops lines that don't fully fit, and the trimming setting
    ''' ends cut text with an ellipsis.
    ''' </summary>
    Private mobjStringFormat_HeaderText As Drawing.StringFormat = Nothing
    ''' <summary>
    ''' Stays an empty rectangle in Modify_Declared mode because OnPaint assigns it only in other
    ''' modes. Contains therefore never matches there, and the add button can't be hovered or
    ''' clicked.
    ''' </summary>
    Private mrectAddButtonHotspot As Rectangle = Nothing
    ''' <summary>
    ''' Guard checked first by the mouse and paint handlers, which return at once when it is False.
    ''' </summary>
    Private mblnRedraw As Boolean = True
    ''' <summary>
    ''' True while the pointer is over the add button. It drives the highlight fill and gates the
    ''' click in MouseUp.
    ''' </summary>
    Private mblnAddButtonHovered As Boolean = False
    ''' <summary>
    ''' Copied from ProductKeyinfo.ProductKey and passed to QueryBotflows as the key whose botflows
    ''' are listed.
    ''' </summary>
    Private mstrProductKey As String = String.Empty
    ''' <summary>
    ''' Number of botflows from the last query, computed as UBound + 1. RefreshPublishedBotflows
    ''' builds exactly this many rows.
    ''' </summary>
    Private mintBotflowCount As Integer = 0

    ''' <summary>
    ''' Replaced by the constructor argument. It is compared against Modify_Declared and
    ''' Modify_Published throughout the form.
    ''' </summary>
    Private mvenmFormMode As FOXEnum.genmFormMode = FOXEnum.genmFormMode.Modify_Declared

    ''' <summary>
    ''' Starting column widths in pixels. SetLengthOfLongestColValue only ever raises them, so they
    ''' act as minimums and keep any widening across later refreshes.
    ''' </summary>
    Private mintColumnWidth_BOTFLOWID As Integer = 80
    Private mintColumnWidth_BOTFLOWNAME As Integer = 280
    Private mintColumnWidth_DATEPUBLISHED As Integer = 150
    Private mintColumnWidth_STATUS As Integer = 175
    Private mintColumnWidth_SIGNATURE As Integer = 280
    Private mintColumnWidth_MACHINE As Integer = 150
    Private mintColumnWidth_DOMAIN As Integer = 150
    Private mintColumnWidth_PRODUCTKEYID As Integer = 100

    ''' <summary>
    ''' Raised only by DeleteDeclaredBotflow, with both arguments False, after at least one deletion
    ''' succeeded and the grid was reloaded.
    ''' </summary>
    Public Event BotflowUnPublished(ByVal blnPublish As Boolean, ByVal blnNewProjet As Boolean)

#Region "PROPERTIES"
    ''' <summary>
    ''' Count as of the last UpdateBotflowInfo call. It is zero before any query and after a
    ''' response with error code 400.
    ''' </summary>
    Public ReadOnly Property BotflowCount() As Integer
        Get
            Return mintBotflowCount
        End Get
    End Property
    ''' <summary>
    ''' Used for history logging when a botflow is deleted. The delete code calls it without
    ''' checking for Nothing.
    ''' </summary>
    Public WriteOnly Property Core() As FOXCore.CCore
        Set(value As FOXCore.CCore)
            mobjCore = value
        End Set
    End Property
    ''' <summary>
    ''' The error handlers trace through this object only when it is set and its IsTraceOn is True.
    ''' </summary>
    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(objValue As FOXDiag.CDiag)
            On Error GoTo ErrorHandler

            mobjDiag = objValue

            On Error GoTo 0
            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Set
    End Property
    ''' <summary>
    ''' The same list feeds the grid's icons and the ADD_LIGHT image painted on the header add
    ''' button.
    ''' </summary>
    Public WriteOnly Property ImageList() As ImageList
        Set(objValue As ImageList)
            On Error GoTo ErrorHandler

            mobjMainImageList = objValue
            grdBotflows.MainImageList = objValue

            On Error GoTo 0
            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Set
    End Property
    ''' <summary>
    ''' OnPaint and the grid-building code call this engine without checking for Nothing, so it has
    ''' to be set before the form is shown. The grid gets the same engine for its own texts.
    ''' </summary>
    Public WriteOnly Property LanguagEngine() As FOXLanguage.CLanguage
        Set(objValue As FOXLanguage.CLanguage)
            On Error GoTo ErrorHandler

            mobjLanguage = objValue
            grdBotflows.LanguageEngine = objValue

            On Error GoTo 0
            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Set
    End Property
    Public Property LicenseActivation() As FOXClientLicense.CLicense
        Get
            Return mobjLicenseActivation
        End Get
        Set(objValue As FOXClientLicense.CLicense)
            mobjLicenseActivation = objValue
        End Set
    End Property
    ''' <summary>
    ''' The setter reads ProductKey straight away, so passing Nothing raises an error that has no
    ''' handler here. The cached key is what UpdateBotflowInfo sends to the server.
    ''' </summary>
    Public Property ProductKeyinfo() As FOXClientLicense.CProductKeyInfo
        Get
            Return mobjProductkeyInfo
        End Get
        Set(objValue As FOXClientLicense.CProductKeyInfo)
            mobjProductkeyInfo = objValue
            mstrProductKey = objValue.ProductKey
        End Set
    End Property
    ''' <summary>
    ''' Setting the theme triggers ApplyTheme, which runs ApplyLang and so queries the server and
    ''' rebuilds the grid columns. LanguagEngine, ProductKeyinfo and LicenseActivation must already
    ''' be set when this runs.
    ''' </summary>
    Public WriteOnly Property Theme() As FOXThemes.CTheme
        Set(objValue As FOXThemes.CTheme)
            On Error GoTo ErrorHandler

            mobjTheme = objValue
            grdBotflows.Theme = mobjTheme
            ApplyTheme()

            On Error GoTo 0
            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Set
    End Property
#End Region

#Region "CONSTRUCTORS"
    ''' <summary>
    ''' The mode chosen here is kept for the form's lifetime. It shapes the window size, the grid
    ''' icons, the header button and the column set.
    ''' </summary>
    Public Sub New(ByVal venmfromMode As FOXEnum.genmFormMode)

        ' This call is required by the designer.
        On Error GoTo ErrorHandler

        InitializeComponent()

        ' ResizeRedraw repaints the header on every resize so the band and the right-aligned add
        ' button follow the width. Double buffering keeps those repaints from flickering.
        ResizeRedraw = True
        DoubleBuffered = True
        Text = "Botflows"
        StartPosition = FormStartPosition.CenterParent

        ' Modify_Declared shows fewer columns, with no ID, signature or product key ID, so the
        ' form opens narrower: 900 pixels against 1100.
        If venmfromMode = FOXEnum.genmFormMode.Modify_Declared Then

            Me.Size = New Size(900, 400)
        Else

            Me.Size = New Size(1100, 400)
        End If

        Me.ShowIcon = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable


        With grdBotflows
            .BorderThickness = 0
            .HeaderHeight = 27
            .RowPadding = 5
            .MultiSelect = False
            .ShowNotes = False
            .ShowHeaders = True
            ' The grid sits directly under the header band. With anchors on all four sides it
            ' stretches with the form.
            .Location = New Point(0, mintHEADER_HEIGHT)
            .Width = ClientSize.Width
            ' Subtracting the band height makes the grid's bottom edge meet the bottom of the
            ' client area.
            .Height = ClientSize.Height - mintHEADER_HEIGHT
            .VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Auto_Expand_Mode
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom

            ' The second EnableIcons argument is False only in Modify_Declared mode and True in
            ' every other mode.
            If venmfromMode = FOXEnum.genmFormMode.Modify_Declared Then

                .EnableIcons(True, False)
            Else

                .EnableIcons(True, True)
            End If

            .AutoScroll = True
            .ShowGridlines = True
            .RowPadding = 5
            .FontSize = 9

        End With

        mobjStringFormat_HeaderText = New Drawing.StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter

        ' Stored after the grid setup, because the code above reads the argument directly.
        mvenmFormMode = venmfromMode

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
#End Region

#Region "WINDOWS EVENT HANDLERS"
    ''' <summary>
    ''' With no cached botflows the refresh forces a server query. If ApplyLang already filled the
    ''' cache when Theme was set, the existing data is shown without querying again.
    ''' </summary>
    Private Sub frmBotflows_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        If mobjBotflows Is Nothing OrElse mobjBotflows.Count < 1 Then

            RefreshPublishedBotflows("", False, True)
        Else

            RefreshPublishedBotflows("", False, False)
        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the hover highlight when the pointer leaves the form, so the add button doesn't stay
    ''' lit.
    ''' </summary>
    Private Sub frmBotflows_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        On Error GoTo ErrorHandler

        If Not mblnRedraw Then Exit Sub

        mblnAddButtonHovered = False

        Invalidate()

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    Private Sub frmBotflows_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Dim blnHoverState As Boolean = False
        On Error GoTo ErrorHandler

        If Not mblnRedraw Then Exit Sub

        ' Keeping the old state lets the handler repaint only when the pointer crosses the
        ' button's edge, not on every move.
        blnHoverState = mblnAddButtonHovered

        If (mrectAddButtonHotspot.Contains(e.Location)) Then

            mblnAddButtonHovered = True
        Else

            mblnAddButtonHovered = False
        End If

        If blnHoverState <> mblnAddButtonHovered Then Invalidate()

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    Private Sub frmBotflows_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        On Error GoTo ErrorHandler


        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Paints the header band, the optional add button and the localized title. The grid covers
    ''' everything below the band.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim intAvailableWidth As Integer = ClientSize.Width
        On Error GoTo ErrorHandler

        If Not mblnRedraw Then Exit Sub
        MyBase.OnPaint(e)

        Dim objGraphics = e.Graphics
        objGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed

        ' Without a theme the band falls back to a fixed RGB value. Otherwise it uses the theme's
        ' secondary header colour.
        If mobjTheme Is Nothing Then

            mobjBrush.Color = Color.FromArgb(54, 169, 224)
        Else

            mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
        End If
        objGraphics.FillRectangle(mobjBrush, 0, 0, ClientSize.Width, mintHEADER_HEIGHT)

        ' Only modes other than Modify_Declared get an add button. Its hotspot is a header-height
        ' square flush with the right edge, recomputed on each paint so it follows resizing.
        ' Example: a client width of 1084 and a height of 30 give a square from x 1054 to 1084.
        If mvenmFormMode <> FOXEnum.genmFormMode.Modify_Declared Then

            mrectAddButtonHotspot = New Rectangle((ClientSize.Width - mintHEADER_HEIGHT), 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)

            ' The highlight is drawn only when a theme is set and the button is hovered. Every
            ' other case leaves the brush transparent and skips the fill.
            If mobjTheme Is Nothing Then

                mobjBrush.Color = Color.Transparent
            ElseIf mblnAddButtonHovered = False Then

                mobjBrush.Color = Color.Transparent
            Else

                mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor
            End If

            If mobjBrush.Color <> Color.Transparent Then

                objGraphics.FillRectangle(mobjBrush, mrectAddButtonHotspot)
            End If

            objGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality

            With mobjMainImageList
                ' The icon sits 7 pixels in from the hotspot's top-left corner, the same inset
                ' used for the title text.
                .Draw(e.Graphics, mrectAddButtonHotspot.Left + 7, mrectAddButtonHotspot.Top + 7, .Images.IndexOfKey("ADD_LIGHT"))
            End With

            objGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighSpeed


            intAvailableWidth -= mrectAddButtonHotspot.Width
        End If



        ' The title is always drawn in white at (7, 7), whatever the theme.
        mobjBrush.Color = Color.White
        objGraphics.DrawString(mobjLanguage.Lang("MAINFORM_BOTFLOWS_BOTFLOWS", FOXEnum.genmLanguage.User_Language), _
                               mobjFont, _
                               mobjBrush, _
                               7, _
                               7)

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

#Region "PRIVATE FUNCTIONS"
    ''' <summary>
    ''' Rebuilds the grid from scratch: it reloads the data, sizes the columns to that data, then
    ''' adds the columns for the current mode.
    ''' </summary>
    Private Sub ApplyLang()
        On Error GoTo ErrorHandler

        ' Without a language engine there are no column titles, so the grid is left untouched.
        If mobjLanguage Is Nothing Then Exit Sub

        Me.Text = mobjLanguage.Lang("MAINFORM_BOTFLOWS_BOTFLOWS", FOXEnum.genmLanguage.User_Language)

        ' The data must load before InitGridBotflows, because the width calculation walks
        ' mobjBotflows. The widths must also be final before AddColumn reads them.
        UpdateBotflowInfo()
        InitGridBotflows()

        With grdBotflows
            .Reset()
            ' Column order follows the AddColumn calls: ID, name, date, status, signature,
            ' machine, domain, product key ID. The ID, signature and product key ID columns exist
            ' only in Modify_Published mode.
            If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_BOTFLOWID", FOXEnum.genmLanguage.User_Language), mintColumnWidth_BOTFLOWID, 10, True, False, False, 0, mstrCOLUMNKEY_BOTFLOWID)
            .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_NAME", FOXEnum.genmLanguage.User_Language), mintColumnWidth_BOTFLOWNAME, 10, True, False, False, 0, mstrCOLUMNKEY_BOTFLOWNAME)
            .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_DATEPUBLISHED", FOXEnum.genmLanguage.User_Language), mintColumnWidth_DATEPUBLISHED, 10, True, False, False, 0, mstrCOLUMNKEY_DATEPUBLISHED)
            ' A cool-down of zero or less means nothing is ever locked, so the Status column is
            ' left out.
            If mobjProductkeyInfo.BotflowCoolDownDays > 0 Then

                .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_STATUS", FOXEnum.genmLanguage.User_Language), mintColumnWidth_STATUS, 10, True, False, False, 0, mstrCOLUMNKEY_STATUS)
            End If

            If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_SIGNATURE", FOXEnum.genmLanguage.User_Language), mintColumnWidth_SIGNATURE, 10, True, False, False, 0, mstrCOLUMNKEY_SIGNATURE)
            .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_MACHINE", FOXEnum.genmLanguage.User_Language), mintColumnWidth_MACHINE, 10, True, False, False, 0, mstrCOLUMNKEY_MACHINE)
            .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_DOMIN", FOXEnum.genmLanguage.User_Language), mintColumnWidth_DOMAIN, 10, True, False, False, 0, mstrCOLUMNKEY_DOMAIN)
            If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then .AddColumn(mobjLanguage.Lang("MAINFORM_BOTFLOWS_PRODUCTKEYID", FOXEnum.genmLanguage.User_Language), mintColumnWidth_PRODUCTKEYID, 10, True, False, False, 0, mstrCOLUMNKEY_PRODUCTKEYID)
        End With

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' The background follows the form's Enabled state at the moment the theme is set. The
    ''' ApplyLang call afterwards is what loads the data and builds the grid.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler

        If mobjTheme Is Nothing Then Exit Sub

        If Me.Enabled = True Then

            Me.BackColor = mobjTheme.BackgroundColor_Enabled
        Else

            Me.BackColor = mobjTheme.BackgroundColor_Disabled
        End If

        ApplyLang()

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Deletes the selected rows in Modify_Published mode, asking for one confirmation per row and
    ''' skipping any row still inside the cool-down.
    ''' </summary>
    Private Sub DeletePublishedBotflow()
        Dim intBotflowID As Integer = 0
        Dim strBotflowName As String = String.Empty
        Dim dtmDatePublished As Date = Nothing
        Dim objServerDateTime As New FOXClientLicense.modLicenseConstants.ServerTimeInfo
        Dim dtmCurrentDateTime As Date = Nothing
        Dim intITProviderCoolDownDays = 0
        Dim blnDeleted As Boolean = False

        On Error GoTo ErrorHandler

        If grdBotflows Is Nothing Then Exit Sub

        ' Today's date comes from the license server, not the local clock. The month, day and year
        ' are joined into text and converted to a Date, so the time of day is dropped.
        mobjLicenseActivation.QueryLicenseServerDateTime(objServerDateTime)
        dtmCurrentDateTime = objServerDateTime.Month & " " & objServerDateTime.Day & " " & objServerDateTime.Year
        ' Unlike DeleteDeclaredBotflow, this routine works with the full cool-down, and its lock
        ' message states that full number of days.
        intITProviderCoolDownDays = mobjProductkeyInfo.BotflowCoolDownDays

        With grdBotflows

            ' An empty grid and a grid with rows but no selection get different warnings, and
            ' either case ends the routine.
            If .RowCount <= 0 Then

                MsgBox(mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_NOBOTFLOWS", FOXEnum.genmLanguage.User_Language), _
                       MsgBoxStyle.Exclamation, _
                       mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language))

                Exit Sub
            ElseIf .SelectedRows.Count = 0 Then

                MsgBox(mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_PUBLISHEDBOTFLOW", FOXEnum.genmLanguage.User_Language), _
                       MsgBoxStyle.Exclamation, _
                       mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language))
                Exit Sub
            End If

            ' With MultiSelect off this loop normally runs once, but it handles any number of
            ' selected rows.
            For i = 0 To .SelectedRows.Count - 1

                intBotflowID = .GetRowTag(.SelectedRows(i))
                strBotflowName = .GetCellText(.SelectedRows(i), .ColumnNoByColumnKey(mstrCOLUMNKEY_BOTFLOWNAME))
                ' The publish date is parsed back from the displayed MM/dd/yy text, so it carries
                ' no time part.
                dtmDatePublished = .GetCellText(.SelectedRows(i), .ColumnNoByColumnKey(mstrCOLUMNKEY_DATEPUBLISHED))

                ' A row is locked while its publish date plus the cool-down lies after today. With
                ' 7 days, a row published 3 days ago gives a date 4 days ahead, so it is locked. A
                ' row published exactly 7 days ago gives today, which is not later, so deletion is
                ' offered.
                If CDate(DateAdd("d", intITProviderCoolDownDays, dtmDatePublished)) > dtmCurrentDateTime Then


                    MsgBox(mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_CURRENTLYLOCKED", FOXEnum.genmLanguage.User_Language) & _
                           vbCrLf & vbCrLf & _
                           mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_CANNOTBEDELETEDFOR", FOXEnum.genmLanguage.User_Language) & " " & _
                           intITProviderCoolDownDays & " " & IIf(intITProviderCoolDownDays = 1, mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_DAY", FOXEnum.genmLanguage.User_Language), mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_DAYS", FOXEnum.genmLanguage.User_Language)) & "." _
                           , MsgBoxStyle.Information, _
                           mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language))

                    Continue For
                Else

                    ' The confirmation replaces the ~#1 placeholder with the row's name, and the
                    ' second button (No) is the default.
                    If MsgBox(mobjLanguage.Lang("MAINFORM_BOTFLOWS_DELETE_CONFIRM", FOXEnum.genmLanguage.User_Language).Replace("~#1", strBotflowName), _
                              MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo Or + MsgBoxStyle.Question Or + MsgBoxStyle.DefaultButton2, _
                              mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language)) = MsgBoxResult.Yes Then

                        If mvenmFormMode = FOXEnum.genmFormMode.Modify_Declared Then

                            mobjCore.HistoryLogger.LogHistory(FOXEnum.genmHistoryEventID.HistoryEventID_2029_ForceUnConnectionOfWebsite, "", "", "", UCase(Trim(strBotflowName)), "", "", "", "", "", False, "", False, "", 0)
                        End If

                        With mobjLicenseActivation

                            ' A failed server delete leaves blnDeleted unchanged, and the
                            ' remaining selected rows are still processed.
                            If .DeleteBotflow(intBotflowID) = True Then

                                blnDeleted = True
                            End If

                        End With

                    End If

                End If
            Next

            ' The grid is reloaded with a forced query only when at least one delete succeeded.
            ' Declining or failing every row leaves the display as it was.
            If blnDeleted = True Then

                RefreshPublishedBotflows("", False, True)
            End If

        End With

        On Error GoTo 0

        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Widens one column, chosen by key, to fit its longest value across mobjBotflows. It returns
    ''' False when there are no botflows, otherwise True once the measurement step is reached.
    ''' </summary>
    Private Function SetLengthOfLongestColValue(ByVal strColKey As String) As Boolean
        Dim strLongestValue As String = String.Empty
        Dim objSize As Size
        Dim objFont As New Font("Segoe UI", 10)
        Dim strStatus As String = String.Empty
        On Error GoTo ErrorHandler

        SetLengthOfLongestColValue = False

        ' With no botflows the widths stay at their current values.
        If mobjBotflows Is Nothing OrElse mobjBotflows.Count < 1 Then Exit Function

        ' The longest value is judged by character count, and only that winning string is measured
        ' in pixels. A later value of equal length never replaces an earlier one.
        For Each objBotflow In mobjBotflows
            Select Case strColKey
                Case mstrCOLUMNKEY_BOTFLOWID
                    If objBotflow.BotflowID.ToString.Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.BotflowID.ToString
                    End If

                Case mstrCOLUMNKEY_BOTFLOWNAME
                    If objBotflow.BotflowFileName.Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.BotflowFileName
                    End If

                ' Uses the same MM/dd/yy format as the grid cells, so the measured text matches
                ' what is shown.
                Case mstrCOLUMNKEY_DATEPUBLISHED
                    If objBotflow.DateLastChanged.ToString("MM/dd/yy").Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.DateLastChanged.ToString("MM/dd/yy")
                    End If

                Case mstrCOLUMNKEY_DOMAIN
                    If objBotflow.Domain.Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.Domain
                    End If

                Case mstrCOLUMNKEY_MACHINE
                    If objBotflow.MachineName.Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.MachineName
                    End If

                Case mstrCOLUMNKEY_PRODUCTKEYID
                    If objBotflow.ProductKeyID.ToString.Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.ProductKeyID.ToString
                    End If

                Case mstrCOLUMNKEY_SIGNATURE
                    If objBotflow.Signature.Length > strLongestValue.Length Then

                        strLongestValue = objBotflow.Signature
                    End If

                ' Status text is built for each botflow through CalculateBoflowStatus, which asks
                ' the license server for the date on every call.
                Case mstrCOLUMNKEY_STATUS
                    strStatus = CalculateBoflowStatus(objBotflow)

                    If strStatus.Length > strLongestValue.Length Then

                        strLongestValue = strStatus
                    End If

            End Select

        Next

        ' Measured with this function's own Segoe UI 10 font, created at the top of the function.
        objSize = System.Windows.Forms.TextRenderer.MeasureText(strLongestValue, objFont)

        ' A column only grows, and when it does it becomes the text width plus 20 pixels. Example:
        ' with the name column at 280, a longest name measuring 300 sets it to 320, while one
        ' measuring 250 leaves it at 280.
        Select Case strColKey
            Case mstrCOLUMNKEY_BOTFLOWID
                If objSize.Width > mintColumnWidth_BOTFLOWID Then

                    mintColumnWidth_BOTFLOWID = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_BOTFLOWNAME
                If objSize.Width > mintColumnWidth_BOTFLOWNAME Then

                    mintColumnWidth_BOTFLOWNAME = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_DATEPUBLISHED
                If objSize.Width > mintColumnWidth_DATEPUBLISHED Then

                    mintColumnWidth_DATEPUBLISHED = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_DOMAIN
                If objSize.Width > mintColumnWidth_DOMAIN Then

                    mintColumnWidth_DOMAIN = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_MACHINE
                If objSize.Width > mintColumnWidth_MACHINE Then

                    mintColumnWidth_MACHINE = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_PRODUCTKEYID
                If objSize.Width > mintColumnWidth_PRODUCTKEYID Then

                    mintColumnWidth_PRODUCTKEYID = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_SIGNATURE
                If objSize.Width > mintColumnWidth_SIGNATURE Then

                    mintColumnWidth_SIGNATURE = objSize.Width + 20
                End If

            Case mstrCOLUMNKEY_STATUS
                If objSize.Width > mintColumnWidth_STATUS Then

                    mintColumnWidth_STATUS = objSize.Width + 20
                End If

        End Select

        ' Also reached after a logged error inside the loop, because the handler resumes at the
        ' next statement.
        SetLengthOfLongestColValue = True

        On Error GoTo 0
        objFont = Nothing
        Exit Function

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function
    ''' <summary>
    ''' Returns the localized Locked or Unlocked label for one botflow. Through the ByRef arguments
    ''' it also reports whether the botflow may be changed and how many locked days remain.
    ''' </summary>
    Private Function CalculateBoflowStatus(ByVal objBotflowInfo As FOXClientLicense.modLicenseConstants.BotflowInfo, _
                                           Optional ByRef blnCanBeModified As Boolean = False, _
                                           Optional ByRef intLockedDaysRemaining As Integer = 0) As String

        Dim strStatus As String = String.Empty
        Dim dtmLastDateModified As Date = Nothing
        Dim strTime As String = String.Empty
        Dim dtmRemainingTime As TimeSpan
        Dim objServerDateTime As New FOXClientLicense.modLicenseConstants.ServerTimeInfo
        Dim dtmCurrentDateTime As Date = Nothing

        On Error GoTo ErrorHandler

        ' Starts False so that only the unlocked branch below can report the botflow as
        ' changeable.
        blnCanBeModified = False

        dtmLastDateModified = objBotflowInfo.DateLastChanged

        mobjLicenseActivation.QueryLicenseServerDateTime(objServerDateTime)
        dtmCurrentDateTime = objServerDateTime.Month & " " & objServerDateTime.Day & " " & objServerDateTime.Year
        ' Counts the elapsed whole days from the last change to the server's date; TimeSpan.Days
        ' drops any partial day.
        dtmRemainingTime = dtmCurrentDateTime - dtmLastDateModified
        ' Example with a 7-day cool-down: 5 days elapsed gives 2, shown as locked with the plural
        ' days-remaining text. 6 elapsed gives 1 and the singular text. 7 or more gives 0 or less,
        ' which counts as unlocked.
        intLockedDaysRemaining = mobjProductkeyInfo.BotflowCoolDownDays - dtmRemainingTime.Days

        If intLockedDaysRemaining > 0 Then

            strStatus = mobjLanguage.Lang("MAINFORM_BOTFLOWS_LOCKED", FOXEnum.genmLanguage.User_Language) & " (" & intLockedDaysRemaining & " " _
                        & IIf(intLockedDaysRemaining = 1, mobjLanguage.Lang("MAINFORM_BOTFLOWS_DAYREMAINING", FOXEnum.genmLanguage.User_Language), _
                                                    mobjLanguage.Lang("MAINFORM_BOTFLOWS_DAYSREMAINING", FOXEnum.genmLanguage.User_Language)) & ")"
        Else

            strStatus = mobjLanguage.Lang("MAINFORM_BOTFLOWS_UNLOCKED", FOXEnum.genmLanguage.User_Language)
            blnCanBeModified = True
        End If

        On Error GoTo 0
        Return strStatus

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function
    ''' <summary>
    ''' Opens the botflow dialog in Creation mode, sends the entered values to the license server,
    ''' then reloads and redisplays the list.
    ''' </summary>
    Private Sub Handle_AddBotflow()
        Dim objFrmBotflow As frmBotflow = Nothing
        Dim objBotflowInfo As New FOXClientLicense.modLicenseConstants.BotflowInfo
        Dim intErrorCode As Integer = 0
        Dim strErrorDesc As String = String.Empty

        On Error GoTo ErrorHandler

        ' The dialog receives a fresh empty record and hands back the filled-in one through its
        ' Botflow property.
        objBotflowInfo = New FOXClientLicense.modLicenseConstants.BotflowInfo

        objFrmBotflow = New frmBotflow
        With objFrmBotflow

            .FormMode = FOXEnum.genmFormMode.Creation

            .Theme = mobjTheme
            .LanguageEngine = mobjLanguage
            .MainImageList = mobjMainImageList

            .ProductKey = mobjProductkeyInfo.ProductKey
            .Botflow = objBotflowInfo

            ' ShowDialog blocks until the dialog closes, with this form as its owner.
            .ShowDialog(Me)

            ' Any result other than OK leaves both the server and the grid untouched.
            If .DialogResult = Windows.Forms.DialogResult.OK Then

                objBotflowInfo = .Botflow
            Else

                Exit Sub
            End If

        End With

        If Not mobjLicenseActivation Is Nothing Then

            With mobjLicenseActivation

                ' The date goes to the server as a short date string in the current culture. The
                ' outcome is only traced, and the list is reloaded either way.
                If .AddBotflow(mobjProductkeyInfo.ProductKey, _
                               objBotflowInfo.Signature, _
                               objBotflowInfo.BotflowFileName, _
                               objBotflowInfo.DateLastChanged.ToShortDateString, _
                               objBotflowInfo.Domain, _
                               objBotflowInfo.MachineName, _
                               intErrorCode, _
                               strErrorDesc) = False Then

                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "AddBotflow() -> Returned FALSE.")
                    End If

                ElseIf Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then

                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "AddBotflow() -> Returned TRUE.", 0, 0, False)
                End If
            End With
        End If

        ' UpdateBotflowInfo has just queried the server, so the refresh is not forced, which
        ' avoids a second query.
        UpdateBotflowInfo()
        RefreshPublishedBotflows("", False, False)

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Deletes the selected rows in modes other than Modify_Published. It uses
    ''' CalculateBoflowStatus for the lock check and raises BotflowUnPublished once anything has
    ''' been removed.
    ''' </summary>
    Private Sub DeleteDeclaredBotflow()
        Dim strBotflowName As String = String.Empty
        Dim intITProviderCoolDownDays As Integer = 0
        Dim blnDeleted As Boolean = False
        Dim objBotflow As FOXClientLicense.modLicenseConstants.BotflowInfo
        Dim blnCanBeModified As Boolean = False

        On Error GoTo ErrorHandler

        ' Without a license object nothing can be checked or deleted, so the routine ends before
        ' showing any message.
        If mobjLicenseActivation Is Nothing Then Exit Sub
        If grdBotflows Is Nothing Then Exit Sub

        With grdBotflows

            If .RowCount <= 0 Then

                MsgBox(mobjLanguage.Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_NOBOTFLOWS", FOXEnum.genmLanguage.User_Language), _
                       MsgBoxStyle.Exclamation, _
                       mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language))

                Exit Sub
            ElseIf .SelectedRows.Count = 0 Then

                MsgBox(mobjLanguage.Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_SELECTWEBSITE", FOXEnum.genmLanguage.User_Language), _
                       MsgBoxStyle.Exclamation, _
                       mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language))
                Exit Sub
            End If

            For i = 0 To .SelectedRows.Count - 1

                ' The row tag is the BotflowInfo element stored by RefreshPublishedBotflows, so
                ' the ID and name come from the cached data rather than the displayed text.
                objBotflow = .GetRowTag(.SelectedRows(i))
                strBotflowName = objBotflow.BotflowFileName

                ' The third argument receives the remaining locked days, not the full cool-down,
                ' so the message below states how long the botflow stays locked.
                CalculateBoflowStatus(objBotflow, blnCanBeModified, intITProviderCoolDownDays)

                If blnCanBeModified = False Then

                    MsgBox(mobjLanguage.Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_CURRENTLYLOCKED", FOXEnum.genmLanguage.User_Language) & _
                           vbCrLf & vbCrLf & _
                           mobjLanguage.Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_CANNOTBEDELETEDFOR", FOXEnum.genmLanguage.User_Language) & " " & _
                           intITProviderCoolDownDays & " " & IIf(intITProviderCoolDownDays = 1, mobjLanguage.Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_DAY", FOXEnum.genmLanguage.User_Language), mobjLanguage.Lang("MAINFORM_PUBLISHBOTFLOW_DELETE_DAYS", FOXEnum.genmLanguage.User_Language)) & "." _
                           , MsgBoxStyle.Information, _
                           mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language))


                    Continue For
                End If

                ' Follows the same confirmation pattern as the published delete: ~#1 becomes the
                ' name, and No is the default button.
                If MsgBox(mobjLanguage.Lang("MAINFORM_BOTFLOWS_REMOVE_UNPUBLISH", FOXEnum.genmLanguage.User_Language).Replace("~#1", strBotflowName), _
                          MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
                          mobjLanguage.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", FOXEnum.genmLanguage.User_Language)) = MsgBoxResult.Yes Then

                    ' The history entry is written before the server delete and whatever its
                    ' result, using the trimmed, upper-cased name.
                    mobjCore.HistoryLogger.LogHistory(FOXEnum.genmHistoryEventID.HistoryEventID_2029_ForceUnConnectionOfWebsite, "", "", "", UCase(Trim(strBotflowName)), "", "", "", "", "", False, "", False, "", 0)

                    With mobjLicenseActivation

                        If .DeleteBotflow(objBotflow.BotflowID) = True Then

                            blnDeleted = True
                        End If

                    End With

                End If

            Next

            ' The refresh comes before the event, so handlers see the grid already reloaded.
            If blnDeleted = True Then

                RefreshPublishedBotflows("", False, True)

                RaiseEvent BotflowUnPublished(False, False)
            End If

        End With

        On Error GoTo 0

        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Edits the first selected row. It rebuilds a BotflowInfo from the displayed cells, lets the
    ''' dialog change it, and sends the result to UpdateBotflow.
    ''' </summary>
    Private Sub Handle_EditBotflow()
        Dim objFrmBotflow As frmBotflow = Nothing
        Dim objBotflowInfo As New FOXClientLicense.modLicenseConstants.BotflowInfo
        Dim intErrorCode As Integer = 0
        Dim strErrorDesc As String = String.Empty

        On Error GoTo ErrorHandler

        ' Exits silently when there is no grid, no rows or no selection.
        If grdBotflows Is Nothing OrElse grdBotflows.RowCount = 0 OrElse grdBotflows.SelectedRows Is Nothing OrElse grdBotflows.SelectedRows.Count = 0 Then Exit Sub

        objBotflowInfo = New FOXClientLicense.modLicenseConstants.BotflowInfo

        ' Values are read from the shown cell text, so the name, machine and domain come back
        ' trimmed and upper-cased and the date comes back as MM/dd/yy. The ID, date and product
        ' key ID are converted implicitly from that text to their field types.
        With grdBotflows
            objBotflowInfo.BotflowID = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_BOTFLOWID))
            objBotflowInfo.BotflowFileName = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_BOTFLOWNAME))
            objBotflowInfo.Signature = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_SIGNATURE))
            objBotflowInfo.Domain = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_DOMAIN))
            objBotflowInfo.MachineName = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_MACHINE))
            objBotflowInfo.DateLastChanged = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_DATEPUBLISHED))
            objBotflowInfo.ProductKeyID = .GetCellText(.SelectedRows(0), .ColumnNoByColumnKey(mstrCOLUMNKEY_PRODUCTKEYID))

        End With

        objFrmBotflow = New frmBotflow
        With objFrmBotflow

            ' Modify mode tells the dialog it is editing an existing record rather than creating
            ' one.
            .FormMode = FOXEnum.genmFormMode.Modify

            .Theme = mobjTheme
            .LanguageEngine = mobjLanguage
            .MainImageList = mobjMainImageList

            .ProductKey = mobjProductkeyInfo.ProductKey
            .Botflow = objBotflowInfo

            .ShowDialog(Me)

            If .DialogResult = Windows.Forms.DialogResult.OK Then

                objBotflowInfo = .Botflow
            Else

                Exit Sub
            End If

        End With

        If Not mobjLicenseActivation Is Nothing Then

            With mobjLicenseActivation

                ' The server outcome is only traced, and the list is reloaded below in both cases.
                If .UpdateBotflow(objBotflowInfo.BotflowID, _
                                  objBotflowInfo.BotflowFileName, _
                                  objBotflowInfo.DateLastChanged, _
                                  objBotflowInfo.Signature, _
                                  objBotflowInfo.MachineName, _
                                  objBotflowInfo.Domain, _
                                  objBotflowInfo.ProductKeyID, _
                                  intErrorCode, _
                                  strErrorDesc) = False Then

                    If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "UpdateBotflow() -> Returned FALSE.")
                    End If

                ElseIf Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then

                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "UpdateBotflow() -> Returned TRUE.", 0, 0, False)
                End If
            End With
        End If

        ' Same order as in Handle_AddBotflow: an explicit reload followed by an unforced refresh.
        UpdateBotflowInfo()
        RefreshPublishedBotflows("", False, False)

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description, 0, FOXEnum.genmTraceLineColor.Normal_GrayOnWhite)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Recomputes every column width from the cached botflows. The status width is computed only
    ''' when the cool-down makes that column visible.
    ''' </summary>
    Private Sub InitGridBotflows()
        On Error GoTo ErrorHandler

        ' Without data the widths keep their defaults or any values widened earlier.
        If mobjBotflows Is Nothing OrElse mobjBotflows.Count < 1 Then Exit Sub

        ' Each call scans the whole cache once for its own column.
        SetLengthOfLongestColValue(mstrCOLUMNKEY_BOTFLOWID)
        SetLengthOfLongestColValue(mstrCOLUMNKEY_BOTFLOWNAME)
        SetLengthOfLongestColValue(mstrCOLUMNKEY_DATEPUBLISHED)
        SetLengthOfLongestColValue(mstrCOLUMNKEY_DOMAIN)
        SetLengthOfLongestColValue(mstrCOLUMNKEY_MACHINE)
        SetLengthOfLongestColValue(mstrCOLUMNKEY_PRODUCTKEYID)
        SetLengthOfLongestColValue(mstrCOLUMNKEY_SIGNATURE)

        If mobjProductkeyInfo.BotflowCoolDownDays > 0 Then

            SetLengthOfLongestColValue(mstrCOLUMNKEY_STATUS)
        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' Rebuilds all grid rows from mobjBotflows. blnForceUpdate first re-queries the server, and
    ''' strIconName, when given, is used as every row's icon.
    ''' </summary>
    Private Sub RefreshPublishedBotflows(Optional ByVal strIconName As String = "", Optional ByVal blnIconIsThemed As Boolean = False, Optional ByVal blnForceUpdate As Boolean = False)
        Dim intRow As Integer = 0
        Dim intBotflowID As Integer = 0
        Dim strID As String = String.Empty
        Dim strBotflowName As String = String.Empty
        Dim dtmDatePublished As Date = Nothing
        Dim strTime As String = String.Empty
        Dim strSignature As String = String.Empty
        Dim strMachine As String = String.Empty
        Dim strDomain As String = String.Empty
        Dim strProductKeyID As String = String.Empty
        Dim strStatus As String = String.Empty
        Dim objServerDateTime As New FOXClientLicense.modLicenseConstants.ServerTimeInfo
        Dim dtmCurrentDateTime As Date = Nothing

        Dim intITProviderCoolDownDays = 0
        Dim dtmRemainingTime As TimeSpan
        Dim intITProviderCoolDownDaysRemaining As Integer = 0

        On Error GoTo ErrorHandler

        ' Without product key info or a license object there is nothing to query or compute, so
        ' the grid is left as it is.
        If mobjProductkeyInfo Is Nothing OrElse mobjLicenseActivation Is Nothing Then Exit Sub

        intITProviderCoolDownDays = mobjProductkeyInfo.BotflowCoolDownDays

        If blnForceUpdate = True Then UpdateBotflowInfo()

        ' An empty result just clears the grid; the no-items text is set at the end.
        If mintBotflowCount <= 0 Then

            With grdBotflows
                .RemoveAllRows()
            End With
        Else

            ' The refreshing text shows while the grid is empty, and painting stays suspended
            ' during the bulk add.
            With grdBotflows
                .NoRowsToDisplayText = mobjLanguage.Lang("MAINFORM_BOTFLOWS_REFRESHING", FOXEnum.genmLanguage.User_Language) & "..."
                .RemoveAllRows()
                .Refresh()
                .Redraw = False
            End With

            ' Grid rows and cells are numbered from 1 and the array from 0, hence intRow - 1
            ' throughout.
            For intRow = 1 To mintBotflowCount

                With grdBotflows
                    grdBotflows.AddRow()
                    intBotflowID = mobjBotflows(intRow - 1).BotflowID
                    ' The tag holds the BotflowInfo element itself, and DeleteDeclaredBotflow
                    ' reads it back from the selected row.
                    .SetRowTag(intRow, mobjBotflows(intRow - 1))

                    ' ADD THE MAIN ICON
                    If strIconName = "" Then

                        ' The icon name is chosen once, on the first row. After that strIconName
                        ' is no longer empty, so all rows share it.
                        If mobjTheme Is Nothing OrElse mobjTheme.IsThemeDark = False Then
                            strIconName = "BROWSER"
                        Else

                            strIconName = "BROWSER"
                        End If

                    End If

                    ' The icon always goes into column 1, whichever column comes first in the
                    ' current mode.
                    .Cell(intRow, 1).AddIcon(strIconName)

                    ' ADD THE BOTFLOW ID
                    If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then

                        strID = intBotflowID.ToString
                        .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_BOTFLOWID), strID)

                    End If

                    ' ADD THE BOTFLOW NAME
                    strBotflowName = UCase(Trim(mobjBotflows(intRow - 1).BotflowFileName))
                    ' Names are shown trimmed and upper-cased, and Handle_EditBotflow reads back
                    ' this shown form.
                    .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_BOTFLOWNAME), strBotflowName)

                    ' ADD THE DATE LAST CHANGED
                    dtmDatePublished = mobjBotflows(intRow - 1).DateLastChanged
                    .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_DATEPUBLISHED), dtmDatePublished.ToString("MM/dd/yy"))

                    ' ADD THE BOTFLOW STATUS
                    mobjLicenseActivation.QueryLicenseServerDateTime(objServerDateTime)
                    ' The server date is fetched again for every row, so a long list makes one
                    ' call per botflow. The lock rule matches CalculateBoflowStatus: remaining
                    ' days are the cool-down minus the whole days elapsed.
                    dtmCurrentDateTime = objServerDateTime.Month & " " & objServerDateTime.Day & " " & objServerDateTime.Year
                    dtmRemainingTime = dtmCurrentDateTime - dtmDatePublished
                    intITProviderCoolDownDaysRemaining = intITProviderCoolDownDays - dtmRemainingTime.Days

                    If intITProviderCoolDownDaysRemaining > 0 Then

                        strStatus = mobjLanguage.Lang("MAINFORM_BOTFLOWS_LOCKED", FOXEnum.genmLanguage.User_Language) & " (" & intITProviderCoolDownDaysRemaining & " " _
                                                      & IIf(intITProviderCoolDownDaysRemaining = 1, mobjLanguage.Lang("MAINFORM_BOTFLOWS_DAYREMAINING", FOXEnum.genmLanguage.User_Language), _
                                                                                  mobjLanguage.Lang("MAINFORM_BOTFLOWS_DAYSREMAINING", FOXEnum.genmLanguage.User_Language)) & ")"
                    Else

                        strStatus = mobjLanguage.Lang("MAINFORM_BOTFLOWS_UNLOCKED", FOXEnum.genmLanguage.User_Language)
                    End If

                    .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_STATUS), strStatus)

                    ' ADD THE SIGNATURE
                    If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then

                        strSignature = mobjBotflows(intRow - 1).Signature
                        .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_SIGNATURE), strSignature)

                    End If

                    ' ADD THE COMPUTERNAME
                    strMachine = UCase(Trim(mobjBotflows(intRow - 1).MachineName))
                    .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_MACHINE), strMachine)

                    ' ADD THE DOMAIN
                    strDomain = UCase(Trim(mobjBotflows(intRow - 1).Domain))
                    .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_DOMAIN), strDomain)

                    If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then

                        ' ADD THE PRODUCTKEYID
                        strProductKeyID = mobjBotflows(intRow - 1).ProductKeyID.ToString
                        .SetCellText(intRow, .ColumnNoByColumnKey(mstrCOLUMNKEY_PRODUCTKEYID), strProductKeyID)

                    End If

                End With

            Next

        End If

        ' From here on errors are ignored, so the no-items text and painting are always restored
        ' even after a failure above.
        On Error Resume Next

        With grdBotflows
            .NoRowsToDisplayText = mobjLanguage.Lang("MAINFORM_BOTFLOWS_NOITEMS", FOXEnum.genmLanguage.User_Language)
            .Redraw = True
            .Refresh()
        End With

        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Public entry point that reloads the botflow list for mstrProductKey from the server into
    ''' mobjBotflows and mintBotflowCount. It returns False only when the query fails with an error
    ''' code other than 400.
    ''' </summary>
    Public Function UpdateBotflowInfo() As Boolean
        Dim objBotflows() As FOXClientLicense.modLicenseConstants.BotflowInfo = Nothing
        Dim strErrorDesc As String = String.Empty
        Dim intErrorCode As Integer = 0
        Dim objServerDateTime As New FOXClientLicense.modLicenseConstants.ServerTimeInfo
        Dim dtmCurrentDateTime As Date = Nothing
        Dim blnResult As Boolean = False

        On Error GoTo ErrorHandler

        UpdateBotflowInfo = False
        mobjLicenseActivation.QueryLicenseServerDateTime(objServerDateTime)
        dtmCurrentDateTime = objServerDateTime.Month & " " & objServerDateTime.Day & " " & objServerDateTime.Year

        ' QueryBotflows fills objBotflows by reference, along with an error code and description.
        If mobjLicenseActivation.QueryBotflows(mstrProductKey, objBotflows, intErrorCode, strErrorDesc) = True Then

            mobjBotflows = objBotflows
            ' UBound of a 0-based array plus one: for elements 0 to 2 this gives 3.
            mintBotflowCount = UBound(objBotflows) + 1
            blnResult = True
        Else

            ' Error code 400 is treated as an empty but valid result, giving a count of 0 and
            ' success.
            If intErrorCode = 400 Then

                mintBotflowCount = 0
                blnResult = True
            Else

                blnResult = False
            End If
        End If

        ' Also assigned after the branch, so the cache always holds whatever this query returned,
        ' even when it failed.
        mobjBotflows = objBotflows


        On Error GoTo 0
        Return blnResult

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function

    Private Function Validation() As Boolean
        Dim blnError = False

        On Error GoTo ErrorHandler


        blnError = True


        On Error GoTo 0
        Return blnError

ErrorHandler:

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function
#End Region

#Region "CONTROL EVENT HANDLERS"
    ''' <summary>
    ''' Modify_Published uses the published delete. Every other mode, Modify_Declared included, goes
    ''' to the declared delete.
    ''' </summary>
    Private Sub grdBotflows_DeleteClicked() Handles grdBotflows.DeleteClicked
        On Error GoTo ErrorHandler

        If mvenmFormMode = FOXEnum.genmFormMode.Modify_Published Then

            DeletePublishedBotflow()
        Else

            DeleteDeclaredBotflow()
        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    Private Sub grdBotflows_EditClicked() Handles grdBotflows.EditClicked
        On Error GoTo ErrorHandler

        Handle_EditBotflow()

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    ''' <summary>
    ''' A click counts only when the button was hovered and the release is still inside the hotspot.
    ''' Releasing elsewhere just clears the hover flag without a repaint.
    ''' </summary>
    Private Sub frmBotflows_MouseUp(sender As Object, e As MouseEventArgs) Handles MyBase.MouseUp
        On Error GoTo ErrorHandler

        If Not mblnRedraw Then Exit Sub

        If mblnAddButtonHovered Then

            If (mrectAddButtonHotspot.Contains(e.Location)) Then

                Handle_AddBotflow()
            Else

                mblnAddButtonHovered = False
            End If

        End If

        On Error GoTo 0
        Exit Sub

ErrorHandler:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
#End Region

End Class
