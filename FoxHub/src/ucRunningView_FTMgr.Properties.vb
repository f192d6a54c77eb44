' Paints the running view's header and exposes the settings and references that feed that painting
' and the embedded ucGrid1. OnPaint fills the control with BackColor, draws a coloured header band
' with an icon and title, then lays out optional add, move-up and move-down buttons from the right
' edge leftward. Each move button's square is recorded in both mlstButtonHotSpots and
' mdicButtonNames. Hover and press flags, matched against mstrActiveButton_Name, choose each
' button's highlight colour. The Session and Theme setters copy references into fields and the
' grid before calling SetupGrid or ApplyTheme, and the text-measuring helpers and
' FinalizeLoadingQueueItems read the same shared collections.
Imports FOXEnum
Imports FOXControls
Imports ValleMex
Imports FOXDiag
Imports FOXSession
Imports FOXThemes
Imports DraroRa
Imports System.Reflection
Imports System.Threading

Partial Public Class ucRunningView_FTMgr
    Inherits UserControl

#Region "Draw Control"
    ''' <summary>
    ''' Buttons are placed right to left in header-sized squares. For a 400-pixel-wide control with
    ''' a 40-pixel header, the add button sits at x=360, move-up at 320 and move-down at 280. Each
    ''' button drawn moves the next slot left by one header height.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Const intEmpty As Integer = 0
        Dim intControlWidth As Integer = intEmpty
        Dim intControlHeight As Integer = intEmpty
        Dim rectDraw As New Rectangle(intEmpty, intEmpty, intEmpty, intEmpty)
        Dim strIconName As String = String.Empty
        Dim strMouseCursor As String = String.Empty
        Dim strHeaderText As String = String.Empty
        ' Starts at the full client width and loses one button width for each button drawn.
        Dim intLeftEdge As Integer = Me.ClientSize.Width
        Dim intHeaderIconLeft As Integer = intEmpty
        Dim intHeaderIconTop As Integer = intEmpty
        Dim intHeaderTextLeft As Integer = intEmpty
        Dim intHeaderTextTop As Integer = intEmpty
        Dim intButtonHotspotRight As Integer = intEmpty

        ' Any runtime error jumps to L0, which logs it and resumes at the statement after the
        ' failing one, so the rest of the paint still runs.
        On Error GoTo L0
        ' While mblnRedraw is False nothing is painted, not even the base class paint.
        If Not mblnRedraw Then Exit Sub

        'Call the base onpaint
        MyBase.OnPaint(e)

        'Determines the area for us to draw on
        With Me.ClientRectangle
            intControlWidth = .Width
            intControlHeight = .Height
        End With

        'Keep track of how much space we have to work with
        intButtonHotspotRight = intControlWidth - mintHEADER_HEIGHT

        'Determine the current position
        With Me.PointToClient(Control.MousePosition)

        End With

        ' The custom icon key is used only when the flag is set and the name is not blank.
        ' Otherwise the default run icon key is used.
        If mblnUseCustomIcon = True AndAlso Not String.IsNullOrWhiteSpace(mstrCustomHeaderIcon) Then
            strIconName = mstrCustomHeaderIcon
        Else
            strIconName = mstrDEFAULTRUNICON
        End If

        ' The localized header string from the session wins unless a custom message is requested.
        ' Otherwise, and whenever there is no session, the custom text is used, falling back to
        ' "Running" when that text is blank.
        If (Not mobjSession Is Nothing) AndAlso (Not mblnUseCustomMessage) Then
            strHeaderText = mobjSession.Lang("UC_RUNNINGVIEW_HEADER_TEXT", FOXEnum.genmLanguage.recENG)
        Else
            If String.IsNullOrWhiteSpace(mstrCustomHeaderText) = False Then
                strHeaderText = mstrCustomHeaderText
            Else
                strHeaderText = "Running"
            End If
        End If

        If mblnIconIsThemed = True Then
            If mobjTheme Is Nothing = False Then
                If mobjTheme.IsThemeDark Then
                Else
                End If
            End If
        End If

        With e.Graphics
            'Set default quality for Draw
            .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
            ' One brush is recoloured before each fill. The whole client area is cleared with
            ' BackColor before anything else is drawn.
            mobjBrush.Color = Me.BackColor
            .FillRectangle(mobjBrush, Me.ClientRectangle)

            'Draw the header
            If mobjTheme Is Nothing Then
                ' With no theme the header band uses a fixed blue.
                mobjBrush.Color = Color.FromArgb(54, 169, 224)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
            End If
            .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)

            ' The text starts at the icon offset and is pushed right by the icon's width plus an
            ' 8-pixel gap only if the icon is found. A 24-pixel icon with a left offset of 10 puts
            ' the text at 42.
            intHeaderTextLeft = mintHEADERICONLEFT
            With mobjMainImageList
                ' IndexOfKey returns -1 for an unknown key, so a missing icon is skipped and the
                ' text takes the icon's place.
                If .Images.IndexOfKey(strIconName) >= intEmpty Then
                    Dim intImageIndex As Integer = .Images.IndexOfKey(strIconName)
                    ' Centres the icon vertically, rounding down. A 40-pixel header and a 24-pixel
                    ' icon give a top of 8.
                    intHeaderIconTop = CInt(Math.Floor(CDbl(mintHEADER_HEIGHT - .Images(intImageIndex).Height) / 2.0))
                    intHeaderIconLeft = mintHEADERICONLEFT
                    intHeaderTextLeft += .Images(intImageIndex).Width + 8
                    .Draw(e.Graphics, intHeaderIconLeft, intHeaderIconTop, .Images.IndexOfKey(strIconName))
                End If
            End With

            mobjBrush.Color = Color.White
            Dim fntHeaderText As New Font("Segoe UI", 10)
            Dim sizeText As SizeF = New SizeF(.MeasureString(strHeaderText, fntHeaderText))
            ' Centres the measured text in a 41-pixel band. A text height of 18.6 gives 22.4,
            ' which Ceiling makes 23; halved that is 11.5, and CInt rounds half to even, giving
            ' 12.
            intHeaderTextTop = CInt(Math.Ceiling(CDbl(41 - sizeText.Height)) / 2.0)

            ' The font is created and disposed on each paint. The layout inside the rectangle
            ' comes from mobjStringFormat_HeaderText.
            .DrawString(strHeaderText, fntHeaderText, mobjBrush, New Rectangle(intHeaderTextLeft, intHeaderTextTop, (intLeftEdge - 4), mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
            fntHeaderText.Dispose()

            'Draw the add button
            If mblnShowAddButton Then
                ' The add button's square is kept in its own field rather than in the hotspot list
                ' and dictionary that the move buttons use.
                mrectAddButtonHotspot = New Rectangle(intButtonHotspotRight, intEmpty, mintHEADER_HEIGHT, mintHEADER_HEIGHT)
                intButtonHotspotRight -= mrectAddButtonHotspot.Width

                ' Highlighting needs a theme; without one, buttons get no background. Pressed wins
                ' over hovered, and only the button named by mstrActiveButton_Name is highlighted.
                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.Transparent
                Else
                    If (mblnButtonHovered = True OrElse mblnMouseDown = True) AndAlso mstrActiveButton_Name = mstrADDBUTTON_NAME Then
                        If mblnMouseDown Then
                            mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorDown
                        Else
                            mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorHovered
                        End If
                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                End If

                ' A transparent result means no fill, so the header colour shows behind the icon.
                If mobjBrush.Color <> Color.Transparent Then
                    .FillRectangle(mobjBrush, mrectAddButtonHotspot)
                End If
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                ' The bitmap copy is used only to read the icon's size for centring and is
                ' disposed afterwards. With a 40-pixel square and a 16-pixel icon, the offset is
                ' (40-16)/2 = 12.
                Dim bmpButton As New Bitmap(mobjMainImageList.Images("ADD_LIGHT"))
                With mobjMainImageList
                    .Draw(e.Graphics, mrectAddButtonHotspot.Left + CInt(CDbl(mintHEADER_HEIGHT - bmpButton.Width) / 2.0), mrectAddButtonHotspot.Top + CInt(CDbl(mintHEADER_HEIGHT - bmpButton.Height) / 2.0), .Images.IndexOfKey("ADD_LIGHT"))
                End With
                .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                intLeftEdge -= mrectAddButtonHotspot.Width
                bmpButton.Dispose()
                bmpButton = Nothing
            End If

            ' The image list must hold keys named "ADD_LIGHT", mstrMOVE_UP and mstrMOVE_DOWN for
            ' these icons. The button name itself is the image key.
            If mblnShowMoveUpButton = True Then
                rectDraw = New Rectangle(intButtonHotspotRight, intEmpty, mintHEADER_HEIGHT, mintHEADER_HEIGHT)
                ' Re-registration happens only when this slot is not already mapped to move-up.
                ' That case occurs when the slot has shifted, for example after the add button is
                ' shown or hidden.
                If Not (mdicButtonNames.ContainsKey(rectDraw) AndAlso mdicButtonNames(rectDraw) = mstrMOVE_UP) Then
                    Dim rectButtonToMove As New Rectangle
                    Dim blnButtonFound As Boolean = False
                    Dim rectCurrentHotspot As Rectangle = New Rectangle
                    Dim intIndex As Integer = intEmpty
                    ' Finds the move-up button's previous square so it can be dropped from both
                    ' collections, leaving a single move-up entry.
                    For Each objKVP As KeyValuePair(Of Rectangle, String) In mdicButtonNames
                        If objKVP.Value = mstrMOVE_UP Then
                            rectButtonToMove = objKVP.Key
                            blnButtonFound = True
                            Exit For
                        End If
                    Next

                    If blnButtonFound = True Then
                        ' Exit For is required because the list is changed inside the loop. The
                        ' dictionary entry goes at the same moment so the two collections stay in
                        ' step.
                        For intIndex = intEmpty To mlstButtonHotSpots.Count - 1
                            rectCurrentHotspot = mlstButtonHotSpots(intIndex)
                            If rectCurrentHotspot = rectButtonToMove Then
                                mlstButtonHotSpots.RemoveAt(intIndex)
                                mdicButtonNames.Remove(rectButtonToMove)
                                Exit For
                            End If
                        Next
                    End If

                    ' Evicts whatever button held this square before. Dictionary.Add throws on a
                    ' duplicate key, so the removal must come first.
                    If mdicButtonNames.ContainsKey(rectDraw) Then
                        mlstButtonHotSpots.Remove(rectDraw)
                        mdicButtonNames.Remove(rectDraw)
                    End If
                    mlstButtonHotSpots.Add(rectDraw)
                    mdicButtonNames.Add(rectDraw, mstrMOVE_UP)
                End If

                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.Transparent
                Else
                    ' Same highlight rules as the add button, keyed on the move-up name.
                    If (mblnButtonHovered = True OrElse mblnMouseDown = True) AndAlso mstrActiveButton_Name = mstrMOVE_UP Then
                        If mblnMouseDown Then
                            mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorDown
                        Else
                            mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorHovered
                        End If
                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                End If

                If mobjBrush.Color <> Color.Transparent Then
                    .FillRectangle(mobjBrush, rectDraw)
                End If
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                Dim bmpButton As New Bitmap(mobjMainImageList.Images(mstrMOVE_UP))
                With mobjMainImageList
                    .Draw(e.Graphics, rectDraw.Left + CInt(CDbl(mintHEADER_HEIGHT - bmpButton.Width) / 2.0), rectDraw.Top + CInt(CDbl(mintHEADER_HEIGHT - bmpButton.Height) / 2.0), .Images.IndexOfKey(mstrMOVE_UP))
                End With
                bmpButton.Dispose()
                .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                ' Moves the next slot and the usable header width one square to the left.
                intButtonHotspotRight -= rectDraw.Width
                intLeftEdge -= rectDraw.Width
            End If

            If mblnShowMoveDownButton = True Then
                rectDraw = New Rectangle(intButtonHotspotRight, intEmpty, mintHEADER_HEIGHT, mintHEADER_HEIGHT)
                ' Registration is skipped whenever the square is already in mlstButtonHotSpots,
                ' whatever name the dictionary holds for it. Otherwise the old move-down square is
                ' removed first, as for move-up.
                If mlstButtonHotSpots.Contains(rectDraw) = False Then
                    Dim rectButtonToMove As New Rectangle
                    Dim blnButtonFound As Boolean = False
                    Dim rectCurrentHotspot As Rectangle = New Rectangle
                    Dim intIndex As Integer = intEmpty
                    For Each objKVP As KeyValuePair(Of Rectangle, String) In mdicButtonNames
                        If objKVP.Value = mstrMOVE_DOWN Then
                            rectButtonToMove = objKVP.Key
                            blnButtonFound = True
                            Exit For
                        End If
                    Next

                    If blnButtonFound = True Then
                        For intIndex = intEmpty To mlstButtonHotSpots.Count - 1
                            rectCurrentHotspot = mlstButtonHotSpots(intIndex)
                            If rectCurrentHotspot = rectButtonToMove Then
                                mlstButtonHotSpots.RemoveAt(intIndex)
                                mdicButtonNames.Remove(rectButtonToMove)
                                Exit For
                            End If
                        Next
                    End If

                    mlstButtonHotSpots.Add(rectDraw)
                    mdicButtonNames.Add(rectDraw, mstrMOVE_DOWN)
                End If

                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.Transparent
                Else
                    ' Same highlight rules again, keyed on the move-down name.
                    If (mblnButtonHovered = True OrElse mblnMouseDown = True) AndAlso mstrActiveButton_Name = mstrMOVE_DOWN Then
                        If mblnMouseDown Then
                            mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorDown
                        Else
                            mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorHovered
                        End If
                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                End If

                If mobjBrush.Color <> Color.Transparent Then
                    .FillRectangle(mobjBrush, rectDraw)
                End If
                .SmoothingMode = Drawing2D.SmoothingMode.HighQuality
                Dim bmpButton As New Bitmap(mobjMainImageList.Images(mstrMOVE_DOWN))
                With mobjMainImageList
                    .Draw(e.Graphics, rectDraw.Left + CInt(CDbl(mintHEADER_HEIGHT - bmpButton.Width) / 2.0), rectDraw.Top + CInt(CDbl(mintHEADER_HEIGHT - bmpButton.Height) / 2.0), .Images.IndexOfKey(mstrMOVE_DOWN))
                End With
                bmpButton.Dispose()
                .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
                intButtonHotspotRight -= rectDraw.Width
                intLeftEdge -= rectDraw.Width
            End If

            ' rectDraw holds the last move button's square, or the zero rectangle set at the top
            ' when neither move button was drawn. That rectangle is added to the list with no name
            ' in the dictionary.
            If mblnAddCustomButton = True AndAlso mlstButtonHotSpots.Contains(rectDraw) = False Then
                mlstButtonHotSpots.Add(rectDraw)
            End If

            ' A disabled, themed control gets a sidebar-coloured overlay at alpha 200. When
            ' DrawHeader is True the overlay starts below the header, so the header stays
            ' readable.
            If Me.Enabled = False AndAlso mobjTheme Is Nothing = False Then
                mobjBrush.Color = Color.FromArgb(200, mobjTheme.SideBarBackcolor)
                If mblnDrawHeader = True Then
                    .FillRectangle(mobjBrush, intEmpty, mintHEADER_HEIGHT, intControlWidth, intControlHeight)
                Else
                    .FillRectangle(mobjBrush, Me.ClientRectangle)
                End If
            End If

            ' The blackout fill needs a theme, but the grid is set to blacked out either way. Only
            ' the BlackedOut property can clear the grid's flag.
            If mblnBlackedOut = True Then
                If mobjTheme Is Nothing = False Then
                    mobjBrush.Color = mobjTheme.BlackoutColor
                    .FillRectangle(mobjBrush, Me.ClientRectangle)
                End If
                With ucGrid1
                    .BlackedOut = True
                End With
            End If
        End With

        On Error Resume Next
        rectDraw = Nothing
        Exit Sub
' Captures the error number and text before logging, then Resume Next continues painting after the
' failed statement.
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub
#End Region

#Region "ProcessCmdKey"
    ''' <summary>
    ''' Returns the base class's result so command keys are processed normally.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        Dim blnFromDesigner As Boolean = False
        On Error GoTo L0
        ' This replaces the GoTo L0 handler set on the line above, so errors here continue
        ' silently instead of reaching L0.
        On Error Resume Next

        If blnFromDesigner Then Return True
        Return MyBase.ProcessCmdKey(msg, keyData)

L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read only by OnPaint. This setter, like several simple ones below, does not invalidate, so a
    ''' change shows at the next repaint.
    ''' </summary>
    Public Property AddCustomButtons As Boolean
        Get
            Return mblnAddCustomButton
        End Get
        Set(value As Boolean)
            mblnAddCustomButton = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the grid in step and repaints immediately. Passing False here is what clears the grid,
    ''' because OnPaint only ever sets it to True.
    ''' </summary>
    Public Property BlackedOut As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set(value As Boolean)
            mblnBlackedOut = value
            ucGrid1.BlackedOut = value
            Me.Invalidate()
        End Set
    End Property

    Public Property CurrentMgrView As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(value As genmMgrView)
            ' An unchanged value returns early and avoids a needless repaint.
            If value = mvenmCurrentView Then Exit Property
            mvenmCurrentView = value
            Me.Invalidate()
        End Set
    End Property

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
    ''' Syncs the diagnostic mode only when the new object's mode differs from the cached one. On an
    ''' error, L1 logs it and then jumps to L0 to leave the setter.
    ''' </summary>
    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            On Error GoTo L1
            mobjDiag = value
            If mobjDiag Is Nothing = False Then
                If mobjDiag.DiagToolsMode <> mvenmDiagnosticToolsMode Then
                    Handled_DiagnosticModeChanged(mobjDiag.DiagToolsMode)
                End If
            End If
L0:
            On Error Resume Next
            Exit Property
L1:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
            GoTo L0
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

    Public Property DiagForm As frmDiag_FoxBotViewer
        Get
            Return mobjLiveDiagForm
        End Get
        Set(value As frmDiag_FoxBotViewer)
            mobjLiveDiagForm = value
        End Set
    End Property

    ''' <summary>
    ''' Returns early on an unchanged value, so mblnExperienceLevelChanged is set and a repaint is
    ''' requested only on a real change.
    ''' </summary>
    Public Property ExperienceLevel As genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(value As genmExperienceLevel)
            On Error GoTo L0
            If mvenmExperienceLevel = value Then Exit Property
            mvenmExperienceLevel = value
            mblnExperienceLevelChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Hands out the embedded grid instance itself, so callers act on the same control this view
    ''' paints around.
    ''' </summary>
    Public ReadOnly Property Grid As ucGrid
        Get
            Return ucGrid1
        End Get
    End Property

    Public Property History As CDataProjectHistory
        Get
            Return mobjDataProjectHistory
        End Get
        Set(value As CDataProjectHistory)
            mobjDataProjectHistory = value
        End Set
    End Property

    Public Property IconIsThemed As Boolean
        Get
            Return mblnIconIsThemed
        End Get
        Set(value As Boolean)
            mblnIconIsThemed = value
        End Set
    End Property

    Public Property LoadingQueueItems As Boolean
        Get
            Return mblnLoadingQueueItems
        End Get
        Set(value As Boolean)
            On Error GoTo L0
            ' The setter does not assign mblnLoadingQueueItems itself. The new value is handed to
            ' HandleLoadingQueueItemsChanged.
            Call HandleLoadingQueueItemsChanged(value)

            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Shares one image list with the grid. OnPaint looks up the header icon and the button icons
    ''' by key in this list.
    ''' </summary>
    Public Property MainImageList As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As ImageList)
            mobjMainImageList = value
            ucGrid1.MainImageList = mobjMainImageList
        End Set
    End Property

    ''' <summary>
    ''' The Session setter also overwrites this field with the session's queue items.
    ''' </summary>
    Public Property QueueItems As CQueueItems
        Get
            Return mobjQueueItems
        End Get
        Set(value As CQueueItems)
            mobjQueueItems = value
        End Set
    End Property

    Public Property QueueItemsLoading As List(Of String)
        Get
            Return mlstQueueItemsLoading
        End Get
        Set(value As List(Of String))
            mlstQueueItemsLoading = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the session's language engine into the grid and its diagnostics, queue items, bots
    ''' and config into fields, then runs SetupGrid once these are filled. Assigning Nothing stores
    ''' Nothing but leaves the copied references in place. mobjDiag is set directly here, so the
    ''' Diag setter's mode sync does not run.
    ''' </summary>
    Public Property Session As CMgrSession
        Get
            Return mobjSession
        End Get
        Set(value As CMgrSession)
            On Error GoTo L0
            mobjSession = value
            If mobjSession Is Nothing = False Then
                With mobjSession
                    ucGrid1.LanguageEngine = .LanguageEngine
                    mobjDiag = .Diag
                    mobjQueueItems = .QueueItems
                    mobjBots = .Bots
                    mobjMgrConfig = .MgrConfig
                End With
                Call SetupGrid()
            End If

            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    Public Property ShowAddButton As Boolean
        Get
            Return mblnShowAddButton
        End Get
        Set(value As Boolean)
            mblnShowAddButton = value
        End Set
    End Property

    ''' <summary>
    ''' Same early-return and change-flag pattern as ExperienceLevel.
    ''' </summary>
    Public Property ShowFutureFeatures As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(value As Boolean)
            On Error GoTo L0
            If mblnShowFutureFeatures = value Then Exit Property
            mblnShowFutureFeatures = value
            mblnFutureFeatureChanged = True
            Me.Invalidate()

            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The theme reaches the grid here, and ApplyTheme then sets the control's colours.
    ''' A Nothing theme is also passed to the grid, and the control falls back to a fixed blue.
    ''' </summary>
    Public WriteOnly Property Theme As CTheme
        Set(value As CTheme)
            On Error GoTo L0
            mobjTheme = value
            With ucGrid1
                .Theme = mobjTheme
            End With

            Call ApplyTheme()

            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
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

#Region "Methods"
    ''' <summary>
    ''' BackColor is the colour OnPaint uses to clear the client area. A themed control takes it
    ''' from PrimaryHeaderForecolor and passes the theme to the grid again.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo L0
        If mobjTheme Is Nothing = False Then
            Me.BackColor = mobjTheme.PrimaryHeaderForecolor
            ucGrid1.Theme = mobjTheme
        Else
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If

        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        ' The error is traced only when tracing is on, but it is printed either way.
        If mobjDiag Is Nothing = False Then
            If mobjDiag.IsTraceOn Then Call mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.recBlue, -1)
        End If

        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Promotes queue items that are retrying or preparing to running, then refreshes the view on
    ''' the control's thread. Unlike the On Error methods, failures here are traced and rethrown to
    ''' the caller, and the exit trace is written in Finally. The thread id is captured at entry so
    ''' trace lines show the calling thread.
    ''' </summary>
    Public Sub FinalizeLoadingQueueItems()
        Dim intManagedThreadId As Integer = Thread.CurrentThread.ManagedThreadId
        Try
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(MethodInfo.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.recBlack, -1)
            End If
            ' If mobjQueueItems is Nothing, the exception goes to the Catch below, where it is
            ' traced and passed on to the caller, and the view is not refreshed.
            For Each objQueueItem As CQueueItem In mobjQueueItems.Values
                If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Updating QueueItem [" & objQueueItem.Nickname & "]", 0, 0, False, FOXEnum.genmTraceLineColor.recBlack, True, False, -1)
                End If

                ' Only these two states are changed; items in any other state keep theirs.
                If objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.recMgrRun_Retrying OrElse _
                    objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.recMgrRun_Preparing Then
                    If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "QueueItem (" & objQueueItem.QueueItemID & ") The QueueItemRunState -> " & objQueueItem.QueueItemRunState.ToString() & " Change to genmMgrQueueItemRunState.Running", 0, 0, True, _
                                              FOXEnum.genmTraceLineColor.recBlue, True, False, intManagedThreadId)
                    End If
                    objQueueItem.QueueItemRunState = genmMgrQueueItemRunState.recRunning
                End If
            Next

            ' When called from a worker thread, Invoke marshals RefreshView onto the UI thread and
            ' blocks until it finishes, so the method returns only after the refresh.
            If Me.InvokeRequired Then
                Dim delegateMethod As Action = Sub()
                                                   Call RefreshView(True)
                                               End Sub

                Me.Invoke(delegateMethod)

            Else
                Call RefreshView(True)
            End If

        Catch ex As Exception
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(MethodInfo.GetCurrentMethod(), "Error = '" & ex.ToString & "'", 0, 0, False, FOXEnum.genmTraceLineColor.recBlack, True, False, -1)
            End If
            ' A bare Throw rethrows the same exception with its original stack trace.
            Throw

        Finally
            If mobjDiag Is Nothing = False AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(MethodInfo.GetCurrentMethod(), 0, FOXEnum.genmTraceLineColor.recBlack, intManagedThreadId)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Picks the cell with the most characters in the given column and returns its pixel width in
    ''' Segoe UI 10. Character count is not pixel width, so "iiii" beats "WWW" even if it renders
    ''' narrower.
    ''' </summary>
    Private Function GetLengthOfLongestColValue(intColumnNumber As Integer) As Integer
        Const strSEGOEUI As String = "Segoe UI"
        Dim intReturn As Integer = Nothing
        Dim strLongest As String = String.Empty
        Dim sizeLongest As Size
        Dim fntCalc As Font = New Font(strSEGOEUI, 10)
        Dim strRowValue As String = String.Empty

        On Error GoTo L0
        ' With no grid or no rows it skips to L1 and returns 0, since Nothing for an Integer is 0,
        ' and the font is still disposed.
        If ucGrid1 Is Nothing OrElse ucGrid1.RowCount = 0 Then GoTo L1

        intReturn = 0
        ' Rows are read 1 through RowCount, so row numbering is 1-based.
        For intRowNum = 1 To ucGrid1.RowCount
            With ucGrid1
                strRowValue = .GetCellText(intRowNum, intColumnNumber)

                ' The strict comparison keeps the first of several values of equal length.
                If strRowValue.Length > strLongest.Length Then
                    strLongest = strRowValue
                End If
            End With
        Next

        sizeLongest = TextRenderer.MeasureText(strLongest, fntCalc)
        intReturn = sizeLongest.Width

' Shared exit that every path reaches, disposing the measuring font before returning.
L1:
        On Error Resume Next
        fntCalc.Dispose()
        fntCalc = Nothing
        Return intReturn
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag Is Nothing = False Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.recBlue, -1)
            End If
        End If

        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        ' Resume Next continues after the failing statement, so the function can still finish and
        ' return through L1.
        Resume Next
    End Function

    ''' <summary>
    ''' Same measurement over the JobName values of the session's jobs. It returns 0 without a
    ''' session or jobs, and also when every name is empty, since an empty string measures 0 wide.
    ''' </summary>
    Private Function GetLengthOfLongestJobName() As Integer
        Const strSEGOEUI As String = "Segoe UI"
        Dim intReturn As Integer = Nothing
        Dim strLongest As String = String.Empty
        Dim sizeLongest As Size
        Dim fntCalc As Font = New Font(strSEGOEUI, 10)

        On Error GoTo L0
        If mobjSession Is Nothing OrElse mobjSession.Jobs Is Nothing Then GoTo L1

        intReturn = 0
        For Each objJob As CJob In mobjSession.Jobs.Values
            If objJob.JobName.Length > strLongest.Length Then
                strLongest = objJob.JobName
            End If
        Next

        sizeLongest = TextRenderer.MeasureText(strLongest, fntCalc)
        intReturn = sizeLongest.Width

L1:
        On Error Resume Next
        fntCalc.Dispose()
        fntCalc = Nothing
        Return intReturn
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag Is Nothing = False Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.recBlue, -1)
            End If
        End If

        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Same measurement over queue item nicknames. It returns 0 when there is no queue item
    ''' collection.
    ''' </summary>
    Private Function GetLengthOfLongestQueueItemName() As Integer
        Const strSEGOEUI As String = "Segoe UI"
        Dim intReturn As Integer = Nothing
        Dim strLongest As String = String.Empty
        Dim sizeLongest As Size
        Dim fntCalc As Font = New Font(strSEGOEUI, 10)
        Dim strQueueItemName As String = String.Empty

        On Error GoTo L0
        If mobjQueueItems Is Nothing Then GoTo L1

        intReturn = 0
        For Each objQI As CQueueItem In mobjQueueItems.Values
            If objQI.Nickname.Length > strLongest.Length Then
                strLongest = objQI.Nickname
            End If
        Next

        sizeLongest = TextRenderer.MeasureText(strLongest, fntCalc)
        intReturn = sizeLongest.Width

L1:
        On Error Resume Next
        fntCalc.Dispose()
        fntCalc = Nothing
        Return intReturn
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag Is Nothing = False Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.recBlue, -1)
            End If
        End If

        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

#End Region

#Region "Handles"
    ''' <summary>
    ''' Ignores repeats of the cached mode and calls made without a diagnostics object. The Diag
    ''' setter compares against the same cached field.
    ''' </summary>
    Private Sub Handled_DiagnosticModeChanged(venmDiagnostMode As genmDiagToolsMode)
        On Error GoTo L0
        If mvenmDiagnosticToolsMode = venmDiagnostMode OrElse mobjDiag Is Nothing Then Exit Sub
        mblnDiagModeChanged = True
        mvenmDiagnosticToolsMode = venmDiagnostMode

        ' IDs are shown in every diagnostic mode except hidden.
        If mvenmDiagnosticToolsMode = genmDiagToolsMode.recHidden Then
            mblnShowId = False
        Else
            mblnShowId = True
        End If

        ' The running view is rebuilt for the new ID setting before the repaint is requested.
        Call UpdateRunningView()
        Me.Invalidate()

        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag Is Nothing = False Then
            If mobjDiag.IsTraceOn Then Call mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.recBlue, -1)
        End If

        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Raises one event carrying the active button's name and the right-click flag, so the same
    ''' event serves whichever header button is active. It does nothing while the control is
    ''' disabled.
    ''' </summary>
    Private Sub HandleAddButton_Clicked()
        On Error GoTo L0
        If Me.Enabled = False Then Exit Sub

        RaiseEvent ButtonClickedClick(Me, mstrActiveButton_Name, mblnRightClick)
        ' Clearing the pressed state before the repaint removes the pressed highlight from the
        ' button.
        mblnMouseDown = False
        Me.Invalidate()

        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Call MyPrintErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc)

        If mobjDiag Is Nothing = False Then
            If mobjDiag.IsTraceOn Then Call mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod(), intErrNum, strErrDesc, 0, FOXEnum.genmTraceLineColor.recBlue, -1)
        End If
        Resume Next
    End Sub

#End Region

End Class
