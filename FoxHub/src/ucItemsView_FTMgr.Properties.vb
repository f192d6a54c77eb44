' Hosts a multi-select grid under a painted header band. Its properties pass the session, theme,
' image list and blackout state into that grid. The mouse handlers hit-test an add-button hotspot
' in the header to drive the hover repaint, the hand cursor and HandleAddButtonClick. The methods
' add rows to the grid, build and persist queue items from jobs, and show modal dialogs that
' create bots and jobs. These methods share the configuration, session, queue-item, bot and
' diagnostics objects that callers assign through the properties. Most routines log errors through
' MyPrintErr and then Resume Next, so a failing step is skipped and the rest of the routine still
' runs.
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Media
Imports FOXClientLicense
Imports ValleMex
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXHubAPI
Imports FOXProject
Imports FOXSession
Imports DraroRa
Imports FOXThemes

Partial Public Class ucItemsView_FTMgr
    Inherits System.Windows.Forms.UserControl

#Region " Member Variables "

#Disable Warning IDE0044 ' Add readonly modifier
#Disable Warning IDE0044 ' Add readonly modifier

    Private mobjBrush As New SolidBrush(Color.White)

    ''' <summary>
    ''' Starts at -1, so CurrentView reports -1 until the first Load event replaces it with the None
    ''' member.
    ''' </summary>
    Private mvenmCurrentView As genmViewCenterViewFTMgr = -1
    ''' <summary>
    ''' Holds Unknown until a caller sets CurrentMgrView, whose setter only stores the value.
    ''' </summary>
    Private mvenmCurrentMgrView As genmMgrView = genmMgrView.Unknown

    ''' <summary>
    ''' While False, MouseMove and MouseDown ignore the add-button hotspot, so the header neither
    ''' highlights nor reacts to clicks.
    ''' </summary>
    Private mblnShowAddButton As Boolean = False
    ''' <summary>
    ''' Changes only when MouseMove sees the hover state flip or MouseLeave clears it, and each
    ''' change triggers one Invalidate.
    ''' </summary>
    Private mblnAddButtonHovered As Boolean = False
    ''' <summary>
    ''' Passed to LoadJobs when a newly added job reloads the job list.
    ''' </summary>
    Private mblnShowId As Boolean = False
    Private mblnShowQueueItem As Boolean = False
#Enable Warning IDE0044 ' Add readonly modifier

    ''' <summary>
    ''' Mirrors the grid's BlackedOut state; while True, the MouseMove and MouseLeave handlers
    ''' return at once.
    ''' </summary>
    Private mblnBlackedOut As Boolean = False

    ''' <summary>
    ''' Read and written only through the Redraw property in this code.
    ''' </summary>
    Private mblnRedraw As Boolean = True
    Private mblnInSwitchView As Boolean = False
    ''' <summary>
    ''' Guards Load so the view reset runs only once, even if Load fires again.
    ''' </summary>
    Private mblnControlInitialized As Boolean = False


#End Region

#Region " Members "


#End Region

#Region " Constructors "

    ''' <summary>
    ''' InitializeComponent must run first because ucGrid1 is created there and the block below
    ''' configures it. ResizeRedraw with DoubleBuffered repaints the whole control on resize without
    ''' flicker.
    ''' </summary>
    Public Sub New()
        On Error GoTo ErrorHandler

        Me.InitializeComponent()

        Me.ResizeRedraw = True
        Me.DoubleBuffered = True

        ' The grid has no border, a 27-pixel header, 5 pixels of row padding, multi-row selection,
        ' visible notes and no vertical scrollbar.
        With Me.ucGrid1
            .BorderThickness = 0
            .HeaderHeight = 27
            .RowPadding = 5
            .MultiSelect = True
            .ShowNotes = True
            .VerticalScrollbarOrientation = ccScrollbar.menmScrollbarMode.genmScrollbarModeNone
        End With

        ' Starts empty and keyed by view. GridContentsDictionary hands out this same instance.
        mdGridContents = New Dictionary(Of genmViewCenterViewFTMgr, ucGrid.structGridContents)

        ' LineLimit keeps only whole lines in the layout box, and the ellipsis trimming marks
        ' header text that does not fit.
        mobjStringFormat_HeaderText = New StringFormat(StringFormatFlags.LineLimit)
        mobjStringFormat_HeaderText.Trimming = System.Drawing.StringTrimming.EllipsisCharacter

        ' Exit Sub stops normal flow before the handler label. The handler logs the error and
        ' resumes at the statement after the failing one, so one bad grid setting does not stop
        ' construction.
        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

#Region " Properties "


    ''' <summary>
    ''' The setter returns early when the value is unchanged, which avoids a redundant grid update
    ''' and repaint. Otherwise it stores the flag, forwards it to the grid and invalidates this
    ''' control.
    ''' </summary>
    Public Property BlackedOut As Boolean
        Get
            Return Me.mblnBlackedOut
        End Get

        Set(blnBlackedOut As Boolean)
            On Error GoTo ErrorHandler

            If Me.mblnBlackedOut = blnBlackedOut Then Exit Property

            Me.mblnBlackedOut = blnBlackedOut
            Me.ucGrid1.BlackedOut = blnBlackedOut

            Me.Invalidate()

            On Error Resume Next
            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Returns -1 before the first Load, and the None member after it.
    ''' </summary>
    Public ReadOnly Property CurrentView As FOXEnum.genmViewCenterViewFTMgr
        Get
            CurrentView = Me.mvenmCurrentView
        End Get
    End Property

    ''' <summary>
    ''' Storing a new value has no side effects; nothing is repainted or reloaded.
    ''' </summary>
    Public Property CurrentMgrView As genmMgrView
        Get
            CurrentMgrView = mvenmCurrentMgrView
        End Get
        Set(ByVal venmMgrView As genmMgrView)
            mvenmCurrentMgrView = venmMgrView
        End Set
    End Property

    Public Property Diag As CDiag
        Get
            Diag = Me.mobjDiag
        End Get

        Set(objDiag As CDiag)
            Me.mobjDiag = objDiag
        End Set
    End Property

    ''' <summary>
    ''' Declared Overloads, so code that reaches this control through a base Control reference gets
    ''' the base Enabled and skips the grid propagation. The grid's Enabled is mirrored only while
    ''' the grid is visible; a hidden grid keeps its previous state.
    ''' </summary>
    Public Overloads Property Enabled As Boolean
        Get
            Enabled = MyBase.Enabled
        End Get
        Set(blnEnabled As Boolean)

            MyBase.Enabled = blnEnabled

            If Not ucGrid1.Visible Then Exit Property

            Me.ucGrid1.Enabled = blnEnabled
        End Set
    End Property

    ''' <summary>
    ''' Returns the live inner grid, so callers can change its rows and settings directly.
    ''' </summary>
    Public ReadOnly Property Grid As ValleMex.ucGrid
        Get
            Grid = Me.ucGrid1
        End Get
    End Property

    ''' <summary>
    ''' Returns the dictionary object itself, so a caller's additions or removals change this
    ''' control's state.
    ''' </summary>
    Public ReadOnly Property GridContentsDictionary As Dictionary(Of genmViewCenterViewFTMgr, ucGrid.structGridContents)
        Get
            GridContentsDictionary = Me.mdGridContents
        End Get
    End Property

    ''' <summary>
    ''' The setter keeps the list and also hands it to the grid. The getter returns the stored
    ''' field, not the grid's copy of the reference.
    ''' </summary>
    Public Property MainImageList As ImageList
        Get
            Return mobjMainImageList
        End Get

        Set(objImageList As ImageList)
            Me.mobjMainImageList = objImageList

            Me.ucGrid1.MainImageList = objImageList
        End Set
    End Property

    Public Property MgrConfig As CMgrConfig
        Get
            Return mobjMgrConfig
        End Get

        Set(objMgrConfig As CMgrConfig)
            Me.mobjMgrConfig = objMgrConfig
        End Set
    End Property

    Public Property ProjectBar As ucProjectBar_FTMgr
        Get
            ProjectBar = Me.mobjProjectBar
        End Get

        Set(objProjectBar As ucProjectBar_FTMgr)
            Me.mobjProjectBar = objProjectBar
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

    Public Property Redraw As Boolean
        Get
            Redraw = Me.mblnRedraw
        End Get
        Set(ByVal blnRedraw As Boolean)
            Me.mblnRedraw = blnRedraw
        End Set
    End Property

#Disable Warning IDE1006 ' Naming Styles
    Public Property ScanBotsThread As CScanBotsThread
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return mobjScanBotsThread
        End Get

        Set(value As CScanBotsThread)
            mobjScanBotsThread = value
        End Set
    End Property

#Disable Warning IDE1006 ' Naming Styles
    Public Property ServiceClient As CServiceClient
#Enable Warning IDE1006 ' Naming Styles
        Get
            Return mobjServiceClient
        End Get

        Set(value As CServiceClient)
            mobjServiceClient = value
        End Set
    End Property


    ''' <summary>
    ''' Nothing is stored like any other value, but only a non-Nothing session pushes its
    ''' LanguageEngine to the grid. Clearing the session therefore leaves the grid's previous engine
    ''' in place.
    ''' </summary>
    Public Overloads Property Session As CMgrSession
        Get
            Session = Me.mobjSession
        End Get
        Set(objSession As CMgrSession)
            Me.mobjSession = objSession

            If (mobjSession Is Nothing) Then Exit Property

            Me.ucGrid1.LanguageEngine = objSession.LanguageEngine
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the grid every time, including when the value is Nothing.
    ''' </summary>
    Public Property Theme As CTheme
        Get
            Theme = Me.mobjTheme
        End Get
        Set(objTheme As CTheme)
            Me.mobjTheme = objTheme

            Me.ucGrid1.Theme = objTheme
        End Set
    End Property

#End Region

#Region " Events "

    ''' <summary>
    ''' Acts only on a left click inside the header band (Y below mintHEADER_HEIGHT), while the add
    ''' button is shown and its hotspot is non-empty and contains the point.
    ''' </summary>
    Private Sub ucItemsView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        On Error GoTo ErrorHandler

        If Not Me.Enabled Then Exit Sub

        If e.Y < mintHEADER_HEIGHT Then
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                If Me.mblnShowAddButton Then
                    ' An empty Rectangle counts as "no hotspot computed", so clicks are ignored
                    ' until a real hotspot exists.
                    If mrectAddButtonHotspot <> New Rectangle() Then
                        If mrectAddButtonHotspot.Contains(e.Location) Then
                            Call HandleAddButtonClick()
                        End If
                    End If
                End If
            End If
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Clears the hover flag and repaints so the add-button highlight does not stay after the
    ''' pointer leaves. It is skipped while disabled or blacked out.
    ''' </summary>
    Private Sub ucItemsView_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave
        On Error GoTo ErrorHandler

        If Not Me.Enabled OrElse Me.mblnBlackedOut Then Exit Sub

        Me.mblnAddButtonHovered = False
        Me.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Recomputes the hover state on every move and sets the cursor each time: Hand over the
    ''' hotspot, Default elsewhere. Example: moving within the hotspot keeps the flag True and
    ''' causes no repaint; stepping out flips it to False and invalidates once.
    ''' </summary>
    Private Sub ucItemsView_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Dim blnAddButtonHovered As Boolean = False
        Dim blnRedraw As Boolean = False
        Dim bSetCursor As Boolean = False

        On Error GoTo ErrorHandler

        If Not Me.Enabled OrElse Me.mblnBlackedOut Then Exit Sub

        If Me.mblnShowAddButton Then
            ' AndAlso skips Contains when the hotspot is the empty Rectangle, so the empty case
            ' always reads as not hovered.
            If mrectAddButtonHotspot <> New Rectangle() AndAlso mrectAddButtonHotspot.Contains(e.Location) Then
                blnAddButtonHovered = True
                bSetCursor = True
            Else
                blnAddButtonHovered = False
            End If
        Else
            blnAddButtonHovered = False
        End If

        If Me.mblnAddButtonHovered <> blnAddButtonHovered Then
            Me.mblnAddButtonHovered = blnAddButtonHovered
            blnRedraw = True
        End If

        If bSetCursor Then
            Me.Cursor = System.Windows.Forms.Cursors.Hand
        Else
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End If

        If blnRedraw Then Me.Invalidate()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Places the grid under the header band across the full width. Example: with a 400x300 client
    ''' area, the grid sits at Y = mintHEADER_HEIGHT and is 300 minus that value tall.
    ''' </summary>
    Private Sub ucItemsView_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo ErrorHandler

        With Me.ucGrid1
            .SetBounds(0, mintHEADER_HEIGHT, Me.ClientSize.Width, Me.ClientSize.Height - mintHEADER_HEIGHT)
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Resets the view to None only on the first Load; later Load events leave the current view
    ''' alone.
    ''' </summary>
    Private Sub ucItemsView_Load() Handles Me.Load
        On Error GoTo ErrorHandler

        If mblnControlInitialized = False Then
            mvenmCurrentView = genmViewCenterViewFTMgr.genmViewCenterViewFTMgr_None
            mblnControlInitialized = True
        End If

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

#Region " Methods "

    ''' <summary>
    ''' Appends a row and then addresses it as RowCount, so the new row is always the last one and
    ''' indices are 1-based. Example: a grid with 4 rows gets row 5, and cells 1 and 2 of row 5 are
    ''' filled.
    ''' </summary>
    Public Sub AddGridItem(strCellText1 As String,
                           strCellText2 As String,
                           Optional ByVal objRowTag As Object = Nothing,
                           Optional ByVal strNotes As String = "",
                           Optional ByVal strCellText3 As String = "")
        On Error GoTo ErrorHandler

        With Me.ucGrid1
            .AddRow()

            .SetCellText(.RowCount, 1, strCellText1)
            .SetCellText(.RowCount, 2, strCellText2)

            ' The third cell is written only for non-empty text on a grid with more than two
            ' columns. Otherwise the value is dropped, with a trace line when tracing is on.
            If strCellText3 <> "" Then
                If .ColumnCount > 2 Then
                    .SetCellText(.RowCount, 3, strCellText3)
                Else
                    If Me.mobjDiag IsNot Nothing Then
                        If Me.mobjDiag.IsTraceOn Then
                            Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The grid colunn count is " & .ColumnCount.ToString & " and the value " & strCellText3 & " is attempting to be inserted into Column 3")
                        End If
                    End If
                End If

            End If

            ' Without an explicit tag, the first cell's text becomes the row tag, so every row
            ' added here has a non-Nothing tag.
            If objRowTag Is Nothing Then
                .SetRowTag(.RowCount, strCellText1)
            Else
                .SetRowTag(.RowCount, objRowTag)
            End If

            ' Notes are set only for non-empty text, so an empty or Nothing value leaves the row
            ' without notes.
            If Not String.IsNullOrEmpty(strNotes) Then .SetRowNotes(.RowCount, strNotes)
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Single-column form of AddGridItem: fills only cell 1 and uses the same tag and notes rules.
    ''' </summary>
    Public Sub AddGridItemSingleColumn(strCellText As String, Optional objRowTag As Object = Nothing, Optional strNotes As String = "")
        On Error GoTo ErrorHandler

        With Me.ucGrid1
            .AddRow()
            .SetCellText(.RowCount, 1, strCellText)

            If objRowTag Is Nothing Then
                .SetRowTag(.RowCount, strCellText)
            Else
                .SetRowTag(.RowCount, objRowTag)
            End If

            If Not String.IsNullOrEmpty(strNotes) Then .SetRowNotes(.RowCount, strNotes)
        End With

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Creates a queue item from a job, saves it to get its ID, and prepares its run state and
    ''' records. It then adds the item to the queue collection and either starts it (manual) or
    ''' leaves it stopped (API). The ByRef ID is written only for API items, so manual callers get
    ''' their original value back.
    ''' </summary>
    Public Function AddQueueItem(ByVal objJobToRun As CJob,
                                 ByVal objDatabase As CEngine_Database,
                                 ByVal objProject As CProject,
                                 Optional ByRef intQueueItemID As Int32 = 0,
                                 Optional ByVal blnAPIQueueItem As Boolean = False,
                                 Optional ByVal blnUnmarkRecords As Boolean = False,
                                 Optional blnRunAfterTask As Boolean = False) As Boolean
        ' Captured up front so the trace lines around the collection add carry the calling
        ' thread's ID.
        Dim intThreadID As Int32 = Thread.CurrentThread.ManagedThreadId
        Dim datStartTime As Date = Nothing
        Dim intNewQueueItemID As Int32 = 0

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
        End If

        ' Only the guard checks route to ExitProc with False. An error raised in a later step is
        ' logged by ErrorHandler, and execution resumes at ExitProc, so the function returns
        ' False.
        AddQueueItem = False

        ' These guards exit with False before anything is built or saved. A database is required
        ' only for Data-type jobs.
        If objJobToRun Is Nothing Then GoTo ExitProc
        If objProject Is Nothing Then GoTo ExitProc
        If mobjMgrConfig Is Nothing Then GoTo ExitProc

        If objJobToRun.JobType = genmMgrJobType.genmMgrJobTypeData Then
            If objDatabase Is Nothing Then GoTo ExitProc
        End If

        ' Taken once so the saved row and the item's own start-time string carry the same
        ' timestamp.
        datStartTime = Now()

        Dim objQueueItem As CQueueItem = New CQueueItem(objJobToRun.JobName,
                                                        objProject,
                                                        objDatabase,
                                                        objJobToRun.BotIDs,
                                                        mobjBots)

        objQueueItem.Diag = Me.mobjDiag
        objQueueItem.FullDataPath = objJobToRun.FullDatabasePath
        objQueueItem.ProjectPath = objJobToRun.FullProjectPath
        objQueueItem.JobType = objJobToRun.JobType
        objQueueItem.RunAfterTask = blnRunAfterTask

        ' If saving fails, the method returns False before the item gets an ID, event wiring or a
        ' place in the collection.
        If Not mobjMgrConfig.SaveQueueItemToQueueItemsTableAndGetQueueItemID(objQueueItem, blnRunAfterTask, intNewQueueItemID, datStartTime) Then GoTo ExitProc

        objQueueItem.QueueItemID = intNewQueueItemID

        ' API items start in the Stopped run state, and items added by hand start Unassigned.
        If blnAPIQueueItem Then
            If Me.mobjDiag IsNot Nothing Then
                If Me.mobjDiag.IsTraceOn Then
                    Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Adding a QueueItem from an API call.")
                End If
            End If

            objQueueItem.InitializeExistingQueueItem("",
                                                     datStartTime.ToString,
                                                     genmMgrQueueItemRunState.genmMgrQueueItemRunStateStopped,
                                                     String.Empty,
                                                     String.Empty)

            intQueueItemID = intNewQueueItemID
        Else
            If Me.mobjDiag IsNot Nothing Then
                If Me.mobjDiag.IsTraceOn Then
                    Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "MANUALLY Adding a QueueItem from the Jobs list.")
                End If
            End If

            objQueueItem.InitializeExistingQueueItem("",
                                                     datStartTime.ToString,
                                                     genmMgrQueueItemRunState.genmMgrQueueItemRunStateUnassigned,
                                                     String.Empty,
                                                     String.Empty)
        End If

        ' A failed bot update is traced but does not stop the add.
        If Not mobjMgrConfig.UpdateQueueItemBots(objQueueItem) Then
            If Me.mobjDiag IsNot Nothing Then
                If Me.mobjDiag.IsTraceOn Then
                    Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "An error occured updating the Bots for QueueItemID -> " & intNewQueueItemID.ToString, 0, 0, True)
                End If
            End If
        End If

        If objJobToRun.JobType = genmMgrJobType.genmMgrJobTypeData Then
            ' Equivalent to Not API OrElse Unmark. A manual Data job always initializes its
            ' database. An API Data job does so only when blnUnmarkRecords is True: API with
            ' Unmark False skips it, API with Unmark True runs it.
            If (blnAPIQueueItem AndAlso blnUnmarkRecords) OrElse Not blnAPIQueueItem Then
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef Call to InitializeQueueItemDataBase(" & objQueueItem.Nickname & ", " & blnAPIQueueItem.ToString & ").")
                    End If
                End If

                InitializeQueueItemDataBase(objQueueItem, blnAPIQueueItem)
            Else
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Adding a QueueItem from an API Call set to NOT Unmark records if necessary.")
                    End If
                End If
            End If
        End If

        ' Wired before the initialization calls below, so any run-state change raised during them
        ' reaches the collection's handler.
        AddHandler objQueueItem.QueueItemRunStateChanged, AddressOf mobjQueueItems.HandleQueueItemRunStateChanged

        Dim objAssignedRecords As CAssignedRecords = Nothing

        ' Data jobs reuse an assigned-records set already registered under this queue item ID.
        ' Otherwise a new set is created with the shared ConfigPath and registered under that ID,
        ' and the item then points at whichever set applies.
        If objJobToRun.JobType = genmMgrJobType.genmMgrJobTypeData Then
            '=== Let's load the Job's records into the Assigned Records collection.

            objAssignedRecords = mobjQueueItems.AssignedRecordsDictionary.AssignedRecords(objQueueItem.QueueItemID)

            If objAssignedRecords IsNot Nothing Then
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "A CAssignedRecords Collection object ALREADY EXISTS for this CQueueItem object")
                    End If
                End If
            Else
                If Me.mobjDiag IsNot Nothing Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "A CAssignedRecords Collection object does NOT yet for this CQueueItem object")
                    End If
                End If

                objAssignedRecords = New CAssignedRecords
                objAssignedRecords.Diag = Me.mobjDiag
                objAssignedRecords.ConfigPath = Me.mobjQueueItems.AssignedRecordsDictionary.ConfigPath

                mobjQueueItems.AssignedRecordsDictionary.Add(objQueueItem.QueueItemID, objAssignedRecords)
            End If

            objQueueItem.AssignedRecords = objAssignedRecords
        End If

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef -> mobjQueueItems.Add(" & objQueueItem.QueueItemID & "," & objQueueItem.Nickname & ")", 0, 0, False, genmTraceLineColor.genmTraceLineColor_Black, True, False, intThreadID)
            End If
        End If

        '=== Now add the QueueItem object to the collection.

        mobjQueueItems.Add(objQueueItem.QueueItemID.ToString, objQueueItem)

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft -> mobjQueueItems.Add(" & objQueueItem.QueueItemID & "," & objQueueItem.Nickname & ")", 0, 0, False, genmTraceLineColor.genmTraceLineColor_Black, True, False, intThreadID)
            End If
        End If

        ' A manual item is initialized as running with a Manual source and announced through the
        ' collection's AddedQueueItem event. An API item is initialized as stopped, and a
        ' RefreshManagerView event asks for all bots' queue items to be updated.
        If Not blnAPIQueueItem Then
            objQueueItem.InitializeRunningQueueItem(False, genmMgrSourceType.genmMgrSourceTypeManual)

            mobjQueueItems.RaiseEvent_AddedQueueItem()
        Else
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Bef call from API to Initialize the STOPPED queueItem")
                End If
            End If

            objQueueItem.InitializeStoppedAPIQueueItem()

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Aft call from API to Initialize the STOPPED queueItem")
                End If
            End If

            RaiseEvent RefreshManagerView(genmManagerStartupStep.genmManagerStartupStepUpdateAllBotsQueueItems)
        End If

        ' The only place the result becomes True, so any guard exit or error leaves it False.
        AddQueueItem = True

' Runs on every exit path. Resume Next here means a failure in this cleanup or trace cannot
' re-enter the handler.
ExitProc:
        On Error Resume Next
        datStartTime = Nothing
        objAssignedRecords = Nothing

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Function

ErrorHandler:
        ' Err is copied first so the tracing calls that follow cannot change the number and text
        ' that get logged.
        Dim intErrNumber As Int32 = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        ' Jumps to the cleanup instead of resuming in place, so a failed step abandons the rest of
        ' the add and returns False.
        Resume ExitProc
    End Function

    ''' <summary>
    ''' Removes every row from the grid. The saved view contents in the dictionary are left as they
    ''' are.
    ''' </summary>
    Public Sub ClearItems()
        On Error GoTo ErrorHandler

        Me.ucGrid1.RemoveAllRows()

        On Error Resume Next
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Needs a session. It shows a modal add-mode bot dialog and, only on OK, passes the entered
    ''' computer name and notes to DoCmd_AddBot.
    ''' </summary>
    Public Sub DoCmd_AddBotPrompt()
        Dim objfrmBot As frmBot = Nothing

        On Error GoTo ErrorHandler

        If mobjSession Is Nothing Then GoTo ExitProc

        objfrmBot = New frmBot
        With objfrmBot
            .Session = Me.mobjSession
            ' The session object is given to the dialog both as its Session and as its
            ' ControlCore.
            .ControlCore = Me.mobjSession
            .FormMode = genmFormMode.genmFormModeAdd
            .FTWin32Helper = mobjSession.FTWin32Helper
            .ShowDialog()

            If .DialogResult <> System.Windows.Forms.DialogResult.OK Then GoTo ExitProc

            DoCmd_AddBot(.BotComputerName, .Notes, 1)
        End With

' Closes and disposes the dialog on every exit path, including a cancel or an error.
ExitProc:
        On Error Resume Next

        If Not objfrmBot Is Nothing Then
            objfrmBot.Close()
            objfrmBot.Dispose()
            objfrmBot = Nothing
        End If

        Exit Sub

ErrorHandler:
        Dim intErrNumber As Int32 = Err.Number
        Dim strErrDescription As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Saves the job row first and handles three outcomes. A failed save is only traced. An
    ''' existing row gives a warning box. A new ID builds a CJob, saves its notes and bots, adds it
    ''' to the session's Jobs and reloads the job list.
    ''' </summary>
    Public Sub DoCmd_AddJob(strJobName As String,
                            strSelectedProjectPath As String,
                            strFullDatabasePath As String,
                            objDataEng As FOXCore.CEngine_Database,
                            objProject As FOXProject.CProject,
                            lstBotIDs As List(Of Integer),
                            venmJobType As FOXEnum.genmMgrJobType,
                            venmSourceDataType As FOXEnum.genmDataSourceType,
                            strNotes As String)
        Dim intJobID As Int32 = 0
        Dim blnJobAlreadyExists As Boolean = False
        Dim strMessage As String = String.Empty

        On Error GoTo ErrorHandler

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod)
            End If
        End If

        ' The job row goes through mobjMgrConfig, while notes and bots below go through the
        ' session's MgrConfig.
        If Not mobjMgrConfig.SaveJobToJobsTableAndGetJobID(strJobName, venmJobType, strSelectedProjectPath, strFullDatabasePath, intJobID, blnJobAlreadyExists) Then
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), strJobName & "Failed to be Added to FTManager Jobs Table.", 0, 0, True)
                End If
            End If
        Else
            If blnJobAlreadyExists Then
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "Job name '" & strJobName & "' was found in the tblJobs but is not in the Collection of Jobs.")
                    End If
                End If

                MsgBox("Job failed to be added.", MsgBoxStyle.Exclamation, "Warning")
            Else
                ' The new job takes the ID returned by the save, and both validity flags are set
                ' True without any further check here.
                Dim objJob As CJob = New CJob(strJobName, intJobID, objProject, objDataEng, lstBotIDs)
                objJob.FullDatabasePath = strFullDatabasePath
                objJob.FullProjectPath = strSelectedProjectPath
                objJob.SourceDatabaseType = venmSourceDataType
                objJob.Notes = strNotes
                objJob.JobType = venmJobType
                objJob.IsValidDatabase = True
                objJob.IsValidJobProject = True

                ' Note and bot save failures are only traced, so the job is still added to the
                ' session and listed.
                If Not (mobjSession.MgrConfig.UpdateJobNotes(objJob)) Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The notes '" & strNotes & "' FAILED to be saved to FTManager.mdb.", 0, 0, True)
                        End If
                    End If
                End If

                If Not (mobjSession.MgrConfig.UpdateJobBots(objJob)) Then
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "The Bots FAILED to be saved to FTManager.mdb.", 0, 0, True)
                        End If
                    End If
                End If

                ' Keyed by the job ID as text, and the reload passes the same ID together with
                ' mblnShowId.
                Me.mobjSession.Jobs.Add(objJob.JobID.ToString, objJob)
                Me.LoadJobs(True, False, 0, True, intJobID, Me.mblnShowId)
            End If
        End If

        On Error Resume Next

        If Not (mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod)
            End If
        End If

        Exit Sub

' Because the handler resumes at the next statement, an error in one step does not cancel the
' later ones. For example, the job can still be added after a failed notes update.
ErrorHandler:
        Dim intErrNumber As Int32 = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Solo jobs use the solo dialog, which sends an empty data path, no database engine and an
    ''' Unknown source type. Every other job type uses the data dialog, which supplies all three.
    ''' </summary>
    Public Sub DoCmd_AddJobPrompt(venmJobType As genmMgrJobType)
        Dim objfrmDataJob As frmDataJob = Nothing
        Dim objfrmSoloJob As frmSoloJob = Nothing

        On Error GoTo ErrorHandler

        If Me.mobjSession Is Nothing Then GoTo ExitProc

        Select Case venmJobType

            Case genmMgrJobType.genmMgrJobTypeSolo
                objfrmSoloJob = New frmSoloJob

                With objfrmSoloJob
                    .Session = mobjSession
                    ' Each dialog gets a list snapshot of the current bot values, shown modally
                    ' with this control as owner.
                    .Bots = mobjBots.Values.ToList()

                    If .ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then GoTo ExitProc
                    ' The job type passed on comes from the dialog's JobType, not from
                    ' venmJobType, which only picks the dialog.
                    Call DoCmd_AddJob(.JobName,
                                      .ProjectPath,
                                      "",
                                      Nothing,
                                      .Project,
                                      .BotIDs,
                                      .JobType,
                                      genmDataSourceType.genmDataSourceTypeUnknown,
                                      .Notes)
                End With

            Case Else
                objfrmDataJob = New frmDataJob

                With objfrmDataJob
                    .Session = mobjSession
                    .Bots = mobjBots.Values.ToList()

                    If .ShowDialog(Me) <> System.Windows.Forms.DialogResult.OK Then GoTo ExitProc
                    Call DoCmd_AddJob(.JobName,
                                      .ProjectPath,
                                      .DataPath,
                                      .DataEng,
                                      .Project,
                                      .BotIDs,
                                      .JobType,
                                      .SourceDataType,
                                      .Notes)
                End With

        End Select

' Both dialog variables are checked, so whichever dialog was created is closed and disposed on
' every exit path.
ExitProc:
        On Error Resume Next

        If Not (objfrmSoloJob Is Nothing) Then
            Call objfrmSoloJob.Close()
            Call objfrmSoloJob.Dispose()
            objfrmSoloJob = Nothing
        End If

        If Not (objfrmDataJob Is Nothing) Then
            Call objfrmDataJob.Close()
            Call objfrmDataJob.Dispose()
            objfrmDataJob = Nothing
        End If

        Exit Sub

' Logs the error and resumes at the next statement.
ErrorHandler:
        Dim intErrNumber As Int32 = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not (mobjDiag Is Nothing) Then
            If (mobjDiag.IsTraceOn) Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, intErrNumber, strErrDescription)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNumber, strErrDescription)
        Resume Next
    End Sub

#End Region

End Class
