' Modal dialog that lets the user pick a trigger type, File or Idle, and hands the choice back
' through TriggerType. The constructor sets the window style and creates the layout engine.
' Session is then assigned to supply the theme, diagnostics and language text. On Load,
' InitFormLayout builds the combo and an OK/Cancel bar. Button clicks reach
' mobjFormLayoutEngine_ButtonBarItemClick, which routes them to HandleOKClick or
' HandleCancelClick. Each method logs errors with MyPrintErr and resumes at the next statement.
Option Explicit On

Imports ValleMex
Imports FOXControls
Imports FOXDiag.modDiag
Imports FOXEnum
Imports FOXSession
Imports FOXThemes
Imports System.Reflection

Public Class frmTriggerType

   ''' <summary>
   ''' These keys name the section, label and combo inside the layout engine. HandleOKClick and
   ''' Validation fetch the combo back by mstrKEY_COMBO_TRIGGERTYPE, so it must match the key given
   ''' in InitFormLayout.
   ''' </summary>
   Private Const mstrKEY_SECTION_TRIGGERTYPE As String = "SECTION_TRIGGERTYPE"
   Private Const mstrKEY_LABEL_TRIGGERTYPE As String = "lblTriggerType"
   Private Const mstrKEY_COMBO_TRIGGERTYPE As String = "cboTriggerType"

   Private mobjSession As CMgrSession
   Private mobjDiag As FOXDiag.CDiag
   Private mobjMainImageList As ImageList
   Private mobjTheme As CTheme
   ''' <summary>
   ''' WithEvents lets the form handle the engine's ButtonBarButtonClick event.
   ''' </summary>
   Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine
   ''' <summary>
   ''' Only HandleOKClick writes this from the combo, so after Cancel it keeps whatever the caller
   ''' set.
   ''' </summary>
   Private mvenmTriggerType As genmMgrTriggerType


   Public Property TriggerType() As genmMgrTriggerType
      Get
         TriggerType = mvenmTriggerType
      End Get

      Set(ByVal Value As genmMgrTriggerType)
         mvenmTriggerType = Value
      End Set
   End Property

   Public WriteOnly Property Session() As CMgrSession
      Set(ByVal New_Session As CMgrSession)
         On Error GoTo MyError

         mobjSession = New_Session
         ' Assigning Nothing stores it but returns early, leaving the previous diagnostics, theme
         ' and image list in place.
         If mobjSession Is Nothing Then Exit Property

         With mobjSession
            mobjDiag = .Diag
            mobjTheme = .Theme
            mobjMainImageList = .MainImageList
         End With

         ' This works because the constructor already created the engine. The theme is applied at
         ' once, so assigning Session after the form is visible recolours it too.
         mobjFormLayoutEngine.ControlCore = mobjSession
         ApplyTheme()

         On Error Resume Next
      Exit Property

MyError:
         Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
         Resume Next
      End Set
      
   End Property

   Public Sub New()
      MyBase.New()

      On Error GoTo MyError

      InitializeComponent()  ' This call is required by the Windows Form Designer.
      ' The engine must exist before Session is assigned, since that setter writes to it.
      mobjFormLayoutEngine = New CFormLayoutEngine

      ResizeRedraw = True
      DoubleBuffered = True

      FormBorderStyle = FormBorderStyle.Fixed3D
      ShowIcon = False
      MaximizeBox = False
      MinimizeBox = False
      Text = "Trigger type"
      ShowInTaskbar = False
      StartPosition = FormStartPosition.CenterParent

      ' The window is a fixed 400 by 200 pixels.
      Size = New Size(400, 200)

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next

   End Sub

   Private Sub frmTriggerType_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
      On Error GoTo MyError

      StartPosition = FormStartPosition.CenterParent
      ' The combo and button bar are built here on Load rather than in New.
      InitFormLayout()

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next

   End Sub

   Private Sub frmTriggerType_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
      On Error GoTo MyError

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next

   End Sub

   Protected Overloads Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
      On Error GoTo MyError

      ' If the bar claims the key as one of its hotkeys (Enter or Escape, set in InitFormLayout),
      ' the key is consumed. Otherwise normal form key handling applies.
      If mobjFormLayoutEngine.BottomButtonBar IsNot Nothing Then
         If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) = True Then
            Return True
         End If
      End If

      Return MyBase.ProcessCmdKey(msg, keyData)

      On Error Resume Next
   Exit Function

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
   End Function

   Private Sub ApplyTheme()
      On Error GoTo MyError

      ' Without a theme, the form keeps its default back colour.
      If mobjTheme Is Nothing Then Exit Sub

      BackColor = mobjTheme.AboutBoxBackcolor

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next

   End Sub

   Private Sub HandleCancelClick()
      On Error GoTo MyError

      ' Setting DialogResult before Close lets a ShowDialog caller see Cancel.
      DialogResult = DialogResult.Cancel
      Close()

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next

   End Sub

   Private Sub HandleOKClick()
      On Error GoTo MyError

      ' A failed check leaves the dialog open and TriggerType untouched.
      If Validation() = False Then Exit Sub

      With mobjFormLayoutEngine
         ' The enum travels as each item's tag. Choosing Idle, for example, stores
         ' genmMgrTriggerTypeIdle and the dialog closes with DialogResult.OK.
         mvenmTriggerType = DirectCast(CType(.Control(mstrKEY_COMBO_TRIGGERTYPE), ccCombo).SelectedItemTag, genmMgrTriggerType)
      End With

      DialogResult = System.Windows.Forms.DialogResult.OK
      Close()

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
   End Sub

   Private Sub InitFormLayout()
      On Error GoTo MyError

      With mobjFormLayoutEngine
         ' The layout is one section with one column holding a labelled combo.
         With .AddSection(mstrKEY_SECTION_TRIGGERTYPE, 1).Column(1)
            With .AddLabelCombo(mstrKEY_LABEL_TRIGGERTYPE, "Type:", mstrKEY_COMBO_TRIGGERTYPE)
               ' Items are added File then Idle, so index 0 preselects File whatever TriggerType
               ' held before the dialog opened.
               .AddItem("File", genmMgrTriggerType.genmMgrTriggerTypePath)
               .AddItem("Idle", genmMgrTriggerType.genmMgrTriggerTypeIdle)
               .SelectItemByIndex(0, False)
            End With
         End With

         .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.mctlButtonBarButtonCombo_OkCancel, False)
         ' Enter maps to OK and Escape to Cancel; ProcessCmdKey checks these hotkeys.
         .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.mctlButtonBarButtoncmdOK).HotKeys = New KeyEventArgs(Keys.Enter)
         .BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.mctlButtonBarButtoncmdCancel).HotKeys = New KeyEventArgs(Keys.Escape)

         .Display(Me)
      End With

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
   End Sub

   Private Function Validation() As Boolean
      Dim blnReturn As Boolean

      blnReturn = False

      On Error GoTo MyError

      ' A missing engine or combo makes the function exit with the default False.
      If mobjFormLayoutEngine Is Nothing OrElse mobjFormLayoutEngine.Control(mstrKEY_COMBO_TRIGGERTYPE) Is Nothing Then Exit Function

      With CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_TRIGGERTYPE), ccCombo)

         'if must field is empty show msgbox
         If .SelectedItemTag Is Nothing Then
            ' The title comes from the session's language table, so Session must be set before
            ' this path runs.
            MsgBox("Please select a TriggerType.", MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING"))
            .Focus()
            Exit Function
         End If

      End With

      ' This is reached only when the combo exists and has a selected tag.
      blnReturn = True

      On Error Resume Next
      Return blnReturn
   Exit Function

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
   End Function

   Private Sub mobjFormLayoutEngine_ButtonBarItemClick(ByVal venmButton As CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
      On Error GoTo MyError

      Select Case venmButton
         Case CFormLayoutEngine.menmButtonBarButton.mctlButtonBarButtoncmdOK
            HandleOKClick()

         Case CFormLayoutEngine.menmButtonBarButton.mctlButtonBarButtoncmdCancel
            HandleCancelClick()

         Case Else
            ' Any other button value is only logged through MyPrintMsg, and the form stays open.
            MyPrintMsg(MethodBase.GetCurrentMethod(), "TODO: -> (venmButton=" & venmButton & ")")
      End Select

      On Error Resume Next
   Exit Sub

MyError:
      Call MyPrintErr(MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
      Resume Next
   End Sub

End Class
