' Shows a credentials list: a coloured header strip is painted across the top with a credentials
' icon, a localized title and an add button at the right, and a grid filling the rest of the
' control holds one row per credential in the session. Session supplies the title text, the grid's
' language engine, the diagnostics object and the credential collection, while Theme and
' MainImageList supply the colours and icons used in OnPaint. Rows load only while CurrentMgrView
' is Credentials: RefreshView rebuilds them, and UpdateCredentialView resets the grid and reloads
' it while keeping the selected row position. A change of diagnostic tools mode, passed in through
' the Diag property, triggers that reload. Most members trap errors with On Error, log them
' through MyPrintErr (and the diagnostics trace when it is on), then carry on with the next
' statement.
#Region "Imports"

Imports System.ComponentModel
Imports System.Reflection
Imports FOXCollection.CGeneric_Collection
Imports FOXControls.CControl
Imports FOXControls.CNotification
Imports FOXDiag
Imports FOXEnum
Imports FOXHubAlerts.CIncident
Imports FOXLanguage
Imports FOXSession
Imports FOXSession.CMgrSession
Imports DraroRa
Imports DraroRa.CJob
Imports FOXThemes
Imports System.Drawing.Drawing2D
Imports FOXCore
Imports ValleMex
Imports ValleMex.ccScrollbar

#End Region

''' -----------------------------------------------------------------------------
''' <summary>
''' This control will display the credentials list.
''' </summary>
''' -----------------------------------------------------------------------------
Public Class ucCredentialView_FTMgr

#Region "Constants"

    ''' <summary>
    ''' Height in pixels of the painted header strip. The grid is placed just below it, and it is
    ''' also the side of the square add button hotspot at the header's right end.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 41
    ''' <summary>
    ''' Left margin of the header icon. It is also where the title text starts when the credentials
    ''' icon is missing from the image list.
    ''' </summary>
    Private Const mintHEADERICONLEFT As Integer = 12
    ''' <summary>
    ''' Gap between the header icon and the title text. With a 24 pixel icon the text starts at 12 +
    ''' 24 + 8 = 44.
    ''' </summary>
    Private Const mintHEADERICONBUFFER As Integer = 8
    ''' <summary>
    ''' Key looked up in MainImageList for the header icon. The icon is drawn only when this key is
    ''' present.
    ''' </summary>
    Private Const mstrCREDENTIALS_ICON_KEY As String = "CREDENTIALS_LIGHT"

#End Region

#Region "Class Level Variables"

    Private WithEvents mobjDiag As CDiag = Nothing 'Class for handling events/exceptions
    Private mobjMainImageList As ImageList = Nothing 'ImageList containing images of the main ImageList container.

    Private WithEvents mobjTheme As CTheme = Nothing

    ''' <summary>
    ''' One brush is shared by every fill and text draw in OnPaint, so its Color is set again before
    ''' each use.
    ''' </summary>
    Private mobjBrush As New SolidBrush(Color.White)

    Private mobjSession As CMgrSession = Nothing


    'Buttons that change color on rollover including the mouse point.
    Private mrectAddButtonHotspot As Rectangle

    Private mlstbuttonHotSpots As New List(Of Rectangle)
    Private mobjStringFormat_HeaderText As StringFormat = Nothing
    ''' <summary>
    ''' OnPaint returns without drawing anything while this is False.
    ''' </summary>
    Private mblnRedraw As Boolean = True

    'Properties
    Private mblnBlackedOut As Boolean
    ''' <summary>
    ''' Only the Credentials value lets RefreshView load rows.
    ''' </summary>
    Private mvenmCurrentView As genmMgrView
    Private mblnShowFutureFeatures As Boolean
    Private mvenmExperienceLevel As genmExperienceLevel

    ''' <summary>
    ''' Last mode handled by Handled_DiagnosticModeChanged. It is compared with incoming modes so
    ''' that an unchanged mode does not reload the grid.
    ''' </summary>
    Private mvenmDiagnosticToolsMode As genmDiagToolsMode 'Property variable for the Diag object's property "DiagToolsMode".

    Private mblnDiagModeChanged As Boolean 'Fix for toggling the Advanced tools mode when on Advanced view.  The advanced tools mode was not refreshing.

    Private mblnFutureFeatureChanged As Boolean 'Fix for toggling the Advanced tools mode when on Advanced view.  The advanced tools mode was not refreshing.

    Private mblnExperienceLevelChanged As Boolean 'Fix for toggling the Advanced tools mode when on Advanced view.  The advanced tools mode was not refreshing.
    'Variables that hold current highlighted row info       
    Private mblnAddButtonHovered As Boolean

    Private mblnShowId As Boolean = False

    'Variables that hold current highlighted row info       
    Private mblnMouseDown As Boolean = False

    Private mblnRightClick As Boolean = False

#End Region

#Region "Events"
    Public Event ButtonClickedClick(ByRef objSender As ucJobView_FTMgr, ByVal strButtonName As String, ByVal blnRight As Boolean)
    Public Event ShowContextMenu(ByVal pntMouseLoc As Point, ByVal venmCurrentView As genmMgrView)
#End Region

    ''' <summary>
    ''' Sets up painting and the grid, then prepares the header text format. An error here is caught
    ''' and construction continues with the next statement.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        On Error GoTo ErrorHandler

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        With Me
            ' ResizeRedraw repaints the whole control on resize. This is needed because the add
            ' button's position depends on the width.
            .ResizeRedraw = True
            .DoubleBuffered = True

            With ucGrid1
                .BorderThickness = 0
                .HeaderHeight = 27
                .RowPadding = 5
                .MultiSelect = True
                .ShowNotes = True

                .EnableIcons(True, True)

                .VerticalScrollbarOrientation = menmScrollbarMode.gripper
            End With
            ' LineLimit keeps the title from showing a partly cut line, and EllipsisCharacter
            ' trims a title that is too long with "...".
            mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
            mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter


        End With

        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim strERR_DESCRIPTION As String = Err.Description
        Resume Next
Cleanup:
        On Error Resume Next

    End Sub

#Region "Control Events"


    ''' <summary>
    ''' Keeps the grid below the header strip and as wide as the client area. For example, a 400 by
    ''' 300 client puts the grid at (0, 41) with a size of 400 by 259.
    ''' </summary>
    Private Sub ucCredentialView_FTMgr_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler

        With Me.ucGrid1
            .SetBounds(0, mintHEADER_HEIGHT, ClientSize.Width, ClientSize.Height - mintHEADER_HEIGHT)

        End With

        Invalidate()
        GoTo Cleanup
ErrorHandler:
        Dim lintERR_NUMBER As Integer = Err.Number
        Dim lstrERR_DESCRIPTION As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lintERR_NUMBER, lstrERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

    Private Sub ucCredentialView_FTMgr_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler


        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim lstrERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, lstrERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, lstrERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

    ''' <summary>
    ''' Paints the header and any overlays; the grid draws itself. The steps run in this order:
    ''' background, header strip, icon, title, add button, then the disabled and blackout overlays.
    ''' Each later fill is drawn over the earlier ones.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim lintClientWidth As Integer = 0
        Dim lintClientHeight As Integer = 0
        Dim lstrHeader As String = String.Empty
        Dim lintViewableGridWidth As Integer = ClientSize.Width 'For the scroll bars.
        Dim lintStepX As Integer = 0
        Dim lintIconTop As Integer = 0 'The top of the hexagon icon.
        Dim lintIconLeft As Integer = 0 'The left edge of the hexagon icon.
        Dim lintHeaderTextTop As Integer = 0

        On Error GoTo ErrorHandler

        If mblnRedraw = False Then
            Return
        End If

        MyBase.OnPaint(e)
        With e
            With Me.ClientRectangle
                lintClientWidth = .Width
                lintClientHeight = .Height
            End With

            ' The mouse position is read here, but the add button highlight below depends only on
            ' mblnAddButtonHovered.
            Dim lpntMouse As Point = PointToClient(MousePosition)
            Dim llngMouseX As Integer = lpntMouse.X
            Dim llngMouseY As Integer = lpntMouse.Y
            ' Session must already be set, because the header title comes from its language table.
            lstrHeader = mobjSession.Lang("UC_CREDENTIAL_HEADER")

            'Clear the background.
            With .Graphics
                .SmoothingMode = SmoothingMode.HighSpeed
                mobjBrush.Color = Me.BackColor

                .FillRectangle(mobjBrush, Me.ClientRectangle)

                ' When no theme is set, a fixed RGB colour is used for the header strip.
                If mobjTheme Is Nothing Then
                    mobjBrush.Color = Color.FromArgb(54, 169, 224)
                Else
                    mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
                End If

                .FillRectangle(mobjBrush, 0, 0, ClientSize.Width, mintHEADER_HEIGHT)

                lintStepX = mintHEADERICONLEFT
                'Draw header icon.
                With mobjMainImageList
                    If .Images.IndexOfKey(mstrCREDENTIALS_ICON_KEY) >= 0 Then

                        Dim lintIconCenter As Integer = .Images.IndexOfKey(mstrCREDENTIALS_ICON_KEY)
                        ' Centres the icon vertically in the header, rounding down. For a 24 pixel
                        ' icon this gives Floor((41 - 24) / 2) = 8.
                        lintIconTop = CInt(Math.Floor(CDbl(mintHEADER_HEIGHT - .Images(lintIconCenter).Height) / 2))
                        lintIconLeft = mintHEADERICONLEFT

                        ' Moves the title start past the icon and the gap.
                        lintStepX = lintStepX + .Images(lintIconCenter).Width + mintHEADERICONBUFFER

                        .Draw(e.Graphics, lintIconLeft, lintIconTop, .Images.IndexOfKey(mstrCREDENTIALS_ICON_KEY))
                    End If
                End With

                mobjBrush.Color = Color.White
                Dim lfntHeader As New Font("Segoe UI", 10)
                Dim lsizHeader As SizeF = New SizeF(.MeasureString(lstrHeader, lfntHeader))
                ' Centres the measured title vertically in the header. For a text height of 17.5
                ' this gives Ceiling(41 - 17.5) = 24, halved to 12.
                lintHeaderTextTop = CInt(Math.Ceiling(CDbl(mintHEADER_HEIGHT - lsizHeader.Height)) / 2)

                .DrawString(lstrHeader, lfntHeader, mobjBrush, New Rectangle(lintStepX, lintHeaderTextTop, lintViewableGridWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
                lfntHeader.Dispose()

                ' The add button hotspot is recomputed on every paint as a 41 pixel square at the
                ' right edge. At a width of 300 it starts at x = 259.
                mrectAddButtonHotspot = New Rectangle(ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)

                ' The hotspot is highlighted only when a theme is set and mblnAddButtonHovered is
                ' True. Otherwise the colour is Transparent and no fill is drawn.
                If mobjTheme Is Nothing = True Then
                    mobjBrush.Color = Color.Transparent
                Else

                    If mblnAddButtonHovered = True Then
                        mobjBrush.Color = mobjTheme.SecondaryHeaderHighlightColor

                    Else
                        mobjBrush.Color = Color.Transparent
                    End If
                End If

                If mobjBrush.Color <> Color.Transparent Then .FillRectangle(mobjBrush, mrectAddButtonHotspot)

                .SmoothingMode = SmoothingMode.HighQuality
                ' A copy of the add icon is made only to read its size. The image list draws the
                ' icon itself, and the copy is disposed after use.
                Dim lbmpAddIcon As New Bitmap(mobjMainImageList.Images("ADD_LIGHT"))

                With mobjMainImageList
                    ' Centres the add icon in the hotspot. Because "/" is floating division, a 16
                    ' pixel icon gives Ceiling((41 - 16) / 2) = Ceiling(12.5) = 13.
                    .Draw(e.Graphics, mrectAddButtonHotspot.Left + CInt(Math.Ceiling(CDbl((mintHEADER_HEIGHT - lbmpAddIcon.Width) / 2))), mrectAddButtonHotspot.Top + CInt(Math.Ceiling(CDbl((mintHEADER_HEIGHT - lbmpAddIcon.Height) / 2))), mobjMainImageList.Images.IndexOfKey("ADD_LIGHT"))

                End With
                .SmoothingMode = SmoothingMode.HighSpeed
                lintViewableGridWidth = lintViewableGridWidth - mrectAddButtonHotspot.Width
                lbmpAddIcon.Dispose()
                lbmpAddIcon = Nothing


                ' When the control is disabled, a mostly opaque wash (alpha 200) is drawn over the
                ' area below the header, leaving the header at full colour.
                If Me.Enabled = False Then
                    If mobjTheme Is Nothing Then
                        mobjBrush.Color = Color.FromArgb(200, Me.BackColor)
                    Else
                        mobjBrush.Color = Color.FromArgb(200, mobjTheme.SideBarBackcolor)
                    End If
                    .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, lintClientWidth, lintClientHeight)
                End If

                ' The blackout overlay covers the whole client area and is also pushed to the
                ' grid. The grid flag is cleared only by the BlackedOut setter, not here.
                If mblnBlackedOut = True Then
                    mobjBrush.Color = If(mobjTheme Is Nothing, Color.FromArgb(128, Color.Black), mobjTheme.BlackoutColor)
                    .FillRectangle(mobjBrush, Me.ClientRectangle)
                    ucGrid1.BlackedOut = True
                End If
            End With
        End With

        GoTo Cleanup

ErrorHandler:
        Dim lintERR_NUMBER As Integer = Err.Number
        Dim lstrERR_DESCRIPTION As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lintERR_NUMBER, lstrERR_DESCRIPTION)
        Resume Next

Cleanup:
        On Error Resume Next

    End Sub

    ''' <summary>
    ''' Keys are passed to the base implementation, and its result is returned.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean
        Dim blnProcessed As Boolean = False

        On Error GoTo ErrorHandler
        On Error Resume Next

        If blnProcessed = True Then
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
ErrorHandler:
        Dim lintERR_NUMBER As Integer = Err.Number
        Dim lstrERR_DESCRIPTION As String = Err.Description
        MyPrintErr(MethodBase.GetCurrentMethod(), lintERR_NUMBER, lstrERR_DESCRIPTION)
        Resume Next
    End Function

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Setting this to True only takes effect at the next paint, which also blacks out the grid.
    ''' Setting it to False clears the grid's flag at once.
    ''' </summary>
    Public Property BlackedOut() As Boolean
        Get
            Return Me.mblnBlackedOut
        End Get
        Set(ByVal Value As Boolean)
            mblnBlackedOut = Value
            If Value = False Then ucGrid1.BlackedOut = False

        End Set
    End Property

    ''' <summary>
    ''' Setting a new view only repaints; it does not load rows. Callers must set Credentials before
    ''' RefreshView or UpdateCredentialView fills the grid.
    ''' </summary>
    Public Property CurrentMgrView() As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(ByVal value As genmMgrView)
            If value = mvenmCurrentView Then
                Return
            End If

            mvenmCurrentView = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Assigning a diagnostics object whose tools mode differs from the last handled mode reloads
    ''' the grid through Handled_DiagnosticModeChanged.
    ''' </summary>
    Public Property Diag() As CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal Value As CDiag)

            'Send this instance of the Diag object to be handled:
            On Error GoTo ErrorHandler


            mobjDiag = Value

            If mobjDiag IsNot Nothing Then
                If mobjDiag.DiagToolsMode <> mvenmDiagnosticToolsMode Then
                    Handled_DiagnosticModeChanged(mobjDiag.DiagToolsMode)
                End If
            End If

            GoTo Cleanup
ErrorHandler:
            Dim intERR_NUMBER As Integer = Err.Number
            Dim strERR_DESCRIPTION As String = Err.Description
            ' This handler has no Resume Next, so an error logs and then falls through to Cleanup,
            ' ending the setter.
            MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)

Cleanup:
            On Error Resume Next
        End Set
    End Property

    ''' <summary>
    ''' An unchanged value returns early. A new value is stored, flagged and repainted.
    ''' </summary>
    Public Property ExperienceLevel() As genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(ByVal value As genmExperienceLevel)
            On Error GoTo ErrorHandler

            If mvenmExperienceLevel = value Then
                Return
            End If

            mvenmExperienceLevel = value

            mblnExperienceLevelChanged = True

            Invalidate()

            GoTo Cleanup
ErrorHandler:
            Dim intERR_NUMBER As Integer = Err.Number
            Dim strERR_DESCRIPTION As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
            Resume Next

Cleanup:
            On Error Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Gives callers direct access to the hosted grid.
    ''' </summary>
    Public ReadOnly Property Grid() As ValleMex.ucGrid
        Get
            Return ucGrid1
        End Get
    End Property

    ''' <summary>
    ''' The same image list is handed to the grid. OnPaint reads the credentials and add icons from
    ''' it, so it should be set before the control is painted.
    ''' </summary>
    Public Property MainImageList() As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(ByVal Value As ImageList)
            mobjMainImageList = Value
            Me.ucGrid1.MainImageList = mobjMainImageList
        End Set
    End Property

    ''' <summary>
    ''' Wires the grid's language engine and takes the session's diagnostics object. The field is
    ''' assigned directly, bypassing the Diag property, so no mode check or reload happens here.
    ''' </summary>
    Public Property Session() As CMgrSession
        Get
            Return mobjSession
        End Get
        Set(ByVal value As CMgrSession)
            On Error GoTo ErrorHandler

            mobjSession = value
            If mobjSession IsNot Nothing Then
                With mobjSession
                    ucGrid1.LanguageEngine = .LanguageEngine
                    mobjDiag = .Diag
                End With
                SetupGrid()
            End If
            GoTo Cleanup
ErrorHandler:
            Dim intERR_NUMBER As Integer = Err.Number
            Dim strERR_DESCRIPTION As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
            Resume Next

Cleanup:
            On Error Resume Next

        End Set
    End Property

    ''' <summary>
    ''' Works like ExperienceLevel: an unchanged value returns early, and a new value is stored,
    ''' flagged and repainted.
    ''' </summary>
    Public Property ShowFutureFeatures() As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(ByVal value As Boolean)
            On Error GoTo ErrorHandler

            If mblnShowFutureFeatures = value Then
                Return
            End If

            mblnShowFutureFeatures = value

            mblnFutureFeatureChanged = True

            Invalidate()

            GoTo Cleanup
ErrorHandler:
            Dim intERR_NUMBER As Integer = Err.Number
            Dim strERR_DESCRIPTION As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
            Resume Next

Cleanup:
            On Error Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Write-only. The theme goes to the grid first, then ApplyTheme sets this control's back
    ''' colour, which OnPaint uses for the background fill.
    ''' </summary>
    Public WriteOnly Property Theme() As CTheme
        Set(ByVal value As CTheme)
            On Error GoTo ErrorHandler

            mobjTheme = value

            With ucGrid1
                .Theme = mobjTheme
            End With

            ApplyTheme()
            GoTo Cleanup
ErrorHandler:
            Dim intERR_NUMBER As Integer = Err.Number
            Dim strERR_DESCRIPTION As String = Err.Description
            MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
            Resume Next

Cleanup:
            On Error Resume Next

        End Set
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' The back colour comes from the theme's PrimaryHeaderForecolor when a theme is set, otherwise
    ''' from a fixed RGB colour. It is also the base of the disabled overlay when no theme is set.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler

        If mobjTheme IsNot Nothing Then
            Me.BackColor = mobjTheme.PrimaryHeaderForecolor
        Else
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If

        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim lstrERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, lstrERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, lstrERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

    ''' <summary>
    ''' Does nothing when the mode is unchanged or no diagnostics object is set. In the latter case
    ''' the new mode is not stored, so a later call with the same mode is still handled.
    ''' </summary>
    Private Sub Handled_DiagnosticModeChanged(ByVal venmDiagnostMode As genmDiagToolsMode)
        On Error GoTo ErrorHandler

        If mvenmDiagnosticToolsMode = venmDiagnostMode Then Exit Sub

        If mobjDiag Is Nothing Then Exit Sub

        mblnDiagModeChanged = True

        mvenmDiagnosticToolsMode = venmDiagnostMode

        ' The ID flag is on for every mode except Standard.
        If mvenmDiagnosticToolsMode <> genmDiagToolsMode.DIAG_TOOLS_MODE_Standard Then
            mblnShowId = True
        Else
            mblnShowId = False

        End If

        ' Rebuilds the rows so the grid reflects the new mode, keeping the selected row position.
        UpdateCredentialView()


        Invalidate()


        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim strERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub


    'Reloads the credential rows into the grid.
    Public Sub RefreshView(Optional ByVal blnClearHighlightedRow As Boolean = False, Optional ByVal blnHighlightRow As Boolean = False, Optional ByVal intRowToHighlight As Integer = 0, Optional ByVal blnHighlightedCredentialByID As Boolean = False, Optional ByVal intCredentialIDToHighlight As Integer = 0, Optional ByVal blnShowID As Boolean = False)
        Dim intRow As Integer = 0
        On Error GoTo ErrorHandler

        ' Returns without touching the grid unless the current view is Credentials and a session
        ' is present.
        If mvenmCurrentView <> genmMgrView.Credentials Then
            'No grid is loaded. Most likely this is the Settings view, or the FT Mgr is loading.
            Exit Sub
        End If

        If mobjSession Is Nothing Then Exit Sub

        With ucGrid1
            ' Grid drawing is turned off while rows are rebuilt and turned back on, with a
            ' refresh, at the end.
            .Redraw = False
            .RemoveAllRows()

            ' Rows are numbered from 1. After AddRow, RowCount is the new row's index, and each
            ' row's tag holds its credential object.
            For Each lobjCredential As CCredential In mobjSession.Credentials
                .AddRow()
                intRow = .RowCount
                .SetRowTag(intRow, lobjCredential)
            Next

            ' Sorting can reorder the rows, so the highlight steps that follow work on sorted
            ' positions, not on insertion order.
            .RefreshRowSort()

            If blnClearHighlightedRow = True Then
                .ClearGridHighlights()
            End If


            If blnHighlightRow = True Then
                ' A row number past the end selects the last row instead. For example, asking for
                ' row 8 with 5 rows selects row 5, and with no rows nothing is selected.
                If .RowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight, False, True)
                    .ScrollRowIntoView(intRowToHighlight)
                Else
                    If .RowCount > 0 Then .SetSelectedRow(.RowCount, False, True)
                End If
            End If

            If blnHighlightedCredentialByID = True Then
                ' A credential's ID is its 1-based place in the session's credentials, and the
                ' row holding that credential is found after the sort. The loop stops at the
                ' first matching row, so only one row is selected and scrolled to.
                For intRow = 1 To .RowCount
                    ' Rows are matched by object identity against the tag stored above, so the
                    ' sort does not affect the match.
                    If .GetRowTag(intRow) Is mobjSession.Credentials.Item(intCredentialIDToHighlight) Then
                        .SetSelectedRow(intRow, True, True)
                        .ScrollRowIntoView(intRow)
                        Exit For
                    End If
                Next
            End If

            .Redraw = True
            .Refresh()
        End With

        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim strERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

    ''' <summary>
    ''' Needs a session with a language engine; without one the grid is left as it is.
    ''' </summary>
    Private Sub ResetGrid()
        On Error GoTo ErrorHandler

        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then
            'No grid is loaded. Most likely this is the Settings view, or the FT Mgr is loading.
            Exit Sub
        End If

        With ucGrid1
            .Reset()

        End With

        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim strERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub


    Private Sub SetupGrid()
        On Error GoTo ErrorHandler

        With ucGrid1

        End With

        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim strERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Reloads the grid while keeping the selected position. For example, if row 3 of 10 was
    ''' selected it is selected again after the reload, and if only 2 rows remain, row 2 is
    ''' selected. Position is kept, not the credential, so after a sort a different credential may
    ''' sit there.
    ''' </summary>
    Public Sub UpdateCredentialView()
        Dim blnRowsVisible As Boolean = False
        Dim intSelectedRowIndex As Integer = 1
        On Error GoTo ErrorHandler

        ' Both the row count and the first selected row are captured before ResetGrid, which
        ' clears them.
        blnRowsVisible = ucGrid1.RowCount > 0

        If ucGrid1.SelectedRows.Count > 0 Then intSelectedRowIndex = ucGrid1.SelectedRows(0)

        ResetGrid()
        ' A grid that was empty reloads with no highlight, while one that had rows re-selects the
        ' captured position, which defaults to 1.
        If blnRowsVisible = False Then
            RefreshView()
        Else
            RefreshView(False, True, intSelectedRowIndex)
        End If


        GoTo Cleanup
ErrorHandler:
        Dim intERR_NUMBER As Integer = Err.Number
        Dim strERR_DESCRIPTION As String = Err.Description
        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        MyPrintErr(MethodBase.GetCurrentMethod(), intERR_NUMBER, strERR_DESCRIPTION)
        Resume Next
Cleanup:
        On Error Resume Next
    End Sub

#End Region

End Class
