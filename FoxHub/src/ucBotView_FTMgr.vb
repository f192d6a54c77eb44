' Defines the designer layout, constants, shared state and public events of a user control that
' hosts a grid and a queue item view. InitializeComponent creates both child controls and suspends
' layout while it sets their properties. It then adds both children to Controls and resumes layout
' without forcing an immediate layout pass. The grid starts with zero columns and rows, so it
' shows "No items." until it is filled. The fields fall into groups: diagnostics and theming,
' session and config, bot and queue item objects, a reset worker with its bot list, drawing hot
' spots, and view and mode flags with their change markers.
Option Explicit On
Option Strict On

Imports DraroRa.CRPAConstants
Imports System.ServiceProcess

Imports FOXDiag.CDiag

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucBotView_FTMgr
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Both children are created in InitializeComponent. WithEvents lets methods bind to their
    ''' events through Handles clauses.
    ''' </summary>
    Friend WithEvents UcGrid1 As ValleMex.ucGrid
    Friend WithEvents ucQueueItemView1 As ucQueueItemView

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.UcGrid1 = New ValleMex.ucGrid()
        Me.ucQueueItemView1 = New ucQueueItemView()
        Me.SuspendLayout()
        '
        'UcGrid1
        '
        Me.UcGrid1.ActiveRow = 0
        Me.UcGrid1.AllowNaturalSort = False
        Me.UcGrid1.BackColor = System.Drawing.Color.LightGray
        Me.UcGrid1.BlackedOut = False
        Me.UcGrid1.BorderThickness = 1
        Me.UcGrid1.CheckboxesDefaultToFalse = False
        Me.UcGrid1.ColumnCount = 0
        Me.UcGrid1.FontFamily = "Segoe UI"
        Me.UcGrid1.FontSize = 9
        Me.UcGrid1.FontStyle = System.Drawing.FontStyle.Regular
        Me.UcGrid1.FontVerticalOffset = 0
        Me.UcGrid1.GridMode = ValleMex.ucGrid.menmGridMode.Normal
        Me.UcGrid1.HeaderHeight = 29
        Me.UcGrid1.HorizontalLargeChange = 100
        Me.UcGrid1.IsComboboxGrid = False
        Me.UcGrid1.LanguageEngine = Nothing
        Me.UcGrid1.Location = New System.Drawing.Point(51, 22)
        Me.UcGrid1.MainImageList = Nothing
        Me.UcGrid1.MaxNoteLines = 3
        Me.UcGrid1.MultiSelect = False
        Me.UcGrid1.Name = "UcGrid1"
        Me.UcGrid1.NoRowsToDisplayText = "No items."
        Me.UcGrid1.Redraw = True
        Me.UcGrid1.RowCount = 0
        Me.UcGrid1.RowPadding = 8
        Me.UcGrid1.ShowCheckboxes = False
        Me.UcGrid1.ShowGridlines = True
        Me.UcGrid1.ShowHeaders = True
        Me.UcGrid1.ShowNotes = False
        Me.UcGrid1.Size = New System.Drawing.Size(116, 104)
        Me.UcGrid1.SortedColumnIndex = 0
        Me.UcGrid1.SortOrder = FOXEnum.genmSortOrder.Ascending
        Me.UcGrid1.TabIndex = 0
        Me.UcGrid1.Theme = Nothing
        Me.UcGrid1.VerticalLargeChange = 100
        Me.UcGrid1.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Vertical
        '
        'ucQueueItemView1
        '
        Me.ucQueueItemView1.BackColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ucQueueItemView1.BlackedOut = False
        Me.ucQueueItemView1.Diag = Nothing
        Me.ucQueueItemView1.DrawHeader = False
        Me.ucQueueItemView1.ExperienceLevel = FOXEnum.genmExperienceLevel.Beginner
        Me.ucQueueItemView1.Location = New System.Drawing.Point(12, 20)
        Me.ucQueueItemView1.MainImageList = Nothing
        Me.ucQueueItemView1.Name = "ucQueueItemView1"
        Me.ucQueueItemView1.ShowFutureFeatures = False
        Me.ucQueueItemView1.Size = New System.Drawing.Size(27, 105)
        Me.ucQueueItemView1.TabIndex = 1
        '
        'ucBotView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucQueueItemView1)
        Me.Controls.Add(Me.UcGrid1)
        Me.Name = "ucBotView_FTMgr"
        Me.Size = New System.Drawing.Size(188, 150)
        Me.ResumeLayout(False)

    End Sub

#Region " Constants "

    Private Const mintHEADER_HEIGHT As Integer = 41
    Private Const mintHEADERICONLEFT As Integer = 12
    Private Const mintHEADERICONBUFFER As Integer = 8
    ''' <summary>
    ''' Grid columns are identified by these string keys rather than by position. All seven keys are
    ''' distinct strings.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_BOTID As String = "COLUMN_BOTID"
    Private Const mstrCOLUMN_KEY_BOT As String = "COLUMN_BOT"
    Private Const mstrCOLUMN_KEY_STATUS As String = "COLUMN_STATUS"
    Private Const mstrCOLUMN_KEY_DETAILS As String = "COLUMN_DETAILS"
    Private Const mstrCOLUMN_KEY_NOTES As String = "COLUMN_NOTES"
    Private Const mstrCOLUMN_KEY_QUEUEITEM As String = "COLUMN_QUEUEITEM"
    Private Const mstrCOLUMN_KEY_USERNAME As String = "COLUMN_USERNAME"

    ''' <summary>
    ''' The bot column is the widest at 200 and the ID column the narrowest at 75. The six widths
    ''' together come to 675 pixels.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_ID As Integer = 75
    Private Const mintCOLUMN_WIDTH_QUEUEITEM As Integer = 100
    Private Const mintCOLUMN_WIDTH_BOT As Integer = 200
    Private Const mintCOLUMN_WIDTH_STATUS As Integer = 100
    Private Const mintCOLUMN_WIDTH_DETAIL As Integer = 100
    Private Const mintCOLUMN_WIDTH_USERNAME As Integer = 100
    Private Const mstrDEFAULTBOTICON As String = "BOTS_LIGHT"
    Private Const mstrRUN_ICON As String = "RUNNING_LIGHT"
    Private Const mstrADDBUTTON_NAME As String = "ADD_BUTTON"
    ''' <summary>
    ''' This constant is Public, unlike every other constant here, so code outside the control can
    ''' use the return button name.
    ''' </summary>
    Public Const mstrRETURNTORUVIEW As String = "RETURNTORUVIEW_BUTTON"
#End Region

#Region " Member Variables "
    'DIAG
    Private WithEvents mobjDiag As FOXDiag.CDiag
    Private mobjMainImageList As ImageList

    Private WithEvents mobjTheme As FOXThemes.CTheme
    Private mobjBrush As SolidBrush

    Private mobjSession As FOXSession.CMgrSession

    Private mobjMgrConfig As FOXSession.CMgrConfig

    ''' <summary>
    ''' These objects are declared WithEvents so that this class can handle their events with
    ''' Handles clauses.
    ''' </summary>
    Private WithEvents mobjBots As DraroRa.CBots
    Private WithEvents mobjQueueItems As DraroRa.CQueueItems
    Private WithEvents mobjScanBotsThread As DraroRa.CScanBotsThread
    Private WithEvents mobjServiceClient As DraroRa.CServiceClient

    Private mobjQueueItem As DraroRa.CQueueItem
    'Bot Reset Variables
    Private mobjResetBotThread As Threading.Thread
    Private mlstBotsToReset As List(Of DraroRa.CBot)
    ' Shared by every reset worker, so their reset loops run one at a time.
    Private ReadOnly mobjResetBotsLockObj As Object = New Object()

    'General Drawing Variables
    Private mlstbuttonHotSpots As List(Of Rectangle) = New List(Of Rectangle)
    ''' <summary>
    ''' The active button is kept as both a name and a hot-spot rectangle. mdicButtonNames uses
    ''' rectangles as keys, so two buttons with identical rectangles cannot both be entered.
    ''' </summary>
    Private mstrActiveButton_Name As String
    Private mdicButtonNames As Dictionary(Of Rectangle, String)
    Private mrectActiveButton_HotSpot As Rectangle
    Private mrectAddButtonHotspot As Rectangle
    Private mobjStringFormat_HeaderText As StringFormat 'DECLARED FOR USE IN PROPERTIES FOR HORIALZONTAL ALIGNMENT 
    'THIS CONTROL CAN SHOW 3 DIFFERENT VIEWS, THE RESULTING DRAWING OF THE VARIOUS MAJOR PARTS WILL DEPEND ON WHICH VIEW IS CURRENTLY BEING SHOWN AND WHATEVER CUSTOM TEXT/ICONS NEED TO BE SHOWN
    Private mstrCustomHeaderIcon As String
    Private mstrCustomHeaderText As String
    Private mblnUseCustomMessage As Boolean
    Private mvenmBotViewMode As menmBotViewMode
    Private mblnRedraw As Boolean

    'GENERAL PROPERTYS FOR ALL CONTROLS
    Private mblnBlackedOut As Boolean
    Private mblnDrawHeader As Boolean
    Private mvenmCurrentView As FOXEnum.genmMgrView
    Private mblnShowFutureFeatures As Boolean
    Private mvenmExperienceLevel As FOXEnum.genmExperienceLevel
    Private mvenmDiagnosticToolsMode As FOXEnum.genmDiagToolsMode

    ''' <summary>
    ''' Each flag here is a Boolean change marker that sits beside the value fields for diag mode,
    ''' future features and experience level declared above.
    ''' </summary>
    Private mblnDiagModeChanged As Boolean
    Private mblnFutureFeatureChanged As Boolean
    Private mblnExperienceLevelChanged As Boolean
    Private mblnShowAddButton As Boolean

    Private mlstInvalidUsersForBots As List(Of Integer)
    'HOVER STATS - AM I HOVERING, AND WHERE SHOULD HOT SPOT BE?
    Private mblnAddButtonHovered As Boolean
    Private mrectHoverHotSpot As Rectangle

    Private mblnShowId As Boolean
    Private mblnUseCustomIcon As Boolean
    Private mblnIconIsThemed As Boolean

    Private mblnMouseDown As Boolean
    Private mblnRightClick As Boolean
    Private mblnAddCustomButton As Boolean

    'DRAW QUEUEITEM
    Private mblnShowQueueItem As Boolean
    Private mintQueueItemID As Integer
    Private mstrQueueItemHeaderText As String
    Private mstrSourceTypeIconKey As String
    Private mstrSourceTypeText As String
    Private mstrJobType As String

    'THIS WILL  WORKERS   DICTIONARY = < BotGUID,<QueueItemID,Port>>
    Private mdicUserDefinedPorts As Dictionary(Of String, Dictionary(Of Integer, Integer))
#End Region

#Region " Events "

    ''' <summary>
    ''' Each event uses an explicit delegate type, so handler signatures must match those delegates
    ''' rather than an implicit parameter list.
    ''' </summary>
    Public Event ButtonClickedClick As ButtonClickedClickEventHandler
    Public Event ScanBotsComplete As ScanBotsCompleteEventHandler
    Public Event ShowContextMenu As ShowContextMenuEventHandler
    Public Event PauseBot As PauseBotEventHandler
    Public Event ResumeBot As ResumeBotEventHandler
    Public Event TestBotUserIsValid As TestBotUserIsValidEventHandler
    Public Event AllBotUserValidTestsComplete As AllBotUserValidTestsCompleteEventHandler

#End Region

End Class
