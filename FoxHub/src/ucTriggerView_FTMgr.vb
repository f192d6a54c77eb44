' Hosts the manager's trigger list: OnPaint draws a themed header band with an add button, and a
' grid below it shows one row per trigger item. Assigning Session pulls the diagnostics, trigger
' collection, config, images, theme, queue items and bots from it and then builds the grid, so the
' commands and the header title depend on Session being set first. Each add, edit, delete or
' status command follows the same path: it opens a modal trigger form, saves the result through
' the manager config, and updates the shared trigger collection. It then attaches or detaches the
' trigger's run handler and calls RefreshView to rebuild the rows and reselect the trigger. The
' add button opens a rich menu of trigger types allowed by the license edition and blacks out the
' view until the menu closes. Most methods trap errors with On Error handlers that log and resume,
' so a failing statement is skipped rather than aborting the call.
Imports System.Drawing.Drawing2D
Imports FOXDiag
Imports FOXEnum
Imports DraroRa
Imports FOXSession
Imports FOXCore

Public Class ucTriggerView_FTMgr
    Inherits UserControl

#Region "Constants"
    ''' <summary>
    ''' Height of the header band in pixels. The grid is placed this far down, its own header row
    ''' uses the same height, and the add button is a square of this side at the right edge.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 41&
    Private Const mintHEADERICONLEFT As Integer = 12&
    ''' <summary>
    ''' Gap between the header icon and the title text; with a 24-pixel-wide icon the title starts
    ''' at 12 + 24 + 8 = 44 pixels.
    ''' </summary>
    Private Const mintHEADERICONBUFFER As Integer = 8&

    ''' <summary>
    ''' Minimum width handed to the grid for the name, type and created columns; the name column
    ''' also uses mintCOLUMN_WIDTH_NAME as a floor under the measured longest name.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_MINIMUM As Integer = 100&
    Private Const mintCOLUMN_WIDTH_ID As Integer = 65&
    Private Const mintCOLUMN_WIDTH_NAME As Integer = 300&

    Private Const mintCOLUMN_WIDTH_CREATED As Integer = 150&
    Private Const mintCOLUMN_WIDTH_TYPE As Integer = 150&

    ''' <summary>
    ''' Column keys tie the columns created in ResetGrid to the cells written in RefreshView, which
    ''' finds each column by key; a key used in one place must exist in the other.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_TRIGGERVIEW_ID As String = "COLUMN_TRIGGERVIEW_ID"
    Private Const mstrCOLUMN_KEY_TRIGGERVIEW_NAME As String = "COLUMN_TRIGGERVIEW_NAME"
    Private Const mstrCOLUMN_KEY_TRIGGERVIEW_CREATED As String = "COLUMN_TRIGGERVIEW_CREATED"
    Private Const mstrCOLUMN_KEY_TRIGGERVIEW_TYPE As String = "COLUMN_TRIGGERVIEW_ESTIMATE"

    ''' <summary>
    ''' Stored in mstrActiveButton_Name while the pointer is over the add button; OnPaint compares
    ''' against it to choose the hovered or pressed color.
    ''' </summary>
    Public Const mstrADDBUTTON_NAME As String = "ADD_BUTTON"

    ''' <summary>
    ''' Image list keys; OnPaint draws the header icon only when its key is found, but reads the add
    ''' icon key without such a check.
    ''' </summary>
    Private Const mstrTRIGGERS_ICON_KEY As String = "TRIGGERS_LIGHT"
    Private Const mstrTRIGGERS_ADDICON_KEY = "ADD_LIGHT"

    Private Const mstrMOVE_UP As String = "MOVEUP_LIGHT"
    Private Const mstrMOVE_DOWN As String = "MOVEDOWN_LIGHT"
#End Region

#Region "Events"
    Public Event ButtonClickedClick(ByRef objSender As ucTriggerView_FTMgr, ByVal strButtonName As String, ByVal blnRight As Boolean)
    ''' <summary>
    ''' Raised by a right mouse down in the grid with screen coordinates, the Triggers view, whether
    ''' the single selected trigger is enabled and the selection count, so the host can build its
    ''' menu.
    ''' </summary>
    Public Event ShowContextMenu(ByVal pntMouseLoc As Point, ByVal venmCurrentView As genmMgrView, ByVal blnEnabled As Boolean, ByVal intSelectedCount As Integer)
    ''' <summary>
    ''' Raised after a trigger's jobs were handed off, through the control's thread when needed,
    ''' asking the host to refresh the given view.
    ''' </summary>
    Public Event RefreshManagerView(ByVal venmMgrView As genmMgrView)
    ''' <summary>
    ''' Raised from DoCmd_SetTriggerStatus when a trigger is disabled, after its run handler was
    ''' detached.
    ''' </summary>
    Public Event TriggerItemDisabled(ByRef objSelectedTrigger As CTriggerItem)
    ''' <summary>
    ''' Raised from HandleTriggerItemRunJobs with the item found in the trigger collection by the
    ''' firing trigger's ID.
    ''' </summary>
    Public Event RunTriggerJobs(ByVal objTriggerItem As CTriggerItem)

    ''' <summary>
    ''' Raised with True when the rich menu opens and with False when HideRichMenu closes it.
    ''' </summary>
    Public Event RichMenuToggle(ByVal blnBlackout As Boolean)
#End Region

#Region "Objects, Property Variables, & Collections"

    ''' <summary>
    ''' WithEvents so DiagToolsModeChanged from whichever Diag object is currently assigned reaches
    ''' mobjDiag_DiagToolsModeChanged.
    ''' </summary>
    Private WithEvents mobjDiag As CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' WithEvents so ThemeChanged from the current theme reapplies colors through
    ''' mobjTheme_ThemeChanged.
    ''' </summary>
    Private WithEvents mobjTheme As FOXThemes.CTheme = Nothing
    ''' <summary>
    ''' One brush reused for every fill in OnPaint; its Color is set again before each fill.
    ''' </summary>
    Private mobjBrush As New SolidBrush(Color.White)
    Private mobjSession As FOXSession.CMgrSession = Nothing
    ''' <summary>
    ''' Trigger collection taken from Session; the add, edit, delete and status commands read and
    ''' change it.
    ''' </summary>
    Private WithEvents mobjTriggerItems As CTriggerItems = Nothing

    Private mobjMgrConfig As CMgrConfig = Nothing
    Private mobjQueueItems As CQueueItems = Nothing
    Private WithEvents mobjBots As CBots = Nothing
    ''' <summary>
    ''' Extra clickable areas checked by MouseMove after the add button; each area's command name is
    ''' looked up in mdicButtonNames under the same rectangle.
    ''' </summary>
    Private mlstbuttonHotSpots As New List(Of Rectangle)
    Private mstrActiveButton_Name As String = String.Empty
    Private mdicButtonNames As Dictionary(Of Rectangle, String)
    ''' <summary>
    ''' Set by MouseMove to the hotspot under the pointer; MouseUp tests the release point against
    ''' it.
    ''' </summary>
    Private mrectActiveButton_HotSpot As Rectangle = Nothing
    ''' <summary>
    ''' Recomputed on every paint as the right-most square of the header; MouseMove and MouseUp
    ''' hit-test against the last painted value.
    ''' </summary>
    Private mrectAddButtonHotspot As Rectangle = Nothing
    Private mobjStringFormat_HeaderText As StringFormat = Nothing
    ''' <summary>
    ''' OnPaint returns at once while this is False, skipping base painting too.
    ''' </summary>
    Private mblnRedraw As Boolean = True
    Private mblnButtonHovered As Boolean = False
    Private mintNavBarWidth As Integer = 0
    Private mblnBlackedOut As Boolean = False
    ''' <summary>
    ''' RefreshView fills the grid only while this is genmMgrView.Triggers.
    ''' </summary>
    Private mvenmCurrentView As genmMgrView = Nothing
    Private mblnShowFutureFeatures As Boolean = False

    Private mvenmExperienceLevel As genmExperienceLevel = Nothing

    Private mvenmDiagnosticToolsMode As genmDiagToolsMode = Nothing
    Private mblnDiagModeChanged As Boolean = False
    Private mblnFutureFeatureChanged As Boolean = False
    Private mblnExperienceLevelChanged As Boolean = False
    Private mblnAddButtonHovered As Boolean = False
    ''' <summary>
    ''' True while diagnostic tools are in any mode but Off; ResetGrid then adds the ID column and
    ''' RefreshView fills it.
    ''' </summary>
    Private mblnShowId As Boolean = False
    ''' <summary>
    ''' Set by MouseDown and cleared on MouseLeave or after an add click; OnPaint draws the pressed
    ''' color while it is set and the add button is active.
    ''' </summary>
    Private mblnMouseDown As Boolean = False
    Private mblnRightClick As Boolean = False

    ''' <summary>
    ''' Menu of trigger types opened by the add button, Nothing while closed; WithEvents so its
    ''' LostFocus, MouseLeave and ActionSelected reach the handlers here.
    ''' </summary>
    Private WithEvents mobjRichMenu As ValleMex.ucRichMenu = Nothing
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Configures the grid and the header text format once; Session, Theme and the image list
    ''' arrive later through properties.
    ''' </summary>
    Public Sub New()

        On Error GoTo ErrorHandler

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' ResizeRedraw repaints the whole control on resize because the add button square and
        ' header width follow the client width; double buffering keeps those repeated header
        ' paints from flickering.
        Me.ResizeRedraw = True

        Me.DoubleBuffered = True

        With ucGrid1
            .BorderThickness = 0
            .HeaderHeight = mintHEADER_HEIGHT
            .RowPadding = 5
            .MultiSelect = True
            .ShowNotes = True
            .EnableIcons()
            .VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Right
            .GridMode = ValleMex.ucGrid.menmGridMode.Edit
        End With


        ' LineLimit lays out only whole lines and EllipsisCharacter trims the title with an
        ' ellipsis, so a long title in the 41-pixel header is cut short rather than spilling out.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter

        ' On Error Resume Next before Exit Sub keeps the handler below from running on the normal
        ' path. The handler keeps the error values, and Resume Next continues with the statement
        ' after the one that failed, so one failed grid setting does not stop the rest of the
        ' setup.
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        Resume Next
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub ucTriggerView_FTMgr_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String

        With ucGrid1
            ' The grid fills everything under the header: an 800 x 600 client gives a grid at (0,
            ' 41) sized 800 x 559.
            .SetBounds(0, mintHEADER_HEIGHT, Me.ClientSize.Width, Me.ClientSize.Height - mintHEADER_HEIGHT)
        End With

        Me.Invalidate()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub ucTriggerView_FTMgr_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String


        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Paints in layers, each over the last: background, header band, header icon and title, add
    ''' button highlight and icon, then a translucent overlay below the header when disabled, and a
    ''' full blackout while the rich menu is open.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        Dim intEstimatedWidth As Integer = 0
        Dim intHeight As Integer = 0
        Dim strTitle As String = String.Empty
        Dim intWidth As Integer = Me.ClientSize.Width
        Dim intButtonLeft As Integer = 0
        Dim intButtonTop As Integer = 0
        Dim intIconLeft As Integer = 0
        Dim intTopOfText As Integer = 0

        On Error GoTo ErrorHandler

        If mblnRedraw = False Then Exit Sub
        MyBase.OnPaint(e)

        With Me.ClientRectangle
            intEstimatedWidth = .Width
            intHeight = .Height
        End With
        Dim mpntMouseCoordinates As Point = Me.PointToClient(MousePosition)

        ' The title comes from the session's language table; painting before Session is set raises
        ' an error that the handler logs before continuing with an empty title.
        strTitle = mobjSession.Lang("UC_TRIGGERITEM_HEADER")

        With e.Graphics
            .SmoothingMode = SmoothingMode.HighSpeed

            mobjBrush.Color = Me.BackColor
            .FillRectangle(mobjBrush, Me.ClientRectangle)


            ' Without a theme the header falls back to a fixed color; with one it follows
            ' SecondaryHeaderBackcolor.
            If mobjTheme Is Nothing Then
                mobjBrush.Color = Color.FromArgb(54, 169, 224)
            Else
                mobjBrush.Color = mobjTheme.SecondaryHeaderBackcolor
            End If

            .FillRectangle(mobjBrush, 0, 0, Me.ClientSize.Width, mintHEADER_HEIGHT)


            intIconLeft = mintHEADERICONLEFT
            With mobjMainImageList
                Dim intIndex As Integer = 0
                If .Images.IndexOfKey(mstrTRIGGERS_ICON_KEY) >= 0 Then
                    intIndex = .Images.IndexOfKey(mstrTRIGGERS_ICON_KEY)
                    ' Centers the icon vertically; a 24-pixel-high icon gives Floor((41 - 24) / 2)
                    ' = 8.
                    intButtonTop = CInt(Math.Floor((mintHEADER_HEIGHT - .Images.Item(intIndex).Height) / 2))
                    intButtonLeft = mintHEADERICONLEFT
                    intIconLeft = intIconLeft + (.Images.Item(intIndex).Width + mintHEADERICONBUFFER)
                    .Draw(e.Graphics, intButtonLeft, intButtonTop, .Images.IndexOfKey(mstrTRIGGERS_ICON_KEY))
                End If

            End With

            mobjBrush.Color = Color.White
            Dim objTitleFont As New Font("Segoe UI", 10)
            Dim sizFont As New SizeF(.MeasureString(strTitle, objTitleFont))
            ' Ceiling is applied to the difference before halving, and the quotient is rounded
            ' again when stored in the Integer: a measured height of 19.5 gives Ceiling(21.5) =
            ' 22, halved to 11.
            intTopOfText = Math.Ceiling(mintHEADER_HEIGHT - sizFont.Height) / 2
            .DrawString(strTitle, objTitleFont, mobjBrush, New Rectangle(intIconLeft, intTopOfText, intWidth - 4, mintHEADER_HEIGHT), mobjStringFormat_HeaderText)
            objTitleFont.Dispose()

            ' Rebuilt on each paint so it tracks resizes; for an 800-pixel client the square runs
            ' from x = 759 to 800.
            mrectAddButtonHotspot = New Rectangle(Me.ClientSize.Width - mintHEADER_HEIGHT, 0, mintHEADER_HEIGHT, mintHEADER_HEIGHT)
            If mobjTheme Is Nothing Then
                mobjBrush.Color = Color.Transparent
            Else

                ' The button is highlighted only while it is the active one, and a pressed mouse
                ' takes precedence over hover; without a theme it stays transparent.
                If (mblnButtonHovered Or mblnMouseDown) AndAlso mstrActiveButton_Name = mstrADDBUTTON_NAME Then
                    If mblnMouseDown Then
                        mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorDown
                    Else
                        mobjBrush.Color = mobjTheme.SecondaryHeaderButtonBackcolorHovered
                    End If
                Else
                    mobjBrush.Color = Color.Transparent
                End If


            End If


            ' Transparent is skipped rather than filled, so the header band shows through.
            If mobjBrush.Color <> Color.Transparent Then
                .FillRectangle(mobjBrush, mrectAddButtonHotspot)
            End If

            .SmoothingMode = SmoothingMode.HighQuality
            ' The bitmap copy supplies only the icon's width and height to center it in the
            ' square; for a 16-pixel icon the left edge is 759 + Ceiling(12.5) = 772.
            Dim objHomeButton As New Bitmap(mobjMainImageList.Images.Item(mstrTRIGGERS_ADDICON_KEY))
            With mobjMainImageList
                .Draw(e.Graphics, mrectAddButtonHotspot.Left + Math.Ceiling((mintHEADER_HEIGHT - objHomeButton.Width) / 2), mrectAddButtonHotspot.Top + Math.Ceiling((mintHEADER_HEIGHT - objHomeButton.Height) / 2), .Images.IndexOfKey(mstrTRIGGERS_ADDICON_KEY))
            End With
            .SmoothingMode = SmoothingMode.HighSpeed
            intWidth = intWidth - mrectAddButtonHotspot.Width
            objHomeButton.Dispose()
            objHomeButton = Nothing

            ' Dims the grid area with alpha 200 over the side bar color while the header keeps
            ' full strength.
            If Not Me.Enabled Then
                mobjBrush.Color = Color.FromArgb(200, mobjTheme.SideBarBackcolor)
                .FillRectangle(mobjBrush, 0, mintHEADER_HEIGHT, intEstimatedWidth, intHeight)
            End If

            ' The blackout covers the whole client, header included, and the grid is told to black
            ' itself out as well; the BlackedOut setter's Invalidate is what brings painting here.
            If mblnBlackedOut Then
                mobjBrush.Color = mobjTheme.BlackoutColor
                .FillRectangle(mobjBrush, Me.ClientRectangle)
                With ucGrid1
                    .BlackedOut = True
                End With
            Else
                With ucGrid1
                    .BlackedOut = False
                End With
            End If

        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' With blnInterceptKeyPress left False, every key goes on to the base processing; returning
    ''' True would swallow the key.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Dim blnInterceptKeyPress As Boolean = False

        On Error GoTo ErrorHandler

        On Error Resume Next
        If blnInterceptKeyPress Then
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Set by ShowRichMenu and HideRichMenu; the repaint it requests applies the overlay and passes
    ''' the state on to the grid.
    ''' </summary>
    Public Property BlackedOut() As Boolean
        Get
            Return mblnBlackedOut
        End Get
        Set(ByVal value As Boolean)
            mblnBlackedOut = value
            Me.Invalidate()
        End Set
    End Property
    Public Property Bots As CBots
        Get
            Return mobjBots
        End Get
        Set(value As CBots)
            mobjBots = value
        End Set
    End Property
    ''' <summary>
    ''' An unchanged value is ignored; a change only repaints, and rows are not reloaded until
    ''' RefreshView runs while the view is Triggers.
    ''' </summary>
    Public Property CurrentMgrView() As genmMgrView
        Get
            Return mvenmCurrentView
        End Get
        Set(ByVal venmMgrView As genmMgrView)
            If venmMgrView = mvenmCurrentView Then Exit Property
            mvenmCurrentView = venmMgrView
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Syncs the diagnostic mode at once when the new object's mode differs from the last mode
    ''' seen, which can add or remove the ID column; on error this setter jumps to ExitHere instead
    ''' of resuming.
    ''' </summary>
    Public Property Diag() As CDiag
        Get
            Return mobjDiag
        End Get
        Set(ByVal value As CDiag)
            On Error GoTo ErrorHandler
            Dim intErrNum As Integer
            Dim strErrDesc As String

            mobjDiag = value
            If mobjDiag IsNot Nothing Then
                If mobjDiag.DiagToolsMode <> mvenmDiagnosticToolsMode Then Handled_DiagnosticModeChanged(mobjDiag.DiagToolsMode)
            End If

ExitHere:
            On Error Resume Next
            Exit Property
ErrorHandler:
            intErrNum = Err.Number
            strErrDesc = Err.Description
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            GoTo ExitHere
        End Set
    End Property
    ''' <summary>
    ''' Sets the change flag and repaints only when the level actually changes.
    ''' </summary>
    Public Property ExperienceLevel() As genmExperienceLevel
        Get
            Return mvenmExperienceLevel
        End Get
        Set(ByVal venmExperienceLevel As genmExperienceLevel)
            On Error GoTo ErrorHandler
            Dim intErrNum As Integer
            Dim strErrDesc As String

            If mvenmExperienceLevel = venmExperienceLevel Then Exit Property

            mvenmExperienceLevel = venmExperienceLevel
            mblnExperienceLevelChanged = True

            Me.Invalidate()

            On Error Resume Next
            Exit Property
ErrorHandler:
            intErrNum = Err.Number
            strErrDesc = Err.Description
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property
    Public ReadOnly Property Grid() As ValleMex.ucGrid
        Get
            Return ucGrid1
        End Get
    End Property
    ''' <summary>
    ''' Also hands the list to the grid, so grid icons and header icons come from one list.
    ''' </summary>
    Public Property MainImageList() As ImageList
        Get
            Return mobjMainImageList
        End Get
        Set(value As ImageList)
            mobjMainImageList = value
            ucGrid1.MainImageList = mobjMainImageList
        End Set
    End Property

    ''' <summary>
    ''' Read by ShowRichMenu to keep the menu panel left of the main navigation bar.
    ''' </summary>
    Public Property MainNavBarWidth() As Integer
        Get
            Return mintNavBarWidth
        End Get
        Set(value As Integer)
            mintNavBarWidth = value
        End Set
    End Property

    Public Property MgrConfig As CMgrConfig
        Get
            Return mobjMgrConfig
        End Get
        Set(value As CMgrConfig)
            mobjMgrConfig = value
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
    ''' <summary>
    ''' Pulls every shared object from the session before SetupGrid, because ResetGrid and
    ''' RefreshView read the session, the trigger list and the language engine. The fields are
    ''' assigned directly, so the Diag and Theme setters' extra steps do not run here, though the
    ''' WithEvents fields still attach their handlers.
    ''' </summary>
    Public Property Session As FOXSession.CMgrSession
        Get
            Return mobjSession
        End Get
        Set(ByVal objSession As FOXSession.CMgrSession)
            On Error GoTo ErrorHandler
            Dim intErrNum As Integer
            Dim strErrDesc As String

            mobjSession = objSession
            If mobjSession IsNot Nothing Then
                With mobjSession
                    ucGrid1.LanguageEngine = .LanguageEngine
                    mobjDiag = .Diag
                    mobjTriggerItems = .TriggerItems
                    mobjMgrConfig = .MgrConfig
                    mobjMainImageList = .MainImageList
                    mobjTheme = .Theme
                    mobjQueueItems = .QueueItems
                    mobjBots = .Bots
                End With
                ' Nothing is rebuilt when the session is Nothing, so the grid keeps whatever it
                ' showed before.
                SetupGrid()
            End If
            On Error Resume Next
            Exit Property
ErrorHandler:
            intErrNum = Err.Number
            strErrDesc = Err.Description
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property
    ''' <summary>
    ''' Sets the change flag and repaints only when the value actually changes.
    ''' </summary>
    Public Property ShowFutureFeatures() As Boolean
        Get
            Return mblnShowFutureFeatures
        End Get
        Set(ByVal value As Boolean)
            On Error GoTo ErrorHandler
            Dim intErrNum As Integer
            Dim strErrDesc As String

            If mblnShowFutureFeatures = value Then Exit Property
            mblnShowFutureFeatures = value

            mblnFutureFeatureChanged = True

            Me.Invalidate()

            On Error Resume Next
            Exit Property
ErrorHandler:
            intErrNum = Err.Number
            strErrDesc = Err.Description
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Reapplies colors to this control, the grid and any open menu, then repaints the header.
    ''' </summary>
    Private Sub mobjTheme_ThemeChanged() Handles mobjTheme.ThemeChanged
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String

        ApplyTheme()
        Me.Invalidate()


        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Write-only; assigning runs ApplyTheme at once, and the WithEvents field makes later
    ''' ThemeChanged events do the same.
    ''' </summary>
    Public WriteOnly Property Theme() As FOXThemes.CTheme
        Set(ByVal objTheme As FOXThemes.CTheme)
            On Error GoTo ErrorHandler
            Dim intErrNum As Integer
            Dim strErrDesc As String

            mobjTheme = objTheme
            ApplyTheme()

            On Error Resume Next
            Exit Property
ErrorHandler:
            intErrNum = Err.Number
            strErrDesc = Err.Description
            MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

#End Region

#Region "Methods"


    ''' <summary>
    ''' BackColor comes from the theme's PrimaryHeaderForecolor, or a fixed color without a theme,
    ''' and OnPaint fills the background with it. The theme, possibly Nothing, goes to the grid and
    ''' to the rich menu only while one is open.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String

        If mobjTheme IsNot Nothing Then
            Me.BackColor = mobjTheme.PrimaryHeaderForecolor
        Else
            Me.BackColor = Color.FromArgb(30, 143, 199)
        End If

        With ucGrid1
            .Theme = mobjTheme
        End With


        If Not mobjRichMenu Is Nothing Then
            With mobjRichMenu
                .Theme = mobjTheme
            End With
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Shows the file trigger form modally for a new trigger and returns True with objTriggerItem
    ''' filled only when the user confirms with OK; on cancel objTriggerItem is left as passed. The
    ''' form is disposed at ExitHere on every path.
    ''' </summary>
    Public Function ShowAddFileTriggerForm(ByRef objTriggerItem As DraroRa.CTriggerItem) As Boolean
        Dim frmTrigger As frmTrigger_File = Nothing

        On Error GoTo ErrorHandler

        ShowAddFileTriggerForm = False

        frmTrigger = New frmTrigger_File
        With frmTrigger
            .Session = mobjSession
            .TriggerType = FOXEnum.genmMgrTriggerType.File_Trigger
            .Triggers = mobjTriggerItems
            .ShowDialog(Me)

            If Not .DialogResult = Windows.Forms.DialogResult.OK Then GoTo ExitHere
            objTriggerItem = frmTrigger.TriggerItem
            ShowAddFileTriggerForm = True

        End With

ExitHere:
        On Error Resume Next
        If frmTrigger IsNot Nothing Then frmTrigger.Dispose() : frmTrigger = Nothing
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Same flow as ShowAddFileTriggerForm, using the idle trigger form and type.
    ''' </summary>
    Public Function ShowAddIdleTriggerForm(ByRef objTriggerItem As DraroRa.CTriggerItem) As Boolean
        Dim frmTrigger As frmTrigger_Idle = Nothing

        On Error GoTo ErrorHandler

        ShowAddIdleTriggerForm = False

        frmTrigger = New frmTrigger_Idle
        With frmTrigger
            .Session = mobjSession
            .TriggerType = FOXEnum.genmMgrTriggerType.Idle_Trigger
            .Triggers = mobjTriggerItems
            .ShowDialog(Me)

            If Not .DialogResult = Windows.Forms.DialogResult.OK Then GoTo ExitHere
            objTriggerItem = frmTrigger.TriggerItem
            ShowAddIdleTriggerForm = True

        End With

ExitHere:
        On Error Resume Next
        If frmTrigger IsNot Nothing Then frmTrigger.Dispose() : frmTrigger = Nothing
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Adds a trigger in four stages: collect it from the type's form, reject a name already in
    ''' use, save it through the manager config to obtain its ID, then add it to the shared
    ''' collection and rebuild the grid with the new row selected. intTRACE_INDENT only sets the
    ''' indent of trace lines.
    ''' </summary>
    Public Sub DoCmd_AddTrigger(ByVal venmTriggerType As genmMgrTriggerType, ByVal intTRACE_INDENT As Integer)
        Dim objNewTrigger As CTriggerItem = Nothing
        Dim objExistingTrigger As CTriggerItem = Nothing
        Dim intNextID As Integer = 0
        Dim blnTriggerIdAlreadyExists As Boolean = False
        Dim blnSuccess As Boolean = False

        On Error GoTo ErrorHandler

        ' Only the file and idle types open a form; the method stops when the user cancels.
        If venmTriggerType = genmMgrTriggerType.File_Trigger Then
            If Me.ShowAddFileTriggerForm(objNewTrigger) = False Then Exit Sub

        ElseIf venmTriggerType = genmMgrTriggerType.Idle_Trigger Then
            If Me.ShowAddIdleTriggerForm(objNewTrigger) = False Then Exit Sub
        End If

        ' Names are compared trimmed and upper-cased, so " Backup " matches "BACKUP"; a match
        ' selects the existing row instead of saving a second trigger.
        For Each objExistingTrigger In mobjTriggerItems.Values
            If objExistingTrigger.TriggerItemName.Trim.ToUpper = objNewTrigger.TriggerItemName.Trim.ToUpper Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Trigger(" & objNewTrigger.TriggerItemName & ") already EXISTS in the current list of available Triggers.", intTRACE_INDENT)
                End If
                RefreshView(True, False, 0, True, objExistingTrigger.TriggerItemID, False)
                Exit Sub
            End If
        Next

        If venmTriggerType = FOXEnum.genmMgrTriggerType.File_Trigger Then
            ' The config save returns success, the new ID in intNextID and whether that ID already
            ' existed; either failure stops before the collection changes.
            blnSuccess = mobjMgrConfig.SaveFileTriggerAndGetTriggerID(objNewTrigger, intNextID, blnTriggerIdAlreadyExists)

        ElseIf venmTriggerType = FOXEnum.genmMgrTriggerType.Idle_Trigger Then
            blnSuccess = mobjMgrConfig.SaveIdleTriggerAndGetTriggerID(objNewTrigger, intNextID, blnTriggerIdAlreadyExists)
        End If


        If Not blnSuccess Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Add Trigger (" & objNewTrigger.TriggerItemName & ") to tblTriggers Table in FTManager.mdb -> Abort", intTRACE_INDENT, 0, True)
            End If
            Exit Sub
        End If

        If blnTriggerIdAlreadyExists Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FoxBot Trigger(" & objNewTrigger.TriggerItemName & ") already exists in tblTriggers! -> Abort", intTRACE_INDENT, 0, True)
            End If
            MsgBox("Trigger failed to be added.", MsgBoxStyle.Exclamation, "Warning")
            Exit Sub
        End If

        ' The ID must be set before AddTrigger and before RefreshView looks the row up by ID.
        objNewTrigger.TriggerItemID = intNextID
        ' A new idle trigger starts with both idle counters at -1 and its job state Idle.
        If objNewTrigger.TriggerType = genmMgrTriggerType.Idle_Trigger Then
            objNewTrigger.CurrentIdleTimeLogged = -1
            objNewTrigger.LastIdleTimeLogged = -1
            objNewTrigger.TriggerJobRunState = genmTriggerJobRunState.Idle
        End If

        ' Disabled triggers are stored but neither armed nor subscribed. Enabled ones are armed,
        ' get HandleTriggerItemRunJobs on their run event, and the collection raises its added
        ' event after insertion.
        If objNewTrigger.Disabled Then
            mobjTriggerItems.AddTrigger(objNewTrigger)
        Else
            objNewTrigger.TriggerItemRunState = genmTriggerItemRunState.Armed
            AddHandler objNewTrigger.RunTriggerItemJobs, AddressOf HandleTriggerItemRunJobs
            mobjTriggerItems.AddTrigger(objNewTrigger)
            mobjTriggerItems.RaiseEvent_AddedTriggerItem()
        End If

        ' Reselects the new trigger by its ID once the rows are rebuilt.
        RefreshView(True, False, 0, True, intNextID, False)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Deletes the first selected row's trigger after a Yes/No prompt that defaults to No. Before
    ''' removal, DoCmd_SetTriggerStatus(True) disables that same selected trigger, detaching its run
    ''' handler and raising TriggerItemDisabled. The trigger leaves the in-memory collection only
    ''' after the config removal succeeds.
    ''' </summary>
    Public Sub DoCmd_DeleteTrigger()
        Dim intGridRowIndex As Integer = 0
        Dim intTriggerID As Integer = 0
        Dim objSelectedTrigger As CTriggerItem = Nothing
        Dim strTriggerName As String = String.Empty

        On Error GoTo ErrorHandler

        ' No selection means nothing to delete.
        If ucGrid1.SelectedRows Is Nothing OrElse ucGrid1.SelectedRows.Count = 0 Then
            Exit Sub
        End If

        With ucGrid1
            ' Only the first selected row is used, even when several rows are selected.
            intGridRowIndex = .SelectedRows.Item(0)
            objSelectedTrigger = .GetRowTag(intGridRowIndex)


            With objSelectedTrigger
                intTriggerID = .TriggerItemID
                strTriggerName = .TriggerItemName
            End With
        End With

        If MsgBox("Are you sure you want to delete the """ & strTriggerName & """ trigger?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Warning") <> MsgBoxResult.Yes Then Exit Sub

        'Not sure when this is supposed to happen, but ok...
        Me.DoCmd_SetTriggerStatus(True)

        If Not mobjMgrConfig.RemoveTrigger(objSelectedTrigger) Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Trigger with name " & strTriggerName & " Failed to be removed from FTManager.mdb.", 1, 0, True)
            End If
        Else
            'Success, the trigger has been either disabled, or removed from the tblTriggers db table.
            If mobjTriggerItems.ContainsKey(intTriggerID) Then mobjTriggerItems.RemoveByKey(intTriggerID)
            ' Keeps the selection near the deleted position: deleting row 5 of 5 leaves 4 rows, so
            ' RefreshView falls back to selecting the last row, 4.
            RefreshView(True, True, intGridRowIndex)
        End If


ExitHere:
        On Error Resume Next
        If objSelectedTrigger IsNot Nothing Then objSelectedTrigger.Dispose() : objSelectedTrigger = Nothing
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' blnTriggerStatus is the Disabled value: True disables and False enables. The command works
    ''' on the first selected grid row and applies the flag through SetTriggerStatus. Enabling then
    ''' arms the trigger and attaches HandleTriggerItemRunJobs, while disabling detaches it and
    ''' raises TriggerItemDisabled. Finally the grid is rebuilt with that trigger selected.
    ''' </summary>
    Public Sub DoCmd_SetTriggerStatus(ByVal blnTriggerStatus As Boolean)
        Dim intTriggerID As Integer = 0
        Dim objSelectedTrigger As CTriggerItem = Nothing

        Dim intGridRowIndex As Integer = 0
        Dim strTriggerName As String = String.Empty
        Dim strSubItemText As String = String.Empty

        On Error GoTo ErrorHandler


        With ucGrid1
            intGridRowIndex = .SelectedRows.Item(0)
            objSelectedTrigger = .GetRowTag(intGridRowIndex)
            Dim venmTriggerType As genmMgrTriggerType
            With objSelectedTrigger
                venmTriggerType = .TriggerType
                intTriggerID = .TriggerItemID
                strTriggerName = .TriggerItemName
            End With
        End With

        If Not SetTriggerStatus(objSelectedTrigger, blnTriggerStatus) Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Disable Trigger (" & objSelectedTrigger.TriggerItemName & ") -> Abort", 0, 0, True)
            End If
            Exit Sub

        Else
            If Not blnTriggerStatus Then
                objSelectedTrigger.TriggerItemRunState = genmTriggerItemRunState.Armed
                AddHandler objSelectedTrigger.RunTriggerItemJobs, AddressOf HandleTriggerItemRunJobs
                mobjTriggerItems.RaiseEvent_AddedTriggerItem()
            Else
                RemoveHandler objSelectedTrigger.RunTriggerItemJobs, AddressOf HandleTriggerItemRunJobs
                RaiseEvent TriggerItemDisabled(objSelectedTrigger)
            End If
            RefreshView(True, False, 0, True, intTriggerID, False)
        End If


        On Error Resume Next
        objSelectedTrigger = Nothing
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Sets Disabled on the collection's item with the same ID and saves it through the manager
    ''' config. A trigger whose ID is not in the collection is left unchanged. The result is True
    ''' whenever the method reaches its end, and a failed config save is only traced.
    ''' </summary>
    Public Function SetTriggerStatus(ByRef objSelectedTrigger As CTriggerItem, ByVal blnTriggerStatus As Boolean) As Boolean
        Dim frmTrigger As New frmTrigger_File
        Dim intTriggerID As Integer = 0
        Dim strTriggerName As String = String.Empty
        Dim strSubItemText As String = String.Empty

        On Error GoTo ErrorHandler

        SetTriggerStatus = False

        intTriggerID = objSelectedTrigger.TriggerItemID

        If mobjTriggerItems.ContainsKey(intTriggerID) Then
            ' The in-memory flag is set before the save, so it holds whether or not the save
            ' succeeds.
            mobjTriggerItems.Item(intTriggerID).Disabled = blnTriggerStatus

            If Not mobjMgrConfig.SetTriggerStatus(mobjTriggerItems.Item(intTriggerID), blnTriggerStatus) Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Save Trigger " & mobjTriggerItems.Item(intTriggerID).TriggerItemID.ToString() & "'s edited Values", 1, 0, True)
                End If
            End If
        End If
        SetTriggerStatus = True


        On Error Resume Next
        If frmTrigger IsNot Nothing Then frmTrigger.Dispose() : frmTrigger = Nothing
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Function

    ''' <summary>
    ''' Edits the first selected trigger in its type's form. A cancel or a failure ends without
    ''' refreshing, and the trace line is written only for failures, not for cancels. After an idle
    ''' edit the idle counters are reset as for a new idle trigger. If the Disabled flag changed,
    ''' DoCmd_SetTriggerStatus applies it so the run handler and events match; the grid is then
    ''' rebuilt with the trigger selected.
    ''' </summary>
    Public Sub DoCmd_EditTrigger()
        Dim intTriggerID As Integer = 0
        Dim objSelectedTrigger As CTriggerItem = Nothing

        Dim intGridRowIndex As Integer = 0
        Dim strTriggerName As String = String.Empty
        Dim strSubItemText As String = String.Empty

        Dim venmTriggerType As genmMgrTriggerType = Nothing
        Dim blnDisableState As Boolean = False
        Dim blnEditCancelled As Boolean = False

        On Error GoTo ErrorHandler
        Dim objGrid As ValleMex.ucGrid = ucGrid1

        With objGrid
            intGridRowIndex = .SelectedRows.Item(0)
            objSelectedTrigger = .GetRowTag(intGridRowIndex)
            ' Disabled state before the edit, compared afterwards to detect a toggle made in the
            ' form.
            blnDisableState = objSelectedTrigger.Disabled
            With objSelectedTrigger
                venmTriggerType = .TriggerType
                intTriggerID = .TriggerItemID
                strTriggerName = .TriggerItemName
            End With
        End With

        If venmTriggerType = FOXEnum.genmMgrTriggerType.File_Trigger Then
            If Not EditFileTrigger(objSelectedTrigger, blnEditCancelled) Then
                If Not blnEditCancelled Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Edit Trigger (" & objSelectedTrigger.TriggerItemName & ") -> Abort", 0, 0, True)
                    End If
                End If
                Exit Sub
            End If

        ElseIf venmTriggerType = FOXEnum.genmMgrTriggerType.Idle_Trigger Then
            If Not EditIdleTrigger(objSelectedTrigger, blnEditCancelled) Then
                If Not blnEditCancelled Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Edit Trigger (" & objSelectedTrigger.TriggerItemName & ") -> Abort", 0, 0, True)
                    End If
                End If
                Exit Sub
            End If

            objSelectedTrigger.CurrentIdleTimeLogged = -1
            objSelectedTrigger.LastIdleTimeLogged = -1
            objSelectedTrigger.TriggerJobRunState = genmTriggerJobRunState.Idle

        End If

        If Not blnDisableState = objSelectedTrigger.Disabled Then
            ' Called with the new value, so a trigger disabled in the form arrives here as True.
            Call DoCmd_SetTriggerStatus(objSelectedTrigger.Disabled)
        End If

        RefreshView(True, False, 0, True, intTriggerID, False)

        On Error Resume Next
        objSelectedTrigger = Nothing
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Preloads the form with every file trigger field, and on OK writes the returned values onto
    ''' the collection's item with the same ID and saves them through the manager config. It returns
    ''' False with blnEditCancelled True on cancel. After OK it returns True even when the ID is not
    ''' in the collection or the save fails, which is only traced.
    ''' </summary>
    Public Function EditFileTrigger(ByRef objSelectedTrigger As CTriggerItem, ByRef blnEditCancelled As Boolean) As Boolean
        Dim frmTrigger As New frmTrigger_File
        Dim intTriggerID As Integer = 0
        Dim strTriggerName As String = String.Empty
        Dim strSubItemText As String = String.Empty

        On Error GoTo ErrorHandler

        EditFileTrigger = False

        Dim venmTriggerType As genmMgrTriggerType = objSelectedTrigger.TriggerType
        intTriggerID = objSelectedTrigger.TriggerItemID
        strTriggerName = objSelectedTrigger.TriggerItemName

        With frmTrigger
            .Session = mobjSession
            .TriggerIDToEdit = intTriggerID
            .Mode = genmFormMode.Edit
            .JobIDs = objSelectedTrigger.JobIDs

            .Disabled = objSelectedTrigger.Disabled
            .TriggerType = objSelectedTrigger.TriggerType
            .TriggerName = objSelectedTrigger.TriggerItemName
            .Notes = objSelectedTrigger.Notes
            .FilesToLookFor = objSelectedTrigger.FilesToLookFor
            .FolderToLookIn = objSelectedTrigger.FolderToLookIn
            .FolderToMoveTo = objSelectedTrigger.FolderToMoveTo
            .Triggers = mobjTriggerItems
            .MappedVariable = objSelectedTrigger.MappedVariable

            ' Shown without an owner window, unlike the add forms.
            .ShowDialog()
            If .DialogResult = Windows.Forms.DialogResult.OK Then
                If mobjTriggerItems.ContainsKey(intTriggerID) Then
                    mobjTriggerItems.Item(intTriggerID).TriggerItemName = .TriggerName
                    mobjTriggerItems.Item(intTriggerID).JobIDs = .JobIDs
                    mobjTriggerItems.Item(intTriggerID).FilesToLookFor = .FilesToLookFor
                    mobjTriggerItems.Item(intTriggerID).FolderToLookIn = .FolderToLookIn
                    mobjTriggerItems.Item(intTriggerID).FolderToMoveTo = .FolderToMoveTo
                    mobjTriggerItems.Item(intTriggerID).Disabled = .Disabled
                    mobjTriggerItems.Item(intTriggerID).MappedVariable = .MappedVariable
                    mobjTriggerItems.Item(intTriggerID).Notes = .Notes

                    If Not mobjMgrConfig.SaveEditedFileTriggerValues(mobjTriggerItems.Item(intTriggerID)) Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Save Trigger " & mobjTriggerItems.Item(intTriggerID).TriggerItemID.ToString() & "'s edited Values", 1, 0, True)
                        End If
                    End If
                End If
            Else
                blnEditCancelled = True
                GoTo ExitHere

            End If
        End With
        EditFileTrigger = True


ExitHere:
        On Error Resume Next
        If frmTrigger IsNot Nothing Then frmTrigger.Dispose() : frmTrigger = Nothing
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Same flow as EditFileTrigger, carrying the idle time and its type instead of the file and
    ''' folder fields, and saving through SaveEditedIdleTriggerValues.
    ''' </summary>
    Public Function EditIdleTrigger(ByRef objSelectedTrigger As CTriggerItem, ByRef blnEditCancelled As Boolean) As Boolean
        Dim frmTrigger As New frmTrigger_Idle
        Dim intTriggerID As Integer = 0
        Dim strTriggerName As String = String.Empty
        Dim strSubItemText As String = String.Empty

        On Error GoTo ErrorHandler

        EditIdleTrigger = False

        Dim venmTriggerType As genmMgrTriggerType = objSelectedTrigger.TriggerType
        intTriggerID = objSelectedTrigger.TriggerItemID
        strTriggerName = objSelectedTrigger.TriggerItemName

        With frmTrigger
            .Session = mobjSession
            .TriggerIDToEdit = intTriggerID
            .Mode = genmFormMode.Edit
            .JobIDs = objSelectedTrigger.JobIDs

            .Disabled = objSelectedTrigger.Disabled
            .TriggerType = objSelectedTrigger.TriggerType
            .TriggerName = objSelectedTrigger.TriggerItemName
            .Notes = objSelectedTrigger.Notes
            .IdleTime = objSelectedTrigger.IdleTriggerTime
            .IdleTimeType = objSelectedTrigger.IdleTriggerTimeType
            .Triggers = mobjTriggerItems
            .MappedVariable = objSelectedTrigger.MappedVariable

            .ShowDialog()
            If .DialogResult = Windows.Forms.DialogResult.OK Then
                If mobjTriggerItems.ContainsKey(intTriggerID) Then
                    mobjTriggerItems.Item(intTriggerID).TriggerItemName = .TriggerName
                    mobjTriggerItems.Item(intTriggerID).JobIDs = .JobIDs
                    mobjTriggerItems.Item(intTriggerID).IdleTriggerTime = .IdleTime
                    mobjTriggerItems.Item(intTriggerID).IdleTriggerTimeType = .IdleTimeType
                    mobjTriggerItems.Item(intTriggerID).Disabled = .Disabled
                    mobjTriggerItems.Item(intTriggerID).MappedVariable = .MappedVariable
                    mobjTriggerItems.Item(intTriggerID).Notes = .Notes

                    If Not mobjMgrConfig.SaveEditedIdleTriggerValues(mobjTriggerItems.Item(intTriggerID)) Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Failed to Save Trigger " & mobjTriggerItems.Item(intTriggerID).TriggerItemID.ToString() & "'s edited Values", 1, 0, True)
                        End If
                    End If
                End If

            Else
                blnEditCancelled = True
                GoTo ExitHere

            End If
        End With
        EditIdleTrigger = True

ExitHere:
        On Error Resume Next
        If frmTrigger IsNot Nothing Then frmTrigger.Dispose() : frmTrigger = Nothing
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Asks for the trigger type in a modal picker, then passes it to DoCmd_AddTrigger with trace
    ''' indent 1. It exits early without a trigger collection and disposes the picker at ExitHere.
    ''' </summary>
    Public Sub DoCmd_AddTriggerByType()
        Dim frmTriggerType As frmTriggerType = Nothing
        Dim intTRACE_INDENT As Integer = 1
        On Error GoTo ErrorHandler

        If mobjTriggerItems Is Nothing Then Exit Sub
        frmTriggerType = New frmTriggerType
        With frmTriggerType
            .Session = mobjSession
            .ShowDialog(Me)
            If Not .DialogResult = Windows.Forms.DialogResult.OK Then GoTo ExitHere

            Call DoCmd_AddTrigger(.TriggerType, intTRACE_INDENT)
        End With

ExitHere:
        On Error Resume Next
        If frmTriggerType IsNot Nothing Then frmTriggerType.Dispose() : frmTriggerType = Nothing
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens the rich menu, then clears the pressed state so the next paint drops the pressed
    ''' color.
    ''' </summary>
    Private Sub HandleAddButton_Clicked()
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        ShowRichMenu()
        mblnMouseDown = False
        Me.Invalidate()


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Reached from the Diag setter and from the DiagToolsModeChanged event; a repeated mode or a
    ''' missing Diag does nothing. Otherwise the ID column is shown for any mode but Off, and
    ''' UpdateTriggerView rebuilds the columns and rows while keeping the selected row.
    ''' </summary>
    Private Sub Handled_DiagnosticModeChanged(ByVal venmDiagnostMode As FOXEnum.genmDiagToolsMode)
        On Error GoTo ErrorHandler

        If mvenmDiagnosticToolsMode = venmDiagnostMode Then Exit Sub
        If mobjDiag Is Nothing Then Exit Sub

        mblnDiagModeChanged = True
        mvenmDiagnosticToolsMode = venmDiagnostMode
        If Not mvenmDiagnosticToolsMode = FOXEnum.genmDiagToolsMode.Off Then
            mblnShowId = True
        Else
            mblnShowId = False
        End If
        UpdateTriggerView()

        Me.Invalidate()
        On Error Resume Next

        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Sub
    ''' <summary>
    ''' Attached to each enabled trigger's RunTriggerItemJobs event. objTriggerSource must be a
    ''' CTriggerItem, and it is matched by ID against the collection. Only a trigger still present
    ''' raises RunTriggerJobs, so a trigger already removed from the collection is ignored.
    ''' </summary>
    Public Sub HandleTriggerItemRunJobs(objTriggerSource As Object, e As EventArgs)
        Dim objSyncObj As New Object
        Dim objTriggerItem As CTriggerItem = Nothing
        On Error GoTo ErrorHandler

        SyncLock objSyncObj
            With Me.mobjTriggerItems
                If .ContainsKey(CType(objTriggerSource, CTriggerItem).TriggerItemID) Then
                    objTriggerItem = .Item(CType(objTriggerSource, CTriggerItem).TriggerItemID)
                End If
            End With
        End SyncLock

        If objTriggerItem Is Nothing Then Exit Sub

        RaiseEvent RunTriggerJobs(objTriggerItem)
        ' The jobs the trigger queued show in the manager's Running view, refreshed on its thread.
        If Me.InvokeRequired Then Me.BeginInvoke(New Action(Of genmMgrView)(AddressOf RaiseRefreshManagerView), genmMgrView.RunningView) Else RaiseRefreshManagerView(genmMgrView.RunningView)
        On Error Resume Next
        objSyncObj = Nothing
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next

    End Sub

    ''' <summary>
    ''' Target for BeginInvoke, so RefreshManagerView is raised on the control's thread.
    ''' </summary>
    Private Sub RaiseRefreshManagerView(ByVal venmMgrView As genmMgrView)
        RaiseEvent RefreshManagerView(venmMgrView)
    End Sub

    ''' <summary>
    ''' Handles SessionError from the CImport used in InitializeQueueItemDataBase, sending the
    ''' message and number to the session's trace when tracing is on.
    ''' </summary>
    Private Sub HandleSessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)
        On Error GoTo ErrorHandler


        If Not mobjSession.Diag Is Nothing Then
            If mobjSession.Diag.IsTraceOn Then mobjSession.Diag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strMsg)
        End If


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intMyErrNum As Integer = Err.Number
        Dim strMyErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intMyErrNum, strMyErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Removes, disposes and clears the menu, then lifts the blackout and raises
    ''' RichMenuToggle(False). The per-instance Static flag makes a nested call during teardown
    ''' return at once, such as one from the menu's LostFocus or MouseLeave handler. The flag is
    ''' cleared before the blackout and the event, so later calls work.
    ''' </summary>
    Private Sub HideRichMenu()
        Static staticIsBusy As Boolean = False
        Dim intErrNum As Integer
        Dim strErrDesc As String
        If staticIsBusy Then Exit Sub
        staticIsBusy = True

        On Error GoTo ErrorHandler

        If Not mobjRichMenu Is Nothing Then
            Me.Controls.Remove(mobjRichMenu)

            mobjRichMenu.Dispose()
            mobjRichMenu = Nothing
        End If

        staticIsBusy = False

        BlackedOut = False

        RaiseEvent RichMenuToggle(False)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears run marks in a queue item's database when CompletedRecordsOnStartUp is above 0, and
    ''' does nothing for a missing item or data engine. Without Diag, or with UnmarkQueueItemRecords
    ''' True, it unmarks without asking. With that setting False it asks the user, unless
    ''' blnSuppressMessages is set, in which case it also unmarks without asking.
    ''' </summary>
    Private Sub InitializeQueueItemDataBase(ByRef objQueueItem As CQueueItem, Optional blnSuppressMessages As Boolean = False)

        Dim objDBImport As New FOXControls.CImport
        Dim objCursor As System.Windows.Forms.Cursor = Cursor.Current
        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(Reflection.MethodBase.GetCurrentMethod())
        End If

        If objQueueItem Is Nothing OrElse objQueueItem.DataEng Is Nothing Then GoTo ExitHere

        With objQueueItem
            If .CompletedRecordsOnStartUp > 0 Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Before adding this QueueItem there are " & .CompletedRecordsOnStartUp.ToString() & " completed records in the database and blnSuppressMessages is " & blnSuppressMessages.ToString())
                End If

                If Not mobjDiag Is Nothing AndAlso mobjDiag.UnmarkQueueItemRecords = False Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "mobjDiag.UnmarkQueueItemRecords = " & mobjDiag.UnmarkQueueItemRecords & " -> Do NOT automatically Unmark all records in the Queue Item's Database")
                    End If

                    If Not blnSuppressMessages Then
                        If MsgBox("Some records have been run '" & .DataEng.DatabaseName & "'." & ControlChars.NewLine & "Would you like to unmark all records?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Warning") <> MsgBoxResult.Yes Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The User has chosen to Not unmark Records after being prompted")
                            End If
                            GoTo ExitHere
                        Else
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The User has chosen to UNMARK Records after being prompted")
                            End If
                        End If

                    End If


                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "mobjDiag.UnmarkQueueItemRecords = " & mobjDiag.UnmarkQueueItemRecords & " -> Automatically Unmark all records in the Queue Item's Database")
                    End If

                End If


                ' A closed database is opened through a CImport set up from the session, then
                ' unmarked, cleared and closed again; an already open one is cleared in place and
                ' left open. The wait cursor is shown only on the closed path and is restored at
                ' ExitHere.
                If Not .DataEng.IsOpen Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The database '" & .FullDataPath & "' is not OPEN!")
                    End If

                    objDBImport = New FOXControls.CImport

                    Cursor.Current = Cursors.WaitCursor

                    With objDBImport
                        .ControlCore = mobjSession
                        .CurrentUser = mobjSession.CurrentUser
                        .DataEng = objQueueItem.DataEng
                        .DataImport = mobjSession.DataImport
                        .EngineTokens = mobjSession.EngineTokens
                        .DemoMode = False
                    End With

                    ' Paired with the RemoveHandler at ExitHere, so the import object keeps no
                    ' link back to this control.
                    AddHandler objDBImport.SessionError, AddressOf Me.HandleSessionError

                    If objDBImport.OpenDatabase(mobjSession.FTWin32Helper.FinishPath(.DataEng.DatabasePath, .DataEng.DatabaseName), Nothing) Then
                        With .DataEng
                            .UnmarkRecords()
                            .ClearRPA_Result()
                            .CloseDatabase()
                        End With

                        ' The start-up count is zeroed after unmarking, so the item no longer
                        ' reports completed records.
                        .CompletedRecordsOnStartUp = 0
                        If .CompletedRecordsOnStartUp = 0 Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "SUCCESSFULLY unmarked All records!")
                            End If
                        Else
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FAILED to unmark all records.", 0, 0, True)
                            End If
                        End If
                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FAILED to open the database to UNMARK All records.", 0, 0, True)
                        End If
                    End If

                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "The database '" & .FullDataPath & "' is OPEN!")
                    End If
                    With .DataEng
                        .UnmarkRecords()
                        .ClearRPA_Result()
                    End With

                    .CompletedRecordsOnStartUp = 0
                    If .CompletedRecordsOnStartUp = 0 Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "SUCCESSFULLY unmarked All records!")
                        End If
                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "FAILED to unmark all records.", 0, 0, True)
                        End If
                    End If
                End If

            Else
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "There are NO MARKED records in the Database '" & .FullDataPath & "'.")
                End If

            End If
        End With 'objQueueItem

ExitHere:
        On Error Resume Next

        If Not objDBImport Is Nothing Then
            RemoveHandler objDBImport.SessionError, AddressOf Me.HandleSessionError
            objDBImport = Nothing
        End If

        Cursor.Current = objCursor
        objCursor = Nothing

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceExit(Reflection.MethodBase.GetCurrentMethod())
        End If
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Sub
    ''' <summary>
    ''' Builds a new menu on each call, closing any open one first. A trigger type is listed unless
    ''' its licensed feature permission is BlockUsage, and with none listed one placeholder item is
    ''' added. The menu is then placed, focused and shown over a blacked-out view. The Static flag
    ''' ignores a second call made while one is still running.
    ''' </summary>
    Public Sub ShowRichMenu()
        Static staticIsBusy As Boolean = False
        Dim intErrNum As Integer
        Dim strErrDesc As String
        If staticIsBusy Then Exit Sub
        staticIsBusy = True

        On Error GoTo ErrorHandler

        If Not mobjRichMenu Is Nothing Then Call HideRichMenu()

        mobjRichMenu = New ValleMex.ucRichMenu

        With mobjRichMenu
            .ControlCore = mobjSession
            .CurrentUser = mobjSession.CurrentUser
            .MainImageList = mobjMainImageList
            .Theme = mobjTheme
            .Header = mobjSession.Lang("UC_TRIGGER_HEADER")
            .PanelWidth = 400

            .LightIcon = "RICHICON_TRIGGER"
            .DarkIcon = "RICHICON_TRIGGER"

            ' Registers the header icon in the menu's 36x36 image list under the key used for both
            ' LightIcon and DarkIcon.
            .IconImagelist36x36.Images.Add("RICHICON_TRIGGER", My.Resources.RICHICON_TRIGGER)

            .ClearItems()

            ' Value is the feature's permission and FeatureID its identifier; both travel with the
            ' item and come back through ActionSelected, which checks them before adding.
            Dim venmFeaturePermissionID As FOXEnum.genmFeaturePermissionType2 = mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.File_Triggers).Value
            Dim venmFeatureId As FOXEnum.genmFeatureID = mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.File_Triggers).FeatureID

            If venmFeaturePermissionID <> genmFeaturePermissionType2.BlockUsage Then
                .AddItem(.CreateItem(genmMgrTriggerType.File_Trigger, mobjSession.Lang("UC_TRIGGERVIEW_FILETRIGGERNAME"), mobjSession.Lang("UC_TRIGGERVIEW_FILETRIGGERDESC"), venmFeaturePermissionID, venmFeatureId))
            End If

            venmFeaturePermissionID = mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.Idle_Triggers).Value
            venmFeatureId = mobjSession.LicenseActivationHelper.Edition.Features.ItemByFeatureID(FOXEnum.genmFeatureID.Idle_Triggers).FeatureID

            If venmFeaturePermissionID <> genmFeaturePermissionType2.BlockUsage Then
                .AddItem(.CreateItem(genmMgrTriggerType.Idle_Trigger, mobjSession.Lang("UC_TRIGGERVIEW_IDLETRIGGERNAME"), mobjSession.Lang("UC_TRIGGERVIEW_IDLETRIGGERDESC"), venmFeaturePermissionID, venmFeatureId))
            End If

            If .Items.Count = 0 Then
                ' Action 0 with NoFeature skips the permission check in
                ' mobjRichMenu_ActionSelected.
                .AddItem(.CreateItem(0, mobjSession.Lang("INFO_NO_TRIGGERS_AVAILABLE"), "", genmFeaturePermissionType2.BlockUsage, FOXEnum.genmFeatureID.NoFeature))
            End If


            Me.Controls.Add(mobjRichMenu)
            ' Right-aligns the panel left of the navigation bar, level with the grid top: with
            ' Right 1200, a 400-pixel menu and a 200-pixel bar, x = 600 and y = 41.
            .Location = New Point(Me.Right - .Width - MainNavBarWidth, ucGrid1.Top)
            .BringToFront()
            .Focus()
            .Refresh()

            BlackedOut = True
            RaiseEvent RichMenuToggle(True)
        End With

        staticIsBusy = False
        On Error Resume Next
        Exit Sub
ErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Opens a database for a job run. It returns Nothing when the path is in use by a queue item
    ''' that is not yet Completed, or when opening fails and the user declines to run anyway. Paths
    ''' match ordinally and so case-sensitively, so "A.mdb" and "a.mdb" count as different. If the
    ''' user chooses to run despite the failure, the unopened engine is still returned.
    ''' </summary>
    Public Function GetDatabase(ByVal strFullDatabasePath As String, ByVal venmSourceDatabaseType As genmDataSourceType) As CEngine_Database
        ' Recorded so the trace lines show which thread requested the database.
        Dim intThreadForJobRun As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Dim objCoreDatabase_ForJobRun As CEngine_Database = Nothing
        On Error GoTo ErrorHandler

        GetDatabase = Nothing

        For Each objQueueItem As CQueueItem In mobjQueueItems.Values
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), objQueueItem.Nickname & " Database Path -> " & objQueueItem.FullDataPath)
            End If
            If objQueueItem.QueueItemRunState <> FOXEnum.genmMgrQueueItemRunState.Completed Then
                If String.CompareOrdinal(strFullDatabasePath, objQueueItem.FullDataPath) = 0 Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Parameter Database Path -> " & strFullDatabasePath & " is A Match.")
                    End If

                    MsgBox("The QueueItem " & objQueueItem.Nickname & " is currently using the Database """ & strFullDatabasePath & """.", MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton2, "Warning")
                    Exit Function
                Else
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Parameter Database Path -> " & strFullDatabasePath & " is NOT A Match.")
                    End If
                End If

            End If

        Next
        objCoreDatabase_ForJobRun = New CEngine_Database
        With objCoreDatabase_ForJobRun
            .Diag = mobjDiag
            .SessionSettings = mobjSession.SessionSettings
            .RunSettings = mobjSession.RunSettings
            .MgrDatabase = True
        End With

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Bef -> GetDatabase(" & strFullDatabasePath & ")", , , , , , , intThreadForJobRun)
        End If
        objCoreDatabase_ForJobRun.GetDatabase(strFullDatabasePath, venmSourceDatabaseType, , True, False)
        ' Open errors are reported through the session's shared RunSettings error flag rather than
        ' a return value; the flag is cleared after tracing so a later call does not see this
        ' failure.
        If mobjSession.RunSettings.Error_Action.ErrorOccurred Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), mobjSession.RunSettings.Error_Action.ExtraErrorInfo, , , , , , , intThreadForJobRun)
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), mobjSession.RunSettings.Error_Action.ErrorNum, mobjSession.RunSettings.Error_Action.ErrorDesc)
            End If
            mobjSession.RunSettings.Error_Action.ErrorOccurred = False
        End If
        If objCoreDatabase_ForJobRun.IsOpen Then
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Aft -> GetDatabase(" & strFullDatabasePath & ") for Job() -> Successfully opened database", , , , , , , intThreadForJobRun)
            End If
        Else
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "Aft -> GetDatabase(" & strFullDatabasePath & ") for Job() -> Failed to open database", , , , , , , intThreadForJobRun)
            End If
            If MsgBox("The Database """ & strFullDatabasePath & """ Failed to open, do you want to Run this job?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, "Warning") <> MsgBoxResult.Yes Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then mobjDiag.AddTraceItem(Reflection.MethodBase.GetCurrentMethod(), "User chose to CANCEL running current Job() -> Skip the current Job for running", , , , , , , intThreadForJobRun)
                End If
                Exit Function
            End If
        End If

        GetDatabase = objCoreDatabase_ForJobRun

        On Error Resume Next
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Function

    ''' <summary>
    ''' Function returns the display width of the longest TriggerItemName in the TriggerItems collection.
    ''' </summary>
    Private Function GetLengthOfLongestTriggerItemName() As Integer
        ' The longest name is chosen by character count and only that string is measured in Segoe
        ' UI 10, so a shorter name in wider glyphs is not considered. With no triggers the empty
        ' string is measured, and a Nothing collection returns 0; ResetGrid lifts any small result
        ' to its 300-pixel floor.
        Dim strLongestTriggerItemName As String = String.Empty
        Dim objSize As Size
        Dim objFont As Font = New Font("Segoe UI", 10)
        Dim strGroupName As String = String.Empty

        On Error GoTo ErrorHandler

        GetLengthOfLongestTriggerItemName = Nothing

        If mobjTriggerItems Is Nothing Then GoTo ExitHere

        GetLengthOfLongestTriggerItemName = 0
        For Each objTriggerItem As CTriggerItem In mobjTriggerItems.Values
            If objTriggerItem.TriggerItemName.Length > strLongestTriggerItemName.Length Then
                strLongestTriggerItemName = objTriggerItem.TriggerItemName
            End If
        Next

        objSize = TextRenderer.MeasureText(strLongestTriggerItemName, objFont)
        GetLengthOfLongestTriggerItemName = objSize.Width

ExitHere:
        On Error Resume Next
        If objFont IsNot Nothing Then objFont.Dispose()
        objFont = Nothing
        Exit Function
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next

    End Function

    ''' <summary>
    ''' Rebuilds every row from the session's trigger collection while the grid's redraw is off. It
    ''' then optionally clears highlights, selects by position and selects by trigger ID, and
    ''' finally turns drawing back on. It does nothing unless the current view is Triggers and a
    ''' session is set.
    ''' </summary>
    Public Sub RefreshView(Optional ByVal blnClearHighlightedRow As Boolean = False, Optional ByVal blnHighlightRow As Boolean = False, Optional ByVal intRowToHighlight As Integer = 0, Optional ByVal blnHighlightedTriggerByID As Boolean = False, Optional ByVal intTriggerIDToHighlight As Integer = 0, Optional blnShowID As Boolean = False)
        Dim intTopRow As Integer = 0
        On Error GoTo ErrorHandler

        If mvenmCurrentView <> genmMgrView.Triggers OrElse mobjSession Is Nothing Then Exit Sub

        With ucGrid1
            .Redraw = False
            .RemoveAllRows()

            For Each objTriggerItem As CTriggerItem In mobjSession.TriggerItems.Values

                .AddRow(, )


                ' Rows are numbered from 1, so right after AddRow the row count is the new row's
                ' index.
                intTopRow = .RowCount

                .SetRowTag(intTopRow, objTriggerItem)

                ' The ID cell is written only when ResetGrid created the ID column under the same
                ' flag.
                If mblnShowId = True Then
                    .SetCellText(intTopRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_TRIGGERVIEW_ID), objTriggerItem.TriggerItemID.ToString())
                End If

                .SetCellText(intTopRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_TRIGGERVIEW_NAME), objTriggerItem.TriggerItemName)

                ' Created shows the date and time joined by a space, and Type shows the enum
                ' member's name.
                .SetCellText(intTopRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_TRIGGERVIEW_CREATED), objTriggerItem.CreateDate & " " & objTriggerItem.CreateTime)
                .SetCellText(intTopRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_TRIGGERVIEW_TYPE), objTriggerItem.TriggerType.ToString())
                ' Disabled triggers are shown as disabled rows rather than left out.
                .SetRowEnabled(intTopRow, Not objTriggerItem.Disabled)
                .SetRowNotes(intTopRow, objTriggerItem.Notes)

            Next

            ' Sorting happens before any selection, so the selection steps below refer to sorted
            ' positions.
            .RefreshRowSort()

            If blnClearHighlightedRow Then .ClearGridHighlights()
            If blnHighlightRow Then
                ' A position past the end falls back to the last row, and an empty grid selects
                ' nothing.
                If .RowCount >= intRowToHighlight Then
                    .SetSelectedRow(intRowToHighlight, , True)
                    .ScrollRowIntoView(intRowToHighlight)
                Else
                    If .RowCount > 0 Then
                        .SetSelectedRow(.RowCount, , True)
                    End If

                End If

            End If

            ' Searches rows 1 to RowCount for the matching ID and stops at the first match; an ID
            ' that is not present selects nothing new.
            If blnHighlightedTriggerByID Then
                Dim intRowCount As Integer = .RowCount
                For intRow As Integer = 1 To intRowCount
                    If CType(.GetRowTag(intRow), CTriggerItem).TriggerItemID = intTriggerIDToHighlight Then
                        .SetSelectedRow(intRow, True, True)
                        .ScrollRowIntoView(intRow)
                        Exit For
                    End If
                Next
            End If

            .Redraw = True
            .Refresh()
        End With


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub


    ''' <summary>
    ''' Clears the grid and recreates its columns in the order ID (only when mblnShowId), Name,
    ''' Type, Created. Rows must be reloaded afterwards, as SetupGrid and UpdateTriggerView do, and
    ''' RefreshView turns redraw back on. A session with a language engine is needed for the column
    ''' headers.
    ''' </summary>
    Private Sub ResetGrid()
        Dim intGroupNameColumnWidth As Integer = 0
        On Error GoTo ErrorHandler

        If mobjSession Is Nothing OrElse mobjSession.LanguageEngine Is Nothing Then Exit Sub


        intGroupNameColumnWidth = GetLengthOfLongestTriggerItemName()
        ' The name column width is the wider of the measured longest name and 300: a 420-pixel
        ' name gives 420, and a 180-pixel name gives 300.
        intGroupNameColumnWidth = IIf(intGroupNameColumnWidth > mintCOLUMN_WIDTH_NAME, intGroupNameColumnWidth, mintCOLUMN_WIDTH_NAME)

        With ucGrid1

            .Redraw = False
            .Reset()

            If mblnShowId Then
                .AddColumn(mobjSession.Lang("UC_BOTVIEW_GRID_BOTID"), mintCOLUMN_WIDTH_ID, 10, False, , , , mstrCOLUMN_KEY_TRIGGERVIEW_ID)
            End If

            .AddColumn(mobjSession.Lang("UC_TRIGGERITEM_NAME"), intGroupNameColumnWidth, mintCOLUMN_WIDTH_MINIMUM, False, , , , mstrCOLUMN_KEY_TRIGGERVIEW_NAME)
            .AddColumn(mobjSession.Lang("UC_TRIGGERITEM_TRIGGERTYPE"), mintCOLUMN_WIDTH_TYPE, mintCOLUMN_WIDTH_MINIMUM, False, , , , mstrCOLUMN_KEY_TRIGGERVIEW_TYPE)
            .AddColumn(mobjSession.Lang("UC_TRIGGERITEM_CREATED"), mintCOLUMN_WIDTH_CREATED, mintCOLUMN_WIDTH_MINIMUM, False, , , , mstrCOLUMN_KEY_TRIGGERVIEW_CREATED)

        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub SetupGrid()
        On Error GoTo ErrorHandler

        ' The column rebuild must come before the row reload, because RefreshView finds each cell
        ' by column key.
        Call ResetGrid()
        RefreshView()
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Rebuilds the columns and rows while keeping the selection position. The first selected row
    ''' index, or 1 when none is selected, is reselected if the grid had rows before; the 1 = 1
    ''' argument is simply True. A grid that was empty is reloaded without selecting anything.
    ''' </summary>
    Public Sub UpdateTriggerView()
        Dim blnShowedRows As Boolean = False
        Dim lngSelectedRow As Integer = 1

        On Error GoTo ErrorHandler

        blnShowedRows = ucGrid1.RowCount > 0

        If ucGrid1.SelectedRows.Count > 0 Then lngSelectedRow = ucGrid1.SelectedRows.Item(0)

        Call ResetGrid()

        If Not blnShowedRows Then
            RefreshView()
        Else
            RefreshView(False, 1 = 1, lngSelectedRow)
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Records which mouse button went down in mblnRightClick and sets the pressed state that
    ''' OnPaint shows on the add button.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr_MouseDown(sender As Object, e As MouseEventArgs) Handles Me.MouseDown
        On Error GoTo ErrorHandler
        If Not Me.Enabled Then Exit Sub
        If e.Button = Windows.Forms.MouseButtons.Left Then
            mblnRightClick = False
        End If
        If e.Button = Windows.Forms.MouseButtons.Right Then
            mblnRightClick = True
        End If

        mblnMouseDown = True
        Me.Invalidate()


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the hover and pressed state so the add button is not left highlighted once the
    ''' pointer leaves.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
        On Error GoTo ErrorHandler

        mblnMouseDown = False
        mblnButtonHovered = False
        mstrActiveButton_Name = String.Empty
        Me.Invalidate()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds the hotspot under the pointer, testing the add button first and then the other
    ''' hotspots, and names an unnamed one UNKNOWN_ plus its location. It shows the hand cursor over
    ''' any hotspot. It repaints only when the active name changes, so moving within one button does
    ''' not repaint on every event.
    ''' </summary>
    Private Sub ucTriggerView_FTMgr_MouseMove(sender As Object, e As MouseEventArgs) Handles Me.MouseMove
        Dim blnOldButtonHovered As Boolean = mblnButtonHovered
        Dim strOldButtonName As String = mstrActiveButton_Name
        Dim blnFound As Boolean = False

        On Error GoTo ErrorHandler
        If Not Me.Enabled Then Exit Sub

        If mrectAddButtonHotspot.Contains(e.Location) Then
            mblnButtonHovered = True
            mstrActiveButton_Name = mstrADDBUTTON_NAME
            mrectActiveButton_HotSpot = mrectAddButtonHotspot
            blnFound = True
        Else

            For Each rectHotSpot As Rectangle In mlstbuttonHotSpots
                If rectHotSpot.Contains(e.Location) Then
                    blnFound = True
                    mrectActiveButton_HotSpot = rectHotSpot

                    If mdicButtonNames.ContainsKey(rectHotSpot) Then
                        mstrActiveButton_Name = mdicButtonNames.Item(rectHotSpot)
                    Else
                        mstrActiveButton_Name = "UNKNOWN_" & rectHotSpot.Location.ToString
                    End If
                    Exit For
                End If
            Next
        End If

        If Not blnFound Then
            mstrActiveButton_Name = ""
            mblnButtonHovered = False
            mrectActiveButton_HotSpot = Nothing
            Me.Cursor = Cursors.Default
        Else
            mblnButtonHovered = True
            Me.Cursor = Cursors.Hand

        End If

        If String.CompareOrdinal(strOldButtonName, mstrActiveButton_Name) <> 0 Then
            Me.Invalidate()
        End If


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next

    End Sub

    Private Sub ucTriggerView_FTMgr_MouseUp(sender As Object, e As MouseEventArgs) Handles Me.MouseUp
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        ' A release inside the add button's square opens the menu. A release inside another active
        ' hotspot looks up its command, and any command reaching this Select is traced as
        ' unexpected.
        If mrectAddButtonHotspot.Contains(e.Location) Then
            HandleAddButton_Clicked()


        ElseIf mrectActiveButton_HotSpot.Contains(e.Location) Then
            Dim strCommand As String = mdicButtonNames.Item(mrectActiveButton_HotSpot)
            Select Case strCommand

                Case Else
                    MyPrintMsg(Reflection.MethodBase.GetCurrentMethod(), "Unexpected Button name -> " & mdicButtonNames.Item(mrectActiveButton_HotSpot))
            End Select
        End If


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next
    End Sub

    Private Sub ucGrid1_EditClicked() Handles ucGrid1.EditClicked
        On Error GoTo ErrorHandler
        DoCmd_EditTrigger()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next
    End Sub

    Private Sub ucGrid1_DeleteClicked() Handles ucGrid1.DeleteClicked
        On Error GoTo ErrorHandler

        DoCmd_DeleteTrigger()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        End If
        Resume Next
    End Sub

    ''' <summary>
    ''' Only right-clicks below the grid header raise ShowContextMenu, with the point converted to
    ''' screen coordinates. The enable flag is Not Disabled of the single selected trigger, and it
    ''' stays True with zero or several rows selected.
    ''' </summary>
    Private Sub ucGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles ucGrid1.MouseDown
        Dim blnEnableDisable As Boolean = True
        On Error GoTo ErrorHandler
        If Not Me.Enabled Then Exit Sub
        If e.Y > ucGrid1.HeaderHeight AndAlso e.Button = Windows.Forms.MouseButtons.Right Then
            Dim venmCurrentView As genmMgrView = mvenmCurrentView
            If ucGrid1.SelectedRows.Count = 1 Then
                blnEnableDisable = Not CType(ucGrid1.GetRowTag(ucGrid1.SelectedRows(0)), CTriggerItem).Disabled
            End If

            RaiseEvent ShowContextMenu(ucGrid1.PointToScreen(e.Location), genmMgrView.Triggers, blnEnableDisable, ucGrid1.SelectedRows.Count)
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Forwards mode changes from the current Diag object to the shared handler.
    ''' </summary>
    Private Sub mobjDiag_DiagToolsModeChanged(venmDiagToolsMode As genmDiagToolsMode) Handles mobjDiag.DiagToolsModeChanged
        On Error GoTo ErrorHandler
        Handled_DiagnosticModeChanged(venmDiagToolsMode)
        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub
    ''' <summary>
    ''' Losing focus closes the menu, as does the pointer leaving it below.
    ''' </summary>
    Private Sub mobjRichMenu_LostFocus(sender As Object, e As EventArgs) Handles mobjRichMenu.LostFocus
        On Error GoTo ErrorHandler

        Call HideRichMenu()


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub mobjRichMenu_MouseLeave(sender As Object, e As EventArgs) Handles mobjRichMenu.MouseLeave
        On Error GoTo ErrorHandler

        Call HideRichMenu()


        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' intAction is the trigger type passed to CreateItem in ShowRichMenu. An item with a real
    ''' feature ID is stopped with the edition's blocked-feature message when its permission is
    ''' BlockUsage or Blocked. A file trigger is always added, while an idle trigger is added only
    ''' when the collection has none yet, so this menu allows at most one.
    ''' </summary>
    Private Sub mobjRichMenu_ActionSelected(intAction As Integer, venmPermissionType As FOXEnum.genmFeaturePermissionType2, ByVal venmFeatureId As FOXEnum.genmFeatureID) Handles mobjRichMenu.ActionSelected
        Dim venmTriggerType As genmMgrTriggerType = Nothing
        Dim intSameTypePresent As Integer = 0
        If Not venmFeatureId = FOXEnum.genmFeatureID.NoFeature Then
            If venmPermissionType = genmFeaturePermissionType2.BlockUsage OrElse venmPermissionType = genmFeaturePermissionType2.Blocked Then
                mobjSession.LicenseActivationHelper.Edition.ShowBlockedFeatureMsg(genmBlockableFeatures.None)
                Exit Sub
            End If
        End If
        venmTriggerType = CType(intAction, genmMgrTriggerType)

        Select Case venmTriggerType
            Case genmMgrTriggerType.File_Trigger
                Me.DoCmd_AddTrigger(venmTriggerType, 1)
            Case genmMgrTriggerType.Idle_Trigger
                intSameTypePresent = 0
                ' Counts the existing idle triggers; with one already present the limit message is
                ' shown and nothing is added.
                For Each objTriggerItem As CTriggerItem In mobjTriggerItems.Values
                    If objTriggerItem.TriggerType = genmMgrTriggerType.Idle_Trigger Then intSameTypePresent = intSameTypePresent + 1

                Next
                If intSameTypePresent = 0 Then
                    Me.DoCmd_AddTrigger(venmTriggerType, 1)
                Else
                    MsgBox(mobjSession.Lang("INFO_IDLETRIGGER_MAXLIMITBODY"), MsgBoxStyle.Exclamation, mobjSession.Lang("INFO_IDLETRIGGER_MAXLIMITHDR"))
                End If
        End Select

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next


    End Sub

#End Region

End Class
