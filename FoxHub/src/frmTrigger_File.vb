' Dialog form that creates or edits a file trigger: a name, one job picked from the session's
' jobs, an active flag, a semicolon-separated list of files, a folder to look in, a folder to move
' to, and notes. The caller sets Session first, because building the controls, the validation
' messages and the job list all read from it. It also sets Triggers for the duplicate-name check
' and Mode, and in edit mode loads the existing values through TriggerItem or the individual
' properties before showing the form. On Load, InitFormLayout builds the controls through the
' layout engine, which keys each control by the string constants below, and LoadValues then fills
' them from the fields. OK runs Validation, HandleOKClick and SaveFileTriggerInfo, which copy the
' control values back into the fields and close with DialogResult.OK; the caller then reads
' TriggerItem, which builds a new item from those fields.
Option Explicit On
Option Infer Off

Imports FOXControls.CFormLayoutEngine
Imports FOXControls.CLayoutControl

Imports FOXCollection
Imports ValleMex
Imports ValleMex.ccCombo
Imports ValleMex.ccCheckbox
Imports ValleMex.ucTextbox
Imports FOXControls
Imports FOXCore
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXEnum.modEnum
Imports FOXProject
Imports FOXSession
Imports FOXSession.modStart
Imports DraroRa
Imports FOXTokens
Imports FOXWin32.API_Windows_Messages

Public Class frmTrigger_File
    ' Use Const so no dimensions are needed to make strings
    Private Const mstrDefaultNoDate As String = "2000/01/01 09:00"
    Private Const mstrDefaultDateFormat As String = "yyyy/MM/dd HH:mm"
    Private Const mstrCOLUMN_KEY_JOB As String = "COLUMN_JOB"
    Private Const mstrKEY_SECTION_CREATE As String = "SECTIONCREATE"
    Private Const mstrKEY_HEADER_TRIGGER As String = "hdrTrigger"
    Private Const mstrKEY_HEADER_OPTIONS As String = "hdrOptions"
    ''' <summary>
    ''' The control key constants are how every control is found again: InitFormLayout registers
    ''' each control under one of these strings, and every later Control(key) lookup, plus the key
    ''' matching in the combo and textbox-button event handlers, must use the same constant or the
    ''' guarded code that follows the lookup is skipped.
    ''' </summary>
    Private Const mstrKEY_LABEL_NAME As String = "lblName"
    Private Const mstrKEY_TEXTBOX_NAME As String = "txtName"
    Private Const mstrKEY_LABEL_JOB As String = "lblJob"
    Private Const mstrKEY_COMBO_JOB As String = "txtJob"
    Private Const mstrKEY_CHK_ACTIVE As String = "chkActive"
    Private Const mstrKEY_LABEL_FILE As String = "lblFile"
    Private Const mstrKEY_TEXTBOX_FILE As String = "txtFile"
    Private Const mstrKEY_BTN_BROWSE As String = "btnBrowse"
    Private Const mstrKEY_LABEL_LOOKIN As String = "lblLookIn"
    Private Const mstrKEY_TEXTBOX_LOOKIN As String = "txtLookIn"
    Private Const mstrKEY_LABEL_MOVETO As String = "lblMoveTo"
    Private Const mstrKEY_TEXTBOX_MOVETO As String = "txtMoveTo"
    Private Const mstrKEY_LABEL_MAPPING As String = "lblMapping"
    ''' <summary>
    ''' HandleJobSelected exits early unless the layout engine holds a combo under this key; when it
    ''' does, that combo is cleared and refilled with the variable names of the selected job's
    ''' project.
    ''' </summary>
    Private Const mstrKEY_COMBO_MAPPING As String = "cboMapping"

    ''' <summary>
    ''' These references are copied from the session in the Session setter. mobjDiag gates all trace
    ''' output in this form, and mobjFTWin32Helper is used both for parsing file entries and for the
    ''' file picker.
    ''' </summary>
    Private mobjSession As CMgrSession = Nothing
    Private mobjDiag As FOXDiag.CDiag = Nothing
    Private mobjTheme As FOXThemes.CTheme = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjCurrentUser As CUser = Nothing
    Private mobjTriggerItems As CTriggerItems = Nothing
    Private mobjFTWin32Helper As FOXWin32.CWin32Helper = Nothing
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses at the end of the class receive its button-bar,
    ''' combo-selection and textbox-button events. It is created in the constructor, so it already
    ''' exists when the Session setter assigns its ControlCore.
    ''' </summary>
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing

    ''' <summary>
    ''' Defaults to the moment the form is constructed unless the caller sets CurrentDate.
    ''' HandleOKClick copies it into mdtCreateDate, so an edited trigger saved with OK also gets
    ''' this date as its create date.
    ''' </summary>
    Private mdtCurDate As Date = Now
    ''' <summary>
    ''' Holds the trigger's job as ID → name. It is filled by the JobIDs or TriggerItem setter for
    ''' editing, read by LoadValues to select the combo item, and rebuilt by SaveFileTriggerInfo on
    ''' OK. It stays Nothing until one of these runs.
    ''' </summary>
    Private mlstJobIDs As Dictionary(Of Integer, String)
    ''' <summary>
    ''' ID → name for every job listed in the job combo, filled by InitFormLayout in the same name
    ''' order as the combo; HandleOKClick searches it for the selected item's tag.
    ''' </summary>
    Private mdicAvailableJobs As Dictionary(Of Integer, String)
    ''' <summary>
    ''' Assigning Nothing gives the enum's zero value. LoadValues treats every mode other than _Edit
    ''' as a new trigger and starts all fields blank.
    ''' </summary>
    Private mvenmFormMode As genmFormMode = Nothing
    Private mstrNotes As String = String.Empty

    ' Return Variables -> TriggerItem Object parameters
    Private mintTriggerID As Integer = 0
    Private mvenmTriggerType As genmMgrTriggerType = Nothing
    ''' <summary>
    ''' Filled only by HandleOKClick, with a running count as key and the selected job ID as text.
    ''' For example, a selected tag "42" gives {1: "42"}.
    ''' </summary>
    Private mdicJobID As Dictionary(Of Integer, String) = Nothing
    ''' <summary>
    ''' Starts at the parsed default date constant until the TriggerItem setter or HandleOKClick
    ''' replaces it.
    ''' </summary>
    Private mdtCreateDate As Date = CDate(mstrDefaultNoDate)
    Private mstrTriggerName As String = String.Empty
    ''' <summary>
    ''' A Boolean assigned Nothing is False, so a new trigger starts enabled. The active checkbox
    ''' always shows the inverse of this flag.
    ''' </summary>
    Private mblnDisabled As Boolean = Nothing
    Private mintTimesFired As Integer = 0
    Private mintTriggerIDToEdit As Integer = 0
    Private mstrLookIn As String = String.Empty
    ''' <summary>
    ''' The trigger's file entries. They are set through FilesToLookFor or TriggerItem for editing,
    ''' and by SaveFileTriggerInfo from CreateFileNameList, which yields Nothing when it fails.
    ''' </summary>
    Private mstrFiles As List(Of String) = Nothing
    Private mstrMoveTo As String = String.Empty

    Private mblnIgnoreTextChangeEvent As Boolean = False

    ''' <summary>
    ''' Holds copies of the opened project's variables and is rebuilt on each successful job
    ''' selection; the mapping combo shows their names.
    ''' </summary>
    Private mlstVariables As List(Of CVariable)

    Private mstrVariable As String

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        Try
            InitializeComponent()

            ' The engine has to exist before the Session setter runs, because that setter assigns
            ' its ControlCore. The controls themselves are added later by InitFormLayout on Load.
            mobjFormLayoutEngine = New CFormLayoutEngine

            mdicJobID = New Dictionary(Of Integer, String)

            mdicAvailableJobs = New Dictionary(Of Integer, String)

            '-- Reduce flickering...
            DoubleBuffered = True

            ' A fixed-size dialog with no maximize or minimize box and no taskbar entry, centred
            ' on its parent.
            FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
            MaximizeBox = False
            MinimizeBox = False
            ShowInTaskbar = False

            ' Initial Size
            StartPosition = FormStartPosition.CenterParent
            ' Keep the base window small so it won't confuse the user.
            Me.Size = New Size(600, 500)

            ' Starting at Cancel means that closing the form any way other than OK reports Cancel
            ' to the caller; HandleOKClick is the only place that sets OK.
            DialogResult = Windows.Forms.DialogResult.Cancel

        Catch ex As Exception
            ' Constructor errors are logged through MyPrintErr and not rethrown, so the caller
            ' still receives a form instance.
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> sets the CurrentDate of the Current Form
    ''' <\summary> <param name="value"> sets the Current Date of the Current Form based on the parameter value <\param> 
    Public WriteOnly Property CurrentDate() As Date
        Set(ByVal value As Date)
            ' Only HandleOKClick reads this value, using it as the create date, so set it before
            ' the user can press OK.
            mdtCurDate = value
        End Set
    End Property

    ''' <summary> gets or sets the Form Status
    ''' <\summary> <returns> returns the Status of the Form <\returns> <value> sets mblnDisabled to value <\value> 
    Public Property Disabled() As Boolean
        Get
            ' This is the inverse of the active checkbox: LoadValues checks the box when this is
            ' False, and SaveFileTriggerInfo stores Not Checked back into it.
            Disabled = mblnDisabled
        End Get

        Set(ByVal value As Boolean)
            mblnDisabled = value
        End Set
    End Property

    ''' <summary> gets or sets the List of Files to Look For
    ''' <\summary> <returns> returns the List Of Files to look for <\returns> 
    ''' <value> sets the List of Files to look for to value <\value> 
    Public Property FilesToLookFor() As List(Of String)
        Get
            ' Returns the field's list reference. After OK it holds CreateFileNameList's result,
            ' which is Nothing if that parsing failed.
            Return mstrFiles
        End Get

        Set(ByVal value As List(Of String))
            mstrFiles = value
        End Set
    End Property

    ''' <summary> gets or sets the Folder to Look In
    ''' <\summary> <returns> returns the Folder to Look In <\returns> <value> sets the Folder to Look In <\value> 
    Public Property FolderToLookIn() As String
        Get
            ' LoadValues shows this value in the Look In box in edit mode; after OK it holds the
            ' box's text as typed.
            Return mstrLookIn
        End Get

        Set(ByVal value As String)
            mstrLookIn = value
        End Set
    End Property

    ''' <summary> gets or sets the Folder to Move To
    ''' <\summary> <returns> returns the folder to move to <\returns> <value> Updates the Folder to move to if changed <\value> 
    Public Property FolderToMoveTo() As String
        Get
            Return mstrMoveTo
        End Get

        Set(ByVal value As String)
            ' Validation rejects OK when this equals the Look In folder, so the caller should not
            ' rely on the two ever being equal after OK.
            mstrMoveTo = value
        End Set
    End Property

    ''' <summary> gets or sets the JobIDs from the JobIDs Combobox
    ''' <\summary> <returns> returns the JobIDs Combobox Values Selected <\returns> 
    ''' <value> update the JobIDs Combobox selected values <\value> 
    Public Property JobIDs() As Dictionary(Of Integer, String)
        Get
            ' Returns the field's dictionary reference itself. After OK it holds exactly one pair:
            ' the selected job's ID and the name shown in the combo.
            JobIDs = mlstJobIDs
        End Get

        Set(ByVal value As Dictionary(Of Integer, String))
            mlstJobIDs = value
        End Set
    End Property

    ''' <summary> gets or sets the Variable to Map to 
    ''' <\summary> <returns> returns the variable to be mapped to <\returns>
    ''' <value> updates the Map to Variable to the Combobox Selected value <\value> 
    Public Property MappedVariable As String
        Set(value As String)
            mstrVariable = value
        End Set
        Get
            Return mstrVariable
        End Get
    End Property

    ''' <summary> gets or sets the Form Mode
    ''' <\summary> <returns> returns the form mode <\returns> <value> Updates the Form Mode Key <\value> 
    Public Property Mode() As genmFormMode
        Get
            ' LoadValues reads the mode once, when the form loads, so it must be set before the
            ' form is shown: _Edit fills the controls from the fields, and anything else starts
            ' them blank.
            Return mvenmFormMode
        End Get
        Set(ByVal value As genmFormMode)
            mvenmFormMode = value
        End Set
    End Property

    ''' <summary> gets or sets the Form Notes
    ''' <\summary> <returns> returns the form notes <\returns> <value> sets the Notes Key <\value>
    Public Property Notes() As String
        Get
            ' LoadValues puts this text into the layout engine's notes field in both modes, and
            ' HandleOKClick reads the field back into it.
            Notes = mstrNotes
        End Get

        Set(ByVal value As String)
            mstrNotes = value
        End Set
    End Property


    ''' <summary> Updates the Variables from the Session Manager
    ''' <\summary>
    Public WriteOnly Property Session() As CMgrSession
        Set(ByVal Value As CMgrSession)
            ' Resume Next in the handler means a failing step is logged and the next statement
            ' still runs, so the remaining references are still copied and the theme is still
            ' applied.
            On Error GoTo ErrorHandler

            mobjSession = Value

            With mobjSession

                ' These are cached here so later code can use them without going through the
                ' session; mobjDiag in particular is tested for Nothing before every trace call.
                mobjCurrentUser = .CurrentUser
                mobjDiag = .Diag
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
                mobjFTWin32Helper = .FTWin32Helper

            End With

            With mobjFormLayoutEngine
                ' The layout engine needs the session as its ControlCore before InitFormLayout
                ' builds any control with it.
                .ControlCore = mobjSession
            End With

            ' ApplyTheme reads the session's theme, so it must run after mobjSession has been
            ' assigned.
            ApplyTheme()

            Exit Property

ErrorHandler:
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next

        End Set
    End Property

    ''' <summary> gets or sets the TriggerItems
    ''' <\summary> <returns> returns the TriggerItems Dictionary <\returns> 
    ''' <value> sets the TriggerItems Dictionary to value <\value> 
    Public Property Triggers() As CTriggerItems
        Get
            Triggers = mobjTriggerItems
        End Get

        Set(value As CTriggerItems)
            ' Validation walks this collection's values to reject a name another trigger already
            ' uses. If it is Nothing when the name has changed, that loop throws, the error is
            ' logged and validation fails.
            mobjTriggerItems = value
        End Set
    End Property

    ''' <summary> gets or sets the TriggerIDToEdit
    ''' <\summary> <returns> returns the Trigger ID to Edit <\returns>
    ''' <value> sets mintTriggerIDToEdit to value <\value> 
    Public Property TriggerIDToEdit() As Integer
        Get
            TriggerIDToEdit = mintTriggerIDToEdit
        End Get

        Set(ByVal value As Integer)
            mintTriggerIDToEdit = value
        End Set
    End Property

    ''' <summary> gets or sets the Loads the updated with the Values of Trigger Item
    ''' <\summary> <returns> returns the Trigger Item instance <\returns>
    ''' <value> sets the Trigger Item with the Passed Values <\value> 
    Public Property TriggerItem() As CTriggerItem
        Get
            ' A new item is built from the current fields on every read, so reading this after OK
            ' returns the saved values and later changes to the form do not reach it.
            Dim objNew As New CTriggerItem

            With objNew

                .TriggerItemID = mintTriggerID
                .CreateTimeDate = mdtCreateDate
                .FilesToLookFor = mstrFiles
                .FolderToLookIn = mstrLookIn
                .FolderToMoveTo = mstrMoveTo
                .TriggerType = mvenmTriggerType

                ' If neither the TriggerItem setter, the JobIDs setter nor a completed OK has set
                ' mlstJobIDs, this loop throws on Nothing.
                For Each j As KeyValuePair(Of Integer, String) In mlstJobIDs
                    .JobIDs.Add(j.Key, j.Value)
                Next

                .Notes = mstrNotes
                .TriggerItemName = mstrTriggerName
                .TimesFired = mintTimesFired
                .Disabled = mblnDisabled
                .MappedVariable = mstrVariable

            End With

            Return objNew
        End Get

        Set(ByVal value As CTriggerItem)

            With value

                ' The setter copies every field the getter writes, so a getter-setter round trip
                ' keeps the item's ID, times fired and mapped variable unchanged.
                mdtCreateDate = .CreateTimeDate
                mintTriggerID = .TriggerItemID
                mstrFiles = .FilesToLookFor
                mstrLookIn = .FolderToLookIn
                mstrMoveTo = .FolderToMoveTo
                mvenmTriggerType = .TriggerType
                mlstJobIDs = New Dictionary(Of Integer, String)
                For Each j As KeyValuePair(Of Integer, String) In .JobIDs
                    ' The setter fills mlstJobIDs with a fresh copy of the item's jobs.
                    mlstJobIDs.Add(j.Key, j.Value)
                Next
                mstrNotes = .Notes
                mstrTriggerName = .TriggerItemName
                mintTimesFired = .TimesFired
                mblnDisabled = .Disabled
                mstrVariable = .MappedVariable

            End With

        End Set
    End Property

    ''' <summary> gets or sets the Trigger Name
    ''' <\summary> <returns> returns the trigger name <\returns> 
    ''' <value> Updates the trigger name if there is any changes with the passed value <\value> 
    Public Property TriggerName() As String
        Get
            TriggerName = mstrTriggerName
        End Get

        Set(ByVal value As String)
            mstrTriggerName = value
        End Set
    End Property

    ''' <summary> gets or sets the Trigger Type
    ''' <\summary> <returns> returns the Trigger Type<\returns>
    ''' <value>sets mvenmTriggerType to value <\value> 
    Public Property TriggerType() As genmMgrTriggerType
        Get
            TriggerType = mvenmTriggerType
        End Get

        Set(ByVal value As genmMgrTriggerType)
            mvenmTriggerType = value
        End Set
    End Property

    ''' <summary> Handles the Form Load Event
    ''' <\summary>
    Private Sub frmTriggerItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            ' By the time Load runs, Session must already be set, because InitFormLayout reads
            ' every caption and the job list from it.
            CenterToParent()
            InitFormLayout()
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Handles the Form Shown Event, puts the cursor at the end of the name
    ''' <\summary>
    Private Sub frmTriggerItem_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        Dim intPos As Integer = 0

        Try
            ' This handler runs once the form is visible, so focus can land on the name box. The
            ' caret is placed after the last character with nothing selected, so an edited name
            ' can be extended without first clearing a selection.
            If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME) IsNot Nothing Then
                With CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                    intPos = Math.Max(0, .Text.Length)
                    .SelectionStart = intPos
                    .SelectionLength = 0
                    .Focus()
                End With
            End If
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Processes special Key Commands
    ''' <\summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        Try
            If Not mobjFormLayoutEngine.BottomButtonBar Is Nothing Then
                ' A hotkey the button bar handles (Enter for OK, Escape for Cancel) ends here as
                ' processed, and the key is not passed to the base class. An exception returns
                ' False.
                If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) Then
                    Return True
                End If
            End If

            ' Keys the button bar does not claim go through the form's normal command-key
            ' processing.
            Return MyBase.ProcessCmdKey(msg, keyData)

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Function

    ''' <summary> Applies the Defined Theme
    ''' <\summary>
    Private Sub ApplyTheme()

        Try
            ' This reads the theme from the session rather than from the cached field; if the
            ' session is Nothing, this line throws and the handler logs it.
            If mobjSession.Theme Is Nothing Then
                Exit Sub
            End If

            Me.BackColor = mobjSession.Theme.FormBackcolor

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Creates a List of Files of The Files Entered
    ''' <\summary> <returns> returns the file name list  <\returns> 
    Private Function CreateFileNameList() As List(Of String)

        ' Parses the file box into a list of entries. The text is split on ";", each piece is
        ' trimmed, and every piece the Win32 helper accepts as a valid path is rebuilt from the
        ' pieces GetPathElements returns; any other piece is kept as typed. The function returns
        ' Nothing when a dependency is missing, the result is empty, or an error occurs.
        Dim lstFiles As List(Of String) = Nothing
        Dim strText As String = String.Empty
        Dim strDriveLetter As String = String.Empty
        Dim strDirPath As String = String.Empty
        Dim strFileNameNoExt As String = String.Empty
        Dim strFileExt As String = String.Empty
        Dim intPos As Integer = -1
        Dim lstNewFiles As New List(Of String)
        Dim strFinalChar As String = String.Empty

        Try
            ' The return value is set to Nothing first, so every early Exit Function, and the
            ' catch path, return Nothing.
            CreateFileNameList = lstFiles

            If mobjFormLayoutEngine Is Nothing Then
                Exit Function
            End If

            If mobjSession Is Nothing Then
                Exit Function
            End If

            If mobjFTWin32Helper Is Nothing Then
                Exit Function
            End If

            If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_FILE) Is Nothing Then
                Exit Function
            End If

            strText = CType(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_FILE), ucTextbox).Text

            ' This takes the last character and drops a trailing separator, so Split does not
            ' yield an empty last entry: "a.txt;b.txt;" becomes "a.txt;b.txt" and splits into two
            ' entries. An empty box makes Substring throw, and the catch returns Nothing;
            ' Validation rejects a blank box before calling this.
            strFinalChar = strText.Substring(strText.Length - 1)
            If strFinalChar = ";" Then
                strText = strText.Substring(0, strText.Length - 1)
            End If

            ' Each segment between separators becomes one entry, and it is trimmed inside the
            ' loop, so "a.txt; b.txt" yields "a.txt" and "b.txt".
            lstFiles = Split(strText, ";").ToList
            For Each strFileNameEnt As String In lstFiles

                strFileNameEnt = Trim(strFileNameEnt)

                intPos = intPos + 1
                ' For a valid path, GetPathElements fills the ByRef locals, and the entry becomes
                ' the directory-path piece followed by the file-name piece. If either piece is
                ' empty, or the path is not valid, the trimmed entry is kept as it was.
                If mobjFTWin32Helper.IsValidPath(strFileNameEnt, "", "", False) Then
                    mobjFTWin32Helper.GetPathElements(strFileNameEnt, strDriveLetter, strDirPath, strFileNameNoExt, "", False)
                    If Not String.IsNullOrEmpty(strDirPath) Then
                        If Not String.IsNullOrEmpty(strFileNameNoExt) Then
                            strDirPath = strDirPath & strFileNameNoExt
                            lstNewFiles.Add(strDirPath)
                        Else
                            'Folder path without a file name... use the original.
                            lstNewFiles.Add(strFileNameEnt)
                        End If
                    Else
                        'No DirPath? Can this happen? There was a DriveLetter but no DirPath? If it does, use the original.
                        lstNewFiles.Add(strFileNameEnt)
                    End If
                Else
                    'PathIsValid failed?? Use the original.
                    lstNewFiles.Add(strFileNameEnt)
                End If
            Next

            ' Every branch above adds exactly one entry, so the counts match and the rebuilt list
            ' replaces the split one.
            If Not lstFiles Is Nothing AndAlso lstFiles.Count = lstNewFiles.Count Then
                lstFiles = lstNewFiles
            End If

            If lstFiles Is Nothing OrElse lstFiles.Count < 1 Then
                Exit Function
            End If

            CreateFileNameList = lstFiles

        Catch ex As Exception
            ' Clearing the locals leaves the return value at Nothing from the first assignment.
            ' The error goes to the trace in red when tracing is on, and to MyPrintErr in every
            ' case.
            lstFiles = Nothing
            lstNewFiles = Nothing
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.Red, -1)
            End If
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Function

    ''' <summary> Creates a String of All The Files
    ''' <\summary> <returns> returns the file name <\returns> 
    Private Function CreateFileNameString() As String

        ' Joins mstrFiles, the last saved list, with ";" so that Validation can tell whether the
        ' file box still matches it. For example, {"C:\a.txt", "  ", "", "C:\b.txt"} gives
        ' "C:\a.txt;  ;C:\b.txt": whitespace-only entries are kept, empty strings are dropped, and
        ' the trailing separator is cut.
        Dim strFiles As String = String.Empty
        Dim strFinalChar As String = String.Empty

        Try

            ' The function returns an empty string when the layout engine, the session or the file
            ' box is missing, or when mstrFiles is Nothing or empty.
            CreateFileNameString = String.Empty

            If mobjFormLayoutEngine Is Nothing Then
                Exit Function
            End If

            If mobjSession Is Nothing Then
                Exit Function
            End If

            If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_FILE) Is Nothing Then
                Exit Function
            End If

            If Not mstrFiles Is Nothing Then
                If mstrFiles.Count > 0 Then
                    For Each strFile As String In mstrFiles
                        If Not String.IsNullOrWhiteSpace(strFile) Then
                            strFiles = strFiles & strFile & ";"
                        ElseIf strFile.Length > 0 Then
                            strFiles = strFiles & strFile & ";"
                        End If
                    Next
                End If
            End If

            If Not String.IsNullOrWhiteSpace(strFiles) Then
                ' This removes the separator the loop appended after the last kept entry.
                strFinalChar = strFiles.Substring(strFiles.Length - 1)
                If strFinalChar.Contains(";") Then
                    If strFiles.Length > 1 Then
                        strFiles = strFiles.Substring(0, strFiles.Length - 1)
                    ElseIf strFiles.Length = 1 Then
                        strFiles = ""
                    Else
                        'It's equal to 0... don't do anything!
                    End If
                End If
            End If

            CreateFileNameString = strFiles

        Catch ex As Exception
            If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.Red, -1)
            End If
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Function

    ''' <summary> Handles the Cancel Click Event
    ''' <\summary>
    Private Sub HandleCancelClick()

        Try
            ' Setting DialogResult before Close is what the caller sees; the fields keep whatever
            ' values they had when the form opened.
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Handles the Help Click Event
    ''' <\summary>
    Private Sub HandleHelpClick()

        Try

            ' The same fixed help topic opens whichever field has focus.
            mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Fills in the variable listbox when a project is selected.
    ''' <\summary>
    Private Sub HandleJobSelected()

        ' Any runtime error jumps to ErrTrap, which logs it and ends the sub. There is no Resume,
        ' so the mapping combo keeps whatever it held before the error.
        On Error GoTo ErrTrap

        Dim intTID As Integer = Threading.Thread.CurrentThread.ManagedThreadId

        ' The method needs the layout engine, the job combo and the mapping combo; it exits
        ' silently if any of them is missing.
        If mobjFormLayoutEngine Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB) Is Nothing Then Exit Sub
        If mobjFormLayoutEngine.Control(mstrKEY_COMBO_MAPPING) Is Nothing Then Exit Sub

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceEnter(System.Reflection.MethodBase.GetCurrentMethod, , , intTID)
            End If
        End If

        'Step 1: Set up the Project trace:

        Dim strNickname As String

        ' The job combo's tags are job IDs as strings, because InitFormLayout adds them with
        ' JobID.ToString. CInt recovers the ID and Jobs.Job looks it up by its string form again:
        ' tag "42" becomes 42, then "42". A Nothing tag gives CInt 0.
        Dim intID As Integer = CInt(CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB), ccCombo).SelectedItemTag)
        Dim objJob As CJob
        objJob = mobjSession.Jobs.Job(intID.ToString())

        If Not objJob Is Nothing Then

            Dim strFOXFilepath As String
            Dim strDataFilepath As String
            Dim objProject As CProject
            Dim blnUnmarkRecords As Boolean
            Dim strDisplayName As String = String.Empty
            Dim lstBots As List(Of Integer) = Nothing

            ' The job name, both paths and the bot list are only written to the trace; OpenProject
            ' itself receives only strFOXFilepath.
            strNickname = objJob.JobName

            strFOXFilepath = objJob.FullProjectPath
            strDataFilepath = objJob.FullDatabasePath

            lstBots = objJob.BotIDs

            blnUnmarkRecords = True

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strNickname -> " & strNickname, , , , , , , , intTID)
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strFOXFilepath-> " & strFOXFilepath, , , , , , , , intTID)
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "strDataFilepath-> " & strDataFilepath, , , , , , , , intTID)
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "blnUnmarkRecords ->" & blnUnmarkRecords, , , , , , , , intTID)
                    ' If BotIDs is Nothing while tracing is on, this loop throws, and ErrTrap ends
                    ' the sub before the project is opened.
                    For intItem As Integer = 0 To lstBots.Count - 1
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "(List of Bots) Bot [" & intItem.ToString & "] ID -> " & lstBots(intItem).ToString, 1, , , , , , , intTID)
                    Next
                End If
            End If

            objProject = Nothing
            strDisplayName = String.Empty
            ' A fresh project receives the session's diagnostics, language engine, user and
            ' settings. ActionsDefs, BuildDef and RunSettings are first taken from the session and
            ' then replaced by new instances further down, so the opened project works with those
            ' new instances.
            objProject = New CProject

            With objProject
                .ActionsDefs = mobjSession.ActionDefs
                .BuildDef = mobjSession.BuildDef
                .Diag = mobjDiag
                .BotMode = False
                .LanguageEngine = mobjSession.LanguageEngine
                .RunSettings = mobjSession.RunSettings
                .CurrentUser = mobjSession.CurrentUser

                '======================================
                '  Instantiate coll OBJECTS
                '======================================

                .Variables = New CVariables
                .LookupLists = New CLookupLists
                .FileTemplates = New CFileTemplates
                .ExcelConnections = New MibeVik.CExcelConnections
                .EmulatorConnections = New FOXTechHllapi.CEmulatorConnections
                .EmulatorDefs = New FOXTechHllapi.CEmulatorDefs
                .EmulatorConnections.EmulatorDefs = .EmulatorDefs
                .FTPConnections = New FOXTechFTP.CFtpConnections
                .Credentials = New CCredentials
                .PdfConnections = New FOXTechPDF.CPdfConnections
                .Stack = New CStack
                .LiveStack = New CStack
                .RunSettings = New CRunSettings
                .LoopTrackers = New CLoopTrackers
                .TestStack = New CStack
                .Engine_Database = New CEngine_Database
                .ActionsDefs = New CActionDefs()
                .EmailAccounts = New GalvaTor.CEmailAccounts
                .SQLConnections = New LandeZa.CSQLConnections
                .SlackConnections = New FOXTechSlack.CSlackConnections
                .SpecialItems = New CSpecialItems
                .NWCConnections = New IxsaZo.CNWCConnections
                .BuildDef = New CBuildDef

                ' One CDirty instance is handed to every collection, so a change in any collection
                ' marks the same object.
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

                ' Each collection receives the project's own Publish value, read after all the
                ' collections exist.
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

                .SessionSettings = mobjSession.SessionSettings
                ' ProductName and DemoMode are set on the settings object the project received
                ' from the session.
                .SessionSettings.ProductName = "FoxHub"
                .SessionSettings.DemoMode = False

            End With

            '*************************************
            'LOAD THE PROJECT:
            '*************************************
            If Not CBool(Invoke(New Func(Of IntPtr, String, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean, Boolean)(AddressOf objProject.OpenProject), Handle, strFOXFilepath, True, False, False, True, True, False, True, False, False)) Then
                ' Invoke runs objProject.OpenProject on the thread that owns this form's handle
                ' and returns its Boolean result boxed as an Object, hence the CBool; the form's
                ' Handle is passed as the first argument. A False result is only traced, and the
                ' mapping combo is left untouched.
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Project " & strFOXFilepath & " Failed to open.", , , True, , , , , intTID)
                    End If
                End If
            Else

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn Then
                        mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Project Successfully Opened", , , , , , , , intTID)
                    End If
                End If

                '*************************************
                'FILL IN VARIABLE LIST:
                '*************************************
                mlstVariables = New List(Of CVariable)
                Dim objVari As CVariable
                Dim objVari_New As CVariable
                ' The list holds new CVariable objects filled by Copy, rather than the opened
                ' project's own instances.
                For Each objVari In objProject.Variables
                    objVari_New = New CVariable
                    objVari_New.Copy(objVari)
                    mlstVariables.Add(objVari_New)
                Next
                '****************************
                'Load items into the VariablesListbox:
                '************************************
                With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_MAPPING), ccCombo)
                    ' Clearing before refilling means that switching jobs replaces the previous
                    ' job's variables. Each item shows the variable's name and carries the
                    ' CVariable itself as its tag.
                    .Clear()
                    For Each vari As CVariable In mlstVariables
                        .AddItem(vari.Name, vari)
                    Next
                End With

            End If

        Else

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn Then
                    ' A selected ID with no matching job is only traced; the mapping combo keeps
                    ' its previous contents.
                    mobjDiag.AddTraceItem(System.Reflection.MethodBase.GetCurrentMethod, "Failed to find Job with an ID of """ & intID & """!", , , , , , , , intTID)
                End If
            End If

        End If

        Exit Sub

ErrTrap:
        If Not mobjDiag Is Nothing AndAlso mobjDiag.IsTraceOn Then
            mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.Red, -1)
        End If
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)

    End Sub

    ''' <summary> Handles the OK Click Event
    ''' <\summary>
    Private Sub HandleOKClick()
        ' The order of steps matters here: Validation first, then the selected job, the name, the
        ' notes and the date, then SaveFileTriggerInfo, and only then DialogResult.OK and Close.
        ' Any failure leaves the form open.
        Dim intCount As Integer
        Dim intKey As Integer

        Try

            ' Validation shows its own warning and moves focus itself, so a failed check simply
            ' returns here and the form stays open.
            If Validation() = False Then
                Exit Sub
            End If

            intCount = 0
            If Not mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB) Is Nothing Then
                With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB), ccCombo)
                    If Not .SelectedItemTag Is Nothing Then
                        ' The dictionary is rebuilt on each OK. With available jobs {17: "A", 42:
                        ' "B"} and a selected tag "42", the loop stops at the match and leaves {1:
                        ' "42"}.
                        mdicJobID.Clear()
                        For Each kvpJob As KeyValuePair(Of Integer, String) In mdicAvailableJobs
                            intKey = kvpJob.Key
                            If CStr(intKey) = CStr(.SelectedItemTag) Then
                                intCount = intCount + 1
                                mdicJobID.Add(intCount, CStr(kvpJob.Key))
                                Exit For
                            End If
                        Next
                    End If
                End With
            End If

            With mobjFormLayoutEngine
                If Not .Control(mstrKEY_TEXTBOX_NAME) Is Nothing Then
                    mstrTriggerName = CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox).Text.Trim
                End If

                ' Notes come from the layout engine's notes field. The create date is always
                ' mdtCurDate, which is either the value passed through CurrentDate or the time the
                ' form was constructed.
                mstrNotes = .NotesText
                mdtCreateDate = mdtCurDate

                '=================================
                ' Save File Trigger Info First
                '=================================
                SaveFileTriggerInfo()

            End With

            DialogResult = Windows.Forms.DialogResult.OK
            ' Close only runs after SaveFileTriggerInfo has filled the fields, so TriggerItem read
            ' after a DialogResult of OK reflects the controls.
            Me.Close()

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Initializes the FormLayout Control 
    ''' <\summary>
    Private Sub InitFormLayout()

        Try
            ' The title bar and every caption come from mobjSession.Lang, so a Nothing session
            ' throws on this first line and the handler logs it before any control is built.
            Text = mobjSession.Lang("FORM_FILETRIGGER_TITLEBAR")

            With mobjFormLayoutEngine
                ' The form has one section with one column, and the controls appear in the order
                ' they are added below.
                With .AddSection("SECTION1", 1)
                    With .Column(1)

                        '**************************
                        'Trigger HEADER:
                        '***************************
                        .AddHeader(mstrKEY_HEADER_TRIGGER, mobjSession.Lang("FORM_TRIGGER_TRIGGERHEADER"))

                        '=================================================================================================
                        ' NAME
                        '==================================================================================================
                        .AddLabelTextbox(mstrKEY_LABEL_NAME, mobjSession.Lang("FORM_FILETRIGGER_NAME") & ":", mstrKEY_TEXTBOX_NAME, , , , genmLayoutWidth_Textbox.Medium, , , , , 10, True)

                        Dim objComboJob As ccCombo

                        '==================================================================================================
                        ' Job ID
                        '==================================================================================================
                        objComboJob = .AddLabelCombo(mstrKEY_LABEL_JOB, mobjSession.Lang("FORM_FILETRIGGER_JOB") & ":", mstrKEY_COMBO_JOB, , genmLayoutWidth_Combo.Medium)

                        ' Sort the job list by name.
                        Dim lstJobs As New List(Of CJob)
                        ' Only jobs of type Job are listed, sorted by JobName with
                        ' String.CompareTo. Each combo item's tag is the job ID as text, which
                        ' HandleJobSelected, HandleOKClick and SaveFileTriggerInfo convert back to
                        ' a number. A repeated ID makes mdicAvailableJobs.Add throw, and the catch
                        ' then ends the build before Display.
                        For Each objJob As CJob In mobjSession.Jobs.Values
                            If objJob.JobType = genmMgrJobType.Job Then
                                lstJobs.Add(objJob)
                            End If
                        Next
                        lstJobs.Sort(Function(x, y) x.JobName.CompareTo(y.JobName))
                        For Each objJob As CJob In lstJobs
                            objComboJob.AddItem(objJob.JobName, objJob.JobID.ToString)
                            mdicAvailableJobs.Add(objJob.JobID, objJob.JobName)
                        Next
                        objComboJob = Nothing

                        '==================================================================================================
                        ' ACTIVE CHECKBOX
                        '==================================================================================================

                        .AddCheckbox(mstrKEY_CHK_ACTIVE, mobjSession.Lang("FORM_FILETRIGGER_ACTIVE"), , , , , , True)

                        '*************************
                        'Conditions HEADER:
                        '*************************
                        .AddHeader(mstrKEY_HEADER_OPTIONS, mobjSession.Lang("FORM_TRIGGER_OPTIONSHEADER"))

                        ' The file box gets a custom Browse button keyed by mstrKEY_BTN_BROWSE.
                        ' Its clicks arrive in TextboxGenericButtonClicked, which checks both this
                        ' textbox key and the button key.
                        With .AddLabelTextbox(mstrKEY_LABEL_FILE, mobjSession.Lang("FORM_FILETRIGGER_FILE") & ":", mstrKEY_TEXTBOX_FILE, , , , genmLayoutWidth_Textbox.Medium, , , , , 10, True)

                            .AddButton_Custom(mstrKEY_BTN_BROWSE, mobjSession.Lang("FORM_FILETRIGGER_BROWSE"), True)

                        End With

                        With .AddLabelTextbox(mstrKEY_LABEL_LOOKIN, mobjSession.Lang("FORM_FILETRIGGER_LOOKIN") & ":", mstrKEY_TEXTBOX_LOOKIN, , , , genmLayoutWidth_Textbox.Medium, , , , , 10, True)
                            ' Look In and Move To use the layout engine's own folder-browse
                            ' buttons, so no handler in this form deals with them.
                            .AddButton_BrowseFolders("", True)
                        End With

                        With .AddLabelTextbox(mstrKEY_LABEL_MOVETO, mobjSession.Lang("FORM_FILETRIGGER_MOVETO") & ":", mstrKEY_TEXTBOX_MOVETO, , , , genmLayoutWidth_Textbox.Medium, , , , , 10, True)
                            .AddButton_BrowseFolders("", True)
                        End With

                    End With

                End With

                '=============================================================================
                ' NOTES
                '=============================================================================
                .AddNotesField()

                '=================================
                ' BUTTONBAR OK CANCEL HELP
                '=================================
                .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo._OK_CANCEL_HELP)
                ' ProcessCmdKey hands every command key to the button bar first, so Enter acts as
                ' OK and Escape as Cancel even while focus is in a textbox.
                .BottomButtonBar.ButtonBarItem(menmButtonBarButton.BUTTON_OK).HotKeys = New KeyEventArgs(Keys.Enter)
                .BottomButtonBar.ButtonBarItem(menmButtonBarButton.BUTTON_CANCEL).HotKeys = New KeyEventArgs(Keys.Escape)

                '==================================================================================================
                ' LOAD VALUES AFTER ALL CONTROLS HAVE BEEN CREATED
                '==================================================================================================
                LoadValues()

                ' Display runs last, after LoadValues has filled the controls, so the form is
                ' shown with its values already in place.
                .Display(Me)
            End With

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Loads the Form Values
    ''' <\summary>
    Private Sub LoadValues()

        Dim strDateFormat As String

        strDateFormat = mobjSession.LanguageEngine.Culture.DateTimeFormat.ShortDatePattern

        Dim strTimeFormat As String
        strTimeFormat = mobjSession.LanguageEngine.Culture.DateTimeFormat.ShortTimePattern

        Try

            ' Without a layout engine nothing is filled. Every other control is looked up and
            ' filled only if it is present.
            If mobjFormLayoutEngine Is Nothing Then
                Exit Sub
            End If

            With mobjFormLayoutEngine

                '=========================================
                ' NAME
                '=========================================
                If .Control(mstrKEY_TEXTBOX_NAME) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                        ' In edit mode the name box shows the stored name, which Validation later
                        ' compares against when it checks for duplicates.
                        If mvenmFormMode = genmFormMode._Edit Then
                            .Text = mstrTriggerName
                        Else
                            .Text = String.Empty
                        End If
                    End With
                End If

                ' JobID
                If .Control(mstrKEY_COMBO_JOB) IsNot Nothing Then
                    With CType(.Control(mstrKEY_COMBO_JOB), ccCombo)
                        If mvenmFormMode = genmFormMode._Edit Then
                            ' Edit mode needs JobIDs, FilesToLookFor, FolderToLookIn,
                            ' FolderToMoveTo and Disabled set beforehand, by those properties or
                            ' by the TriggerItem setter. If mlstJobIDs or mstrFiles is Nothing, the
                            ' exception is caught at the end of this method and the remaining
                            ' fields stay unfilled.
                            If mlstJobIDs.Count > 0 Then
                                ' The ID is passed as text, matching the tags InitFormLayout gave
                                ' the combo items.
                                For Each kvpJob As KeyValuePair(Of Integer, String) In mlstJobIDs
                                    .SelectItemByTag(CStr(kvpJob.Key))
                                Next
                            End If
                        Else
                            ' A new trigger preselects index 0, the first job in name order.
                            .SelectItemByIndex(0, True)
                        End If
                    End With
                End If

                If .Control(mstrKEY_TEXTBOX_FILE) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_FILE), ucTextbox)
                        If mvenmFormMode = genmFormMode._Edit Then
                            Dim strFiles As String = String.Empty
                            ' Edit mode joins the entries with "; ": {"C:\a.txt", "C:\b.txt"}
                            ' becomes "C:\a.txt; C:\b.txt". CreateFileNameList trims the spaces
                            ' off again on OK.
                            For Each strFile As String In mstrFiles
                                If strFiles <> String.Empty Then
                                    strFiles = strFiles & "; "
                                End If
                                strFiles = strFiles & strFile
                            Next
                            .Text = strFiles
                        Else
                            .Text = String.Empty
                        End If
                    End With
                End If

                If .Control(mstrKEY_TEXTBOX_LOOKIN) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_LOOKIN), ucTextbox)
                        If mvenmFormMode = genmFormMode._Edit Then
                            .Text = mstrLookIn
                        Else
                            .Text = String.Empty
                        End If
                    End With
                End If

                If .Control(mstrKEY_TEXTBOX_MOVETO) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_MOVETO), ucTextbox)
                        If mvenmFormMode = genmFormMode._Edit Then
                            .Text = mstrMoveTo
                        Else
                            .Text = String.Empty
                        End If
                    End With
                End If

                ' ACTIVE  (make sure to do this AFTER the control is loaded into the controls Collection
                If .Control(mstrKEY_CHK_ACTIVE) IsNot Nothing Then
                    With CType(.Control(mstrKEY_CHK_ACTIVE), ccCheckbox)
                        If mvenmFormMode = genmFormMode._Edit Then
                            ' The checkbox shows "active", while the field stores "disabled",
                            ' hence the Not.
                            .Checked = Not mblnDisabled
                        Else
                            .Checked = True
                        End If
                    End With
                End If

                ' Notes are loaded in both modes; a new trigger shows whatever Notes held before
                ' the form opened.
                .NotesText = mstrNotes

            End With


        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Does the Form Validation
    ''' <\summary>
    Private Function Validation() As Boolean

        ' Each failing check shows a localized warning and focuses the offending control, and Exit
        ' Try skips the assignment of True, so the function returns False; an exception also
        ' returns False. Checks that pass store the trimmed name, Look In and Move To in their
        ' fields.
        Dim blnIsValidated As Boolean = False

        Try

            If mobjSession Is Nothing Or mobjFormLayoutEngine Is Nothing Then
                Exit Function
            End If

            With mobjFormLayoutEngine

                '====================================================
                ' NAME Validation
                '====================================================
                If .Control(mstrKEY_LABEL_NAME) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
                        If String.IsNullOrWhiteSpace(.Text.Trim()) Then
                            MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_NAME"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            .Focus()
                            Exit Try
                        Else
                            ' The duplicate search only runs when the trimmed text differs from
                            ' the stored name, so saving an edit under its own name passes.
                            ' Otherwise any trigger in Triggers with exactly that name blocks the
                            ' save: renaming to an existing "Inbox" is rejected.
                            If .Text.Trim() <> mstrTriggerName.ToString() Then

                                'Mantis 0005016: Duplicate trigger name validation applies to all triggers.
                                For Each trig As CTriggerItem In mobjTriggerItems.Values
                                    If trig.TriggerItemName = .Text.Trim() Then
                                        MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_NAMEDUPLICATE") & " '" & .Text.Trim() & "' " & mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_NAMEDUPLICATE_1"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                                        .Focus()
                                        Exit Try
                                    End If
                                Next
                                mstrTriggerName = .Text.Trim()
                            End If

                        End If

                    End With
                End If

                '====================================================
                ' JOB Validation
                '====================================================
                If .Control(mstrKEY_COMBO_JOB) IsNot Nothing Then
                    With CType(.Control(mstrKEY_COMBO_JOB), ccCombo)
                        ' A combo with nothing selected has a Nothing tag, and the job is then
                        ' reported as missing.
                        If .SelectedItemTag Is Nothing Then
                            MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_JOB"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_JOB), ccCombo).Focus()
                            Exit Try
                        Else
                            'Do nothing...
                        End If
                    End With
                End If

                '==========================================================================================
                ' FILES Validation
                '===========================================================================================
                If .Control(mstrKEY_TEXTBOX_FILE) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_FILE), ucTextbox)
                        If .Text.Trim() = String.Empty Then
                            MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_FILE"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            .Focus()
                            Exit Try
                        Else
                            ' This compares the box with the saved list rebuilt by
                            ' CreateFileNameString; a blank box has already been rejected above.
                            If .Text.Trim() <> CreateFileNameString() Then
                                CreateFileNameList()
                            End If
                        End If
                    End With
                End If

                '==========================================================================================
                ' LOOK IN Validation
                '===========================================================================================
                If .Control(mstrKEY_TEXTBOX_LOOKIN) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_LOOKIN), ucTextbox)
                        If String.IsNullOrWhiteSpace(.Text.Trim()) Then
                            MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_LOOKIN"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            .Focus()
                            Exit Try
                        Else
                            ' Stores the trimmed text, which the Look In and Move To comparison
                            ' below depends on.
                            If .Text.Trim() <> mstrLookIn.ToString() Then
                                mstrLookIn = .Text.Trim()
                            End If
                        End If
                    End With
                End If

                '==========================================================================================
                ' MOVE TO Validation
                '===========================================================================================
                If .Control(mstrKEY_TEXTBOX_MOVETO) IsNot Nothing Then
                    With CType(.Control(mstrKEY_TEXTBOX_MOVETO), ucTextbox)
                        If String.IsNullOrWhiteSpace(.Text.Trim()) Then
                            MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_MOVETO"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                            .Focus()
                            Exit Try
                        Else
                            If .Text.Trim() <> mstrMoveTo.ToString() Then
                                mstrMoveTo = .Text.Trim()
                            End If
                        End If
                    End With
                End If

                'Validate Move to and Look In so they are not the same.
                'This causes an infinite loop because the file is looked in the "look in" folder, and moved to the "move to folder" where it triggers the same job.
                If mstrLookIn = mstrMoveTo Then
                    ' The comparison is exact string equality on the two trimmed values: "C:\Drop"
                    ' for both folders is rejected.
                    MsgBox(mobjSession.Lang("FORM_FILETRIGGER_VALIDATION_LOOKINMOVETOMATCH"), MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
                    'Set the focus on the 2nd path
                    CType(.Control(mstrKEY_TEXTBOX_MOVETO), ucTextbox).Focus()
                    Exit Try
                End If

            End With

            blnIsValidated = True

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

        ' Any path that did not reach the end of the Try returns False here.
        Validation = blnIsValidated

    End Function

    ''' <summary> Save File Trigger Info
    ''' <\summary>
    Private Sub SaveFileTriggerInfo()

        Try

            ' Runs after Validation and reads every control once more into the fields that the
            ' TriggerItem getter uses. Look In and Move To are taken as typed here, without the
            ' trim that Validation applied.
            If mobjFormLayoutEngine Is Nothing Then
                Exit Sub
            End If

            With mobjFormLayoutEngine

                If .Control(mstrKEY_TEXTBOX_NAME) IsNot Nothing Then
                    mstrTriggerName = CType(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox).Text.Trim
                End If

                If .Control(mstrKEY_TEXTBOX_FILE) IsNot Nothing Then
                    ' mstrFiles becomes Nothing if CreateFileNameList fails or finds no entries.
                    mstrFiles = CreateFileNameList()
                End If

                If .Control(mstrKEY_TEXTBOX_LOOKIN) IsNot Nothing Then
                    mstrLookIn = CType(.Control(mstrKEY_TEXTBOX_LOOKIN), ucTextbox).Text
                End If

                If .Control(mstrKEY_TEXTBOX_MOVETO) IsNot Nothing Then
                    mstrMoveTo = CType(.Control(mstrKEY_TEXTBOX_MOVETO), ucTextbox).Text
                End If

                If .Control(mstrKEY_CHK_ACTIVE) IsNot Nothing Then
                    ' The check means active, so the stored flag is its inverse.
                    mblnDisabled = Not CType(.Control(mstrKEY_CHK_ACTIVE), ccCheckbox).Checked
                End If

                If .Control(mstrKEY_COMBO_JOB) IsNot Nothing Then
                    mlstJobIDs = New Dictionary(Of Integer, String)
                    ' The single pair is the numeric tag and the combo's displayed text: a tag
                    ' "42" showing "Nightly" gives {42: "Nightly"}. A Nothing tag would give CInt
                    ' 0, but Validation rejects that case first.
                    mlstJobIDs.Add(CInt(CType(.Control(mstrKEY_COMBO_JOB), ccCombo).SelectedItemTag), CType(.Control(mstrKEY_COMBO_JOB), ccCombo).Text)
                End If

            End With

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> Handles the Button Bar Button Click Event
    ''' <\summary><param name="venmButton"> handles Event for Cancel, Help, OK based on the venmButton value <\param> 
    ''' <param name="rectItemLoc"> location of the clicked item <\param> 
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(ByVal venmButton As CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick

        Try

            ' OK, Cancel and Help are the only buttons handled; the Enter and Escape hotkeys reach
            ' this same dispatch through the button bar.
            Select Case venmButton
                Case CFormLayoutEngine.menmButtonBarButton.BUTTON_OK
                    HandleOKClick()

                Case CFormLayoutEngine.menmButtonBarButton.BUTTON_CANCEL
                    HandleCancelClick()

                Case CFormLayoutEngine.menmButtonBarButton.BUTTON_HELP
                    HandleHelpClick()

            End Select

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> 	Sent when the selected item in the combo-box has changed and the change was initiated by the user.
    ''' <\summary> <param name="objSender"> <\param> <param name="strKey"> <\param> 
    Private Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ValleMex.ccCombo, ByVal strKey As String) Handles mobjFormLayoutEngine.ComboSelectionChanged
        Try
            ' Only the job combo reacts to a selection change; it reloads the mapping combo
            ' through HandleJobSelected.
            Select Case strKey
                Case mstrKEY_COMBO_JOB
                    HandleJobSelected()
            End Select
        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

    ''' <summary> The Generic Button inside a Textbox was clicked:
    ''' <param name="sender"> passes the sender <\param> <param name="objClickedButton"> passes the Object Clicked Button parameter value to  parameter objClickedButton <\param> 
    ''' <param name="strKey"> passes the string key value <\param> 
    ''' <\summary>
    Private Sub mobjFormLayoutEngine_TextboxGenericButtonClicked(ByRef sender As ValleMex.ucTextbox, ByRef objClickedButton As ValleMex.CTextboxButton, strKey As String) Handles mobjFormLayoutEngine.TextboxGenericButtonClicked

        Dim strDriveLetter As String = String.Empty
        Dim strDirPath As String = String.Empty
        Dim strFileName As String = String.Empty

        Try

            If strKey = mstrKEY_TEXTBOX_FILE Then

                ' Only the Browse button inside the file box is handled; buttons on the other
                ' textboxes are ignored here.
                If objClickedButton.Key = mstrKEY_BTN_BROWSE Then

                    Dim strFilePathSelected As String = String.Empty
                    If mobjFTWin32Helper.PromptForOpenFileName(Me.Handle.ToInt32, mobjSession.Lang("FORM_FILETRIGGER_SELECTFILE"), , "All Files (*.*)|*.*", strFilePathSelected) Then

                        ' When the box already has text that does not end in ";", a "; " separator
                        ' is added first: "C:\a.txt" plus a chosen file becomes "C:\a.txt; "
                        ' followed by the new path.
                        If sender.Text.Trim <> String.Empty Then
                            If Not sender.Text.Trim.EndsWith(";") Then
                                sender.Text = sender.Text & "; "
                            End If
                        End If

                        ' GetPathElements splits the chosen path through its ByRef arguments. The
                        ' directory-path and file-name pieces are appended to the box, and the
                        ' drive-letter piece is not used.
                        mobjFTWin32Helper.GetPathElements(strFilePathSelected, strDriveLetter, strDirPath, strFileName)

                        sender.Text = sender.Text & strDirPath & strFileName

                    End If

                End If

            End If

        Catch ex As Exception
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        End Try

    End Sub

End Class
