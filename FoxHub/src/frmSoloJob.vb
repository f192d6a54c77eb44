' Runs a modal dialog that creates or edits a solo job: a job name, a botflow file, the bots that
' run it (picked by checking grid rows), an optional startup task and notes. Before the form
' loads, the caller sets Session, Bots and Mode, and in edit mode also Job. The Load handler
' builds every control through the layout engine, then fills them from the edited job or from the
' current property values. Each change to the botflow path opens that botflow to fill the startup
' task list. OK runs validation, copies the control values back into the fields and closes, so the
' caller reads JobName, ProjectPath, BotIDs, StartupTaskID and Notes only after a DialogResult of
' OK.
Imports FOXCollection.CGeneric_Collection
Imports ValleMex.ucPowerGrid
Imports FOXCore.CLicense
Imports FOXEnum.genmKeyCode
Imports FOXCore.CUser
Imports FOXSession.CMgrSession
Imports FOXDiag.CDiag
Imports FOXThemes.CTheme
Imports FOXTokens.CEngine_Tokens
Imports DraroRa.CJob
Imports DraroRa.CBot
Imports FOXProject.CProject
Imports FOXProject.CTaskGroup
Imports FOXProject.CTask
Imports FOXControls.CLayoutControl
Imports ValleMex.ccCheckbox
Imports ValleMex.ucTextBox
Imports ValleMex.ccCombo
Imports FOXControls.CFormLayoutEngine
Imports FOXControls
Imports ValleMex
Imports FOXCore
Imports FOXEnum
Imports FOXSession
Imports FOXDiag
Imports FOXThemes
Imports FOXTokens
Imports FOXProject
Imports DraroRa

''' <summary>
''' All state lives in private fields shared by the property accessors, the load methods and the OK
''' handler, and the controls are reached only through the layout engine by their string keys.
''' </summary>
Public Class frmSoloJob

#Region "Methods - Class"

    ''' <summary>
    ''' Both constructors create the layout engine and the job list before anything else, because
    ''' the Session setter and every later handler use the engine without checking it for Nothing.
    ''' </summary>
    Public Sub New()

        'Error Handler
        On Error GoTo PROC_ERR

        'This call is required by the Windows Form Designer.
        Call InitializeComponent()

        'Initialize Form Layout Engine
        mobjFormLayoutEngine = New FOXControls.CFormLayoutEngine

        'Initialize other variables
        mlstCurrentJobs = New List(Of String)

        'Configure Form
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Solo Job"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(600, 700)
        ' Cancel is the default result, so closing the window any way other than a successful OK
        ' gives the caller Cancel.
        Me.DialogResult = DialogResult.Cancel

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Same setup as the parameterless constructor, and it also stores the flag passed in, which
    ''' the shown code only keeps in its field.
    ''' </summary>
    Public Sub New(ByVal blnShowFutureFeatures As Boolean)

        'Error Handler
        On Error GoTo PROC_ERR

        'This call is required by the Windows Form Designer.
        Call InitializeComponent()

        'Initialize Form Layout Engine
        mobjFormLayoutEngine = New FOXControls.CFormLayoutEngine

        'Initialize other variables
        mlstCurrentJobs = New List(Of String)

        'Configure Form
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Solo Job"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New Size(600, 700)
        Me.DialogResult = DialogResult.Cancel

        'Initialize Variables
        mblnShowFutureFeatures = blnShowFutureFeatures

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

#End Region

#Region "Properties - Public"

    ''' <summary>
    ''' Declared WithEvents so the two conversion-notice handlers at the end of the class answer
    ''' this project's events while ValidateProject is opening a botflow.
    ''' </summary>
    Private WithEvents mobjProject As CProject

    ''' <summary>
    ''' Serves as input and output: LoadValues checks the grid rows whose tags are in this list, and
    ''' HandleOKClick replaces it with a new list of the checked rows' bot IDs.
    ''' </summary>
    Public Property BotIDs As List( Of Integer )
        Get
            Return mlstBotIDs
        End Get
        Set(value As List( Of Integer ))
            mlstBotIDs = value
        End Set
    End Property

    ''' <summary>
    ''' Source of the grid rows; it must be set before the form loads, because InitFormLayout runs
    ''' For Each over it, and a Nothing list raises an error that skips the rest of the layout.
    ''' </summary>
    Public Property Bots As List( Of CBot )
        Get
            Return mlstBots
        End Get
        Set(value As List( Of CBot ))
            mlstBots = value
        End Set
    End Property

    Public Property DemoMode As Boolean
        Get
            Return mblnDemoMode
        End Get
        Set(value As Boolean)
            mblnDemoMode = value
        End Set
    End Property

    Public Property Mode As genmFormMode
        Get
            Return mvenmFormMode
        End Get
        Set(value As genmFormMode)
            mvenmFormMode = value
        End Set
    End Property

    ''' <summary>
    ''' Read only by LoadEditValues, and only when Mode is edit mode.
    ''' </summary>
    Public WriteOnly Property Job() As CJob
        Set(value As CJob)
            mobjJobToEdit = value
        End Set
    End Property

    Public Property JobName() As String
        Get
            Return mstrName
        End Get
        Set(value As String)
            mstrName = value
        End Set
    End Property

    ''' <summary>
    ''' Stays zzmMgrNone until the Load handler runs LoadValues, or until LoadEditValues gets
    ''' through all of its loading.
    ''' </summary>
    Public ReadOnly Property JobType() As genmMgrJobType
        Get
            Return mvenmJobType
        End Get
    End Property

    Public Property Notes() As String
        Get
            Return mstrNotes
        End Get
        Set(value As String)
            mstrNotes = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the botflow last built by ValidateProject; it is Nothing before any validation, or
    ''' after a botflow failed the publish check under botflow licensing.
    ''' </summary>
    Public ReadOnly Property Project() As CProject
        Get
            Return mobjProject
        End Get
    End Property

    Public Property ProjectPath() As String
        Get
            Return mstrProjectPath
        End Get
        Set(value As String)
            mstrProjectPath = value
        End Set
    End Property

    ''' <summary>
    ''' Must be assigned before the form is shown, because InitFormLayout, the validators and the
    ''' help button all call into the session without checking it for Nothing.
    ''' </summary>
    Public WriteOnly Property Session() As CMgrSession
        Set(value As CMgrSession)

            'Error Handler
            On Error GoTo PROC_ERR

            'Set session
            mobjSession = value

            'Set session objects
            With mobjSession
                mobjCurrentUser = .CurrentUser
                mobjDiag = .Diag
                mobjEngineTokens = mobjEngineTokens
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
            End With

            'Set control core
            With mobjFormLayoutEngine
                ' The layout engine gets the session as its control core before any control
                ' exists, since InitFormLayout creates the controls later, in the Load handler.
                .ControlCore = mobjSession
            End With

            'Apply theme
            Call ApplyTheme()

PROC_EXIT:
            Exit Property

PROC_ERR:
            Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
            Resume PROC_EXIT

        End Set
    End Property

    ''' <summary>
    ''' Holds -2 until OK is pressed. HandleOKClick then stores -1 for no startup task, or the
    ''' selected task's ID.
    ''' </summary>
    Public Property StartupTaskID As Integer
        Get
            Return mintStartUpID
        End Get
        Set(value As Integer)
            mintStartUpID = value
        End Set
    End Property

#End Region

#Region "Properties - Private"

    'Form Controls Section
    Private mobjSession As CMgrSession = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjTheme As CTheme = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjCurrentUser As CUser = Nothing
    Private mobjEngineTokens As CEngine_Tokens = Nothing
    Private mobjJobToEdit As CJob = Nothing

    'Properties
    Private mintStartUpID As Integer = -2

    'Form Layout Constants
    Private Const mstrCOLUMN_KEY_BOT As String = "COLUMN_BOT"
    Private Const mstrCOLUMN_KEY_STATUS As String = "COLUMN_STATUS"
    Private Const mstrCOLUMN_KEY_USERNAME As String = "COLUMN_USERNAME"
    Private Const mstrKEY_HEADER_GENERAL As String = "hdrGeneral"
    Private Const mstrKEY_LABEL_NAME As String = "lblName"
    Private Const mstrKEY_TEXTBOX_NAME As String = "txtName"
    Private Const mstrKEY_LABEL_PROJECT As String = "lblProject"
    Private Const mstrKEY_TEXTBOX_PROJECT As String = "txtProject"
    Private Const mstrKEY_GRID_BOTS As String = "grdBots"
    Private Const mstrKEY_HEADER_OPTIONS As String = "hdrOptions"
    Private Const mstrKEY_CHECK_STARTUPTASK As String = "chkStartTask"
    Private Const mstrKEY_COMBO_STARTUPTASK As String = "cboStartTask"

    'Form Layout Controls
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing

    Private mlstCurrentJobs As List( Of String ) = Nothing

    Private mstrName As String = String.Empty

    Private mstrProjectPath As String = String.Empty

    Private mlstBotIDs As New List( Of Integer )

    Private mlstBots as List(Of CBot)

    Private mvenmFormMode As genmFormMode = genmFormMode.zzmFormNone

    Private mstrNotes As String = String.Empty

    Private mvenmJobType As genmMgrJobType = genmMgrJobType.zzmMgrNone

    Private mblnDemoMode As Boolean = True

    Private mblnShowFutureFeatures As Boolean = False

#End Region

#Region "Methods - Private"

    ''' <summary>
    ''' With no theme on the session, the empty branch leaves the form's default back color in
    ''' place.
    ''' </summary>
    Private Sub ApplyTheme()

        'Error Handler
        On Error GoTo PROC_ERR

        If mobjSession.Theme Is Nothing Then

        Else
            Me.BackColor = mobjSession.Theme.FormBackcolor

        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Sets Cancel explicitly before closing, so the result is Cancel even though the default was
    ''' already Cancel.
    ''' </summary>
    Private Sub HandleCancelClick()

        'Set default error handler
        On Error GoTo PROC_ERR

        'Set Form Results
        Me.DialogResult = DialogResult.Cancel

        'Close Form
        Call Me.Close()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Passes a help page path relative to the session's help location.
    ''' </summary>
    Private Sub HandleHelpClick()

        'Error Handler
        On Error GoTo PROC_ERR

        'PURPOSE: Launch Help Documentation For Tool
        Call mobjSession.ShowHelp( "FoxHub\Using_FoxHub.htm" )

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Does nothing unless Validation passes, and that check opens the botflow once more. It then
    ''' rebuilds every output field from the controls and closes with OK.
    ''' </summary>
    Private Sub HandleOKClick()

        'Error Handler
        On Error GoTo PROC_ERR

        'Declare Variables
        Dim i As Integer

        If Validation() = False Then
            Exit Sub

        End If

        'Set bot ids
        mlstBotIDs = New List(Of Integer)

        ' The bot list is created again above, so bots unchecked since the form opened are left
        ' out of the result.
        With mobjFormLayoutEngine

            'Set name
            mstrName = CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME), ucTextbox).Text

            'Set project
            mstrProjectPath = CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT), ucTextbox).Text

            'Get BotIDs
            Dim mgrid As ucPowerGrid = CType(mobjFormLayoutEngine.Control(mstrKEY_GRID_BOTS), ucPowerGrid)
            ' RowChecked counts rows from 0 while GetRowTag counts them from 1, which is why row i
            ' is paired with tag i + 1. For example, the first row is RowChecked(0) together with
            ' GetRowTag(1).
            With mgrid.Grid
                'Loop through bots
                For i = 0 To .RowCount - 1 Step 1
                    'Check if checked
                    If .RowChecked(i) = True Then
                        'Add bot id to list
                        mlstBotIDs.Add( .GetRowTag(i + 1))
                    End If
                Next
            End With

            ' -1 stays as the result unless the startup checkbox is visible and checked. In that
            ' case the combo's selected item tag, which is a task ID stored by ValidateProject,
            ' replaces it.
            mintStartUpID = -1

            If CType(mobjFormLayoutEngine.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox).Visible = True Then
                If CType(mobjFormLayoutEngine.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox).Checked = True Then
                    mintStartUpID = CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo).SelectedItemTag
                End If
            End If

            'Set notes
            mstrNotes = .NotesText

            ' DialogResult is set before Close, so the caller sees OK once ShowDialog returns.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        End With

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Builds one section column with, in order, the general header, name box, botflow box with
    ''' browse button, bot grid, options header and startup task checkbox with combo. It then adds
    ''' the notes field and the OK/Cancel bar and displays everything on this form.
    ''' </summary>
    Private Sub InitFormLayout()

        'Error Handler
        On Error GoTo PROC_ERR

        'Set Form Title
        Me.Text = mobjSession.Lang("FORM_SOLOJOB_TITLEBAR_TEXT", genmLanguage.zzmLanguageDefault)

        'Use form layout engine
        With mobjFormLayoutEngine

            With .AddSection("SECTION1", 1).Column(1)

                'Add header
                .AddHeader( _
                    mstrKEY_HEADER_GENERAL, _
                    mobjSession.Lang("GENERAL_GENERAL", genmLanguage.zzmLanguageDefault),"")

                'Add name
                .AddLabelTextbox( _
                    mstrKEY_LABEL_NAME, _
                    mobjSession.Lang("FORM_SOLOJOB_NAME", genmLanguage.zzmLanguageDefault) & ":", _
                    mstrKEY_TEXTBOX_NAME)

                'Add botflow
                Dim objProjectPath As ucTextbox = .AddLabelTextbox( _
                    mstrKEY_LABEL_PROJECT, _
                    mobjSession.Lang("FORM_SOLOJOB_BOTFLOW", genmLanguage.zzmLanguageDefault) & ":", _
                    mstrKEY_TEXTBOX_PROJECT)

                Dim strFilter As String = ""

                ' Under botflow licensing the browse filter offers only .rpa files, and otherwise
                ' it also offers .fox files.
                If mobjSession.LicenseActivationHelper.BotflowLicenseing Then
                    strFilter = "Botflow (*.rpa)|*.rpa"
                Else
                    strFilter = "Botflow (*.rpa; *.fox)|*.rpa;*.fox"
                End If

                objProjectPath.AddButton_BrowseFiles(True, strFilter)

                'Add grid
                With .AddPowerGrid( mstrKEY_GRID_BOTS, 3, 1, 1, 60 ).Grid

                    'Set grid properties
                    .ShowCheckboxes = True

                    'Add columns
                    .AddColumn(mobjSession.Lang("FORM_SOLOJOB_BOT", genmLanguage.zzmLanguageDefault), 200, 10 , , ,, , mstrCOLUMN_KEY_BOT)
                    .AddColumn(mobjSession.Lang("BOTFORM_USERNAME", genmLanguage.zzmLanguageDefault), 250, 10 , , ,, , mstrCOLUMN_KEY_USERNAME)

                    'Add bots
                    Dim lngCurrentRow As Integer
                    ' Each bot adds one row. Reading RowCount right after AddRow gives the new
                    ' row's 1-based number: after the third AddRow, RowCount is 3, and cells and
                    ' tag go to row 3.
                    For Each currentBot As CBot In mlstBots
                        .AddRow()
                        lngCurrentRow = .RowCount
                        .SetCellText( lngCurrentRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_BOT), currentBot.BotComputerName )
                        .SetCellText( lngCurrentRow, .ColumnNoByColumnKey(mstrCOLUMN_KEY_USERNAME), currentBot.WindowsUsername )
                        .SetRowNotes(lngCurrentRow, currentBot.Notes)
                        ' The row tag carries the bot ID, which is the only link between a grid
                        ' row and BotIDs in LoadValues, LoadEditValues and HandleOKClick.
                        .SetRowTag(lngCurrentRow, currentBot.BotID)
                    Next

                End With

                'Add header
                .AddHeader( _
                    mstrKEY_HEADER_OPTIONS, _
                    mobjSession.Lang("GENERAL_OPTIONS", genmLanguage.zzmLanguageDefault),"")

                'Add start up task
                .AddCheckboxCombo( _
                    mstrKEY_CHECK_STARTUPTASK, _
                    mobjSession.Lang("FORM_SOLOJOB_STARTUPTASK", genmLanguage.zzmLanguageDefault) & ":", _
                    False, _
                    mstrKEY_COMBO_STARTUPTASK)

            End With
            ' The options header and startup combo start hidden. ValidateProject shows them only
            ' when the chosen botflow yields more than one task to pick from.
            .SetCellVisibility( mstrKEY_HEADER_OPTIONS, False )
            .SetCellVisibility( mstrKEY_COMBO_STARTUPTASK, False )

            'Add notes
            .AddNotesField()

            'Modify button labels
            .AddBottomButtonBar(menmButtonBarButtonCombo.zzmOKCancel, True)
            ' Hotkeys are assigned to the button bar items keyed "2" and "3", and ProcessCmdKey
            ' passes key presses to the bar so these take effect.
            .BottomButtonBar.ButtonBarItem(CType(2, String)).HotKeys = New KeyEventArgs(Keys.Enter)
            .BottomButtonBar.ButtonBarItem(CType(3, String)).HotKeys = New KeyEventArgs(Keys.Escape)

            ' Display places the configured layout on this form, so every Control lookup made
            ' afterwards can find its control.
            .Display(Me)

        End With

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Loads the job being edited into the controls. It returns early, leaving the controls as
    ''' built, when there is no session, no job or the mode is not edit.
    ''' </summary>
    Private Sub LoadEditValues()

        'Error Handler
        On Error GoTo PROC_ERR

        'Make sure we have a job to edit, session and form mode is set to edit
        If mobjSession Is Nothing Then
            Exit Sub
        End If
        If mobjJobToEdit Is Nothing Then
            Exit Sub
        End If
        If mvenmFormMode <> genmFormMode.zzmEditMode Then
            Exit Sub
        End If

        'Load values
        With mobjFormLayoutEngine
            If Not .Control("txtName") Is Nothing Then
                With CType(.Control("txtName"), ucTextbox)
                    'Set name and project
                    mstrName = mobjJobToEdit.JobName
                    .Text = mstrName
                End With
            End If
            ' The path goes into the textbox before the startup task is restored. If that
            ' assignment raises TextboxTextChanged, ValidateProject(True) unchecks the checkbox
            ' and refills the combo, and the code below then puts back the job's own choice.
            If Not .Control("txtProject") Is Nothing Then
                With CType(.Control("txtProject"), ucTextbox)
                    'Set name and project
                    mstrProjectPath = mobjJobToEdit.FullProjectPath
                    .Text = mstrProjectPath
                End With
            End If

            'Handle startup task
            If mobjJobToEdit.StartupTaskID <> -2 Then
                ' -2 leaves the controls as they are. -1 unchecks the checkbox. Any other value
                ' checks the box and selects the combo item whose tag equals that task ID.
                If mobjJobToEdit.StartupTaskID = -1 Then
                    If Not .Control(mstrKEY_CHECK_STARTUPTASK) Is Nothing Then
                        With CType(.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox)
                            .Checked = False
                        End With
                    End If
                Else
                    If Not .Control(mstrKEY_CHECK_STARTUPTASK) Is Nothing Then
                        With CType(.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox)
                            .Checked = True
                        End With
                    End If
                    If Not .Control(mstrKEY_COMBO_STARTUPTASK) Is Nothing Then
                        With CType(.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo)
                            .SelectItemByTag(mobjJobToEdit.StartupTaskID, True)
                        End With
                    End If
                End If
            End If

            'Set bot ids
            mlstBotIDs = mobjJobToEdit.BotIDs

            'Get BotIDs
            Dim mgrid As ucPowerGrid = CType(mobjFormLayoutEngine.Control(mstrKEY_GRID_BOTS), ucPowerGrid)
            ' Tags are read with the 1-based row number i, and check states are written with i -
            ' 1, the same pairing HandleOKClick uses when it reads them back.
            With mgrid.Grid
                'Loop through bots
                For i As Integer = 1 To .RowCount Step 1
                    'Select if bot id is in list
                    If mlstBotIDs.Contains( .GetRowTag(i)) Then
                        .RowChecked(i - 1) = True
                    Else
                        .RowChecked(i - 1) = False
                    End If
                Next
            End With

            'Set notes
            mstrNotes = mobjJobToEdit.Notes
            mobjFormLayoutEngine.NotesText = mstrNotes

            ' Reached only when nothing above raised an error, because the handler jumps straight
            ' to PROC_EXIT.
            mvenmJobType = genmMgrJobType.zzmMgrSoloJob

        End With

PROC_EXIT:
        Exit Sub

PROC_ERR:
        ' Errors are also written to the session trace when tracing is on, before the common error
        ' print.
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
            End If
        End If
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Used for new jobs: it pushes the Name, ProjectPath and BotIDs values that the caller set
    ''' into the controls, and sets the job type first so it is set even if a later step fails.
    ''' </summary>
    Private Sub LoadValues()

        'Error Handler
        On Error GoTo PROC_ERR

        'Set job type
        mvenmJobType = genmMgrJobType.zzmMgrSoloJob

        With mobjFormLayoutEngine

            'Set ease of use values
            CType(.Control("txtName"), ucTextbox).Text = mstrName
            ' An empty path here still fills the textbox. ValidateProject returns early on blank
            ' text without opening anything.
            CType(.Control("txtProject"), ucTextbox).Text = mstrProjectPath

            'Select proper bots
            Dim mgrid As ucPowerGrid = CType(mobjFormLayoutEngine.Control(mstrKEY_GRID_BOTS), ucPowerGrid)
            ' A bot is checked only when its row tag is in BotIDs. An empty list leaves every row
            ' unchecked.
            With mgrid.Grid
                'Loop through bots
                For i As Integer = 1 To .RowCount Step 1
                    'Select if bot id is in list
                    If mlstBotIDs.Contains( .GetRowTag(i)) Then
                        .RowChecked(i - 1) = True
                    Else
                        .RowChecked(i - 1) = False
                    End If
                Next
            End With


        End With

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub


    ''' <summary>
    ''' Returns True when no other session job has the typed name. Names are compared trimmed and in
    ''' upper case, so " daily run " clashes with "Daily Run".
    ''' </summary>
    Private Function ValidateName() As Boolean

        'Error Handler
        On Error GoTo PROC_ERR

        'Declare Variables
        Dim blnValidated As Boolean = False
        Dim strJobNameToCheck As String = String.Empty

        'Create Generic Project Needed for Constant String Definitions
        Dim projGeneric As New CProject
        strJobNameToCheck = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Text.Trim()
        ' Each early Exit Function returns False, because the return value is set only at
        ' PROC_EXIT, and Exit Function skips that label.
        If mobjSession.Jobs.Count > 0 Then
            For Each objJob As CJob In mobjSession.Jobs.Values
            If objJob.JobName.Trim().ToUpper() = strJobNameToCheck.Trim().ToUpper() Then
                ' In edit mode a match on the job being edited (same JobID) is ignored, so keeping
                ' an unchanged name passes. A match on any other job fails.
                If mvenmFormMode = genmFormMode.zzmEditMode Then
                    If mobjJobToEdit.JobID = objJob.JobID Then
                    Else
                        Exit Function
                    End If
                Else
                    Exit Function

                End If

            End If

            Next
        End If
        ' Reached when there are no jobs or the loop found no clash.
        blnValidated = True

PROC_EXIT:
        ValidateName = blnValidated
        Exit Function

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Builds a fresh project, opens the botflow at the typed path, runs the license publish check,
    ''' and on a True argument fills the startup task controls. It then closes the project and
    ''' writes the project's FullPath back into the textbox. It returns True only when all of this
    ''' succeeds.
    ''' </summary>
    Private Function ValidateProject(ByVal blnSetStartUpTask As Boolean) As Boolean

        'Error Handler
        On Error GoTo PROC_ERR

        'Declare Variables
        Dim blnValidated As Boolean = False
        Dim strProjectPath As String = String.Empty

        If Not mobjFormLayoutEngine Is Nothing Then
            If Not mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT) Is Nothing Then
                strProjectPath = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Text.Trim()
            End If
        End If

        ' Blank or whitespace paths, or a missing textbox or engine, return False without opening
        ' anything or showing a message.
        If String.IsNullOrWhiteSpace(strProjectPath) Then
            Exit Function
        End If

        'Open Project
        mobjProject = New CProject

        With mobjProject

            'Setup Project Properties
            .ActionsDefs = mobjSession.ActionDefs
            ' Several properties assigned from the session here are assigned again below with new
            ' instances, so the new instances are the ones in place when OpenProject runs.
            .BuildDef = mobjSession.BuildDef
            .Diag = mobjDiag
            .BotMode = False
            .RunSettings = mobjSession.RunSettings
            .CurrentUser = mobjSession.CurrentUser

            'Create Collections For New Project
            .Variables = New FOXCore.CVariables
            .LookupLists = New FOXCore.CLookupLists
            .FileTemplates = New FOXCore.CFileTemplates
            .ExcelConnections = New MibeVik.CExcelConnections
            .EmulatorConnections = New FOXTechHllapi.CEmulatorConnections
            .EmulatorDefs = New FOXTechHllapi.CEmulatorDefs
            .EmulatorConnections.EmulatorDefs = .EmulatorDefs
            .FTPConnections = New FOXTechFTP.CFtpConnections
            .Credentials = New FOXCore.CCredentials
            .PdfConnections = New FOXTechPDF.CPdfConnections
            .Stack = New CStack
            .LiveStack = New CStack
            .RunSettings = New FOXCore.CRunSettings
            .LoopTrackers = New FOXProject.CLoopTrackers
            .TestStack = New CStack
            .Engine_Database = New FOXCore.CEngine_Database
            .ActionsDefs = New FOXProject.CActionDefs( Nothing )
            .EmailAccounts = New GalvaTor.CEmailAccounts
            .NWCConnections = New IxsaZo.CNWCConnections
            .LinkedProjects = New FOXProject.CLinkedProjects
            .SlackConnections = New FOXTechSlack.CSlackConnections
            .SQLConnections = New LandeZa.CSQLConnections
            .BuildDef = New FOXCore.CBuildDef
            .Dirty = New FOXCore.CDirty

            'Setup Dirty Collection
            .Variables.Dirty = .Dirty
            ' Every collection is given the project's single Dirty object, so a change in any of
            ' them is tracked in one place.
            .LookupLists.Dirty = .Dirty
            .FileTemplates.Dirty = .Dirty
            .ExcelConnections.Dirty = .Dirty
            .EmulatorConnections.Dirty = .Dirty
            .FTPConnections.Dirty = .Dirty
            .Credentials.Dirty = .Dirty
            .PdfConnections.Dirty = .Dirty
            .EmailAccounts.Dirty = .Dirty
            .NWCConnections.Dirty = .Dirty
            .LinkedProjects.Dirty = .Dirty
            .SlackConnections.Dirty = .Dirty
            .SQLConnections.Dirty = .Dirty

            'Setup Publish Collection
            .Variables.Publish = .Publish
            ' In the same way, every collection shares the project's Publish object.
            .LookupLists.Publish = .Publish
            .FileTemplates.Publish = .Publish
            .ExcelConnections.Publish = .Publish
            .EmulatorConnections.Publish = .Publish
            .FTPConnections.Publish = .Publish
            .Credentials.Publish = .Publish
            .PdfConnections.Publish = .Publish
            .EmailAccounts.Publish = .Publish
            .NWCConnections.Publish = .Publish
            .LinkedProjects.Publish = .Publish
            .SlackConnections.Publish = .Publish
            .SQLConnections.Publish = .Publish

            'Set Session Settings
            .SessionSettings = mobjSession.SessionSettings
            ' ProductName is set before opening and set again only after the open and publish
            ' check succeed. On an early exit it keeps the value set here.
            .SessionSettings.ProductName = "FoxHub"
            .SessionSettings.DemoMode = False

            'Set Language Engine
            .LanguageEngine = mobjSession.LanguageEngine

            'Open Project
            Dim blnProjectOpen As Boolean = False
            ' Opening can raise the project's conversion notice events, which the handlers at the
            ' end of the class answer with modal dialogs.
            blnProjectOpen = mobjProject.OpenProject( _
                IntPtr.Zero, _
                strProjectPath, _
                False, _
                False, _
                False, _
                False, _
                False, _
                False, _
                False, _
                False, _
                True )

            ' A failed open warns the user and returns False, and mobjProject still holds the
            ' unopened project.
            If blnProjectOpen = False Then
                MsgBox("The botflow failed to open.", vbExclamation, "Warning")
                Exit Function
            End If

            ' Under botflow licensing an unpublished botflow is closed and dropped before the
            ' warning, so Project is Nothing afterwards and validation fails.
            If mobjSession.LicenseActivationHelper.BotflowLicenseing Then
                If mobjSession.IsBotFlowPublished(mobjProject) = False Then
                    mobjProject.CloseProject( False, True, False, True, True )
                    mobjProject = Nothing
                    MsgBox("Warning: This botflow cannot run until it is published.", vbInformation, mobjSession.Lang( "GENERAL_MSGBOX_TITLEBARTEXT_WARNING", genmLanguage.zzmLanguageDefault))
                    Exit Function
                End If
            End If

            .SessionSettings.ProductName = "Foxtrot RPA"

            'Set Project Path
            strProjectPath = mobjProject.FullPath

            ' Only text changes pass True. Validation passes False, so clicking OK never resets
            ' the user's startup task choice.
            If blnSetStartUpTask = True Then

                With mobjFormLayoutEngine

                    'Clear Startup Task Field
                    With CType(.Control( mstrKEY_CHECK_STARTUPTASK ), ccCheckbox)
                        .Checked = False
                    End With
                    With CType( .Control( mstrKEY_COMBO_STARTUPTASK ), ccCombo )
                        .Clear()

                        'Get Startup Task Field
                        Dim taskgroup As CTaskGroup
                        Dim task As CTask
                        For Each taskgroup In mobjProject.TaskGroups
                            For Each task In taskgroup.Tasks
                                ' Error tasks are never offered. Each other task is listed by name
                                ' with its ID as the item tag, which HandleOKClick reads back as
                                ' SelectedItemTag.
                                If task.IsErrorTask = False Then
                                    .AddItem(task.TaskName,task.TaskId)
                                    ' The on-startup task is preselected and its ID stored at
                                    ' once. If several tasks had that type, the last one in group
                                    ' and task order wins.
                                    If task.TaskType = genmTaskType.zzmOnStartup Then
                                        .SelectItemByTag(task.TaskId, True)
                                        mintStartUpID = task.TaskId
                                    End If
                                End If
                            Next
                        Next

                        'Set Startup Task Options Visibility
                        If .Items.Count > 1 Then
                            ' Example: tasks "Main" (startup), "Helper" and an error task give two
                            ' items, so the combo and options header are shown. A botflow with a
                            ' single usable task hides them and stores -1.
                            mobjFormLayoutEngine.SetCellVisibility( mstrKEY_COMBO_STARTUPTASK, True )
                            mobjFormLayoutEngine.SetCellVisibility( mstrKEY_HEADER_OPTIONS, True )
                        Else
                            mobjFormLayoutEngine.SetCellVisibility( mstrKEY_COMBO_STARTUPTASK, False )
                            mobjFormLayoutEngine.SetCellVisibility( mstrKEY_HEADER_OPTIONS, False )
                            mintStartUpID = -1
                        End If

                    End With


                End With

            End If

            'Close Project
            If mobjProject.CloseProject( False, False, False, False, False ) = False Then
                ' A failed close does not fail validation. It is only written to the trace when
                ' tracing is on.
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        Call mobjDiag.AddTraceItem( System.Reflection.MethodBase.GetCurrentMethod(), "After successfully opening the job projedt '" & strProjectPath & "' Failed to Close." )
                    End If
                End If
            End If

            'Set Project Text
            mobjFormLayoutEngine.Control("txtProject").Text = strProjectPath

        End With

        'Return Results
        blnValidated = True

PROC_EXIT:
        ValidateProject = blnValidated
        Exit Function

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Checks, in order, a non-blank name, a unique name, a non-blank path and a botflow that
    ''' opens. It stops at the first failure, focusing the offending textbox, and returns False.
    ''' </summary>
    Private Function Validation() As Boolean

        'Error Handler
        On Error GoTo PROC_ERR

        'Declare Variables
        Dim blnValidated As Boolean = False

        'Validate Name
        If Not mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
            ' A message box is shown before returning False, so HandleOKClick itself shows
            ' nothing.
            If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Text.Trim() = "" Then
                mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Focus()
                MsgBox("Please enter a name.", vbExclamation, "Warning")
                Exit Function
            End If

            ' Runs only after the blank check, so ValidateName never sees an empty name.
            If ValidateName() = False Then
                mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Focus()
                MsgBox("Job Name '" & mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Text.Trim() & "' is in use.", vbExclamation, "Warning")
                Exit Function
            End If
        End If

        'Validate Project
        If Not mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT) Is Nothing Then
            If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Text.Trim() = "" Then
                mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Focus()
                MsgBox("Please enter a botflow path.", vbExclamation, "Warning")
                Exit Function
            End If

            ' ValidateProject shows its own messages for open and publish failures. Here only
            ' focus is moved.
            If ValidateProject(False) = False Then
                mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Focus()
                Exit Function
            End If
        End If

        'Return Results
        blnValidated = True

PROC_EXIT:
        Validation = blnValidated
        Exit Function

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Function

    ''' <summary>
    ''' Layout has to be built before either load method, since both look up controls that
    ''' InitFormLayout creates.
    ''' </summary>
    Private Sub frmProject_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Error Handler
        On Error GoTo PROC_ERR

        'Center the form on screen
        Me.CenterToParent()

        'Initialize form
        InitFormLayout()

        ' Mode must already be set by the caller. Any mode other than edit takes the LoadValues
        ' path.
        If Me.Mode = genmFormMode.zzmEditMode Then
            LoadEditValues()
        Else
            LoadValues()
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Runs after the form is visible, when focus can be given. It puts the caret at the end of the
    ''' name without selecting the text.
    ''' </summary>
    Private Sub frmSoloJob_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        'Declare Variables
        Dim lngTextLength As Integer = 0

        'Error Handler
        On Error GoTo PROC_ERR

        If Not mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
            With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                ' Math.Max keeps the caret position at 0 or more.
                lngTextLength = Math.Max(0, .Text.Length)
                .SelectionStart = lngTextLength
                .SelectionLength = 0
                .Focus()
            End With
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Key presses go to the bottom button bar first, so the Enter and Escape hotkeys set in
    ''' InitFormLayout work even while a child control has focus.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey( ByRef msg As Windows.Forms.Message, keyData As Windows.Forms.Keys ) As Boolean

        'Error Handler
        On Error GoTo PROC_ERR

        'Look for Match Before Assuming Keys Don't Match
        If Not Me.mobjFormLayoutEngine.BottomButtonBar Is Nothing Then
            ' True marks the key as handled and stops normal processing. Otherwise the key goes on
            ' to the base form.
            If Me.mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys( keyData ) = True Then
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey( msg, keyData )

PROC_EXIT:
        Exit Function

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Function


#End Region


#Region "Methods - Event Handler - Form Layout Engine"

    ''' <summary>
    ''' Sends OK, Cancel and Help clicks to their handlers. Other buttons are ignored.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(venmButton As menmButtonBarButton, rectItemLoc As Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick

        'Error Handler
        On Error GoTo PROC_ERR

        'Take Action Based On Which Button Was Clicked
        Select Case venmButton

            Case menmButtonBarButton.zzmButtonOK  'OK

                Call Me.HandleOKClick()

            Case menmButtonBarButton.zzmButtonCancel   'Cancel

                Call Me.HandleCancelClick()

            Case menmButtonBarButton.zzmButtonHelp   'Help

                Call Me.HandleHelpClick()

        End Select

PROC_EXIT:
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Keeps the startup combo enabled only while the startup checkbox is checked. Other checkboxes
    ''' are ignored.
    ''' </summary>
    Sub mobjFormLayoutEngine_CheckboxCheckedChanged(ByRef objSender As ccCheckbox, ByVal e As System.EventArgs, strKey As String) Handles mobjFormLayoutEngine.CheckboxCheckedChanged

        'Error Handler
        On Error GoTo PROC_ERR


        ' Skips everything when the combo does not exist yet, for example if a checkbox event
        ' fires while the layout is still being built.
        If Not CType( mobjFormLayoutEngine.Control( mstrKEY_COMBO_STARTUPTASK ), ccCombo ) Is Nothing Then

            If strKey = mstrKEY_CHECK_STARTUPTASK Then
                If objSender.Checked = True Then
                    With CType( mobjFormLayoutEngine.Control( mstrKEY_COMBO_STARTUPTASK ), ccCombo )
                        .Enabled = True
                    End With
                Else
                    With CType( mobjFormLayoutEngine.Control( mstrKEY_COMBO_STARTUPTASK ), ccCombo )
                        .Enabled = False
                    End With
                End If
            End If

        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
            End If
        End If
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Every change to the botflow path text opens and closes the botflow through
    ''' ValidateProject(True), which refreshes the startup task list. Other textboxes are ignored.
    ''' </summary>
    Public Sub mobjFormLayoutEngine_TextboxTextChanged(ByRef objSender As ucTextbox, ByVal e As System.EventArgs, strKey As String) _
    Handles mobjFormLayoutEngine.TextboxTextChanged

        'Error Handler
        On Error GoTo PROC_ERR

        If strKey = mstrKEY_TEXTBOX_PROJECT Then
            Call ValidateProject(True)
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
            End If
        End If
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

#End Region

#Region "Methods - Event Handler - Session"

    ''' <summary>
    ''' Raised by mobjProject during OpenProject. It shows a modal notice and hands the choice back
    ''' through the ByRef argument.
    ''' </summary>
    Private Sub mobjSession_ShowConvertProjectAgainNotice(ByRef venmProjectAlreadyConvertedResponse As genmProjectAlreadyConvertedNoticeResponse) _
    Handles mobjProject.ShowConvertProjectAgainNotice

        'Define Variables
        Dim frmConvertAgainNotice As frmConvertProjectAgainNotice = Nothing

        'Set Error Handler
        On Error GoTo PROC_ERR

        'Create Convert Project Notice
        frmConvertAgainNotice = New frmConvertProjectAgainNotice()

        'Define Properties
        With frmConvertAgainNotice

            'Set Images
            .FOXImage128x128 = My.Resources.RPA_128x128

            'Set Session
            .MgrSession = mobjSession

            'Set Icon
            .AppIcon = Me.Icon

            'Display Dialog
            .ShowDialog(Me)

            'Return Results Of Dialog
            Select Case .DialogResult
                    ' OK and Retry map to their own responses. Any other result, including closing
                    ' the notice, counts as cancel.
                    Case System.Windows.Forms.DialogResult.OK
                        venmProjectAlreadyConvertedResponse = genmProjectAlreadyConvertedNoticeResponse.zzmFileAlreadyConvetedYesNoOK
                    Case System.Windows.Forms.DialogResult.Retry
                        venmProjectAlreadyConvertedResponse = genmProjectAlreadyConvertedNoticeResponse.zzmFileAlreadyConvetedYesNoRetry
                    Case Else
                        venmProjectAlreadyConvertedResponse = genmProjectAlreadyConvertedNoticeResponse.zzmFileAlreadyConvetedYesNoCancel
            End Select
        End With

PROC_EXIT:
        ' Cleanup runs on both normal and error exits. On Error Resume Next keeps a failure during
        ' Close or Dispose from jumping back into the handler.
        On Error Resume Next
        If Not frmConvertAgainNotice Is Nothing Then
            If frmConvertAgainNotice.IsDisposed = False Then
                Call frmConvertAgainNotice.Close()
                Call frmConvertAgainNotice.Dispose()
            End If
            frmConvertAgainNotice = Nothing
        End If
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

    ''' <summary>
    ''' Raised by mobjProject when a botflow must be converted before opening. Only an OK result
    ''' lets the open go on.
    ''' </summary>
    Private Sub mobjSession_ShowConvertProjectNotice(ByRef blnOkayToProceed As Boolean, ByVal venmProjectType As genmProjectReadType) Handles mobjProject.ShowConvertProjectNotice

        'Define Variables
        Dim frmConvertNotice As frmConvertProjectNotice = Nothing

        'Set Error Handler
        On Error GoTo PROC_ERR

        'Create Convert Project Notice
        frmConvertNotice = New frmConvertProjectNotice

        'Define Properties
        With frmConvertNotice

            'Set Images
            If venmProjectType = genmProjectReadType.zzmProjectTypeFSP Then
                ' FSP projects show their own image, and every other project type shows the FOX
                ' image.
                .FSPImage128x128 = My.Resources.FSP_128x128
            Else
                .FSPImage128x128 = My.Resources.FOX_128x128
            End If
            .FOXImage128x128 = My.Resources.RPA_128x128
            .ArrowImage = My.Resources.FILECONVERSIONARROW_LIGHT

            'Set Session
            .MgrSession = mobjSession

            'Set Icon
            .AppIcon = Me.Icon

            'Display Dialog
            .ShowDialog(Me)

            'Return Results Of Dialog
            If .DialogResult = Windows.Forms.DialogResult.OK Then
                blnOkayToProceed = True
            Else
                blnOkayToProceed = False
            End If

        End With

PROC_EXIT:
        ' The notice form is closed and disposed on every exit path unless it is already disposed.
        On Error Resume Next
        If Not frmConvertNotice Is Nothing Then
            If frmConvertNotice.IsDisposed = False Then
                Call frmConvertNotice.Close()
                Call frmConvertNotice.Dispose()
            End If
            frmConvertNotice = Nothing
        End If
        Exit Sub

PROC_ERR:
        Call MyPrintErr( System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description )
        Resume PROC_EXIT

    End Sub

#End Region

End Class
