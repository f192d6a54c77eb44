' Modal dialog for creating or editing a data job. The caller sets Session, Bots, Mode and either
' Job or the preset name, path and bot-ID properties, shows the form, and reads the properties
' back when DialogResult is OK. On Load the form builds its controls through a CFormLayoutEngine,
' with each control keyed by one of the string constants, then fills them from the edited job or
' from the preset values. Typing a botflow path opens that botflow to list its tasks in the
' startup-task combo, and the Data textbox's browse button runs an import session to pick a
' database. OK runs the name, botflow and data checks in that order, and only if all of them pass
' does it copy the control values into the fields behind the public properties.
Imports System.Reflection
Imports ValleMex
Imports FOXControls
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXProject
Imports FOXSession
Imports DraroRa
Imports FOXThemes
Imports FOXTokens

Public Class frmDataJob

#Region "Member variables"

	''' <summary>
	''' Column keys for the bots grid. Rows are filled through ColumnNoByColumnKey, so these keys
	''' must match the keys passed to AddColumn in InitFormLayout.
	''' </summary>
	Private Const mstrCOLUMN_KEY_BOT As String = "COLUMN_BOT"
	Private Const mstrCOLUMN_KEY_STATUS As String = "COLUMN_STATUS"
	Private Const mstrCOLUMN_KEY_USERNAME As String = "COLUMN_USERNAME"

	''' <summary>
	''' Keys under which the layout engine registers each control. Every later lookup goes through
	''' mobjFormLayoutEngine.Control(key), so each key here serves both the creation and all the
	''' lookups.
	''' </summary>
	Private Const mstrKEY_HEADER_GENERAL As String = "hdrGeneral"
	Private Const mstrKEY_LABEL_NAME As String = "lblName"
	Private Const mstrKEY_TEXTBOX_NAME As String = "txtName"
	Private Const mstrKEY_LABEL_PROJECT As String = "lblProject"
	Private Const mstrKEY_TEXTBOX_PROJECT As String = "txtProject"
	Private Const mstrKEY_LABEL_DATA As String = "lblData"
	Private Const mstrKEY_TEXTBOX_DATA As String = "txtData"
	Private Const mstrKEY_BUTTON_OPENDATABASE As String = "btnOpenData"
	Private Const mstrKEY_GRID_BOTS As String = "grdBots"
	Private Const mstrKEY_HEADER_OPTIONS As String = "hdrOptions"
	Private Const mstrKEY_CHECK_STARTUPTASK As String = "chkStartTask"
	Private Const mstrKEY_COMBO_STARTUPTASK As String = "cboStartTask"

	Private mobjSession As CMgrSession = Nothing
	Private mobjDiag As CDiag = Nothing

	Private mobjTheme As CTheme = Nothing
	Private mobjMainImageList As ImageList = Nothing

	Private mobjCurrentUser As CUser = Nothing
	Private mobjDataEng As CEngine_Database = Nothing
	Private mobjDataImport As CDataImport = Nothing
	Private mobjEngineTokens As CEngine_Tokens = Nothing

	Private WithEvents mobjProject As CProject

	Private mobjJobToEdit As CJob = Nothing

	''' <summary>
	''' Startup task ID, starting at -2. LoadEditValues leaves the checkbox untouched for a job's
	''' -2, unticks it for -1, and otherwise ticks it and selects the task with that ID.
	''' HandleOKClick always writes either -1 or the selected combo tag.
	''' </summary>
	Private mintStartUpID As Integer = -2

	Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing
	Private mlstCurrentJobs As List(Of String) = Nothing

	Private mstrName As String = String.Empty
	Private mstrProjectPath As String = String.Empty
	Private mstrData As String = String.Empty
	''' <summary>
	''' Bot IDs ticked in the grid. Preset values tick matching rows in LoadValues. HandleOKClick
	''' replaces this list with a new one built from the ticked rows.
	''' </summary>
	Private mlstBotIDs As New List(Of Integer)
	''' <summary>
	''' Bots shown as grid rows. This must be set before the form loads, because InitFormLayout
	''' iterates it to add one row per bot.
	''' </summary>
	Private mlstBots As List(Of CBot)
	Private mvenmFormMode As genmFormMode = Nothing
	Private mstrNotes As String = String.Empty
	Private mvenmJobType As genmMgrJobType = Nothing
	''' <summary>
	''' Data source type. The browse handler sets it, the edited job sets it, and ValidateData
	''' finally sets it again from the text of the data path.
	''' </summary>
	Private mvenmSourceDataType As genmDataSourceType = genmDataSourceType.dstAccess
	Private mblnShowFutureFeatures As Boolean = False

	Private mblnDemoMode As Boolean = True

#End Region 'Member variable


#Region "Properties"

	Public Property BotIDs As List(Of Integer)
		Get
			Return mlstBotIDs
		End Get
		Set(value As List(Of Integer))
			mlstBotIDs = value
		End Set
	End Property

	Public Property Bots As List(Of CBot)
		Get
			Return mlstBots
		End Get
		Set(value As List(Of CBot))
			mlstBots = value
		End Set
	End Property

	Public Property DataEng As CEngine_Database
		Get
			Return mobjDataEng
		End Get
		Set(value As CEngine_Database)
			mobjDataEng = value
		End Set
	End Property

	Public ReadOnly Property DataPath As String
		Get
			Return mstrData
		End Get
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

	Public WriteOnly Property Job As CJob
		Set(value As CJob)
			mobjJobToEdit = value
		End Set
	End Property

	Public Property JobName As String
		Get
			Return mstrName
		End Get
		Set(value As String)
			mstrName = value
		End Set
	End Property

	Public ReadOnly Property JobType As genmMgrJobType
		Get
			Return mvenmJobType
		End Get
	End Property

	Public Property Notes As String
		Get
			Return mstrNotes
		End Get
		Set(value As String)
			mstrNotes = value
		End Set
	End Property

	Public ReadOnly Property Project As CProject
		Get
			Return mobjProject
		End Get
	End Property

	Public Property ProjectPath As String
		Get
			Return mstrProjectPath
		End Get
		Set(value As String)
			mstrProjectPath = value
		End Set
	End Property

	Public WriteOnly Property Session As CMgrSession
		Set(value As CMgrSession)

			' Must be set before the form is shown, because InitFormLayout and the validators read
			' language strings, jobs and helpers from this session. The setter also hands the
			' session to the layout engine as its IControlCore, which relies on the constructor
			' having already created that engine.
			On Error GoTo ErrorHandler

			mobjSession = value

			With mobjSession
				mobjCurrentUser = .CurrentUser
				' This form gets its own database engine, marked as a manager database and
				' carrying the session's diagnostics and settings. DataEng can replace it later,
				' and HandleOpenDatabase passes whichever engine is current to the import session.
				mobjDataEng = New CEngine_Database With {.Diag = mobjSession.Diag, .SessionSettings = mobjSession.SessionSettings, .RunSettings = mobjSession.RunSettings, .MgrDatabase = True}
				mobjDataImport = .DataImport
				mobjDiag = .Diag
				mobjEngineTokens = .EngineTokens
				mobjTheme = .Theme
				mobjMainImageList = .MainImageList
			End With

			With mobjFormLayoutEngine
				.ControlCore = DirectCast(mobjSession, IControlCore)
			End With

			ApplyTheme()

			' Switching to Resume Next before Return keeps the normal path from falling into the
			' handler. On an error, the handler logs through MyPrintErr, and Resume Next continues
			' with the statement after the one that failed, so a failing step is skipped instead
			' of aborting. Every method here follows this pattern.
			On Error Resume Next
			Return
ErrorHandler:
			MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
			Resume Next
		End Set
	End Property

	Public ReadOnly Property SourceDataType As genmDataSourceType
		Get
			Return mvenmSourceDataType
		End Get
	End Property

	Public Property StartupTaskID As Integer
		Get
			Return mintStartUpID
		End Get
		Set(value As Integer)
			mintStartUpID = value
		End Set
	End Property

#End Region 'Properties


#Region "Constructors"

	''' <summary>
	''' Sets fixed dialog styling. DialogResult starts as Cancel, so any way of closing the window
	''' other than OK reports Cancel to the caller.
	''' </summary>
	Public Sub New()

		' This call is required by the Windows Form Designer.

		On Error GoTo ErrorHandler

		InitializeComponent()

		' The layout engine has to exist here, because the Session setter assigns its ControlCore.
		mobjFormLayoutEngine = New CFormLayoutEngine()
		mlstCurrentJobs = New List(Of String)

		'Set my properties
		FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
		MaximizeBox = False
		MinimizeBox = False
		Text = "Job"
		ShowInTaskbar = False
		StartPosition = FormStartPosition.CenterParent
		Size = New Size(600, 700)
		DialogResult = DialogResult.Cancel

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Same setup as the parameterless constructor, plus storing the future-features flag.
	''' </summary>
	Public Sub New(blnShowFutureFeatures As Boolean)

		' This call is required by the Windows Form Designer.

		On Error GoTo ErrorHandler

		InitializeComponent()

		mobjFormLayoutEngine = New CFormLayoutEngine()
		mlstCurrentJobs = New List(Of String)

		'Set my properties
		FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
		MaximizeBox = False
		MinimizeBox = False
		Text = "Job"
		ShowInTaskbar = False
		StartPosition = FormStartPosition.CenterParent
		Size = New Size(600, 700)
		DialogResult = DialogResult.Cancel

		mblnShowFutureFeatures = blnShowFutureFeatures
		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

#End Region 'Constructors


#Region "Events"

	''' <summary>
	''' The layout must be built before values are loaded, because LoadEditValues and LoadValues
	''' find every control through the layout engine. Mode picks the source: the Job object in edit
	''' mode, otherwise the preset name, paths and bot IDs.
	''' </summary>
	Private Sub frmProject_Load(sender As Object, e As EventArgs) Handles Me.Load

		On Error GoTo ErrorHandler

		CenterToParent()
		InitFormLayout()

		If (Mode = genmFormMode.modeEdit) Then
			LoadEditValues()
		Else
			LoadValues()
		End If

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' The bottom button bar sees each key first. Enter and Escape, bound to OK and Cancel in
	''' InitFormLayout, therefore work from anywhere on the form, and keys the bar does not handle
	''' go to the base form.
	''' </summary>
	Protected Overrides Function ProcessCmdKey(ByRef msg As Message, keyData As Keys) As Boolean

		On Error GoTo ErrorHandler

		If mobjFormLayoutEngine.BottomButtonBar IsNot Nothing Then
			If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) Then
				Return True
			End If
		End If

		Return MyBase.ProcessCmdKey(msg, keyData)

ExitFunction:
		On Error Resume Next
		Exit Function
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Function

	''' <summary>
	''' Focuses the name textbox with the caret after its last character and nothing selected, so a
	''' prefilled name can be extended directly.
	''' </summary>
	Private Sub frmJob_Shown(sender As Object, e As EventArgs) Handles Me.Shown

		Dim lngLen As Integer = 0

		On Error GoTo ErrorHandler

		If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME) IsNot Nothing Then
			With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)

				lngLen = Math.Max(0, .Text.Length)
				.SelectionStart = lngLen
				.SelectionLength = 0

				.Focus()

			End With
		End If

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

#End Region 'Events


#Region "Functions"

	''' <summary>
	''' Only the form's back colour is themed. With no theme on the session, the default colour
	''' stays.
	''' </summary>
	Private Sub ApplyTheme()

		On Error GoTo ErrorHandler

		If mobjSession.Theme Is Nothing Then Exit Sub
		BackColor = mobjSession.Theme.FormBackcolor

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Cancel leaves every output property as it was before the form was shown, unless edit mode's
	''' load already copied the job's values into them.
	''' </summary>
	Private Sub HandleCancelClick()

		On Error GoTo ErrorHandler

		DialogResult = Windows.Forms.DialogResult.Cancel
		Close()

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	Private Sub HandleHelpClick()

		On Error GoTo ErrorHandler

		mobjSession.ShowHelp("FoxHub\Using_FoxHub.htm")

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Nothing is copied unless Validation passes. On a failed check the form stays open and the
	''' properties keep their previous values.
	''' </summary>
	Private Sub HandleOKClick()

		Dim grd As ucPowerGrid
		Dim lngCount As Integer

		On Error GoTo ErrorHandler

		If Not Me.Validation Then Exit Sub

		mlstBotIDs = New List(Of Integer)

		With mobjFormLayoutEngine
			mstrName = DirectCast(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox).Text
			mstrProjectPath = DirectCast(.Control(mstrKEY_TEXTBOX_PROJECT), ucTextbox).Text
			mstrData = DirectCast(.Control(mstrKEY_TEXTBOX_DATA), ucTextbox).Text

			grd = DirectCast(.Control(mstrKEY_GRID_BOTS), ucPowerGrid)

			With grd.Grid
				' RowChecked takes a 0-based row index while GetRowTag takes a 1-based row number;
				' the load methods use the same pairing. For example, the first row is
				' RowChecked(0) and GetRowTag(1).
				For lngCount = 0 To .RowCount - 1
					If .RowChecked(lngCount) Then
						mlstBotIDs.Add(CInt(.GetRowTag(lngCount + 1)))
					End If
				Next lngCount
			End With
		End With

		mstrNotes = mobjFormLayoutEngine.NotesText

		' -1 means no startup task. The combo's selected tag replaces it only when the checkbox is
		' both visible and ticked.
		mintStartUpID = -1
		If DirectCast(mobjFormLayoutEngine.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox).Visible Then
			If DirectCast(mobjFormLayoutEngine.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox).Checked Then
				mintStartUpID = CInt(DirectCast(mobjFormLayoutEngine.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo).SelectedItemTag)
			End If
		End If

		' DialogResult is set to OK before Close, so the caller sees OK and not the Cancel set in
		' the constructor.
		DialogResult = Windows.Forms.DialogResult.OK
		Close()

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Wired to the custom buttons of the Data textbox. It acts only when the sender's Name and the
	''' clicked button's key both match the constants assigned in InitFormLayout.
	''' </summary>
	Private Sub HandleOpenDatabase(sender As Object, ByRef objClickedButton As CTextboxButton)

		Dim venmSourceType As genmDataSourceType
		Dim objTextbox As ucTextbox
		Dim strDBName As String = String.Empty
		Dim strDataPath As String = String.Empty

		On Error GoTo ErrorHandler

		objTextbox = DirectCast(sender, ucTextbox)

		Select Case objTextbox.Name
			Case mstrKEY_TEXTBOX_DATA
				Select Case objClickedButton.Key
					Case mstrKEY_BUTTON_OPENDATABASE
						Dim objWin32 As New FOXWin32.CWin32Helper
						Dim sesImport As New CImport
						Dim strFileName As String
						Dim strFilter As String

						' Seven filter entries. intFilter selects one by its 1-based position, so
						' 2 is the Access entry and 7 is All Files.
						strFilter = "All Supported Files (*.accdb, *.mdb, *.csv, *.dbf, *.xlsx, *.xls, *.xlsm *.txt, *.prn, *.sdf)|*.accdb; *.mdb;*.csv;*.dbf;*.xlsx;*.xls;*.xlsm;*.txt;*.prn;*.sdf" & "|" &
							 "Access Files (*.accdb, *.mdb)|*.accdb;*.mdb" & "|" &
							 "Comma-Delimited Files (*.csv)|*.csv" & "|" &
							 "DBase Files (*.dbf)|*.dbf" & "|" &
							 "Excel Files (*.xlsx, *.xls, *.xlsm)|*.xlsx;*.xls;*.xlsm" & "|" &
							 "Fixed-Width Files (*.txt, *.prn, *.sdf)|*.txt;*.prn;*.sdf" & "|" &
							 "All Files (*.*)|*.*"

						Dim intFilter As Integer
						Select Case venmSourceType
							Case genmDataSourceType.dstMsSqlSvr : intFilter = 7
							Case genmDataSourceType.dstOdbc : intFilter = 1
							Case genmDataSourceType.dstAccess : intFilter = 2
							Case genmDataSourceType.dstCsv : intFilter = 3
							Case genmDataSourceType.dstDBase : intFilter = 4
							Case genmDataSourceType.dstExcel : intFilter = 5
							Case genmDataSourceType.dstText : intFilter = 6
							Case Else : intFilter = 1
						End Select

						Dim intSelectedFilter As Integer = 0
						Dim strNotUsed As String = ""
						strFileName = ""

						' The dialog opens in the user's preferred database directory. If the user
						' cancels, nothing else happens.
						If (objWin32.PromptForOpenFileName(Me.Handle.ToInt32, "Open Data", CStr(mobjCurrentUser.FTOPrefVal(genmFTO.ftoDefaultDirectoryForDatabases)), strFilter, strFileName, "", True, True, intFilter, intSelectedFilter, strNotUsed, False) = True) Then

							' The import session is given this form's database engine, and the
							' path, name and table read back below come from that same engine
							' after OpenDatabase succeeds.
							With sesImport
								.FormOwenerProduct = genmFormModeOwner.Foxtrot
								.ControlCore = mobjSession
								.CurrentUser = mobjCurrentUser
								.DataEng = mobjDataEng
								.DataImport = mobjDataImport
								.EngineTokens = mobjEngineTokens

								.DemoMode = False
							End With

							' Messages are allowed during the import, and import errors are routed
							' to the session's own error handler.
							mobjSession.SuppressMessages = False

							AddHandler sesImport.SessionError, AddressOf mobjSession.Handle_SessionError

							If sesImport.OpenDatabase(strFileName, Nothing) Then

								' The extension check ignores case, so ".ACCDB" counts as Access.
								' Access gives DatabasePath, "!" and TableName, and ValidateData
								' later drops everything from the "!" onward. Any other extension
								' gives DatabasePath followed by DatabaseName, with the type set
								' to dstDBase.
								strDBName = IO.Path.GetExtension(mobjDataEng.DatabaseName)

								Select Case strDBName.ToLower
									Case ".accdb", ".mdb"
										mvenmSourceDataType = genmDataSourceType.dstAccess
										strDataPath = mobjDataEng.DatabasePath & "!" & mobjDataEng.TableName
									Case Else
										strDataPath = mobjDataEng.DatabasePath & mobjDataEng.DatabaseName
										mvenmSourceDataType = genmDataSourceType.dstDBase
								End Select

								objTextbox.Text = strDataPath
							End If

							If (Not sesImport Is Nothing) Then AddHandler sesImport.SessionError, AddressOf mobjSession.Handle_SessionError
						End If
				End Select

		End Select

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Writes the error to the trace only when diagnostics exist and tracing is on. The title and
	''' flags are not used.
	''' </summary>
	Private Sub HandleSessionError(ByVal strMsg As String, ByRef strMsgTitle As String, ByVal intErrNum As Integer, ByVal intFlags As Integer)

		On Error GoTo ErrorHandler

		If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
			mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, intErrNum, strMsg, 0, genmTraceLineColor.tlcError, -1)
		End If

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Builds all controls in a single column, keyed by the constants, and Display then places the
	''' layout on this form. Session and Bots must already be set, because the captions come from
	''' session language strings and the grid adds one row per bot.
	''' </summary>
	Private Sub InitFormLayout()

		On Error GoTo ErrorHandler

		Me.Text = mobjSession.Lang("FORM_DATAJOB_TITLEBAR_TEXT", 0)
		With mobjFormLayoutEngine
			Dim objColumn1 As CLayoutColumn = .AddSection("SECTION1", 1).Column(1)
			Dim lngRow As Integer
			Dim objGrid As ucGrid
			Dim strColumnKey As String
			Dim objBot As CBot

			'----------------------
			' General Information
			'----------------------
			objColumn1.AddHeader(mstrKEY_HEADER_GENERAL, mobjSession.Lang("GENERAL_GENERAL", 0), "", 0, 0, False)
			objColumn1.AddLabelTextbox(mstrKEY_LABEL_NAME, mobjSession.Lang("FORM_DATAJOB_NAME", 0) & ":", mstrKEY_TEXTBOX_NAME, "", False, False, CLayoutControl.genmLayoutWidth_Textbox.Full, 0, 1, 1, False, 10, True, False)

			Dim objTextboxBrowseProject As ucTextbox = objColumn1.AddLabelTextbox(mstrKEY_LABEL_PROJECT, mobjSession.Lang("FORM_DATAJOB_BOTFLOW", 0) & ":", mstrKEY_TEXTBOX_PROJECT, "", False, False, CLayoutControl.genmLayoutWidth_Textbox.Full, 0, 1, 1, False, 10, True, False)
			Dim strDialogFilter As String = ""
			' With botflow licensing on, only .rpa files are offered. Otherwise .fox files are
			' offered as well.
			If (mobjSession.LicenseActivationHelper.BotflowLicenseing = True) Then
				strDialogFilter = "Botflow (*.rpa)|*.rpa"
			Else
				strDialogFilter = "Botflow (*.rpa; *.fox)|*.rpa;*.fox"
			End If
			objTextboxBrowseProject.AddButton_BrowseFiles(True, strDialogFilter, "", "", False, False, 1, 1, "", "", False)
			objTextboxBrowseProject = Nothing

			With objColumn1.AddLabelTextbox(mstrKEY_LABEL_DATA, "Data:", mstrKEY_TEXTBOX_DATA, "", False, False, CLayoutControl.genmLayoutWidth_Textbox.Full, 0, 1, 1, False, 10, True, False)
				.AddButton_Custom(mstrKEY_BUTTON_OPENDATABASE, "BROWSE", True, False)
				AddHandler .GenericButtonClicked, AddressOf HandleOpenDatabase
				' HandleOpenDatabase checks this Name to recognise the Data textbox.
				.Name = mstrKEY_TEXTBOX_DATA
			End With

			Dim grd As ucPowerGrid

			grd = objColumn1.AddPowerGrid(mstrKEY_GRID_BOTS, CLayoutControl.genmLayoutWidth_Grid.Full, 1, 1, 60)
			strColumnKey = String.Empty

			objGrid = grd.Grid
			objGrid.ShowCheckboxes = True

			objGrid.AddColumn(mobjSession.Lang("FORM_DATAJOB_BOT", 0), 200, 10, True, False, False, 0, mstrCOLUMN_KEY_BOT, CGridCol.menmTextAlignment.Left)
			objGrid.AddColumn(mobjSession.Lang("BOTFORM_USERNAME", 0), 250, 10, True, False, False, 0, mstrCOLUMN_KEY_USERNAME, CGridCol.menmTextAlignment.Left)

			' AddRow appends, so RowCount right afterwards is the new row's 1-based number. The
			' bot's ID goes into the row tag, which HandleOKClick and both load methods read back.
			For Each objBot In mlstBots
				objGrid.AddRow(Nothing, Nothing)
				lngRow = objGrid.RowCount

				objGrid.SetCellText(lngRow, objGrid.ColumnNoByColumnKey(mstrCOLUMN_KEY_BOT), objBot.BotComputerName, False)
				objGrid.SetCellText(lngRow, objGrid.ColumnNoByColumnKey(mstrCOLUMN_KEY_USERNAME), objBot.WindowsUsername, False)
				objGrid.SetRowNotes(lngRow, objBot.Notes)
				objGrid.SetRowTag(lngRow, objBot.BotID)
			Next

			objGrid = Nothing
			grd = Nothing

			'----------
			' Options
			'----------
			objColumn1.AddHeader(mstrKEY_HEADER_OPTIONS, mobjSession.Lang("GENERAL_OPTIONS", 0), "", 0, 0, False)

			objColumn1.AddCheckboxCombo(mstrKEY_CHECK_STARTUPTASK, mobjSession.Lang("FORM_DATAJOB_STARTUPTASK", 0) & ":", False, mstrKEY_COMBO_STARTUPTASK, False, CLayoutControl.genmLayoutWidth_Combo.Full, 0, 1, 1, True, False, False)

			objColumn1 = Nothing

			' The options header and the startup combo start hidden. ValidateProject shows them
			' once a botflow offers more than one task to choose from.
			.SetCellVisibility(mstrKEY_HEADER_OPTIONS, False)
			.SetCellVisibility(mstrKEY_COMBO_STARTUPTASK, False)

			' The notes field's text is what HandleOKClick stores in Notes.
			.AddNotesField(True)

			.AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.OKCancelHelp, True)
			.BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.OK).HotKeys = New KeyEventArgs(Keys.Enter)
			.BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.Cancel).HotKeys = New KeyEventArgs(Keys.Escape)

			.Display(Me)
		End With

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	Private Sub LoadEditValues()

		Dim grd As ucPowerGrid

		On Error GoTo ErrorHandler

		' Does nothing unless there is a session, a job to edit and edit mode. Each control that
		' exists is filled from the job, and the same values are copied into the fields, so the
		' properties already reflect the job even if the user cancels.
		If (mobjSession Is Nothing) OrElse (mobjJobToEdit Is Nothing) OrElse (mvenmFormMode <> genmFormMode.modeEdit) Then Exit Sub

		With mobjFormLayoutEngine
			'General
			If .Control(mstrKEY_TEXTBOX_NAME) IsNot Nothing Then
				With DirectCast(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
					mstrName = mobjJobToEdit.JobName

					.Text = mstrName
				End With
			End If

			If .Control(mstrKEY_TEXTBOX_PROJECT) IsNot Nothing Then
				With DirectCast(.Control(mstrKEY_TEXTBOX_PROJECT), ucTextbox)
					mstrProjectPath = mobjJobToEdit.FullProjectPath

					.Text = mstrProjectPath
				End With
			End If

			If .Control(mstrKEY_TEXTBOX_DATA) IsNot Nothing Then
				With DirectCast(.Control(mstrKEY_TEXTBOX_DATA), ucTextbox)
					mstrData = mobjJobToEdit.FullDatabasePath

					.Text = mstrData
				End With
			End If

			mlstBotIDs = mobjJobToEdit.BotIDs

			grd = DirectCast(.Control(mstrKEY_GRID_BOTS), ucPowerGrid)
			With grd.Grid
				' Loops over row numbers 1 to RowCount and maps each to RowChecked(i - 1). Rows
				' whose tag is in the job's bot IDs are ticked and all others are cleared.
				For i = 1 To .RowCount
					If mlstBotIDs.Contains(CInt(.GetRowTag(i))) Then
						.RowChecked(i - 1) = True
					Else
						.RowChecked(i - 1) = False
					End If
				Next
			End With

			'Options
			mstrNotes = mobjJobToEdit.Notes
			mvenmSourceDataType = mobjJobToEdit.SourceDatabaseType

			mobjFormLayoutEngine.NotesText = mstrNotes

			' The job type is always data in this form, for both edit and add.
			mvenmJobType = genmMgrJobType.jobData

			' For example, a job storing task 12 ticks the checkbox and selects the combo item
			' tagged 12, while a job storing -1 unticks the checkbox.
			If (mobjJobToEdit.StartupTaskID <> -2) Then
				If (mobjJobToEdit.StartupTaskID = -1) Then
					If .Control(mstrKEY_CHECK_STARTUPTASK) IsNot Nothing Then
						With DirectCast(.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox)
							.Checked = False
						End With
					End If
				Else
					If .Control(mstrKEY_CHECK_STARTUPTASK) IsNot Nothing Then
						With DirectCast(.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox)
							.Checked = True
						End With
					End If

					If .Control(mstrKEY_COMBO_STARTUPTASK) IsNot Nothing Then
						With DirectCast(.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo)
							.SelectItemByTag(mobjJobToEdit.StartupTaskID, True)
						End With
					End If
				End If
			End If
		End With

		On Error Resume Next
		Return
ErrorHandler:
		If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
			mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.tlcError, -1)
		End If

		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Add mode: shows the preset name, botflow path and data path, and ticks the rows whose bot ID
	''' is in BotIDs. With an empty list, every row is cleared.
	''' </summary>
	Private Sub LoadValues()

		Dim txt As ucTextbox
		Dim grd As ucPowerGrid

		On Error GoTo ErrorHandler

		mvenmJobType = genmMgrJobType.jobData

		With mobjFormLayoutEngine
			'General
			txt = DirectCast(.Control(mstrKEY_TEXTBOX_NAME), ucTextbox)
			txt.Text = mstrName

			txt = DirectCast(.Control(mstrKEY_TEXTBOX_PROJECT), ucTextbox)
			txt.Text = mstrProjectPath

			txt = DirectCast(.Control(mstrKEY_TEXTBOX_DATA), ucTextbox)
			txt.Text = mstrData

			grd = DirectCast(.Control(mstrKEY_GRID_BOTS), ucPowerGrid)
			With grd.Grid
				For i = 1 To .RowCount
					If mlstBotIDs.Contains(CInt(.GetRowTag(i))) Then
						.RowChecked(i - 1) = True
					Else
						.RowChecked(i - 1) = False
					End If
				Next
			End With
		End With

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Infers the source type from the data text by a case-insensitive substring test, in the order
	''' DBF, MDB, ACCDB. Because DBF is tested first, "C:\MDB\a.dbf" becomes dstDBase. Text with
	''' none of the three, such as a .csv path, fails.
	''' </summary>
	Private Function ValidateData() As Boolean

		Dim blnRet As Boolean = False
		Dim strFilepath As String = String.Empty
		Dim strText As String = String.Empty
		Dim strFile As String = String.Empty
		Dim strPath As String = String.Empty
		Dim strDrive As String = String.Empty
		Dim strExt As String = String.Empty

		On Error GoTo ErrorHandler

		strText = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_DATA).Text.Trim

		If InStr(strText.ToUpper, "DBF") > 0 Then
			If mvenmSourceDataType <> genmDataSourceType.dstDBase Then
				mvenmSourceDataType = genmDataSourceType.dstDBase
			End If
		ElseIf (InStr(strText.ToUpper, "MDB") > 0) Then
			If mvenmSourceDataType <> genmDataSourceType.dstAccess Then
				mvenmSourceDataType = genmDataSourceType.dstAccess
			End If
		ElseIf (InStr(strText.ToUpper, "ACCDB") > 0) Then
			If mvenmSourceDataType <> genmDataSourceType.dstAccess Then
				mvenmSourceDataType = genmDataSourceType.dstAccess
			End If
		Else
			GoTo ExitFunction
		End If

		' Even with a recognised type, the file must exist on disk, or the check fails. An Access
		' table's "!table" is not part of the file.
		With mobjSession.FTWin32Helper
			.GetPathElements(Split(strText, "!")(0), strDrive, strPath, strFile, strExt, False)

			If Not .FileExists(strDrive & strPath & strFile, True, False) Then
				GoTo ExitFunction
			End If
		End With

		blnRet = True

ExitFunction:
		On Error Resume Next
		Return blnRet
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Function

	''' <summary>
	''' Fails when any session job has the same name after trimming and ignoring case, so " Daily "
	''' clashes with "DAILY". In edit mode a match passes only when it has the same JobID as the job
	''' being edited.
	''' </summary>
	Private Function ValidateName() As Boolean

		Dim blnRet As Boolean = False
		Dim strText As String = String.Empty

		Dim objProject As New CProject
		Dim objJob As CJob

		On Error GoTo ErrorHandler

		strText = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Text.Trim

		If mobjSession.Jobs.Count > 0 Then
			For Each objJob In mobjSession.Jobs.Values
				If objJob.JobName.Trim.ToUpper = strText.Trim.ToUpper Then
					If mvenmFormMode = genmFormMode.modeEdit Then
						If mobjJobToEdit.JobID <> objJob.JobID Then
							GoTo ExitFunction
						End If
					Else
						GoTo ExitFunction
					End If
				End If
			Next
		End If

		blnRet = True

ExitFunction:
		On Error Resume Next
		Return blnRet
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Function

	''' <summary>
	''' Checks that the botflow path names a file that opens and, under botflow licensing, is
	''' published, then closes it again. It is called with True on each change of the botflow text
	''' to refill the startup combo, and with False from Validation, where it only checks. An empty
	''' or missing path fails with no message, while open and publish failures show one.
	''' </summary>
	Private Function ValidateProject(blnSetStartUpTask As Boolean) As Boolean

		Dim blnRet As Boolean = False
		Dim strText As String = String.Empty
		Dim blnResult As Boolean = False

		On Error GoTo ErrorHandler

		If (mobjFormLayoutEngine IsNot Nothing) AndAlso (mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT) IsNot Nothing) Then
			strText = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Text.Trim
		End If

		If String.IsNullOrWhiteSpace(strText) Then
			'we can't do anything on this pass until the user fills the file path name in the textbox
			GoTo ExitFunction

		End If

		With mobjSession.FTWin32Helper
			If .FileExists(strText, True, False) = True Then
				'proceed
			Else
				GoTo ExitFunction
			End If
		End With

		'Open the new project
		mobjProject = New CProject
		With mobjProject
			.ActionsDefs = mobjSession.ActionDefs
			.BuildDef = mobjSession.BuildDef
			.Diag = mobjDiag
			.BotMode = False
			.RunSettings = mobjSession.RunSettings

			.CurrentUser = mobjSession.CurrentUser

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
			.TestStack = New CStack 'Test Mode
			.Engine_Database = New CEngine_Database

			.ActionsDefs = New CActionDefs(Nothing)

			.EmailAccounts = New GalvaTor.CEmailAccounts
			.NWCConnections = New IxsaZo.CNWCConnections
			.LinkedProjects = New CLinkedProjects
			.SlackConnections = New FOXTechSlack.CSlackConnections
			.SQLConnections = New LandeZa.CSQLConnections

			.BuildDef = New CBuildDef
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
			'Set the ProductName to FoxHub for opening the project.
			.SessionSettings.ProductName = "FoxHub"

			.SessionSettings.DemoMode = False 'run the project in non-demo mode
			.LanguageEngine = mobjSession.LanguageEngine

			' Because mobjProject is declared WithEvents, its convert-notice events are handled by
			' the two handlers at the end of this form.
			blnResult = mobjProject.OpenProject(IntPtr.Zero, strText, False, False, False, False, False, False, False, False, True)
			If (blnResult = False) Then
				MsgBox("The botflow failed to open.", vbExclamation, "Warning")
				GoTo ExitFunction
			End If

			' Under botflow licensing, an unpublished botflow is closed, released and rejected
			' with a message.
			If (mobjSession.LicenseActivationHelper.BotflowLicenseing = True) Then
				If (mobjSession.IsBotFlowPublished(mobjProject) = False) Then
					mobjProject.CloseProject(False, True, False, True, True)
					mobjProject = Nothing
					MsgBox("Warning: This botflow cannot run until it is published.", MsgBoxStyle.Information, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", 0))
					GoTo ExitFunction
				End If
			End If

			' The product name changed for the open is set back here.
			.SessionSettings.ProductName = "Foxtrot RPA"

			strText = mobjProject.FullPath

			' Refills the combo with every non-error task across all task groups, each tagged with
			' its ID. Every standard task is selected as it is added, so the last standard task
			' ends up selected and stored in mintStartUpID. For example, Main (standard), OnError
			' (error task) and Cleanup (standard) give two items, with Cleanup selected.
			If blnSetStartUpTask = True Then

				With mobjFormLayoutEngine
					Dim objCCheckbox As ccCheckbox
					Dim cCMBOStartUpTask As ccCombo

					objCCheckbox = DirectCast(.Control(mstrKEY_CHECK_STARTUPTASK), ccCheckbox)
					objCCheckbox.Checked = False
					objCCheckbox = Nothing

					cCMBOStartUpTask = DirectCast(.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo)
					cCMBOStartUpTask.Clear()

					For Each objTaskGroup As CTaskGroup In mobjProject.TaskGroups
						For Each objTask As CTask In objTaskGroup.Tasks
							If objTask.IsErrorTask = False Then
								cCMBOStartUpTask.AddItem(objTask.TaskName, objTask.TaskId, False, False, "")
								If objTask.TaskType = genmTaskType.taskStandard Then
									cCMBOStartUpTask.SelectItemByTag(objTask.TaskId, True)
									mintStartUpID = objTask.TaskId
								End If
							End If
						Next
					Next

					' With two or more items the combo and the options header are shown. With one
					' item or none they are hidden and the startup ID becomes -1, so a single-task
					' botflow records no startup task.
					If cCMBOStartUpTask.Items.Count > 1 Then
						mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_STARTUPTASK, True)
						mobjFormLayoutEngine.SetCellVisibility(mstrKEY_HEADER_OPTIONS, True)
					Else
						mobjFormLayoutEngine.SetCellVisibility(mstrKEY_COMBO_STARTUPTASK, False)
						mobjFormLayoutEngine.SetCellVisibility(mstrKEY_HEADER_OPTIONS, False)
						mintStartUpID = -1
					End If

					cCMBOStartUpTask = Nothing
				End With

			End If


			' A failure to close only writes a trace line and does not fail the check.
			If mobjProject.CloseProject(False, False, False, False, False) = False Then
				If (mobjDiag IsNot Nothing) AndAlso (mobjDiag.IsTraceOn) Then
					mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "After successfully opening the job projedt '" & strText & "' Failed to Close.", 0, 0, False, genmTraceLineColor.tlcNormal, True, False, -1)
				End If
			End If

			' The textbox is replaced with the project's FullPath as the project reports it.
			mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Text = strText
		End With 'mobjProject

		blnRet = True

ExitFunction:
		On Error Resume Next
		Return blnRet
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Function

	''' <summary>
	''' Checks run in the order name, botflow, data, and each one is skipped if its control is
	''' missing. Within each, an empty value is rejected before the deeper check, and the first
	''' failure focuses its control and ends validation.
	''' </summary>
	Private Function Validation() As Boolean

		Dim blnRet As Boolean = False

		On Error GoTo ErrorHandler

		If (mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME) IsNot Nothing) Then
			If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Text.Trim = "" Then
				mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Focus()
				MsgBox("Please enter a name.", vbExclamation, "Warning")
				GoTo ExitFunction
			End If

			If Me.ValidateName = False Then
				mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Focus()
				MsgBox("Job Name '" & mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME).Text.Trim() & "' is in use.", vbExclamation, "Warning")
				GoTo ExitFunction
			End If
		End If

		If (mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT) IsNot Nothing) Then
			If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Text.Trim = "" Then
				mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Focus()
				MsgBox("Please enter a botflow path.", vbExclamation, "Warning")
				GoTo ExitFunction
			End If

			' ValidateProject(False) opens the botflow again but leaves the startup combo alone. A
			' missing file fails here with focus moved and no message.
			If Me.ValidateProject(False) = False Then
				mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PROJECT).Focus()
				GoTo ExitFunction
			End If
		End If

		If (mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_DATA) IsNot Nothing) Then
			If mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_DATA).Text.Trim = "" Then
				mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_DATA).Focus()
				MsgBox("Please enter a database path.", vbExclamation, "Warning")
				GoTo ExitFunction
			End If

			' ValidateData can change mvenmSourceDataType, and HandleOKClick does not touch it
			' afterwards.
			If Me.ValidateData() = False Then
				mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_DATA).Focus()
				MsgBox("The Database failed to open.", vbExclamation, "Warning")
				GoTo ExitFunction
			End If

		End If

		blnRet = True

ExitFunction:
		On Error Resume Next
		Return blnRet
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Function

	''' <summary>
	''' Routes the button bar's OK, Cancel and Help clicks. The Enter and Escape hotkeys arrive here
	''' through the same bar.
	''' </summary>
	Private Sub mobjFormLayoutEngine_ButtonBarItemClick(venmButton As CFormLayoutEngine.menmButtonBarButton, rectItemLoc As Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick

		On Error GoTo ErrorHandler

		Select Case venmButton
			Case CFormLayoutEngine.menmButtonBarButton.OK
				HandleOKClick()

			Case CFormLayoutEngine.menmButtonBarButton.Cancel
				HandleCancelClick()

			Case CFormLayoutEngine.menmButtonBarButton.Help
				HandleHelpClick()

		End Select

		On Error Resume Next
		Return
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Enables the startup combo when its checkbox is ticked and disables it when unticked. Other
	''' checkbox keys are ignored.
	''' </summary>
	Public Sub mobjFormLayoutEngine_CheckboxCheckedChanged(ByRef objSender As ccCheckbox, e As EventArgs, strKey As String) Handles mobjFormLayoutEngine.CheckboxCheckedChanged

		Dim ctlCboFilter As ccCombo

		On Error GoTo ErrorHandler


		ctlCboFilter = DirectCast(mobjFormLayoutEngine.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo)

		If ctlCboFilter IsNot Nothing Then

			Select Case strKey
				Case mstrKEY_CHECK_STARTUPTASK
					If objSender.Checked Then
						With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo)
							.Enabled = True
						End With
					Else
						With DirectCast(mobjFormLayoutEngine.Control(mstrKEY_COMBO_STARTUPTASK), ccCombo)
							.Enabled = False
						End With
					End If
			End Select

		End If

		On Error Resume Next
		Return
ErrorHandler:
		If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
			mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.tlcError, -1)
		End If

		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Each change of the botflow path re-opens the botflow through ValidateProject(True), which
	''' refills the startup-task combo and resets its checkbox.
	''' </summary>
	Public Sub mobjFormLayoutEngine_TextboxTextChanged(ByRef objSender As ucTextbox, e As EventArgs, strKey As String) Handles mobjFormLayoutEngine.TextboxTextChanged

		On Error GoTo ErrorHandler

		Select Case strKey
			Case mstrKEY_TEXTBOX_PROJECT
				Me.ValidateProject(True)
		End Select

		On Error Resume Next
		Return
ErrorHandler:
		If (mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn) Then
			mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description, 0, genmTraceLineColor.tlcError, -1)
		End If

		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' Maps the notice's result: OK opens the old botflow, Retry converts again, and anything else,
	''' including closing the window, cancels. Errors are logged and execution continues, so the
	''' close and dispose below still run.
	''' </summary>
	Private Sub mobjSession_ShowConvertProjectAgainNotice(ByRef venmProjectAlreadyConvertedResponse As genmProjectAlreadyConvertedNoticeResponse) Handles mobjProject.ShowConvertProjectAgainNotice
		Dim objNotice As frmConvertProjectAgainNotice = Nothing

		On Error GoTo ErrorHandler

		objNotice = New frmConvertProjectAgainNotice()
		With objNotice
			.FOXImage128x128 = My.Resources.RPA_128x128
			.MgrSession = mobjSession
			.AppIcon = Me.Icon
			.ShowDialog(Me)


			Select Case .DialogResult

				Case DialogResult.OK
					venmProjectAlreadyConvertedResponse = genmProjectAlreadyConvertedNoticeResponse.OpenOldBotflow

				Case DialogResult.Retry
					'this should be the "Convert Again" button
					venmProjectAlreadyConvertedResponse = genmProjectAlreadyConvertedNoticeResponse.ConvertAnother

				Case Else
					venmProjectAlreadyConvertedResponse = genmProjectAlreadyConvertedNoticeResponse.Cancel
			End Select
		End With

		On Error Resume Next
		If (objNotice IsNot Nothing) Then
			If objNotice.IsDisposed = False Then
				objNotice.Close()
				objNotice.Dispose()
			End If
			objNotice = Nothing
		End If

		Exit Sub
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub

	''' <summary>
	''' The left image depends on the source file type. blnOkayToProceed is True only when the
	''' notice returns OK, and the notice is closed and disposed afterwards.
	''' </summary>
	Private Sub mobjSession_ShowConvertProjectNotice(ByRef blnOkayToProceed As Boolean, venmProjectType As genmProjectReadType) Handles mobjProject.ShowConvertProjectNotice
		Dim objNotice As frmConvertProjectNotice = Nothing

		On Error GoTo ErrorHandler

		objNotice = New frmConvertProjectNotice()
		With objNotice
			If venmProjectType = genmProjectReadType.ProjectFileFSP Then
				.FSPImage128x128 = My.Resources.FSP_128x128
			Else
				.FSPImage128x128 = My.Resources.FOX_128x128
			End If
			.FOXImage128x128 = My.Resources.RPA_128x128
			.ArrowImage = My.Resources.FILECONVERSIONARROW_LIGHT
			.MgrSession = mobjSession
			.AppIcon = Me.Icon
			.ShowDialog(Me)

			If .DialogResult = System.Windows.Forms.DialogResult.OK Then
				blnOkayToProceed = True
			Else
				blnOkayToProceed = False
			End If
		End With

		On Error Resume Next
		If (objNotice IsNot Nothing) Then
			If objNotice.IsDisposed = False Then
				objNotice.Close()
				objNotice.Dispose()
			End If
			objNotice = Nothing
		End If

		Exit Sub
ErrorHandler:
		MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
		Resume Next
	End Sub


#End Region 'Functions

End Class
