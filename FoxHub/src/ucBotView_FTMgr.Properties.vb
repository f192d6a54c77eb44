' Implements a custom-painted user control that shows a bot grid under a header strip, with an
' optional queue item panel beside it. The constructor configures the grid, Resize places the grid
' and the panel for the current view mode, and OnPaint draws the header: its icon, its text, the
' hover hotspot, the add button and the overlays. Most properties only store flags and values that
' the next paint reads. Session and Theme also push data into the child controls. OnPaint reads
' mobjBrush, mobjMainImageList and, outside All_Bots mode, mobjSession without checking them for
' Nothing. Each member traps errors with On Error and reports them through MyPrintErr.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports ValleMex
Imports FOXDiag
Imports FOXEnum
Imports FOXHubAlerts
Imports FOXThemes
Imports FOXSession
Imports GalvaTor
Imports FOXWin32
Imports DraroRa
Imports LandeZa

Partial Public Class ucBotView_FTMgr
    Inherits UserControl

    ''' <summary>
    ''' Turns on ResizeRedraw and DoubleBuffered so the hand-drawn header repaints in full on every
    ''' size change without flicker. The grid starts below a strip mintHEADER_HEIGHT tall, and the
    ''' queue item view starts hidden and disabled.
    ''' </summary>
    Public Sub New()
        ' Any failure jumps to L0, which keeps the error number and text in locals and resumes at
        ' the statement after the one that failed, so construction carries on. Unlike the handlers
        ' further down, this one reports nothing.
        On Error GoTo L0
        InitializeComponent()
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True
        With UcGrid1
            .BorderThickness = 0
            .HeaderHeight = mintHEADER_HEIGHT
            .RowPadding = 5
            .MultiSelect = True
            .ShowNotes = True
            .EnableIcons(True, True)
            .VerticalScrollbarOrientation = ccScrollbar.menmScrollbarMode.Auto
            .GridMode = ucGrid.menmGridMode.Bots
        End With
        With ucQueueItemView1
            .Enabled = False
            .Visible = False
            .Font = New Font("Segoe UI", 10)
        End With
        ' LineLimit lays out only whole lines inside the rectangle, and EllipsisCharacter trims
        ' header text that overflows. OnPaint reuses this one format for every header string, and
        ' Dispose releases it.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter
        ' Maps header hotspot rectangles to button names. OnPaint keys entries by rectangle value,
        ' so equal rectangles share one entry.
        mdicButtonNames = New Dictionary(Of Rectangle, String)
        On Error Resume Next
        ' Exit Sub keeps normal flow from falling into the L0 block below.
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Resume Next
    End Sub

    ''' <summary>
    ''' Lays out the child controls for the current mode. In All_Bots, and in any mode not listed,
    ''' the grid fills the client area under the header: with a 600 by 400 client area and a
    ''' 40-pixel header, the grid gets 0, 40, 600, 360.
    ''' </summary>
    Private Sub ucBotView_FTMgr_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo L0
        Select Case mvenmBotViewMode
            Case menmBotViewMode.All_Bots
                With UcGrid1
                    .SetBounds(0, mintHEADER_HEIGHT, Me.ClientSize.Width, Me.ClientSize.Height - mintHEADER_HEIGHT)
                End With
            ' QueueItem_Bots uses a fixed 82-pixel top offset. The queue item view takes its
            ' StandardWidth on the left and the grid takes the rest: with a 900-wide client and a
            ' 250-wide view, the grid sits at left 250 and is 650 wide.
            Case menmBotViewMode.QueueItem_Bots
                With ucQueueItemView1
                    .SetBounds(0, 82, .StandardWidth, Me.ClientSize.Height - 82)
                End With
                With UcGrid1
                    ' Reads the width the view was just given, so the view has to be sized before
                    ' the grid.
                    .SetBounds(ucQueueItemView1.Width, 82, Me.ClientSize.Width - ucQueueItemView1.Width, Me.ClientSize.Height - 82)
                End With
            ' Other modes hide and disable the queue item view, because the grid then spans the
            ' full width from the left edge.
            Case Else
                With ucQueueItemView1
                    .Visible = False
                    .Enabled = False
                End With
                With UcGrid1
                    .SetBounds(0, mintHEADER_HEIGHT, Me.ClientSize.Width, Me.ClientSize.Height - mintHEADER_HEIGHT)
                End With
        End Select
        ' The header's text boxes and the add button position depend on the client width, so the
        ' whole control is repainted.
        Me.Invalidate()
        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub ucBotView_FTMgr_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error GoTo L0
        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        ' When tracing is on, the error is also written to the diagnostics trace in red before
        ' MyPrintErr reports it.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Releases the brush first and then drops the references to session-supplied objects without
    ''' disposing them. It stops the scan thread and aborts the reset worker before it disposes the
    ''' bots waiting to be reset, so no worker is left running when those bots are disposed.
    ''' Designer components are disposed only when disposing is True, and MyBase.Dispose runs last.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' A failing step is reported and skipped, so one failed release does not stop the steps
        ' after it.
        On Error GoTo L0
        If mobjBrush IsNot Nothing Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If
        ' Assigning Nothing to a Rectangle resets it to an all-zero rectangle.
        mrectAddButtonHotspot = Nothing
        mobjMainImageList = Nothing
        mobjTheme = Nothing
        mobjSession = Nothing
        mobjMgrConfig = Nothing
        mobjBots = Nothing
        mobjQueueItems = Nothing
        mobjServiceClient = Nothing
        mobjMgrConfig = Nothing
        mobjBots = Nothing
        mobjQueueItems = Nothing
        If mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.StopScan()
        End If
        mobjScanBotsThread = Nothing
        mobjServiceClient = Nothing
        If mobjResetBotThread IsNot Nothing Then
            ' The reset worker is aborted before the list of bots it works on is disposed below.
            mobjResetBotThread.Abort()
            mobjResetBotThread = Nothing
        End If
        If mlstBotsToReset IsNot Nothing Then
            If mlstBotsToReset.Count > 0 Then
                ' Each bot still queued for a reset is disposed, and then the list is cleared and
                ' dropped.
                For Each objBot As CBot In mlstBotsToReset
                    objBot.Dispose()
                    objBot = Nothing
                Next
            End If
            mlstBotsToReset.Clear()
            mlstBotsToReset = Nothing
        End If
        If mobjScanBotsThread IsNot Nothing Then
            mobjScanBotsThread.StopScan()
            mobjScanBotsThread = Nothing
        End If
        If mlstbuttonHotSpots IsNot Nothing Then
            mlstbuttonHotSpots.Clear()
            mlstbuttonHotSpots = Nothing
        End If
        If mdicButtonNames IsNot Nothing Then
            mdicButtonNames.Clear()
            mdicButtonNames = Nothing
        End If
        If mobjStringFormat_HeaderText IsNot Nothing Then
            mobjStringFormat_HeaderText.Dispose()
            mobjStringFormat_HeaderText = Nothing
        End If
        mobjQueueItem = Nothing
        mdicUserDefinedPorts = Nothing
        mobjDiag = Nothing
        ' Designer-created components are disposed only on an explicit Dispose call, following the
        ' standard dispose pattern.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Paints the whole header by hand and draws nothing unless mblnRedraw is True. It fills the
    ''' background and a header strip mintHEADER_HEIGHT tall. In All_Bots it draws the bot icon and
    ''' title; in other modes it draws a run-view hotspot, a right arrow and the queue item text.
    ''' QueueItem_Bots adds a second band below the header. Last come the optional add button and
    ''' the disabled and blackout overlays.
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        Dim intWidth As Integer = 0
        Dim intHeight As Integer = 0
        Dim intMouseX As Integer = 0
        Dim intMouseY As Integer = 0
        Dim rectCustomButton As Rectangle = Nothing
        Dim strIconKey As String = String.Empty
        Dim strHeaderText As String = String.Empty
        ' Text boxes start as wide as the client area. The non-All_Bots branch narrows the width
        ' to the space right of the arrow icon.
        Dim intTextWidth As Integer = Me.ClientSize.Width
        Dim intIconLeft As Integer = 0
        Dim intIconTop As Integer = 0
        Dim intTextLeft As Integer = 0
        Dim intTextTop As Integer = 0

        On Error GoTo L0
        ' The fonts are created on every paint and disposed after the Resume Next below, so a
        ' handled error still reaches their disposal.
        Dim objFont10 As New Font("Segoe UI", 10)
        Dim objFont11 As New Font("Segoe UI", 11)
        ' When mblnRedraw is False the base OnPaint is skipped as well, so Paint event handlers do
        ' not run either.
        If mblnRedraw = False Then
        Else
            MyBase.OnPaint(e)
            With Me.ClientRectangle
                intWidth = .Width
                intHeight = .Height
            End With
            ' The mouse position is read in client coordinates at paint time to decide the hover
            ' highlight, so a hover only shows after something invalidates the control.
            With Me.PointToClient(MousePosition)
                intMouseX = .X
                intMouseY = .Y
            End With

            ' Uses the custom icon key only when UseCustomIcon is on and the key is not blank, and
            ' otherwise uses mstrDEFAULTBOTICON.
            If mblnUseCustomIcon AndAlso Not String.IsNullOrWhiteSpace(mstrCustomHeaderIcon) Then
                strIconKey = mstrCustomHeaderIcon
            Else
                strIconKey = mstrDEFAULTBOTICON
            End If

            ' Text precedence: the session's localized header wins unless UseCustomMessage is on.
            ' Next comes a non-blank custom text, and last the literal Bot. While a session is set
            ' and UseCustomMessage is off, CustomText is ignored.
            If mobjSession IsNot Nothing AndAlso Not mblnUseCustomMessage Then
                strHeaderText = mobjSession.Lang("UC_BOTVIEW_HEADER_TEXT", genmLanguage.English)
            ElseIf Not String.IsNullOrWhiteSpace(mstrCustomHeaderText) Then
                strHeaderText = mstrCustomHeaderText
            Else
                strHeaderText = "Bot"
            End If

            With e.Graphics
                ' The background is filled with BackColor, which ApplyTheme sets. The strip then
                ' takes the theme's secondary header color, or a fixed blue when no theme is set.
                .SmoothingMode = SmoothingMode.HighSpeed
                mobjBrush.Color = Me.BackColor
                .FillRectangle(mobjBrush, Me.ClientRectangle)

                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.FromArgb(54, 169, 224)
                Else
                    mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
                End If
                .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)

                intTextLeft = mintHEADERICONLEFT

                ' The icon is centred vertically with Floor: a 24-pixel icon in a 40-pixel header
                ' gets top 8. The text then starts 8 pixels right of the icon. If the key is
                ' missing from the image list, no icon is drawn and the text starts at
                ' mintHEADERICONLEFT.
                If mvenmBotViewMode = menmBotViewMode.All_Bots Then
                    With mobjMainImageList
                        If .Images.IndexOfKey(strIconKey) >= 0 Then
                            Dim intImageIndex As Integer = .Images.IndexOfKey(strIconKey)
                            intIconTop = CInt(Math.Floor((mintHEADER_HEIGHT - .Images(intImageIndex).Height) / 2))
                            intIconLeft = mintHEADERICONLEFT
                            intTextLeft = intTextLeft + .Images(intImageIndex).Width + 8
                            .Draw(e.Graphics, intIconLeft, intIconTop, .Images.IndexOfKey(strIconKey))
                        End If
                    End With
                Else
                    ' Outside All_Bots, the left part of the header is a hotspot covering the run
                    ' icon, the run-view text and 16 pixels of padding. With mintHEADERICONLEFT at
                    ' 10, a 24-pixel icon and text 90 wide, the hotspot is 140 pixels wide.
                    Dim objRunTextSize As New SizeF(.MeasureString(mobjSession.Lang("UC_RUNNINGVIEW_HEADER_TEXT", genmLanguage.English), objFont10))
                    Dim intRunIconWidth As Integer = 0
                    Dim intHotSpotWidth As Integer = 0
                    Dim intRunIconIndex As Integer
                    If mobjMainImageList.Images.IndexOfKey(mstrRUN_ICON) >= 0 Then
                        intRunIconIndex = mobjMainImageList.Images.IndexOfKey(mstrRUN_ICON)
                        intRunIconWidth = mobjMainImageList.Images(intRunIconIndex).Width
                    End If
                    intHotSpotWidth = mintHEADERICONLEFT + intRunIconWidth + CInt(objRunTextSize.Width) + 16
                    mrectHoverHotSpot = New Rectangle(New Point(0, 0), New Size(intHotSpotWidth, mintHEADER_HEIGHT))
                    ' The hotspot list and the name map only gain entries. A hotspot of a new
                    ' size, for example after the text changes width, is added next to the earlier
                    ' ones under the name mstrRETURNTORUVIEW.
                    If Not mlstbuttonHotSpots.Contains(mrectHoverHotSpot) Then
                        mlstbuttonHotSpots.Add(mrectHoverHotSpot)
                    End If
                    If Not mdicButtonNames.ContainsKey(mrectHoverHotSpot) Then
                        mdicButtonNames.Add(mrectHoverHotSpot, mstrRETURNTORUVIEW)
                    End If
                    ' On hover the brush takes the theme's highlight color, or a fixed magenta
                    ' without a theme; otherwise it is transparent.
                    If mrectHoverHotSpot.Contains(intMouseX, intMouseY) Then
                        If mobjTheme Is Nothing Then
                            mobjBrush.Color = Color.FromArgb(192, 0, 192)
                        Else
                            mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor
                        End If
                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                    .FillRectangle(mobjBrush, mrectActiveButton_HotSpot)
                    With mobjMainImageList
                        If .Images.IndexOfKey(mstrRUN_ICON) >= 0 Then
                            strIconKey = mstrRUN_ICON
                            Dim intImageIndex As Integer = .Images.IndexOfKey(strIconKey)
                            intIconTop = CInt(Math.Floor((mintHEADER_HEIGHT - .Images(intImageIndex).Height) / 2))
                            intIconLeft = mintHEADERICONLEFT
                            intTextLeft = intTextLeft + .Images(intImageIndex).Width + 8
                            .Draw(e.Graphics, intIconLeft, intIconTop, .Images.IndexOfKey(strIconKey))
                        End If
                    End With
                End If

                If mvenmBotViewMode = menmBotViewMode.All_Bots Then
                    mobjBrush.Color = Color.White
                    Dim objTextSize As New SizeF(.MeasureString(strHeaderText, objFont10))
                    ' Ceiling applies before the halving: with a 40-pixel header and an 18.6-pixel
                    ' text height, Ceiling(21.4) is 22, and half of that gives a top of 11.
                    intTextTop = CInt(Math.Ceiling(mintHEADER_HEIGHT - objTextSize.Height) / 2)
                    .DrawString(strHeaderText, objFont10, mobjBrush, New Rectangle(intTextLeft, intTextTop, intTextWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
                Else
                    mobjBrush.Color = Color.White
                    strHeaderText = mobjSession.Lang("UC_RUNNINGVIEW_HEADER_TEXT", genmLanguage.English)
                    Dim objTextSize As New SizeF(.MeasureString(strHeaderText, objFont10))
                    intTextTop = CInt(Math.Ceiling(mintHEADER_HEIGHT - objTextSize.Height) / 2)
                    .DrawString(strHeaderText, objFont10, mobjBrush, New Rectangle(intTextLeft, intTextTop, intTextWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
                    ' The arrow sits 16 pixels right of the run-view text. The queue item text
                    ' starts 16 pixels right of the arrow and takes the remaining width: in a
                    ' 600-wide client with the arrow at 160 and 16 pixels wide, the text starts at
                    ' 192 and its box is 404 wide after the 4-pixel margin.
                    intIconLeft = intTextLeft + CInt(objTextSize.Width) + 8 + 8
                    With mobjMainImageList
                        strIconKey = "NAVARROWRIGHT_LIGHT"
                        Dim intImageIndex As Integer = .Images.IndexOfKey(strIconKey)
                        intIconTop = CInt(Math.Floor((mintHEADER_HEIGHT - .Images(intImageIndex).Height) / 2))
                        .Draw(e.Graphics, intIconLeft, intIconTop, .Images.IndexOfKey(strIconKey))
                        intTextLeft = intIconLeft + .Images(intImageIndex).Width + 8 + 8
                    End With
                    mobjBrush.Color = Color.White
                    objTextSize = New SizeF(.MeasureString(mstrQueueItemHeaderText, objFont10))
                    intTextTop = CInt(Math.Ceiling(mintHEADER_HEIGHT - objTextSize.Height) / 2)
                    intTextWidth = intWidth - intTextLeft
                    .DrawString(mstrQueueItemHeaderText, objFont10, mobjBrush, New Rectangle(intTextLeft, intTextTop, intTextWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
                End If

                ' In QueueItem_Bots a second band, directly under the header and of the same
                ' height, takes the theme's AboutBoxSecondaryForecolor or light blue.
                If mvenmBotViewMode = menmBotViewMode.QueueItem_Bots Then
                    If mobjTheme Is Nothing Then
                        mobjBrush.Color = Color.FromArgb(173, 216, 230)
                    Else
                        mobjBrush.Color = mobjTheme.AboutBoxSecondaryForecolor
                    End If
                    .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, Me.ClientSize.Width, mintHEADER_HEIGHT)
                End If

                If mvenmBotViewMode = menmBotViewMode.QueueItem_Bots Then
                    mobjBrush.Color = Color.Black
                    Dim objQueueTextSize As New SizeF(.MeasureString(mstrQueueItemHeaderText, objFont11))
                    ' Centres the black 11-point queue item text with the same formula, shifted
                    ' down by one header height into the second band.
                    intTextTop = CInt(Math.Ceiling(mintHEADER_HEIGHT - objQueueTextSize.Height) / 2) + mintHEADER_HEIGHT
                    intTextLeft = mintHEADERICONLEFT
                    intTextWidth = Me.ClientSize.Width
                    .DrawString(mstrQueueItemHeaderText, objFont11, mobjBrush, New Rectangle(intTextLeft, intTextTop, intTextWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
                End If

                ' The add button is a square, mintHEADER_HEIGHT on each side, at the right end of
                ' the header. It is filled only when a theme is set and mblnAddButtonHovered is
                ' True. The ADD_LIGHT icon is centred with Ceiling: a 16-pixel icon in a 40-pixel
                ' square sits 12 pixels in from the left and the top.
                If mblnShowAddButton Then
                    mrectAddButtonHotspot = New Rectangle(Me.ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)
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
                    .SmoothingMode = SmoothingMode.HighQuality
                    ' A Bitmap copy is taken only to read the icon's size, and it is disposed
                    ' straight after drawing.
                    Dim bmpAddIcon As New Bitmap(mobjMainImageList.Images("ADD_LIGHT"))
                    With mobjMainImageList
                        .Draw(e.Graphics, mrectAddButtonHotspot.Left + CInt(Math.Ceiling((mintHEADER_HEIGHT - bmpAddIcon.Width) / 2)), mrectAddButtonHotspot.Top + CInt(Math.Ceiling((mintHEADER_HEIGHT - bmpAddIcon.Height) / 2)), .Images.IndexOfKey("ADD_LIGHT"))
                    End With
                    .SmoothingMode = SmoothingMode.HighSpeed
                    intTextWidth = intTextWidth - mrectAddButtonHotspot.Width
                    bmpAddIcon.Dispose()
                    bmpAddIcon = Nothing
                End If

                If mblnAddCustomButton AndAlso Not mlstbuttonHotSpots.Contains(rectCustomButton) Then
                    mlstbuttonHotSpots.Add(rectCustomButton)
                End If

                ' A disabled control gets a SideBarBackcolor wash. It covers only the area below
                ' the header when mblnDrawHeader is set, and otherwise the whole client area.
                If Not Me.Enabled Then
                    mobjBrush.Color = Color.FromArgb(mintCOLUMN_WIDTH_BOT, mobjTheme.SideBarBackcolor)
                    If mblnDrawHeader Then
                        .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, intWidth, intHeight)
                    Else
                        .FillRectangle(mobjBrush, Me.ClientRectangle)
                    End If
                End If

                ' Blackout covers everything with black at alpha 128, or with the theme's
                ' BlackoutColor, and also sets the grid's BlackedOut flag.
                If mblnBlackedOut Then
                    mobjBrush.Color = If(mobjTheme Is Nothing, Color.FromArgb(128, Color.Black), mobjTheme.BlackoutColor)
                    .FillRectangle(mobjBrush, Me.ClientRectangle)
                    With UcGrid1
                        .BlackedOut = True
                    End With
                End If
            End With
        End If
        ' Resume Next from here on means a failure while disposing the fonts is ignored and cannot
        ' jump back to L0.
        On Error Resume Next
        rectCustomButton = Nothing
        objFont10.Dispose()
        objFont11.Dispose()
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    'This is on the partial class for the usercontrol because .net 4.7 and winForms
    'does not trigger the Key Down event on the parent form, but goes directly to handling the
    'control buttons on the sub control such as ucBotView_FTMgr or ucRunner_FTMgr.
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim booResult As Boolean = False

        On Error GoTo L0
        On Error Resume Next
        ' When booResult is True the key is reported as handled. Otherwise it goes to the base
        ' ProcessCmdKey, whose result says whether standard routing consumed the key.
        If booResult Then
            ProcessCmdKey = True
            Exit Function
        End If

        ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)
        Exit Function

L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

    Public Property AddCustomButtons As Boolean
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
            ' Only stores the flag; this setter does not invalidate, so the change shows at the
            ' next paint.
            mblnBlackedOut = value
        End Set
    End Property

    Public Property BotView_Mode As menmBotViewMode
        Get
            Return mvenmBotViewMode
        End Get
        Set(value As menmBotViewMode)
            On Error GoTo L0
            ' Setting the current mode again does nothing. A different mode is passed to
            ' SwitchView, and this setter does not store it.
            If mvenmBotViewMode = value Then
            Else
                SwitchView(value)
            End If
            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
            End If
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    Public Property CurrentMgrView As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(value As genmMgrView)
            ' Repaints only when the view actually changes.
            If value <> mvenmCurrentView Then
                mvenmCurrentView = value
                Me.Invalidate()
            End If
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

    Public Property CustomIcon As String
        Get
            Return mstrCustomHeaderIcon
        End Get
        Set(value As String)
            mstrCustomHeaderIcon = value
        End Set
    End Property

    Public Property Diag As CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As CDiag)
            On Error GoTo L1
            mobjDiag = value
            ' A non-null diag whose DiagToolsMode differs from the stored mode is passed to
            ' Handled_DiagnosticModeChanged, which brings the control in line.
            If mobjDiag IsNot Nothing Then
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
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            ' Unlike the other handlers, this one reports and then jumps to the exit, so the
            ' setter stops instead of resuming.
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

    Public Property ExperienceLevel As genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(value As genmExperienceLevel)
            On Error GoTo L0
            ' On a real change it stores the level, sets mblnExperienceLevelChanged and repaints.
            ' An equal value changes nothing.
            If mvenmExperienceLevel = value Then
            Else
                mvenmExperienceLevel = value
                mblnExperienceLevelChanged = True
                Me.Invalidate()
            End If
            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    Public ReadOnly Property Grid As ucGrid
        Get
            ' Returns the inner grid itself, so callers configure it directly.
            Return UcGrid1
        End Get
    End Property

    Public Property InvalidUsersForBot As List(Of Integer)
        Get
            Return mlstInvalidUsersForBots
        End Get
        Set(value As List(Of Integer))
            mlstInvalidUsersForBots = value
        End Set
    End Property

    Public Property Ports As Dictionary(Of String, Dictionary(Of Integer, Integer))
        Get
            Return mdicUserDefinedPorts
        End Get
        Set(value As Dictionary(Of String, Dictionary(Of Integer, Integer)))
            ' Replaced again whenever Session is set, because that setter copies Bots.Ports into
            ' this field.
            mdicUserDefinedPorts = value
        End Set
    End Property

    Public Property QueueItems As CQueueItems
        Get
            Return mobjQueueItems
        End Get
        Set(value As CQueueItems)
            mobjQueueItems = value
        End Set
    End Property

    Public Property QueueItemID As Integer
        Get
            Return mintQueueItemID
        End Get
        Set(value As Integer)
            mintQueueItemID = value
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

    Public Property MainImageList As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As ImageList)
            ' The grid shares the same ImageList, and OnPaint looks icons up in it by key.
            mobjMainImageList = value
            UcGrid1.MainImageList = mobjMainImageList
        End Set
    End Property

    Public Property ScanBotsThread As CScanBotsThread
        Get
            Return mobjScanBotsThread
        End Get
        Set(value As CScanBotsThread)
            mobjScanBotsThread = value
        End Set
    End Property

    Public Property Session As CMgrSession
        Get
            Return mobjSession
        End Get
        Set(value As CMgrSession)
            On Error GoTo L0
            ' A non-null session supplies the diag, config, bots, queue items, service client and
            ' ports. The grid gets its language engine and the queue item view gets the session,
            ' and SetupGrid runs only after all of these are in place. Setting Nothing clears only
            ' mobjSession.
            mobjSession = value
            If mobjSession IsNot Nothing Then
                With mobjSession
                    UcGrid1.LanguageEngine = .LanguageEngine
                    ' Replaces mobjDiag directly, without the diagnostic-mode check the Diag
                    ' setter makes, so the order in which Diag and Session are set matters.
                    mobjDiag = .Diag
                    mobjMgrConfig = .MgrConfig
                    mobjBots = .Bots
                    mobjQueueItems = .QueueItems
                    mobjServiceClient = .ServiceClient
                    mdicUserDefinedPorts = mobjBots.Ports
                End With
                With ucQueueItemView1
                    .Session = mobjSession
                End With
                SetupGrid()
            End If
            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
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

    Public Property ShowFutureFeatures As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(value As Boolean)
            On Error GoTo L0
            ' Repaints and sets mblnFutureFeatureChanged only when the value really changes.
            If mblnShowFutureFeatures = value Then
            Else
                mblnShowFutureFeatures = value
                mblnFutureFeatureChanged = True
                Me.Invalidate()
            End If
            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    Public Property ShowQueueItem As Boolean
        Get
            Return mblnShowQueueItem
        End Get
        Set(value As Boolean)
            mblnShowQueueItem = value
        End Set
    End Property

    Public WriteOnly Property Theme As CTheme
        Set(value As CTheme)
            ' Write-only. The grid receives the same theme before ApplyTheme recolors the control.
            ' Nothing is allowed and falls back to fixed colors.
            On Error GoTo L0
            mobjTheme = value
            With UcGrid1
                .Theme = mobjTheme
            End With
            ApplyTheme()
            On Error Resume Next
            Exit Property
L0:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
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

    ''' <summary>
    ''' Sets BackColor to the theme's PrimaryHeaderForecolor, or to a fixed blue without a theme.
    ''' OnPaint fills the background with BackColor, so the change appears there.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo L0
        If mobjTheme IsNot Nothing Then
            Me.BackColor = mobjTheme.PrimaryHeaderForecolor
        Else
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If
        On Error Resume Next
        Exit Sub
L0:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub
End Class
