' Defines a user control that hosts one grid, set up at design time with a 9-point Segoe UI font,
' a light gray background, 26-pixel header height and row padding, and "No items." as the empty
' text. Column keys, header captions and widths are declared as constants in three groups, for
' bots, jobs and schedule items. Fields hold the session, configuration, theme, service client,
' bot collection, queue items and a bot-scanning thread. Several of these fields are declared
' WithEvents so this class can handle their events. The Bots property reads and replaces the bot
' collection field directly.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports ValleMex
Imports FOXEnum
Imports DraroRa

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucItemsView_FTMgr
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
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
        Me.ucGrid1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ucGrid1.FontFamily = "Segoe UI"
        Me.ucGrid1.FontSize = 9
        Me.ucGrid1.FontStyle = System.Drawing.FontStyle.Regular
        Me.ucGrid1.FontVerticalOffset = 0
        Me.ucGrid1.HeaderHeight = 26
        Me.ucGrid1.IsComboboxGrid = False
        Me.ucGrid1.Location = New System.Drawing.Point(123, 98)
        Me.ucGrid1.MainImageList = Nothing
        Me.ucGrid1.MaxNoteLines = 3
        Me.ucGrid1.MultiSelect = False
        Me.ucGrid1.Name = "ucGrid1"
        Me.ucGrid1.NoRowsToDisplayText = "No items."
        Me.ucGrid1.Redraw = True
        Me.ucGrid1.RowCount = 0
        Me.ucGrid1.RowPadding = 26
        Me.ucGrid1.ShowCheckboxes = False
        Me.ucGrid1.ShowGridlines = True
        Me.ucGrid1.ShowHeaders = True
        Me.ucGrid1.ShowNotes = False
        Me.ucGrid1.Size = New System.Drawing.Size(516, 275)
        Me.ucGrid1.SortOrder = FOXEnum.genmSortOrder.Ascending
        Me.ucGrid1.TabIndex = 13
        Me.ucGrid1.Theme = Nothing
        Me.ucGrid1.VerticalScrollbarOrientation = ValleMex.ccScrollbar.menmScrollbarMode.Automatic
        '
        'ucItemsView_FTMgr
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.ucGrid1)
        Me.Name = "ucItemsView_FTMgr"
        Me.Size = New System.Drawing.Size(763, 470)
        Me.ResumeLayout(False)

    End Sub
    ''' <summary>
    ''' Declared WithEvents so its events can be handled with Handles clauses, and it stays Nothing
    ''' until InitializeComponent creates it.
    ''' </summary>
    Friend WithEvents ucGrid1 As ValleMex.ucGrid

#Region " Declarations"
    ''' <summary>
    ''' This 41-pixel value is separate from the 26-pixel HeaderHeight that the designer gives the
    ''' grid.
    ''' </summary>
    Private Const mintHEADER_HEIGHT As Integer = 41

#Region "Bot Grid"
    ''' <summary>
    ''' Each key pairs with the header constant of the same suffix below, and the key, not the
    ''' caption, identifies the column.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_BOTID As String = "COLUMN_BOTID"
    Private Const mstrCOLUMN_KEY_BOT As String = "COLUMN_BOT"
    Private Const mstrCOLUMN_KEY_STATUS As String = "COLUMN_STATUS"
    Private Const mstrCOLUMN_KEY_DETAILS As String = "COLUMN_DETAILS"
    Private Const mstrCOLUMN_KEY_NOTES As String = "COLUMN_NOTES"
    Private Const mstrCOLUMN_KEY_QUEUEITEM As String = "COLUMN_QUEUEITEM"

    Private Const mstrCOLUMN_HEADER_BOTID As String = "ID"
    Private Const mstrCOLUMN_HEADER_BOT As String = "Bot"
    Private Const mstrCOLUMN_HEADER_STATUS As String = "Status"
    Private Const mstrCOLUMN_HEADER_DETAILS As String = "Details"
    Private Const mstrCOLUMN_HEADER_NOTES As String = "Notes"
    Private Const mstrCOLUMN_HEADER_QUEUEITEM As String = "Queue Item"

    ''' <summary>
    ''' Bot column widths, ranging from 75 for the ID column to 200 for the bot column.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_ID As Integer = 75
    Private Const mintCOLUMN_WIDTH_QUEUEITEM As Integer = 100
    Private Const mintCOLUMN_WIDTH_BOT As Integer = 200
    Private Const mintCOLUMN_WIDTH_STATUS As Integer = 100
    Private Const mintCOLUMN_WIDTH_DETAIL As Integer = 100
#End Region
#Region "Job Grid"
    Private Const mstrCOLUMN_KEY_JOBID As String = "COLUMN_JOBID"
    Private Const mstrCOLUMN_KEY_JOB As String = "COLUMN_JOB"
    Private Const mstrCOLUMN_KEY_JOBTYPE As String = "COLUMN_JOBTYPE"

    ''' <summary>
    ''' This is the same "ID" caption as the bot ID header, so only the two keys tell these columns
    ''' apart.
    ''' </summary>
    Private Const mstrCOLUMN_HEADER_JOBID As String = "ID"
    Private Const mstrCOLUMN_HEADER_JOB As String = "Job"
    Private Const mstrCOLUMN_HEADER_JOBTYPE As String = "Type"
#End Region
#Region " Schedule Grid "
    ''' <summary>
    ''' Start, end and last-occurrence values each have separate time and date columns.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_ID As String = "COLUMN_SCHEDULEITEM_ID"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULETYPE As String = "COLUMN_SCHEDULEITEM_SCHEDULETYPE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_SCHEDULEITEMTYPE As String = "COLUMN_SCHEDULEITEM_SCHEDULEITEMTYPE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_NAME As String = "COLUMN_SCHEDULEITEM_NAME"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_LASTOCCUR_TIME As String = "COLUMN_SCHEDULEITEM_LASTOCCUR_TIME"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_LASTOCCUR_DATE As String = "COLUMN_SCHEDULEITEM_LASTOCCUR_DATE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_END_TIME As String = "COLUMN_SCHEDULEITEM_END_TIME"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_END_DATE As String = "COLUMN_SCHEDULEITEM_END_DATE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_START_TIME As String = "COLUMN_SCHEDULEITEM_START_TIME"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_START_DATE As String = "COLUMN_SCHEDULEITEM_START_DATE"
    Private Const mstrCOLUMN_KEY_SCHEDULEITEM_RECURRENCE As String = "COLUMN_SCHEDULEITEM_RECURRENCE"
    ''' <summary>
    ''' Every schedule width is 100 except the ID width of 20. The type width serves both type keys,
    ''' and the time and date widths each serve three columns.
    ''' </summary>
    Private Const mintCOLUMN_WIDTH_SCHEDULEITEM_ID As Integer = 20
    Private Const mintCOLUMN_WIDTH_SCHEDULEITEM_TYPE As Integer = 100
    Private Const mintCOLUMN_WIDTH_SCHEDULEITEM_NAME As Integer = 100
    Private Const mintCOLUMN_WIDTH_SCHEDULEITEM_TIME As Integer = 100
    Private Const mintCOLUMN_WIDTH_SCHEDULEITEM_DATE As Integer = 100
    Private Const mintCOLUMN_WIDTH_SCHEDULEITEM_RECURRENCE As Integer = 100
#End Region

    ''' <summary>
    ''' WithEvents fields are listed here so their raised events can be handled in this class.
    ''' </summary>
    Private WithEvents mobjDiag As FOXDiag.CDiag
    Private WithEvents mobjTheme As FOXThemes.CTheme
    Private mobjMainImageList As System.Windows.Forms.ImageList

    ''' <summary>
    ''' Event raised when context menu should be shown
    ''' </summary>
    Public Event ShowContextMenu As ShowContextMenuEventHandler
    Public Event ShowContextMenuByName As ShowContextMenuByNameEventHandler

    ''' <summary>
    '''  Event raised when view is changed
    ''' </summary>
    Public Event ViewChanged As ViewChangedEventHandler

    Public Event StartBlackout As StartBlackoutEventHandler
    Public Event StopBlackout As StopBlackoutEventHandler
    Public Event SetMenuItemVisibility As SetMenuItemVisibilityEventHandler
    Public Event SetMenuItemCheck As SetMenuItemCheckEventHandler
    Public Event RefreshManagerView As RefreshManagerViewEventHandler
    Private WithEvents mobjProjectBar As ucProjectBar_FTMgr
    Private WithEvents mobjSession As FOXSession.CMgrSession
    Private mobjMgrConfig As FOXSession.CMgrConfig

#Region " Bot Properties"
    Private WithEvents mobjServiceClient As DraroRa.CServiceClient
    Private WithEvents mobjBots As DraroRa.CBots
    Private mobjQueueItems As DraroRa.CQueueItems
    Private WithEvents mobjScanBotsThread As DraroRa.CScanBotsThread
    Public Event ScanBotsComplete As ScanBotsCompleteEventHandler

#End Region
    Private mrectAddButtonHotspot As System.Drawing.Rectangle
    Private mobjStringFormat_HeaderText As StringFormat
    ''' <summary>
    ''' Grid contents are stored per view value, with at most one entry per view because dictionary
    ''' keys are unique.
    ''' </summary>
    Private mdGridContents As Dictionary(Of genmViewCenterViewFTMgr, ucGrid.structGridContents)
    Private mobjEditUpdateStatus_Delegate As EditUpdateStatus_Delegate
#End Region

    ''' <summary>
    ''' Because the backing field is WithEvents, assigning a new collection stops handling the old
    ''' one's events and starts handling the new one's.
    ''' </summary>
    Public Property Bots As DraroRa.CBots
        Get
            Return mobjBots
        End Get
        Set(value As DraroRa.CBots)
            mobjBots = value
        End Set
    End Property

End Class
