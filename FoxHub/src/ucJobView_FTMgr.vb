' Job list panel for the manager: a custom-painted header strip (icon, title and an optional add
' button) sits above a grid whose rows each carry a CJob as their tag. Assigning Session copies
' the diagnostics, configuration, bots and queue-item collections into fields and builds the grid
' columns; LoadJobs and RefreshView then fill one row per job in the session's Jobs collection.
' The DoCmd_ methods open dialogs and keep three stores in step: the database through CMgrConfig,
' the session's in-memory collections, and the grid, which is rebuilt after each change. Running
' jobs appends the selected jobs to a shared list and starts a background thread on
' ThreadWorker_RunJobs unless one is still alive, while AddQueueItem and GetDatabase turn a job
' into a saved, initialised queue item. Mouse handlers hit-test the add-button rectangle that
' OnPaint computes, and diagnostic-mode changes rebuild the columns to show or hide the job ID.
Option Explicit On

Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXControls
Imports FOXEnum
Imports DraroRa
Imports FOXCore
Imports FOXLanguage
Imports FOXThemes
Imports FOXSession
Imports FOXTimer
Imports FOXClientLicense
Imports FOXHubAlerts
Imports FOXProject
Imports System.ComponentModel
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports FOXConstants

Partial Public Class ucJobView_FTMgr

    'Grid constants for headers
    Private Const mintHEADER_HEIGHT As Integer = 41 'Account for centering 28 pixel icons
    ''' <summary>
    ''' Left offset of the header icon; the title then starts after the icon's width plus
    ''' mintHEADERICONBUFFER, so a 28-pixel icon puts the title at 12 + 28 + 8 = 48.
    ''' </summary>
    Private Const mintHEADERICONLEFT As Integer = 12
    Private Const mintHEADERICONBUFFER As Integer = 8

    'Grid Column constants
    Private Const mintCOLUMN_WIDTH_JOBID As Integer = 75
    ''' <summary>
    ''' Default width of the job-name column; ResetGrid widens it to the measured longest job name
    ''' when that is larger, but never narrows it below this.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_JOB As Integer = 200
    Private Const mintCOLUMN_WIDTH_JOBTYPE As Integer = 150

    ''' <summary>
    ''' Column keys are passed as the column tags, and cells are located through ColumnNoByColumnKey
    ''' rather than by position, because the ID column exists only while IDs are shown and its
    ''' presence shifts the other columns' numbers.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_JOBID As String = "COLUMN_JOBID"
    Private Const mstrCOLUMN_KEY_JOB As String = "COLUMN_JOB"
    Private Const mstrCOLUMN_KEY_JOBTYPE As String = "COLUMN_JOBTYPE"

    ''' <summary>
    ''' Image-list key for the header icon whenever no custom icon applies.
    ''' </summary>
    Private Const mstrDEFAULTJOBICON As String = "JOBS_LIGHT"

    ''' <summary>
    ''' Name stored in mstrActiveButton_Name while the pointer is over the add-button rectangle.
    ''' </summary>
    Private Const mstrADDBUTTON_NAME As String = "ADD_BUTTON"

    'Variables for Custom Drawing
    Private WithEvents mobjDiag As CDiag = Nothing
    ''' <summary>
    ''' Shared with the grid through the MainImageList property; OnPaint looks up both the header
    ''' icon key and the ADD_LIGHT image in this list.
    ''' </summary>
    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' Declared WithEvents so ThemeChanged reaches mobjTheme_ThemeChanged; each assignment through
    ''' the Theme property rewires that handler to the new object.
    ''' </summary>
    Private WithEvents mobjTheme As CTheme = Nothing

    ''' <summary>
    ''' One brush is reused for every fill and for the title text in OnPaint; its Color is set
    ''' before each use instead of creating a brush per layer.
    ''' </summary>
    Private mobjBrush As New System.Drawing.SolidBrush(Color.White)

    ''' <summary>
    ''' These session objects are copied in the Session setter and stay Nothing until a session is
    ''' assigned, which is why most commands test for Nothing first.
    ''' </summary>
    Private mobjSession As CMgrSession = Nothing
    Private mobjMgrConfig As CMgrConfig = Nothing
    ''' <summary>
    ''' WithEvents bot collection; its values are handed to the job dialogs as a list and the object
    ''' itself is passed to each new CQueueItem.
    ''' </summary>
    Private WithEvents mobjBots As CBots = Nothing
    Private mobjQueueItems As CQueueItems = Nothing

    ''' <summary>
    ''' Extra hotspots searched by MouseMove after the add button misses; a rectangle found here but
    ''' absent from mdicButtonNames resolves to the name UNKNOWN.
    ''' </summary>
    Private mlstbuttonHotSpots As New List(Of Rectangle)
    Private mstrActiveButton_Name As String = String.Empty
    Private mdicButtonNames As Dictionary(Of Rectangle, String)
    ''' <summary>
    ''' Hotspot under the pointer at the last MouseMove that found one; MouseUp requires the release
    ''' point to be inside it as well as inside the add button.
    ''' </summary>
    Private mrectActiveButton_HotSpot As Rectangle = Nothing

    ''' <summary>
    ''' Recomputed in OnPaint on every paint where ShowAddButton is True. Until the first such paint
    ''' it is an empty rectangle, whose zero width and height contain no point, so no hover or click
    ''' can register.
    ''' </summary>
    Private mrectAddButtonHotspot As Rectangle = Nothing

    ''' <summary>
    ''' Created in the constructor with line limiting and ellipsis trimming and reused for every
    ''' title draw.
    ''' </summary>
    Private mobjStringFormat_HeaderText As StringFormat = Nothing

    Private mstrCustomHeaderIcon As String = String.Empty
    Private mstrCustomHeaderText As String = String.Empty
    ''' <summary>
    ''' When True, OnPaint ignores the localized title and uses CustomText, falling back to the
    ''' literal Jobs when that text is blank.
    ''' </summary>
    Private mblnUseCustomMessage As Boolean = False

    ''' <summary>
    ''' While False, OnPaint returns at once, skipping even the base class paint.
    ''' </summary>
    Private mblnRedraw As Boolean = True
    ''' <summary>
    ''' When set, OnPaint covers the whole control, header included, with the theme's blackout
    ''' colour and sets the grid's own BlackedOut flag.
    ''' </summary>
    Private mblnBlackedOut As Boolean = False

    ''' <summary>
    ''' Decides whether the disabled overlay starts below the header strip (True) or covers the
    ''' whole control (False).
    ''' </summary>
    Private mblnDrawHeader As Boolean = False

    ''' <summary>
    ''' LoadJobs, RefreshView and DoCmd_RunJob all do nothing unless this holds the Jobs view.
    ''' </summary>
    Private mvenmCurrentView As genmMgrView = Nothing

    ''' <summary>
    ''' Handed to the job dialogs' constructors when they are created.
    ''' </summary>
    Private mblnShowFutureFeatures As Boolean = False

    Private mvenmExperienceLevel As genmExperienceLevel = Nothing

    ''' <summary>
    ''' Last diagnostic tools mode applied; Handled_DiagnosticModeChanged compares against it so the
    ''' grid is rebuilt only on a real change.
    ''' </summary>
    Private mvenmDiagnosticToolsMode As genmDiagToolsMode = Nothing

    ''' <summary>
    ''' Each of these is set to True when the matching setting actually changes value.
    ''' </summary>
    Private mblnDiagModeChanged As Boolean = False
    Private mblnFutureFeatureChanged As Boolean = False
    Private mblnExperienceLevelChanged As Boolean = False

    Private mblnShowAddButton As Boolean = False
    Private mblnAddButtonHovered As Boolean = False
    ''' <summary>
    ''' True while any diagnostic tools mode other than None is active; controls whether the ID
    ''' column is created and filled.
    ''' </summary>
    Private mblnShowId As Boolean = False
    ''' <summary>
    ''' Only with this set does a non-blank CustomIcon replace the default header icon key.
    ''' </summary>
    Private mblnUseCustomIcon As Boolean = False
    Private mblnIconIsThemed As Boolean = False

    ''' <summary>
    ''' Set on MouseDown and cleared on MouseLeave and after an add-button click has been handled.
    ''' </summary>
    Private mblnMouseDown As Boolean = False
    ''' <summary>
    ''' Records whether the last press on this control was a right click; a left press clears it.
    ''' </summary>
    Private mblnRightClick As Boolean = False

    'Add button click execution
    Private mblnAddCustomButton As Boolean = False

    'Job Running Execution
    Private mobjRunJobThread As Thread = Nothing
    ''' <summary>
    ''' Jobs queued by DoCmd_RunJob in on-screen grid order; appended to while mobjRunJobThread is
    ''' alive, otherwise cleared before a new batch is gathered.
    ''' </summary>
    Private mlstJobsToBeRun As List(Of CJob) = Nothing

    'Queue Item loading process
    Private mlstQueueItemsLoading As List(Of String)

#Region "Events"

    Public Event ButtonClickedClick(ByRef objSender As ucJobView_FTMgr, strButtonName As String, blnRight As Boolean)
    ''' <summary>
    ''' Raised on a right click in the grid body with the click point in screen coordinates and the
    ''' number of selected rows.
    ''' </summary>
    Public Event ShowContextMenu(pntMouseLoc As Point, venmCurrentView As genmMgrView, intSelectedCount As Integer)
    ''' <summary>
    ''' Raised with True by DoCmd_RunJob whenever the caller-owned loading list holds any job names.
    ''' </summary>
    Public Event LoadingQueueItems(blnLoading As Boolean)
    ''' <summary>
    ''' Raised by AddQueueItem with the QueueItems view after an API queue item has been added and
    ''' initialised.
    ''' </summary>
    Public Event RefreshManagerView(venmMgrView As genmMgrView)
    Public Event InvalidJobProject(objJob As CJob)

#End Region

#Region "New, Load, Paint, Etc."

    Public Sub New()
        MyBase.New()

        ' Errors jump to Error_Handler, which records the number and description and resumes at
        ' the following statement, so one failing grid setting does not stop the rest of
        ' construction.
        On Error GoTo Error_Handler

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' ResizeRedraw repaints the whole control on each resize so the header fill and the
        ' right-anchored add button follow the new width; double buffering avoids flicker from the
        ' layered fills.
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True

        ' The grid gets multi-row selection, notes and icons, and its header height is set from
        ' the same constant as this control's painted header so the two strips line up.
        With Me.ucGrid1
            .BorderThickness = 0
            .HeaderHeight = mintHEADER_HEIGHT
            .RowPadding = 5
            .MultiSelect = True
            .ShowNotes = True
            .EnableIcons(True, True)
            .VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Left
            .GridMode = ValleMex.ucGrid.menmGridMode.Selector
        End With

        ' LineLimit stops a partly visible line from being drawn, and EllipsisCharacter trims an
        ' over-long title with an ellipsis instead of clipping mid-glyph.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter

        'Initialize the button highlight path
        mdicButtonNames = New Dictionary(Of Rectangle, String)

        ' Switching to Resume Next before Exit Sub keeps any late error from re-entering the
        ' handler; the same closing pattern is used by the methods throughout this class.
        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps the grid directly below the painted header: a control 400 pixels high gets a grid at y
    ''' 41 that is 359 pixels tall and as wide as the client area, then the header is repainted at
    ''' the new width.
    ''' </summary>
    Private Sub ucJobView_FTMgr_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo Error_Handler
        With Me.ucGrid1
            .SetBounds(0, mintHEADER_HEIGHT, Me.ClientSize.Width, Me.ClientSize.Height - mintHEADER_HEIGHT)
        End With
        Me.Invalidate()
        On Error Resume Next
        Exit Sub
Error_Handler:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ucJobView_FTMgr_Load(sender As Object, e As EventArgs) Handles Me.Load

        On Error GoTo Error_Handler

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Me.mobjDiag IsNot Nothing AndAlso Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Paints the header strip in layers: base fill, header band, icon, title, optional add button,
    ''' then the disabled and blackout overlays. The grid below is a child control and paints
    ''' itself; this method only computes the add-button rectangle that the mouse handlers test.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)

        Dim intWidth_Screen As Integer = 0
        Dim intHeight_Screen As Integer = 0
        Dim intOriginX_ButtonHLRectangle As Integer = 0
        Dim intOriginY_ButtonHLRectangle As Integer = 0
        Dim rectBackFillsilver As Rectangle = Nothing
        Dim bmpIcon As Bitmap = Nothing
        Dim bmpAddIcon As Bitmap = Nothing
        Dim strImageKey As String = String.Empty
        Dim strImageKeyAdd As String = String.Empty
        Dim strText As String = String.Empty
        Dim intAvailableWidth As Integer = Me.ClientSize.Width
        Dim intCurrentOriginX_Headers As Integer = 0
        Dim intCurrentOriginY_Headers As Integer = 0
        Dim intCurrentOriginX_Header_Title As Integer = 0
        Dim intCurrentOriginY_Header_Title As Integer = 0
        Dim intCurrentOriginX_Header_Extra As Integer = 0
        Dim sizHeaderText As SizeF
        Dim fntHeader As Font = Nothing

        On Error GoTo Error_Handler

        If Not mblnRedraw Then Exit Sub

        MyBase.OnPaint(e)

        With Me.ClientRectangle
            intWidth_Screen = .Width
            intHeight_Screen = .Height
        End With

        Dim pntCursorLastLoc As Point = Me.PointToClient(MousePosition)
        Dim intCursorLastX As Integer = pntCursorLastLoc.X
        Dim intCursorLastY As Integer = pntCursorLastLoc.Y

        ' A custom icon key is used only when UseCustomIcon is on and the key is non-blank;
        ' otherwise the default key applies.
        If mblnUseCustomIcon AndAlso Not String.IsNullOrWhiteSpace(mstrCustomHeaderIcon) Then
            strImageKey = mstrCustomHeaderIcon
        Else
            strImageKey = mstrDEFAULTJOBICON
        End If

        ' Title choice: with a session and no custom message the language engine's
        ' UC_JOB_HEADER_TEXT is used; otherwise CustomText, or the literal Jobs when that is
        ' blank. With no session assigned the custom text applies even when UseCustomMessage is
        ' False.
        If mobjSession IsNot Nothing AndAlso Not mblnUseCustomMessage Then
            strText = mobjSession.Lang("UC_JOB_HEADER_TEXT")
        Else
            If Not String.IsNullOrWhiteSpace(mstrCustomHeaderText) Then
                strText = mstrCustomHeaderText
            Else
                strText = "Jobs"
            End If
        End If

        If mblnIconIsThemed Then
            If mobjTheme IsNot Nothing Then
                If mobjTheme.IsThemeDark Then
                Else
                End If
            End If
        End If

        With e.Graphics

            .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

            ' The whole client area is first cleared with BackColor, which ApplyTheme sets from
            ' the theme or a fixed fallback.
            mobjBrush.Color = MyBase.BackColor

            .FillRectangle(mobjBrush, Me.ClientRectangle)

            ' Header band colour: the theme's secondary header colour, or a fixed fallback colour
            ' when no theme has been assigned yet.
            If mobjTheme Is Nothing Then
                mobjBrush.Color = Color.FromArgb(54, 169, 224)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
            End If

            .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)

            ' The title's X starts at the icon's left edge and moves right only when the icon key
            ' is found in the image list.
            intCurrentOriginX_Header_Title = mintHEADERICONLEFT

            With mobjMainImageList
                ' An unknown key draws no icon, so the title starts at 12. A found icon is centred
                ' vertically with Floor: a 28-pixel icon gives (41 - 28) / 2 = 6.5, drawn at y 6.
                If .Images.IndexOfKey(strImageKey) >= 0 Then
                    Dim intIndex_Image As Integer = .Images.IndexOfKey(strImageKey)

                    intCurrentOriginY_Headers = CInt(Math.Floor((mintHEADER_HEIGHT - .Images(intIndex_Image).Height) / 2))
                    intCurrentOriginX_Headers = mintHEADERICONLEFT

                    intCurrentOriginX_Header_Title += .Images(intIndex_Image).Width + mintHEADERICONBUFFER

                    .Draw(e.Graphics, intCurrentOriginX_Headers, intCurrentOriginY_Headers, .Images.IndexOfKey(strImageKey))
                End If
            End With

            mobjBrush.Color = Color.White

            ' A fresh header font is created on every paint and disposed in the cleanup block
            ' after the drawing.
            fntHeader = New Font("Segoe UI", 10)
            sizHeaderText = .MeasureString(strText, fntHeader)

            ' Ceiling applies to the gap before halving, and CInt rounds halves to even: a text
            ' height of 18.3 gives Ceiling(22.7) = 23, 23 / 2 = 11.5, so y = 12; a height of 19.6
            ' gives 22 / 2 = 11.
            intCurrentOriginY_Header_Title = CInt(Math.Ceiling(mintHEADER_HEIGHT - sizHeaderText.Height) / 2)

            ' The title is drawn in white into a rectangle starting at the title origin, with the
            ' shared string format applying the line limit and ellipsis.
            .DrawString(strText, fntHeader, mobjBrush, New Rectangle(intCurrentOriginX_Header_Title, intCurrentOriginY_Header_Title, intAvailableWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)

            If mblnShowAddButton Then
                ' The add button is a square as tall as the header, anchored to the right edge: in
                ' a 600-pixel-wide control it spans x 559 to 600. This rectangle is the one
                ' MouseMove and MouseUp hit-test.
                mrectAddButtonHotspot = New Rectangle(Me.ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)

                ' A highlight fill is drawn only when a theme is set and the pointer is hovering
                ' the button; every other case leaves the brush transparent and the fill is
                ' skipped.
                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.Transparent
                ElseIf mblnAddButtonHovered Then
                    mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor
                Else
                    mobjBrush.Color = Color.Transparent
                End If

                If mobjBrush.Color <> Color.Transparent Then
                    .FillRectangle(mobjBrush, mrectAddButtonHotspot)
                End If

                ' High-quality smoothing is switched on only around the add icon and set back to
                ' high speed right after.
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality

                ' The bitmap copy is used only to read the ADD_LIGHT image's size for centring;
                ' the icon itself is drawn from the image list. A 28-pixel icon gets Ceiling(6.5)
                ' = 7 on both axes inside the button square.
                bmpAddIcon = New Bitmap(mobjMainImageList.Images.Item("ADD_LIGHT"))

                With mobjMainImageList
                    .Draw(e.Graphics, mrectAddButtonHotspot.Left + CInt(Math.Ceiling((mintHEADER_HEIGHT - bmpAddIcon.Width) / 2)),
                          mrectAddButtonHotspot.Top + CInt(Math.Ceiling((mintHEADER_HEIGHT - bmpAddIcon.Height) / 2)), .Images.IndexOfKey("ADD_LIGHT"))
                End With

                .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

                intAvailableWidth -= mrectAddButtonHotspot.Width

            End If

            If mblnAddCustomButton Then
                mlstbuttonHotSpots.Clear()
                mlstbuttonHotSpots.Add(rectBackFillsilver)

            End If

            ' A disabled control gets a translucent wash of the theme's side-bar colour at alpha
            ' 200 of 255; DrawHeader decides whether the wash starts below the header or covers
            ' everything.
            If Not Me.Enabled Then
                mobjBrush.Color = Color.FromArgb(200, mobjTheme.SideBarBackcolor)

                If mblnDrawHeader Then
                    .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, intWidth_Screen, intHeight_Screen)
                Else
                    .FillRectangle(mobjBrush, Me.ClientRectangle)
                End If
            End If

            ' The blackout fill is opaque paint over the whole client area, header included, and
            ' the grid is told to black itself out too.
            If mblnBlackedOut Then
                mobjBrush.Color = mobjTheme.BlackoutColor
                .FillRectangle(mobjBrush, Me.ClientRectangle)
                With Me.ucGrid1
                    .BlackedOut = True
                End With
            End If

        End With

        ' Cleanup runs under Resume Next so a failure while disposing the font or bitmap cannot
        ' re-enter the error handler.
        On Error Resume Next

        rectBackFillsilver = Nothing

        If fntHeader IsNot Nothing Then fntHeader.Dispose()
        fntHeader = Nothing
        If bmpAddIcon IsNot Nothing Then bmpAddIcon.Dispose()
        bmpAddIcon = Nothing

        Exit Sub
Error_Handler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Returning True marks a key as handled and keeps it from the base class; with blnNeedsLock
    ''' False each key is passed on to MyBase.ProcessCmdKey unchanged.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim blnNeedsLock = False

        On Error GoTo Error_Handler
        On Error Resume Next

        If blnNeedsLock Then
            ProcessCmdKey = True
            Exit Function
        End If

        ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)

        Exit Function
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

#End Region

#Region "Properties"

    Public Property AddCustomButtons() As Boolean
        Get
            Return mblnAddCustomButton
        End Get
        Set(value As Boolean)
            mblnAddCustomButton = value
        End Set
    End Property

    Public Property Blackedout As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set(value As Boolean)
            mblnBlackedOut = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the same view is a no-op; a different view repaints the header. Rows are not
    ''' reloaded here; LoadJobs and RefreshView check the view on their next call.
    ''' </summary>
    Public Property CurrentMgrView() As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(value As genmMgrView)
            If value = mvenmCurrentView Then Exit Property

            mvenmCurrentView = value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Takes effect only with UseCustomIcon set, and the setter does not repaint, so the new icon
    ''' shows on the next paint.
    ''' </summary>
    Public Property CustomIcon As String
        Get
            Return mstrCustomHeaderIcon
        End Get
        Set(value As String)
            mstrCustomHeaderIcon = value
        End Set
    End Property

    Public Property CustomText As String
        Get
            Return mstrCustomHeaderText
        End Get
        Set(value As String)
            mstrCustomHeaderText = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning diagnostics keeps the ID column in step: when the new object's tools mode differs
    ''' from the stored mode, Handled_DiagnosticModeChanged rebuilds the grid. mobjDiag is set first
    ''' so that handler's Nothing check passes.
    ''' </summary>
    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            On Error GoTo Error_Handler

            mobjDiag = value

            If mobjDiag IsNot Nothing Then
                If mobjDiag.DiagToolsMode <> mvenmDiagnosticToolsMode Then
                    Call Handled_DiagnosticModeChanged(mobjDiag.DiagToolsMode)
                End If
            End If

' Errors in this setter log and jump here rather than resuming, so a failure during the mode sync
' skips the rest of the setter.
Exit_Handler:
            On Error Resume Next
            Exit Property
Error_Handler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)

            GoTo Exit_Handler
        End Set
    End Property

    Public Property DrawHeader As Boolean
        Get
            Return mblnDrawHeader
        End Get
        Set(value As Boolean)
            mblnDrawHeader = value
        End Set
    End Property

    ''' <summary>
    ''' Repaints only on a real change and records that change in mblnExperienceLevelChanged.
    ''' </summary>
    Public Property ExperienceLevel As genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(value As genmExperienceLevel)
            On Error GoTo Error_Handler

            If mvenmExperienceLevel = value Then Exit Property

            mvenmExperienceLevel = value
            mblnExperienceLevelChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property
Error_Handler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Exposes the inner grid so callers can read the selection or add columns directly.
    ''' </summary>
    Public ReadOnly Property Grid As ValleMex.ucGrid
        Get
            Return Me.ucGrid1
        End Get
    End Property

    Public Property IconIsThemed As Boolean
        Get
            Return mblnIconIsThemed
        End Get
        Set(value As Boolean)
            mblnIconIsThemed = value
        End Set
    End Property

    ''' <summary>
    ''' The same ImageList instance is handed to the grid, so header and grid icons come from one
    ''' list and share its lifetime.
    ''' </summary>
    Public Property MainImageList() As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As ImageList)
            mobjMainImageList = value
            With Me.ucGrid1
                .MainImageList = mobjMainImageList
            End With
        End Set
    End Property

    ''' <summary>
    ''' Caller-owned list that DoCmd_RunJob appends job names to; leaving it Nothing turns off that
    ''' tracking and the LoadingQueueItems event.
    ''' </summary>
    Public Property QueueItemsLoading() As List(Of String)
        Get
            Return Me.mlstQueueItemsLoading
        End Get
        Set(value As List(Of String))
            mlstQueueItemsLoading = value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a session pulls its language engine into the grid, copies its diagnostics,
    ''' configuration, bots and queue-item collections into fields, then creates the grid columns.
    ''' Assigning Nothing stores it but leaves those fields as they were and adds no columns.
    ''' </summary>
    Public Property Session() As CMgrSession
        Get
            Return mobjSession
        End Get
        Set(value As CMgrSession)

            On Error GoTo Error_Handler

            mobjSession = value

            If mobjSession IsNot Nothing Then
                With mobjSession
                    Me.ucGrid1.LanguageEngine = .LanguageEngine
                    ' This direct assignment rewires the WithEvents handler but, unlike the Diag
                    ' property, does not compare diagnostic modes; SetupGrid then builds columns
                    ' from the current mblnShowId.
                    Me.mobjDiag = .Diag
                    Me.mobjMgrConfig = .MgrConfig
                    Me.mobjBots = .Bots
                    Me.mobjQueueItems = .QueueItems
                End With
                Call SetupGrid()
            End If

            On Error Resume Next
            Exit Property
Error_Handler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Read by OnPaint; the add-button rectangle is only recalculated on paints where this is True,
    ''' and the setter does not repaint.
    ''' </summary>
    Public Property ShowAddButton As Boolean
        Get
            Return mblnShowAddButton
        End Get
        Set(value As Boolean)
            mblnShowAddButton = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to the job dialogs; a real change repaints and is recorded in
    ''' mblnFutureFeatureChanged.
    ''' </summary>
    Public Property ShowFutureFeatures As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(value As Boolean)
            On Error GoTo Error_Handler

            If mblnShowFutureFeatures = value Then Exit Property

            mblnShowFutureFeatures = value
            mblnFutureFeatureChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property
Error_Handler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Write-only: the theme goes to both this control and the grid, then ApplyTheme updates the
    ''' back colour used by the paint's base fill.
    ''' </summary>
    Public WriteOnly Property Theme As CTheme
        Set(value As CTheme)

            On Error GoTo Error_Handler

            mobjTheme = value

            With Me.ucGrid1
                .Theme = mobjTheme
            End With

            Call ApplyTheme()

            On Error Resume Next
            Exit Property
Error_Handler:
            Dim lngErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    Public Property UseCustomIcon As Boolean
        Get
            Return mblnUseCustomIcon
        End Get
        Set(value As Boolean)
            mblnUseCustomIcon = value
        End Set
    End Property

    Public Property UseCustomMessage As Boolean
        Get
            Return mblnUseCustomMessage
        End Get
        Set(value As Boolean)
            mblnUseCustomMessage = value
        End Set
    End Property

#End Region

#Region "DoCmd Commands"

    ''' <summary>
    ''' Persists a new job and, only when the database insert yields a fresh ID, builds the CJob,
    ''' saves its notes and bot list, adds it to the session's Jobs and reloads the grid with that
    ''' job selected.
    ''' </summary>
    Public Sub DoCmd_AddJob(strJobName As String, strSelectedProjectPath As String,
                            strFullDatabasePath As String, objDataEng As CEngine_Database,
                            objProject As CProject, lstBotIDs As List(Of Integer), venmJobType As genmMgrJobType,
                            venmSourceDataType As genmDataSourceType, strNotes As String, intStartupTaskID As Integer)
        Dim intJobID As Integer = 0
        Dim blnJobExists As Boolean = False
        Dim strEntry As String = String.Empty

        On Error GoTo Error_Handler

        ' Entry trace is written only when a diagnostics object exists and tracing is on; the same
        ' guard precedes every trace call here.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        ' The config call returns success and, through its ByRef arguments, the new job ID and
        ' whether a job with this name already exists; an existing name is refused with a warning
        ' box.
        If Not mobjMgrConfig.SaveJobToJobsTableAndGetJobID(strJobName, venmJobType, strSelectedProjectPath, strFullDatabasePath,
                                                           intJobID, blnJobExists) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, strJobName & "Failed to be Added to FTManager Jobs Table.", , , True)
        Else
            If blnJobExists = True Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Job name '" & strJobName & "' was found in the tblJobs but is not in the Collection of Jobs.")
                MsgBox("Job failed to be added.", vbExclamation + vbOKOnly, "Warning")
            Else
                ' The new job is marked valid for both database and project and carries the
                ' caller's project, engine and bot IDs.
                Dim objJob As CJob = New CJob(strJobName, intJobID, objProject, objDataEng, lstBotIDs) With {
                    .FullDatabasePath = strFullDatabasePath,
                    .FullProjectPath = strSelectedProjectPath,
                    .SourceDatabaseType = venmSourceDataType,
                    .Notes = strNotes,
                    .JobType = venmJobType,
                    .IsValidDatabase = True,
                    .IsValidJobProject = True,
                    .StartupTaskID = intStartupTaskID
                }

                ' Failures saving notes or bots are only traced; the job is still added to the
                ' collection and shown in the grid.
                If Not Me.mobjMgrConfig.UpdateJobNotes(objJob) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The notes '" & strNotes & "' FAILED to be saved to FTManager.mdb.", , , True)
                End If

                If Not Me.mobjMgrConfig.UpdateJobBots(objJob) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Bots FAILED to be saved to FTManager.mdb.", , , True)
                End If

                ' The session keys jobs by the JobID's string form; DoCmd_EditJob and
                ' DoCmd_DeleteJob remove by the same key.
                Me.mobjSession.Jobs.Add(objJob.JobID.ToString(), objJob)

                ' Arguments: clear existing highlights, skip highlighting by row number, then
                ' select the new job by its ID.
                LoadJobs(True, False, 0, True, intJobID, mblnShowId)
            End If
        End If

        On Error Resume Next
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        Exit Sub
Error_Handler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)

        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the dialog that matches the job type and forwards its values to DoCmd_AddJob; Solo
    ''' uses the solo form and every other type the data form.
    ''' </summary>
    Public Sub DoCmd_AddJobPrompt(venmJobType As genmMgrJobType)
        Dim frmData As frmDataJob = Nothing
        Dim frmSolo As frmSoloJob = Nothing

        On Error GoTo Error_Handler

        ' Both dialogs need the session and the bot list, so nothing opens until both are set.
        If mobjSession Is Nothing OrElse mobjBots Is Nothing Then Exit Sub

        Select Case venmJobType
            Case genmMgrJobType.Solo
                frmSolo = New frmSoloJob(mblnShowFutureFeatures)
                With frmSolo

                    .Session = mobjSession
                    .Bots = mobjBots.Values.ToList()
                    ' Any result but OK leaves the Select and falls through to the cleanup without
                    ' adding a job.
                    If .ShowDialog(Me) <> DialogResult.OK Then Exit Select

                    ' Solo jobs carry no database: an empty path, no engine and an Unknown source
                    ' type.
                    Call DoCmd_AddJob(.JobName, .ProjectPath, "", Nothing, .Project, .BotIDs, .JobType, genmDataSourceType.Unknown, .Notes, .StartupTaskID)

                End With
            Case Else
                frmData = New frmDataJob(mblnShowFutureFeatures)
                With frmData

                    .Session = mobjSession
                    .Bots = mobjBots.Values.ToList()
                    If .ShowDialog(Me) <> DialogResult.OK Then Exit Select

                    Call DoCmd_AddJob(.JobName, .ProjectPath, .DataPath, .DataEng, .Project, .BotIDs, .JobType, .SourceDataType, .Notes, .StartupTaskID)

                End With
        End Select

        ' Whichever form was created is closed and disposed; the other is still Nothing and is
        ' skipped.
        On Error Resume Next
        If frmSolo IsNot Nothing Then
            Call frmSolo.Close()
            frmSolo.Dispose()

            frmSolo = Nothing
        End If
        If frmData IsNot Nothing Then
            frmData.Close()
            frmData.Dispose()

            frmData = Nothing
        End If

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Deletes the first selected job after confirmation, removing it from the database, the
    ''' session collection and any schedule items that reference it, then reloads the grid.
    ''' </summary>
    Public Sub DoCmd_DeleteJob()
        Dim objJob As CJob = Nothing
        Dim lstItems As List(Of CScheduleItem) = Nothing
        Dim blnUsingInSchedule As Boolean = False
        Dim blnJobRemoved As Boolean = False

        On Error GoTo Error_Handler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        ' Only the first selected row is deleted, even when several rows are selected.
        If ucGrid1.SelectedRows Is Nothing OrElse ucGrid1.SelectedRows.Count = 0 Then Exit Sub

        With ucGrid1
            objJob = .GetRowTag(.SelectedRows(0))
        End With

        ' Schedule items pointing at this job decide both the warning text and which items are
        ' removed afterwards.
        lstItems = mobjSession.ScheduleItems.GetConnectedScheduleItems(objJob)

        If lstItems IsNot Nothing AndAlso lstItems.Count > 0 Then
            blnUsingInSchedule = True
        End If

        Dim strMsg As String
        If blnUsingInSchedule Then
            ' The language strings hold the placeholder ~#1, which is replaced with the job name;
            ' a job used by schedules gets its own warning text.
            strMsg = mobjSession.Lang("UC_JOB_WARNING_DELETEJOBWITHSCHEDULE").Replace("~#1", objJob.JobName)
        Else
            strMsg = mobjSession.Lang("UC_JOB_WARNING_DELETEJOB").Replace("~#1", objJob.JobName)
        End If

        ' vbDefaultButton2 makes No the default button; any answer but Yes exits without changing
        ' anything.
        If MsgBox(strMsg, vbCritical + vbYesNo + vbDefaultButton2, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING")) <> vbYes Then GoTo Exit_Handler

        ' The database removal comes first; if it fails the job stays in the collection and the
        ' grid, and nothing is disposed.
        If Not mobjSession.MgrConfig.RemoveJob(objJob) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Job with jobID " & objJob.JobID.ToString() & " Failed to be removed from FTManager.mdb.", , , True)
        Else
            mobjSession.Jobs.Remove(objJob.JobID.ToString())
            blnJobRemoved = True
            If blnUsingInSchedule Then
                ' Each schedule item is removed from the collection and then from the database;
                ' the first failure exits, leaving the remaining items in place and skipping the
                ' grid reload.
                For Each objScheduleItem As CScheduleItem In lstItems
                    If Not mobjSession.ScheduleItems.RemoveByKey(objScheduleItem.ScheduleID) Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"FAILED to Remove the Schedule Item (""{objScheduleItem.ScheduleID}"") From the Collection!", , , True)
                        GoTo Exit_Handler
                    End If
                    If Not mobjMgrConfig.RemoveScheduleItem(objScheduleItem) Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, $"FAILED to Remove the Schedule Item (""{objScheduleItem.ScheduleID}"") From the Database!", , , True)
                        GoTo Exit_Handler
                    End If
                Next
            End If
            ' Reloads, clears highlights and selects row 1 when any rows remain.
            Call LoadJobs(True, True, 1)
        End If

Exit_Handler:
        On Error Resume Next
        If objJob IsNot Nothing Then
            ' The CJob is disposed only once it has left the collection, so a cancelled or failed
            ' delete leaves the object usable.
            If blnJobRemoved Then objJob.Dispose()
            objJob = Nothing
        End If

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Edits a job from the grid's first selected row, or the supplied job when blnUseGrid is
    ''' False. On OK the old entry leaves the session, a new CJob with the same ID is built from the
    ''' dialog, saved, re-added under the same key, pushed to the schedule items and reselected.
    ''' </summary>
    Public Sub DoCmd_EditJob(Optional blnUseGrid As Boolean = True, Optional objJob As CJob = Nothing)
        Dim frmJob As frmDataJob = Nothing
        Dim lngJobID As Integer = 0
        Dim strSourcepath As String = String.Empty

        Dim objExistingJob As CJob = Nothing
        Dim frmSolo As frmSoloJob = Nothing

        Dim enmJobType As genmMgrJobType = Nothing
        Dim objEditedJob As CJob = Nothing

        On Error GoTo Error_Handler

        If blnUseGrid Then
            With ucGrid1
                objExistingJob = .GetRowTag(.SelectedRows(0))
            End With
        Else
            objExistingJob = objJob
        End If

        lngJobID = objExistingJob.JobID
        enmJobType = objExistingJob.JobType

        ' The job's stored type picks the dialog, as in DoCmd_AddJobPrompt; the dialog receives
        ' the existing job in Edit mode.
        If enmJobType = genmMgrJobType.Solo Then
            frmSolo = New frmSoloJob(mblnShowFutureFeatures)
            With frmSolo

                .Session = mobjSession
                .Bots = mobjBots.Values.ToList()
                .Mode = genmFormMode.Edit
                .Job = objExistingJob
                .ShowDialog(Me)
                ' A cancelled dialog exits before the session collection is touched, so the
                ' original job stays in place.
                If .DialogResult <> DialogResult.OK Then GoTo Exit_Handler

                ' Removal happens before the new object is added, so the key is free for the Add
                ' further down.
                mobjSession.Jobs.RemoveByKey(lngJobID.ToString())

                ' For solo jobs the database fields are cleared: empty path, no engine and a
                ' default source type.
                objEditedJob = New CJob(.JobName, lngJobID, .Project, Nothing, .BotIDs) With {
                    .FullDatabasePath = "",
                    .FullProjectPath = frmSolo.ProjectPath,
                    .SourceDatabaseType = Nothing,
                    .Notes = frmSolo.Notes,
                    .JobType = frmSolo.JobType,
                    .IsValidDatabase = True,
                    .IsValidJobProject = True,
                    .StartupTaskID = frmSolo.StartupTaskID
                }

            End With
        Else
            frmJob = New frmDataJob(mblnShowFutureFeatures)
            With frmJob

                .Session = mobjSession
                .Bots = mobjBots.Values.ToList()
                .Mode = genmFormMode.Edit
                .Job = objExistingJob
                .ShowDialog(Me)
                If .DialogResult <> DialogResult.OK Then GoTo Exit_Handler

                mobjSession.Jobs.RemoveByKey(lngJobID.ToString())

                objEditedJob = New CJob(.JobName, lngJobID, .Project, .DataEng, .BotIDs) With {
                    .FullDatabasePath = frmJob.DataPath,
                    .FullProjectPath = frmJob.ProjectPath,
                    .SourceDatabaseType = frmJob.SourceDataType,
                    .Notes = frmJob.Notes,
                    .JobType = frmJob.JobType,
                    .IsValidDatabase = True,
                    .IsValidJobProject = True,
                    .StartupTaskID = frmJob.StartupTaskID
                }

            End With
        End If

        ' The save result is only traced; the edited job is still re-added and shown even when
        ' persisting fails.
        If Not Me.mobjMgrConfig.SaveEditedJobValues(objEditedJob) Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The Bots FAILED to be saved to FTManager.mdb.", , , True)
        End If

        Me.mobjSession.Jobs.Add(objEditedJob.JobID.ToString(), objEditedJob)

        ' Schedule items referencing this job are given the new CJob object, since the old one has
        ' left the collection.
        mobjSession.ScheduleItems.UpdateJob(objEditedJob)

        ' The ID is unchanged by an edit, so the job is reselected by that ID after the reload.
        LoadJobs(True, False, 0, True, lngJobID, False)

Exit_Handler:
        On Error Resume Next
        If frmSolo IsNot Nothing Then
            frmSolo.Dispose()
            frmSolo = Nothing
        End If
        If frmJob IsNot Nothing Then
            frmJob.Dispose()
            frmJob = Nothing
        End If

        objExistingJob = Nothing
        objEditedJob = Nothing

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Queues the selected jobs for running and starts the worker thread when none is alive. Only
    ''' the Jobs view with a session, at least one row and at least one selected row proceeds.
    ''' </summary>
    Public Sub DoCmd_RunJob()

        Dim lngPosition As Integer = 0
        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim objJobsTable As CDatabaseTable = Nothing
        Dim strPseudoHistoryPath As String = String.Empty
        Dim strHistoryPath As String = String.Empty
        Dim intHistoryMetaFilesCount As Integer = 0
        Dim dtmStartDate As Date
        Dim objCursor As Cursor = Cursor.Current

        Dim blnRunJobThreadAlreadyRunning As Boolean = False

        Dim dicJobs_Arrayed As Dictionary(Of Integer, CJob) = Nothing

        On Error GoTo Error_Handler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        If mobjSession Is Nothing OrElse mvenmCurrentView <> genmMgrView.Jobs Then GoTo Exit_Handler
        If ucGrid1.RowCount < 1 Then GoTo Exit_Handler
        If ucGrid1.SelectedRows.Count < 1 Then GoTo Exit_Handler

        'Visibly show the BBInterface was launched
        Cursor.Current = Cursors.WaitCursor

        ' There are three cases. With no list yet, one is created. An empty list drops the old
        ' thread reference. A non-empty list is appended to when the worker thread is still
        ' alive, and otherwise cleared as left over from an earlier run.
        If mlstJobsToBeRun Is Nothing Then
            mlstJobsToBeRun = New List(Of CJob)

        Else
            If mlstJobsToBeRun.Count < 1 Then
                If mobjRunJobThread IsNot Nothing Then
                    mobjRunJobThread = Nothing
                End If
            Else
                If mobjRunJobThread IsNot Nothing AndAlso mobjRunJobThread.IsAlive Then
                    blnRunJobThreadAlreadyRunning = True
                Else
                    mlstJobsToBeRun.Clear()
                End If
            End If
        End If

        ' Maps each selected grid row number to its CJob; selection order can differ from display
        ' order.
        dicJobs_Arrayed = New Dictionary(Of Integer, CJob)

        With Me.ucGrid1
            For intCounter As Integer = 0 To .SelectedRows.Count - 1
                dicJobs_Arrayed.Add(.SelectedRows(intCounter), .GetRowTag(.SelectedRows(intCounter)))
            Next

            ' Walking rows 1 to RowCount enqueues jobs in on-screen order: with rows 5 and then 2
            ' selected, row 2's job is queued first, then row 5's.
            For intRow As Integer = 1 To .RowCount
                If dicJobs_Arrayed.ContainsKey(intRow) Then

                    ' Job names go to the caller-owned loading list only when one was supplied
                    ' through QueueItemsLoading.
                    If mlstQueueItemsLoading IsNot Nothing Then
                        mlstQueueItemsLoading.Add(dicJobs_Arrayed(intRow).JobName)
                    End If

                    mlstJobsToBeRun.Add(dicJobs_Arrayed(intRow))
                End If
            Next
        End With

        ' The event fires whenever the list holds any names, including names left from earlier
        ' calls.
        If mlstQueueItemsLoading IsNot Nothing AndAlso mlstQueueItemsLoading.Count > 0 Then
            RaiseEvent LoadingQueueItems(True)
        End If

        If blnRunJobThreadAlreadyRunning Then
            'You must press the GlobalStart in the FTManager View
            'Jobs() -> RunJob() -> Do nothing, go back to FTManager View
        Else
            'Jobs() -> RunJob() -> Run it
            '                               -> Create the ThreadWorker_RunJobs Thread
            '                               -> Start the ThreadWorker_RunJobs Thread

            mobjRunJobThread = New System.Threading.Thread(AddressOf ThreadWorker_RunJobs)
            mobjRunJobThread.Name = "mobjRunJobThread"
            ' A background thread does not keep the process running when the application exits.
            mobjRunJobThread.IsBackground = True
            ' SetApartmentState has to be called before Start, since a thread's apartment cannot
            ' change once it runs.
            mobjRunJobThread.SetApartmentState(ApartmentState.STA)

            ' A freshly created thread is Unstarted, so this check passes and Start runs.
            If mobjRunJobThread.ThreadState <> System.Threading.ThreadState.Running Then
                mobjRunJobThread.Start()
            End If
        End If

Exit_Handler:
        On Error Resume Next

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)

        If dicJobs_Arrayed IsNot Nothing Then
            Dim objJob As CJob
            For Each objJob In dicJobs_Arrayed.Values

            Next

            objJob = Nothing

            dicJobs_Arrayed.Clear()
            dicJobs_Arrayed = Nothing
        End If

        ' The cursor saved on entry is restored on every exit path, including the early guard
        ' exits.
        Cursor.Current = objCursor
        objCursor = Nothing

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Asks for the job type and continues into DoCmd_AddJobPrompt; only a Cancel result stops, and
    ''' any other result proceeds with the type the form reports.
    ''' </summary>
    Public Sub DoCmd_SelectJobType()
        Dim frmTypeSelection As frmJobType = Nothing
        Dim enmJobType As genmMgrJobType = Nothing

        On Error GoTo Error_Handler

        frmTypeSelection = New frmJobType()
        With frmTypeSelection
            .Session = mobjSession
            .ShowDialog(Me)
            If .DialogResult = DialogResult.Cancel Then
                GoTo Exit_Handler
            End If
            enmJobType = .JobType
        End With

        Call DoCmd_AddJobPrompt(enmJobType)

Exit_Handler:
        On Error Resume Next
        If frmTypeSelection IsNot Nothing Then
            frmTypeSelection.Close()
            frmTypeSelection.Dispose()
            frmTypeSelection = Nothing
        End If

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the details form for the first selected job. Show is modeless, so the form stays open
    ''' after this returns and is not disposed here; only the local reference is dropped.
    ''' </summary>
    Public Sub DoCmd_ShowJobDetails()
        Dim strDetails As String = String.Empty
        Dim objJob As CJob = Nothing
        Dim frmDetails As frmDiag_Details_FTMgr = Nothing

        On Error GoTo Error_Handler

        frmDetails = New frmDiag_Details_FTMgr

        With Me.ucGrid1
            objJob = .GetRowTag(.SelectedRows(0))
        End With

        With frmDetails
            .Session = mobjSession
            .Job = objJob
            .DetailsType = genmMgrFrmDiagDetailsType.Jobs
            .Show(Me)
        End With

        On Error Resume Next
        frmDetails = Nothing

        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region "Subs and Functions"

    ''' <summary>
    ''' Sets BackColor from the theme's primary header fore colour, or a fixed fallback colour
    ''' without a theme; OnPaint uses it for its base fill.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo Error_Handler

        If mobjTheme IsNot Nothing Then
            Me.BackColor = mobjTheme.PrimaryHeaderForecolor
        Else
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Reacts only to a real mode change while diagnostics exist. Any mode other than None turns on
    ''' the ID column; UpdateJobView then rebuilds columns and rows and the header repaints.
    ''' </summary>
    Private Sub Handled_DiagnosticModeChanged(venmDiagnostMode As genmDiagToolsMode)
        On Error GoTo Error_Handler

        If mvenmDiagnosticToolsMode = venmDiagnostMode OrElse mobjDiag Is Nothing Then Exit Sub

        mblnDiagModeChanged = True
        mvenmDiagnosticToolsMode = venmDiagnostMode

        If mvenmDiagnosticToolsMode <> genmDiagToolsMode.None Then
            mblnShowId = True
        Else
            mblnShowId = False
        End If

        Call UpdateJobView()

        Me.Invalidate()

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds the longest cell text by character count in one column, rows starting at 1, and
    ''' returns its pixel width in Segoe UI 10. The pick is by characters, so iiii wins over WWW
    ''' even though it renders narrower. Returns 0 on an empty grid.
    ''' </summary>
    Private Function GetLengthOfLongestColValue(intColumnNumber As Integer) As Integer
        Dim strLongestText As String = String.Empty
        Dim sizText As Size
        Dim fntText As New Font("Segoe UI", 10)
        Dim strText As String = String.Empty

        On Error GoTo Error_Handler

        If ucGrid1 Is Nothing OrElse ucGrid1.RowCount = 0 Then Exit Function
        GetLengthOfLongestColValue = 0

        For intRow As Integer = 1 To ucGrid1.RowCount
            With ucGrid1
                strText = .GetCellText(intRow, intColumnNumber)

                If strText.Length > strLongestText.Length Then
                    strLongestText = strText
                End If

            End With
        Next

        ' The measurement uses TextRenderer, the same GDI text measure that WinForms controls use,
        ' on the single chosen string.
        sizText = TextRenderer.MeasureText(strLongestText, fntText)

        GetLengthOfLongestColValue = sizText.Width

        On Error Resume Next
        fntText = Nothing

        Exit Function
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Same measure over the session's job names rather than the grid's cells; returns 0 without a
    ''' session or a Jobs collection. ResetGrid compares the result with the default column width.
    ''' </summary>
    Private Function GetLengthOfLongestJobName() As Integer
        Dim strLongestText As String = String.Empty
        Dim sizText As Size
        Dim fntText As New Font("Segoe UI", 10)
        Dim strText As String = String.Empty

        On Error GoTo Error_Handler

        GetLengthOfLongestJobName = 0

        If mobjSession Is Nothing OrElse mobjSession.Jobs Is Nothing Then Exit Function

        For Each objJob As CJob In mobjSession.Jobs.Values

            If objJob.JobName.Length > strLongestText.Length Then
                strLongestText = objJob.JobName
            End If

        Next

        sizText = TextRenderer.MeasureText(strLongestText, fntText)

        GetLengthOfLongestJobName = sizText.Width

        On Error Resume Next
        fntText = Nothing

        Exit Function
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Runs the type dialog and add flow, which are modal, then clears the pressed state and
    ''' repaints so the header stops showing the press.
    ''' </summary>
    Private Sub HandleAddButton_Clicked()
        'Raises to DoCmd_AddJob
        On Error GoTo Error_Handler

        If Me.Enabled = False Then Exit Sub

        Call DoCmd_SelectJobType()

        mblnMouseDown = False
        Me.Invalidate()

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes the message and number to the session's diagnostics trace when tracing is on; nothing
    ''' is shown to the user.
    ''' </summary>
    Private Sub HandleSessionError(strMsg As String, ByRef strMsgTitle As String, intErrNum As Integer, intFlags As Integer)
        On Error GoTo Error_Handler

        If Not mobjSession.Diag Is Nothing Then
            If mobjSession.Diag.IsTraceOn Then mobjSession.Diag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNum, strMsg)
        End If

        On Error Resume Next

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the run marks left in a queue item's database before it runs again. Nothing happens
    ''' without an engine or when CompletedRecordsOnStartUp is zero or less.
    ''' </summary>
    Private Sub InitializeQueueItemDataBase(ByRef objQueueItem As CQueueItem, Optional blnSuppressMessages As Boolean = False)
        Dim objImport As New CImport
        Dim objCursor As Cursor = Cursor.Current
        Dim objOwner As IWin32Window = Nothing

        On Error GoTo Error_Handler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        If objQueueItem Is Nothing OrElse objQueueItem.DataEng Is Nothing Then GoTo Exit_Handler

        With objQueueItem
            If .CompletedRecordsOnStartUp <= 0 Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "There are NO MARKED records in the Database '" & objQueueItem.FullDataPath & "'.")
                GoTo Exit_Handler
            End If

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Before adding this QueueItem there are " & .CompletedRecordsOnStartUp.ToString() & " completed records in the database and blnSuppressMessages is " & blnSuppressMessages.ToString())

            ' Without the automatic-unmark setting the user is asked, unless messages are
            ' suppressed, in which case unmarking proceeds silently. With no diagnostics object
            ' the condition is False, so unmarking happens without asking.
            If mobjDiag IsNot Nothing AndAlso Not mobjDiag.UnmarkQueueItemRecords Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjDiag.UnmarkQueueItemRecords = " & mobjDiag.UnmarkQueueItemRecords & " -> Do NOT automatically Unmark all records in the Queue Item's Database")

                If blnSuppressMessages Then
                Else

                    ' Answering No keeps the marks and exits; Yes continues to the unmark steps
                    ' below.
                    If MsgBox($"Some records have been run '{objQueueItem.DataEng.DatabaseName}'.{ControlChars.NewLine}Would you like to unmark all records?", MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo, "Warning") <> vbYes Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The User has chosen to Not unmark Records after being prompted")
                        GoTo Exit_Handler
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The User has chosen to UNMARK Records after being prompted")
                    End If
                End If
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "mobjDiag.UnmarkQueueItemRecords = " & mobjDiag.UnmarkQueueItemRecords & " -> Automatically Unmark all records in the Queue Item's Database")
            End If

            ' A closed database is opened through CImport, unmarked, cleared and closed again; an
            ' already open one is unmarked in place and left open for its current user.
            If Not .DataEng.IsOpen Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The database '" & objQueueItem.FullDataPath & "' is not OPEN!")
                'The Database is not currently open open it and execute the Unmark related insturctions

                objImport = New CImport

                Cursor.Current = Cursors.WaitCursor

                With objImport
                    .ControlCore = mobjSession
                    .CurrentUser = mobjSession.CurrentUser
                    .DataEng = objQueueItem.DataEng
                    .DataImport = mobjSession.DataImport
                    .EngineTokens = mobjSession.EngineTokens
                    .DemoMode = False

                    ' The path passed to OpenDatabase is rebuilt from the engine's own folder and
                    ' file name rather than the queue item's FullDataPath.
                    If .OpenDatabase(mobjSession.FTWin32Helper.FinishPath(objQueueItem.DataEng.DatabasePath, objQueueItem.DataEng.DatabaseName), objOwner) Then
                        With objQueueItem.DataEng
                            .UnmarkRecords(0, 0)
                            .ClearRPA_Result(0, 0)
                            .CloseDatabase(True)
                        End With

                        ' The start-up count is zeroed so later checks treat this database as
                        ' having no completed records.
                        objQueueItem.CompletedRecordsOnStartUp = 0

                        If objQueueItem.CompletedRecordsOnStartUp = 0 Then
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY unmarked All records!")
                        Else
                            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to unmark all records.", , , True)
                        End If
                    Else
                        ' When the open fails the marks stay and CompletedRecordsOnStartUp keeps
                        ' its value.
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to open the database to UNMARK All records.", , , True)
                    End If
                End With
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "The database '" & objQueueItem.FullDataPath & "' is OPEN!")
                'The Database is already open simply UNMARK the appropriate records
                With .DataEng
                    .UnmarkRecords(0, 0)
                    .ClearRPA_Result(0, 0)
                End With

                objQueueItem.CompletedRecordsOnStartUp = 0

                If objQueueItem.CompletedRecordsOnStartUp = 0 Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "SUCCESSFULLY unmarked All records!")
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "FAILED to unmark all records.", , , True)
                End If
            End If
        End With

Exit_Handler:
        On Error Resume Next
        If objImport IsNot Nothing Then
            objImport = Nothing
        End If

        Cursor.Current = objCursor
        objCursor = Nothing

        If mobjDiag Is Nothing Then Exit Sub
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)

        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds every row from the session's Jobs collection and then applies the requested
    ''' highlighting. The ID column is filled according to mblnShowId; the blnShowID argument does
    ''' not change it.
    ''' </summary>
    Private Sub LoadJobs(Optional blnClearHighlightedRow As Boolean = False, Optional blnHighlightRow As Boolean = False, Optional intRowToHighlight As Integer = 0, Optional blnHighlightedJobByID As Boolean = False, Optional intJobIDToHighlight As Integer = 0, Optional blnShowID As Boolean = False)
        Dim intGridRow As Integer = 0
        On Error GoTo Error_Handler

        If mvenmCurrentView <> genmMgrView.Jobs Then Exit Sub

        If mobjSession Is Nothing Then Exit Sub

        With Me.ucGrid1
            ' Redraw is off for the whole rebuild so the grid paints once at the end rather than
            ' per row.
            .Redraw = False
            .RemoveAllRows()

            For Each objJob As CJob In mobjSession.Jobs.Values
                .AddRow()
                intGridRow = .RowCount
                ' The row tag holds the CJob itself; the DoCmd_ methods read the job back through
                ' GetRowTag instead of looking it up by name.
                .SetRowTag(intGridRow, objJob)
                If mblnShowId Then
                    .Cell(intGridRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOBID)).Text = objJob.JobID.ToString()
                End If

                .Cell(intGridRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOB)).Text = objJob.JobName
                ' Any job type other than Solo is shown as Data.
                .Cell(intGridRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOBTYPE)).Text = IIf(objJob.JobType = genmMgrJobType.Solo, "Solo", "Data")
                .SetRowNotes(intGridRow, objJob.Notes)

            Next

            ' Sorting happens before highlighting, so the row numbers and the ID search below
            ' refer to the sorted order.
            .RefreshRowSort()

            If blnClearHighlightedRow Then
                .ClearGridHighlights()
            End If

            If blnHighlightRow Then
                ' A row number past the end selects the last row instead: asking for row 5 with 3
                ' rows selects row 3.
                If .RowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight, False, True)
                    .ScrollRowIntoView(intRowToHighlight)
                ElseIf .RowCount > 0 Then
                    .SetSelectedRow(.RowCount, False, True)
                End If
            End If

            If blnHighlightedJobByID Then
                ' Linear search by JobID; the first matching row is selected, added to any
                ' selection, and scrolled into view.
                For intIdx As Integer = 1 To .RowCount
                    If CType(ucGrid1.GetRowTag(intIdx), CJob).JobID = intJobIDToHighlight Then
                        .SetSelectedRow(intIdx, True, True)
                        .ScrollRowIntoView(intIdx)
                        Exit For
                    End If
                Next
            End If

            .Redraw = True

            .Refresh()

        End With

        On Error Resume Next
        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Public rebuild with the same steps and arguments as LoadJobs; UpdateJobView calls it after
    ''' the columns are recreated.
    ''' </summary>
    Public Sub RefreshView(Optional blnClearHighlightedRow As Boolean = False, Optional blnHighlightRow As Boolean = False, Optional intRowToHighlight As Integer = 0, Optional blnHighlightedJobByID As Boolean = False, Optional intJobIDToHighlight As Integer = 0, Optional blnShowID As Boolean = False)
        Dim intGridRow As Integer = 0
        On Error GoTo Error_Handler

        If mvenmCurrentView <> genmMgrView.Jobs Then Exit Sub

        If mobjSession Is Nothing Then Exit Sub

        With Me.ucGrid1
            .Redraw = False
            .RemoveAllRows()

            For Each objJob As CJob In mobjSession.Jobs.Values
                .AddRow()
                intGridRow = .RowCount
                .SetRowTag(intGridRow, objJob)
                If mblnShowId Then
                    .Cell(intGridRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOBID)).Text = objJob.JobID.ToString()
                End If

                .Cell(intGridRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOB)).Text = objJob.JobName
                .Cell(intGridRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOBTYPE)).Text = IIf(objJob.JobType = genmMgrJobType.Solo, "Solo", "Data")
                .SetRowNotes(intGridRow, objJob.Notes)

            Next

            .RefreshRowSort()

            If blnClearHighlightedRow Then
                .ClearGridHighlights()
            End If

            If blnHighlightRow Then
                If .RowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight, False, True)
                    .ScrollRowIntoView(intRowToHighlight)
                ElseIf .RowCount > 0 Then
                    .SetSelectedRow(.RowCount, False, True)
                End If
            End If

            If blnHighlightedJobByID Then
                For intIdx As Integer = 1 To .RowCount
                    If CType(.GetRowTag(intIdx), CJob).JobID = intJobIDToHighlight Then
                        .SetSelectedRow(intIdx, True, True)
                        .ScrollRowIntoView(intIdx)
                        Exit For
                    End If
                Next
            End If

            .Redraw = True

            .Refresh()

        End With

        On Error Resume Next
        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates the initial columns in the session's language, each with a minimum width of 100; the
    ''' ID column is added first, and only when IDs are shown.
    ''' </summary>
    Private Sub SetupGrid()
        On Error GoTo Error_Handler

        With Me.ucGrid1

            If mblnShowId Then
                .AddColumn(mobjSession.Lang("UC_JOB_GRID_ID"), mintCOLUMN_WIDTH_JOBID, 100, True, True, False,
                   0, mstrCOLUMN_KEY_JOBID)
            End If

            .AddColumn(mobjSession.Lang("UC_JOB_GRID_JOB"), mintCOLUMN_WIDTH_JOB, 100, True, True, False,
                      0, mstrCOLUMN_KEY_JOB)
            .AddColumn(mobjSession.Lang("UC_JOB_GRID_TYPE"), mintCOLUMN_WIDTH_JOBTYPE, 100, True, True, False,
                      0, mstrCOLUMN_KEY_JOBTYPE)
        End With

        On Error Resume Next
        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens a fresh database engine for a path unless a queue item that has not completed already
    ''' uses the same path. Returns Nothing when the path is in use, or when the open fails for an
    ''' API call or the user declines to continue.
    ''' </summary>
    Function GetDatabase(strFullDatabasePath As String, venmSourceDatabaseType As genmDataSourceType, Optional blnCalledByHubAPI As Boolean = False) As CEngine_Database

        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim objDatabase_Current As CEngine_Database = Nothing
        Dim objQueueItem As CQueueItem

        On Error GoTo Error_Handler

        'Always set the return value to Nothing
        GetDatabase = Nothing

        For Each objQueueItem In mobjQueueItems.Values
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, objQueueItem.Nickname & " Database Path -> " & objQueueItem.FullDataPath)

            ' Completed queue items no longer hold their database, so they are skipped in the
            ' in-use check.
            If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.Completed Then Continue For

            ' Ordinal comparison is case-sensitive, so two spellings of one path that differ only
            ' in letter case are not treated as the same database.
            If String.CompareOrdinal(strFullDatabasePath, objQueueItem.FullDataPath) = 0 Then
                'The Database is currently loaded in the scheduled job
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Parameter Database Path -> " & strFullDatabasePath & " is A Match.")
                ' API callers get no message box; both branches return Nothing here.
                If blnCalledByHubAPI Then
                Else
                    MsgBox("The QueueItem " & objQueueItem.Nickname & " is currently using the Database " & Chr(34) & strFullDatabasePath & Chr(34) & ".", vbCritical + vbDefaultButton2, "Warning")
                End If
                Exit Function
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Parameter Database Path -> " & strFullDatabasePath & " is NOT A Match.")
            End If

        Next

        objDatabase_Current = New CEngine_Database
        With objDatabase_Current

            .Diag = mobjDiag
            .SessionSettings = mobjSession.SessionSettings
            .RunSettings = mobjSession.RunSettings()

            .MgrDatabase = True

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> GetDatabase(" & strFullDatabasePath & ")", , , , , , , intThreadID)

            .GetDatabase(strFullDatabasePath, venmSourceDatabaseType, False, True, False)

            ' Open errors are reported through RunSettings.Error_Action; the flag is reset after
            ' tracing so the next operation does not see a stale error.
            If mobjSession.RunSettings.Error_Action.ErrorOccurred() Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, mobjSession.RunSettings.Error_Action.ExtraErrorInfo, , , , , , , intThreadID)
                    mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, mobjSession.RunSettings.Error_Action.ErrorNum(), mobjSession.RunSettings.Error_Action.ErrorDesc())
                End If
                mobjSession.RunSettings.Error_Action.ErrorOccurred = False
            End If

            If Not .IsOpen Then
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> GetDatabase(" & strFullDatabasePath & ") for Job() -> Failed to open database", , , , , , , intThreadID)
                ' An API caller gets Nothing for a failed open without any prompt.
                If blnCalledByHubAPI Then
                    objDatabase_Current = Nothing
                    Exit Function
                Else
                    ' Answering Yes returns the engine even though it is not open, leaving the
                    ' caller to decide how to run the job.
                    If MsgBox("The Database " & Chr(34) & strFullDatabasePath & Chr(34) & " Failed to open, do you want to Run this job?", vbCritical + vbYesNo + vbDefaultButton2, "Warning") <> vbYes Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "User chose to CANCEL running current Job() -> Skip the current Job for running", , , , , , , intThreadID)
                        Exit Function
                    End If
                End If
            Else
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> GetDatabase(" & strFullDatabasePath & ") for Job() -> Successfully opened database", , , , , , , intThreadID)
            End If
            GetDatabase = objDatabase_Current
        End With
        On Error Resume Next
        Exit Function
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Pass-through to the inner grid; objTag becomes the column key later found by
    ''' ColumnNoByColumnKey.
    ''' </summary>
    Public Sub AddColumn(strText As String, Optional intWidth As Integer = 0, Optional intMinWidth As Integer = 0,
                         Optional blnResizeable As Boolean = True, Optional blnSortable As Boolean = False, Optional blnSelectable As Boolean = False,
                         Optional intIconCount As Integer = 0, Optional objTag As Object = Nothing)
        On Error GoTo Error_Handler

        With Me.Grid
            .AddColumn(strText, intWidth, intMinWidth, blnResizeable, blnSortable, blnSelectable, intIconCount, objTag)
        End With

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Turns a job into a saved queue item: written to the database for its ID, set up Starting
    ''' (manual) or Stopped (API), unmarked when needed for data jobs, added to the queue-item
    ''' collection and given its hub token values. Returns True after these steps; False when an
    ''' input is missing, a data job has no database, or the save fails.
    ''' </summary>
    Public Function AddQueueItem(objJobToRun As CJob, objDatabase As CEngine_Database, objProject As CProject,
                       Optional ByRef intQueueItemID As Integer = 0, Optional blnAPIQueueItem As Boolean = False,
                       Optional blnUnmarkRecords As Boolean = False, Optional blnRunAfterTask As Boolean = False,
                       Optional venmSourceType As genmMgrSourceType = genmMgrSourceType.Manually,
                       Optional objTriggerItem As CTriggerItem = Nothing, Optional objScheduleItem As CScheduleItem = Nothing) As Boolean

        Dim intThreadID As Integer = Thread.CurrentThread.ManagedThreadId
        Dim dtmCurrent As Date = Nothing
        Dim intNewQueueItemID As Integer = 0
        Dim objAssignedRecords As CAssignedRecords = Nothing

        On Error GoTo Error_Handler

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)

        AddQueueItem = False

        If objJobToRun Is Nothing OrElse objProject Is Nothing OrElse mobjMgrConfig Is Nothing Then GoTo Exit_Handler

        ' Non-data jobs pass with or without a database; a data job needs one.
        If objJobToRun.JobType <> genmMgrJobType.Data OrElse objDatabase IsNot Nothing Then
            dtmCurrent = Now()

            Dim objQueueItem As New CQueueItem(objJobToRun.JobName, objProject, objDatabase, objJobToRun.BotIDs, mobjBots)
            With objQueueItem
                .Diag = mobjDiag
                .FullDataPath = objJobToRun.FullDatabasePath
                .ProjectPath = objJobToRun.FullProjectPath
                .JobType = objJobToRun.JobType
                .JobID = objJobToRun.JobID.ToString()
                .RunAfterTask = blnRunAfterTask
                If objTriggerItem IsNot Nothing Then
                    .TriggerItemID = objTriggerItem.TriggerItemID
                    ' Trigger items supply the file path as the destination folder, a backslash
                    ' and the last fired file name.
                    .TriggerFilepath = $"{objTriggerItem.FolderToMoveTo}\{objTriggerItem.LastFiredFileName}"
                End If
                If objScheduleItem IsNot Nothing Then
                    .ScheduleItemID = objScheduleItem.ScheduleID
                End If
                ' The API flag overrides any source type passed in.
                If blnAPIQueueItem Then
                    .SourceType = genmMgrSourceType.API
                Else
                    .SourceType = venmSourceType
                End If

                ' The database assigns the queue item's ID; on failure nothing is added and False
                ' is returned.
                If Not mobjMgrConfig.SaveQueueItemToQueueItemsTableAndGetQueueItemID(objQueueItem, blnRunAfterTask, intNewQueueItemID, dtmCurrent) Then
                    GoTo Exit_Handler
                End If

                .QueueItemID = intNewQueueItemID

                If blnAPIQueueItem Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Adding a QueueItem from an API call.")
                    ' API items start Stopped and report their new ID through the ByRef argument;
                    ' manual items start as Starting.
                    .InitializeExistingQueueItem("", dtmCurrent.ToString, genmMgrQueueItemRunState.Stopped)
                    intQueueItemID = intNewQueueItemID
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "MANUALLY Adding a QueueItem from the Jobs list.")
                    .InitializeExistingQueueItem("", dtmCurrent.ToString, genmMgrQueueItemRunState.Starting)
                End If


                ' A bot save failure is only traced; the queue item is still added.
                If Not Me.mobjMgrConfig.UpdateQueueItemBots(objQueueItem) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "An error occured updating the Bots for QueueItemID -> " & intNewQueueItemID.ToString(), , , True)
                End If

                If objJobToRun.JobType = genmMgrJobType.Data Then
                    ' AndAlso binds tighter than OrElse: manual items are always unmarked, API
                    ' items only when blnUnmarkRecords is True.
                    If blnAPIQueueItem AndAlso blnUnmarkRecords = True OrElse Not blnAPIQueueItem Then
                        ' Handles opening and closing
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef Call to InitializeQueueItemDataBase(" & .Nickname & ", " & blnAPIQueueItem.ToString() & ").")

                        ' Prompts are suppressed for API items, and for manual ones only when
                        ' unmarking was requested and the source type is JobMgr; that case also
                        ' sets the session-wide SuppressMessages, which the exit block resets. A
                        ' manual item without that request still gets the prompt.
                        Dim blnSuppressMessage As Boolean = blnAPIQueueItem

                        If Not blnAPIQueueItem Then
                            If blnUnmarkRecords AndAlso .SourceType = genmMgrSourceType.JobMgr Then
                                blnSuppressMessage = True
                                mobjSession.SuppressMessages = True
                            End If
                        End If

                        InitializeQueueItemDataBase(objQueueItem, blnSuppressMessage)

                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Adding a QueueItem from an API Call set to NOT Unmark records if necessary.")
                    End If
                End If

                ' The collection's handler receives this item's run-state changes from now on.
                AddHandler objQueueItem.QueueItemRunStateChanged, AddressOf mobjQueueItems.HandleQueueItemRunStateChanged

                'Handle the AssignedRecords Collection and the AssignedRecords object for data bases
                If objJobToRun.JobType = genmMgrJobType.Data Then

                    'Is a CAssignedRecords object associated with this QueueItemID already
                    objAssignedRecords = mobjQueueItems.AssignedRecordsDictionary.AssignedRecords(objQueueItem.QueueItemID)

                    ' AssignedRecords are keyed by QueueItemID and reused when an entry exists,
                    ' otherwise created with the dictionary's config path and added before being
                    ' attached to the item.
                    If objAssignedRecords IsNot Nothing Then
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "A CAssignedRecords Collection object ALREADY EXISTS for this CQueueItem object")
                    Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "A CAssignedRecords Collection object does NOT yet for this CQueueItem object")

                        objAssignedRecords = New CAssignedRecords
                        With objAssignedRecords
                            .Diag = mobjDiag
                            .ConfigPath = mobjQueueItems.AssignedRecordsDictionary.ConfigPath
                        End With

                        mobjQueueItems.AssignedRecordsDictionary.Add(objQueueItem.QueueItemID, objAssignedRecords)

                    End If

                    objQueueItem.AssignedRecords = objAssignedRecords

                End If

                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef -> mobjQueueItems.Add(" & objQueueItem.QueueItemID & "," & objQueueItem.Nickname & ")", , , , , , , intThreadID)
                ' Added under the QueueItemID string.
                mobjQueueItems.Add(objQueueItem.QueueItemID.ToString(), objQueueItem)
                If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft -> mobjQueueItems.Add(" & objQueueItem.QueueItemID & "," & objQueueItem.Nickname & ")", , , , , , , intThreadID)

                ' Manual items are started and announce themselves through the collection's added
                ' event; API items are initialised stopped and ask for a refresh of the
                ' queue-items view.
                If Not blnAPIQueueItem Then
                    'Initiate manually from Jobs tab
                    .InitializeRunningQueueItem(False, .SourceType)

                    mobjQueueItems.RaiseEvent_AddedQueueItem()
                Else
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Bef call from API to Initialize the STOPPED queueItem")
                    .InitializeStoppedAPIQueueItem()
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Aft call from API to Initialize the STOPPED queueItem")
                    RaiseEvent RefreshManagerView(genmMgrView.QueueItems)
                End If

                ' Token replacement runs after the item is added; a failure is only traced and the
                ' result stays True.
                If Not ReplaceHubTokenValues(objQueueItem, objProject) Then
                    If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to Replace Hub Token Values", , , True, , , , intThreadID)
                End If

            End With

            AddQueueItem = True

        End If
Exit_Handler:
        On Error Resume Next

        dtmCurrent = Nothing

        objAssignedRecords = Nothing

        ' SuppressMessages is cleared on every exit so a suppressed prompt does not carry over to
        ' later work.
        If mobjSession.SuppressMessages Then
            mobjSession.SuppressMessages = False
        End If

        If mobjDiag Is Nothing Then Exit Function
        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)

        Exit Function
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Copies queue-item values into the project's editable special items by type; non-editable
    ''' items and other types keep their values. Returns False when either argument is Nothing,
    ''' otherwise True after the loop.
    ''' </summary>
    Public Function ReplaceHubTokenValues(objQueueItem As CQueueItem, objProject As CProject) As Boolean
        Dim blnWasSuccessful As Boolean = False

        On Error GoTo Error_Handler

        If objQueueItem Is Nothing OrElse objProject Is Nothing Then Exit Function

        For Each objSpecialItem As CSpecialItem In objProject.SpecialItems
            If objSpecialItem.Editable = True Then
                Select Case objSpecialItem.ItemType
                    Case genmSpecialItems.T_Hub_TriggerFilepath
                        objSpecialItem.Value = objQueueItem.TriggerFilepath
                    Case genmSpecialItems.T_Hub_JobID
                        objSpecialItem.Value = objQueueItem.JobID
                    Case genmSpecialItems.T_Hub_Nickname
                        objSpecialItem.Value = objQueueItem.Nickname
                    Case genmSpecialItems.T_Hub_CreateDate
                        objSpecialItem.Value = objQueueItem.CreateDate
                    Case genmSpecialItems.T_Hub_QueueItemID
                        objSpecialItem.Value = objQueueItem.QueueItemID.ToString()
                    Case genmSpecialItems.T_Hub_StartDate
                        objSpecialItem.Value = objQueueItem.StartDate
                End Select
            End If
        Next

        blnWasSuccessful = True

        On Error Resume Next
        Return blnWasSuccessful

Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Clears the grid's columns and recreates them, widening the job column to the longest job
    ''' name: a name measuring 260 pixels sets 260, one measuring 150 keeps 200. Minimum widths here
    ''' are 10.
    ''' </summary>
    Private Sub ResetGrid()
        Dim intJobColWidth As Integer = 0

        On Error GoTo Error_Handler

        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then Exit Sub

        intJobColWidth = Me.GetLengthOfLongestJobName()
        intJobColWidth = IIf(intJobColWidth > mintCOLUMN_WIDTH_JOB, intJobColWidth, mintCOLUMN_WIDTH_JOB)

        With Me.ucGrid1
            ' Reset drops the existing columns, so rows must be refilled afterwards; UpdateJobView
            ' does that through RefreshView.
            .Reset()

            If mblnShowId Then
                .AddColumn(mobjSession.Lang("UC_JOB_GRID_ID"), mintCOLUMN_WIDTH_JOBID, 10, True, True, False, 0, mstrCOLUMN_KEY_JOBID)
            End If

            intJobColWidth = IIf(intJobColWidth > mintCOLUMN_WIDTH_JOB, intJobColWidth, mintCOLUMN_WIDTH_JOB)

            .AddColumn(mobjSession.Lang("UC_JOB_GRID_JOB"), intJobColWidth, 10, True, True, False, 0, mstrCOLUMN_KEY_JOB)
            .AddColumn(mobjSession.Lang("UC_JOB_GRID_TYPE"), mintCOLUMN_WIDTH_JOBTYPE, 10, True, True, False, 0, mstrCOLUMN_KEY_JOBTYPE)
        End With

        On Error Resume Next
        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds columns and rows while keeping the selection position: the first selected row
    ''' number is saved (row 1 by default), ResetGrid recreates the columns, and RefreshView refills
    ''' and reselects that row when the grid had rows before.
    ''' </summary>
    Public Sub UpdateJobView()
        Dim intSavedRowLocation As Integer = 1
        Dim blnHighlightRow As Boolean = False

        On Error GoTo Error_Handler

        blnHighlightRow = Me.ucGrid1.RowCount > 0

        If Me.ucGrid1.SelectedRows.Count > 0 Then
            intSavedRowLocation = Me.ucGrid1.SelectedRows(0)
        End If

        Call ResetGrid()

        If blnHighlightRow Then
            Call RefreshView(False, True, intSavedRowLocation)
        Else
            Call RefreshView()
        End If

        On Error Resume Next
        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region "Handled Events"

    ''' <summary>
    ''' Reapplies the back colour and repaints the header for the new theme.
    ''' </summary>
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        On Error GoTo Error_Handler
        On Error Resume Next

        Call ApplyTheme()

        Me.Invalidate()

        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Forwards mode changes from the current diagnostics object; the handler ignores a mode it has
    ''' already applied.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged
        On Error GoTo Error_Handler
        On Error Resume Next

        Call Handled_DiagnosticModeChanged(venmDiagToolsMode)

        Exit Sub
Error_Handler:

        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

#Region "Mouse Events"

    Private Sub ucJobView_FTMgr_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        ' On the MouseDown event we draw the filled control
        ' of the buttons that we clicked down on.

        On Error GoTo Error_Handler

        If Me.Enabled = False Then Exit Sub

        ' A left press clears the right-click flag and a right press sets it; other buttons leave
        ' it unchanged.
        If e.Button = Windows.Forms.MouseButtons.Left Then mblnRightClick = False

        If e.Button = Windows.Forms.MouseButtons.Right Then mblnRightClick = True

        mblnMouseDown = True
        Me.Invalidate()

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Leaving the control drops the pressed and hover state so the add button is no longer
    ''' highlighted on the next paint.
    ''' </summary>
    Private Sub ucJobView_FTMgr_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        On Error GoTo Error_Handler

        mblnMouseDown = False
        mblnAddButtonHovered = False

        mstrActiveButton_Name = String.Empty

        Me.Invalidate()

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ucJobView_FTMgr_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        Dim blnOldAddButtonState As Boolean = mblnAddButtonHovered
        Dim strOldButtonText As String = mstrActiveButton_Name
        Dim blnButtonFound As Boolean

        'Sets the mouse pointer to a hand when moving over a hotspot

        On Error GoTo Error_Handler

        ' While disabled no hover tracking happens, so the cursor keeps its last shape.
        If Me.Enabled = False Then Exit Sub

        blnButtonFound = False
        ' The add button is tested first; the other hotspots are searched only when it misses, and
        ' the first containing rectangle wins.
        If mrectAddButtonHotspot.Contains(e.Location) Then
            mblnAddButtonHovered = True
            mstrActiveButton_Name = mstrADDBUTTON_NAME
            mrectActiveButton_HotSpot = mrectAddButtonHotspot
            blnButtonFound = True
        Else
            For Each rectLoc As Rectangle In mlstbuttonHotSpots
                If rectLoc.Contains(e.Location) Then
                    blnButtonFound = True
                    If mdicButtonNames.ContainsKey(rectLoc) Then
                        mstrActiveButton_Name = mdicButtonNames.Item(rectLoc)
                    Else
                        mstrActiveButton_Name = "UNKNOWN"
                    End If
                    Exit For
                End If
            Next
        End If

        If blnButtonFound = False Then
            mstrActiveButton_Name = ""
            mblnAddButtonHovered = False
        End If

        ' Entering or leaving the add button changes both the hover flag and the active name, so
        ' the header repaints on those transitions.
        If mblnAddButtonHovered <> blnOldAddButtonState AndAlso mstrActiveButton_Name <> strOldButtonText Then
            Me.Invalidate()
        End If

        ' The hand cursor appears only over the add button, not over the other hotspots.
        If mblnAddButtonHovered Then
            Me.Cursor = Cursors.Hand
        Else
            Me.Cursor = Cursors.Default
        End If

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngLastError As Integer = Err.Number
        Dim strLastError As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngLastError, strLastError)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngLastError, strLastError)
        Resume Next
    End Sub

    Private Sub ucJobView_FTMgr_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        ' On the MouseUp event we redraw the filled control
        ' of the buttons back to transparent.

        On Error GoTo Error_Handler

        If Me.Enabled = False Then Exit Sub

        ' A click needs the release point inside both the last hovered hotspot and the add button,
        ' so releasing outside the button does nothing.
        If mrectActiveButton_HotSpot.Contains(e.Location) AndAlso mrectAddButtonHotspot.Contains(e.Location) Then
            Call HandleAddButton_Clicked()
        End If

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrDescription)
        Resume Next
    End Sub

    Private Sub ucGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles ucGrid1.MouseDown
        On Error GoTo Error_Handler

        If Me.Enabled = False Then Exit Sub

        ' Presses within the grid's header row are ignored here.
        If e.Y <= Me.ucGrid1.HeaderHeight Then Exit Sub

        If e.Button = Windows.Forms.MouseButtons.Right Then
            'Single Select
            Select Case mvenmCurrentView
                Case Else
                    ' The context menu is raised for the FTMgrJobs view whatever the current view,
                    ' with the click converted to screen coordinates.
                    RaiseEvent ShowContextMenu(ucGrid1.PointToScreen(e.Location), genmMgrView.FTMgrJobs, ucGrid1.SelectedRows.Count)
            End Select

        End If

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngLastError As Integer = Err.Number
        Dim strLastError As String = Err.Description

        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngLastError, strLastError)
        Resume Next
    End Sub

#End Region

    ''' <summary>
    ''' The grid's delete button runs DoCmd_DeleteJob on the first selected row, with the same
    ''' confirmation.
    ''' </summary>
    Private Sub ucGrid1_DeleteButtonClicked() Handles ucGrid1.DeleteClicked
        On Error GoTo Error_Handler

        Call DoCmd_DeleteJob()

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' The grid's edit button edits its first selected job.
    ''' </summary>
    Private Sub ucGrid1_EditButtonClicked() Handles ucGrid1.EditClicked
        On Error GoTo Error_Handler

        Call DoCmd_EditJob(True, Nothing)

        On Error Resume Next
        Exit Sub
Error_Handler:
        Dim lngErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

End Class
