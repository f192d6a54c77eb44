' A modal dialog that lets the user pick one bot to add to a queue item, offering only bots from
' the item's Bots collection whose ID is not already in its BotIDs list. The caller assigns
' ControlCore or Session, then QueueItem, before showing the form, because Load builds the combo
' and button bar from both. Button clicks arrive through the layout engine's ButtonBarButtonClick
' event and are routed to the OK, Cancel and Help handlers. OK succeeds only when Validation
' stores the chosen ID in BotSelectedId; it then sets DialogResult to OK and hides the form. Every
' routine sends errors to a CollectError label, which logs them and resumes at the next statement.
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXSession
Imports ValleMex

Public Class frmAddBot

    'Reference to CMgrSession object
    Private mobjSession As CMgrSession = Nothing
    'Reference to core control object and local shortcut to objects.
    Private mobjControlCore As IControlCore = Nothing
    ''' <summary>
    ''' Stays Nothing until ControlCore is assigned, so each error handler checks it before tracing.
    ''' </summary>
    Private mobjDiag As FOXDiag.CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As FOXThemes.CTheme = Nothing

    ''' <summary>
    ''' Must be set before Load, because InitFormLayout reads its Bots and BotIDs without a null
    ''' check.
    ''' </summary>
    Private mobjQueueItem As DraroRa.CQueueItem

    'Form Layout engine object
    Private WithEvents mobjFormLayoutEngine As FOXControls.CFormLayoutEngine
    'Form layout engine movement controls and their keys
    Const mstrKEY_HEADER_GENERAL As String = "hdrGeneral"
    ''' <summary>
    ''' The label and combo keys are passed to the layout engine, and the combo key is used again in
    ''' Validation to find the combo.
    ''' </summary>
    Const mstrKEY_LBL_ADDBOT As String = "lblAddBot"
    Const mstrKEY_CBO_ADDBOT As String = "cboAddBot"

    ''' <summary>
    ''' Stays 0 unless Validation succeeds, so a cancelled dialog leaves this value unchanged.
    ''' </summary>
    Private mintBotSelectedID As Integer = 0

#Region "CONSTRUCTOR"
    Public Sub New()
        MyBase.New()

        On Error GoTo CollectError

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' The engine is created here so that the ControlCore setter, which runs after
        ' construction, can attach the core to it.
        mobjFormLayoutEngine = New FOXControls.CFormLayoutEngine

        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' The core cannot be assigned before the constructor finishes, so this test is false here
        ' and the title is set again in Load.
        If (Not mobjControlCore Is Nothing) Then Me.Text = mobjControlCore.Lang("FORM_ADDBOT_ADDBOT")
        Me.ShowInTaskbar = False
        Me.StartPosition = Windows.Forms.FormStartPosition.CenterParent

        Me.Size = New Size(500, 210)

        'Set dialog results now to allow other interactions to work
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        On Error Resume Next
        Exit Sub
' Each error is traced when diagnostics tracing is on, then printed, and Resume Next continues
' after the failing statement instead of leaving the routine.
CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

#Region "PROPERTIES"
    Public Property BotSelectedId() As Integer
        Get
            Return mintBotSelectedID
        End Get
        Set(value As Integer)
            mintBotSelectedID = value
        End Set
    End Property

#End Region

#Region "ControlCore Property - Write Only"
    Public WriteOnly Property ControlCore() As IControlCore
        Set(ByVal vobjValue As IControlCore)
            On Error GoTo CollectError

            mobjControlCore = vobjValue

            ' A Nothing core leaves the theme, image list and diagnostics shortcuts holding
            ' whatever values they had before.
            If (mobjControlCore Is Nothing) Then Exit Property

            'Move any needed values into local shortcut variables - Necessary for main image list
            With mobjControlCore
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList

                'Grab local diag shortcut variable.  
                mobjDiag = .Diagnostics
            End With

            'Attach core control object to layout engine
            With mobjFormLayoutEngine
                ' The engine needs the core before InitFormLayout runs.
                .ControlCore = mobjControlCore
            End With

            'Apply the Theme to the form.
            Call ApplyTheme()

            'Get control core object reference for program flow
            If (mobjSession Is Nothing) Then mobjSession = TryCast(mobjControlCore, CMgrSession)

            On Error Resume Next
            Exit Property

CollectError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

            Resume Next
        End Set
    End Property

#End Region

#Region "QueueItem Property - Read/Write"
    Public Property QueueItem() As DraroRa.CQueueItem
        Get
            Return mobjQueueItem
        End Get
        Set(value As DraroRa.CQueueItem)
            mobjQueueItem = value
        End Set
    End Property
#End Region

#Region "SESSION ASSIGNMENT"
    Public WriteOnly Property Session() As CMgrSession
        Set(ByVal vobjValue As CMgrSession)

            On Error GoTo CollectError

            mobjSession = vobjValue

            ' Assigning through the ControlCore property rather than the field also runs the
            ' theme, diagnostics and layout-engine setup. A session assigned first is kept,
            ' because the ControlCore setter only fills mobjSession when it is Nothing.
            If (mobjControlCore Is Nothing) Then ControlCore = mobjSession

            On Error Resume Next
            Exit Property

CollectError:
            Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
            Resume Next
        End Set
    End Property

#End Region

    Private Sub frmAddBot_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo CollectError

        ' If no core was assigned, this raises an error that is logged, and Resume Next still goes
        ' on to build the layout.
        Me.Text = mobjControlCore.Lang("FORM_ADDBOT_ADDBOT")

        Call InitFormLayout()

        On Error Resume Next
        Exit Sub
CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#Region "HOTKEY HANDLER"
    ''' <summary>
    ''' Keys go to the bottom button bar first, so Enter and Escape act as OK and Cancel. All other
    ''' keys fall through to the base form.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        On Error GoTo CollectError

        ' The bar exists only after InitFormLayout has called AddBottomButtonBar, so keys pressed
        ' before Load reach the base form directly.
        If Not (mobjFormLayoutEngine.BottomButtonBar Is Nothing) Then
            If (mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData)) Then
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)
        On Error Resume Next

        Exit Function
CollectError:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Function
#End Region

#Region "THEME HANDLERS"
    Private Sub ApplyTheme()
        On Error GoTo CollectError

        ' Without a theme the form keeps its default background colour.
        If (mobjTheme Is Nothing) Then Exit Sub

        'Get the form background color
        Me.BackColor = mobjTheme.FormBackcolor

        On Error Resume Next
        Exit Sub
CollectError:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
#End Region


    Private Sub HandleCancelClick()

        On Error GoTo CollectError

        ' Hiding rather than disposing keeps the instance alive, so the caller can still read its
        ' properties after ShowDialog returns.
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()

        On Error Resume Next
        Exit Sub

CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub HandleHelpClick()

        On Error GoTo CollectError

        ' Uses mobjSession, which is set either by the Session property or by casting the core in
        ' the ControlCore setter.
        mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

        On Error Resume Next
        Exit Sub
CollectError:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub HandleOKClick()
        Dim encryption As FOXEncrypt.CEncryption = New FOXEncrypt.CEncryption()

        On Error GoTo CollectError

        ' A failed validation returns without setting DialogResult, so the dialog stays open for
        ' another choice.
        If Not Validation() Then
            Exit Sub
        End If

        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()

        On Error Resume Next
        Exit Sub
CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#Region "FORM LAYOUT"

    Private Sub InitFormLayout()
        On Error GoTo CollectError

        With mobjFormLayoutEngine
            'Add a section with one column
            With .AddSection("SECTION1").Column(1)

                'Add combo select bot
                With .AddLabelCombo(mstrKEY_LBL_ADDBOT, mobjControlCore.Lang("BOTFORM_BOT") & ":", mstrKEY_CBO_ADDBOT)
                    ' For example, if Bots holds bots with IDs 1, 2 and 3 and BotIDs contains 2,
                    ' the combo lists only bots 1 and 3.
                    For Each objBot As DraroRa.CBot In mobjQueueItem.Bots.Values
                        If Not mobjQueueItem.BotIDs.Contains(objBot.BotID) Then
                            ' The computer name is shown as the item text, and the bot ID becomes
                            ' the item tag that Validation reads back.
                            .AddItem(objBot.BotComputerName, objBot.BotID)
                        End If
                    Next objBot
                End With
            End With

            'Shift the layout engine bottom button bar to include default OK/Cancel/Help
            .AddBottomButtonBar(FOXControls.CFormLayoutEngine.menmButtonBarButtonCombo.HelpOKCancel)

            'Set a few hotkeys for the bottom buttons - Important these have a valid message caption to be detected when attempting to detect
            .BottomButtonBar.ButtonBarItem(FOXControls.CFormLayoutEngine.menmButtonBarButton.OK).HotKeys = New KeyEventArgs(Keys.Enter)
            .BottomButtonBar.ButtonBarItem(FOXControls.CFormLayoutEngine.menmButtonBarButton.Cancel).HotKeys = New KeyEventArgs(Keys.Escape)

            'Display the layout engine
            .Display(Me)
        End With

        On Error Resume Next
        Exit Sub
CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub


#End Region

#Region "FORM_VALIDATION"
    ''' <summary>
    ''' Returns True only when the combo has a selected item; as a side effect it copies that item's
    ''' ID into mintBotSelectedID.
    ''' </summary>
    Private Function Validation() As Boolean

        On Error GoTo CollectError
        Validation = False

        ' A tag of Nothing means no item is selected, so the user gets a warning and the result
        ' stays False.
        If CType(Me.mobjFormLayoutEngine.Control(mstrKEY_CBO_ADDBOT), ccCombo).SelectedItemTag Is Nothing Then
            MsgBox(mobjControlCore.Lang("FORM_ADDBOT_NOBOTSELECTED"), vbExclamation, "Warning")
        Else
            ' The tag goes through ToString before CInt, so a tag holding 7 becomes "7" and then
            ' 7.
            mintBotSelectedID = CInt(CType(Me.mobjFormLayoutEngine.Control(mstrKEY_CBO_ADDBOT), ccCombo).SelectedItemTag.ToString)
            Validation = True
        End If

        On Error Resume Next
        Exit Function

CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

        Resume Next
    End Function
#End Region

#Region "FORM LAYOUT EVENT HANDLERS - ALPHABETICALLY"
    Public Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ValleMex.ccCombo, ByVal strKey As String)
        On Error GoTo CollectError

        On Error Resume Next
        Exit Sub

CollectError:
        If (Not mobjDiag Is Nothing) Then
            If mobjDiag.IsTraceOn Then mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        End If
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(ByVal venmButton As FOXControls.CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
        'Since mobjFormLayoutEngine is "WithEvents", clicks are detected here

        On Error GoTo CollectError

        ' Only OK, Cancel and Help have handlers, matching the HelpOKCancel bar that
        ' InitFormLayout creates.
        Select Case venmButton
            Case FOXControls.CFormLayoutEngine.menmButtonBarButton.OK
                Call HandleOKClick()

            Case FOXControls.CFormLayoutEngine.menmButtonBarButton.Cancel
                Call HandleCancelClick()

            Case FOXControls.CFormLayoutEngine.menmButtonBarButton.Help
                Call HandleHelpClick()

            ' Any other button value is only printed as a message, and the dialog stays open.
            Case Else
                'See if you can process it within the form
                Call MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "TODO: -> (venmButton=" & venmButton & ")")
        End Select

        On Error Resume Next
        Exit Sub

CollectError:
        Call MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

End Class
