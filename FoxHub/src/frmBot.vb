' Runs a modal dialog for adding or editing one bot entry: a computer name, whether it runs under
' the active Windows session or an exact user, and, for an exact user, a username and port, plus
' free-form notes. The caller must set ControlCore or Session and the mode properties before
' showing the form. Load then builds the controls with the layout engine and fills them from the
' session's bot list or from caller-supplied values. OK validates the input, copies it back into
' the backing fields, sets DialogResult to OK and hides the form, so the caller reads the results
' through the same properties. Every routine logs errors and resumes at the next statement, except
' Validation, which returns False on any error.
Imports ValleMex
Imports ValleMex.CDropdownItem
Imports FOXControls
Imports FOXControls.CFormLayoutEngine
Imports FOXControls.CFormLayoutEngine.menmButtonBarButton
Imports FOXDiag
Imports FOXDiag.modDiag
Imports FOXEncrypt
Imports FOXEncryption
Imports FOXEnum.genmWindowsUser
Imports FOXEnum.genmFormMode
Imports FOXEnum.genmTraceLineColor
Imports FOXEnum.genmLanguage
Imports FOXEnum
Imports FOXSession
Imports DraroRa.CBot
Imports DraroRa
Imports FOXThemes
Imports FOXWin32
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Reflection

Public Class frmBot

#Region "Constants"

    ''' <summary>
    ''' Keys that name each section and control inside the layout engine; the same string creates a
    ''' control in InitFormLayout and later finds it again through Control(key), so a key must never
    ''' change on only one side.
    ''' </summary>
    Private Const mstrKEY_SECTION_MAIN As String = "SECTION1"
    Private Const mstrKEY_LABEL_BOT As String = "lblBot"
    Private Const mstrKEY_TEXTBOX_BOT As String = "txtBot"
    Private Const mstrKEY_LABEL_USERNAME As String = "lblUserName"
    Private Const mstrKEY_TEXTBOX_USERNAME As String = "txtUerName"
    Private Const mstrKEY_LABEL_WINDOWSUSER As String = "lblWindowsUser"
    Private Const mstrKEY_COMBO_WINDOWSUSER As String = "cboWindowsUser"
    Private Const mstrKEY_LABEL_PORT As String = "lblPort"
    Private Const mstrKEY_TEXTBOX_PORT As String = "cboPort"

#End Region

#Region "Private Members"

    ''' <summary>
    ''' Session that supplies the bot list, the port map and help; FindAvailableBotPort,
    ''' LoadFormValues, Validation and HandleHelpClick all use it without a Nothing check.
    ''' </summary>
    Private mobjSession As CMgrSession = Nothing
    Private mobjControlCore As IControlCore = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As CTheme = Nothing
    ''' <summary>
    ''' WithEvents so that its button bar, combo and textbox events reach the handlers at the end of
    ''' this class.
    ''' </summary>
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine
    ''' <summary>
    ''' Must be set by the caller before OK in add or edit mode, because Validation resolves every
    ''' computer name through it; if it is missing, the error handler makes Validation return False.
    ''' </summary>
    Private mobjFTWin32 As CWin32Helper = Nothing
    ''' <summary>
    ''' In edit mode, identifies which session bot is loaded and which bot is excluded from the
    ''' duplicate check; Validation rejects values below 1.
    ''' </summary>
    Private mintBotIDToEdit As Integer = 0
    Private mstrBotComputerName As String = String.Empty
    Private mstrNotes As String = String.Empty
    Private mstrUserName As String = String.Empty
    ''' <summary>
    ''' Default only; both constructors replace it with the Active setting.
    ''' </summary>
    Private mvenmWindowsUser As genmWindowsUser = genmWindowsUser.enmWU_UNKNOWN
    ''' <summary>
    ''' Shared port state: FindAvailableBotPort fills it with a free port, the port textbox handler
    ''' re-parses typed text into it, and HandleOKClick stores the final value here (0 for the
    ''' Active setting).
    ''' </summary>
    Private mintPort As Integer = Nothing
    Private mblnScanning As Boolean = Nothing
    Private mblnEditingFindForm As Boolean = Nothing
    Private mblnShowFutureFeatures As Boolean = Nothing
    ''' <summary>
    ''' Set only while HandleComboSelectionChanged runs, so that writing into the port textbox does
    ''' not feed that text back into mintPort through HandleTextPortTextChanged.
    ''' </summary>
    Private mblnComboUserChanged As Boolean = Nothing
    Private mvenmFormMode As FOXEnum.genmFormMode
    Private mlstNetworkBotNames As List(Of String)
    Private mlstNetworkBotDropdownItems As List(Of CDropdownItem)

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Sets dialog styling and defaults only; the controls are built later on Load, once
    ''' ControlCore is known.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        On Error GoTo Err_Renamed

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        mobjFormLayoutEngine = New CFormLayoutEngine
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Text = "Bot"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Size = New System.Drawing.Size(500, 250)
        ' Starting result of Cancel, so that any close other than a successful OK reports Cancel
        ' to the caller.
        DialogResult = DialogResult.Cancel
        mvenmWindowsUser = genmWindowsUser.menmWindowsUser_Active
        mstrUserName = ""
        On Error Resume Next
        Exit Sub
Err_Renamed:

        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Same setup as the parameterless constructor, but also stores the future-features flag.
    ''' </summary>
    Public Sub New(ByVal blnShowFutureFeatures As Boolean)
        MyBase.New()
        On Error GoTo Err_Renamed

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        mobjFormLayoutEngine = New CFormLayoutEngine
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Text = "Bot"
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Size = New System.Drawing.Size(500, 250)
        DialogResult = DialogResult.Cancel
        mblnShowFutureFeatures = blnShowFutureFeatures
        mvenmWindowsUser = genmWindowsUser.menmWindowsUser_Active
        mstrUserName = ""
        On Error Resume Next
        Exit Sub
Err_Renamed:

        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

#End Region

#Region "Form Events"

    ''' <summary>
    ''' Load is the first point where ControlCore is expected to be set, so the layout is built here
    ''' rather than in the constructor.
    ''' </summary>
    Private Overloads Sub frmBot_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo Err_Renamed

        ' The layout must exist before LoadFormValues, which looks up each control by key and
        ' skips any it cannot find.
        InitFormLayout()
        LoadFormValues()

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub frmBot_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error GoTo Err_Renamed

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Lets the bottom button bar claim its hotkeys (Enter for OK, Escape for Cancel, registered in
    ''' InitFormLayout) before normal key handling; a claimed key returns True and goes no further.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        On Error GoTo Err_Renamed

        ' The bar exists only after InitFormLayout runs, so keys pressed before then go straight
        ' to the base handling.
        If mobjFormLayoutEngine.BottomButtonBar Is Nothing = False Then
            If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) Then
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)

CleanReturn:
        On Error Resume Next
        Exit Function
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Function

#End Region

#Region "Public Routines"

#Region "Properties"

    Public Property BotComputerName As String
        Get
            Return mstrBotComputerName
        End Get
        Set(value As String)
            mstrBotComputerName = value
        End Set
    End Property

    Public Property BotIDToEdit As Integer
        Get
            Return mintBotIDToEdit
        End Get
        Set(value As Integer)
            mintBotIDToEdit = value
        End Set
    End Property

    ''' <summary>
    ''' Pulls theme, image list and diagnostics from the core, hands the core to the layout engine
    ''' and applies the theme; Nothing clears the reference and stops there.
    ''' </summary>
    Public WriteOnly Property ControlCore As FOXSession.IControlCore
        Set(value As FOXSession.IControlCore)
            On Error GoTo Err_Renamed

            mobjControlCore = value
            If mobjControlCore Is Nothing Then
                Exit Property
            End If

            ' These cached references feed ApplyTheme and the error tracing in the click handlers.
            With mobjControlCore
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
                mobjDiag = .Diagnostics
            End With

            With mobjFormLayoutEngine
                .ControlCore = mobjControlCore
            End With

            ApplyTheme()

            ' If the core object is also a session, it fills the session slot so callers may set
            ' just one of the two properties.
            If mobjSession Is Nothing Then
                mobjSession = TryCast(mobjControlCore, CMgrSession)
            End If

            On Error Resume Next
            Exit Property
Err_Renamed:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    Public Property EditingFindForm As Boolean
        Get
            Return mblnEditingFindForm
        End Get
        Set(value As Boolean)
            mblnEditingFindForm = value
        End Set
    End Property

    Public Property FormMode As genmFormMode
        Get
            Return mvenmFormMode
        End Get
        Set(value As genmFormMode)
            mvenmFormMode = value
        End Set
    End Property

    Public Property FTWin32Helper As CWin32Helper
        Get
            Return mobjFTWin32
        End Get
        Set(value As CWin32Helper)
            mobjFTWin32 = value
        End Set
    End Property

    Public Property Notes As String
        Get
            Return mstrNotes
        End Get
        Set(value As String)
            mstrNotes = value
        End Set
    End Property

    Public Property PortNumber As Integer
        Get
            Return mintPort
        End Get
        Set(value As Integer)
            mintPort = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the session and, if no core has been set yet, uses the session as the core so that
    ''' theming and layout still get a core.
    ''' </summary>
    Public WriteOnly Property Session As CMgrSession
        Set(value As CMgrSession)
            On Error GoTo Err_Renamed

            mobjSession = value
            ' Setting ControlCore here may in turn check mobjSession, which is already assigned,
            ' so the two setters do not call each other again.
            If mobjControlCore Is Nothing Then
                ControlCore = mobjSession
            End If

            On Error Resume Next
            Exit Property
Err_Renamed:
            Dim intErrNum As Integer = Err.Number
            Dim strErrDesc As String = Err.Description

            MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Same backing field as Username; both names read and write one value.
    ''' </summary>
    Public Property WindowsUsername As String
        Get
            Return mstrUserName
        End Get
        Set(value As String)
            mstrUserName = value
        End Set
    End Property

    Public Property Username As String
        Get
            Return mstrUserName
        End Get
        Set(value As String)
            mstrUserName = value
        End Set
    End Property

    Public Property WindowsUser As genmWindowsUser
        Get
            Return mvenmWindowsUser
        End Get
        Set(value As genmWindowsUser)
            mvenmWindowsUser = value
        End Set
    End Property
#End Region

#End Region

#Region "Private Routines"

    ''' <summary>
    ''' Only the form background colour comes from the theme; a missing theme leaves the designer
    ''' colours.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo Err_Renamed

        If mobjTheme Is Nothing Then
            Exit Sub
        End If
        With mobjTheme
            BackColor = .FormBackcolor
        End With

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Picks the first port from 12655 upward that no value in the session's port map uses,
    ''' searching candidates below 12754; if none is free it stores 0.
    ''' </summary>
    Private Sub FindAvailableBotPort()
        ' Starting candidate; it is also the result when the port map is empty.
        Dim intPort As Integer = 12655
        On Error GoTo Err_Renamed

        ' With an empty map there is nothing to compare, so the else branch takes the starting
        ' port directly.
        If mobjSession.Bots.Ports.Count > 0 Then
            Dim blnFoundPort As Boolean = False
            Dim blnInUse As Boolean = False
            ' Each pass checks one candidate against every used port. On a hit it moves to the
            ' next candidate and rescans the whole map. Example: used values {12655, 12656} give
            ' 12655 hit, 12656 hit, 12657 clear, so the result is 12657.
            While (blnFoundPort = False) AndAlso (intPort < 12754)
                ' Only the inner dictionary values are compared as ports; the outer string keys
                ' and inner integer keys are ignored.
                For Each kvp As KeyValuePair(Of String, Dictionary(Of Integer, Integer)) In mobjSession.Bots.Ports
                    For Each kvp2 As KeyValuePair(Of Integer, Integer) In kvp.Value
                        If kvp2.Value = intPort Then
                            blnInUse = True
                            intPort = intPort + 1
                            Exit For
                        End If
                    Next
                    If blnInUse Then
                        Exit For
                    End If
                Next
                ' A pass with no hit ends the search; otherwise the flag is reset so the next
                ' candidate starts clean.
                If blnInUse = False Then
                    blnFoundPort = True
                Else
                    blnInUse = False
                End If
            End While
            ' The loop can also end because the candidate reached 12754, in which case no free
            ' port was found and 0 is stored.
            If blnFoundPort Then
                mintPort = intPort
            Else
                mintPort = 0
            End If
        Else
            mintPort = intPort
        End If

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Cancel keeps the fields as they were and only hides the form, so the caller can still read
    ''' the unchanged properties.
    ''' </summary>
    Private Sub HandleCancelClick()
        On Error GoTo Err_Renamed

        DialogResult = DialogResult.Cancel
        Hide()

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag Is Nothing = False) AndAlso (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.menmTraceLineColor_Red, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows or hides the username and port rows to match the chosen Windows-user mode and resizes
    ''' the dialog to fit; nothing happens unless the combo has a tagged selection and the username
    ''' control exists.
    ''' </summary>
    Private Sub HandleComboSelectionChanged()
        On Error GoTo Err_Renamed

        'CHANGED: 02/23/2016 - Adjusted to prevent missing value on validation when windows user has changed
        mblnComboUserChanged = True

        ' The selected item's tag carries the mode value added in InitFormLayout; without a tag
        ' the layout stays as it is.
        If (mobjFormLayoutEngine Is Nothing = False) AndAlso (mobjFormLayoutEngine.Control(mstrKEY_COMBO_WINDOWSUSER) Is Nothing = False) AndAlso (CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectedItemTag Is Nothing = False) Then
            If (mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_USERNAME) Is Nothing = False) Then
                With mobjFormLayoutEngine
                    ' Only the two modes added to the combo are handled; any other tag changes
                    ' nothing.
                    Select Case DirectCast(CType(.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectedItemTag, genmWindowsUser)
                        Case genmWindowsUser.menmWindowsUser_Active
                            .SetCellVisibility(mstrKEY_TEXTBOX_USERNAME, False)
                            .SetCellVisibility(mstrKEY_TEXTBOX_PORT, False)
                            ' Height 210 fits the form without the username and port rows, and 280
                            ' in the Exact branch fits it with them.
                            Size = New System.Drawing.Size(500, 210)
                        Case genmWindowsUser.menmWindowsUser_Exact
                            .SetCellVisibility(mstrKEY_TEXTBOX_USERNAME, True)
                            .SetCellVisibility(mstrKEY_TEXTBOX_PORT, True)

                            ' Shows the current port (the free port found on load, or the caller's
                            ' port) when switching to Exact; the guard flag stops this write from
                            ' being parsed back.
                            CType(.Control(mstrKEY_TEXTBOX_PORT), ValleMex.ucTextbox).Text = mintPort.ToString
                            Size = New System.Drawing.Size(500, 280)
                    End Select
                End With
            End If
        End If

        On Error Resume Next
        ' Placed after Resume Next so the guard is cleared even when a step above fails.
        mblnComboUserChanged = False

        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag Is Nothing = False) AndAlso (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.menmTraceLineColor_Red, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Keeps mintPort in step with what the user types in the port textbox, except while the combo
    ''' handler is writing to it.
    ''' </summary>
    Private Sub HandleTextPortTextChanged()
        On Error GoTo Err_Renamed

        ' Text written by HandleComboSelectionChanged is already mintPort's value, so parsing it
        ' again is skipped.
        If mblnComboUserChanged Then
            Exit Sub
        End If

        Dim strBotUsername As String = String.Empty

        If (mobjFormLayoutEngine Is Nothing = False) Then
            With mobjFormLayoutEngine
                If (.Control(mstrKEY_TEXTBOX_PORT) Is Nothing = False) Then
                    With CType(.Control(mstrKEY_TEXTBOX_PORT), ValleMex.ucTextbox)
                        ' TryParse writes straight into mintPort; text that does not parse leaves
                        ' it at 0 until valid digits are typed.
                        [Integer].TryParse(.Text, mintPort)
                    End With
                End If
            End With
        End If

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag Is Nothing = False) AndAlso (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.menmTraceLineColor_Red, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Opens a fixed help topic path through the session.
    ''' </summary>
    Private Sub HandleHelpClick()
        On Error GoTo Err_Renamed

        mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Validates unless the form was opened as a find form, then copies the control values into the
    ''' backing fields, sets DialogResult to OK and hides; on failed validation the form stays open
    ''' with no fields changed.
    ''' </summary>
    Private Sub HandleOKClick()
        Dim objEncryption As FOXEncrypt.CEncryption = New FOXEncrypt.CEncryption
        On Error GoTo Err_Renamed

        ' Find-form edits skip validation entirely, so none of the duplicate, range or empty
        ' checks apply to them.
        If Not mblnEditingFindForm Then
            If Validation() = False Then
                GoTo CleanReturn
            End If
        End If

        With mobjFormLayoutEngine

            If (.Control(mstrKEY_TEXTBOX_BOT) Is Nothing = False) Then
                ' The name is stored trimmed; case is kept as typed even though the duplicate
                ' checks compare in upper case.
                mstrBotComputerName = (CType(.Control(mstrKEY_TEXTBOX_BOT), ValleMex.ucTextbox).Text.Trim)
            End If
            If (.Control(mstrKEY_COMBO_WINDOWSUSER) Is Nothing = False) AndAlso (CType(.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectedItemTag Is Nothing = False) Then
                If (.Control(mstrKEY_TEXTBOX_USERNAME) Is Nothing = False) Then
                    ' If the combo has no tagged selection or the username control is missing, the
                    ' Windows user, username and port keep their previous values.
                    Select Case DirectCast(CType(.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectedItemTag, genmWindowsUser)
                        Case genmWindowsUser.menmWindowsUser_Active
                            mvenmWindowsUser = genmWindowsUser.menmWindowsUser_Active
                            mstrUserName = ""
                            ' The Active setting discards any username and port entered earlier,
                            ' so the caller sees an empty name and port 0.
                            mintPort = 0
                        Case genmWindowsUser.menmWindowsUser_Exact
                            mvenmWindowsUser = genmWindowsUser.menmWindowsUser_Exact
                            If (.Control(mstrKEY_TEXTBOX_USERNAME) Is Nothing = False) Then
                                mstrUserName = CType(.Control(mstrKEY_TEXTBOX_USERNAME), ValleMex.ucTextbox).Text.Trim
                            End If
                            If (.Control(mstrKEY_TEXTBOX_PORT) Is Nothing = False) Then
                                ' In the normal path, Validation has already confirmed this text
                                ' parses and lies in 1024 to 49151.
                                mintPort = CInt((CType(.Control(mstrKEY_TEXTBOX_PORT), ValleMex.ucTextbox).Text.Trim))
                            End If
                    End Select
                End If
            End If

            ' Notes come from the layout engine's notes field in every mode, not from a keyed
            ' control.
            mstrNotes = .NotesText
        End With

        ' Set before Hide so the caller sees OK once the modal call returns.
        DialogResult = DialogResult.OK

        Hide()

CleanReturn:
        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag Is Nothing = False) AndAlso (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.menmTraceLineColor_Red, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds the one-section, one-column layout, the notes field and the OK/Cancel/Help bar, then
    ''' renders it into this form; without both the engine and a core it builds nothing, and every
    ''' later control lookup then finds nothing.
    ''' </summary>
    Private Sub InitFormLayout()
        On Error GoTo Err_Renamed

        ' ControlCore supplies the label text, so it must be set before the form loads.
        If (mobjFormLayoutEngine Is Nothing) OrElse (mobjControlCore Is Nothing) Then
            Exit Sub
        End If

        Dim objCombo As ValleMex.ccCombo
        Dim objTextbox As ValleMex.ucTextbox

        With mobjFormLayoutEngine
            'Add a section to the form:
            With .AddSection(mstrKEY_SECTION_MAIN, 1)
                'Add a column to the section:
                With .Column(1)

                    'Add a Bot Computer Label abd Textbox to the column
                    .AddLabelTextbox(mstrKEY_LABEL_BOT, (mobjControlCore.Lang("BOTFORM_BOT", genmLanguage.menmLanguage_English) & ":"), mstrKEY_TEXTBOX_BOT, "", False, False, CLayoutControl.genmLayoutWidth_Textbox.menmLayoutWidth_Textbox_Full, 0, 1, 1, False, 10, True, False)


                    'Add a windows user label and combo to the column
                    objCombo = .AddLabelCombo(mstrKEY_LABEL_WINDOWSUSER, (mobjControlCore.Lang("BOTFORM_WINDOWSUSER", genmLanguage.menmLanguage_English) & ":"), mstrKEY_COMBO_WINDOWSUSER, False, CLayoutControl.genmLayoutWidth_Combo.menmLayoutWidth_Combo_Full, 0, 1, 1, False, False)

                    ' The combo tags are the genmWindowsUser values that
                    ' HandleComboSelectionChanged, HandleOKClick and Validation cast back from
                    ' SelectedItemTag; Active is added first and with its flags set to True, while
                    ' Exact's are False.
                    objCombo.AddItem(mobjControlCore.Lang("BOTFORM_WINDOWSUSER_ACTIVE", genmLanguage.menmLanguage_English), genmWindowsUser.menmWindowsUser_Active, True, True, "")
                    objCombo.AddItem(mobjControlCore.Lang("BOTFORM_WINDOWSUSER_EXACT", genmLanguage.menmLanguage_English), genmWindowsUser.menmWindowsUser_Exact, False, False, "")
                    objCombo = Nothing


                    'Add a Bot Username Label abd Textbox to the column
                    .AddLabelTextbox(mstrKEY_LABEL_USERNAME, (mobjControlCore.Lang("BOTFORM_USERNAME", genmLanguage.menmLanguage_English) & ":"), mstrKEY_TEXTBOX_USERNAME, "", False, False, CLayoutControl.genmLayoutWidth_Textbox.menmLayoutWidth_Textbox_Full, 0, 1, 1, False, 10, True, False)

                    ' Username and port rows start hidden, matching the Active layout;
                    ' HandleComboSelectionChanged shows them for Exact.
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_USERNAME, False)

                    objTextbox = .AddLabelTextbox(mstrKEY_LABEL_PORT, "Port: ", mstrKEY_TEXTBOX_PORT, "", False, False, CLayoutControl.genmLayoutWidth_Textbox.menmLayoutWidth_Textbox_Full, 0, 1, 1, False, 10, True, False)

                    ' The spinner allows 1 to 1000000000, wider than the 1024 to 49151 range that
                    ' Validation accepts, so out-of-range values are only caught on OK.
                    objTextbox.AddSpinButtons(1, 1000000000, 1, False, True, True)
                    objTextbox = Nothing

                    ' Called on the engine directly because the enclosing With block refers to the
                    ' column, not the engine.
                    mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_PORT, False)
                End With

            End With

            ' The notes field is not keyed; HandleOKClick and LoadFormValues use NotesText
            ' instead.
            .AddNotesField(True)
            .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.genmButtonBarButtonCombo_OKCancelHelp, True)

            'Add the hotkeys for the buttons
            .BottomButtonBar.ButtonBarItem(genmButtonBarButton_OK).HotKeys = New KeyEventArgs(Keys.Enter)
            ' These hotkeys are what ProcessCmdKey passes to the button bar.
            .BottomButtonBar.ButtonBarItem(genmButtonBarButton_Cancel).HotKeys = New KeyEventArgs(Keys.Escape)

            ' Display places the built layout onto this form; every keyed lookup depends on this
            ' step having run.
            .Display(Me)
        End With

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If (mobjDiag Is Nothing = False) AndAlso (mobjDiag.IsTraceOn) Then
            mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc, 0, genmTraceLineColor.menmTraceLineColor_Red, -1)
        End If
        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Finds a free port, then in edit mode fills the controls either from the session bot whose ID
    ''' matches BotIDToEdit or, for a find form, from a temporary bot built from the caller's
    ''' properties; add mode leaves the controls empty.
    ''' </summary>
    Private Sub LoadFormValues()
        On Error GoTo Err_Renamed
        Dim objfind As CBot = Nothing
        ' Saved before FindAvailableBotPort overwrites mintPort, so a find-form edit can restore
        ' the port the caller supplied.
        Dim intCallerPort As Integer = mintPort
        ' Runs in every mode, so add mode starts with a free port ready for when the user switches
        ' to Exact.
        FindAvailableBotPort()

        ' Only edit mode loads existing values; add mode keeps the blank controls and the default
        ' combo item.
        If mvenmFormMode = menmFormMode_Text_Edit Then

            If Not mblnEditingFindForm Then
                ' The loop does not stop at the first match, so if IDs repeat, the last matching
                ' bot wins; with no match, objfind stays Nothing and the controls stay blank.
                For Each botItem As CBot In mobjSession.Bots.Values
                    If botItem.BotID = mintBotIDToEdit Then
                        objfind = botItem
                    End If
                Next
            Else
                ' This temporary bot exists only to carry the caller's values into the same
                ' filling code as the session path, and it is disposed at CleanReturn.
                objfind = New CBot
                objfind.BotComputerName = mstrBotComputerName
                objfind.Notes = mstrNotes
                objfind.FoxtrotUsername = mstrUserName
                objfind.WindowsUser = mvenmWindowsUser
                ' Restores the caller's port that FindAvailableBotPort replaced.
                mintPort = intCallerPort
            End If
            ' An unmatched ID leaves the form blank; Validation still rejects an ID below 1 on OK.
            If objfind Is Nothing Then
                GoTo CleanReturn
            End If
            With mobjFormLayoutEngine

                If (.Control(mstrKEY_TEXTBOX_BOT) Is Nothing = False) Then
                    CType(.Control(mstrKEY_TEXTBOX_BOT), ValleMex.ucTextbox).Text = objfind.BotComputerName
                    ' For an Exact bot the computer name is locked against editing.
                    If objfind.WindowsUser = menmWindowsUser_Exact Then
                        CType(.Control(mstrKEY_TEXTBOX_BOT), ValleMex.ucTextbox).Locked = True
                    End If
                End If

                If (.Control(mstrKEY_TEXTBOX_USERNAME) Is Nothing = False) Then
                    CType(.Control(mstrKEY_TEXTBOX_USERNAME), ValleMex.ucTextbox).Text = objfind.WindowsUsername
                End If

                If (.Control(mstrKEY_COMBO_WINDOWSUSER) Is Nothing = False) Then
                    ' The combo is selected before the port text is written, so the port write
                    ' below is the last one whatever the selection handling does to that textbox.
                    CType(.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectItemByTag(objfind.WindowsUser, True)
                End If

                If (mvenmFormMode = menmFormMode_Text_Edit) Then

                    If (.Control(mstrKEY_TEXTBOX_PORT) Is Nothing = False) Then
                        ' A find form shows the caller's port; a session bot shows its own stored
                        ' port.
                        CType(.Control(mstrKEY_TEXTBOX_PORT), ValleMex.ucTextbox).Text = If(mblnEditingFindForm, mintPort, objfind.PortNumber).ToString
                    End If
                End If

                ' Notes are loaded in both edit paths from the bot object, whether stored or
                ' temporary.
                .NotesText = objfind.Notes
            End With
        End If
CleanReturn:
        On Error Resume Next
        ' Only the temporary bot is disposed; in the normal path objfind refers to a bot still
        ' held by the session's list.
        If mblnEditingFindForm AndAlso Not objfind Is Nothing Then
            objfind.Dispose()
            objfind = Nothing
        End If

        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Checks that the bot ID is usable in edit mode, that a name is present and, for Exact, that
    ''' the username and port are valid, then rejects a name that resolves to the same host as
    ''' another bot in the same mode. It shows one warning and returns False at the first failure.
    ''' </summary>
    Private Function Validation() As Boolean
        Dim blnValidation As Boolean = False
        Dim strBotComputerName As String = String.Empty
        Dim enmBotUserType As genmWindowsUser = genmWindowsUser.enmWU_UNKNOWN
        Dim strBotUsername As String = String.Empty
        Dim strPort As String = String.Empty
        Dim intPort As Integer = 0
        On Error GoTo Err_Renamed
        'Find Computer Name
        If mvenmFormMode = menmFormMode_Text_Edit Then
            ' An edit needs a real ID, because the duplicate check below uses it to skip the bot
            ' being edited.
            If mintBotIDToEdit < 1 Then
                MsgBox("Unable to edit the Bot because the Bot ID is invalid: " & mintBotIDToEdit, MsgBoxStyle.Exclamation, "Warning")
                GoTo Cleanreturn
            End If
        End If

        With mobjFormLayoutEngine
            With CType(.Control(mstrKEY_TEXTBOX_BOT), ValleMex.ucTextbox)
                ' A name made only of spaces counts as empty; focus moves to the box before the
                ' message is shown.
                If String.IsNullOrEmpty(.Text.Trim) Then
                    .Focus()
                    MsgBox("Please enter a Bot computer name.", MsgBoxStyle.Exclamation, "Warning")
                    GoTo Cleanreturn
                End If
            End With
            'Find the user type of WindowsUser
            If (.Control(mstrKEY_COMBO_WINDOWSUSER) Is Nothing = False) AndAlso (CType(.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectedItemTag Is Nothing = False) Then
                If (.Control(mstrKEY_TEXTBOX_USERNAME) Is Nothing = False) Then
                    ' If the combo has no tagged selection, enmBotUserType stays unknown, no
                    ' duplicate rule below can match, and the name check alone decides.
                    Select Case DirectCast(CType(.Control(mstrKEY_COMBO_WINDOWSUSER), ValleMex.ccCombo).SelectedItemTag, genmWindowsUser)
                        Case genmWindowsUser.menmWindowsUser_Active
                            enmBotUserType = genmWindowsUser.menmWindowsUser_Active
                        Case genmWindowsUser.menmWindowsUser_Exact
                            'Validate Bot username and Port number
                            If (.Control(mstrKEY_TEXTBOX_USERNAME) Is Nothing = False) Then
                                With CType(.Control(mstrKEY_TEXTBOX_USERNAME), ValleMex.ucTextbox)
                                    ' Both Exact fields must hold something other than whitespace
                                    ' before the port's type and range are checked.
                                    If String.IsNullOrWhiteSpace(.Text.Trim) Then
                                        .Focus()
                                        MsgBox("Windows User Exact has been selected, please enter a Bot Username.", MsgBoxStyle.Exclamation, "Warning")
                                        GoTo Cleanreturn
                                    Else
                                        strBotUsername = .Text.Trim
                                    End If
                                End With
                            End If
                            If (.Control(mstrKEY_TEXTBOX_PORT) Is Nothing = False) Then
                                With CType(.Control(mstrKEY_TEXTBOX_PORT), ValleMex.ucTextbox)
                                    If String.IsNullOrWhiteSpace(.Text.Trim) Then
                                        .Focus()
                                        MsgBox("Windows User Exact has been selected, please enter a Bot Port number.", MsgBoxStyle.Exclamation, "Warning")
                                        GoTo Cleanreturn
                                    Else
                                        strPort = .Text.Trim
                                    End If
                                End With
                                ' Example: "abc" fails here, "80" parses but fails the range check
                                ' below, and "5000" passes both.
                                If Int32.TryParse(strPort, intPort) = False Then
                                    MsgBox("The port number is an invalid type, please enter a valid integer Port number.", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo CleanReturn
                                End If
                                ' Accepted ports are 1024 through 49151 inclusive.
                                If intPort > 49151 OrElse intPort < 1024 Then
                                    MsgBox("The port number is not in a valid range, please enter a Port number greater than 1023 or Less than 49152.", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo CleanReturn
                                End If
                            End If
                            enmBotUserType = genmWindowsUser.menmWindowsUser_Exact
                    End Select
                End If
            End If

            ' In add mode, any existing bot whose name resolves to the same host is a duplicate
            ' when both use Active, or both use Exact with the same username ignoring case and
            ' outer spaces.
            If (mvenmFormMode = menmFormMode_Text_Add) Then

                'Validate Bot computer name
                With CType(.Control(mstrKEY_TEXTBOX_BOT), ValleMex.ucTextbox)
                    ' The typed name is upper-cased and resolved, so an address and a name for the
                    ' same host compare as equal.
                    strBotComputerName = mobjFTWin32.GetHostNameFromIPAddress(.Text.Trim.ToUpper)
                    ' Each stored bot's name is resolved again on every pass, so the cost grows
                    ' with the number of bots.
                    For Each itemBot As CBot In mobjSession.Bots.Values
                        ' The Exact user-name test here compares against the text in the
                        ' username box.
                        If (mobjFTWin32.GetHostNameFromIPAddress(itemBot.BotComputerName.Trim.ToUpper) = strBotComputerName AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Active AndAlso enmBotUserType = genmWindowsUser.menmWindowsUser_Active) OrElse (mobjFTWin32.GetHostNameFromIPAddress(itemBot.BotComputerName.Trim.ToUpper) = strBotComputerName AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Exact AndAlso enmBotUserType = genmWindowsUser.menmWindowsUser_Exact AndAlso [String].CompareOrdinal(itemBot.WindowsUsername.ToLower.Trim, strBotUsername.ToLower.Trim) = 0) Then
                            ' The message depends on how the match was found: the same spelling as
                            ' stored, or a different spelling that resolves to the same host, in
                            ' which case the stored spelling is shown.
                            If (itemBot.BotComputerName.Trim.ToUpper = .Text.Trim.ToUpper) Then
                                If enmBotUserType = genmWindowsUser.menmWindowsUser_Active AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Active Then
                                    .Focus()
                                    MsgBox("Bot """ & .Text.Trim & """ is already added to start under the 'Active' session.", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo Cleanreturn
                                ElseIf enmBotUserType = genmWindowsUser.menmWindowsUser_Exact AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Exact Then
                                    .Focus()
                                    MsgBox("Bot """ & .Text.Trim & """ is already added to start under an 'Exact' session for the user name " & strBotUsername & ".", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo Cleanreturn
                                End If
                            Else
                                If enmBotUserType = genmWindowsUser.menmWindowsUser_Active AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Active Then
                                    .Focus()
                                    MsgBox("Bot """ & .Text.Trim & """ is already added as " & itemBot.BotComputerName.Trim.ToUpper & " to start under the 'Active' session.", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo Cleanreturn
                                ElseIf enmBotUserType = genmWindowsUser.menmWindowsUser_Exact AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Exact Then
                                    .Focus()
                                    MsgBox("Bot """ & .Text.Trim & """ is already added as " & itemBot.BotComputerName.Trim.ToUpper & " to start under an 'Exact' session for the user name " & strBotUsername & ".", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo Cleanreturn
                                End If
                            End If
                        End If
                    Next
                End With
            End If

            ' Edit mode applies the same duplicate rules as add mode but skips the bot with the ID
            ' being edited, so saving a bot unchanged does not match itself.
            If mvenmFormMode = menmFormMode_Text_Edit Then

                'Validate Bot computer name
                With CType(.Control(mstrKEY_TEXTBOX_BOT), ValleMex.ucTextbox)
                    ' Resolved the same way as in add mode, so both modes treat host spellings
                    ' alike.
                    strBotComputerName = mobjFTWin32.GetHostNameFromIPAddress(.Text.Trim.ToUpper)
                    For Each itemBot As CBot In mobjSession.Bots.Values
                        ' Only other bots on the same host take part; the mode and username tests
                        ' follow inside.
                        If mobjFTWin32.GetHostNameFromIPAddress(itemBot.BotComputerName.Trim.ToUpper) = strBotComputerName AndAlso itemBot.BotID <> mintBotIDToEdit Then
                            If itemBot.BotComputerName.Trim.ToUpper = .Text.Trim.ToUpper Then
                                If enmBotUserType = genmWindowsUser.menmWindowsUser_Active AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Active Then
                                    .Focus()
                                    MsgBox("Bot """ & .Text.Trim & """ is already added to start under the 'Active' session.", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo Cleanreturn
                                ElseIf enmBotUserType = genmWindowsUser.menmWindowsUser_Exact AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Exact Then
                                    ' Exact entries clash only when the usernames match ignoring
                                    ' case and outer spaces; other users on the same host are
                                    ' allowed.
                                    If [String].CompareOrdinal(itemBot.WindowsUsername.ToLower.Trim, strBotUsername.ToLower.Trim) = 0 Then
                                        .Focus()
                                        MsgBox("Bot """ & .Text.Trim & """ is already added to start under an 'Exact' session for the user name " & strBotUsername & ".", MsgBoxStyle.Exclamation, "Warning")
                                        GoTo Cleanreturn
                                    End If
                                End If
                            Else
                                If enmBotUserType = genmWindowsUser.menmWindowsUser_Active AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Active Then
                                    .Focus()
                                    MsgBox("Bot """ & .Text.Trim & """ is already added as " & itemBot.BotComputerName.Trim.ToUpper & " to start under the 'Active' session.", MsgBoxStyle.Exclamation, "Warning")
                                    GoTo Cleanreturn
                                ElseIf enmBotUserType = genmWindowsUser.menmWindowsUser_Exact AndAlso itemBot.WindowsUser = genmWindowsUser.menmWindowsUser_Exact Then
                                    If [String].CompareOrdinal(itemBot.WindowsUsername.ToLower.Trim, strBotUsername.ToLower.Trim) = 0 Then
                                        .Focus()
                                        MsgBox("Bot """ & .Text.Trim & """ is already added as " & itemBot.BotComputerName.Trim.ToUpper & " to start under an 'Exact' session for the user name " & strBotUsername & ".", MsgBoxStyle.Exclamation, "Warning")
                                        GoTo Cleanreturn
                                    End If
                                End If
                            End If
                        End If
                    Next
                End With
            End If
        End With

        ' Reached only when no check above jumped to Cleanreturn.
        blnValidation = True

Cleanreturn:
        On Error Resume Next
        Validation = blnValidation
        Exit Function
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod(), intErrNum, strErrDesc)
        ' Unlike the other routines, an error leaves rather than resumes, so any failure here,
        ' such as a missing Win32 helper or session, makes the check return False and OK leaves
        ' the form open.
        Resume Cleanreturn
    End Function

#End Region

#Region "FormLayput Events"
    ''' <summary>
    ''' Routes each bottom-bar button to its handler; Enter and Escape hotkeys arrive here too
    ''' through the button bar.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(ByVal venmButton As CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As System.Drawing.Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
        On Error GoTo Err_Renamed

        'Handle the click:
        Select Case venmButton
            Case genmButtonBarButton_OK
                HandleOKClick()

            Case genmButtonBarButton_Cancel
                HandleCancelClick()

            Case genmButtonBarButton_Help
                HandleHelpClick()

            ' The bar is built with OK, Cancel and Help only, so any other value is logged with
            ' its number.
            Case Else
                MyPrintMsg(MethodBase.GetCurrentMethod, "TODO: -> (venmButton=" & CInt(venmButton) & ")")
        End Select

        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' The form has a single combo, so every selection change goes to the Windows-user handling
    ''' without checking the key.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ValleMex.ccCombo, ByVal strKey As String) Handles mobjFormLayoutEngine.ComboSelectionChanged
        On Error GoTo Err_Renamed

        HandleComboSelectionChanged()
        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub

    Private Sub mobjFormLayoutEngine_TextboxTextChanged(ByRef objSender As ValleMex.ucTextbox, ByVal e As System.EventArgs, ByVal strKey As String) Handles mobjFormLayoutEngine.TextboxTextChanged
        On Error GoTo Err_Renamed

        ' Only the port textbox is tracked; the key match is exact and case-sensitive.
        If String.CompareOrdinal(strKey, mstrKEY_TEXTBOX_PORT) = 0 Then
            HandleTextPortTextChanged()
        End If
        On Error Resume Next
        Exit Sub
Err_Renamed:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        MyPrintErr(MethodBase.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub
#End Region


End Class
