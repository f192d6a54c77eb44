' Shows one queue item as a fixed-width panel: an info button on top, then painted label and value
' rows with a progress bar in one of them, and lets the user start, stop, pause or resume the item
' from the button. The Session setter supplies the language engine, theme, diagnostics and image
' list, and the caller assigns the item through QueueItem. RefreshQueueItem copies the item's
' values into cached strings, sets the progress bar and the button's look for the run state, then
' ApplyTheme invalidates so OnPaint draws the rows from those strings. A click on the button is
' routed by run state to the DoCmd routines; pause and stop run on background workers that call
' the session's queue items thread and have the UI thread set the final button look. Each routine
' logs failures through MyPrintErr, and through the diagnostics trace when it is on, then carries
' on with the next statement.
Imports FoxHub
Imports FOXDiag
Imports FOXDiag.modDiag
Imports DraroRa
Imports FOXEnum
Imports FOXThemes
Imports FOXSession
Imports FOXLanguage
Imports ValleMex
Imports System.Threading
Imports System.Security.Cryptography
Imports FOXEncrypt
Imports System.Math

Namespace Global.JalvaBex
''' <summary>
''' ccInfoButton1, ccProgressBar1 and ccScrollbar1 are created by InitializeComponent. The labelled
''' rows are not controls; OnPaint draws them every time, so the control has no per-row state beyond
''' the cached strings.
''' </summary>
Public Class ucQueueItemView
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Supplies the language, theme, diagnostics, queue items and image list in the Session setter.
  ''' OnPaint and GetDuration call its Lang method for every label, and RefreshQueueItem and the
  ''' DoCmd routines do nothing unless it is set.
  ''' </summary>
  Private mobjSession As CMgrSession
  Private mobjMainImageList As ImageList = Nothing

  ''' <summary>
  ''' Declared WithEvents, so assigning a theme subscribes mobjTheme_ThemeChanged to it. Assigning
  ''' another object moves the subscription to the new one, and the control recolours itself
  ''' whenever the current theme raises ThemeChanged.
  ''' </summary>
  Private WithEvents mobjTheme As CTheme = Nothing
  Private mobjLanguage As CLanguage

  Private mobjQueueItem As CQueueItem
  Private WithEvents mobjQueueItems As CQueueItems

  ''' <summary>
  ''' One brush serves every fill and every string in OnPaint. Its Color is reassigned before each
  ''' kind of drawing, so the order of those assignments decides which colour each row, the divider
  ''' and the overlays get.
  ''' </summary>
  Private mobjBrush As SolidBrush = New SolidBrush(Color.White)
  Private mobjTextFont As Font = Nothing
  ''' <summary>
  ''' Holds the most recent stop worker and pause worker. A new request aborts and drops the
  ''' previous thread of the same kind before it creates another, so the control keeps at most one
  ''' of each.
  ''' </summary>
  Private mobjStopQueueItemsThread As Thread = Nothing
  Private mobjPauseQueueItemsThread As Thread = Nothing
  ''' <summary>
  ''' Built in the constructor with LineLimit and ellipsis trimming. It is used both to measure
  ''' labels and to draw values inside layout rectangles, so a value wider than its box ends in an
  ''' ellipsis instead of running past the right edge.
  ''' </summary>
  Private mobjStringFormat As StringFormat = Nothing

  Private mlstButtonNames As List(Of String) = New List(Of String)
  Private mlstbuttonHotSpots As List(Of Rectangle) = New List(Of Rectangle)
  Private mstrActiveButton_Name As String = String.Empty
  Private mrectActiveButton_HotSpot As Rectangle = Nothing

  ''' <summary>
  ''' Reset at the start of each paint and incremented before each row. Every row's Y is derived
  ''' from it, so adding a row shifts every later row down by mintROW_SPACING.
  ''' </summary>
  Private mintRowsOfText As Integer = 0
  ''' <summary>
  ''' OnPaint draws nothing, not even the background, while this is False. It starts True.
  ''' </summary>
  Private mblnRedraw As Boolean = True
  Private mblnBlackedOut As Boolean = False
  Private mblnDrawHeader As Boolean = False
  Private mintButtonCount As Integer = 0
  Private mblnShowFutureFeatures As Boolean = False

  Private mvenmExperienceLevel As genmExperienceLevel = genmExperienceLevel.UNKNOWN
  Private mvenmDiagnosticToolsMode As genmDiagToolsMode = genmDiagToolsMode.Normal
  'Used to track when a change to the diagnosting mode so re-drawing can occur
  Private mblnDiagModeChanged As Boolean = False
  'Used to track when new or upcoming features are unhidden.
  Private mblnFutureFeatureChanged As Boolean = False
  'Used to track of the experience level changed so the form can be re-drawn if the experience level allows for additional features to be shown.
  Private mblnExperienceLevelChanged As Boolean = False

  ''' <summary>
  ''' Display strings cached by RefreshQueueItem. OnPaint draws from these and from the session's
  ''' labels and never reads mobjQueueItem, so a change on the item appears only after the next
  ''' refresh.
  ''' </summary>
  Private mstrQueueItemID As String = String.Empty
  Private mstrProgress As String = String.Empty
  Private mstrMarkedRecs As String = String.Empty
  Private mstrUnMarkedRecs As String = String.Empty
  Private mstrTotalRecs As String = String.Empty
  Private mstrSourceTypeIcon As String = String.Empty
  Private mstrSourceTypeValue As String = String.Empty
  Private mstrAssignedBots As String = String.Empty
  Private mstrIssues As String = String.Empty
  Private mstrEstimate As String = String.Empty
  Private mvenmJobType As genmMgrJobType = Nothing
  Private mstrJobType As String = String.Empty
  ''' <summary>
  ''' Run state captured at the last refresh. It chooses the progress bar's colour mode and the
  ''' button's look in RefreshQueueItem.
  ''' </summary>
  Private mvenmQueueItemRunState As genmMgrQueueItemRunState = Nothing
  Private mstrStarted As String = String.Empty
  Private mstrQueued As String = String.Empty
  Private mstrDuration As String = String.Empty
  ''' <summary>
  ''' Set by Handled_DiagnosticModeChanged: True for any diagnostic mode other than Normal. When
  ''' True, OnPaint draws the ID row first and every later row moves down one spacing.
  ''' </summary>
  Private mblnShowId As Boolean = False

  '*******************************************************************************
  '*******************************************************************************
  Public Property BlackedOut() As Boolean
    Get
      Return mblnBlackedOut
    End Get
    Set(ByVal value As Boolean)
      ' Only stores the flag. The blackout overlay appears at the next paint, so a caller that
      ' needs it at once must also invalidate the control.
      mblnBlackedOut = value
    End Set
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Public ReadOnly Property ButtonCount() As Integer
    Get
      Return mintButtonCount
    End Get
  End Property

  Public ReadOnly Property ButtonHeight() As Integer
    Get
      Return mintBUTTON_HEIGHT
    End Get
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Public Property Diag() As CDiag
    Get
      Return mobjDiag
    End Get
    Set(ByVal value As CDiag)
      ' Errors here go to L1, are logged, and resume at L0, which leaves the setter. The other
      ' setters resume at the next statement instead, so a failure here skips the remaining steps.
      On Error GoTo L1
      mobjDiag = value

      If Not mobjDiag Is Nothing Then
        ' Compared with the mode this control has cached, so the ID row and the relayout happen
        ' only on a real change. Handled_DiagnosticModeChanged makes the same check again before
        ' it acts.
        If mobjDiag.DiagToolsMode <> mvenmDiagnosticToolsMode Then
          Handled_DiagnosticModeChanged(mobjDiag.DiagToolsMode)
        End If
      End If

L0:
      On Error Resume Next
      Exit Property
L1:
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume L0
    End Set
  End Property
  ''' <summary>
  ''' Declared WithEvents, so DiagToolsModeChanged from the assigned object reaches
  ''' mobjDiag_DiagToolsModeChanged. The Session setter assigns this field directly and so does not
  ''' run the mode comparison that the Diag setter makes.
  ''' </summary>
  Private WithEvents mobjDiag As CDiag = Nothing


  Public Property DrawHeader() As Boolean
    Get
      Return mblnDrawHeader
    End Get
    Set(ByVal blnDrawHeader As Boolean)
      ' Read only by the disabled overlay in OnPaint. When it is True, the top mintHEADER_HEIGHT
      ' pixels (30) stay uncovered.
      mblnDrawHeader = blnDrawHeader
    End Set
  End Property

  Public Property ExperienceLevel() As FOXEnum.genmExperienceLevel
    Get
      Return mvenmExperienceLevel
    End Get
    Set(ByVal value As FOXEnum.genmExperienceLevel)
      On Error GoTo L0
      ' Only a level different from the stored one calls ExperienceLevelChanged, which stores it,
      ' lays the control out again and reapplies the theme. Setting the same value does nothing.
      If mvenmExperienceLevel <> value Then
        ExperienceLevelChanged(value)
      End If
      On Error Resume Next
      Exit Property
L0:
      ' On Error Resume Next before the exit keeps late errors out of L0. L0 logs through
      ' MyPrintErr, and Resume Next continues after the failing statement, so a failed step is
      ' skipped rather than thrown to the caller.
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
    End Set
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Public Property Language() As CLanguage
    Get
      Return mobjLanguage
    End Get
    Set(ByVal value As CLanguage)
      On Error GoTo L0
      mobjLanguage = value
      ' ApplyLang only retitles the info button with the running label. The label for the actual
      ' state is set again by RefreshQueueItem and by the DoCmd routines.
      Call ApplyLang()
      On Error Resume Next
      Exit Property
L0:
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
    End Set
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Public Property MainImageList() As ImageList
    Get
      Return mobjMainImageList
    End Get
    Set(ByVal value As ImageList)
      On Error GoTo L0
      ' A Nothing value is ignored, so the previous list stays in place here and on ccInfoButton1.
      ' OnPaint looks up the source icons in this list.
      If Not value Is Nothing Then
        mobjMainImageList = value

        With Me.ccInfoButton1
          .MainImageList = mobjMainImageList
        End With
      End If

      On Error Resume Next
      Exit Property
L0:
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
    End Set
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Public Property QueueItem() As CQueueItem
    Get
      Return mobjQueueItem
    End Get
    Set(ByVal value As CQueueItem)
      ' Only stores the reference. Nothing is recalculated or redrawn until RefreshQueueItem runs,
      ' either called directly or reached through a resize.
      mobjQueueItem = value
    End Set
  End Property

  Public Property Session() As CMgrSession
    Get
      Return mobjSession
    End Get
    Set(ByVal value As CMgrSession)
      On Error GoTo L0
      mobjSession = value

      ' Assigning Nothing leaves every dependent reference as it was. Otherwise the five
      ' references are copied from the session before the child controls are configured.
      If Not mobjSession Is Nothing Then
        With mobjSession
          mobjLanguage = .LanguageEngine
          mobjDiag = .Diag
          mobjQueueItems = .QueueItems
          mobjTheme = .Theme
          mobjMainImageList = .MainImageList
        End With

        ' The theme and image list must reach the child controls before ApplyTheme colours them
        ' and invalidates. ApplyLang then relies on mobjLanguage, which was taken from the session
        ' just above.
        With Me.ccInfoButton1
          .Theme = mobjTheme
          .MainImageList = mobjMainImageList
        End With

        With Me.ccProgressBar1
          .Theme = mobjTheme
        End With

        Call ApplyTheme()
        Call ApplyLang()
      End If

      On Error Resume Next
      Exit Property
L0:
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
    End Set
  End Property

  Public Property ShowFutureFeatures() As Boolean
    Get
      Return mblnShowFutureFeatures
    End Get
    Set(ByVal value As Boolean)
      On Error GoTo L0
      'Nothing has changed
      If mblnShowFutureFeatures <> value Then
        mblnShowFutureFeatures = value
        ' The flag is raised, and the layout and theme are redone, only when the value actually
        ' changes.
        mblnFutureFeatureChanged = True
        ' Nothing is passed for sender and event args because the resize handler reads only the
        ' client rectangle. The call also refreshes the queue item and, through ApplyTheme,
        ' invalidates.
        Call ucQueueItemView_Resize(Nothing, Nothing)
        Call ApplyTheme()
      End If

      On Error Resume Next
      Exit Property
L0:
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
    End Set
  End Property

  Public ReadOnly Property StandardWidth() As Integer
    Get
      Return mintSTANDARD_WIDTH
    End Get
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Public WriteOnly Property Theme() As CTheme
    Set(ByVal value As CTheme)
      On Error GoTo L0
      ' The theme is pushed to both child controls before ApplyTheme, so their colours and the
      ' painted rows change in the same pass.
      mobjTheme = value

      With Me.ccInfoButton1
        .Theme = mobjTheme
      End With

      With Me.ccProgressBar1
        .Theme = mobjTheme
      End With

      Call ApplyTheme()

      On Error Resume Next
      Exit Property
L0:
      Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
    End Set
  End Property

  '*******************************************************************************
  '*******************************************************************************
  Private Const mintSTANDARD_WIDTH As Integer = 255
  ''' <summary>
  ''' Pixel constants. mintHEADER_HEIGHT, mintROW_SPACING and mintTEXTINDENT drive the painted rows,
  ''' mintSTANDARD_WIDTH sets the initial width and is exposed by StandardWidth, and
  ''' mintBUTTON_HEIGHT is what ButtonHeight returns.
  ''' </summary>
  Private Const mintHEADER_HEIGHT As Integer = 30
  Private Const mintSCROLLBAR_THICKNESS As Integer = 18
  Private Const mintBUTTON_WIDTH As Integer = 125
  Private Const mintBUTTON_HEIGHT As Integer = 41
  Private Const mintBUTTON_SPACING As Integer = 5
  ''' <summary>
  ''' Distance between successive row lines. The text top of row n is the button's Bottom + n × 35 −
  ''' the measured text height.
  ''' </summary>
  Private Const mintROW_SPACING As Integer = 35
  Private Const mintLINESPACE_HEIGHT As Integer = 2
  Private Const mintITEM_TOPPAD As Integer = 5
  ''' <summary>
  ''' Left edge of every label. Values start 8 + 64 further right, at x = 95.
  ''' </summary>
  Private Const mintTEXTINDENT As Integer = 23
  Private Const mintLABELVALUEMINSPACING As Integer = 8

  '*******************************************************************************
  '*******************************************************************************
  Public Sub New()
    On Error GoTo L0

    ' This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    ' ResizeRedraw repaints the whole control on every size change. DoubleBuffered keeps the
    ' clear-and-redraw of all rows on each paint from flickering.
    Me.ResizeRedraw = True
    Me.DoubleBuffered = True
    Me.Width = mintSTANDARD_WIDTH

    'Setup the main info button
    With Me.ccInfoButton1
      .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Lower_Center
      .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
      ' Starting look before any state is known: a plain button with the stop icon to the right of
      ' the text. RefreshQueueItem replaces it with the look for the item's run state.
      .IconKey = "RUNBAR_STOP"
      .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.RightOfText
    End With

    'Setup the progress bar
    With Me.ccProgressBar1
      .Value = 0
      ' mobjTheme is still Nothing at this point. The real theme reaches the bar later through the
      ' Session or Theme setters.
      .Theme = mobjTheme
      .DisplayTextStyle = ValleMex.ccProgressBar.genmDisplayTextStyle.PercentComplete
      .DisplayTextLocation = ValleMex.ccProgressBar.genmDisplayTextLocation.Below
      .TabStop = False
    End With

    With Me.ccScrollbar1
      ' The scrollbar is hidden and disabled here, and nothing in this class shows it again.
      .Visible = False
      .Enabled = False
    End With

    ' One font for every label and value. Labels are measured with it at a maximum width of 64,
    ' which lets the values start at one fixed column.
    mobjTextFont = New Font("Segoe UI", 9)
    mobjStringFormat = New StringFormat(StringFormatFlags.LineLimit)
    mobjStringFormat.Trimming = StringTrimming.EllipsisCharacter

    On Error Resume Next
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Private Sub ucQueueItemView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
    Dim lngTotalWidth As Integer = 0
    Dim lngTotalHeight As Integer = 0
    Dim rectBounds As New Rectangle
    Dim lngPad As Integer = 0
    Dim lngAvailableWidth As Integer = 0
    Dim lngY As Integer = 0

    On Error GoTo L0
    With Me.ClientRectangle
      lngTotalWidth = .Width
      lngTotalHeight = .Height
    End With
    lngAvailableWidth = Floor((lngTotalWidth * 0.43))

    lngY = lngY + 15

    lngPad = 14
    ' At the standard width of 255 the button bounds are (14, 15, 224, 37): 255 − 28 − 3 = 224
    ' wide. Its Bottom is therefore 52, which OnPaint uses as the base Y of the rows.
    rectBounds = New Rectangle(lngPad, lngY, lngTotalWidth - (2 * lngPad) - 3, 37)
    Me.ccInfoButton1.SetBounds(rectBounds.X, rectBounds.Y, rectBounds.Width, rectBounds.Height)

    On Error Resume Next
    rectBounds = New Rectangle()
    ' RefreshQueueItem reloads the item and, through ApplyTheme, invalidates. So every path that
    ' calls this handler (theme, diagnostic mode, experience level, future features) ends in a
    ' repaint with current values.
    Call Me.RefreshQueueItem()
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Private Sub ucQueueItemView_Load(sender As Object, e As EventArgs) Handles Me.Load
    On Error GoTo L0
    On Error Resume Next
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '***************************************************************************
  '* Purpose: Handle the mouse down event on the buttons and either start, 
  '*          stop, pause, or resume the live QueueItem based on it's current state. 
  '***************************************************************************
  Private Sub ccInfoButton1_MouseDownEvent(sender As Object, e As EventArgs) Handles ccInfoButton1.MouseDownEvent
    On Error GoTo L1

    ' Does nothing when no item is assigned. The action depends on the item's own run state at the
    ' moment of the click, not on what the button currently shows.
    If Not mobjQueueItem Is Nothing Then
      Select Case mobjQueueItem.QueueItemRunState
        Case genmMgrQueueItemRunState.Running
          ' Solo jobs get a yes/no prompt whose default button is No, so pressing Enter leaves the
          ' job running. Only Yes goes on to the pause path.
          If mobjQueueItem.JobType = genmMgrJobType.Solo Then
            If MsgBox("Are you sure you want to interrupt and stop this Solo job?", vbCritical + vbYesNo + vbDefaultButton2, "Warning") = vbYes Then
              Call Me.DoCmd_PauseQueueItem()
            End If
          Else
            If MsgBox("You can stop the job immediately or after the currently running records are complete. Do you want to stop immediately?", vbCritical + vbYesNo + vbDefaultButton2, "Warning") <> vbYes Then
              Call Me.DoCmd_StopQueueItem()
            Else
              Call DoCmd_PauseQueueItem()
            End If
          End If
        ' Pausing, Stopping and Finished have empty cases, and states without a case, such as
        ' Starting, Queued or Aborted, fall through. In all of these a click does nothing.
        Case genmMgrQueueItemRunState.Pausing
        Case genmMgrQueueItemRunState.Paused
          ' A paused item is resumed. A stopped item goes through DoCmd_StartQueueItem, which
          ' calls InitializeRunningQueueItem on it before asking the queue items thread to run it.
          Call DoCmd_ResumeQueueItem()
        Case genmMgrQueueItemRunState.Stopped
          Call DoCmd_StartQueueItem()
        Case genmMgrQueueItemRunState.Stopping
        Case genmMgrQueueItemRunState.Finished
      End Select
    End If

    On Error Resume Next
    Exit Sub
L1:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
    Dim lngWidth As Integer = 0
    Dim lngHeight As Integer = 0
    Dim lngMouseX As Integer = 0
    Dim lngMouseY As Integer = 0

    Dim strStatusProgress As String = String.Empty
    Dim lngRowTextY As Integer = 0
    Dim lngHeaderHeight As Integer = 0
    Dim strButtonText As String = String.Empty
    Dim lngButtonWidth As Integer = 0
    Dim lngButtonHeight As Integer = 0
    Dim sizButtonWidth As System.Drawing.SizeF = Nothing
    Dim sizButtonHeight As System.Drawing.SizeF = Nothing
    Dim sizTextSize As System.Drawing.SizeF = Nothing
    Dim lngButtonLeft As Integer = 0
    Dim lngButtonTop As Integer = 0
    Dim lngButtonRight As Integer = 0
    Dim lngButtonBottom As Integer = 0
    Dim rectBounds As New Rectangle
    Dim sizActual As New Size
    Dim sizeOfText As SizeF = Nothing
    Dim vintToggle As Integer = 0
    Dim lngActiveCenterY As Long = 0
    Dim sizIconSize As System.Drawing.SizeF = Nothing
    Dim intIconTop As Integer = 0
    Dim rectLabelBounds As New RectangleF()
    Dim strValueString As String = String.Empty

    On Error GoTo L0
    If mblnRedraw Then
      MyBase.OnPaint(e)

      rectBounds = Me.ClientRectangle
      lngWidth = rectBounds.Width
      lngHeight = rectBounds.Height
      With Me.PointToClient(MousePosition)
        lngMouseX = .X
        lngMouseY = .Y
      End With

      With Me.ccInfoButton1
        ' Rows are laid out below the info button, whose Bottom (52 at the standard width, see the
        ' resize handler) is the base Y for every row.
        lngHeaderHeight = .Bottom
      End With

      If Not mobjTheme Is Nothing Then
        If mobjTheme.IsThemeDark = True Then
        End If
      End If

      ' Restarts the row numbering at the top of each paint.
      mintRowsOfText = 0

      mobjBrush.Color = mobjTheme.LabelForecolor
      With e.Graphics
        .SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        ' Setting BackColor and clearing with the same theme colour keeps the control's background
        ' and the painted surface the same.
        Me.BackColor = mobjTheme.TextboxBackcolor_Enabled
        .Clear(mobjTheme.TextboxBackcolor_Enabled)

        mobjBrush.Color = mobjTheme.GridColHeaderDividerColor
        'Use the divider cololor of the datagrid headers.
        .FillRectangle(mobjBrush, Me.ClientSize.Width - 2, 0, 2, Me.ClientSize.Height)
        mobjBrush.Color = mobjTheme.TextboxForecolor_Enabled

        'ID:
        If mblnShowId = True Then
          mintRowsOfText += 1
          ' Only in a diagnostic mode other than Normal. The row then takes position 1 and pushes
          ' Type and every later row down by 35.
          strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_ID     ", genmLanguage.English) & ":"
          sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
          ' Places the text so its bottom sits on the row line. With a header of 52 and a measured
          ' height of 16, row 1 is drawn at y = 71 and row 2 at y = 106.
          lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
          .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
          ' Values start at a fixed column: indent 23 + label width 64 + gap 8 = 95.
          .DrawString(mstrQueueItemID, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT + 8 + 64, lngRowTextY))
        End If

        mintRowsOfText += 1
        'Type:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_TYPE", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        .DrawString(mstrJobType, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT + 8 + 64, lngRowTextY))

        mintRowsOfText += 1
        'Source:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_SOURCE", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        'Source icon, type and optional value.
        If String.IsNullOrWhiteSpace(mstrSourceTypeIcon) = False Then
          With Me.mobjMainImageList
            ' The icon key gets "_LIGHT" on a dark theme and "_DARK" otherwise, so the image list
            ' needs both variants. A missing key gives index −1 and falls back to drawing the
            ' value text alone.
            vintToggle = .Images.IndexOfKey(mstrSourceTypeIcon & IIf(mobjTheme.IsThemeDark, "_LIGHT", "_DARK").ToString())
            If vintToggle >= 0 Then
              intIconTop = 0
              sizIconSize = .Images.Item(vintToggle).Size
              ' The icon is moved by half the height difference between icon and measured text,
              ' floored. For example, a 20-pixel icon beside 16-pixel text is drawn at rowY + 2,
              ' and a 12-pixel icon at rowY − 2.
              If sizIconSize.Height > sizeOfText.Height Then
                intIconTop = lngRowTextY + CInt(Floor((sizIconSize.Height - sizeOfText.Height) / 2))
              Else
                intIconTop = lngRowTextY - CInt(Floor((sizeOfText.Height - sizIconSize.Height) / 2))
              End If
              .Draw(e.Graphics, mintTEXTINDENT + 8 + 64, intIconTop, vintToggle)
              ' The value follows the icon after an 8-pixel gap and is trimmed to a box one text
              ' line high. At width 255 with a 16-pixel icon it starts at x = 119 and is 136 wide.
              rectLabelBounds.Location = New System.Drawing.PointF(mintTEXTINDENT + 8 + 64 + sizIconSize.Width + 8, lngRowTextY)
              rectLabelBounds.Size = New SizeF(lngWidth - (mintTEXTINDENT + 8 + 64) - sizIconSize.Width - 8, sizeOfText.Height)
              e.Graphics.DrawString(mstrSourceTypeValue, mobjTextFont, mobjBrush, rectLabelBounds, mobjStringFormat)
            Else
              e.Graphics.DrawString(mstrSourceTypeValue, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT + 8 + 64, lngRowTextY))
            End If
          End With
        Else
          ' With no icon key the value is drawn from a point at the value column, with no layout
          ' box, so it is not trimmed.
          .DrawString(mstrSourceTypeValue, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT + 8 + 64, lngRowTextY))
        End If

        mintRowsOfText += 1
        'Bots:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_BOTS", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        .DrawString(mstrAssignedBots, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT + 8 + 64, lngRowTextY))

        mintRowsOfText += 1
        'Progress:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_PROGRESS", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        With Me.ccProgressBar1
          ' The progress bar control is moved into this row on every paint, so its Y follows the
          ' ID row when that row is shown. At width 255 it is 255 − 95 − 6 = 154 wide and 15 high.
          .SetBounds(mintTEXTINDENT + 8 + 64, lngRowTextY, lngWidth - (mintTEXTINDENT + 8 + 64) - 6, 15)
        End With

        mintRowsOfText += 1
        'Estimate:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_ESTIMATE", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        ' Estimate, Duration, Started and Queued values are drawn in a box one text line high that
        ' ends 8 pixels short of the right edge (152 wide at width 255), so long text ends in an
        ' ellipsis.
        rectLabelBounds.Location = New System.Drawing.PointF(mintTEXTINDENT + 8 + 64, lngRowTextY)
        rectLabelBounds.Size = New SizeF(lngWidth - (mintTEXTINDENT + 8 + 64) - 8, sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        .DrawString(mstrEstimate, mobjTextFont, mobjBrush, rectLabelBounds, mobjStringFormat)

        mintRowsOfText += 1
        'Duration:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_DURATION", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        rectLabelBounds.Location = New System.Drawing.PointF(mintTEXTINDENT + 8 + 64, lngRowTextY)
        rectLabelBounds.Size = New SizeF(lngWidth - (mintTEXTINDENT + 8 + 64) - 8, sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY), mobjStringFormat)
        .DrawString(mstrDuration, mobjTextFont, mobjBrush, rectLabelBounds, mobjStringFormat)

        mintRowsOfText += 1
        'Started:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_STARTED", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        rectLabelBounds.Location = New System.Drawing.PointF(mintTEXTINDENT + 8 + 64, lngRowTextY)
        rectLabelBounds.Size = New SizeF(lngWidth - (mintTEXTINDENT + 8 + 64) - 8, sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        .DrawString(mstrStarted, mobjTextFont, mobjBrush, rectLabelBounds, mobjStringFormat)

        mintRowsOfText += 1
        'Queued:
        strValueString = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_QUEUED", genmLanguage.English) & ":"
        sizeOfText = .MeasureString(strValueString, mobjTextFont, 64, mobjStringFormat)
        lngRowTextY = lngHeaderHeight + (mintRowsOfText * mintROW_SPACING) - CInt(sizeOfText.Height)
        rectLabelBounds.Location = New System.Drawing.PointF(mintTEXTINDENT + 8 + 64, lngRowTextY)
        rectLabelBounds.Size = New SizeF(lngWidth - (mintTEXTINDENT + 8 + 64) - 8, sizeOfText.Height)
        .DrawString(strValueString, mobjTextFont, mobjBrush, New PointF(mintTEXTINDENT, lngRowTextY))
        .DrawString(mstrQueued, mobjTextFont, mobjBrush, rectLabelBounds, mobjStringFormat)

        ' A disabled control gets an overlay in the sidebar colour at alpha 200 of 255. With
        ' mblnDrawHeader the top 30 pixels stay uncovered.
        If Me.Enabled = False Then
          mobjBrush.Color = Color.FromArgb(200, mobjTheme.SideBarBackcolor)
          If mblnDrawHeader Then
            .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, lngWidth, lngHeight)
          Else
            .FillRectangle(mobjBrush, Me.ClientRectangle)
          End If
        End If

        ' Painted last, so the blackout covers the disabled overlay as well as the whole client
        ' area.
        If mblnBlackedOut Then
          mobjBrush.Color = mobjTheme.BlackoutColor
          .FillRectangle(mobjBrush, Me.ClientRectangle)
        End If

      End With
    End If

    On Error Resume Next
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '*******************************************************************************
  '* Purpose: 
  '*******************************************************************************
  Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
    Dim lngKeyPressed As Long = 0
    Dim blnSuppressKey As Boolean = False

    On Error GoTo L0

    'Intercept the special navigation sequences and mark them to be handled by the container
    Select Case keyData
      Case Keys.Tab
        ' Returning True below ends processing of the key here, so neither the base class nor the
        ' child controls act on Tab.
        blnSuppressKey = True
      ' Escape and the exact Ctrl+Shift+Alt+D combination match cases with no body, so they, like
      ' every other key, go to the base class unchanged. Only an exact keyData match counts;
      ' Shift+Tab is a different value and is not suppressed.
      Case Keys.Escape
      Case Keys.Control Or Keys.Shift Or Keys.Alt Or Keys.D
    End Select

    On Error Resume Next
    'Suppress the key before the child control gets it, the navigation will be handled in the forms keydown event.
    If blnSuppressKey = True Then
      ProcessCmdKey = True
    Else
      ProcessCmdKey = MyBase.ProcessCmdKey(msg, keyData)
    End If
    Exit Function
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Function

  '*******************************************************************************
  '*******************************************************************************
  Private Sub ApplyLang()
    On Error GoTo L0
    If Not mobjLanguage Is Nothing Then
      With Me.ccInfoButton1
        ' Always the running label, whatever the item's state. RefreshQueueItem and the DoCmd
        ' routines set it again to match the state.
        .Text = mobjLanguage.Lang("GRID_INFOBUTTON_RUNNING", genmLanguage.English)
      End With
    End If

    On Error Resume Next
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Private Sub ApplyTheme()
    On Error GoTo L0
    If Not mobjTheme Is Nothing Then
      'Theme the VC Progress Bar
      With Me.ccProgressBar1
        ' Only the child controls are coloured here. The painted rows read their colours from the
        ' theme directly in OnPaint.
        .BackColor = mobjTheme.TextboxBackcolor_Enabled
        .DisplayTextForecolor = mobjTheme.TextboxForecolor_Enabled
      End With

      With Me.ccInfoButton1
        .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
      End With
    End If

    On Error Resume Next
    ' Runs even when no theme is set or an error occurred, so every caller of ApplyTheme ends with
    ' a repaint.
    Call Me.Invalidate()
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '*******************************************************************************
  '* Purpose: Set the QueueItemRunState to Pausing and start the thread that will
  '*          in turn set the QueueItemRunState to Paused.
  '*******************************************************************************
  Public Sub DoCmd_PauseQueueItem()
    Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
    Dim CurCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
    On Error GoTo L0
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If

    If Not mobjSession Is Nothing AndAlso Not mobjQueueItem Is Nothing Then
      ' The wait cursor lasts only while the worker is set up and started. The earlier cursor
      ' comes back right after Start, before the pause itself completes.
      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

      With Me.ccInfoButton1
        ' Interim pausing look: filled, no icon, secondary colours. ThreadWorker_PauseQueueItems
        ' replaces it with the paused look when its pause call returns.
        .Text = mobjLanguage.Lang("GRID_INFOBUTTON_PAUSING", genmLanguage.English)
        .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
        .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
        .IconKey = ""
        .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
        .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Secondary
      End With

      With Me.ccProgressBar1
        .ColorMode = ValleMex.ccProgressBar.genmColorMode.Secondary
      End With

      If Not mobjPauseQueueItemsThread Is Nothing Then
        ' An earlier pause worker that is still referenced is aborted and dropped before a new one
        ' is created.
        mobjPauseQueueItemsThread.Abort()
        mobjPauseQueueItemsThread = Nothing
      End If

      'Start a new thread 
      mobjPauseQueueItemsThread = New System.Threading.Thread(AddressOf Me.ThreadWorker_PauseQueueItems)

      'Name and start the thread
      mobjPauseQueueItemsThread.Name = "mobjPauseQueueItemsThread"
      ' A background thread does not keep the process alive at exit. The apartment state has to be
      ' set before Start, which is why it comes here.
      mobjPauseQueueItemsThread.IsBackground = True
      mobjPauseQueueItemsThread.SetApartmentState(ApartmentState.STA)

      ' A newly created thread is Unstarted, so this test passes and Start runs each time this
      ' point is reached.
      If mobjPauseQueueItemsThread.ThreadState <> System.Threading.ThreadState.Running Then
        mobjPauseQueueItemsThread.Start()
      End If
    End If

    On Error Resume Next
    System.Windows.Forms.Cursor.Current = CurCursor
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '***************************************************************************
  '* Purpose: Handle the resume from pause button click.
  '***************************************************************************
  Public Sub DoCmd_ResumeQueueItem()
    Dim CurCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
    On Error GoTo L0
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If

    'Suppress exit error if mobjSession or mobjQueueItem are invalid
    If Not mobjSession Is Nothing AndAlso Not mobjQueueItem Is Nothing Then
      With Me.ccInfoButton1
        ' Interim starting look. It is overwritten by the running look at the end of this same
        ' call.
        .Text = mobjLanguage.Lang("GRID_INFOBUTTON_STARTING", genmLanguage.English)
        .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
        .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
        .IconKey = ""
        .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
        .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
      End With

      With Me.ccProgressBar1
        .ColorMode = ValleMex.ccProgressBar.genmColorMode.Primary
      End With

      'Queue the Thread that will actually start the QueueItem
      mobjSession.QueueItemsThread.ResumeQueueItemThread(mobjQueueItem.QueueItemID)
    End If

    On Error Resume Next
    ' Runs after the If whether or not a resume was requested, so the button ends in the running
    ' look with the stop icon even when the session or item is Nothing.
    With Me.ccInfoButton1
      .Text = mobjLanguage.Lang("GRID_INFOBUTTON_RUNNING", genmLanguage.English)
      .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
      .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
      .IconKey = "RUNBAR_STOP"
      .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
      .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
    End With
    System.Windows.Forms.Cursor.Current = CurCursor
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Resume Next
  End Sub

  '***************************************************************************
  '* Purpose: Set the QueueItem to it's Starting state and queue the start of
  '*          the queue item to run in the QueueItemThread.
  '***************************************************************************
  Public Sub DoCmd_StartQueueItem()
    On Error GoTo L0
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If

    'Suppress exit error if mobjSession or mobjQueueItem are invalid
    If Not mobjSession Is Nothing AndAlso Not mobjQueueItem Is Nothing Then
      With Me.ccInfoButton1
        .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
        .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
        .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
        .Text = mobjLanguage.Lang("GRID_INFOBUTTON_STARTING", genmLanguage.English)
      End With

      With Me.ccProgressBar1
        .ColorMode = ValleMex.ccProgressBar.genmColorMode.Primary
      End With

      ' The running item is initialised before the queue items thread is asked to run it. The
      ' request is the same ResumeQueueItemThread call that the resume path uses.
      Call mobjQueueItem.InitializeRunningQueueItem(True, 0)

      'Queue the Thread that will actually start the QueueItem
      mobjSession.QueueItemsThread.ResumeQueueItemThread(mobjQueueItem.QueueItemID)
    End If

    On Error Resume Next
    ' As in the resume path, the running look is applied after the request whether or not the If
    ' ran.
    With Me.ccInfoButton1
      .Text = mobjLanguage.Lang("GRID_INFOBUTTON_RUNNING", genmLanguage.English)
      .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
      .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
      .IconKey = "RUNBAR_STOP"
      .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
      .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
    End With

    ' Start is the only DoCmd routine that traces its exit. Pause, Resume and Stop trace only
    ' entry and errors.
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '***************************************************************************
  '* Purpose: Set the QueueItem to the Stopping state and spin up a thread to
  '*          stop it in an orderly manner.
  '***************************************************************************
  Public Sub DoCmd_StopQueueItem()
    Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
    Dim CurCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
    On Error GoTo L0
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If

    'Suppress exit error if mobjSession or mobjQueueItem are invalid
    If Not mobjSession Is Nothing AndAlso Not mobjQueueItem Is Nothing Then
      ' Same sequence as DoCmd_PauseQueueItem: wait cursor, interim filled look with secondary
      ' colours, then a fresh worker thread.
      System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

      With Me.ccInfoButton1
        .Text = mobjLanguage.Lang("GRID_INFOBUTTON_PAUSING", genmLanguage.English)
        .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
        .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
        .IconKey = ""
        .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
        .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Secondary
      End With

      With Me.ccProgressBar1
        .ColorMode = ValleMex.ccProgressBar.genmColorMode.Secondary
      End With

      If Not mobjStopQueueItemsThread Is Nothing Then
        ' An earlier stop worker that is still referenced is aborted and dropped before a new one
        ' is created.
        mobjStopQueueItemsThread.Abort()
        mobjStopQueueItemsThread = Nothing
      End If

      'Start a new thread 
      mobjStopQueueItemsThread = New System.Threading.Thread(AddressOf Me.ThreadWorker_StopQueueItems)

      'Name and start the thread
      mobjStopQueueItemsThread.Name = "mobjStopQueueItemsThread"
      ' Background and STA, set before Start, exactly as for the pause worker.
      mobjStopQueueItemsThread.IsBackground = True
      mobjStopQueueItemsThread.SetApartmentState(ApartmentState.STA)

      If mobjStopQueueItemsThread.ThreadState <> System.Threading.ThreadState.Running Then
        mobjStopQueueItemsThread.Start()
      End If
    End If

    On Error Resume Next
    ' The cursor is restored as soon as the worker is started, not when the stop completes.
    System.Windows.Forms.Cursor.Current = CurCursor
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  Private Sub mobjDiag_DiagToolsModeChanged(venmDiagToolsMode As FOXEnum.genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged
    On Error GoTo L0
    On Error Resume Next
    ' Forwards to Handled_DiagnosticModeChanged, which ignores the event unless the mode differs
    ' from the cached one.
    Call Me.Handled_DiagnosticModeChanged(venmDiagToolsMode)
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Private Function ExperienceLevelAllowed(ByVal venmExperienceLevel As genmExperienceLevel) As Boolean
    Dim blnIsAllowed As Boolean = False
    On Error GoTo L0
    ExperienceLevelAllowed = False
    Select Case venmExperienceLevel
      ' A1 features are allowed at every level.
      Case genmExperienceLevel.ExpLev_A1_Initiate
        blnIsAllowed = True
      Case genmExperienceLevel.ExpLev_A2_HighPotential
        ' A2 features are allowed for any stored level except A1, so UNKNOWN passes as well.
        If mvenmExperienceLevel <> genmExperienceLevel.ExpLev_A1_Initiate Then
          blnIsAllowed = True
        End If
      Case genmExperienceLevel.ExpLev_A3_FoxMaster
        ' A3 features are allowed only when the stored level is A3.
        If mvenmExperienceLevel = genmExperienceLevel.ExpLev_A3_FoxMaster Then
          blnIsAllowed = True
        End If
      ' Any other requested level, UNKNOWN included, returns False and is written to the trace and
      ' to MyPrintMsg.
      Case Else
        If Not mobjDiag Is Nothing Then
          If mobjDiag.IsTraceOn = True Then
            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Unexpected Scenarion venmExperienceLevel -> " & venmExperienceLevel.ToString(), 0, 0, False, genmTraceLineColor.Black, True, False, -1)
          End If
        End If
        Call MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unexpected Scenarion venmExperienceLevel -> " & venmExperienceLevel.ToString())
    End Select
    ExperienceLevelAllowed = blnIsAllowed
    On Error Resume Next
    Exit Function
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Function
  '*******************************************************************************
  '*******************************************************************************
  Private Function GetDuration() As String
    Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
    Dim datNow As Date = Date.Now
    Dim datDiff As System.TimeSpan = Nothing
    Dim datStart As Date = Date.MinValue
    Dim strTime As String = String.Empty
    Dim strDay As String = String.Empty
    Dim strDays As String = String.Empty
    Dim strHour As String = String.Empty
    Dim strHours As String = String.Empty
    Dim strMin As String = String.Empty
    Dim strMins As String = String.Empty
    Dim strSec As String = String.Empty
    Dim strSecs As String = String.Empty

    ' GetDuration is called only from RefreshQueueItem, after that routine has checked
    ' mobjSession, so the session is used here without another check.
    On Error GoTo L0
    GetDuration = ""

    ' An unparseable start string returns an empty duration and only writes a trace line. That
    ' includes the empty string held before the first refresh.
    If Date.TryParse(mstrStarted, datStart) = False Then
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The start time failed to be converted to a date time.", 0, 0, False, genmTraceLineColor.Black, True, False, -1)
        End If
      End If
    Else
      ' Measured against the Date.Now taken when the function starts, so the value is only as
      ' current as the latest refresh. A start time in the future gives negative parts, which fail
      ' every > 0 test below and produce an empty string.
      datDiff = datNow.Subtract(datStart)

      ' Each unit label falls back to short English text when the session has no language engine.
      If mobjSession.LanguageEngine Is Nothing Then
        strDay = "d"
      Else
        strDay = mobjSession.Lang("GENERAL_TIME_D", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strDays = "ds"
      Else
        strDays = mobjSession.Lang("GENERAL_TIME_DS", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strHour = "hr"
      Else
        strHour = mobjSession.Lang("GENERAL_TIME_HR", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strHours = "hrs"
      Else
        strHours = mobjSession.Lang("GENERAL_TIME_HRS", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strMin = "min"
      Else
        strMin = mobjSession.Lang("GENERAL_TIME_MIN", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strMins = "mins"
      Else
        strMins = mobjSession.Lang("GENERAL_TIME_MINS", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strSec = "Sec"
      Else
        strSec = mobjSession.Lang("GENERAL_TIME_SEC", genmLanguage.English)
      End If

      If mobjSession.LanguageEngine Is Nothing Then
        strSecs = "Secs"
      Else
        strSecs = mobjSession.Lang("GENERAL_TIME_SECS", genmLanguage.English)
      End If

      ' Days counts whole days, while Hours, Minutes and Seconds are the remainders (0–23, 0–59,
      ' 0–59). A part is omitted when it is zero, and the singular label is used when it is
      ' exactly 1. With the fallback labels, 1 day 2 h 0 min 5 s gives "1 d: 2 hrs: 5 Secs".
      strTime = IIf(datDiff.Days > 0, CStr(datDiff.Days) & " " & CStr(IIf(datDiff.Days > 1, strDays & ":", strDay & ":")), "")
      If datDiff.Hours > 0 Then strTime = strTime & " "
      strTime = strTime & CStr(IIf(datDiff.Hours > 0, CStr(datDiff.Hours) & " " & CStr(IIf(datDiff.Hours > 1, strHours & ":", strHour & ":")), ""))
      If datDiff.Minutes > 0 Then strTime = strTime & " "
      strTime = strTime & CStr(IIf(datDiff.Minutes > 0, CStr(datDiff.Minutes) & " " & CStr(IIf(datDiff.Minutes > 1, strMins & ":", strMin & ":")), ""))
      If datDiff.Seconds > 0 Then strTime = strTime & " "
      strTime = strTime & CStr(IIf(datDiff.Seconds > 0, CStr(datDiff.Seconds) & " " & CStr(IIf(datDiff.Seconds > 1, strSecs, strSec)), ""))

      GetDuration = strTime
    End If

    On Error Resume Next
    Exit Function
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Function

  '*******************************************************************************
  '* Parameter
  '*   venmDiagnostMode -- [I] The current diagnostic mode. When the mode is not
  '*                           Normal the queue item's ID is shown.
  '*******************************************************************************
  Private Sub Handled_DiagnosticModeChanged(ByVal venmDiagnostMode As genmDiagToolsMode)
    On Error GoTo L0
    'Ignore the event
    If mvenmDiagnosticToolsMode <> venmDiagnostMode AndAlso Not mobjDiag Is Nothing Then
      ' The cached mode is updated here, so later events with the same mode are ignored. Nothing
      ' happens while mobjDiag is Nothing.
      mblnDiagModeChanged = True
      mvenmDiagnosticToolsMode = venmDiagnostMode

      If Not mvenmDiagnosticToolsMode = genmDiagToolsMode.Normal Then
        mblnShowId = True
      Else
        mblnShowId = False
      End If

      ' The relayout leads to a refresh and an invalidate, so the ID row appears or disappears at
      ' the next paint.
      Call ucQueueItemView_Resize(Nothing, Nothing)
    End If

    On Error Resume Next
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub


  '***************************************************************************
  '* Purpose: Pause the QueueItem through the queue items thread and then set
  '*          the button to its paused state.
  '***************************************************************************
  Private Sub ThreadWorker_PauseQueueItems()
    Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
    Dim objLock As New Object

    On Error GoTo L0
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If

    ' With no session only a trace line is written. The worker still goes on to the button update
    ' below.
    If mobjSession Is Nothing Then
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjSession is NOTHING Exit!", 0, 0, True, genmTraceLineColor.Red, True, False, -1)
        End If
      End If
    Else
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          ' lngThreadID tags these trace lines with the worker's own thread id, which separates
          ' them from lines written on the UI thread.
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Pausing  QueueItem -> " & mobjQueueItem.Nickname, 0, 0, False, genmTraceLineColor.Black, True, False, lngThreadID)
        End If
      End If
      SyncLock objLock
        ' The pause request runs on this worker thread, so if it blocks only the worker waits. The
        ' button keeps its interim pausing look until the call returns.
        mobjSession.QueueItemsThread.PauseQueueItem(mobjQueueItem.QueueItemID)
      End SyncLock
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Pausing  objQueueItem -> " & mobjQueueItem.Nickname, 0, 0, False, genmTraceLineColor.Black, True, False, lngThreadID)
        End If
      End If
    End If

    ' These button settings run after the pause attempt, even when mobjSession was Nothing. The
    ' button always ends in the paused look with the play icon. The button belongs to the UI
    ' thread, so this worker has that thread set it; Invoke waits until it is set.
    On Error Resume Next
    ' The lambda receives the button and language as arguments, so the same code works when called
    ' directly and when passed to Invoke.
    Dim objSetButton As Action(Of ValleMex.ccInfoButton, CLanguage) = Sub(objButton, objLanguage)
                                                                        With objButton
                                                                          .Text = objLanguage.Lang("GRID_INFOBUTTON_PAUSED", genmLanguage.English)
                                                                          .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
                                                                          .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
                                                                          .IconKey = "RUNBAR_PLAY"
                                                                          .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
                                                                          .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Secondary
                                                                        End With
                                                                      End Sub
    If Me.InvokeRequired Then Me.Invoke(objSetButton, Me.ccInfoButton1, mobjLanguage) Else objSetButton(Me.ccInfoButton1, mobjLanguage)
    If Not objLock Is Nothing Then
      objLock = Nothing
    End If
    ' The exit trace is written only when diagnostics exist and tracing is on.
    If mobjDiag Is Nothing Then Exit Sub
    If mobjDiag.IsTraceOn = True Then
      mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
    End If
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '***************************************************************************
  '* Purpose: Stop the QueueItem through the queue items thread and then set
  '*          the button to its stopped state.
  '***************************************************************************
  Private Sub ThreadWorker_StopQueueItems()
    Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
    Dim objLock As New Object

    On Error GoTo L0
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
      End If
    End If

    ' With no session only a trace line is written, and the stopped look below is still applied.
    If mobjSession Is Nothing Then
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "mobjSession is NOTHING Exit!", 0, 0, True, genmTraceLineColor.Red, True, False, -1)
        End If
      End If
    Else
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Stopping QueueItem -> " & mobjQueueItem.Nickname, 0, 0, False, genmTraceLineColor.Black, True, False, lngThreadID)
        End If
      End If
      SyncLock objLock
        ' The stop request runs on this worker thread. The interim look set by DoCmd_StopQueueItem
        ' stays until the call returns.
        mobjSession.QueueItemsThread.StopQueueItem(mobjQueueItem.QueueItemID)
      End SyncLock
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft Stopping  objQueueItem " & mobjQueueItem.Nickname, 0, 0, False, genmTraceLineColor.Black, True, False, lngThreadID)
        End If
      End If
    End If

    ' As in the pause worker, the stopped look with the play icon is applied whether or not the
    ' stop call ran, by the UI thread.
    On Error Resume Next
    ' This stopped look matches the Stopped case in RefreshQueueItem (Upper_Center, Block colour,
    ' play icon), so a later refresh in that state leaves the button unchanged.
    Dim objSetButton As Action(Of ValleMex.ccInfoButton, CLanguage) = Sub(objButton, objLanguage)
                                                                        With objButton
                                                                          .Text = objLanguage.Lang("GRID_INFOBUTTON_STOPPED", genmLanguage.English)
                                                                          .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
                                                                          .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
                                                                          .IconKey = "RUNBAR_PLAY"
                                                                          .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
                                                                          .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Block
                                                                        End With
                                                                      End Sub
    If Me.InvokeRequired Then Me.Invoke(objSetButton, Me.ccInfoButton1, mobjLanguage) Else objSetButton(Me.ccInfoButton1, mobjLanguage)
    If Not objLock Is Nothing Then
      objLock = Nothing
    End If
    If mobjDiag Is Nothing Then Exit Sub
    If mobjDiag.IsTraceOn = True Then
      mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, genmTraceLineColor.Black, -1)
    End If
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub

  '*******************************************************************************
  '* Purpose:
  '*******************************************************************************
  Public Sub ExperienceLevelChanged(Optional venmExperienceLevel As genmExperienceLevel = genmExperienceLevel.UNKNOWN)
    On Error GoTo L0
    On Error Resume Next
    ' UNKNOWN, which is also the default when no argument is given, keeps the current level. The
    ' change flag is still raised and the control is still laid out and themed again.
    If venmExperienceLevel <> genmExperienceLevel.UNKNOWN Then
      mvenmExperienceLevel = venmExperienceLevel
    End If
    mblnExperienceLevelChanged = True
    Call ucQueueItemView_Resize(Nothing, Nothing)
    Call ApplyTheme()
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Public Sub RefreshQueueItem()
    Dim lngThreadID As Integer = Thread.CurrentThread.ManagedThreadId
    Dim lngNumTotal As Integer = 0
    Dim lngNumUnMarked As Integer = 0
    Dim lngNumMarked As Integer = 0
    Dim lngPercentMarked As Integer = 0
    Dim venmSourceType As genmMgrSourceType = Nothing

    On Error GoTo L2
    If Not mobjSession Is Nothing AndAlso Not mobjQueueItem Is Nothing Then

      With mobjQueueItem
        'start
        lngPercentMarked = .GetProgress(lngNumTotal, lngNumUnMarked, lngNumMarked)

        Me.mstrQueueItemID = .QueueItemID.ToString()
        mstrProgress = lngPercentMarked.ToString()
        mstrMarkedRecs = lngNumMarked.ToString()
        mstrUnMarkedRecs = lngNumUnMarked.ToString()
        mstrTotalRecs = lngNumTotal.ToString()
        ' The icon key is looked up in the image list by OnPaint with a theme suffix. An empty key
        ' means the Source row draws only the value text.
        mstrSourceTypeIcon = .GetSourceTypeIconKey()
        venmSourceType = .SourceType
        Select Case venmSourceType
          Case genmMgrSourceType.Application_Programming_Interface
            mstrSourceTypeValue = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_SOURCE_API", genmLanguage.English)
          Case genmMgrSourceType.Manually_Called
            mstrSourceTypeValue = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_SOURCE_MANUAL", genmLanguage.English)
          Case genmMgrSourceType.Scheduled
            mstrSourceTypeValue = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_SOURCE_SCHEDULED", genmLanguage.English)
          Case genmMgrSourceType.Triggered_Job
            mstrSourceTypeValue = mobjSession.Lang("UC_QUEUEITEM_BOTVIEW_SOURCE_TRIGGER", genmLanguage.English)
          ' Other source types leave the value empty, so the Source row shows only the icon, if
          ' there is one.
          Case Else
            mstrSourceTypeValue = ""
        End Select
        mstrAssignedBots = .GetNumBotsAssigned(False)
        mstrIssues = .GetNumIssues()
        mstrEstimate = .GetEstimate(False)
        mvenmJobType = .JobType
        ' Anything other than Solo or Data is shown as Solo. Each label falls back to English text
        ' when the session has no language engine.
        Select Case mvenmJobType
          Case genmMgrJobType.Solo
            If mobjSession.LanguageEngine Is Nothing Then
              mstrJobType = "Solo"
            Else
              mstrJobType = mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO", genmLanguage.English)
            End If
          Case genmMgrJobType.Data
            If mobjSession.LanguageEngine Is Nothing Then
              mstrJobType = "Data"
            Else
              mstrJobType = mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_DATA", genmLanguage.English)
            End If
          Case Else
            If mobjSession.LanguageEngine Is Nothing Then
              mstrJobType = "Solo"
            Else
              mstrJobType = mobjSession.Lang("UC_RUNNINGVIEW_GRID_TYPE_SOLO", genmLanguage.English)
            End If
        End Select
        mvenmQueueItemRunState = .QueueItemRunState
        ' StartDate and CreateDate are stored as strings here. GetDuration parses mstrStarted, so
        ' it must come after this assignment or it would measure from the previous item's start.
        mstrStarted = .StartDate
        mstrQueued = .CreateDate
        mstrDuration = GetDuration()

        With Me.ccProgressBar1
          .Value = lngPercentMarked
          ' Running and Starting use the primary colour, and Stopping and Stopped use Block. Any
          ' other state keeps whatever colour mode the bar already had.
          Select Case mvenmQueueItemRunState
            Case genmMgrQueueItemRunState.Running
              .ColorMode = ValleMex.ccProgressBar.genmColorMode.Primary
            Case genmMgrQueueItemRunState.Stopping
              .ColorMode = ValleMex.ccProgressBar.genmColorMode.Block
            Case genmMgrQueueItemRunState.Stopped
              .ColorMode = ValleMex.ccProgressBar.genmColorMode.Block
            Case genmMgrQueueItemRunState.Starting
              .ColorMode = ValleMex.ccProgressBar.genmColorMode.Primary
          End Select
        End With

        ' Each state sets all six button properties, so the look does not depend on the previous
        ' state. Only Paused, Running and Stopped show an icon.
        Select Case mvenmQueueItemRunState
          Case genmMgrQueueItemRunState.Paused
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_PAUSED", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
              .IconKey = "RUNBAR_PLAY"
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Secondary
            End With

          Case genmMgrQueueItemRunState.Running
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_RUNNING", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.General_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
              .IconKey = "RUNBAR_STOP"
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
            End With
          ' Stopping shows the cancelled label, filled and without an icon.
          Case genmMgrQueueItemRunState.Stopping
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_CANCELLED", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
              .IconKey = ""
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Block
            End With
          Case genmMgrQueueItemRunState.Stopped
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_STOPPED", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Button
              .IconKey = "RUNBAR_PLAY"
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Block
            End With
          Case genmMgrQueueItemRunState.Starting
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_STARTING", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
              .IconKey = ""
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
            End With
          ' Aborted shares the stopped label but is filled and has no icon, unlike Stopped, which
          ' keeps the play icon.
          Case genmMgrQueueItemRunState.Aborted
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_STOPPED", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
              .IconKey = ""
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Block
            End With
          ' Queued shows the same look as Starting.
          Case genmMgrQueueItemRunState.Queued
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_STARTING", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
              .IconKey = ""
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
            End With
          Case genmMgrQueueItemRunState.Finished
            With Me.ccInfoButton1
              .Text = mobjLanguage.Lang("GRID_INFOBUTTON_COMPLETE", genmLanguage.English)
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
              .IconKey = ""
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Primary
            End With

          ' Any state not listed shows "-" in the tertiary colour.
          Case Else
            With Me.ccInfoButton1
              .Text = "-"
              .TextAlignment = ValleMex.ccInfoButton.genmButtonTextAlignment.Upper_Center
              .ButtonType = ValleMex.ccInfoButton.genmButtonType.Fill_Solid
              .IconKey = ""
              .IconAlignment = ValleMex.ccInfoButton.genmButtonIconAlignment.LeftOfText
              .ColorProperty = ValleMex.ccInfoButton.genmButtonColorProperty.Tertiary
            End With
        End Select

      End With
    End If

    On Error Resume Next
    ' ApplyTheme ends in Invalidate, so the refreshed strings are painted. It runs even when the
    ' session or item is Nothing.
    Call ApplyTheme()
    Exit Sub
L2:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Public Sub Reset()
    On Error GoTo L0
    ' Only the reference is cleared. The cached strings and the button look stay as they were, and
    ' RefreshQueueItem skips its work until a new item is assigned.
    mobjQueueItem = Nothing

    If Not mobjQueueItem Is Nothing Then
      If Not mobjDiag Is Nothing Then
        If mobjDiag.IsTraceOn = True Then
          mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Reference to the CQueueItem object FAILED to be removed.", 0, 0, True, genmTraceLineColor.Red, True, False, -1)
        End If
      End If
    End If

    On Error Resume Next
    Exit Sub
L0:
    Dim intErrNumber As Integer = Err.Number
    Dim strErrDescription As String = Err.Description
    If Not mobjDiag Is Nothing Then
      If mobjDiag.IsTraceOn = True Then
        mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription, 0, genmTraceLineColor.Red, -1)
      End If
    End If
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
    Resume Next
  End Sub

  '*******************************************************************************
  '*******************************************************************************
  Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
    On Error GoTo L0
    ' Raised by the theme held in mobjTheme. Reapplying recolours the child controls and
    ' invalidates, so the painted rows pick up the new colours.
    Call Me.ApplyTheme()
    On Error Resume Next
    Exit Sub
L0:
    Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next
  End Sub


End Class
End Namespace
