''' <summary>
''' Shows the properties of one bot, job, queue item or schedule as name/value rows in a two-column
''' grid, and can write those rows to a space-padded text file. The caller assigns Session, the
''' matching subject property and DetailsType before the form loads. The Session setter copies the
''' diagnostics, theme, image list and Win32 helper out of the session, then builds the toolbar
''' through ApplyTheme. On Load the form lays out its controls and dispatches on DetailsType to one
''' refresh routine, which clears the grid and appends a fixed list of rows. Toolbar and menu clicks
''' go to SaveDetails or Close, and the methods trap errors with On Error, log them and resume at
''' the following statement.
''' </summary>
Public Class frmDiag_Details_FTMgr

    ''' <summary>
    ''' Column keys given to AddColumn in the constructor. Every refresh routine finds its target
    ''' column through ColumnNoByColumnKey with these keys, so filling rows does not depend on
    ''' column order. SaveDetails instead reads columns 1 and 2 by position, so it relies on the
    ''' name column being added first.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_PROPERTY_NAME As String = "COLUMN_PROPERTY_NAME"
    Private Const mstrCOLUMN_KEY_PROPERTY_VALUE As String = "COLUMN_PROPERTY_VALUE"

    ''' <summary>
    ''' Placeholder text that RefreshScheduleDetails parses into its three date locals before it
    ''' copies the real dates. It is parsed with the format constant below and the invariant
    ''' culture, so it gives the same DateTime on any locale.
    ''' </summary>
    Private Const mstrDefaultNoDate As String = "2000/01/01 09:00"
    Private Const mstrDefaultDateFormat As String = "yyyy/MM/dd HH:mm"

    ''' <summary>
    ''' Set only through the Session property. Each refresh routine returns early while it is
    ''' Nothing. The job, queue item and schedule views also use it to turn bot and job IDs into
    ''' names.
    ''' </summary>
    Private mobjSession As FOXSession.CMgrSession = Nothing
    ''' <summary>
    ''' Taken from the session in the Session setter, or assigned through Diag. While it is Nothing,
    ''' every trace call is skipped and only MyPrintErr reports errors.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag = Nothing

    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' Stays Nothing until a session with a theme is assigned. ApplyTheme does nothing while it is
    ''' Nothing, which leaves the toolbar without items and the back colour unchanged.
    ''' </summary>
    Private mobjTheme As FOXThemes.CTheme = Nothing

    ''' <summary>
    ''' Subject objects for the four views. Only the one matching mvenmDetailsType is read, and that
    ''' view's refresh routine shows nothing if it is Nothing.
    ''' </summary>
    Private mobjBot As DraroRa.CBot
    Private mobjScreenInfo As FOXWin32.CScreenInfo = Nothing
    ''' <summary>
    ''' Win32 helper taken from the session. SaveDetails uses it both to ask for the file name and
    ''' to write each line, so saving needs Session to have been assigned.
    ''' </summary>
    Private mobjFTWin32 As FOXWin32.CWin32Helper = Nothing
    Private mobjJob As DraroRa.CJob = Nothing
    Private mobjQueueItem As DraroRa.CQueueItem = Nothing
    Private mobjSchedule As DraroRa.CScheduleItem = Nothing
    ''' <summary>
    ''' Chooses the refresh routine in the Load handler. A value that matches none of the four cases
    ''' there leaves the grid with no rows.
    ''' </summary>
    Private mvenmDetailsType As FOXEnum.genmMgrFrmDiagDetailsType = 0

    Public Sub New()

        ' Errors jump to [Catch], which logs them and uses Resume Next to carry on with the
        ' statement after the one that failed. One failed setting therefore does not stop the rest
        ' of the constructor.
        On Error GoTo [Catch]

        ' This call is required by the designer.
        InitializeComponent()

        ' The work-area width and height used for ClientSize below come from this object once
        ' SetupScreenInfo has been given the form's handle.
        mobjScreenInfo = New FOXWin32.CScreenInfo

        mobjScreenInfo.SetupScreenInfo(Me.Handle)

        Me.Text = "Details"

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        ' The client area is 30% of the work area in each direction. For a 1920 by 1040 work area
        ' that is 576 by 312. The Double products are narrowed to the Integer arguments of Size.
        Me.ClientSize = New Size(mobjScreenInfo.WorkAreaWidth * 0.3, mobjScreenInfo.WorkAreaHeight * 0.3)

        Me.ShowIcon = False

        With Me.tbrMain
            .Location = New Point(0, 0)
            ' The fixed 43-pixel height sets tbrMain.Bottom, which the Resize handler uses as the
            ' top edge of the grid.
            .Height = 43
            .TabStop = False
        End With

        With Me.grdMain
            ' Drawing is suspended while the grid is reset and its columns are added. It is turned
            ' back on at the end of the block so the grid repaints only once.
            .Redraw = False

            .BorderThickness = 0
            .HeaderHeight = 27
            .RowPadding = 5
            .FontSize = 9
            .ShowGridlines = True

            .Reset()
            ' Widths are taken from Me.Width, the outer width after ClientSize was set, so the
            ' name column starts at 30% and the value column at 40% of it. Each refresh later
            ' calls AutosizeColumns once its rows are in.
            .AddColumn("Property", Me.Width * 0.3, 10, True, False, False, 0, mstrCOLUMN_KEY_PROPERTY_NAME, ValleMex.CGridCol.menmTextAlignment.Left)
            .AddColumn("Value", Me.Width * 0.4, 10, True, False, False, 0, mstrCOLUMN_KEY_PROPERTY_VALUE, ValleMex.CGridCol.menmTextAlignment.Left)

            .Redraw = True
        End With

GoTo Continue_
[Catch]:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        ' mobjDiag can only be assigned after the constructor returns, so it is still Nothing here
        ' and the trace branch is not taken. MyPrintErr is the report that reaches output.
        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)

        ' Resume Next returns to the statement after the failing one. Execution then runs on to
        ' Continue_ along the normal path.
        Resume Next
Continue_:
        ' At the exit point On Error Resume Next keeps any later error from re-entering [Catch].
        ' Every routine with a handler closes with this same pattern.
        On Error Resume Next
    End Sub

    Private Sub frmDiag_Details_FTMgr_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error GoTo [Catch]

        ' The form is positioned and kept on top before any rows are loaded.
        Me.CenterToParent()
        Me.TopMost = True

        ' The Resize handler is called directly so the toolbar and grid are laid out to the
        ' current client size before a refresh fills the grid.
        frmDiag_Details_FTMgr_Resize(sender, e)

        ' Dispatch requires DetailsType and the matching subject to be assigned before the form is
        ' shown. Each refresh routine checks both again and returns early if either is missing.
        Select Case mvenmDetailsType
            Case FOXEnum.genmMgrFrmDiagDetailsType.Bot
                Call RefreshBotDetails()
            Case FOXEnum.genmMgrFrmDiagDetailsType.Job
                Call RefreshJobDetails()
            Case FOXEnum.genmMgrFrmDiagDetailsType.QueueItem
                Call RefreshQueueItemDetails()
            Case FOXEnum.genmMgrFrmDiagDetailsType.Schedule
                Call RefreshScheduleDetails()
        End Select

GoTo Continue_
[Catch]:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)

        Resume Next
Continue_:
        On Error Resume Next
    End Sub

    Private Sub frmDiag_Details_FTMgr_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        On Error GoTo [Catch]

        With Me.tbrMain
            ' The toolbar spans the full client width. The grid fills the space beneath it.
            .Width = Me.ClientSize.Width
        End With

        With Me.grdMain
            ' Example: with a 576 by 312 client area and the toolbar 43 high at the top, the grid
            ' gets the bounds (0, 43, 576, 269).
            .SetBounds(0, Me.tbrMain.Bottom, Me.ClientSize.Width, Me.ClientSize.Height - Me.tbrMain.Bottom)
        End With

GoTo Continue_
[Catch]:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        ' This handler reports only through MyPrintErr, without the trace call that the other
        ' handlers make.
        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)

        Resume Next
Continue_:
        On Error Resume Next
    End Sub

    Private Sub ApplyTheme()
        ' Builds the toolbar buttons and its two menus, then sets the form's back colour from the
        ' theme. It is called from the Session setter, and each call appends the items again, so
        ' Session is meant to be assigned once per form.
        Dim strImage As String = String.Empty

        On Error GoTo [Catch]

        ' Without a theme nothing is built: no toolbar buttons, no menus and no back colour.
        If Me.mobjTheme Is Nothing Then GoTo Continue_

        With Me.tbrMain

            ' The keys given here are the strings that tbrMain_ItemClicked and
            ' tbrMain_MenuItemClicked switch on. Renaming a key means changing the matching Case
            ' as well.
            .AddItem("SAVE", ValleMex.ccToolbar.genmToolbarItemType.Button, "SAVE_LIGHT", "", Nothing, False, True, True, Nothing, Nothing, 0, 0, 0, ValleMex.ucTextbox.genmTextboxButtonTypes.None, False, Nothing)
            .AddItem("SEARCH", ValleMex.ccToolbar.genmToolbarItemType.Button, "SEARCH_LIGHT", "", Nothing, False, True, True, Nothing, Nothing, 0, 0, 0, ValleMex.ucTextbox.genmTextboxButtonTypes.None, False, Nothing)
            .AddItem("DIV1", ValleMex.ccToolbar.genmToolbarItemType.Divider, "", "", Nothing, False, True, True, Nothing, Nothing, 0, 0, 0, ValleMex.ucTextbox.genmTextboxButtonTypes.None, False, Nothing)

            .AddItem("mnuDetails", ValleMex.ccToolbar.genmToolbarItemType.Menu, "", "Details", Nothing, False, True, True, Nothing, Nothing, 0, 0, 0, ValleMex.ucTextbox.genmTextboxButtonTypes.None, False, Nothing)
            With .Item("mnuDetails").Menu
                ' Menu icons use the opposite shade to the theme. A light theme (IsThemeDark
                ' False) gets the _DARK image and a dark theme gets the _LIGHT one. The toolbar
                ' buttons above always use _LIGHT.
                If Me.mobjTheme.IsThemeDark = False Then
                    strImage = "SAVE_DARK"
                Else
                    strImage = "SAVE_LIGHT"
                End If
                ' The save entry carries a Ctrl+S key argument. Choosing it reaches
                ' SaveDetails(True) through MenuItemClicked.
                .AddMenuItem("mnuDetailsSave", ValleMex.ccToolbar.genmMenuItemType.Item_1, "Save...", strImage, True, True, New KeyEventArgs(Keys.Control Or Keys.S), Nothing, Nothing, Nothing, Nothing, "")
                .AddMenuItem("mnuDetailsDiv1", ValleMex.ccToolbar.genmMenuItemType.Divider_3, "", "", True, True, Nothing, Nothing, Nothing, Nothing, Nothing, "")
                .AddMenuItem("mnuDetailsClose", ValleMex.ccToolbar.genmMenuItemType.Item_1, "Close", "", True, True, Nothing, Nothing, Nothing, Nothing, Nothing, "")
            End With

            .AddItem("mnuEdit", ValleMex.ccToolbar.genmToolbarItemType.Menu, "", "Edit", Nothing, False, True, False, Nothing, Nothing, 0, 0, 0, ValleMex.ucTextbox.genmTextboxButtonTypes.None, False, Nothing)
            With .Item("mnuEdit").Menu
                If Me.mobjTheme.IsThemeDark = False Then
                    strImage = "EDIT_DARK"
                Else
                    strImage = "EDIT_LIGHT"
                End If
                ' mnuEditEdit has no Case in MenuItemClicked, so choosing it is logged there as an
                ' unhandled key.
                .AddMenuItem("mnuEditEdit", ValleMex.ccToolbar.genmMenuItemType.Item_1, "Edit...", strImage, True, True, Nothing, Nothing, Nothing, Nothing, Nothing, "")
            End With

        End With

        With Me.mobjTheme
            ' Only the back colour is taken from the theme here. The toolbar and grid were given
            ' the theme directly in the Session setter.
            Me.BackColor = .FormBackcolor
        End With

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
    End Sub

#Region "details"

    ''' <summary>
    ''' Called when we need to repopulate the bot details in the dialog box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshBotDetails()
        ' Saved so that Continue_ can put the cursor back whether the routine finishes, leaves
        ' early at a guard, or resumes after an error.
        Dim objCurrentCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current

        On Error GoTo [Catch]

        ' Trace entry is logged before the guards and trace exit after Continue_. Every entry
        ' therefore gets a matching exit, even when a guard jumps straight to Continue_.
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Call Me.mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
            End If
        End If

        If Me.mobjSession Is Nothing Then GoTo Continue_
        If Me.mobjBot Is Nothing Then GoTo Continue_
        ' If there is no session or no bot, or DetailsType is some other view, nothing is cleared
        ' and the grid keeps whatever rows it already had.
        If mvenmDetailsType <> FOXEnum.genmMgrFrmDiagDetailsType.Bot Then GoTo Continue_

        ' The wait cursor is set, then DoEvents lets pending window messages run so the cursor
        ' shows before the grid is rebuilt.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        With Me.grdMain
            .Redraw = False

            'Fill the datagrid.
            .RemoveAllRows()

            ' Each row is appended first and then filled by passing .RowCount as the row number.
            ' This targets the row just added, since rows are numbered from 1 up to RowCount. The
            ' column for every cell is looked up by its key.
            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Computer Name", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjBot.BotComputerName, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "ID", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjBot.BotID.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Run State", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), mobjBot.BotRunState.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Username", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjBot.WindowsUsername, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Windows User", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjBot.WindowsUser.ToString, False)

            ' AutosizeColumns runs once all rows exist, and Refresh runs after Redraw is restored,
            ' so the grid repaints once at its final sizes.
            .AutosizeColumns()

            .Redraw = True
            .Refresh()
        End With

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
        ' The cursor is restored under On Error Resume Next. Every path through the routine, early
        ' return or error included, reaches this line.
        System.Windows.Forms.Cursor.Current = objCurrentCursor

        If Me.mobjDiag Is Nothing Then GoTo Continue_Final_

        If Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
        End If

GoTo Continue_Final_
Continue_Final_:
    End Sub

    ''' <summary>
    ''' Called when we need to repopulate the Job details in the dialog box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshJobDetails()
        ' Follows the same steps as RefreshBotDetails: save the cursor, trace entry, guards, wait
        ' cursor, fill the grid, then restore and trace exit.
        Dim objCurrentCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        ' Both display strings start empty and stay empty when the enum value matches none of the
        ' Case lines below. An unmapped database type or job type therefore shows a blank value
        ' cell.
        Dim strJobType As String = String.Empty
        Dim strDatabaseType As String = String.Empty

        On Error GoTo [Catch]

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Call Me.mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
            End If
        End If

        If Me.mobjSession Is Nothing Then GoTo Continue_
        If Me.mobjJob Is Nothing Then GoTo Continue_
        If Me.mvenmDetailsType <> FOXEnum.genmMgrFrmDiagDetailsType.Job Then GoTo Continue_

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only AccessFiles_200 and DBaseFiles_202 are given text. There is no Case Else, so any
        ' other source type leaves strDatabaseType empty.
        Select Case mobjJob.SourceDatabaseType
            Case FOXEnum.genmDataSourceType.AccessFiles_200
                strDatabaseType = "Access Files"
            Case FOXEnum.genmDataSourceType.DBaseFiles_202
                strDatabaseType = "DBase Files"
        End Select

        'Now update the JobType
        Select Case Me.mobjJob.JobType
            ' Solo is shown as Solo and InputOutput is shown as Data, so the grid text differs
            ' from the enum member name for the second case.
            Case FOXEnum.genmMgrJobType.Solo
                strJobType = "Solo"
            Case FOXEnum.genmMgrJobType.InputOutput
                strJobType = "Data"
        End Select

        With Me.grdMain
            .Redraw = False

            .RemoveAllRows()

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Job name", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.JobName, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Job ID", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.JobID.ToString(), False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Job Type", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strJobType, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Full database path", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.FullDatabasePath, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Full botflow path", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.FullProjectPath, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Source Database Type", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strDatabaseType, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Is valid botflow", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.IsValidJobProject.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Is valid Database", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.IsValidDatabase.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Total records to process", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjJob.TotalRecordsToProcess.ToString, False)

            ' Adds one row per bot ID, naming each bot through mobjSession.Bots(intBotID). If that
            ' lookup raises an error, [Catch] logs it and Resume Next skips past the SetCellText
            ' statement. That row keeps its label without value text, and the loop goes on with
            ' the next ID.
            For Each intBotID As Integer In mobjJob.BotIDs

                .AddRow(Nothing, Nothing)
                .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Bot ID and Computer name", False)
                ' Example: for bot ID 7 whose computer name is PC01, the value cell reads Bot ID
                ' [7] Name 'PC01'.
                .SetCellText(.RowCount,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE),
                             "Bot ID [" & intBotID.ToString & "] " & _
                             "Name '" & mobjSession.Bots(intBotID).BotComputerName & "'", False)
            Next intBotID

            .AutosizeColumns()
            .Redraw = True
            .Refresh()
        End With

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
        System.Windows.Forms.Cursor.Current = objCurrentCursor

        If Me.mobjDiag Is Nothing Then GoTo Continue_Final_

        If Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
        End If

GoTo Continue_Final_
Continue_Final_:
    End Sub

    ''' <summary>
    ''' Called when we need to repopulate the QueueItem details in the dialog box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshQueueItemDetails()
        Dim objCurrentCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        Dim strQueueItemType As String = String.Empty
        Dim strQueueItemRunState As String = String.Empty
        ' The three display strings start empty. The two run-state mappings always assign one, and
        ' the job-type mapping may leave its string empty.
        Dim strUpdateCurrentRunState As String = String.Empty

        On Error GoTo [Catch]

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Call Me.mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
            End If
        End If

        If Me.mobjSession Is Nothing Then GoTo Continue_
        If Me.mobjQueueItem Is Nothing Then GoTo Continue_
        If Me.mvenmDetailsType <> FOXEnum.genmMgrFrmDiagDetailsType.QueueItem Then GoTo Continue_

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' QueueItemRunState and UpdateCurrentRunState are mapped separately through the same six
        ' states. A value outside those six shows as Unexpected result through Case Else.
        Select Case Me.mobjQueueItem.QueueItemRunState
            Case FOXEnum.genmMgrQueueItemRunState.Cancelled
                strQueueItemRunState = "Cancelled"
            Case FOXEnum.genmMgrQueueItemRunState.Completed
                strQueueItemRunState = "Completed"
            Case FOXEnum.genmMgrQueueItemRunState.Paused
                strQueueItemRunState = "Paused"
            Case FOXEnum.genmMgrQueueItemRunState.Running
                strQueueItemRunState = "Running"
            Case FOXEnum.genmMgrQueueItemRunState.Stopped
                strQueueItemRunState = "Stopped"
            Case FOXEnum.genmMgrQueueItemRunState.Unknown
                strQueueItemRunState = "Unknown"
            Case Else
                strQueueItemRunState = "Unexpected result"
        End Select

        Select Case Me.mobjQueueItem.UpdateCurrentRunState
            Case FOXEnum.genmMgrQueueItemRunState.Cancelled
                strUpdateCurrentRunState = "Canceled"
            Case FOXEnum.genmMgrQueueItemRunState.Completed
                strUpdateCurrentRunState = "Completed"
            Case FOXEnum.genmMgrQueueItemRunState.Paused
                strUpdateCurrentRunState = "Paused"
            Case FOXEnum.genmMgrQueueItemRunState.Running
                strUpdateCurrentRunState = "Running"
            Case FOXEnum.genmMgrQueueItemRunState.Stopped
                strUpdateCurrentRunState = "Stopped"
            Case FOXEnum.genmMgrQueueItemRunState.Unknown
                strUpdateCurrentRunState = "Unknown"
            Case Else
                strUpdateCurrentRunState = "Unexpected result"
        End Select

        'Now update the QueueItemType
        Select Case Me.mobjQueueItem.JobType
            ' JobType has no Case Else, so a type other than Solo or InputOutput shows an empty
            ' cell. InputOutput is shown as Data, as in the job view.
            Case FOXEnum.genmMgrJobType.Solo
                strQueueItemType = "Solo"
            Case FOXEnum.genmMgrJobType.InputOutput
                strQueueItemType = "Data"
        End Select

        With Me.grdMain
            .Redraw = False

            .RemoveAllRows()

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "QueueItem name", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.Nickname, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "QueueItem ID", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.QueueItemID.ToString(), False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "QueueItem JobType", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strQueueItemType, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Full database path", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.FullDataPath, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Full botflow path", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.ProjectPath, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Botflow ID", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.ProjectID, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "QueueItem Create date", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.CreateDate.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Queue Item Startdate", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.StartDate.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Queue Item UpdateCurrentRunState", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strUpdateCurrentRunState, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Queue Item RunState", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strQueueItemRunState, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Total records to process", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.TotalRecordsToProcess.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "QueueItem completed records on startUp", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.CompletedRecordsOnStartUp.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "QueueItem completed records", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), Me.mobjQueueItem.CompletedRecords.ToString, False)
            ' Uses the same per-bot lookup as RefreshJobDetails. A bot ID that cannot be resolved
            ' behaves the same way: its row keeps the label and the loop continues.
            For Each intBotID As Integer In Me.mobjQueueItem.BotIDs

                .AddRow(Nothing, Nothing)
                .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Bot ID and Computer name", False)
                .SetCellText(.RowCount,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE),
                             "Bot ID [" & intBotID.ToString & "] " & _
                             "Name '" & mobjSession.Bots(intBotID).BotComputerName & "'", False)
            Next intBotID

            .AutosizeColumns()
            .Redraw = True
            .Refresh()
        End With

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
        System.Windows.Forms.Cursor.Current = objCurrentCursor

        If Me.mobjDiag Is Nothing Then GoTo Continue_Final_

        If Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
        End If

GoTo Continue_Final_
Continue_Final_:
    End Sub

    ''' <summary>
    ''' Called when we need to repopulate the schedule details in the dialog box.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshScheduleDetails()
        ' Every schedule value is copied into a local first, and the grid is filled from the
        ' locals. The locals carry defaults, so if reading a property fails, Resume Next leaves
        ' the default in place and its row still appears.
        Dim objCurrentCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
        Dim intScheduleID As Integer = 0
        Dim colJobIDs As Dictionary(Of Integer, String) = Nothing
        ' The three dates start as the placeholder constant. Parsing it with a fixed format and
        ' the invariant culture cannot fail on a machine that uses a different date order.
        Dim datStart As DateTime = DateTime.ParseExact(mstrDefaultNoDate, mstrDefaultDateFormat, System.Globalization.CultureInfo.InvariantCulture)
        Dim datLastRun As DateTime = DateTime.ParseExact(mstrDefaultNoDate, mstrDefaultDateFormat, System.Globalization.CultureInfo.InvariantCulture)
        Dim datEnd As DateTime = DateTime.ParseExact(mstrDefaultNoDate, mstrDefaultDateFormat, System.Globalization.CultureInfo.InvariantCulture)
        Dim venmEndType As FOXEnum.genmScheduleEndType = 0
        Dim venmRule As FOXEnum.genmScheduleRecurrenceRule = 0
        ' ScheduleType defaults to 1 while the other enum locals default to 0. A default is shown
        ' only when reading the matching property fails.
        Dim venmScheduleType As FOXEnum.genmScheduleType = 1
        Dim venmScheduleItemType As FOXEnum.genmScheduleItemType = 0
        Dim strScheduleName As String = String.Empty
        Dim blnActive As Boolean
        Dim blnSunday As Boolean = False
        Dim blnMonday As Boolean = False
        Dim blnTuesday As Boolean = False
        Dim blnWednesday As Boolean = False
        Dim blnThursday As Boolean = False
        Dim blnFriday As Boolean = False
        Dim blnSaturday As Boolean = False
        Dim strNotes As String = String.Empty
        ' Interval and run-count values are held in strings here and written to the grid
        ' unchanged.
        Dim strNumberOfMinutes As String = String.Empty
        Dim strNumberOfHours As String = String.Empty
        Dim strNumberOfDays As String = String.Empty
        Dim strNumberOfWeeks As String = String.Empty
        Dim strNumberOfRuns As String = String.Empty
        Dim intRunsPerformed As Integer = 0

        On Error GoTo [Catch]

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Call Me.mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
            End If
        End If

        If Me.mobjSession Is Nothing Then GoTo Continue_
        If Me.mobjSchedule Is Nothing Then GoTo Continue_
        If Me.mvenmDetailsType <> FOXEnum.genmMgrFrmDiagDetailsType.Schedule Then GoTo Continue_

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' All properties are read in one block before the grid is touched. A failure while reading
        ' one property resumes at the next assignment, so the remaining properties are still
        ' copied.
        With Me.mobjSchedule
            intScheduleID = .ScheduleID
            colJobIDs = .JobIDs
            datStart = .StartDateTime
            datLastRun = .LastRunDateTime
            datEnd = .EndDateTime
            venmEndType = .EndType
            venmRule = .RecurrenceRule
            venmScheduleType = .ScheduleType
            venmScheduleItemType = .ScheduleItemType
            strScheduleName = .ScheduleItemName
            blnActive = .Active
            blnSunday = .Sunday
            blnMonday = .Monday
            blnTuesday = .Tuesday
            blnWednesday = .Wednesday
            blnThursday = .Thursday
            blnFriday = .Friday
            blnSaturday = .Saturday
            strNotes = .Notes
            strNumberOfMinutes = .NumberOfMinutes
            strNumberOfHours = .NumberOfHours
            strNumberOfDays = .NumberOfDays
            strNumberOfWeeks = .NumberOfWeeks
            strNumberOfRuns = .NumberOfRuns
            intRunsPerformed = .RunsPerformed
        End With

        With Me.grdMain
            .Redraw = False

            .RemoveAllRows()

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Schedule name", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strScheduleName, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Schedule ID", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), intScheduleID.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Schedule Type", False)
            ' ToString on an enum local shows the member name, or the number when the value
            ' matches no named member.
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), venmScheduleType.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Schedule Item Type", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), venmScheduleItemType.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Start Date", False)
            ' DateTime.ToString with no format follows the current culture. The date text in the
            ' grid, and therefore in a saved file, differs between locales.
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), datStart.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Last Run Date", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), datLastRun.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "End Date", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), datEnd.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "End Type", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), venmEndType.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Recurrence Rule", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), venmRule.ToString, False)

            .AddRow(Nothing, Nothing)
            ' Each day flag is shown as True or False.
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Sunday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnSunday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Monday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnMonday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Tuesday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnTuesday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Wednesday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnWednesday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Thursday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnThursday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Friday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnFriday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Saturday", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), blnSaturday.ToString, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Notes", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strNotes, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Number of Minutes", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strNumberOfMinutes, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Number of Hours", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strNumberOfHours, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Number of Days", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strNumberOfDays, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Number of Weeks", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strNumberOfWeeks, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Number of Runs", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), strNumberOfRuns, False)

            .AddRow(Nothing, Nothing)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Runs Performed", False)
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE), intRunsPerformed.ToString, False)

            ' The loop runs over the dictionary's Values, not its Keys. Each String value is
            ' converted to Integer as the job ID, so a value that is not numeric raises an error
            ' that [Catch] logs. If colJobIDs is Nothing, reading .Values raises an error as well.
            For Each intJobID As Integer In colJobIDs.Values

                .AddRow(Nothing, Nothing)

                .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_NAME), "Job ID and Job name", False)

                ' The entry from mobjSession.Jobs is cast to CJob to read JobName. Example: for
                ' job ID 3 named Nightly, the value cell reads Job ID [3] Name 'Nightly'.
                .SetCellText(.RowCount,
                             .ColumnNoByColumnKey(mstrCOLUMN_KEY_PROPERTY_VALUE),
                             "Job ID [" & intJobID.ToString & "] " & _
                             "Name '" & CType(mobjSession.Jobs(intJobID), DraroRa.CJob).JobName & "'", False)
            Next intJobID

            .AutosizeColumns()
            .Redraw = True
            .Refresh()
        End With

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
        System.Windows.Forms.Cursor.Current = objCurrentCursor

        If Me.mobjDiag Is Nothing Then GoTo Continue_Final_

        If Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
        End If

GoTo Continue_Final_

Continue_Final_:
    End Sub

    ''' <summary>
    ''' Called when we save the details shown in the grid to a text file.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveDetails(blnFormatValueToWidestLength As Boolean)
        ' Writes the grid to a text file as bracketed, space-padded columns: a header line, a
        ' dashed divider, one line per grid row and a closing divider. Both callers in this form
        ' pass True, so the value column is padded to its widest entry as well as the name column.
        Dim strFileName As String = String.Empty
        Dim intRow As Integer = 0
        Dim strLine As String = String.Empty
        Dim strPropertyWithSpaces As String = String.Empty
        Dim strValueWithSpaces As String = String.Empty
        Dim strDividerLine As String = String.Empty
        Dim sbDividerLine As System.Text.StringBuilder = Nothing
        Dim intMaxPropertyNameLength As Integer = 0
        Dim intMaxValueLength As Integer = 0

        On Error GoTo [Catch]

        sbDividerLine = New System.Text.StringBuilder(255)

        ' PromptForSaveFileName fills strFileName, with the dialog titled Save Details and
        ' filtered to .txt files. The cancel case, where the name stays empty, is handled in
        ' [Catch].
        Me.mobjFTWin32.PromptForSaveFileName(Me.Handle.ToInt32, "Save Details", "C:\ProgramData\Foxtrot Suite", "Text File (*.txt)|*.txt", strFileName, "", False, True, "")

        With Me.grdMain
            ' Widths start at the header lengths, 8 for Property and 5 for Value, so a column is
            ' never narrower than its heading.
            intMaxPropertyNameLength = "Property".Length
            intMaxValueLength = "Value".Length

            ' Columns are read by position, 1 for the name and 2 for the value, which matches the
            ' order in which the constructor adds them.
            For intRow = 1 To .RowCount
                If .GetCellText(intRow, 1).Length > intMaxPropertyNameLength Then
                    intMaxPropertyNameLength = .GetCellText(intRow, 1).Length
                End If

                ' When the flag is False, the value width stays at 5 and values are written
                ' unpadded, so line lengths vary.
                If blnFormatValueToWidestLength = True Then
                    If .GetCellText(intRow, 2).Length > intMaxValueLength Then
                        intMaxValueLength = .GetCellText(intRow, 2).Length
                    End If
                End If
            Next intRow

            'Pad the column headers as well...
            If "Property".Length < intMaxPropertyNameLength Then
                ' Example: with a widest name of 20 characters, Property gets 12 trailing spaces
                ' so the header lines up with the rows.
                strPropertyWithSpaces = "Property" & Space(intMaxPropertyNameLength - "Property".Length)
            Else
                strPropertyWithSpaces = "Property"
            End If

            If blnFormatValueToWidestLength = True Then
                If "Value".Length < intMaxValueLength Then
                    strValueWithSpaces = "Value" & Space(intMaxValueLength - "Value".Length)
                Else
                    strValueWithSpaces = "Value"
                End If
            Else
                strValueWithSpaces = "Value"
            End If

            'Write the column headings
            strLine = "[" & strPropertyWithSpaces & "][" & strValueWithSpaces & "]"
            ' The header is written first and is the only write that passes False for both flags.
            ' Every later line passes True, True.
            mobjFTWin32.WriteStringToTextFile(strFileName, strLine, False, False)

            'Create a divider row under the column label line
            sbDividerLine.Append("-"c, intMaxPropertyNameLength + intMaxValueLength + 6)
            ' The divider holds name width plus value width plus 6 dashes. For widths 20 and 30
            ' that is 56 dashes, written inside square brackets.
            mobjFTWin32.WriteStringToTextFile(strFileName, "[" & sbDividerLine.ToString & "]", True, True)

            For intRow = 1 To .RowCount

                strPropertyWithSpaces = .GetCellText(intRow, 1)

                If strPropertyWithSpaces.Length < intMaxPropertyNameLength Then
                    ' Names shorter than the widest are padded on the right. None are cut, because
                    ' the width is the maximum found in the first pass.
                    strPropertyWithSpaces = strPropertyWithSpaces & Space(intMaxPropertyNameLength - Len(strPropertyWithSpaces))
                End If

                strValueWithSpaces = .GetCellText(intRow, 2)

                ' Values are padded only when the flag asks for it, using the width found in the
                ' first pass.
                If blnFormatValueToWidestLength = True Then
                    If Len(strValueWithSpaces) < intMaxValueLength Then
                        strValueWithSpaces = strValueWithSpaces & Space(intMaxValueLength - Len(strValueWithSpaces))
                    End If
                End If

                strLine = "[" & strPropertyWithSpaces & "][" & strValueWithSpaces & "]"

                Call Me.mobjFTWin32.WriteStringToTextFile(strFileName, strLine, True, True)

            Next intRow

        End With

        ' The builder is cleared and refilled with the same count, so the closing divider matches
        ' the one under the header.
        sbDividerLine.Remove(0, sbDividerLine.Length)
        sbDividerLine.Append("-"c, intMaxPropertyNameLength + intMaxValueLength + 6)
        Call mobjFTWin32.WriteStringToTextFile(strFileName, "[" & sbDividerLine.ToString & "]", True, True)

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        'IndexError can get raised when we try to do strFileName.  The default is an empty string.  If the user clicks cancel
        'then this value stays empty and we get an IndexError.  So we want to clear the MsgBox in this circumstance.
        If Err.Number = 32755 Then Exit Sub

        ' The Exit Sub for error 32755 leaves before Continue_, so in that case both MyPrintErr
        ' and the trace exit are skipped. Err.Number is still set at that check because the trace
        ' call above only reads it.
        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next

        ' The builder is released under On Error Resume Next before the trace exit.
        sbDividerLine = Nothing

        If Me.mobjDiag Is Nothing Then GoTo Continue_Final_

        If Me.mobjDiag.IsTraceOn Then
            Me.mobjDiag.AddTraceExit(System.Reflection.MethodBase.GetCurrentMethod(), 0, 0, -1)
        End If

GoTo Continue_Final_

Continue_Final_:
    End Sub

    ''' <summary>
    ''' Called when we do the validations for the Schedule item details in the dialog box.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Validation() As Boolean
        Dim blnValidationOK As Boolean = False

        On Error GoTo [Catch]

        blnValidationOK = True

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn Then
                Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc, 0, 1, -1)
            End If
        End If

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next

        ' The result is assigned after Continue_. The normal path and a resumed error path both
        ' return blnValidationOK from here.
        Validation = blnValidationOK

GoTo Continue_Final_
Continue_Final_:
    End Function
#End Region

    Private Sub tbrMain_ItemClicked(venmItemType As ValleMex.ccToolbar.genmToolbarItemType, strKey As String, rectItemLoc As Rectangle) Handles tbrMain.ItemClicked

        On Error GoTo [Catch]

        ' Keys match those given to AddItem in ApplyTheme. mnuDetails has an empty Case so a click
        ' on that menu heading is not logged. Any other key, mnuEdit included, is logged as
        ' unhandled.
        Select Case strKey
            Case "SAVE"
                Call SaveDetails(True)
            Case "SEARCH"
                FOXDiag.MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "TODO")
            Case "mnuDetails"

            Case Else
                FOXDiag.MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unhandled key -> (strKey='" & strKey & "')")
        End Select

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
    End Sub

    Private Sub tbrMain_MenuItemClicked(strKey As String, strDetail As String, ByRef blnKeyHandled As Boolean) Handles tbrMain.MenuItemClicked

        On Error GoTo [Catch]

        ' mnuDetailsSave saves with the value column padded, mnuDetailsClose closes the form, and
        ' any other key, mnuEditEdit included, is logged.
        Select Case strKey

            Case "mnuDetailsSave"
                Call SaveDetails(True)

            Case "mnuDetailsClose"
                Me.Close()

            Case Else
                FOXDiag.MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unhandled key -> (strKey='" & strKey & "')")
        End Select

GoTo Continue_
[Catch]:
        Dim intERRNum As Integer = Err.Number
        Dim strERRDesc As String = Err.Description

        FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)
        Resume Next
Continue_:
        On Error Resume Next
    End Sub

#Region "properties of Form_Details"
    ''' <summary>
    ''' Read by RefreshBotDetails on Load. Assign it before the form is shown, with DetailsType set
    ''' to Bot.
    ''' </summary>
    Public Property Bot() As DraroRa.CBot
        Get
            Return mobjBot
        End Get
        Set(value As DraroRa.CBot)
            mobjBot = value
        End Set
    End Property

    ''' <summary>
    ''' Read once in the Load handler to choose the view, and again by each refresh routine as a
    ''' guard.
    ''' </summary>
    Public Property DetailsType() As FOXEnum.genmMgrFrmDiagDetailsType
        Get
            Return mvenmDetailsType
        End Get
        Set(value As FOXEnum.genmMgrFrmDiagDetailsType)
            mvenmDetailsType = value
        End Set
    End Property

    ''' <summary>
    ''' A Diag assigned here is replaced by the session's Diag if Session is assigned afterwards.
    ''' </summary>
    Public Property Diag() As FOXDiag.CDiag
        Get
            Return mobjDiag
        End Get
        Set(value As FOXDiag.CDiag)
            mobjDiag = value
        End Set
    End Property

    ''' <summary>
    ''' Read by RefreshJobDetails on Load. Assign it before the form is shown, with DetailsType set
    ''' to Job.
    ''' </summary>
    Public Property Job() As DraroRa.CJob
        Get
            Return mobjJob
        End Get
        Set(value As DraroRa.CJob)
            mobjJob = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. Read only by RefreshScheduleDetails, which also needs DetailsType set to
    ''' Schedule.
    ''' </summary>
    Public WriteOnly Property Schedule() As DraroRa.CScheduleItem
        Set(value As DraroRa.CScheduleItem)
            mobjSchedule = value
        End Set
    End Property

    ''' <summary>
    ''' Write-only. Read only by RefreshQueueItemDetails, which also needs DetailsType set to
    ''' QueueItem.
    ''' </summary>
    Public WriteOnly Property QueueItem() As DraroRa.CQueueItem
        Set(value As DraroRa.CQueueItem)
            mobjQueueItem = value
        End Set
    End Property

    Public WriteOnly Property Session() As FOXSession.CMgrSession
        Set(value As FOXSession.CMgrSession)
            ' Assigning Nothing stores Nothing and skips everything else. Diagnostics, theme,
            ' helper and toolbar keep their earlier values, and the refresh routines then return
            ' early.
            On Error GoTo [Catch]

            Me.mobjSession = value

            If Me.mobjSession Is Nothing Then GoTo Continue_

            With Me.mobjSession
                ' Replaces any Diag assigned earlier, so from here on tracing follows the
                ' session's diagnostics object.
                Me.mobjDiag = .Diag
                Me.mobjTheme = .Theme
                Me.mobjMainImageList = .MainImageList

                ' Both controls receive the theme and image list here. ApplyTheme runs last, once
                ' all of these are in place.
                Me.tbrMain.Theme = .Theme

                Me.grdMain.Theme = .Theme
                Me.grdMain.MainImageList = .MainImageList
                Me.grdMain.LanguageEngine = .LanguageEngine

                Me.tbrMain.MainImageList = .MainImageList

                ' SaveDetails writes through this helper, so saving needs a non-Nothing session to
                ' have been assigned.
                Me.mobjFTWin32 = .FTWin32Helper
            End With

            Call Me.ApplyTheme()

GoTo Continue_
[Catch]:
            Dim intERRNum As Integer = Err.Number
            Dim strERRDesc As String = Err.Description

            FOXDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), intERRNum, strERRDesc)

            Resume Next
Continue_:
            On Error Resume Next
        End Set
    End Property
#End Region

End Class
