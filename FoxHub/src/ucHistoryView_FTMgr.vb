' A user control that shows a job history list: a painted 41-pixel header strip with an icon, a
' caption and an optional clear button, and below it a ucGrid with one row per history entry.
' Setting Session supplies language strings, diagnostics and queue items and builds the grid
' columns. RefreshView turns the HistoryList of the History object into rows and stores each entry
' as its row tag. The delete and clear commands read those tags back, ask for confirmation, pass
' them to DeleteHistoricalEntries and rebuild the rows. Theme, blackout and hover state live in
' fields that OnPaint reads each time it draws, and most methods log errors through modDiag and
' resume at the next statement, so a failing step is skipped rather than ending the method.
Imports System.Drawing.Drawing2D
Imports FOXEnum
Imports ValleMex
Imports FOXDiag
Imports FOXThemes
Imports FOXSession
Imports DraroRa

''' <summary>
''' Session and History both have to be set before RefreshView runs, because each rebuild reads
''' mobjSession.LanguageEngine and mobjDataProjectHistory.HistoryList.
''' </summary>
Public Class ucHistoryView_FTMgr

#Region " Constants "

    ' History View
    Private Const mintHEADER_HEIGHT As Integer = 41
    ''' <summary>
    ''' The icon sits 12 pixels from the left edge, and the caption starts 8 pixels past the icon's
    ''' right edge, so a 16-pixel-wide icon puts the text at 12 + 16 + 8 = 36.
    ''' </summary>
    Private Const mintHEADERICONLEFT As Integer = 12
    Private Const mintHEADERICONBUFFER As Integer = 8

    ' Grid Column Widths
    Private Const mintCOLUMN_WIDTH_MINIMUM As Integer = 100
    ''' <summary>
    ''' These are the starting widths in pixels that ResetGrid passes to the grid. Except for
    ''' Status, which uses its own 140 as its minimum, every column gets mintCOLUMN_WIDTH_TYPE (60)
    ''' as its minimum width.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_STATUS As Integer = 140
    Private Const mintCOLUMN_WIDTH_NAME As Integer = 300
    Private Const mintCOLUMN_WIDTH_TYPE As Integer = 60
    Private Const mintCOLUMN_WIDTH_SOURCE As Integer = 75
    Private Const mintCOLUMN_WIDTH_BOTS As Integer = 75
    Private Const mintCOLUMN_WIDTH_COMPLETED As Integer = 90
    Private Const mintCOLUMN_WIDTH_QUEUED As Integer = 150
    Private Const mintCOLUMN_WIDTH_STARTED As Integer = 150
    Private Const mintCOLUMN_WIDTH_ENDED As Integer = 150

    ' Grid Columns
    Private Const mstrCOLUMN_KEY_HISTORY_STATUS As String = "COLUMN_HISTORY_STATUS"
    ''' <summary>
    ''' These keys are passed as each column's tag in ResetGrid, and RefreshView finds columns
    ''' through ColumnNoByColumnKey with them, so a cell lands by key rather than by the order the
    ''' columns were added.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_HISTORY_NAME As String = "COLUMN_HISTORY_NAME"
    Private Const mstrCOLUMN_KEY_HISTORY_TYPE As String = "COLUMN_HISTORY_TYPE"
    Private Const mstrCOLUMN_KEY_HISTORY_SOURCE As String = "COLUMN_HISTORY_SOURCE"
    Private Const mstrCOLUMN_KEY_HISTORY_BOTS As String = "COLUMN_HISTORY_BOTS"
    Private Const mstrCOLUMN_KEY_HISTORY_COMPLETED As String = "COLUMN_HISTORY_COMPLETED"
    Private Const mstrCOLUMN_KEY_HISTORY_QUEUED As String = "COLUMN_HISTORY_QUEUED"
    Private Const mstrCOLUMN_KEY_HISTORY_STARTED As String = "COLUMN_HISTORY_STARTED"
    Private Const mstrCOLUMN_KEY_HISTORY_ENDED As String = "COLUMN_HISTORY_ENDED"

#End Region

#Region " Dimensions "
    ''' <summary>
    ''' The field is declared WithEvents, so DiagToolsModeChanged from whichever CDiag is assigned
    ''' reaches mobjDiag_DiagToolsModeChanged. It is set either by the Diag property or copied from
    ''' the Session.
    ''' </summary>
    Private WithEvents mobjDiag As CDiag = Nothing
    ''' <summary>
    ''' The MainImageList setter shares this list with ucGrid1. OnPaint looks up the header icon and
    ''' the CLEAR_LIGHT image in it by key.
    ''' </summary>
    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' The field is declared WithEvents, so ThemeChanged from the assigned theme reapplies the back
    ''' colour and repaints.
    ''' </summary>
    Private WithEvents mobjTheme As CTheme = Nothing
    ''' <summary>
    ''' One brush serves every fill and string in OnPaint. Its Color is reassigned before each use
    ''' instead of creating a new brush per paint.
    ''' </summary>
    Private mobjBrush As New SolidBrush(Color.White)
    Private mobjSession As CMgrSession
    Private mobjQueueItems As CQueueItems
    Private mobjDataProjectHistory As CDataProjectHistory
    ''' <summary>
    ''' MouseMove hit-tests these custom button rectangles. mdicButtonNames maps a rectangle to its
    ''' name, and a hit with no name entry becomes UNKNOWN.
    ''' </summary>
    Private mlstbuttonHotSpots As New List(Of Rectangle)
    Private mstrActiveButton_Name As String = String.Empty
    Private mdicButtonNames As Dictionary(Of Rectangle, String)
    ''' <summary>
    ''' This holds the hotspot of the button last hovered. MouseUp runs the clear action only when
    ''' the release point lies inside both this rectangle and mrectClearButtonHotspot.
    ''' </summary>
    Private mrectActiveButton_HotSpot As New Rectangle
    ''' <summary>
    ''' The rectangle stays empty until OnPaint draws the clear button. Before that first paint no
    ''' point is inside it, so the button can be neither hovered nor clicked.
    ''' </summary>
    Private mrectClearButtonHotspot As New Rectangle
    Private mobjStringFormat_HeaderText As StringFormat = Nothing
    Private mstrCustomHeaderIcon As String = String.Empty
    Private mstrCustomHeaderText As String = String.Empty
    ''' <summary>
    ''' When this is False and a Session exists, the caption comes from the language table.
    ''' Otherwise CustomText is shown, falling back to History when it is blank.
    ''' </summary>
    Private mblnUseCustomMessage As Boolean = False
    ''' <summary>
    ''' OnPaint returns before drawing anything while this is False.
    ''' </summary>
    Private mblnRedraw As Boolean = True
    ''' <summary>
    ''' OnPaint reads this on every paint, both to draw the overlay and to pass the state on to the
    ''' grid.
    ''' </summary>
    Private mblnBlackedOut As Boolean = False
    Private mblnDrawHeader As Boolean = False
    Private mvenmCurrentView As genmMgrView = genmMgrView.NotSet
    Private mblnShowFutureFeatures As Boolean = False
    Private mvenmExperienceLevel As genmExperienceLevel = genmExperienceLevel.Pro
    ''' <summary>
    ''' This is the diagnostic tools mode the view was last rebuilt for.
    ''' Handled_DiagnosticModeChanged compares against it, so a repeated mode does not rebuild the
    ''' grid.
    ''' </summary>
    Private mvenmDiagnosticToolsMode As genmDiagToolsMode = genmDiagToolsMode.None
    Private mblnDiagModeChanged As Boolean = False
    Private mblnFutureFeatureChanged As Boolean = False
    Private mblnExperienceLevelChanged As Boolean = False
    Private mblnShowClearButton As Boolean = False
    Private mblnClearButtonHovered As Boolean = False
    Private mblnShowId As Boolean = False
    Private mblnUseCustomIcon As Boolean = False
    Private mblnIconIsThemed As Boolean = False
    Private mblnMouseDown As Boolean = False
    Private mblnRightClick As Boolean = False
    Private mblnAddCustomButton As Boolean = False

    ''' <summary>
    ''' This is the image key used for the header icon when no usable custom icon is set.
    ''' </summary>
    Private Const mstrDEFAULTHISTORYICON As String = "HISTORY_LIGHT"
    ''' <summary>
    ''' mstrActiveButton_Name holds this value while the pointer is over the clear button.
    ''' </summary>
    Private Const mstrCLEARBUTTON_NAME As String = "CLEAR_BUTTON"

#End Region

#Region " Public Events "

    Public Event ButtonClickedClick(ByRef objSender As ucHistoryView_FTMgr, strButtonName As String, blnRight As Boolean)
    ''' <summary>
    ''' ucGrid1_MouseDown raises this on a right press below the grid's header. The point is in
    ''' screen coordinates, the view is always History, and the count is the number of selected grid
    ''' rows.
    ''' </summary>
    Public Event ShowContextMenu(pntMouseLoc As Point, venmCurrentView As genmMgrView, intSelectedCount As Integer)

#End Region

    ''' <summary>
    ''' The constructor turns on double-buffered repainting on resize and configures ucGrid1. The
    ''' grid's column header height matches the 41-pixel strip, several rows may be selected at
    ''' once, and the grid runs in its history mode.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        On Error GoTo ErrorHandler

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True

        With ucGrid1
            .BorderThickness = 0
            .HeaderHeight = mintHEADER_HEIGHT
            .RowPadding = 5
            .MultiSelect = True
            .ShowNotes = False
            .EnableIcons(True, False)
            .VerticalScrollbarOrientation = ccScrollbar.menmScrollbarMode.Top
            .GridMode = ucGrid.menmGridMode.HistoryGrid
        End With

        ' LineLimit lays out only whole lines inside the layout rectangle, and EllipsisCharacter
        ' ends a cut caption with an ellipsis, so a long caption stays within the header band.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter

        mdicButtonNames = New Dictionary(Of Rectangle, String)

        ' From here on errors are ignored, and Exit Sub keeps the handler below from running on
        ' the normal path. Most members of this class end with the same pattern.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        ' Resume Next returns to the statement after the one that failed, so the rest of the setup
        ' still runs. Errors here are captured but not logged anywhere.
        Resume Next

    End Sub
    ''' <summary>
    ''' The handler keeps the grid below the header and filling the rest of the client area. For an
    ''' 800 by 500 client, the grid sits at (0, 41) with a size of 800 by 459.
    ''' </summary>
    Private Sub ucHistoryView_FTMgr_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' get new height

        On Error GoTo ErrorHandler

        With ucGrid1
            .SetBounds(0, mintHEADER_HEIGHT, Me.ClientSize.Width, Me.ClientSize.Height - mintHEADER_HEIGHT)

        End With

        ' Invalidate repaints the header for the new width, since the clear button is anchored to
        ' the right edge.
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
    Private Sub ucHistoryView_FTMgr_Load(sender As Object, e As EventArgs) Handles Me.Load


        On Error GoTo ErrorHandler

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If

        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' OnPaint paints the background, then the header strip with its icon, caption and optional
    ''' clear button, then an optional blackout layer over the whole control. The grid is a child
    ''' control that paints itself, so only its BlackedOut flag is set here.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        Dim rectButton As New Rectangle
        Dim strIconName As String = String.Empty
        Dim strProjIconKey As String = String.Empty

        Dim strCaption As String = String.Empty

        ' Width Of Form
        Dim intFormWidth As Integer = Me.ClientSize.Width
        Dim intBotIconLeft As Integer = 0
        Dim intBotIconTop As Integer = 0
        Dim intHeaderTextIndent As Integer = 0
        Dim intHeaderTextVOffset As Integer = 0

        On Error GoTo ErrorHandler

        'To draw the control
        If mblnRedraw = False Then Exit Sub

        MyBase.OnPaint(e)

        With Me.ClientRectangle()
            Dim intAreaWidth As Integer = .Width
            Dim intAreaHeight As Integer = .Height
        End With

        With PointToClient(MousePosition)
            Dim intMouseX As Integer = .X
            Dim intMouseY As Integer = .Y
        End With

        ' Get proper icon to draw
        If mblnUseCustomIcon AndAlso Not String.IsNullOrWhiteSpace(mstrCustomHeaderIcon) Then
            ' A custom icon key is used only when UseCustomIcon is on and the key is not blank. In
            ' every other case the default key is drawn.
            strIconName = mstrCustomHeaderIcon
        Else
            strIconName = mstrDEFAULTHISTORYICON
        End If

        ' Get proper text to draw
        If mobjSession IsNot Nothing AndAlso mblnUseCustomMessage = False Then
            strCaption = mobjSession.Lang("UC_HISTORYVIEW_HEADER_TEXT", genmLanguage.NotSet)
        Else
            If String.IsNullOrWhiteSpace(mstrCustomHeaderText) = False Then
                strCaption = mstrCustomHeaderText
            Else
                strCaption = "History"
            End If
        End If

        'Determine if icon should use themeing
        If mblnIconIsThemed Then
            ' strProjIconKey gets a _DARK or _LIGHT suffix only when IconIsThemed is on and a
            ' theme exists. Otherwise it stays empty.
            If mobjTheme IsNot Nothing Then
                If mobjTheme.IsThemeDark = True Then
                    strProjIconKey = strIconName & "_DARK"
                Else
                    strProjIconKey = strIconName & "_LIGHT"
                End If
            End If
        End If

        With e.Graphics()
            'set the drawing to allow both smooth colors and lines don't mess with the shape corners
            .SmoothingMode = SmoothingMode.HighSpeed
            ' Fill background with default color
            Me.mobjBrush.Color = Me.BackColor
            ' The whole client area is first filled with BackColor, which ApplyTheme sets. This
            ' colour shows wherever the header does not cover.
            .FillRectangle(Me.mobjBrush, Me.ClientRectangle)

            ' Draw header if toggled
            If mobjTheme Is Nothing Then
                ' Without a theme the header uses a fixed colour; with a theme it uses
                ' SecondaryHeaderBackcolor.
                mobjBrush.Color = Color.FromArgb(54, 169, 224)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
            End If
            ' The header band spans the full width and the top 41 pixels, the same rows that
            ' Resize keeps the grid out of.
            .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)


            ' Draw Advanced Mode Icon
            intHeaderTextIndent = mintHEADERICONLEFT

            With mobjMainImageList
                ' The icon is drawn only when its key exists in the image list. Otherwise the
                ' caption starts at the plain 12-pixel indent.
                If .Images.IndexOfKey(strIconName) >= 0 Then
                    Dim intIconIndex As Integer = .Images.IndexOfKey(strIconName)

                    ' This centres the icon vertically. A 16-pixel-high icon gives Floor((41 - 16)
                    ' / 2) = 12 pixels from the top.
                    intBotIconTop = CInt(Math.Floor((mintHEADER_HEIGHT - .Images.Item(intIconIndex).Height) / 2))
                    intBotIconLeft = mintHEADERICONLEFT
                    intHeaderTextIndent = intHeaderTextIndent + .Images.Item(intIconIndex).Width + mintHEADERICONBUFFER
                    .Draw(e.Graphics, intBotIconLeft, intBotIconTop, .Images.IndexOfKey(strIconName))
                End If
            End With

            'Add Text to Header..
            mobjBrush.Color = Color.White
            ' A new font is created on each paint and disposed right after DrawString.
            Dim objHeaderFont As New Font("Segoe UI", 10)

            With .MeasureString(strCaption, objHeaderFont)
                ' Math.Ceiling is applied to 41 minus the text height before halving, and CInt
                ' then rounds half to even. A measured height of 18.6 gives Ceiling(22.4) = 23,
                ' then 23 / 2 = 11.5, which rounds to 12.
                intHeaderTextVOffset = CInt(System.Math.Ceiling(mintHEADER_HEIGHT - .Height) / 2)
            End With
            ' The layout rectangle starts at the icon-dependent indent and is intFormWidth - 4
            ' wide and 41 high. With the LineLimit and ellipsis format, a caption too long for it
            ' is cut rather than wrapped below the band.
            .DrawString(strCaption, objHeaderFont, Me.mobjBrush, New Rectangle(intHeaderTextIndent, intHeaderTextVOffset, (intFormWidth - 4), mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
            objHeaderFont.Dispose()


            If mblnShowClearButton = True Then
                ' The clear button is a 41-pixel square in the top-right corner; for a
                ' 600-pixel-wide client it spans x 559 to 600. The rectangle is kept in a field so
                ' MouseMove and MouseUp can hit-test against it.
                mrectClearButtonHotspot = New Rectangle(Me.ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)

                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.Transparent
                Else
                    ' The highlight fill is drawn only while the pointer is over the button and a
                    ' theme exists. A transparent colour skips the fill altogether.
                    If mblnClearButtonHovered Then
                        mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor
                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                End If

                If mobjBrush.Color <> Color.Transparent Then
                    .FillRectangle(mobjBrush, mrectClearButtonHotspot)
                End If
                ' High-quality smoothing is switched on only around the button image and is set
                ' back to high speed afterwards.
                .SmoothingMode = SmoothingMode.HighQuality
                ' This needs a "CLEAR_LIGHT" image in MainImageList. The list's image size is used
                ' for centering.
                Dim obj As Size = mobjMainImageList.ImageSize

                With mobjMainImageList
                    ' Centring uses the image list's ImageSize, not the image's own size. With 16
                    ' by 16 images, Ceiling((41 - 16) / 2) = 13, so the image starts 13 pixels in
                    ' from the button's left and top.
                    .Draw(e.Graphics, mrectClearButtonHotspot.Left + CInt(Math.Ceiling((mintHEADER_HEIGHT - obj.Width) / 2)), mrectClearButtonHotspot.Top + CInt(Math.Ceiling((mintHEADER_HEIGHT - obj.Height) / 2)), .Images.IndexOfKey("CLEAR_LIGHT"))
                End With

                .SmoothingMode = SmoothingMode.HighSpeed

                intFormWidth = intFormWidth - mrectClearButtonHotspot.Width

                obj = Nothing
            End If

            If mblnAddCustomButton = True AndAlso Not Me.mlstbuttonHotSpots.Contains(rectButton) Then
                Me.mlstbuttonHotSpots.Add(rectButton)
            End If

            ' BlackoutColor comes from the theme; without one, the theme's default half-black is
            ' used. The grid is flagged separately because it paints itself.
            If mblnBlackedOut Then
                mobjBrush.Color = If(mobjTheme Is Nothing, Color.FromArgb(128, Color.Black), mobjTheme.BlackoutColor)
                .FillRectangle(mobjBrush, Me.ClientRectangle)
                ' The flag is set on every paint, so switching Blackedout off also clears the
                ' grid's flag at the next repaint.
                ucGrid1.BlackedOut = True
            Else
                ucGrid1.BlackedOut = False
            End If


        End With

        On Error Resume Next
        rectButton = Nothing

        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        ' This is for preventing scroll events from propagating if the ucView has set itself as inactive

        Dim blnReturn As Boolean = False

        On Error GoTo ErrorHandler

        On Error Resume Next
        If blnReturn Then
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Function

#Region " Interfaces "

#Region " Interface Functions "

#End Region

#Region " Interface Subs "

#End Region

#Region " Interface Properties "
    Public Property AddCustomButtons As Boolean
        Get
            Return mblnAddCustomButton
        End Get
        Set(value As Boolean)
            mblnAddCustomButton = value
        End Set
    End Property
    ''' <summary>
    ''' The setter only stores the flag and does not invalidate. The overlay appears or disappears
    ''' at the next paint.
    ''' </summary>
    Public Property Blackedout As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set(value As Boolean)
            mblnBlackedOut = value
        End Set
    End Property
    ''' <summary>
    ''' The control repaints only when the view actually changes; assigning the current value is a
    ''' no-op.
    ''' </summary>
    Public Property CurrentMgrView As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(ByVal value As genmMgrView)
            If value = Me.mvenmCurrentView Then Exit Property
            Me.mvenmCurrentView = value
            Me.Invalidate()
        End Set
    End Property
    ''' <summary>
    ''' This text is shown only when UseCustomMessage is on or no Session is set. Setting it does
    ''' not repaint the control.
    ''' </summary>
    Public Property CustomText As String
        Get
            Return mstrCustomHeaderText
        End Get
        Set(value As String)
            mstrCustomHeaderText = value
        End Set
    End Property

    ''' <summary>
    ''' The key is used only when UseCustomIcon is on and the key is not blank. If the key is
    ''' missing from MainImageList, no icon is drawn.
    ''' </summary>
    Public Property CustomIcon As String
        Get
            Return mstrCustomHeaderIcon
        End Get
        Set(value As String)
            mstrCustomHeaderIcon = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a diagnostics object whose tools mode differs from the last mode seen runs the
    ''' mode-change path, which rebuilds the grid. Unlike most members here, an error jumps to
    ''' ExitHere and ends the setter.
    ''' </summary>
    Public Property Diag As CDiag
        Get
            Return Me.mobjDiag
        End Get
        Set(ByVal value As CDiag)

            On Error GoTo ErrorHandler

            Me.mobjDiag = value

            If Me.mobjDiag IsNot Nothing Then
                If Me.mobjDiag.DiagToolsMode <> Me.mvenmDiagnosticToolsMode Then
                    Handled_DiagnosticModeChanged(Me.mobjDiag.DiagToolsMode)
                End If
            End If

ExitHere:
            On Error Resume Next
            Exit Property

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            GoTo ExitHere
        End Set
    End Property
    Public Property DrawHeader As Boolean
        Get
            Return Me.mblnDrawHeader
        End Get
        Set(value As Boolean)
            Me.mblnDrawHeader = value
        End Set
    End Property
    ''' <summary>
    ''' The mblnExperienceLevelChanged flag is set and the control repainted only on a real change;
    ''' setting the same level returns at once.
    ''' </summary>
    Public Property ExperienceLevel As genmExperienceLevel
        Get
            Return Me.mvenmExperienceLevel
        End Get
        Set(ByVal value As genmExperienceLevel)

            On Error GoTo ErrorHandler

            If Me.mvenmExperienceLevel = value Then
                Exit Property
            End If

            Me.mvenmExperienceLevel = value
            Me.mblnExperienceLevelChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Set
    End Property
    ''' <summary>
    ''' This exposes the inner grid so callers can work with its rows and selection directly.
    ''' </summary>
    Public ReadOnly Property Grid As ucGrid
        Get
            Return ucGrid1
        End Get
    End Property
    ''' <summary>
    ''' Set this before calling RefreshView or either delete command. They read HistoryList and call
    ''' DeleteHistoricalEntries on it, and setting the property does not rebuild the rows.
    ''' </summary>
    Public Property History As CDataProjectHistory
        Get
            Return Me.mobjDataProjectHistory
        End Get
        Set(value As CDataProjectHistory)
            Me.mobjDataProjectHistory = value
        End Set
    End Property
    ''' <summary>
    ''' The Session setter also overwrites this value with the session's QueueItems.
    ''' </summary>
    Public Property QueueItems As CQueueItems
        Get
            Return Me.mobjQueueItems
        End Get
        Set(value As CQueueItems)
            Me.mobjQueueItems = value
        End Set
    End Property
    Public Property IconIsThemed As Boolean
        Get
            Return Me.mblnIconIsThemed
        End Get
        Set(value As Boolean)
            Me.mblnIconIsThemed = value
        End Set
    End Property
    ''' <summary>
    ''' The same ImageList instance goes to the grid, so the header icons and the grid's cell icons,
    ''' such as the Source icons set in RefreshView, come from one list.
    ''' </summary>
    Public Property MainImageList As ImageList
        Get
            Return Me.mobjMainImageList
        End Get
        Set(value As ImageList)
            Me.mobjMainImageList = value
            ucGrid1.MainImageList = Me.mobjMainImageList
        End Set
    End Property
    ''' <summary>
    ''' Setting a non-null session copies its language engine to the grid, takes its Diag and
    ''' QueueItems, and rebuilds the columns through ResetGrid. Diag is written straight to the
    ''' field, so the mode sync done by the Diag setter does not run here. Setting Nothing only
    ''' clears the field and leaves the grid as it is.
    ''' </summary>
    Public Property Session As CMgrSession
        Get
            Return Me.mobjSession
        End Get
        Set(ByVal value As CMgrSession)

            On Error GoTo ErrorHandler

            Me.mobjSession = value

            If Me.mobjSession IsNot Nothing Then
                With Me.mobjSession
                    Me.ucGrid1.LanguageEngine = .LanguageEngine
                    Me.mobjDiag = .Diag
                    Me.mobjQueueItems = .QueueItems
                End With

                ResetGrid()
            End If

            On Error Resume Next
            Exit Property

ErrorHandler:
            Dim intErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
            Resume Next
        End Set
    End Property
    ''' <summary>
    ''' This takes effect at the next paint, which is also when the button's hotspot is set.
    ''' </summary>
    Public Property ShowClearButton As Boolean
        Get
            Return Me.mblnShowClearButton
        End Get
        Set(value As Boolean)
            Me.mblnShowClearButton = value
        End Set
    End Property
    ''' <summary>
    ''' The mblnFutureFeatureChanged flag is set and the control repainted only when the value
    ''' actually changes.
    ''' </summary>
    Public Property ShowFutureFeatures As Boolean
        Get
            Return Me.mblnShowFutureFeatures
        End Get
        Set(value As Boolean)

            On Error GoTo ErrorHandler

            If Me.mblnShowFutureFeatures = value Then Exit Property

            Me.mblnShowFutureFeatures = value
            Me.mblnFutureFeatureChanged = True

            Me.Invalidate()

            On Error Resume Next
            Exit Property

ErrorHandler:
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Set
    End Property
    ''' <summary>
    ''' The property is write-only. It passes the theme on to the grid and then sets this control's
    ''' BackColor from it. A null theme falls back to fixed colours in both ApplyTheme and OnPaint.
    ''' </summary>
    Public WriteOnly Property Theme As CTheme
        Set(ByVal value As CTheme)

            On Error GoTo ErrorHandler

            Me.mobjTheme = value

            With ucGrid1
                .Theme = Me.mobjTheme
            End With

            ApplyTheme()

            On Error Resume Next
            Exit Property

ErrorHandler:
            Dim intErrNumber As Integer = Err.Number
            Dim strErrDescription As String = Err.Description
            modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
            Resume Next

        End Set
    End Property
    Public Property UseCustomIcon As Boolean
        Get
            Return Me.mblnUseCustomIcon
        End Get
        Set(value As Boolean)
            Me.mblnUseCustomIcon = value
        End Set
    End Property
    Public Property UseCustomMessage As Boolean
        Get
            Return Me.mblnUseCustomMessage
        End Get
        Set(value As Boolean)
            Me.mblnUseCustomMessage = value
        End Set
    End Property

#End Region

#End Region

#Region " Private Subs "

    ''' <summary>
    ''' BackColor is taken from the theme's PrimaryHeaderForecolor. OnPaint fills the whole client
    ''' area with BackColor before it draws the header.
    ''' </summary>
    Private Sub ApplyTheme()

        On Error GoTo ErrorHandler

        If Me.mobjTheme IsNot Nothing Then
            BackColor = Me.mobjTheme.PrimaryHeaderForecolor
        Else
            BackColor = Color.FromArgb(30, 143, 199)
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If

        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' The function finds the cell text with the most characters in rows 1 to RowCount of the given
    ''' column and returns its rendered width in pixels in 10-point Segoe UI. With no rows, or no
    ''' grid, it exits and returns 0. On a tie the first row found is kept, because only a strictly
    ''' longer string replaces the current one.
    ''' </summary>
    Private Function GetLengthOfLongestColValue(intColumnNumber As Integer) As Integer

        Dim strLongestColText As String = String.Empty
        Dim objSizeTestText As Size
        Dim objFont As Font = New Font("Segoe UI", 10)
        Dim strCheckText As String = String.Empty

        On Error GoTo ErrorHandler

        If Me.ucGrid1 Is Nothing OrElse Me.ucGrid1.RowCount = 0 Then
            Exit Function
        End If

        ' Set result to 0
        GetLengthOfLongestColValue = 0

        ' Find longest value
        For intCurrentRow As Integer = 1 To ucGrid1.RowCount
            strCheckText = ucGrid1.GetCellText(intCurrentRow, intColumnNumber)

            If strCheckText.Length > strLongestColText.Length Then
                strLongestColText = strCheckText
            End If
        Next

        ' Calculate width from longest value
        objSizeTestText = System.Windows.Forms.TextRenderer.MeasureText(strLongestColText, objFont)

        GetLengthOfLongestColValue = objSizeTestText.Width

        On Error Resume Next
        objFont = Nothing
        Exit Function

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If

        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Function
    ''' <summary>
    ''' MouseUp calls this when the button is released over the clear button. A No answer skips the
    ''' clear, and in every case ExitHere resets the mouse-down flag. DoCmd_ClearHistory then shows
    ''' its own confirmation before deleting.
    ''' </summary>
    Private Sub HandleClearButton_Clicked()
        ' See if user would like to erase the current history
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then GoTo ExitHere

        ' vbDefaultButton2 makes No the default button, so pressing Enter does not clear the
        ' history.
        If MsgBox("Are you sure you would like to clear the history?",
                  vbYesNo + vbQuestion + vbDefaultButton2,
                  "Warning") <> vbYes Then

            GoTo ExitHere
        End If

        'If no, break out, yes continue

        'histories cleared.
        DoCmd_ClearHistory()

        'Instruct the manager to redraw the view.
        Me.Invalidate()

ExitHere:
        On Error Resume Next
        Me.mblnMouseDown = False

        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        Resume Next

    End Sub
    ''' <summary>
    ''' A repeated mode is ignored, and nothing happens without a diagnostics object. Otherwise the
    ''' method records the new mode and rebuilds both the grid columns and the rows through
    ''' UpdateHistoryView.
    ''' </summary>
    Private Sub Handled_DiagnosticModeChanged(venmDiagnostMode As genmDiagToolsMode)

        On Error GoTo ErrorHandler

        If Me.mvenmDiagnosticToolsMode = venmDiagnostMode Then Exit Sub
        If Me.mobjDiag Is Nothing Then Exit Sub

        ' Indicate mode changed
        Me.mblnDiagModeChanged = True
        Me.mvenmDiagnosticToolsMode = venmDiagnostMode

        '' Update components
        UpdateHistoryView()

        '' Redraw
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' ResetGrid rebuilds the nine history columns with headers from the session's language table.
    ''' Without a Session or a language engine it exits and leaves the grid untouched.
    ''' </summary>
    Private Sub ResetGrid()

        On Error GoTo ErrorHandler

        If Me.mobjSession Is Nothing OrElse Me.mobjSession.LanguageEngine Is Nothing Then
            Exit Sub
        End If

        With Me.ucGrid1
            .Reset()
            ' The arguments after the header follow the AddColumn wrapper below: width, minimum
            ' width, resizable, sortable, selectable, icon count, tag (the column key) and
            ' alignment. Status is fixed-size and unsortable. Name, Type, Completed and the three
            ' date columns can be resized and sorted, while Source and Bots can be sorted but not
            ' resized.
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_STATUS", genmLanguage.NotSet), mintCOLUMN_WIDTH_STATUS, mintCOLUMN_WIDTH_STATUS, False, False, False, 0, mstrCOLUMN_KEY_HISTORY_STATUS, CGridCol.menmTextAlignment.Right)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_NAME", genmLanguage.NotSet), mintCOLUMN_WIDTH_NAME, mintCOLUMN_WIDTH_TYPE, True, True, False, 0, mstrCOLUMN_KEY_HISTORY_NAME, CGridCol.menmTextAlignment.Left)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_TYPE", genmLanguage.NotSet), mintCOLUMN_WIDTH_TYPE, mintCOLUMN_WIDTH_TYPE, True, True, False, 0, mstrCOLUMN_KEY_HISTORY_TYPE, CGridCol.menmTextAlignment.Left)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_SOURCE", genmLanguage.NotSet), mintCOLUMN_WIDTH_SOURCE, mintCOLUMN_WIDTH_TYPE, False, True, False, 0, mstrCOLUMN_KEY_HISTORY_SOURCE, CGridCol.menmTextAlignment.Center)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_BOTS", genmLanguage.NotSet), mintCOLUMN_WIDTH_BOTS, mintCOLUMN_WIDTH_TYPE, False, True, False, 0, mstrCOLUMN_KEY_HISTORY_BOTS, CGridCol.menmTextAlignment.Center)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_COMPLETED", genmLanguage.NotSet), mintCOLUMN_WIDTH_COMPLETED, mintCOLUMN_WIDTH_TYPE, True, True, False, 0, mstrCOLUMN_KEY_HISTORY_COMPLETED, CGridCol.menmTextAlignment.Center)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_QUEUED", genmLanguage.NotSet), mintCOLUMN_WIDTH_QUEUED, mintCOLUMN_WIDTH_TYPE, True, True, False, 0, mstrCOLUMN_KEY_HISTORY_QUEUED, CGridCol.menmTextAlignment.Left)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_STARTED", genmLanguage.NotSet), mintCOLUMN_WIDTH_STARTED, mintCOLUMN_WIDTH_TYPE, True, True, False, 0, mstrCOLUMN_KEY_HISTORY_STARTED, CGridCol.menmTextAlignment.Left)
            .AddColumn(mobjSession.Lang("UC_HISTORYVIEW_GRIDCOL_ENDED", genmLanguage.NotSet), mintCOLUMN_WIDTH_ENDED, mintCOLUMN_WIDTH_TYPE, True, True, False, 0, mstrCOLUMN_KEY_HISTORY_ENDED, CGridCol.menmTextAlignment.Left)
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub

#End Region

#Region " Public Subs "

    ''' <summary>
    ''' Every column added here has left-aligned text. objTag takes the position where ResetGrid
    ''' passes its column keys.
    ''' </summary>
    Public Sub AddColumn(strText As String, Optional intWidth As Integer = 0, Optional intMinWidth As Integer = 0, Optional blnResizeable As Boolean = True, Optional blnSortable As Boolean = False, Optional blnSelectable As Boolean = False, Optional intIconCount As Integer = 0, Optional objTag As Object = Nothing)

        On Error GoTo ErrorHandler

        With Me.ucGrid1
            .AddColumn(strText, intWidth, intMinWidth, blnResizeable, blnSortable, blnSelectable, intIconCount, objTag, CGridCol.menmTextAlignment.Left)
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next

    End Sub

    ''' <summary>
    ''' The command deletes every entry shown in the grid, not just the selection, because each row
    ''' from 1 to RowCount is added with its tag. An empty grid or a No answer ends the command
    ''' before anything is deleted.
    ''' </summary>
    Public Sub DoCmd_ClearHistory()

        Dim objItem As CDataProjectHistory.CDataProjectHistoricalEntry = Nothing
        Dim dicSelectedItems As New Dictionary(Of Integer, CDataProjectHistory.CDataProjectHistoricalEntry)
        Dim intResult As Integer = 0
        Dim intSelectedStart As Integer = 0
        Dim intSelectedEnd As Integer = 0

        On Error GoTo ErrorHandler

        If ucGrid1.RowCount = 0 Then Exit Sub

        If MsgBox("Are you sure you want to delete all history items?",
                  vbYesNo + vbQuestion + vbDefaultButton2,
                  "Warning") <> vbYes Then
            Exit Sub
        End If

        ' Get selected items
        With ucGrid1
            intSelectedStart = 1
            intSelectedEnd = .RowCount

            For intIndex As Integer = 1 To .RowCount
                ' RefreshView set each row tag to a history entry, so the dictionary maps a row
                ' number to the entry shown on that row.
                objItem = .GetRowTag(intIndex)
                dicSelectedItems.Add(intIndex, objItem)
            Next
        End With

        ' Remove items from history
        With mobjDataProjectHistory
            ' A result of 0 is traced as full success, and any other value is traced as a partial
            ' count. Only a result above 0 leads to the reselection scan below.
            intResult = .DeleteHistoricalEntries(dicSelectedItems)

            If intResult = 0 Then
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY remvoed all " & dicSelectedItems.Count.ToString & " history Items.", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
            Else
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Removed " & intResult.ToString & " history items from the " & dicSelectedItems.Count.ToString & " selected items to be removed ", 0, 0, True, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
            End If
        End With


        ' Refresh view
        If intResult > 0 Then
            ' RefreshView(False) rebuilds the rows from HistoryList without re-adding the old
            ' selection indexes, which no longer match the rows after a delete.
            Me.RefreshView(False)

            ' Selection Dunamics -- Reselect next index or previous index
            For intIndex As Integer = intSelectedStart To intSelectedEnd
                ' After the rebuild, each row in the old span whose entry's HistoryItemID matches
                ' a requested entry is selected again. Only entries still in the list can match,
                ' so those are the rows that end up highlighted.
                For Each objHistoricalEntry As KeyValuePair(Of Integer, CDataProjectHistory.CDataProjectHistoricalEntry) In dicSelectedItems

                    ' If points to same object
                    If CType(Me.ucGrid1.GetRowTag(intIndex), CDataProjectHistory.CDataProjectHistoricalEntry).HistoryItemID = objHistoricalEntry.Value.HistoryItemID Then
                        Me.ucGrid1.SetSelectedRow(intIndex, True, True)
                    End If
                Next
            Next
        Else
            Me.RefreshView(False)
        End If


        ' Focus indexes
        On Error Resume Next
        objItem = Nothing
        If dicSelectedItems IsNot Nothing Then
            dicSelectedItems.Clear()
            dicSelectedItems = Nothing
        End If

        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' The command deletes the entries of the selected rows after confirmation. It tracks the
    ''' lowest and highest selected row so that span can be rescanned for reselection once the rows
    ''' are rebuilt.
    ''' </summary>
    Public Sub DoCmd_DeleteSelectedHistoryItems()

        Dim objHistoryItem As CDataProjectHistory.CDataProjectHistoricalEntry = Nothing
        Dim dicSelectedItems As New Dictionary(Of Integer, CDataProjectHistory.CDataProjectHistoricalEntry)
        Dim intResult As Integer = 0
        Dim intStartSelected As Integer = 0
        Dim intEndSelected As Integer = 0

        On Error GoTo ErrorHandler

        If MsgBox("Are you sure you want to delete the selected history item(s)?",
                vbYesNo + vbQuestion + vbDefaultButton2,
                          "Warning") <> vbYes Then
            Exit Sub
        End If

        With Me.ucGrid1
            ' Start and end both begin at the first selected row and widen through the loop; for a
            ' selection of rows 5, 2 and 9 the span becomes 2 to 9. The ElseIf is enough because
            ' one row cannot be both below the start and above the end.
            intStartSelected = .SelectedRows.Item(0)
            intEndSelected = .SelectedRows.Item(0)

            For Each Row As Integer In .SelectedRows

                If Row < intStartSelected Then
                    intStartSelected = Row

                ElseIf Row > intEndSelected Then
                    intEndSelected = Row

                End If

                objHistoryItem = .GetRowTag(Row)
                dicSelectedItems.Add(Row, objHistoryItem)

            Next
        End With

        With mobjDataProjectHistory
            ' The result is handled as in DoCmd_ClearHistory: 0 is traced as full success, and
            ' other values as a partial count.
            intResult = .DeleteHistoricalEntries(dicSelectedItems)

            If intResult = 0 Then
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY remvoed all " & dicSelectedItems.Count.ToString & " history Items.", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
            Else
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Removed " & intResult.ToString & " history items from the " & dicSelectedItems.Count.ToString & " selected items to be removed ", 0, 0, True, genmTraceLineColor.Black, True, False, -1)
                    End If
                End If
            End If
        End With


        If intResult > 0 Then
            RefreshView(False)

            ' Selection Dunamics -- Reselect next index or previous index
            For intIndex As Integer = intStartSelected To intEndSelected
                ' This is the same reselection scan as in DoCmd_ClearHistory, limited to the span
                ' of the original selection.
                For Each objHistoricalEntry As KeyValuePair(Of Integer, CDataProjectHistory.CDataProjectHistoricalEntry) In dicSelectedItems

                    ' If points to same object
                    If CType(Me.ucGrid1.GetRowTag(intIndex), CDataProjectHistory.CDataProjectHistoricalEntry).HistoryItemID = objHistoricalEntry.Value.HistoryItemID Then
                        Me.ucGrid1.SetSelectedRow(intIndex, True, True)
                    End If
                Next
            Next
        Else
            Me.RefreshView(False)
        End If

        On Error Resume Next
        objHistoryItem = Nothing
        If dicSelectedItems IsNot Nothing Then
            dicSelectedItems.Clear()
            dicSelectedItems = Nothing
        End If

        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' RefreshView rebuilds every grid row from mobjDataProjectHistory.HistoryList in list order.
    ''' When blnRefreshSelectedRows is True, the previously selected row numbers are added back by
    ''' position, not by entry, so they mark whatever entries now sit at those rows.
    ''' </summary>
    Public Sub RefreshView(Optional blnRefreshSelectedRows As Boolean = True)

        Dim strJobType As String = String.Empty
        Dim enmInfoButtonType As CGridCell.menmInfoButtonType = CGridCell.menmInfoButtonType.None

        On Error GoTo ErrorHandler

        With Me.ucGrid1
            ' The selection is copied into a new list before RemoveAllRows, so the row numbers
            ' survive the rebuild.
            Dim lstPrevSelectedRows As List(Of Integer) = .SelectedRows.ToList

            ' Redraw stays off while rows are added and is switched back on before the single
            ' Refresh at the end.
            .Redraw = False

            ' Clear any existing items
            .RemoveAllRows()

            '' Add Items
            For Each objHistoryEntry As CDataProjectHistory.CDataProjectHistoricalEntry In mobjDataProjectHistory.HistoryList

                ' Determine Button to display
                Select Case objHistoryEntry.RunState
                    ' Failed runs get the error info button; stopped runs and every other state
                    ' get the play button.
                    Case genmMgrQueueItemRunState.Stopped
                        enmInfoButtonType = CGridCell.menmInfoButtonType.HistoryPlay

                    Case genmMgrQueueItemRunState.Failed
                        enmInfoButtonType = CGridCell.menmInfoButtonType.ErrorInfo

                    Case Else
                        enmInfoButtonType = CGridCell.menmInfoButtonType.HistoryPlay
                End Select

                ' Determine Type to display
                Select Case objHistoryEntry.JobType
                    ' Any job type other than Solo is shown as Data.
                    Case genmMgrJobType.Solo
                        strJobType = "Solo"
                    Case genmMgrJobType.Data
                        strJobType = "Data"
                    Case Else
                        strJobType = "Data"
                End Select

                ' Determine Source
                Dim strSource As String
                Select Case objHistoryEntry.SourceType
                    ' The strings chosen here are passed to SetCellMainIcon for the Source column.
                    ' Any source not listed gets RUNNING.
                    Case genmMgrSourceType.CodeBuilder
                        strSource = "CODE"

                    Case genmMgrSourceType.Triggers
                        strSource = "TRIGGERS"

                    Case genmMgrSourceType.Scheduler
                        strSource = "SCHEDULE"

                    Case genmMgrSourceType.SoloUser
                        strSource = "USER"

                    Case Else
                        strSource = "RUNNING"

                End Select

                ' Determine number of bots
                Dim strBots As String
                ' The bot count uses BotIDs first. BotNames is counted only when there are no IDs,
                ' and 0 is shown when both are missing or empty.
                If Not objHistoryEntry.BotIDs Is Nothing AndAlso objHistoryEntry.BotIDs.Count > 0 Then
                    strBots = objHistoryEntry.BotIDs.Count.ToString

                ElseIf Not objHistoryEntry.BotNames Is Nothing AndAlso objHistoryEntry.BotNames.Count > 0 Then
                    strBots = objHistoryEntry.BotNames.Count.ToString
                Else
                    strBots = "0"
                End If

                ' Parse Date depending on language
                Dim strFormat As String
                ' Outside English_Canada the pattern is day-first with the culture's date
                ' separator and a 24-hour clock; with a dot separator it becomes d.M.yy H:mm tt.
                ' English_Canada, or a missing language engine, uses M/d/yy h:mm tt. mobjSession
                ' is read here without a null check, so Session has to be set before any rebuild.
                If Me.mobjSession.LanguageEngine IsNot Nothing AndAlso Me.mobjSession.LanguageEngine.CurrentLanguage <> genmLanguage.English_Canada Then
                    Dim strSeparator As String = Me.mobjSession.LanguageEngine.Culture.DateTimeFormat.DateSeparator
                    strFormat = "d" & strSeparator & "M" & strSeparator & "yy H:mm tt"
                Else
                    strFormat = "M/d/yy h:mm tt"
                End If

                ' Convert Dates to string
                Dim dtQueued = CDate(objHistoryEntry.CreatedDate)
                ' ToLower puts the AM/PM designator in lower case, so PM becomes pm.
                Dim strCreatedDate As String = dtQueued.ToString(strFormat).ToLower

                Dim dtStarted = CDate(objHistoryEntry.StartDate)
                Dim strStartDate As String = dtStarted.ToString(strFormat).ToLower

                Dim dtStopped = CDate(objHistoryEntry.StoppedDate)
                Dim strEndDate As String = dtStopped.ToString(strFormat).ToLower

                ''' Add Row to view
                .AddRow(Nothing, Nothing)

                ' AddRow appends the row at the end and rows are numbered from 1, so RowCount is
                ' the number of the new row.
                Dim intRowNum As Integer = .RowCount

                .SetCellInfoButton(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_STATUS), enmInfoButtonType)
                ' An entry with an empty Name shows its ProjectPath instead. IIf evaluates both
                ' values, so ProjectPath is read even when Name is the one shown.
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_NAME), IIf(objHistoryEntry.Name.Length > 0, objHistoryEntry.Name, objHistoryEntry.ProjectPath).ToString, False)
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_TYPE), strJobType, False)
                .SetCellMainIcon(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_SOURCE), strSource)
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_BOTS), strBots, True)
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_COMPLETED), objHistoryEntry.PercentComplete, True)
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_QUEUED), strCreatedDate, False)
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_STARTED), strStartDate, False)
                .SetCellText(intRowNum, .ColumnNoByColumnKey(mstrCOLUMN_KEY_HISTORY_ENDED), strEndDate, False)

                ' Set tag with queue item object
                .SetRowTag(intRowNum, objHistoryEntry)

            Next

            ' The selection is restored before Redraw is switched back on, so the final Refresh
            ' shows it.
            If blnRefreshSelectedRows Then .SelectedRows.AddRange(lstPrevSelectedRows)
            .Redraw = True
            .Refresh()
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:

        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next

    End Sub
    ''' <summary>
    ''' UpdateHistoryView does the full rebuild used when the diagnostics mode changes. ResetGrid
    ''' recreates the columns and RefreshView the rows, then the selection captured at the start is
    ''' added back by row number and the grid is repainted.
    ''' </summary>
    Public Sub UpdateHistoryView()

        On Error GoTo ErrorHandler

        Dim currentSelectionList As List(Of Integer) = ucGrid1.SelectedRows.ToList()

        ResetGrid()
        RefreshView(True)
        ucGrid1.SelectedRows.AddRange(currentSelectionList)
        ucGrid1.Refresh()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If

        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region

#Region " Event handlers "

    ''' <summary>
    ''' This runs when the assigned theme raises ThemeChanged; it reapplies BackColor and repaints
    ''' the header. Because On Error Resume Next is already active, errors here are ignored without
    ''' logging.
    ''' </summary>
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged

        On Error GoTo ErrorHandler

        On Error Resume Next
        ApplyTheme()

        Me.Invalidate()
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' Mode changes raised by the diagnostics object take the same path as assigning a new Diag.
    ''' Errors are ignored, since On Error Resume Next is active before the call.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(ByVal venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged

        On Error GoTo ErrorHandler

        On Error Resume Next
        Handled_DiagnosticModeChanged(venmDiagToolsMode)
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' The handler records which mouse button went down. A middle or other button leaves
    ''' mblnRightClick at its previous value.
    ''' </summary>
    Private Sub ucHistoryView_FTMgr_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If e.Button = MouseButtons.Left Then
            Me.mblnRightClick = False
        End If

        If e.Button = MouseButtons.Right Then
            Me.mblnRightClick = True
        End If

        Me.mblnMouseDown = True

        Me.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        Resume Next
    End Sub 'handle mouse down
    ''' <summary>
    ''' All hover state is cleared, so the clear button highlight does not stay drawn after the
    ''' pointer leaves the control.
    ''' </summary>
    Private Sub ucHistoryView_FTMgr_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave

        On Error GoTo ErrorHandler

        Me.mblnMouseDown = False
        Me.mblnClearButtonHovered = False
        Me.mstrActiveButton_Name = String.Empty
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        Resume Next
    End Sub 'handle mouse leave
    ''' <summary>
    ''' The clear button is hit-tested first, and the custom button list only when the clear button
    ''' is not hit; the first custom rectangle containing the point wins. The values cached before
    ''' the test decide whether a repaint is needed.
    ''' </summary>
    Private Sub ucHistoryView_FTMgr_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        Dim blnClearButtonCache As Boolean = Me.mblnClearButtonHovered

        Dim strActiveControlCache As String = Me.mstrActiveButton_Name

        Dim blnHoveringHotspot As Boolean = False

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub


        ' ========== Check Hot Spots ==========

        ' ========== Clear Button Hotspot ==========
        If mrectClearButtonHotspot.Contains(e.Location) Then
            mblnClearButtonHovered = True
            mstrActiveButton_Name = mstrCLEARBUTTON_NAME
            mrectActiveButton_HotSpot = mrectClearButtonHotspot
            blnHoveringHotspot = True
        Else
            ' ========== Custom buttons ==========
            For Each rectButton As Rectangle In mlstbuttonHotSpots


                ' Button Hit
                If rectButton.Contains(e.Location) = True Then
                    blnHoveringHotspot = True

                    If mdicButtonNames.ContainsKey(rectButton) Then
                        Me.mstrActiveButton_Name = mdicButtonNames(rectButton)
                    Else
                        Me.mstrActiveButton_Name = "UNKNOWN"
                    End If

                    Exit For
                End If

            Next
        End If

        '' =====================================================================================

        If blnHoveringHotspot = False Then
            Me.mstrActiveButton_Name = ""
            Me.mblnClearButtonHovered = False
        End If

        ' A repaint happens only when both the hover flag and the active name have changed. Moving
        ' onto the clear button turns False into True and an empty name into CLEAR_BUTTON, so it
        ' repaints.
        If (Me.mblnClearButtonHovered <> blnClearButtonCache AndAlso Not strActiveControlCache = Me.mstrActiveButton_Name) Then
            Me.Invalidate()
        End If

        ' The hand cursor shows only over the clear button, not over the custom buttons.
        If mblnClearButtonHovered Then
            Cursor = Cursors.Hand
        Else
            Cursor = Cursors.Default
        End If


        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        Resume Next
    End Sub 'handle mouse move
    ''' <summary>
    ''' A click counts only when the button is released inside the clear button.
    ''' mrectActiveButton_HotSpot is set only while the pointer hovers the clear button, so a
    ''' release elsewhere does nothing.
    ''' </summary>
    Private Sub ucHistoryView_FTMgr_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        'If the user let go of the mouse button over the clear button area...
        If mrectActiveButton_HotSpot.Contains(e.Location) AndAlso mrectClearButtonHotspot.Contains(e.Location) Then


            HandleClearButton_Clicked()

        End If


        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        Resume Next
    End Sub 'handle mouse up
    ''' <summary>
    ''' e is in grid coordinates, so presses on the grid's 41-pixel column header are ignored; a
    ''' right press at Y 30, for example, raises nothing.
    ''' </summary>
    Private Sub ucGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles ucGrid1.MouseDown
        ' Fire Right Click Event For Custom Menu

        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If e.Y > ucGrid1.HeaderHeight AndAlso e.Button = MouseButtons.Right Then

            RaiseEvent ShowContextMenu(ucGrid1.PointToScreen(e.Location), genmMgrView.History, ucGrid1.SelectedRows.Count)
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub
    ''' <summary>
    ''' The grid's delete request goes through the same confirmation and delete path as the public
    ''' command.
    ''' </summary>
    Private Sub ucGrid1_DeleteButtonClicked() Handles ucGrid1.DeleteClicked

        On Error GoTo ErrorHandler

        DoCmd_DeleteSelectedHistoryItems()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
            End If
        End If
        modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region

End Class
