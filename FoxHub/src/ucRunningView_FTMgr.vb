' A user control that shows a grid of queue items beneath a fixed 41-pixel header strip, with
' fields kept for header buttons, hover state, theming and background threads for stopping and
' pausing items. The constructor sets up the grid and the header text format. The Resize handler
' keeps the grid filling the area below the header. Dispose releases the drawing objects, aborts
' any worker threads and clears the shared lists before the base control is disposed.
Imports System.Drawing.Drawing2D
Imports System.Threading
Imports FOXEnum.genmSortOrder
Imports System.Reflection
Imports FOXLanguage.modLanguage
Imports FOXDiag.modDiag
Imports FoxHubAPI


<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class ucRunningView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The grid covers the whole client area except the header strip; its bounds are set in the
    ''' Resize handler, not by the layout values below.
    ''' </summary>
    Friend WithEvents ucGrid1 As ValleMex.ucGrid

#Region "   Constants"
    ''' <summary>
    ''' The header strip height is used twice: as the grid's own header height in New and as the top
    ''' offset of the grid in the Resize handler.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 41
    Private Const mintHEADERICONLEFT As Integer = 12
    Private Const mintHEADERICONBUFFER As Integer = 8

    'IC Grid column widths
    Private Const mintCOLUMN_WIDTH_MINIMUM As Integer = 100
    Private Const mintCOLUMN_WIDTH_ID As Integer = 65
    Private Const mintCOLUMN_WIDTH_STATUSBTN As Integer = 140
    Private Const mintCOLUMN_WIDTH_NAME As Integer = 300
    Private Const mintCOLUMN_WIDTH_TYPE As Integer = 60
    Private Const mintCOLUMN_WIDTH_SOURCE As Integer = 60
    Private Const mintCOLUMN_WIDTH_PROGRESS As Integer = 300
    Private Const mintCOLUMN_WIDTH_BOTS As Integer = 60
    Private Const mintCOLUMN_WIDTH_ISSUES As Integer = 60
    Private Const mintCOLUMN_WIDTH_ESTIMATE As Integer = 150

    ''' <summary>
    ''' Each key names one grid column; the name, progress and estimate keys pair with the widths
    ''' above.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_RUNVIEW_ID As String = "COLUMN_RUNVIEW_ID"
    Private Const mstrCOLUMN_KEY_RUNVIEW_STATUS As String = "COLUMN_RUNVIEW_STATUS"
    Private Const mstrCOLUMN_KEY_RUNVIEW_NAME As String = "COLUMN_RUNVIEW_NAME"
    Private Const mstrCOLUMN_KEY_RUNVIEW_PROGRESS As String = "COLUMN_RUNVIEW_PROGRESS"
    Private Const mstrCOLUMN_KEY_RUNVIEW_ESTIMATE As String = "COLUMN_RUNVIEW_ESTIMATE"
    Private Const mstrCOLUMN_KEY_RUNVIEW_TYPE As String = "COLUMN_RUNVIEW_TYPE"
    Private Const mstrCOLUMN_KEY_RUNVIEW_SOURCE As String = "COLUMN_RUNVIEW_SOURCE"
    Private Const mstrCOLUMN_KEY_RUNVIEW_BOTS As String = "COLUMN_RUNVIEW_BOTS"
    Private Const mstrCOLUMN_KEY_RUNVIEW_ISSUES As String = "COLUMN_RUNVIEW_ISSUES"
    Private Const mstrDEFAULTRUNICON As String = "RUNNING_LIGHT"

#End Region

#Region "   Constants: Indicator Icons"
    Private Const mstrADDBUTTON_NAME As String = "ADD_BUTTON"
    Private Const mstrMOVE_UP As String = "MOVEUP_LIGHT"
    Private Const mstrMOVE_DOWN As String = "MOVEDOWN_LIGHT"
#End Region

#Region "   Data Members"
    Private WithEvents mobjDiag As FOXDiag.CDiag = Nothing

    Private mobjMainImageList As ImageList = Nothing

    Private WithEvents mobjTheme As FOXThemes.CTheme = Nothing
    Private mobjBrush As SolidBrush = New SolidBrush(Color.White)
    Private mobjSession As FOXSession.CMgrSession

    Private WithEvents mobjQueueItems As DraroRa.CQueueItems
    Private WithEvents mobjLiveDiagForm As FOXControls.frmDiag_FoxBotViewer

    Private mobjMgrConfig As FOXSession.CMgrConfig = Nothing
    Private WithEvents mobjBots As DraroRa.CBots = Nothing

    Private mobjDataProjectHistory As CDataProjectHistory

    ''' <summary>
    ''' These are the clickable rectangles for header buttons, checked against the mouse position.
    ''' </summary>
    Private mlstButtonHotSpots As List(Of Rectangle) = New List(Of Rectangle)
    Private mstrActiveButton_Name As String = String.Empty
    ''' <summary>
    ''' Rectangle keys compare by value, so two buttons with identical bounds would share one entry.
    ''' </summary>
    Private mdicButtonNames As Dictionary(Of Rectangle, String)
    Private mrectActiveButton_HotSpot As Rectangle = New Rectangle
    Private mrectAddButtonHotspot As Rectangle = New Rectangle
    Private mobjStringFormat_HeaderText As StringFormat = Nothing

    'Support code needed for custom header messaging by an extending class.
    Private mstrCustomHeaderIcon As String = String.Empty
    Private mstrCustomHeaderText As String = String.Empty
    Private mblnUseCustomMessage As Boolean = False

    Private mblnRedraw As Boolean = True
    Private mblnBlackedOut As Boolean = False
    Private mblnDrawHeader As Boolean = False
    Private mvenmCurrentView As FOXEnum.genmMgrView = FOXEnum.genmMgrView.Unassigned
    Private mblnShowFutureFeatures As Boolean = False
    Private mvenmExperienceLevel As FOXEnum.genmExperienceLevel = FOXEnum.genmExperienceLevel.Beginner
    Private mvenmDiagnosticToolsMode As FOXEnum.genmDiagToolsMode = FOXEnum.genmDiagToolsMode.Off
    Private mblnDiagModeChanged As Boolean = False
    Private mblnFutureFeatureChanged As Boolean = False
    Private mblnExperienceLevelChanged As Boolean = False

    Private mblnShowAddButton As Boolean = False
    Private mblnButtonHovered As Boolean = False
    Private mblnShowId As Boolean = False
    Private mblnUseCustomIcon As Boolean = False
    Private mblnIconIsThemed As Boolean = False
    Private mblnMouseDown As Boolean = False
    Private mblnRightClick As Boolean = False

    Private mblnAddCustomButton As Boolean = False
    Private mblnStoppingQueueItem As Boolean = True
    ''' <summary>
    ''' These worker threads are aborted in Dispose; the list under each holds the integer IDs of
    ''' queue items it works on.
    ''' </summary>
    Private mobjStopQueueItemsThread As Thread = Nothing
    Private mlstQueueItemToStop As List(Of Integer) = Nothing

    Private mobjPauseQueueItemsThread As Thread = Nothing
    Private mlstQueueItemToPause As List(Of Integer) = Nothing

    Private mblnLoadingQueueItems As Boolean = False
    Private mlstQueueItemsLoading As List(Of String)

    Private mintLastSelectedQueueItemID As Integer
    Private mblnShowMoveUpButton As Boolean = True
    Private mblnShowMoveDownButton As Boolean = True


#End Region

#Region "   Events"
    Public Event ButtonClickedClick As ButtonClickedClickEventHandler
    Public Event ShowContextMenu As ShowContextMenuEventHandler
    Public Event ShowBotViewQueueItem As ShowBotViewQueueItemEventHandler
#End Region

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.ucGrid1 = New ValleMex.ucGrid()
        Me.SuspendLayout()
        '
        'ucGrid1
        '
        Me.ucGrid1.ActiveRow = 0
        Me.ucGrid1.AllowNaturalSort = False
        Me.ucGrid1.BackColor = System.Drawing.Color.LightGray
        Me.ucGrid1.BlackedOut = False
        Me.ucGrid1.BorderThickness = 1
        Me.ucGrid1.CheckboxesDefaultToFalse = False
        Me.ucGrid1.ColumnCount = 0
        Me.ucGrid1.FontFamily = "Segoe UI"
        Me.ucGrid1.FontSize = 9
        Me.ucGrid1.FontStyle = System.Drawing.FontStyle.Regular
        Me.ucGrid1.FontVerticalOffset = 0
        Me.ucGrid1.GridMode = ValleMex.ucGrid.menmGridMode.Normal
        Me.ucGrid1.HeaderHeight = 29
        Me.ucGrid1.HorizontalLargeChange = 100
        Me.ucGrid1.IsComboboxGrid = False
        Me.ucGrid1.LanguageEngine = Nothing
        Me.ucGrid1.Location = New System.Drawing.Point(10, 16)
        Me.ucGrid1.MainImageList = Nothing
        Me.ucGrid1.MaxNoteLines = 3
        Me.ucGrid1.MultiSelect = False
        Me.ucGrid1.Name = "ucGrid1"
        Me.ucGrid1.NoRowsToDisplayText = "No items."
        Me.ucGrid1.Redraw = True
        Me.ucGrid1.RowCount = 0
        Me.ucGrid1.RowPadding = 8
        Me.ucGrid1.ShowCheckboxes = False
        Me.ucGrid1.ShowGridlines = True
        Me.ucGrid1.ShowHeaders = True
        Me.ucGrid1.ShowNotes = False
        Me.ucGrid1.Size = New System.Drawing.Size(128, 133)
        Me.ucGrid1.SortedColumnIndex = 0
        Me.ucGrid1.SortOrder = FOXEnum.genmSortOrder.Ascending
        Me.ucGrid1.TabIndex = 0
        Me.ucGrid1.Theme = Nothing
        Me.ucGrid1.VerticalLargeChange = 100
        Me.ucGrid1.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Large
        '
        'ucRunningView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ucGrid1)
        Me.Name = "ucRunningView_FTMgr"
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Errors during construction go to the handler, which reads Err into locals and resumes at the
    ''' next statement, so one failing step does not stop the rest of the setup.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        On Error GoTo ErrorHandler

        'Initialize the user control and add necessary data/code
        InitializeComponent()
        ' ResizeRedraw repaints the whole control on every resize, not just the newly exposed
        ' edge, and double buffering avoids flicker while the header is redrawn.
        Me.ResizeRedraw = True
        DoubleBuffered = True

        ' These settings replace the layout values: header height 29 becomes 41, row padding 8
        ' becomes 5, notes are shown and the grid runs in Synchronized mode.
        With ucGrid1
            .BorderThickness = 0
            .HeaderHeight = mintHEADER_HEIGHT
            .RowPadding = 5
            .MultiSelect = False
            .ShowNotes = True
            .EnableIcons(True, False)
            .VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Large
            .GridMode = ValleMex.ucGrid.menmGridMode.Synchronized
        End With

        ' LineLimit shows only complete lines of header text, and the ellipsis trimming marks
        ' where longer text is cut.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = StringTrimming.EllipsisCharacter

        mdicButtonNames = New Dictionary(Of Rectangle, String)

        ' Turning off the handler before Exit Sub keeps any later error from jumping into the
        ' handler block.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        Dim intErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description
        Resume Next
    End Sub

    'Resize redraw override so that resizing doesn't show transparency due to slow resize repraint
    Private Sub ucRunningView_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Const METHOD_NAME As String = "ucRunningView_Resize"

        On Error GoTo ErrorHandler

        With ucGrid1
            ' The grid starts right below the header and takes the remaining height, so a 400 by
            ' 300 client area gives a grid at (0, 41) sized 400 by 259.
            .SetBounds(0, mintHEADER_HEIGHT, ClientSize.Width, ClientSize.Height - mintHEADER_HEIGHT)
        End With

        ' The grid does not cover the header strip, so the whole control is invalidated to repaint
        ' the header at the new width.
        Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        ' The failure is logged with the current method and the error number and text, and Resume
        ' Next carries on from the next statement.
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Each step runs under the error handler with Resume Next, so one failed release is logged
        ' and the remaining cleanup still runs.
        Const METHOD_NAME As String = "Dispose"

        On Error GoTo ErrorHandler

        If mobjBrush IsNot Nothing Then
            mobjBrush.Dispose()
            mobjBrush = Nothing
        End If

        ' Rectangle is a structure, so assigning Nothing resets it to an empty rectangle at the
        ' origin instead of clearing a reference.
        mrectAddButtonHotspot = Nothing

        mobjMainImageList = Nothing

        mobjTheme = Nothing

        mobjSession = Nothing

        mobjQueueItems = Nothing

        mobjLiveDiagForm = Nothing

        mobjMgrConfig = Nothing

        mobjBots = Nothing

        mobjDataProjectHistory = Nothing

        If mlstButtonHotSpots IsNot Nothing Then
            mlstButtonHotSpots.Clear()
            mlstButtonHotSpots = Nothing
        End If

        If mdicButtonNames IsNot Nothing Then
            mdicButtonNames.Clear()
            mdicButtonNames = Nothing
        End If

        If mobjStringFormat_HeaderText IsNot Nothing Then
            mobjStringFormat_HeaderText.Dispose()
            mobjStringFormat_HeaderText = Nothing
        End If

        If mobjStopQueueItemsThread IsNot Nothing Then
            ' Each worker thread is aborted before its item list is cleared and released below.
            mobjStopQueueItemsThread.Abort()
            mobjStopQueueItemsThread = Nothing
        End If

        If mlstQueueItemToStop IsNot Nothing Then
            mlstQueueItemToStop.Clear()
            mlstQueueItemToStop = Nothing
        End If

        If mobjPauseQueueItemsThread IsNot Nothing Then
            mobjPauseQueueItemsThread.Abort()
            mobjPauseQueueItemsThread = Nothing
        End If

        If mlstQueueItemToPause IsNot Nothing Then
            mlstQueueItemToPause.Clear()
            mlstQueueItemToPause = Nothing
        End If

        mobjDiag = Nothing

        ' Container components are disposed only when disposing is True, meaning an explicit
        ' Dispose call and not finalization.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base control is disposed last, after all of the control's own fields have been
        ' released.
        MyBase.Dispose(disposing)

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

End Class
