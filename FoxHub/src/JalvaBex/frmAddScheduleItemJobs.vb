' A modal dialog that lets the user choose jobs from the session's job collection and hands their
' IDs back to the caller through JobIDs. Session is expected to be set before the form loads,
' because InitFormLayout reads captions and the job list from it. The layout holds a checkbox grid
' listing every job, plus a hidden grid of job names that feeds the textbox dropdown. A text
' change that exactly matches a job name makes HandleAddJob append another row for that job. On
' OK, Validation requires at least one checked row, the checked rows' tags are copied into JobIDs,
' and DialogResult becomes OK; every other way out leaves it at Cancel.
Imports FoxHub
Imports FOXSession
Imports FOXControls
Imports ValleMex
Imports DraroRa
Imports FOXThemes
Imports FOXImapAPI
Imports FOXDiag
Imports FOXEnum

Namespace Global.JalvaBex
Public Class frmAddScheduleItemJobs

    ''' <summary>
    ''' Column key shared by both grids; cells are addressed through ColumnNoByColumnKey, so the job
    ''' name column is found by this key rather than by position.
    ''' </summary>
    Private Const mstrCOLUMN_KEY_JOB As String = "COLUMN_JOB"

    ''' <summary>
    ''' Keys under which the layout engine registers controls; every Control(key) lookup in the
    ''' handlers must use the same constants that InitFormLayout used to create them.
    ''' </summary>
    Private Const mstrKEY_LABEL_JOBSTOADD As String = "lblJobsToAdd"
    Private Const mstrKEY_TEXTBOX_JOBSTOADD As String = "txtJobsToAdd"
    Private Const mstrKEY_GRID_JOBSTORUN As String = "grdJobsToRun"

    Private Const mstrKEY_SECTION_GRIDJOBSTOADD As String = "grdJobsToAddGrid"
    Private Const mstrKEY_GRID_JOBSTOADD As String = "grdJobsToAdd"


    Private mobjSession As CMgrSession = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjTheme As CTheme = Nothing
    Private mobjMainImageList As ImageList = Nothing

    ''' <summary>
    ''' Declared WithEvents so the ButtonBarButtonClick and TextboxTextChanged handlers at the end
    ''' of the class are wired to this engine.
    ''' </summary>
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing

    ''' <summary>
    ''' Maps the 1-based row number in the jobs-to-run grid to that row's job ID as a string; it is
    ''' filled only in HandleOKClick.
    ''' </summary>
    Private mdicJobID As Dictionary(Of Integer, String) = Nothing   'GUID or ID

    ''' <summary>
    ''' Read by the caller after the dialog returns OK. The setter replaces the dictionary that
    ''' HandleOKClick adds to, so keys already present make Dictionary.Add raise, and the handler
    ''' logs that and moves on.
    ''' </summary>
    Public Property JobIDs As Dictionary(Of Integer, String)
        'JobID = Grid.getRowTag(i)
        'Used to populate the message grid
        'Caller will populate the Job object with this ID
        Get
            Return mdicJobID
        End Get
        Set(value As Dictionary(Of Integer, String))
            mdicJobID = value
        End Set
    End Property

    ''' <summary>
    ''' Caches Diag, Theme and the image list from the session, gives the session to the layout
    ''' engine as ControlCore, then applies the theme. Any error is logged and Resume Next carries
    ''' on with the following statement.
    ''' </summary>
    Public WriteOnly Property Session As CMgrSession

        Set(value As CMgrSession)
            On Error GoTo eh
            mobjSession = value
            With mobjSession
                mobjDiag = .Diag
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
            End With
            With mobjFormLayoutEngine
                .ControlCore = mobjSession
            End With
            ApplyTheme()
            Exit Property
eh:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Set

    End Property

    ''' <summary>
    ''' Creates the layout engine and an empty ID dictionary before any event can run. DialogResult
    ''' starts as Cancel, so closing the form any way other than through HandleOKClick reports
    ''' Cancel to the caller.
    ''' </summary>
    Public Sub New()
        On Error GoTo eh
        InitializeComponent()
        mobjFormLayoutEngine = New CFormLayoutEngine 'this is show modal form, no need for theme update
        mdicJobID = New Dictionary(Of Integer, String)   'GUID or ID
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Text = "Add Jobs"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent

        Me.Size = New System.Drawing.Size(600, 700)

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Centers the form and builds its controls; this depends on Session having been assigned
    ''' already.
    ''' </summary>
    Private Sub frmAddScheduleItemJobs_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        On Error GoTo eh
        Me.CenterToParent()
        InitFormLayout()
        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub frmAddScheduleItemJobs_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        On Error GoTo eh

        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

#Region "Keypress Handling"
    ''' <summary>
    ''' Gives the bottom button bar the first chance at each key, so the Enter and Escape hotkeys
    ''' set in InitFormLayout act as OK and Cancel. Returning True stops further processing of a key
    ''' the bar handled.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        On Error GoTo eh
        If Not mobjFormLayoutEngine.BottomButtonBar Is Nothing Then
            If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) Then
                Return True
            End If
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function
#End Region

#Region "Theme Handling"

    ''' <summary>
    ''' Only the form background is themed; the method returns early when the session has no theme.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo eh
        If mobjSession.Theme Is Nothing Then Exit Sub
        Me.BackColor = mobjSession.Theme.FormBackcolor
        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Finds the first job whose JobName equals the textbox text and appends a row for it, tagged
    ''' with its JobID. Empty text or text matching no job name leaves the grid unchanged. For
    ''' example, text equal to the name of job 7 adds one row whose tag is 7.
    ''' </summary>
    Private Sub HandleAddJob()
        On Error GoTo eh

        Dim strJobSearchName As String
        Dim objJob As CJob = Nothing

        If mobjFormLayoutEngine Is Nothing Then Exit Sub
        If mobjSession Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_JOBSTOADD) Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN) Is Nothing Then Exit Sub

        Dim objInput As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_JOBSTOADD)
        strJobSearchName = objInput.Text
        If strJobSearchName = "" Then Exit Sub
        objInput = Nothing

        With mobjSession.Jobs
            For Each objJobItem As CJob In .Values
                If objJobItem.JobName = strJobSearchName Then
                    objJob = objJobItem
                    Exit For
                End If
            Next
        End With
        If objJob Is Nothing Then Exit Sub

        ' Redraw is turned off while the row is added and filled, then restored and followed by
        ' Refresh so the grid repaints once.
        Dim powergrid As ucPowerGrid = mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN)
        With powergrid.Grid
            .Redraw = False
            .AddRow()
            ' Immediately after AddRow, RowCount is the index of the new row, because cell and tag
            ' rows are 1-based.
            .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOB), strJobSearchName)
            .SetRowTag(.RowCount, objJob.JobID)
            .Redraw = True
            .Refresh()
        End With
        powergrid = Nothing

        ' Lets the layout engine recompute its layout now that the grid has another row.
        mobjFormLayoutEngine.RefreshDisplay()

        objJob = Nothing
        Exit Sub
eh:
        ' When diagnostic tracing is on the error is also traced, then logged; Resume Next
        ' continues after the failing statement.
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description, , , )
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
#End Region

#Region "Form Buttons"
    Private Sub HandleCancelClick()
        'Cancel clicked
        On Error GoTo eh
        ' Sets Cancel explicitly before closing, even though the constructor already defaulted to
        ' it.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub HandleHelpClick()
        'Help Clicked
        On Error GoTo eh
        mobjSession.ShowHelp("JalvaBex\Using_JalvaBex.htm")
        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Does nothing and leaves the form open if Validation fails. Otherwise each checked row is
    ''' recorded with its row number as the key. Checkboxes are read at intRow - 1 and tags at
    ''' intRow, because RowChecked is 0-based and GetRowTag is 1-based. Example: if rows 2 and 5 are
    ''' checked with tags 11 and 40, JobIDs becomes {2:"11", 5:"40"}.
    ''' </summary>
    Private Sub HandleOKClick()
        'OK clicked
        On Error GoTo eh

        If Not Validation() Then Exit Sub

        If Not mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN) Is Nothing Then
            With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN), ucPowerGrid).Grid
                If .RowCount > 0 Then
                    For intRow As Integer = 1 To .RowCount
                        If .RowChecked(intRow - 1) = True Then
                            ' CInt then ToString turns the tag into a plain decimal integer
                            ' string.
                            mdicJobID.Add(intRow, CInt(.GetRowTag(intRow)).ToString)
                        End If
                    Next
                End If
            End With
        End If

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

#Region "Form Control"

    ''' <summary>
    ''' Builds two sections. The first holds the job-name textbox and a checkbox grid of all session
    ''' jobs, tagged by JobID. The second holds a plain grid of the same jobs tagged by name; it is
    ''' hidden and serves only as the textbox dropdown source. The button bar is added last, then
    ''' everything is displayed.
    ''' </summary>
    Private Sub InitFormLayout()
        'setup form content
        On Error GoTo eh

        Me.Text = mobjSession.Lang("FORM_ADDSCHEDULEITEMJOBS_TITLEBAR_TEXT")
        With mobjFormLayoutEngine
            With .AddSection("SECTION1", 1).Column(1)
                Dim objtextbox As ucTextbox = .AddLabelTextbox(mstrKEY_LABEL_JOBSTOADD, _
                                                    mobjSession.Lang("FORM_ADDSCHEDULEITEMJOBS_ADDJOB"), _
                                                    mstrKEY_TEXTBOX_JOBSTOADD, _
                                                    "", _
                                                    False, _
                                                    False, _
                                                    FOXControls.CLayoutControl.genmLayoutWidth_Textbox.MEDIUM)

                ' After a dropdown pick, the textbox clears its text.
                objtextbox.ClearTextOnDropdownSelected = True
                objtextbox = Nothing

                Dim objPowerGrid As ucPowerGrid = .AddPowerGrid(mstrKEY_GRID_JOBSTORUN, 3, , , 80)
                With objPowerGrid.Grid
                    .Redraw = False
                    .ShowCheckboxes = True
                    .EnableIcons(True, False)
                    .AddColumn(mobjSession.Lang("FORM_ADDSCHEDULEITEMJOBS_NAME"), 200, 10, True, False, False, _
                               0, mstrCOLUMN_KEY_JOB, CGridCol.menmTextAlignment.gsTextAlignLeft)

                    For Each objJob As CJob In mobjSession.Jobs.Values
                        .AddRow()
                        .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOB), objJob.JobName)
                        .SetRowTag(.RowCount, objJob.JobID)
                        ' Every listed job starts unchecked; RowChecked takes a 0-based index,
                        ' hence RowCount - 1.
                        .RowChecked(.RowCount - 1) = False
                    Next

                    .AutosizeColumns()
                    .Redraw = True
                End With
                objPowerGrid = Nothing
            End With

            With .AddSection(mstrKEY_SECTION_GRIDJOBSTOADD, 1)
                With .Column(1).AddGrid(mstrKEY_GRID_JOBSTOADD, 3, , , 65)
                    .Redraw = False
                    .AddColumn(mobjSession.Lang("FORM_ADDSCHEDULEITEMJOBS_NAME"), 200, 100, False, False, False, 0, mstrCOLUMN_KEY_JOB, CGridCol.menmTextAlignment.gsTextAlignLeft)
                    .ShowCheckboxes = False 'only for adding items, you cannot check anything here
                    .MultiSelect = False
                    For Each objJob As CJob In mobjSession.Jobs.Values
                        .AddRow()
                        .SetCellText(.RowCount, .ColumnNoByColumnKey(mstrCOLUMN_KEY_JOB), objJob.JobName)
                        ' Here the tag is the job name, not the JobID as in the first grid.
                        .SetRowTag(.RowCount, objJob.JobName)
                    Next
                    .AutosizeColumns()
                    .Redraw = True
                End With
                ' Only the section panel is hidden; the grid and its contents stay alive, so the
                ' textbox dropdown can still use them.
                .RealSectionPanel.Visible = False
            End With

            'hide autosuggest now (but keep it because we want to use its objects)
            With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_JOBSTOADD), ucTextbox)
                .AddButton(ucTextbox.genmTextboxButtonTypes.DropdownFromList)
                ' The dropdown button lists the hidden grid's contents, so the user picks from the
                ' session's job names.
                .DropdownGridContents = DirectCast(mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTOADD), ucGrid).GridContents
            End With

            ' OK, Cancel and Help buttons; Enter maps to OK and Escape to Cancel, and
            ' ProcessCmdKey routes both keys to them.
            .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.OK_Cancel_Help)
            .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.gsBBobjOk).HotKeys = New System.Windows.Forms.KeyEventArgs(Keys.Enter)
            .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.gsBBobjCancel).HotKeys = New System.Windows.Forms.KeyEventArgs(Keys.Escape)

            ' Puts the built sections onto this form, so it has to come after all sections and the
            ' button bar have been added.
            .Display(Me)
        End With

        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns True only when at least one row of the jobs-to-run grid is checked. Otherwise it
    ''' shows a warning, focuses the grid and returns False. It also returns False when the engine
    ''' or session is missing, because blnPass starts at False.
    ''' </summary>
    Private Function Validation() As Boolean
        Dim blnPass As Boolean = False
        Dim blnSelectedJob As Boolean = False

        On Error GoTo eh
        If mobjFormLayoutEngine Is Nothing Then Exit Function
        If mobjSession Is Nothing Then Exit Function

        If Not mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN) Is Nothing Then
            With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN), ucPowerGrid).Grid
                If .RowCount > 0 Then
                    For i As Integer = 1 To .RowCount
                        If .RowChecked(i - 1) = True Then
                            blnSelectedJob = True
                            Exit For
                        End If
                    Next
                End If
            End With
        End If

        If blnSelectedJob = False Then
            'msg: no job selected to add
            MsgBox("Please select a Job to Run", MsgBoxStyle.Exclamation, "Warning")
            If Not mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN) Is Nothing Then
                With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_GRID_JOBSTORUN), ucGrid)
                    .Focus()
                End With
            End If
        Else
            blnPass = True
        End If

        Validation = blnPass
        Exit Function
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Routes the button bar's OK, Cancel and Help clicks to their handlers; any other button value
    ''' is ignored.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(ByVal venmButton As CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As System.Drawing.Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
        On Error GoTo eh

        Select Case venmButton
            Case CFormLayoutEngine.menmButtonBarButton.gsBBobjOk : Call HandleOKClick()
            Case CFormLayoutEngine.menmButtonBarButton.gsBBobjCancel : Call HandleCancelClick()
            Case CFormLayoutEngine.menmButtonBarButton.gsBBobjHelp : Call HandleHelpClick()
        End Select

        Exit Sub
eh:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Reacts only to the jobs textbox. Every change of its text calls HandleAddJob, so a row is
    ''' added whenever the text, typed or picked from the dropdown, exactly equals a job name. For
    ''' example, with jobs named "Backup" and "Backup2", typing "Backup2" adds "Backup" at the sixth
    ''' keystroke and then "Backup2" at the seventh.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_TextBoxTextChanged(ByRef objSender As ValleMex.ucTextbox, ByVal e As System.EventArgs, ByVal strkey As String) Handles mobjFormLayoutEngine.TextboxTextChanged
        On Error GoTo eh

        If mobjFormLayoutEngine Is Nothing Then Exit Sub
        If mobjSession Is Nothing Then Exit Sub

        Select Case strkey
            Case mstrKEY_TEXTBOX_JOBSTOADD
                If Not mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_JOBSTOADD) Is Nothing Then
                    Call HandleAddJob()
                End If
        End Select
        Exit Sub
eh:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description, , , )
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

End Class
End Namespace
