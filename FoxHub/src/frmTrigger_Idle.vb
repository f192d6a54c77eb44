Imports FOXControls
Imports DraroRa
Imports FOXEnum
Imports FOXProject
Imports FOXSession
Imports FOXCore
Imports FOXDiag
Imports MibeVik
Imports FOXTechHllapi
Imports FOXTechFTP
Imports FOXTechPDF
Imports GalvaTor
Imports LandeZa
Imports FOXTechSlack
Imports IxsaZo
Imports FOXThemes
Imports ValleMex

''' <summary>
''' Dialog for adding or editing an idle trigger. Before showing it, the caller sets Session, Mode
''' and Triggers, plus the trigger values and JobIDs for an edit. On DialogResult.OK the entries are
''' available through TriggerItem or the individual properties.
''' </summary>
Public Class frmTrigger_Idle

    'Constants
    Private Const mstrDefaultNoDate = "2000/01/01 09:00"
    Private Const mstrDefaultDateFormat = "yyyy/MM/dd HH:mm"
    Private Const mstrCOLUMN_KEY_JOB = "COLUMN_JOB"
    Private Const mstrKEY_SECTION_CREATE As String = "SECTIONCREATE"
    Private Const mstrKEY_HEADER_TRIGGER As String = "hdrTrigger"
    Private Const mstrKEY_HEADER_OPTIONS As String = "hdrOptions"
    Private Const mstrKEY_LABEL_NAME As String = "lblName"
    Private Const mstrKEY_TEXTBOX_NAME As String = "txtName"
    Private Const mstrKEY_LABEL_JOB As String = "lblJob"
    Private Const mstrKEY_COMBO_JOB As String = "txtJob"
    Private Const mstrKEY_CHK_ACTIVE As String = "chkActive"
    Private Const mstrKEY_COMBO_MAPPING As String = "cboMapping"
    Private Const mstrKEY_LBL_IDLETIME As String = "lblIdleTime"
    Private Const mstrKEY_CBO_IDLETIME As String = "cboIdleTime"
    Private Const mstrKEY_TXT_IDLETIME As String = "txtIdleTime"

    'User Properties
    Private mobjSession As CMgrSession = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjTheme As CTheme = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjCurrentUser As CUser = Nothing
    Private mobjTriggerItems As CTriggerItems = Nothing
    Private mobjFTWin32Helper As FOXWin32.CWin32Helper
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing
    ''' <summary>
    ''' Defaults to the clock at construction. The CurrentDate property replaces it when the system
    ''' date cannot be relied on.
    ''' </summary>
    Private mdtCurDate As Date = Now
    Private mlstJobIDs As Dictionary(Of Integer, String)
    Private mdicAvailableJobs As Dictionary(Of Integer, String)
    Private mvenmFormMode As genmFormMode = 0
    Private mstrNotes As String = String.Empty

    'TriggerItem Properties
    Private mintTriggerID As Integer = 0
    Private mintIdleTime As Integer = 0
    Private mvenmIdleTimeType As genmIdleTriggerTimeType = 0
    Private mvenmTriggerType As genmMgrTriggerType = 0
    Private mdicJobID As Dictionary(Of Integer, String) = Nothing
    ''' <summary>
    ''' Parsed with the invariant culture so the placeholder date parses the same under any regional
    ''' setting. It is overwritten with mdtCurDate when OK is pressed.
    ''' </summary>
    Private mdtCreateDate As DateTime = DateTime.ParseExact(mstrDefaultNoDate, mstrDefaultDateFormat, System.Globalization.CultureInfo.InvariantCulture)
    Private mstrTriggerName As String = String.Empty
    Private mblnDisabled As Boolean = False
    Private mintTimesFired As Integer = 0
    Private mintTriggerIDToEdit As Integer = 0
    Private mblnIgnoreTextChangeEvent As Boolean = False
    Private mlstVariables As List(Of CVariable)
    Private mstrVariable As String

    Public Sub New()

        Const strMETHOD_NAME As String = "New"

        On Error GoTo ErrorHandler

        InitializeComponent()
        ' Created in the constructor because the Session setter writes ControlCore onto it, and
        ' that setter can run before Load.
        Me.mobjFormLayoutEngine = New CFormLayoutEngine
        Me.mdicJobID = New Dictionary(Of Integer, String)
        Me.mdicAvailableJobs = New Dictionary(Of Integer, String)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.Size = New System.Drawing.Size(600, 500)
        ' Starts as Cancel, and only HandleOKClick sets OK. Escape, the Cancel button or the
        ' window's close box therefore all report Cancel to the caller.
        Me.DialogResult = DialogResult.Cancel

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        ' Logs the error and resumes at the next statement, so the remaining steps still run after
        ' a failure. The form's other On Error handlers follow the same pattern.
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' The current date time.  This is useful if the user has changed the system date on their machine
    ''' and Now is giving them the wrong current date
    ''' </summary>
    Public WriteOnly Property CurrentDate() As Date
        Set(ByVal value As Date)
            mdtCurDate = value
        End Set
    End Property

    ''' <summary>
    ''' True if Disabled
    ''' </summary>
    Public Property Disabled() As Boolean
        Get
            Return mblnDisabled
        End Get
        Set(ByVal value As Boolean)
            mblnDisabled = value
        End Set
    End Property

    ''' <summary>
    ''' Idle Time
    ''' </summary>
    Public Property IdleTime() As Integer
        Get
            Return mintIdleTime
        End Get
        Set(ByVal value As Integer)
            mintIdleTime = value
        End Set
    End Property

    ''' <summary>
    ''' Idle Time Type
    ''' </summary>
    ''' <value>new type of time</value>
    ''' <remarks>enum for the type of time</remarks>
    Public Property IdleTimeType() As genmIdleTriggerTimeType
        Get
            Return mvenmIdleTimeType
        End Get
        Set(ByVal value As genmIdleTriggerTimeType)
            mvenmIdleTimeType = value
        End Set
    End Property

    ''' <summary>
    ''' The IDs of the Jobs; if there are more than one; MULTIPLE jobs can fire the trigger
    ''' </summary>
    ''' <value>The List</value>
    ''' <remarks>MULTIPLE jobs can fire</remarks>
    Public Property JobIDs() As Dictionary(Of Integer, String)
        Get
            Return mlstJobIDs
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            mlstJobIDs = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the variable user selects to map for idle
    ''' </summary>
    ''' <value>String</value>
    ''' <remarks>variable can be named whatever user wants
    ''' </remarks>
    Public Property MappedVariable() As String
        Get
            Return mstrVariable
        End Get
        Set(ByVal value As String)
            mstrVariable = value
        End Set
    End Property

    ''' <summary>
    ''' Add or Edit
    ''' </summary>
    Public Property Mode() As genmFormMode
        Get
            Return mvenmFormMode
        End Get
        Set(ByVal value As genmFormMode)
            mvenmFormMode = value
        End Set
    End Property

    ''' <summary>
    ''' Notes
    ''' </summary>
    Public Property Notes() As String
        Get
            Return mstrNotes
        End Get
        Set(ByVal value As String)
            mstrNotes = value
        End Set
    End Property

    ''' <summary>
    ''' The current Session Manager Object
    ''' </summary>
    Public WriteOnly Property Session() As CMgrSession
        Set(ByVal value As CMgrSession)

            Const strMETHOD_NAME As String = "Let Session"

            On Error GoTo ErrorHandler

            ' Assigning the session also takes the user, diagnostics, theme, image list and Win32
            ' helper from it, and applies the theme at once.
            mobjSession = value
            With mobjSession
                mobjCurrentUser = .CurrentUser
                mobjDiag = .Diag
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
                mobjFTWin32Helper = .FTWin32Helper
            End With
            With mobjFormLayoutEngine
                .ControlCore = mobjSession
            End With

            'Apply the Theme to the Form
            ApplyTheme()

            '-----------------------------
            On Error Resume Next
            '-----------------------------
            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' The Collection of Triggers
    ''' </summary>
    Public Property Triggers() As CTriggerItems
        Get
            Return mobjTriggerItems
        End Get
        Set(ByVal value As CTriggerItems)
            mobjTriggerItems = value
        End Set
    End Property

    ''' <summary>
    ''' The Trigger Item ID to edit
    ''' </summary>
    ''' <value>The Item ID</value>
    ''' <remarks>This is in lieu of passing in the entire trigger item.</remarks>
    Public Property TriggerIDToEdit() As Integer
        Get
            Return mintTriggerIDToEdit
        End Get
        Set(ByVal value As Integer)
            mintTriggerIDToEdit = value
        End Set
    End Property

    ''' <summary>
    ''' The TriggerItem Object to edit is passed through this property in lieu of
    ''' setting each individual value
    ''' </summary>
    ''' <value>The CTriggerItem</value>
    ''' <returns>The CTriggerItem</returns>
    Public Property TriggerItem() As CTriggerItem
        Get
            Dim objTriggerItem As New CTriggerItem
            With objTriggerItem
                .TriggerItemID = mintTriggerID
                .CreateTimeDate = mdtCreateDate
                .TriggerType = mvenmTriggerType
                .IdleTriggerTime = mintIdleTime
                .IdleTriggerTimeType = mvenmIdleTimeType
                ' The returned item takes its jobs from mlstJobIDs, which is only assigned by the
                ' JobIDs or TriggerItem property or by SaveIdleTriggerInfo. It must not be Nothing when this
                ' getter runs. A new CTriggerItem is built on every read.
                For Each JobID As KeyValuePair(Of Integer, String) In mlstJobIDs
                    objTriggerItem.JobIDs.Add(JobID.Key, JobID.Value)
                Next
                .Notes = mstrNotes
                .TriggerItemName = mstrTriggerName
                .TimesFired = mintTimesFired
                .Disabled = mblnDisabled
                .MappedVariable = mstrVariable
            End With
            Return objTriggerItem
        End Get
        Set(ByVal value As CTriggerItem)
            Dim objTriggerItem As CTriggerItem = value
            With objTriggerItem
                mdtCreateDate = .CreateTimeDate
                mintTriggerID = .TriggerItemID
                mvenmTriggerType = .TriggerType
                mintIdleTime = .IdleTriggerTime
                mvenmIdleTimeType = .IdleTriggerTimeType
                mlstJobIDs = New Dictionary(Of Integer, String)
                For Each JobID As KeyValuePair(Of Integer, String) In objTriggerItem.JobIDs
                    ' The setter fills mlstJobIDs with a fresh copy of the item's jobs.
                    mlstJobIDs.Add(JobID.Key, JobID.Value)
                Next
                mstrNotes = .Notes
                mstrTriggerName = .TriggerItemName
                mintTimesFired = .TimesFired
                mblnDisabled = .Disabled
                mstrVariable = .MappedVariable
            End With
        End Set
    End Property

    ''' <summary>
    ''' Trigger Name
    ''' </summary>
    Public Property TriggerName() As String
        Get
            Return mstrTriggerName
        End Get
        Set(ByVal value As String)
            mstrTriggerName = value
        End Set
    End Property

    ''' <summary>
    ''' The Type of Trigger
    ''' </summary>
    Public Property TriggerType() As genmMgrTriggerType
        Get
            Return mvenmTriggerType
        End Get
        Set(ByVal value As genmMgrTriggerType)
            mvenmTriggerType = value
        End Set
    End Property

    ''' <summary>
    ''' Traps key presses on the form
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <param name="keyData"></param>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, _
     ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Const strMETHOD_NAME As String = "ProcessCmdKey"

        On Error GoTo ErrorHandler

        '1. Check the buttonbar first
        If (Not Me.mobjFormLayoutEngine.BottomButtonBar Is Nothing) Then
            ' A handled hotkey is reported as processed and is not passed on to the base class.
            If Me.mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) = True Then
                Return True
            End If
        End If

        'Let the base Handle it
        '----------------------
        Return MyBase.ProcessCmdKey(msg, keyData)

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Function

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Initializate the layout of the FormLayout Engine
    ''' </summary>
    Private Sub InitFormLayout()

        Const strMETHOD_NAME As String = "InitFormLayout"

        On Error GoTo ErrorHandler

        'Set the Text of the Form
        '------------------------
        Me.Text = mobjSession.Lang("FORM_IDLETRIGGER_TITLEBAR")

        With mobjFormLayoutEngine

            'Add a Section Area
            '------------------
            With .AddSection("SECTION1", 1).Column(1)

                'Add the Header
                .AddHeader(mstrKEY_HEADER_TRIGGER, mobjSession.Lang("FORM_TRIGGER_TRIGGERHEADER"))
                'Add the Label and Textbox: NAME
                .AddLabelTextbox(mstrKEY_LABEL_NAME, _
                                 mobjSession.Lang("FORM_IDLETRIGGER_NAME") & ":", _
                                 mstrKEY_TEXTBOX_NAME, , , , CLayoutControl.genmLayoutWidth_Textbox.TextboxStandard, , , , , 10)

                'Add the Label and Combo: JOB
                Dim job As ccCombo = .AddLabelCombo(mstrKEY_LABEL_JOB, _
                                mobjSession.Lang("FORM_IDLETRIGGER_JOB") & ":", _
                                mstrKEY_COMBO_JOB, , , , , , , False)
                'Add the jobs to a list to sort them in order
                Dim lstJobs As New List(Of CJob)
                For Each objJob As CJob In Me.mobjSession.Jobs.Values
                    If objJob.JobType = genmMgrJobType.Fusion Then
                        ' Only Fusion jobs are offered. HandleOKClick matches the selection
                        ' against mdicAvailableJobs, which holds just these jobs.
                        lstJobs.Add(objJob)
                    End If
                Next
                ' Sorted by name with String.CompareTo, which uses the current culture's ordering.
                lstJobs.Sort(Function(x, y) x.JobName.CompareTo(y.JobName))

                'Loop through the list and add the jobs to the combo box
                For Each objJob As CJob In lstJobs
                    job.AddItem(objJob.JobName, objJob.JobID.ToString, True)
                    ' Keeps the ID-to-name pairs of the listed jobs. The combo tag is
                    ' JobID.ToString, and HandleOKClick compares it against these keys as strings.
                    mdicAvailableJobs.Add(objJob.JobID, objJob.JobName)
                Next
                job = Nothing

                'Add the Active checkbox
                '-----------------------
                .AddCheckbox(mstrKEY_CHK_ACTIVE, _
                        mobjSession.Lang("FORM_IDLETRIGGER_ACTIVE"), _
                        False, , , , , True)

                'Add the Body Header
                .AddHeader(mstrKEY_HEADER_OPTIONS, mobjSession.Lang("FORM_TRIGGER_OPTIONSHEADER"))
                'Add the Label and Textbox with the Combo appended to it: IDLE TIME
                Dim cboIdleTime As ccCombo = .AddLabelTextboxCombo(mstrKEY_LBL_IDLETIME, _
                                                          mobjSession.Lang("FORM_IDLETRIGGER_IDLETIME") & ":", _
                                                          mstrKEY_TXT_IDLETIME, CLayoutControl.genmLayoutWidth_Textbox.GridSizeQuad, 0, _
                                                          mstrKEY_CBO_IDLETIME, CLayoutControl.genmLayoutWidth_Combo.GridSizeQuad, _
                                                          100)

                'Populate the IDLETIME Combo
                cboIdleTime.AddItem(mobjSession.Lang("FORM_IDLETRIGGER_SECONDS"), CStr(genmIdleTriggerTimeType.SECONDS))
                cboIdleTime.AddItem(mobjSession.Lang("FORM_IDLETRIGGER_MINUTES"), CStr(genmIdleTriggerTimeType.MINUTES))
                cboIdleTime.AddItem(mobjSession.Lang("FORM_IDLETRIGGER_HOURS"), CStr(genmIdleTriggerTimeType.HOURS))
                cboIdleTime = Nothing

            End With

            .AddNotesField()
            'Add the BottomButtonBar
            '-----------------------
            .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.OKCancelHelp)
            'Assign Hotkey: OK
            .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.OKButton).HotKeys = _
                New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Return)

            'Assign Hotkey: CANCEL
            .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.CancelButton).HotKeys = _
                New System.Windows.Forms.KeyEventArgs(Windows.Forms.Keys.Escape)

            'Load the Values
            LoadValues()

            'Display it
            Call .Display(Me)

        End With

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Load the Values of the form
    ''' </summary>
    Private Sub LoadValues()
        Const strMETHOD_NAME As String = "LoadValues"
        Dim strShortDatePattern As String = mobjSession.LanguageEngine.Culture.DateTimeFormat.ShortDatePattern
        Dim strShortTimePattern As String = mobjSession.LanguageEngine.Culture.DateTimeFormat.ShortTimePattern

        On Error GoTo ErrorHandler

        'Bail out if there is no Layout Engine
        '--------------------------------------
        If Me.mobjFormLayoutEngine Is Nothing Then Exit Sub

        With Me.mobjFormLayoutEngine

            If Not .Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                    If Me.mvenmFormMode = genmFormMode.EditMode Then
                        .Text = mstrTriggerName
                    Else
                        .Text = String.Empty
                    End If
                End With
            End If

            If Not .Control(mstrKEY_COMBO_JOB) Is Nothing Then
                With CType(.Control(mstrKEY_COMBO_JOB), ccCombo)
                    If Me.mvenmFormMode = genmFormMode.EditMode Then
                        ' In edit mode JobIDs must have been set. Each key is selected by its job
                        ' ID tag.
                        If Me.mlstJobIDs.Count > 0 Then
                            For Each Jobs As KeyValuePair(Of Integer, String) In mlstJobIDs
                                .SelectItemByTag(CStr(Jobs.Key))
                            Next
                        End If
                    Else
                        .SelectItemByIndex(0)
                    End If
                End With
            End If

            'Set the Disabled Checkbox
            If Not .Control(mstrKEY_CHK_ACTIVE) Is Nothing Then
                With CType(.Control(mstrKEY_CHK_ACTIVE), ccCheckbox)
                    If Me.mvenmFormMode = genmFormMode.EditMode Then
                        ' The checkbox shows Active while the field stores Disabled, so the value
                        ' is inverted here and inverted again when saving. New triggers start
                        ' active.
                        .Checked = Not mblnDisabled
                    Else
                        .Checked = True
                    End If
                End With
            End If

            'Set the Idle Time
            If Not .Control(mstrKEY_TXT_IDLETIME) Is Nothing Then
                With CType(.Control(mstrKEY_TXT_IDLETIME), ucTextbox)
                    If Me.mvenmFormMode = genmFormMode.EditMode Then
                        ' New triggers default to 15. Together with MINUTES selected below, that
                        ' makes 15 minutes of idle time.
                        .Text = mintIdleTime
                    Else
                        .Text = 15
                    End If
                End With
            End If

            'Set the Idle Trigger Time type
            If Not .Control(mstrKEY_CBO_IDLETIME) Is Nothing Then
                With CType(.Control(mstrKEY_CBO_IDLETIME), ccCombo)
                    If Me.mvenmFormMode = genmFormMode.EditMode Then
                        ' Selects by the same CStr form used for the tags, so a stored MINUTES
                        ' picks the Minutes entry.
                        CType(Me.mobjFormLayoutEngine.Control(mstrKEY_CBO_IDLETIME), ccCombo).SelectItemByTag(CStr(mvenmIdleTimeType))
                    Else
                        CType(Me.mobjFormLayoutEngine.Control(mstrKEY_CBO_IDLETIME), ccCombo).SelectItemByTag(CStr(genmIdleTriggerTimeType.MINUTES))
                    End If
                End With
            End If

            'Enter the Notes
            .NotesText = Me.mstrNotes

        End With

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Validates the Trigger Information
    ''' </summary>
    ''' <returns>TRUE if validation was OK; FALSE if it was not</returns>
    ''' <remarks>Set focus to item being validated that is in error.</remarks>
    Private Function Validation() As Boolean
        Const strMETHOD_NAME As String = "Validation"
        Dim blnValidationPassed As Boolean = False
        Dim strIdleTime As String = String.Empty
        Dim lngIdleTime As Integer = 0
        Dim blnIdleTimeIsANumber As Boolean = False

        On Error GoTo ErrorHandler

        'Bail Out if;
        '1. No Parent Class
        '2. No Layout Engine
        '--------------------------------------
        If mobjSession Is Nothing Then Exit Function
        If Me.mobjFormLayoutEngine Is Nothing Then Exit Function

        With Me.mobjFormLayoutEngine
            'Name
            '----
            If Not .Control(mstrKEY_LABEL_NAME) Is Nothing Then
                With CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                    ' A name made only of spaces is treated as empty.
                    If String.IsNullOrWhiteSpace(.Text.Trim) Then
                        MsgBox(mobjSession.Lang("FORM_IDLETRIGGER_VALIDATION_NAME"), _
                               MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        'Set Focus to Name field
                        .Focus()
                        Exit Function

                    ' The duplicate search runs only when the trimmed text differs from the stored
                    ' name, so an edited trigger that keeps its own name does not collide with
                    ' itself. The compare is ordinal and case-sensitive, so "Idle" and "idle"
                    ' count as different names.
                    ElseIf .Text.Trim <> mstrTriggerName.ToString Then
                        'The TriggerItem Name has changed and is not EMPTY
                        'Check for duplicate names
                        For Each Trigger As CTriggerItem In mobjTriggerItems.Values
                            If String.CompareOrdinal(Trigger.TriggerItemName, .Text.Trim) = 0 Then
                                'Warn that this item is a dupe
                                MsgBox(mobjSession.Lang("FORM_IDLETRIGGER_VALIDATION_NAMEDUPLICATE") & " '" & _
                                        .Text.Trim & "' " & mobjSession.Lang("FORM_IDLETRIGGER_VALIDATION_NAMEDUPLICATE_1"), _
                                        MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                .Focus()
                                Exit Function
                            End If
                        Next
                        ' SaveIdleTriggerInfo and HandleOKClick read the name textbox again
                        ' afterwards and keep the same trimmed text.
                        mstrTriggerName = .Text.Trim
                    End If
                End With
            End If

            'Validate JOB
            '----------------
            If Not .Control(mstrKEY_COMBO_JOB) Is Nothing Then
                With CType(.Control(mstrKEY_COMBO_JOB), ccCombo)
                    'Check if something was selected
                    '-------------------------------
                    If .SelectedItemTag Is Nothing Then
                        MsgBox(mobjSession.Lang("FORM_IDLETRIGGER_VALIDATION_JOB"), _
                               MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        CType(Me.mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB), ccCombo).Focus()
                        Exit Function
                    End If
                End With
            End If

            'Validate Idle TimeType
            '----------------------
            If Not .Control(mstrKEY_CBO_IDLETIME) Is Nothing Then
                With CType(.Control(mstrKEY_CBO_IDLETIME), ccCombo)
                    'Deal with Empty TYPE
                    If .SelectedItemTag Is Nothing Then
                        MsgBox(mobjSession.Lang("FORM_IDLETRIGGER_VALIDATION_IDLETIMETYPE"), _
                               MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        CType(Me.mobjFormLayoutEngine.Control(mstrKEY_CBO_IDLETIME), ccCombo).Focus()
                        Exit Function
                    End If
                End With
            End If

            'Check the IdleTime Value
            '------------------------
            blnIdleTimeIsANumber = False
            If Not .Control(mstrKEY_TXT_IDLETIME) Is Nothing Then
                With CType(.Control(mstrKEY_TXT_IDLETIME), ucTextbox)
                    strIdleTime = Trim$(.Text)
                    If strIdleTime <> String.Empty Then
                        ' TryParse with default settings accepts an optional sign and surrounding
                        ' spaces, but no decimals or group separators. "15" and "-5" pass; "1.5",
                        ' "1,000" and anything above 2147483647 fail. Zero and negative values are
                        ' not rejected here.
                        If Int32.TryParse(strIdleTime, lngIdleTime) Then blnIdleTimeIsANumber = True
                    End If
                    If Not blnIdleTimeIsANumber Then
                        MsgBox(mobjSession.Lang("FORM_IDLETRIGGER_VALIDATION_IDLETIME"), _
                            MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                        CType(Me.mobjFormLayoutEngine.Control(mstrKEY_TXT_IDLETIME), ucTextbox).Focus()
                        Exit Function
                    End If
                End With
            End If
            ' Set only when every check above passed. Each early Exit Function leaves the default
            ' False.
            blnValidationPassed = True
        End With

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Return blnValidationPassed

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Save the Trigger Information to the properties (don't accept the dialog yet)
    ''' </summary>
    Private Sub SaveIdleTriggerInfo()

        Const strMETHOD_NAME As String = "SaveIdleTriggerInfo"
        Dim strTypeOfTime As String = String.Empty

        On Error GoTo ErrorHandler

        'Bail Out if no Layout Engine
        '----------------------------
        If Me.mobjFormLayoutEngine Is Nothing Then Exit Sub

        With mobjFormLayoutEngine

            If Not .Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
                mstrTriggerName = CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox).Text.Trim
            End If

            'Disabled
            If Not .Control(mstrKEY_CHK_ACTIVE) Is Nothing Then
                mblnDisabled = Not CType(.Control(mstrKEY_CHK_ACTIVE), ccCheckbox).Checked
            End If

            'Dictionary: Collection of JOB IDs
            If Not .Control(mstrKEY_COMBO_JOB) Is Nothing Then
                mlstJobIDs = New Dictionary(Of Integer, String)
                ' This dictionary has the opposite shape to mdicJobID: the key is the selected tag
                ' (the job ID, e.g. 42) and the value is the job name shown in the combo. It is
                ' rebuilt on every save, so it holds exactly one job.
                mlstJobIDs.Add(CType(.Control(mstrKEY_COMBO_JOB), ccCombo).SelectedItemTag, CType(.Control(mstrKEY_COMBO_JOB), ccCombo).Text)
            End If

            'The IdleTime Amount
            If Not .Control(mstrKEY_TXT_IDLETIME) Is Nothing Then
                ' CInt relies on Validation having already confirmed that the text parses as an
                ' Int32. Without that, the conversion can raise an error, which the handler logs
                ' before moving on to the next statement.
                mintIdleTime = CInt(CType(.Control(mstrKEY_TXT_IDLETIME), ucTextbox).Text)
            End If

            'The IdleTime Type
            If Not .Control(mstrKEY_CBO_IDLETIME) Is Nothing Then
                strTypeOfTime = CType(.Control(mstrKEY_CBO_IDLETIME), ccCombo).SelectedItemTag.ToString
                ' The idle-time combo tags were built with CStr on the enum. In Visual Basic that
                ' gives the underlying number, not the member name, so CInt can turn the tag back
                ' into genmIdleTriggerTimeType. Building the tags with .ToString instead would
                ' make this conversion fail.
                mvenmIdleTimeType = CInt(strTypeOfTime)
            End If
        End With

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Apply the Theme to the Form
    ''' </summary>
    Private Sub ApplyTheme()

        Const strMETHOD_NAME As String = "ApplyTheme"

        On Error GoTo ErrorHandler

        ' Without a theme on the session, the form keeps its default back color.
        If mobjSession.Theme Is Nothing Then Exit Sub
        'Set the Backcolor of the form
        Me.BackColor = mobjSession.Theme.FormBackcolor

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Procedure to handle when the user clicks Cancel
    ''' </summary>
    ''' <remarks>
    ''' NOTE: must set Project.DialogResult value before closing the form!!!
    ''' </remarks>
    Private Sub HandleCancelClick()

        Const strMETHOD_NAME As String = "HandleCancelClick"

        On Error GoTo ErrorHandler

        Me.DialogResult = DialogResult.Cancel
        Me.Close()
        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handle Clicks of the Help Icon
    ''' </summary>
    Private Sub HandleHelpClick()

        Const strMETHOD_NAME As String = "HandleHelpClick"

        On Error GoTo ErrorHandler

        mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handle when Job is selected
    ''' </summary>
    ''' <remarks>Adds variables into the map to field for idle triggers.
    ''' So in top form dropdown, if one job selected, variables will load into combo and user can select
    ''' any variable they want.  Then they can set value on by variables form for that variable.
    ''' </remarks> 
    Private Sub HandleJobSelected()
        ' Captured once so every trace entry of this call carries the same thread ID.
        Dim thrMainThread As Integer = System.Threading.Thread.CurrentThread.ManagedThreadId
        Const strMETHOD_NAME As String = "HandleJobSelected"
        Try
            If (Me.mobjFormLayoutEngine Is Nothing) Then Exit Sub
            ' Needs both the job combo and the mapping combo. Without the mapping combo there is
            ' nowhere to list the variables, so no project is opened.
            If (mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB) Is Nothing) OrElse (mobjFormLayoutEngine.Control(mstrKEY_COMBO_MAPPING) Is Nothing) Then Exit Sub

            If Me.mobjDiag IsNot Nothing Then
                If Me.mobjDiag.IsTraceOn Then
                    Me.mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, , , thrMainThread)
                End If
            End If

            'Selects the items from the first combo and gets the ID of the job chosen
            Dim intSelectedJobID As Integer = CInt(CType(Me.mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB), ccCombo).SelectedItemTag)

            'create CJob object accessing the Session manager object
            Dim objJob As CJob = mobjSession.Jobs.Job(intSelectedJobID.ToString)

            If (objJob IsNot Nothing) Then

                'Initialize a project
                Dim objProject As CProject
                Dim lstBots As List(Of Integer) = Nothing
                Dim strNickName As String = objJob.JobName
                Dim strFOXFilepath As String = objJob.FullProjectPath
                Dim strDataFilepath As String = objJob.FullDatabasePath

                'Get List of Bots
                lstBots = objJob.BotIDs

                Dim blnUnmarkRecords As Boolean = True

                If (Me.mobjDiag IsNot Nothing) Then
                    If (mobjDiag.IsTraceOn) Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "strNickname -> " & strNickName, , , , , , , thrMainThread)
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "strFOXFilepath-> " & strFOXFilepath, , , , , , , thrMainThread)
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "strDataFilepath-> " & strDataFilepath, , , , , , , thrMainThread)
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "blnUnmarkRecords ->" & blnUnmarkRecords, , , , , , , thrMainThread)

                        With lstBots
                            For intBotFOXFilePos As Integer = 0 To .Count - 1
                                Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod(), "(List of Bots) Bot [" & intBotFOXFilePos.ToString & _
                                                         "] ID -> " & .Item(intBotFOXFilePos).ToString, 1, , , , , , thrMainThread)
                            Next
                        End With
                    End If
                End If

                objProject = Nothing

                Dim strErrMessage As String = String.Empty
                objProject = New CProject

                'Copy the neccessary FOX file settings over
                With objProject
                    .ActionsDefs = mobjSession.ActionDefs
                    .BuildDef = mobjSession.BuildDef
                    .Diag = mobjDiag
                    .BotMode = False
                    .LanguageEngine = mobjSession.LanguageEngine
                    .RunSettings = mobjSession.RunSettings
                    .CurrentUser = mobjSession.CurrentUser

                    'Create the collections
                    '----------------------
                    .Variables = New CVariables
                    .LookupLists = New CLookupLists
                    .FileTemplates = New CFileTemplates
                    .ExcelConnections = New CExcelConnections
                    .EmulatorConnections = New CEmulatorConnections
                    .EmulatorDefs = New CEmulatorDefs
                    ' The connections collection and the project share one EmulatorDefs instance.
                    .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                    .FTPConnections = New CFtpConnections
                    .Credentials = New CCredentials
                    .PdfConnections = New CPdfConnections
                    .Stack = New CStack
                    .LiveStack = New CStack
                    .RunSettings = New CRunSettings
                    .LoopTrackers = New CLoopTrackers
                    .TestStack = New CStack
                    .Engine_Database = New CEngine_Database

                    'These objects should already have defaults, so create the collections poiniting to these objects
                    .ActionsDefs = New CActionDefs(Nothing)
                    .EmailAccounts = New CEmailAccounts
                    .SQLConnections = New CSQLConnections
                    .SlackConnections = New CSlackConnections
                    .SpecialItems = New CSpecialItems
                    .NWCConnections = New CNWCConnections
                    .BuildDef = New CBuildDef

                    'Setup Dirty Object
                    '------------------
                    .Dirty = New CDirty

                    .Variables.Dirty = .Dirty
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

                    'link settings from project
                    '--------------------------------
                    .Variables.Publish = .Publish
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

                    .SessionSettings = Me.mobjSession.SessionSettings
                    .SessionSettings.ProductName = "FoxHub"
                    .SessionSettings.DemoMode = False
                End With
                '---------------------------------
                If (Not CBool(Me.Invoke(Function() objProject.OpenProject(Me.Handle, strFOXFilepath, True, False, False, True, True, False, True, False, False)))) Then
                    If Me.mobjDiag IsNot Nothing Then
                        If Me.mobjDiag.IsTraceOn Then
                            Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Project " & strFOXFilepath & " Failed to open.", , , True, , , , thrMainThread)
                        End If
                    End If
                Else
                    'Continue with variable load operations if we opened the project successfully
                    If (Me.mobjDiag IsNot Nothing) Then
                        If Me.mobjDiag.IsTraceOn Then
                            Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Project Successfully Opened", , , , , , , thrMainThread)
                        End If
                    End If
                    ' Replaced on every job selection, so it holds the variables of the most
                    ' recently opened project.
                    mlstVariables = New List(Of CVariable)() 'creates new list of variables to hold variables (from other job) so we can load them into combo.
                    For Each variable As CVariable In objProject.Variables
                        Dim objVariable As New CVariable

                        objVariable.Copy(variable)
                        mlstVariables.Add(objVariable)
                    Next

                    Dim objMapComboClear As ccCombo = CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_MAPPING), ccCombo)
                    ' Cleared first so that choosing another job replaces the variable list
                    ' instead of appending to it.
                    objMapComboClear.Clear() 'clear the combo box items so just loads once.  
                    For Each objVariable As CVariable In mlstVariables
                        ' Unlike the job combo, the tag here is the CVariable object itself rather
                        ' than a text key.
                        objMapComboClear.AddItem(objVariable.Name, objVariable)
                    Next
                    objMapComboClear = Nothing
                End If
            Else
                If (Me.mobjDiag IsNot Nothing) Then
                    If Me.mobjDiag.IsTraceOn Then
                        Me.mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to find Job with an ID of """ & intSelectedJobID & """!", , , , , , , thrMainThread)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Inside a Visual Basic Catch block the Err object carries the caught exception's
            ' number and description. That lets this block use the same logger as the On Error
            ' handlers.
            Dim lngErr As Integer = Err.Number
            Dim strErr As String = Err.Description
            If Me.mobjDiag IsNot Nothing Then
                If Me.mobjDiag.IsTraceOn Then
                    Me.mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
                End If
            End If

            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErr, strErr)
        End Try
    End Sub

    ''' <summary>
    ''' Procedure to handle when the user clicks OK
    ''' </summary>
    ''' <remarks>
    ''' NOTE: must set Project.DialogResult value before closing the form!!!
    ''' The JobID logic loops the dictionary and grabs the key of the item selected in the combobox.
    ''' </remarks>
    Private Sub HandleOKClick()

        Const strMETHOD_NAME As String = "HandleOKClick"

        On Error GoTo ErrorHandler

        'Validate
        '--------
        If Me.Validation = False Then Exit Sub

        'Save control values to the obj properties
        Dim intCount As Integer = 0

        'Selects the items from the first combo and gets the ID of the job chosen
        If Me.mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB) IsNot Nothing Then
            Dim cboJob As ccCombo = CType(Me.mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB), ccCombo)
            If cboJob.SelectedItemTag IsNot Nothing Then
                ' Cleared so that only the current selection remains.
                Me.mdicJobID.Clear()
                'Loops through dictionary to find the jobs contained in the combobox
                For Each objJob As KeyValuePair(Of Integer, String) In Me.mdicAvailableJobs
                    ' Both sides are the job ID formatted with ToString, so an ordinal compare
                    ' matches exactly.
                    If String.CompareOrdinal(objJob.Key.ToString, CStr(cboJob.SelectedItemTag)) = 0 Then
                        intCount = intCount + 1
                        ' The key here is a running count starting at 1, not the job ID; the job
                        ' ID goes into the value as text. Selecting job 42 gives {1: "42"}.
                        ' Because of Exit For there is at most one entry.
                        Me.mdicJobID.Add(intCount, objJob.Key.ToString)
                        Exit For
                    End If
                Next
            End If
            cboJob = Nothing
        End If
        With Me.mobjFormLayoutEngine
            'Get the Name of the Trigger Item
            '--------------------------------
            If Not .Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
                Me.mstrTriggerName = CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox).Text.Trim
            End If

            Me.mstrNotes = .NotesText
            ' The create date is stamped on every OK, edit mode included. An edited trigger
            ' therefore takes the current date as its create date.
            Me.mdtCreateDate = Me.mdtCurDate
            ' Runs after the name and notes are taken. It reads the name textbox again, along with
            ' the active flag, the job, the idle amount and the unit.
            SaveIdleTriggerInfo()
        End With

        'OK Button clicked
        '-----------------
        Me.DialogResult = DialogResult.OK
        Me.Close()

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Session must be set before the form is shown, because InitFormLayout reads mobjSession for
    ''' every label and for the job list. Mode must be set beforehand too, and in edit mode so must
    ''' JobIDs and the trigger values, since LoadValues reads them only once, here.
    ''' </summary>
    Private Sub frmTrigger_Idle_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Const strMETHOD_NAME As String = "frmTrigger_Idle_Load"

        On Error GoTo ErrorHandler

        'Put the form in the center of the screen
        '----------------------------------------
        Me.CenterToParent()

        'Set up the layout engine
        '------------------------
        Me.InitFormLayout()

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub frmTrigger_Idle_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Const strMETHOD_NAME As String = "frmTrigger_Idle_Shown"

        Dim lngSelLength As Integer = 0

        On Error GoTo ErrorHandler

        'select the name field from the layout engine
        '--------------------------------
        If Not Me.mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
            With CType(Me.mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                ' Puts the caret at the end of the name with nothing selected, so typing in edit
                ' mode appends to the existing name.
                lngSelLength = Math.Max(0, .Text.Length)
                .SelectionStart = lngSelLength
                .SelectionLength = 0
                .Focus()
            End With
        End If

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles clicking of the buttons on the BottomButtonBar
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(venmButton As CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As System.Drawing.Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick

        Const strMETHOD_NAME As String = "mobjFormLayoutEngine_ButtonBarItemClick"

        On Error GoTo ErrorHandler

        Select Case venmButton
            Case CFormLayoutEngine.menmButtonBarButton.OKButton
                HandleOKClick()

            Case CFormLayoutEngine.menmButtonBarButton.CancelButton
                'Handle clicking the Cancel Button
                '---------------------------------
                HandleCancelClick()

            Case CFormLayoutEngine.menmButtonBarButton.HelpButton
                HandleHelpClick()  'try to open help file.
        End Select

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Handles selection changes of the combos on the form
    ''' </summary>
    ''' <param name="objSender"></param>
    ''' <param name="strKey"></param>
    Private Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ccCombo, strKey As String) Handles mobjFormLayoutEngine.ComboSelectionChanged
        Const strMETHOD_NAME As String = "mobjFormLayoutEngine_ComboSelectionChanged"

        On Error GoTo ErrorHandler

        ' Only the job combo reacts to changes. The idle-time unit is read when OK is pressed.
        Select Case strKey
            Case mstrKEY_COMBO_JOB
                'Fill the name combo with the names of the variables associated to the chosen job
                HandleJobSelected()
        End Select

        '-----------------------------
        On Error Resume Next
        '-----------------------------
        Exit Sub

ErrorHandler:
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub
End Class
