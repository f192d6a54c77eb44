' Shows a borderless wait window with a centred message label, a progress bar and a bottom button
' bar built by the layout engine. Setting Session pulls the theme and diagnostics from the
' session, themes the form and builds the button bar. Until then Resize does nothing, because it
' waits for that bar to exist. Resize sizes and centres the label, either around a caller's
' Message measured by MeasureText or around a fixed moved-up or moved-down text chosen by
' MoveDown. Button bar clicks and hotkeys lead to the OK and Cancel handlers, which set
' DialogResult and close the form.
Option Explicit On

Imports System.Reflection
Imports FOXDiag.modDiag
Imports FOXSession

Public Class frmPleaseWait
    Inherits Form

#Region "Member variables"
	' Form specific members
	Private Const mintLABEL_BUFFER = 20

	Dim mobjSession As CMgrSession = Nothing
	Dim mobjDiag As FOXDiag.CDiag = Nothing
	Private mobjMainImageList As ImageList = Nothing
	Private mobjTheme As FOXThemes.CTheme = Nothing

	''' <summary>
	''' WithEvents lets mobjFormLayoutEngine_ButtonBarItemClick receive the bar's
	''' ButtonBarButtonClick events. The constructor creates the engine, and ProcessCmdKey and
	''' InitFormLayout use it without a null check.
	''' </summary>
	Private WithEvents mobjFormLayoutEngine As FOXControls.CFormLayoutEngine = Nothing
	Private mintProgressBarValue As Integer = 0
	Private mstrMessage As String = String.Empty
	Private mblnMoveDown As Boolean = False
#End Region

#Region "Member variables Exposed as properties of the object"
	''' <summary>
	''' Resize reads this value, so a new message shows only after the next resize. Resize also
	''' trims it in place through MeasureText.
	''' </summary>
	Public Property Message() As String
		Get
			Message = mstrMessage
		End Get
		Set(ByVal value As String)
			mstrMessage = value
		End Set
	End Property

	Public Property MoveDown() As Boolean
		Get
			MoveDown = mblnMoveDown
		End Get
		Set(ByVal value As Boolean)
			mblnMoveDown = value
		End Set
	End Property

	Public Property Progress() As Integer
		Get
			Progress = mintProgressBarValue
		End Get
		Set(ByVal value As Integer)
			' An unchanged value returns early, so repeated updates with the same number never
			' touch the progress bar.
			If (mintProgressBarValue = value) Then
				Exit Property
			End If
			mintProgressBarValue = value
			SetProgressBar()
			On Error Resume Next
			Exit Property
			MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
			Resume Next
		End Set
	End Property

	Public WriteOnly Property Session() As CMgrSession
		Set(ByVal value As CMgrSession)
			' Errors jump to RaiseError, which logs them through MyPrintErr and resumes at the
			' statement after the one that failed; every routine in this form follows the same
			' pattern.
			On Error GoTo RaiseError

			mobjSession = value
			' A Nothing session leaves theme, diagnostics and layout untouched, so no button bar
			' is built and Resize keeps skipping its layout.
			If mobjSession Is Nothing Then Exit Property
			With mobjSession
				mobjDiag = .Diag
				mobjTheme = .Theme
				mobjMainImageList = .MainImageList

			End With

			With CcProgressBar1
				.Theme = mobjTheme
			End With

			mobjFormLayoutEngine.ControlCore = mobjSession

			' ApplyTheme needs mobjTheme assigned above. InitFormLayout creates the
			' BottomButtonBar that Resize and ProcessCmdKey depend on.
			ApplyTheme()
			InitFormLayout()
			On Error Resume Next
			Exit Property
RaiseError:
			MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
			Resume Next
		End Set
	End Property
#End Region

#Region "Form Methods"
	Public Sub New()
		MyBase.New()

		On Error GoTo RaiseError
		' This call is required by the Windows Form Designer.
		InitializeComponent()

		mobjFormLayoutEngine = New FOXControls.CFormLayoutEngine
		Me.ResizeRedraw = True
		Me.DoubleBuffered = True

		FormBorderStyle = FormBorderStyle.None
		MaximizeBox = False
		MinimizeBox = False
		Text = ""
		ShowInTaskbar = False
		' With a manual start position the form uses whatever Location the caller sets rather than
		' centring itself.
		StartPosition = FormStartPosition.Manual
		Me.Size = New Size(400, 200)

		With lblPleaseWait
			.Text = "Please Wait"
			.Font = New Font("Segoe UI", 10)
			.AutoSize = False
			.TextAlign = ContentAlignment.MiddleCenter
			.TabStop = False
		End With

		With CcProgressBar1
			.Font = New Font("Segoe UI", 10)
			.Value = 0
			' The progress bar starts hidden and disabled, and nothing in this form shows it, so
			' Progress only changes its Value.
			.Visible = False
			.Enabled = False
		End With
		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	Private Sub frmPleaseWait_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
		On Error GoTo RaiseError

		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub

	Private Sub frmPleaseWait_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Resize
		Dim lngX = 0
		Dim lngY = 0

		Dim intX = 0
		Dim intY = 0

		On Error GoTo RaiseError

		' Layout waits for the button bar, which exists only after Session has run InitFormLayout.
		If mobjFormLayoutEngine Is Nothing Then Exit Sub
		If mobjFormLayoutEngine.BottomButtonBar Is Nothing Then Exit Sub

		With lblPleaseWait
			' The available width is the client width less 20 pixels on each side; for a 400-pixel
			' client that is 360.
			intX = Me.ClientSize.Width - 40

			If String.IsNullOrEmpty(mstrMessage) = False Then
				' MeasureText replaces intX and intY with the measured size of the trimmed
				' message.
				MeasureText(mstrMessage, intX, intY)
				.Text = mstrMessage
			Else
				If (mblnMoveDown) Then
					.Text = "Please wait while the running Item is moved down"
				Else
					.Text = "Please wait while the running Item is moved up"
				End If
				' The fixed text gets room for two lines at the label's current height.
				intY = .Height * 2
			End If

			'Align control in center of form, half way between top and button bar.
			lngY = CInt(((Me.ClientSize.Height - mobjFormLayoutEngine.BottomButtonBar.Height) - intY) / 2)
			' With the fixed text the label keeps width 360, so X = Floor(40 / 2) = 20. A measured
			' message narrower than 360 gets a wider margin on each side.
			lngX = CInt(Math.Floor((Me.ClientSize.Width - intX) / 2))
			.SetBounds(lngX, lngY, intX, intY)
		End With


		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub

	Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As Keys) As Boolean
		On Error GoTo RaiseError

		' The button bar gets the first look at each key, so its hotkeys, such as Enter bound in
		' InitFormLayout, are consumed before normal form processing.
		If mobjFormLayoutEngine.BottomButtonBar IsNot Nothing Then
			If (mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData)) Then Return True
		End If
		Return MyBase.ProcessCmdKey(msg, keyData)
		On Error Resume Next
		Exit Function
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Function
#End Region

#Region "Form Specific functions, subs"
    Private Sub ApplyTheme()
        On Error GoTo RaiseError

        ' Without a theme the form keeps the back colour it already has.
        If mobjTheme Is Nothing Then Exit Sub

        'Back Color set to Theme Default control background color.
        Me.BackColor = mobjTheme.AboutBoxBackcolor


        On Error Resume Next
        Exit Sub
RaiseError:
        MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub HandleCancelClick()
		On Error GoTo RaiseError

		'Set the result and close the form.
		Me.DialogResult = DialogResult.Cancel
		Me.Close()

		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub

	Private Sub HandleOKClick()
		On Error GoTo RaiseError

		'Validate that the form is ready to close
		If Not (Validation()) Then Exit Sub

		' Validation as written returns True, so OK always sets DialogResult.OK and closes the
		' form.
		With mobjFormLayoutEngine

			'Set the result and close the form.
			Me.DialogResult = DialogResult.OK
			Me.Close()

		End With
		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub

	Private Sub InitFormLayout()
		On Error GoTo RaiseError

		With mobjFormLayoutEngine
			.AddBottomButtonBar(FOXControls.CFormLayoutEngine.menmButtonBarButtonCombo.Cancel, False)
            ' Enter is bound as the hotkey of the bar item at index 2, which lets ProcessCmdKey
            ' route Enter to that item through HandleHotkeys.
            .BottomButtonBar.ButtonBarItem(2).HotKeys = New KeyEventArgs(Keys.Enter)

			.Display(Me)
		End With

		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' All three arguments are ByRef. intWidth goes in as the available width and comes back as the
	''' measured width, intHeight comes back as the measured height, and strText comes back trimmed,
	''' so Resize's mstrMessage is trimmed in place.
	''' </summary>
	Private Function MeasureText(ByRef strText As String, ByRef intWidth As Integer, ByRef intHeight As Integer) As Boolean
		Dim objSizeOfMaxHeight, objSize As SizeF
		Dim intChars As Integer = 0
		Dim intLen As Integer = 0
		Dim dblMaxWidth As Double = intWidth
		Dim dblMaxHeight As Double = 0
		Dim objStrFormat As StringFormat = New StringFormat()
		Dim objFont As Font = New Font("Segoe UI", 10, FontStyle.Regular)
		Dim intLinesFilled As Integer = 0

		On Error GoTo RaiseError

		strText = Trim(strText)
		intLen = Len(strText)

		' Configure string format
		objStrFormat.Alignment = StringAlignment.Near
		objStrFormat.LineAlignment = StringAlignment.Near

		Using g As Graphics = Me.CreateGraphics
			g.PageUnit = GraphicsUnit.Pixel

			' Figure out how high one line of text is
			objSizeOfMaxHeight = g.MeasureString(strText, objFont)
			Dim iHeightOfLine As Integer = CInt(objSizeOfMaxHeight.Height)

			' measure our string - may not fit
			objSize = g.MeasureString(strText, objFont, New SizeF(CSng(dblMaxWidth), CSng(dblMaxHeight)), objStrFormat, intChars, intLinesFilled)
			' The layout height starts at 0 and grows one pixel per pass until MeasureString
			' reports that every character fitted. The final size is therefore the smallest height
			' that holds the whole wrapped text at the given width, and longer text costs more
			' measurement passes.
			While intChars < intLen
				dblMaxHeight += 1
				objSize = g.MeasureString(strText, objFont, New SizeF(CSng(dblMaxWidth), CSng(dblMaxHeight)), objStrFormat, intChars, intLinesFilled)
			End While
		End Using

		' The returned width is the width the wrapped text actually uses, which can be narrower
		' than the width passed in.
		intWidth = CInt(objSize.Width)
		intHeight = CInt(objSize.Height)
		objStrFormat.Dispose()
		objFont.Dispose()

		On Error Resume Next
		Exit Function
RaiseError:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		' Besides MyPrintErr, this handler also writes a red trace line when diagnostics tracing
		' is on.
		If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.Red, -1)
		MyPrintErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next

	End Function

	Private Sub SetProgressBar()
		On Error GoTo RaiseError

		With CcProgressBar1
			.Value = mintProgressBarValue
		End With
		On Error Resume Next
		Exit Sub
RaiseError:
		Dim intErrNumber As Integer = Err.Number
		Dim strErrDescription As String = Err.Description
		If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then mobjDiag.AddTraceErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription, 0, FOXEnum.genmTraceLineColor.Red, -1)
		MyPrintErr(MethodInfo.GetCurrentMethod, intErrNumber, strErrDescription)
		Resume Next
	End Sub

	Private Function Validation() As Boolean
		Dim blnReturnValue As Boolean = False
		On Error GoTo RaiseError

		blnReturnValue = True

		On Error Resume Next
		Return blnReturnValue

RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Function
#End Region

#Region "mobjFormLayoutEngine Events"
	Private Sub mobjFormLayoutEngine_ButtonBarItemClick(ByVal venmButton As FOXControls.CFormLayoutEngine.menmButtonBarButton, ByVal rectItemLoc As System.Drawing.Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
		On Error GoTo RaiseError

		Select Case venmButton

			' OK and Cancel set their DialogResult and close. Other buttons are only logged.
			Case FOXControls.CFormLayoutEngine.menmButtonBarButton.OK
				Call HandleOKClick()
			Case FOXControls.CFormLayoutEngine.menmButtonBarButton.Cancel
				Call HandleCancelClick()
			Case Else
				MyPrintMsg(MethodInfo.GetCurrentMethod, "TODO: -> (venmButton=" & CStr(venmButton) & ")")

		End Select

		On Error Resume Next
		Exit Sub
RaiseError:
		MyPrintErr(MethodInfo.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next

	End Sub
#End Region

End Class
