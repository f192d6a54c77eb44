' A fixed-size preferences dialog that edits a working copy of the current user's preferences and
' writes them back only when OK succeeds. The caller sets Session (or ControlCore) before showing
' it; the setter copies the user's prefs into mobjTempUser and applies language and theme. On
' load, SwitchView builds the Running view through the layout engine, records which control edits
' which pref in mdictPrefControlsDictionary, and pushes the stored values into those controls.
' Switching views or pressing OK runs SaveSettings, which pulls control values back into
' mobjTempUser and empties the dictionary; SaveAll then copies mobjTempUser onto the session user
' and writes it. Layout-engine events arrive keyed by the control-name constants and are routed to
' Handle* methods that show, hide, lock or fill related controls.
Imports System.ComponentModel
Imports ValleMex
Imports FOXControls
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXLanguage
Imports FOXSession
Imports FOXThemes
Imports FOXWin32
Imports System.Collections.Generic

Public Class frmManagerPreferences

#Region " Private, Constant Variables "

	''' <summary>
	''' Views the dialog can show. Unknown is the starting value of mvenmCurrentView, so the first
	''' SwitchView(Running) is not skipped by its same-view check.
	''' </summary>
	Private Enum menmSettingsFormViews As Integer
		Unknown = 0
		Running = 2
	End Enum

	''' <summary>
	''' Nav bar item keys. ApplyLang registers the Running key, and ccNavBar1_ItemClicked maps a
	''' clicked key back to a view.
	''' </summary>
	Private Const mstrVIEWNAME_DATA As String = "Data"
	Private Const mstrVIEWNAME_EMAIL As String = "Email"
	Private Const mstrVIEWNAME_ERRORS As String = "Errors"
	Private Const mstrVIEWNAME_RUNNING As String = "Running"

	''' <summary>
	''' Keys the layout engine stores the Running view's controls under. The same strings come back
	''' as strKey in the engine's events and are passed to mobjFormLayoutEngine.Control to fetch the
	''' control.
	''' </summary>
	Private Const mstrRUNNINGVIEW_HEADER As String = "hdrRunningView"
	Private Const mstrRUNNINGVIEW_CHECK_AUTOARCH As String = "chkAutoArch"
	Private Const mstrRUNNINGVIEW_TEXTBOX_VALUE As String = "txtValue"
	Private Const mstrRUNNINGVIEW_COMBO_TIME As String = "cboTime"

	Private Const mstrDATAVIEW_HEADER_GENERAL As String = "hdrDataView_General"
	Private Const mstrDATAVIEW_LABEL_DEFAULTFILETYPE As String = "lblDataView_DefaultFileType"
	Private Const mstrDATAVIEW_COMBO_DEFAULTFILETYPE As String = "cboDataView_DefaultFileType"
	Private Const mstrDATAVIEW_HEADER_SQL As String = "hdrDataView_SQL"
	Private Const mstrDATAVIEW_LABEL_SQLSERVER As String = "lblDataView_SQLServer"
	Private Const mstrDATAVIEW_TEXTBOX_SQLSERVER As String = "txtDataView_SQLServer"
	Private Const mstrDATAVIEW_LABEL_SQLSERVER_NODROPDOWN As String = "lblDataView_SQLServerNoDropDown"
	Private Const mstrDATAVIEW_TEXTBOX_SQLSERVER_NODROPDOWN As String = "txtDataView_SQLServerNoDropDown"

	Private Const mstrDATAVIEW_LABEL_SQLSERVERTYPE As String = "lblDataView_SQLServerType"
	Private Const mstrDATAVIEW_COMBO_SQLSERVERTYPE As String = "txtDataView_SQLServerType"
	Private Const mstrDATAVIEW_LABEL_SQLPORT As String = "lblDataView_SQLPort"
	Private Const mstrDATAVIEW_TEXTBOX_SQLPORT As String = "txtDataView_SQLPort"
	Private Const mstrDATAVIEW_LABEL_SQLPORTMYSQL As String = "lblDataView_SQLPortMySql"
	Private Const mstrDATAVIEW_TEXTBOX_SQLPORTMYSQL As String = "txtDataView_SQLPortMySql"
	Private Const mstrDATAVIEW_LABEL_SQLAUTHENTICATION As String = "lblDataView_SQLAuthentication"
	Private Const mstrDATAVIEW_COMBO_SQLAUTHENTICATION As String = "cboDataView_SQLAuthentication"
	''' <summary>
	''' Tag values for the SQL authentication combo items. The handlers compare
	''' SelectedItemTag.ToString() with the SQL Server tag to decide whether the username row is
	''' shown.
	''' </summary>
	Private Const mstrDATAVIEW_COMBO_SQLAUTHENTICATION_WINDOWS As String = "Windows"
	Private Const mstrDATAVIEW_COMBO_SQLAUTHENTICATION_SQLSERVER As String = "SQL Server"
	Private Const mstrDATAVIEW_LABEL_SQLUSERNAME As String = "lblDataView_SQLUsername"
	Private Const mstrDATAVIEW_TEXTBOX_SQLUSERNAME As String = "txtDataView_SQLUsername"

	Private Const mstrDATAVIEW_GRID_SECTION As String = "SECTIONGRID"
	Private Const mstrDATAVIEW_GRID_SQLSERVER As String = "grdSqlServer"
	Private Const gstrDATAVIEW_GRIDHEADER_SQLSERVER As String = "SQL Server"
	Private Const mintDATAVIEW_GRID_HEIGHT As Integer = 72
	Private Const mintDATAVIEW_GRID_COLUMNWIDTH As Integer = 150
	Private Const mintDATAVIEW_GRID_MINCOLUMNWIDTH As Integer = 90

	Private Const mstrEMAILVIEW_HEADER_GENERAL As String = "hdrEmailView_General"
	Private Const mstrEMAILVIEW_LABEL_SMTPSERVER As String = "lblEmailView_SMTPServer"
	Private Const mstrEMAILVIEW_TEXTBOX_SMTPSERVER As String = "txtEmailView_STMPServer"
	Private Const mstrEMAILVIEW_LABEL_PORT As String = "lblEmailView_Port"
	Private Const mstrEMAILVIEW_TEXTBOX_PORT As String = "txtEmailView_Port"
	Private Const mstrEMAILVIEW_LABEL_USESSL As String = "lblEmailView_UseSSL"
	Private Const mstrEMAILVIEW_COMBO_USESSL As String = "cboEmailView_UseSSL"
	''' <summary>
	''' Tag values for the SSL combo items. The IMAP SSL combo reuses them, so both SSL combos carry
	''' the same "No"/"Yes" tags.
	''' </summary>
	Private Const mstrEMAILVIEW_COMBO_USESSL_NO As String = "No"
	Private Const mstrEMAILVIEW_COMBO_USESSL_YES As String = "Yes"
	Private Const mstrEMAILVIEW_LABEL_AUTHENTICATION As String = "lblEmailView_Authentication"
	Private Const mstrEMAILVIEW_COMBO_AUTHENTICATION As String = "cboEmailView_Authentication"
	Private Const mstrEMAILVIEW_COMBO_AUTHENTICATION_NO As String = "No"
	Private Const mstrEMAILVIEW_COMBO_AUTHENTICATION_YES As String = "Yes"
	Private Const mstrEMAILVIEW_LABEL_DISPLAYNAME As String = "lblEmailView_DisplayName"
	Private Const mstrEMAILVIEW_TEXTBOX_DISPLAYNAME As String = "txtEmailView_DisplayName"
	Private Const mstrEMAILVIEW_LABEL_EMAILADDRESS As String = "lblEmailView_EmailAddress"
	Private Const mstrEMAILVIEW_TEXTBOX_EMAILADDRESS As String = "txtEmailView_EmailAddress"
	Private Const mstrEMAILVIEW_LABEL_PASSWORD As String = "lblEmailView_Password"
	Private Const mstrEMAILVIEW_TEXTBOX_PASSWORD As String = "txtEmailView_Password"
	Private Const mstrEMAILVIEW_LABEL_PURPOSE As String = "lblEmailView_Purpose"
	Private Const mstrEMAILVIEW_COMBO_PURPOSE As String = "cboEmailView_Purpose"
	Private Const mstrEMAILVIEW_HEADER_SENDEMAIL As String = "hdrEmailView_SendEmail"
	Private Const mstrEMAILVIEW_HEADER_RECEIVEEMAIL As String = "hdrEmailView_ReceiveEmail"
	Private Const mstrEMAILVIEW_LABEL_IMAPSERVER As String = "lblEmailView_IMAPServer"
	Private Const mstrEMAILVIEW_TEXTBOX_IMAPSERVER As String = "txtEmailView_IMAPServer"
	Private Const mstrEMAILVIEW_LABEL_IMAPPORT As String = "lblEmailView_IMAPPort"
	Private Const mstrEMAILVIEW_TEXTBOX_IMAPPORT As String = "txtEmailView_IMAPPort"
	Private Const mstrEMAILVIEW_LABEL_IMAPSSL As String = "lblEmailView_IMAPSSL"
	Private Const mstrEMAILVIEW_COMBO_IMAPSSL As String = "cboEmailView_IMAPSSL"

	Private Const mstrERRORSVIEW_HEADER_DEFAULTS As String = "hdrErrorsView_Defaults"
	Private Const mstrERRORSVIEW_LABEL_ONERROR As String = "lblErrorsView_OnError"
	Private Const mstrERRORSVIEW_COMBO_ONERROR As String = "cboErrorsView_OnError"
	Private Const mstrERRORSVIEW_COMBO_ONERROR_RUNERRORTASK As String = "Run error task"
	Private Const mstrERRORSVIEW_COMBO_ONERROR_STOP As String = "Stop"
	Private Const mstrERRORSVIEW_COMBO_ONERROR_IGNOREANDCONTINUE As String = "Ignore and continue"

#End Region  ' Private, Constant Variables

#Region " Private, Form Variables "

	''' <summary>
	''' Set only by the Session setter. SaveAll, btnHelp_Click and both SQL server list refreshes
	''' read through it.
	''' </summary>
	Private mobjSession As FOXSession.CMgrSession = Nothing
	''' <summary>
	''' Source of Lang lookups used when building views and applying text. Either setter must run
	''' before Load, because SwitchView reaches AddControls_RunningView, which calls Lang on it.
	''' </summary>
	Private mobjControlCore As FOXSession.IControlCore = Nothing
	Private mobjDiag As FOXDiag.CDiag = Nothing
	Private mobjMainImageList As System.Windows.Forms.ImageList = Nothing
  Private mobjTheme As FOXThemes.CTheme = Nothing
	''' <summary>
	''' Working copy of the preferences. Every control edit is read from and written to this object;
	''' the session user changes only when SaveAll copies it across.
	''' </summary>
	Private mobjTempUser As FOXCore.CUser = Nothing
	Private mobjFTWin32 As FOXWin32.CWin32Helper = Nothing
	''' <summary>
	''' Created only in the Session setter from the session's DLLChecker;
	''' Handle_RefreshSQLServerList depends on it.
	''' </summary>
	Private mobjDataImportFromDB As FOXCore.CDataImportDBServices
	''' <summary>
	''' Declared WithEvents so its checkbox, combo and textbox events reach the handlers at the end
	''' of the class, which dispatch on the control key.
	''' </summary>
	Private WithEvents mobjFormLayoutEngine As FOXControls.CFormLayoutEngine = Nothing
	''' <summary>
	''' Maps each live preference control to the pref type it edits. AddControls_RunningView fills
	''' it; LoadPrefsFromDictionary and SaveSettings walk it, picking the transfer by the control's
	''' runtime type.
	''' </summary>
	Private mdictPrefControlsDictionary As Dictionary(Of Object, FOXEnum.genmFTO)
	''' <summary>
	''' View currently shown. SwitchView updates it after saving the old view, and btnHelp_Click
	''' reads it.
	''' </summary>
	Private mvenmCurrentView As menmSettingsFormViews = menmSettingsFormViews.Unknown

#End Region ' Private, Form Variables

#Region " Public Functions "

	''' <summary>
	''' Wires the form to a control core instead of a full session. The Win32 helper and current
	''' user are still taken by casting the value to CMgrSession, and mobjSession and
	''' mobjDataImportFromDB stay unset on this path.
	''' </summary>
	Public WriteOnly Property ControlCore() As FOXSession.IControlCore
		Set(ByVal value As IControlCore)
			' With this pattern a failing statement is logged by the handler and Resume Next
			' carries on at the following statement, so later steps still run after one fails.
			On Error GoTo ErrorHandler

			mobjControlCore = value
			If mobjControlCore Is Nothing Then Exit Property

			With mobjControlCore
				mobjDiag = .Diagnostics
				mobjTheme = .Theme
				mobjMainImageList = .MainImageList
			End With

			' When value is not a CMgrSession this cast raises; the handler logs it and resumes,
			' leaving the Win32 helper unset.
			mobjFTWin32 = CType(value, FOXSession.CMgrSession).FTWin32Helper
			' Copies the user's prefs into the temporary user, so nothing the dialog does touches
			' the live user until SaveAll.
			mobjTempUser.FTOPrefs.Copy(CType(value, FOXSession.CMgrSession).CurrentUser.FTOPrefs)

			With mobjFormLayoutEngine
				.ControlCore = mobjControlCore
			End With

			With ccNavBar1
				.Theme = mobjTheme
				.MainImageList = mobjMainImageList
			End With

			With btnOK
				.MainImageList = mobjMainImageList
				.Theme = mobjTheme
			End With

			With btnCancel
				.MainImageList = mobjMainImageList
				.Theme = mobjTheme
			End With

			With btnHelp
				.MainImageList = mobjMainImageList
				.Theme = mobjTheme
			End With

			' Language and theme run last, once the image list and theme have been handed to the
			' nav bar and buttons.
			ApplyLang()
			ApplyTheme()

			' Switches off the handler before leaving, so nothing on the exit path can jump back
			' into ErrorHandler.
			On Error Resume Next
			Exit Property

		ErrorHandler:

			Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			Resume Next

		End Set
	End Property

	''' <summary>
	''' Preferred setter: the session also serves as the control core, and it supplies the data
	''' import services that the SQL server list needs.
	''' </summary>
	Public WriteOnly Property Session() As FOXSession.CMgrSession
		Set(ByVal value As FOXSession.CMgrSession)
			On Error GoTo ErrorHandler

			mobjSession = value
			' Assigned before the Nothing check, so setting Nothing clears both references before
			' the setter exits.
			mobjControlCore = mobjSession
			If mobjSession Is Nothing Then Exit Property

			With mobjSession
				mobjDiag = .Diag
				mobjTheme = .Theme
				mobjMainImageList = .MainImageList
				mobjFTWin32 = .FTWin32Helper
			End With

			' Same copy as in ControlCore: the dialog edits only mobjTempUser from here on.
			mobjTempUser.FTOPrefs.Copy(mobjSession.CurrentUser.FTOPrefs)

			' Only this setter creates the import service; Handle_RefreshSQLServerList exits early
			' when mobjSession is Nothing.
			mobjDataImportFromDB = New FOXCore.CDataImportDBServices(mobjSession.DLLChecker)

			With mobjFormLayoutEngine
				.ControlCore = mobjSession
			End With

			With ccNavBar1
				.Theme = mobjTheme
				.MainImageList = mobjMainImageList
			End With

			With btnOK
				.MainImageList = mobjMainImageList
				.Theme = mobjTheme
			End With

			With btnCancel
				.MainImageList = mobjMainImageList
				.Theme = mobjTheme
			End With

			With btnHelp
				.MainImageList = mobjMainImageList
				.Theme = mobjTheme
			End With

			ApplyLang()
			ApplyTheme()

			On Error Resume Next
			Exit Property

		ErrorHandler:

			Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			Resume Next

		End Set
	End Property

#End Region  ' Public Functions

#Region " AddControls, Apply, Clear Functions "

	''' <summary>
	''' Builds the form's fixed layout and the objects both setters rely on. The layout engine and
	''' temporary user must exist here, since each setter dereferences them.
	''' </summary>
	Public Sub New()
		Dim lngPos As Integer = 0
		On Error GoTo ErrorHandler

		InitializeComponent()

		mobjFormLayoutEngine = New CFormLayoutEngine()

		mobjTempUser = New FOXCore.CUser()                  ' Needed because do not want to reference session yet
		' Prefs are initialised for the product and then emptied; a setter later fills them by
		' copying from the current user.
		mobjTempUser.InitializePrefs(genmProduct.defProd_FoxHub)
		mobjTempUser.FTOPrefs.Clear()

		Me.ClientSize = New Size(900, 660)
		Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.ShowInTaskbar = False
		Me.StartPosition = Windows.Forms.FormStartPosition.CenterParent
		Me.AcceptButton = btnOK
		Me.CancelButton = btnCancel
		' Default result is Cancel, so closing the dialog any way other than a successful OK
		' reports Cancel.
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

		With pnlButtons
			.TabStop = False
			' Button bar spans the full width along the bottom, as tall as one standard button.
			.SetBounds(0, Me.ClientSize.Height - btnCancel.StandardHeight, Me.ClientSize.Width, btnCancel.StandardHeight)
			.Anchor = CType((AnchorStyles.Right Or AnchorStyles.Bottom) Or AnchorStyles.Left Or AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		End With

		With btnCancel
			.TabStop = False
			.Text = "Cancel"
			' Cancel is flush with the bar's right edge and OK sits directly to its left.
			.SetBounds(pnlButtons.Width - .StandardWidth, 0, .StandardWidth, .StandardHeight)
			.Anchor = CType((AnchorStyles.Right Or AnchorStyles.Top) Or AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		End With

		With btnOK
			.TabStop = False
			.Text = "OK"
			.UseAcceptButtonColors = True
			.SetBounds(btnCancel.Left - .StandardWidth, 0, .StandardWidth, .StandardHeight)
			.Anchor = CType((AnchorStyles.Right Or AnchorStyles.Top) Or AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
		End With

		With btnHelp
			.TabStop = False
			.Text = ""
			' Help is a square whose side equals the bar height, pinned to the left.
			.SetBounds(0, 0, pnlButtons.Height, pnlButtons.Height)
			.Anchor = CType(AnchorStyles.Left Or AnchorStyles.Top, System.Windows.Forms.AnchorStyles)
		End With

		With ccNavBar1
			.ShowHeader = True
			.HeaderText = "Views"
			.TabStop = False
			.ColorStyle = ValleMex.ccNavBar.genmNavBarColorStyle.defNavBarColorStyle_Accent
			' Nav bar is 125 wide and runs from the top down to the button bar.
			.SetBounds(0, 0, 125, pnlButtons.Top)
		End With

		With pnlHeader
			.TabStop = False

			lngPos = 30

			' Header starts at the nav bar's right edge; with a 900-wide client it is 900 - 125 =
			' 775 wide and 30 tall.
			Call .SetBounds(ccNavBar1.Right, 0, Me.ClientSize.Width - ccNavBar1.Right, lngPos)
		End With

		With lblViewName
			.Location = New System.Drawing.Point(8, 6)
		End With

		With pnlAccount
			.TabStop = False
			' The content panel fills what remains below the header and above the button bar.
			.SetBounds(pnlHeader.Left, pnlHeader.Bottom, pnlHeader.Width, pnlButtons.Top - pnlHeader.Bottom)
		End With

		With pnlRunning
			.TabStop = False
			' View panels share the content panel's bounds, so whichever one SwitchView makes
			' visible sits in the same place.
			.SetBounds(pnlAccount.Left, pnlAccount.Top, pnlAccount.Width, pnlAccount.Height)
		End With

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Runs after the caller has set Session or ControlCore, so Lang and the theme are already
	''' available.
	''' </summary>
	Private Sub frmManagerPreferences_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		On Error GoTo ErrorHandler

		' Creates the dictionary, which is Nothing until now; AddControls_RunningView adds to it
		' during the SwitchView call below.
		Call ClearPrefDictionary()

		Call SwitchView(menmSettingsFormViews.Running)

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Lays out the email account, send and receive settings in one column and places them on
	''' pnlEmail. Controls are created by key; no pref mappings are added to the dictionary here.
	''' </summary>
	Private Sub AddControls_EmailView()
		Dim strIconKey As String = String.Empty
		On Error GoTo ErrorHandler

		With mobjFormLayoutEngine
			' Reset discards the engine's previous layout, so each AddControls_* call starts from
			' an empty layout and rebuilt controls are new instances.
			.Reset()

			' === Column 1 === '
			' EMAIL
			With .AddSection().Column(1)
				' ACCOUNT
				.AddHeader(mstrEMAILVIEW_HEADER_GENERAL, mobjControlCore.Lang("PREFSFORM_EMAIL_ACCOUNT"))
				.AddLabelTextbox(mstrEMAILVIEW_LABEL_EMAILADDRESS, mobjControlCore.Lang("PREFSFORM_EMAIL_EMAIL") & ":", mstrEMAILVIEW_TEXTBOX_EMAILADDRESS, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Medium, , , , , , True)
				' The combo width is an Integer cast to the width enum rather than a named member.
				With .AddLabelCombo(mstrEMAILVIEW_LABEL_AUTHENTICATION, mobjControlCore.Lang("PREFSFORM_EMAIL_AUTHENICATION") & ":", mstrEMAILVIEW_COMBO_AUTHENTICATION, , CType(101, FOXControls.CLayoutControl.genmLayoutWidth_Combo))
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_AUTHENICATION_NO"), mstrEMAILVIEW_COMBO_AUTHENTICATION_NO)
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_AUTHENICATION_YES"), mstrEMAILVIEW_COMBO_AUTHENTICATION_YES)
				End With
				With .AddLabelTextbox(mstrEMAILVIEW_LABEL_PASSWORD, mobjControlCore.Lang("PREFSFORM_EMAIL_PASSWORD") & ":", mstrEMAILVIEW_TEXTBOX_PASSWORD, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Medium, , , , , , True)
					.UseSystemPasswordChar = True
				End With

				With .AddLabelCombo(mstrEMAILVIEW_LABEL_PURPOSE, mobjControlCore.Lang("PREFSFORM_EMAIL_PURPOSE") & ":", mstrEMAILVIEW_COMBO_PURPOSE, , CType(102, FOXControls.CLayoutControl.genmLayoutWidth_Combo))
					' Purpose items carry genmEmailAccountPurpose values as tags, whereas the
					' yes/no combos carry strings.
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_PURPOSE_SENDRECEIVE"), genmEmailAccountPurpose.defEmailAccountPurpose_SendReceive)
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_PURPOSE_SENDONLY"), genmEmailAccountPurpose.defEmailAccountPurpose_SendOnly)
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_PURPOSE_RECEIVEONLY"), genmEmailAccountPurpose.defEmailAccountPurpose_ReceiveOnly)
				End With

				' SEND EMAIL
				If Not mobjTheme.IsThemeDark Then
					' Icon colour is the opposite of the theme: dark icons on a light theme, light
					' icons on a dark one.
					strIconKey = "ACTIONDARK_EMAIL"
				Else
					strIconKey = "ACTIONLIGHT_EMAIL"
				End If

				.AddHeader(mstrEMAILVIEW_HEADER_SENDEMAIL, mobjControlCore.Lang("PREFSFORM_EMAIL_SENDEMAIL"), strIconKey)
				.AddLabelTextbox(mstrEMAILVIEW_LABEL_DISPLAYNAME, mobjControlCore.Lang("PREFSFORM_EMAIL_NAME") & ":", mstrEMAILVIEW_TEXTBOX_DISPLAYNAME, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Medium, , , , , , True)
				.AddLabelTextbox(mstrEMAILVIEW_LABEL_SMTPSERVER, mobjControlCore.Lang("PREFSFORM_EMAIL_SERVER") & ":", mstrEMAILVIEW_TEXTBOX_SMTPSERVER, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Medium, , , , , , True)
				With .AddLabelTextbox(mstrEMAILVIEW_LABEL_PORT, mobjControlCore.Lang("PREFSFORM_EMAIL_PORT") & ":", mstrEMAILVIEW_TEXTBOX_PORT, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Numeric, , , , , , True)
					.AddSpinButtons(1, 1000000000, 1)
				End With
				With .AddLabelCombo(mstrEMAILVIEW_LABEL_USESSL, mobjControlCore.Lang("PREFSFORM_EMAIL_SSL") & ":", mstrEMAILVIEW_COMBO_USESSL, , CType(101, FOXControls.CLayoutControl.genmLayoutWidth_Combo))
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_SSL_NO"), mstrEMAILVIEW_COMBO_USESSL_NO)
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_SSL_YES"), mstrEMAILVIEW_COMBO_USESSL_YES)
				End With

				' RECEIVE EMAIL
				If Not mobjTheme.IsThemeDark Then
					strIconKey = "ACTIONDARK_GETEMAIL"
				Else
					strIconKey = "ACTIONLIGHT_GETEMAIL"
				End If

				.AddHeader(mstrEMAILVIEW_HEADER_RECEIVEEMAIL, mobjControlCore.Lang("PREFSFORM_EMAIL_RECEIVEEMAIL"), strIconKey)
				.AddLabelTextbox(mstrEMAILVIEW_LABEL_IMAPSERVER, mobjControlCore.Lang("PREFSFORM_EMAIL_SERVER") & ":", mstrEMAILVIEW_TEXTBOX_IMAPSERVER, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Medium, , , , , , True)
				With .AddLabelTextbox(mstrEMAILVIEW_LABEL_IMAPPORT, mobjControlCore.Lang("PREFSFORM_EMAIL_PORT") & ":", mstrEMAILVIEW_TEXTBOX_IMAPPORT, , , , FOXControls.CLayoutControl.genmLayoutWidth_Textbox.Numeric, , , , , , True)
					.AddSpinButtons(1, 1000000000, 1)
				End With
				With .AddLabelCombo(mstrEMAILVIEW_LABEL_IMAPSSL, mobjControlCore.Lang("PREFSFORM_EMAIL_SSL") & ":", mstrEMAILVIEW_COMBO_IMAPSSL, , CType(101, FOXControls.CLayoutControl.genmLayoutWidth_Combo))
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_SSL_NO"), mstrEMAILVIEW_COMBO_USESSL_NO)
					.AddItem(mobjControlCore.Lang("PREFSFORM_EMAIL_SSL_YES"), mstrEMAILVIEW_COMBO_USESSL_YES)
				End With
			End With

			' Display places the laid-out controls on the target panel; the other AddControls_*
			' methods end the same way with their own panel.
			Call .Display(pnlEmail)
		End With

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Lays out the errors view, which has only a header, and places it on pnlErrors.
	''' </summary>
	Private Sub AddControls_ErrorsView()
		On Error GoTo ErrorHandler

		With mobjFormLayoutEngine
			.Reset()

			' === Column 1 === '
			With .AddSection().Column(1)
				.AddHeader(mstrERRORSVIEW_HEADER_DEFAULTS, mobjControlCore.Lang("PREFSFORM_ERRORS_DEFAULTS"))
			End With

			Call .Display(pnlErrors)
		End With

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Builds the Running view: one row with an auto-archive checkbox, a numeric amount and a
	''' time-unit combo, each tied to an FH_RUNNING pref.
	''' </summary>
	Private Sub AddControls_RunningView()
		Dim objControl As Object = New Object()
		On Error GoTo ErrorHandler

		With mobjFormLayoutEngine
			.Reset()

			' === Column 1 === '
			' RUNNING
			With .AddSection().Column(1)
				.AddHeader(mstrRUNNINGVIEW_HEADER, mobjControlCore.Lang("FORM_MGR_PREFS_RUNNING_RUNNING"))
				' One call creates three controls in a single row, each reachable by its own key
				' through mobjFormLayoutEngine.Control.
				.AddCheckTextboxCombo(mstrRUNNINGVIEW_CHECK_AUTOARCH, mobjControlCore.Lang("FORM_MGR_PREFS_RUNNING_AUTOARCH"), mstrRUNNINGVIEW_TEXTBOX_VALUE, CLayoutControl.genmLayoutWidth_Textbox.Numeric, , mstrRUNNINGVIEW_COMBO_TIME, CType(102, CLayoutControl.genmLayoutWidth_Combo), 100)
				With CType(mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_COMBO_TIME), CCCombo)
					' Tags are stored as Integer values of genmMgrTimeUnit.
					' HandleRunningViewTimeChange reads them back as that enum, and
					' LoadPrefsFromDictionary selects an item by the stored pref value.
					.AddItem(mobjControlCore.Lang("GENERAL_TIME_IMMEDIATE"), CInt(genmMgrTimeUnit.defMgrTimeUnit_Immediate))
					.AddItem(mobjControlCore.Lang("GENERAL_TIME_DAYS"), CInt(genmMgrTimeUnit.defMgrTimeUnit_Days))
					.AddItem(mobjControlCore.Lang("GENERAL_TIME_HOURS"), CInt(genmMgrTimeUnit.defMgrTimeUnit_Hours))
					.AddItem(mobjControlCore.Lang("GENERAL_TIME_MINUTES"), CInt(genmMgrTimeUnit.defMgrTimeUnit_Minutes))
				End With
			End With

			objControl = CType(mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_CHECK_AUTOARCH), ValleMex.CCCheckbox)
			' Dictionary.Add raises on a duplicate key. SwitchView calls SaveSettings first, and
			' SaveSettings ends with ClearPrefDictionary, so the dictionary is empty when these
			' three adds run.
			mdictPrefControlsDictionary.Add(objControl, genmFTO.defPref_FH_RUNNING_AUTOARCH)

			objControl = CType(mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_TEXTBOX_VALUE), ValleMex.ucTextbox)
			mdictPrefControlsDictionary.Add(objControl, genmFTO.defPref_FH_RUNNING_AUTOARCHTIMER)

			objControl = CType(mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_COMBO_TIME), ValleMex.CCCombo)
			mdictPrefControlsDictionary.Add(objControl, genmFTO.defPref_FH_RUNNING_AUTOARCHTIMERUNIT)

			' Display comes after the dictionary is filled; SwitchView then calls
			' LoadPrefsFromDictionary to put the stored values into these controls.
			Call .Display(pnlRunning)
		End With

		On Error Resume Next
		objControl = Nothing
		Exit Sub

	ErrorHandler:

		' Trace logging is skipped when diagnostics are missing or tracing is off; the print below
		' always runs.
		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then
				Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			End If
		End If

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Sets the window title, nav bar header, nav item and button captions from language keys. It
	''' needs mobjControlCore, which is why only the setters call it.
	''' </summary>
	Private Sub ApplyLang()
		On Error GoTo ErrorHandler

		Me.Text = mobjControlCore.Lang("FORM_MGR_PREFS_TITLEBARTEXT")

		With ccNavBar1
			.HeaderText = mobjControlCore.Lang("FORM_MGR_PREFS_VIEWS")

			' The only nav item; its key is what ccNavBar1_ItemClicked compares and SwitchView
			' selects.
			.AddItem(mstrVIEWNAME_RUNNING, ValleMex.ccNavBar.genmNavBarItemType.defNavBarType_Manual, mobjControlCore.Lang("FORM_MGR_PREFS_RUNNING_RUNNING"), Nothing)
		End With

		btnOK.Text = mobjControlCore.Lang("GENERAL_BUTTON_OK")
		btnCancel.Text = mobjControlCore.Lang("GENERAL_BUTTON_CANCEL")

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Applies theme colours to the form, header, every view panel and the button bar.
	''' </summary>
	Private Sub ApplyTheme()
		Dim strIconKey As String = String.Empty
		On Error GoTo ErrorHandler

		' No theme means the designer colours stay as they are.
		If mobjTheme Is Nothing Then Exit Sub

		With mobjTheme
			Me.BackColor = .FormBackcolor

			pnlHeader.BackColor = .SecondaryHeaderBackcolor
			lblViewName.ForeColor = .SecondaryHeaderForecolor

			' Content panels copy the form colour just set above, so the views blend with the form
			' background.
			pnlAccount.BackColor = Me.BackColor
			pnlData.BackColor = Me.BackColor
			pnlEmail.BackColor = Me.BackColor
			pnlErrors.BackColor = Me.BackColor
			pnlRunning.BackColor = Me.BackColor

			pnlButtons.BackColor = .ButtonBarBackcolor

			' button bar
			With btnHelp
        .IconKey = "HELP_LIGHT"
			End With

			' OK is painted with the button bar colour, which lets the accept-button colours set
			' in the constructor stand out against it.
			btnOK.BackColor = .ButtonBarBackcolor
		End With

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then
				Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			End If
		End If

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Empties the old mapping and starts a fresh dictionary, which drops the references to
	''' controls from the previous layout.
	''' </summary>
	Private Sub ClearPrefDictionary()
		On Error GoTo ErrorHandler

		If Not mdictPrefControlsDictionary Is Nothing Then
			mdictPrefControlsDictionary.Clear()
		End If

		' After the first call the field is never Nothing, so SaveSettings' early exit applies
		' only before Load has run.
		mdictPrefControlsDictionary = New Dictionary(Of Object, FOXEnum.genmFTO)()

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then
				Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			End If
		End If

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

#End Region ' AddControls, Apply, Clear Functions

#Region " Handle Functions "

	''' <summary>
	''' Fills the SQL server grid from the comma-separated list returned by the import service, then
	''' hands the grid contents to the server textbox as its dropdown.
	''' </summary>
	Private Sub Handle_RefreshSQLServerList()
		Dim strServerList As String = String.Empty
		Dim i As Integer = 1
		Dim strServerName As String = String.Empty
		Dim strSelectedItem As String = String.Empty
		Dim objCurrentCursor As System.Windows.Forms.Cursor = System.Windows.Forms.Cursor.Current
		On Error GoTo ErrorHandler

		' Requires the Session setter, since mobjDataImportFromDB exists only on that path.
		If mobjSession Is Nothing Then Exit Sub
		' Pending UI messages are processed before the wait cursor is shown and the slow server
		' lookup starts.
		Application.DoEvents()
		Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

		' Returns one string with server names separated by commas.
		strServerList = mobjDataImportFromDB.Get_ServerLists(genmDataSourceType.defDataSourceType_SQLServer)

		If Not mobjFormLayoutEngine Is Nothing Then
			If Not mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER) Is Nothing Then
				With CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER), ValleMex.ucGrid)
					Call .RemoveAllRows()
					' Walks the string one character at a time, starting new rows at commas. For
					' "A,B": i=1 builds "A", i=2 (comma) adds row "A", i=3 builds "B", i=4 is past
					' the length 3 so row "B" is added and the loop ends.
					Do
						If i <= Len(strServerList) Then
							If Mid(strServerList, i, 1) = "," Then
								Call .AddRow()
								Call .SetCellText(.RowCount, 1, strServerName)
								Call .SetRowTag(.RowCount, strServerName)
								strServerName = ""
							Else
								strServerName = strServerName & Mid(strServerList, i, 1)
							End If
						Else
							' The final name is added once the end is passed, so an empty list
							' still yields one empty row and a trailing comma yields an empty last
							' row.
							Call .AddRow()
							Call .SetCellText(.RowCount, 1, strServerName)
							Call .SetRowTag(.RowCount, strServerName)
							strServerName = ""
							Exit Do
						End If
						i = i + 1
					Loop
				End With
			End If
		End If

		' The dropdown shows what the grid now holds.
		With CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER), ValleMex.ucTextbox)
			.DropdownGridContents = CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER), ValleMex.ucGrid).GridContents
		End With

		On Error Resume Next
		' Restores whatever cursor was current on entry rather than the default cursor.
		Windows.Forms.Cursor.Current = objCurrentCursor
		Application.DoEvents()
		Exit Sub

	ErrorHandler:

		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then
				Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			End If
		End If
    Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)

    Resume Next
	End Sub

	''' <summary>
	''' Shows the password row only when the authentication combo's tag is "Yes"; any other tag
	''' hides it.
	''' </summary>
	Private Sub HandleEmailAuthenticationTypeChange(ByRef objSender As CCCombo)
		Dim blnState As Boolean = False
		On Error GoTo ErrorHandler

		' Compared as a string, so the tag must be one of the string constants the combo's items
		' were given.
		If objSender.SelectedItemTag.ToString() = mstrEMAILVIEW_COMBO_AUTHENTICATION_YES Then blnState = True

		mobjFormLayoutEngine.SetCellVisibility(mstrEMAILVIEW_TEXTBOX_PASSWORD, blnState)

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Locks the amount box and unit combo while the auto-archive checkbox is clear and unlocks
	''' them when it is checked.
	''' </summary>
	Private Sub HandleRunningViewCheckChange(ByVal strKey As String, ByVal blnChecked As Boolean)


		On Error GoTo ErrorHandler
		If Not mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_TEXTBOX_VALUE) Is Nothing Then
			' The combo is touched only when the textbox exists, because its check is nested
			' inside the textbox's.
			CType(mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_TEXTBOX_VALUE), ValleMex.ucTextbox).Locked = Not blnChecked

			If Not mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_COMBO_TIME) Is Nothing Then
				CType(mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_COMBO_TIME), ValleMex.CCCombo).Locked = Not blnChecked
			End If
		End If

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then
				Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			End If
		End If

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Disables the amount box when the unit is Immediate and enables it for Days, Hours or
	''' Minutes.
	''' </summary>
	Private Sub HandleRunningViewTimeChange(ByRef objSender As CCCombo)
		Dim blnEnable As Boolean = True
		On Error GoTo ErrorHandler

		'CHECK CURRENT OBJECT VALUE, ENABLE CONTROL ACCORDING TO CURRENT VALUE
		If DirectCast(objSender.SelectedItemTag, genmMgrTimeUnit) = genmMgrTimeUnit.defMgrTimeUnit_Immediate Then blnEnable = False

		' Uses Enabled, not Locked, so it works alongside HandleRunningViewCheckChange's lock
		' state rather than overwriting it.
		mobjFormLayoutEngine.Control(mstrRUNNINGVIEW_TEXTBOX_VALUE).Enabled = blnEnable

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Swaps the SQL connection rows between the MySQL set and the SQL Server set, then decides
	''' whether the username row shows.
	''' </summary>
	Private Sub HandleSQLServerTypeChange(ByRef objSender As CCCombo)
		Dim blnState As Boolean = False
		On Error GoTo ErrorHandler

		' MySQL shows the MySQL port and the server box without a dropdown, and hides
		' authentication, the SQL port and the dropdown server box; blnState stays False, so the
		' username row is hidden.
		If CType(objSender.SelectedItemTag, Integer) = genmDataSourceType.defDataSourceType_MySql Then
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_COMBO_SQLAUTHENTICATION, False)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLPORT, False)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLPORTMYSQL, True)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLSERVER, False)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLSERVER_NODROPDOWN, True)
		Else
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_COMBO_SQLAUTHENTICATION, True)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLPORT, True)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLPORTMYSQL, False)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLSERVER, True)
			mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLSERVER_NODROPDOWN, False)
			' For SQL Server the username row follows the current authentication choice: shown
			' only when its tag is "SQL Server".
			If CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_COMBO_SQLAUTHENTICATION), CCCombo).SelectedItemTag.ToString() = mstrDATAVIEW_COMBO_SQLAUTHENTICATION_SQLSERVER Then blnState = True
		End If

		' HANDLE COMBO CHANGE
		mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLUSERNAME, blnState)

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Shows the username row only when the authentication combo is set to SQL Server
	''' authentication.
	''' </summary>
	Private Sub HandleSQLServerAuthTypeChange(ByRef objSender As CCCombo)
		Dim blnState As Boolean = False
		On Error GoTo ErrorHandler

		If objSender.SelectedItemTag.ToString() = mstrDATAVIEW_COMBO_SQLAUTHENTICATION_SQLSERVER Then blnState = True

		mobjFormLayoutEngine.SetCellVisibility(mstrDATAVIEW_TEXTBOX_SQLUSERNAME, blnState)

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Offers to fetch the server list when the user clicks the dropdown area of the server textbox
	''' while the grid is still empty.
	''' </summary>
	Private Sub HandleSQLServerMouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs)
		Dim lngXPos As Integer = 0
		On Error GoTo ErrorHandler

		' The dropdown area is taken as the rightmost square as wide as the box is tall: a 200 by
		' 24 box reacts to clicks at X of 176 or more.
		lngXPos = CType(sender, ValleMex.ucTextbox).Width - CType(sender, ValleMex.ucTextbox).Height

		If lngXPos <= e.X AndAlso Not mobjFormLayoutEngine Is Nothing AndAlso Not mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER) Is Nothing AndAlso Not mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER) Is Nothing Then
			' Asks only when the grid has no rows, so once a list is loaded the click passes
			' straight through.
			If CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER), ValleMex.ucGrid).RowCount = 0 Then
				Dim enmResult As MsgBoxResult = MsgBox("Would you like to see a list of available SQL servers?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Warning")

				If enmResult = MsgBoxResult.Yes Then
					Call Handle_RefreshSQLServerList()

					' After refreshing, the click is replayed on the server textbox so its
					' dropdown opens with the new rows.
					CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER), ValleMex.ucTextbox).ExecuteClick(sender, e)
				End If
			End If
		End If

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

#End Region  ' Handle Functions

#Region " Load / Save Functions "

	''' <summary>
	''' Pushes each mapped pref value from mobjTempUser into its control, choosing the transfer by
	''' the control's runtime type.
	''' </summary>
	Private Sub LoadPrefsFromDictionary()
		On Error GoTo ErrorHandler

		With mobjFormLayoutEngine

			For Each objPrefKVP As KeyValuePair(Of Object, FOXEnum.genmFTO) In mdictPrefControlsDictionary
				' CCCOMBO
				If TypeOf (objPrefKVP.Key) Is ValleMex.CCCombo Then
					' Selects the combo item whose tag matches the stored value.
					CType(objPrefKVP.Key, ValleMex.CCCombo).SelectItemByTag(mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value)

					' UCTEXTBOX
				ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ucTextbox Then
					CType(objPrefKVP.Key, ValleMex.ucTextbox).Text = mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value

					' CCCHECKBOX
				ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.CCCheckbox Then
					With CType(objPrefKVP.Key, ValleMex.CCCheckbox)
						' The box is set only when the stored value equals TrueTag or FalseTag;
						' any other value leaves the checkbox as it was.
						If .TrueTag.Equals(mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value) Then
							.Checked = True
						ElseIf .FalseTag.Equals(mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value) Then
							.Checked = False
						End If
					End With

					' UCRICHTEXTBOX
				ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ucRichTextbox Then
					With CType(objPrefKVP.Key, ValleMex.ucRichTextbox)
						.Rtf = mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value
					End With

					' CCSPEEDSLIDER
				ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ccSpeedSlider Then
					With CType(objPrefKVP.Key, ValleMex.ccSpeedSlider)
						If .IsOptionalControl Then
							' NO VALUE IN DB </Not Set>
							.Value = mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value
						Else
							' Non-optional sliders show the stored value plus one and SaveSettings
							' subtracts one, so a stored 2 shows as 3 and saves back as 2.
							.Value = CInt(mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).Value) + 1
						End If
					End With

					' UCPOWERGRID
				ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ucPowerGrid Then
					With objPrefKVP.Value

					End With
				End If
			Next
		End With

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Same parsing as Handle_RefreshSQLServerList, but it uses its own import service, shows
	''' progress in the server box, autosizes the grid and selects the first server found.
	''' </summary>
	Private Sub RefreshSQLServerList()
		Dim strServerList As String = String.Empty
		Dim i As Integer = 1
		Dim strServerName As String = String.Empty
		Dim objCurrentCursor As System.Windows.Forms.Cursor
		' Built from mobjSession.DLLChecker, so the Session setter must have run.
		Dim objDataImport As FOXCore.CDataImportDBServices = New FOXCore.CDataImportDBServices(mobjSession.DLLChecker)
		On Error GoTo ErrorHandler

		objCurrentCursor = System.Windows.Forms.Cursor.Current
		System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

		If Not mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER) Is Nothing Then
			' "Searching..." stays in the box while the lookup runs and is replaced once the grid
			' is filled.
			CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER), ValleMex.ucTextbox).Text = "Searching..."
		End If

		strServerList = objDataImport.Get_ServerLists(genmDataSourceType.defDataSourceType_SQLServer)

		If Not mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER) Is Nothing Then
			With CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER), ValleMex.ucGrid)
				' Redraw is switched off while rows are removed and added and switched back on
				' after autosizing, so the grid repaints once.
				.Redraw = False
				Call .RemoveAllRows()
				Do
					If i <= Len(strServerList) Then
						If Mid(strServerList, i, 1) = "," Then
							Call .AddRow()
							Call .SetRowTag(.RowCount, strServerName)
							Call .SetCellText(.RowCount, 1, strServerName)
							strServerName = ""
						Else
							strServerName = strServerName & Mid(strServerList, i, 1)
						End If
					Else
						Call .AddRow()
						Call .SetRowTag(.RowCount, strServerName)
						Call .SetCellText(.RowCount, 1, strServerName)
						strServerName = ""
						Exit Do
					End If
					i = i + 1
				Loop

				.AutosizeColumns()
				.Redraw = True
				Me.Refresh()
			End With
		End If

		If Not mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER) Is Nothing Then
			With CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_TEXTBOX_SQLSERVER), ValleMex.ucTextbox)
				.DropdownGridContents = CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER), ValleMex.ucGrid).GridContents
				' The box ends up showing row 1, column 1: for "A,B" that is "A".
				.Text = CType(mobjFormLayoutEngine.Control(mstrDATAVIEW_GRID_SQLSERVER), ValleMex.ucGrid).GetCellText(1, 1)
			End With
		End If

		On Error Resume Next
		System.Windows.Forms.Cursor.Current = objCurrentCursor

		Exit Sub

	ErrorHandler:

		If Not mobjDiag Is Nothing Then
			If mobjDiag.IsTraceOn Then
				Call mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
			End If
		End If

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' First flushes the shown view into the temporary user. Then it copies the temporary prefs
	''' onto the session user and writes them. No edit reaches the session user before this runs.
	''' False when a step here fails (e.g. no session user, as when only ControlCore was set).
	''' </summary>
	Private Function SaveAll() As Boolean
		On Error GoTo ErrorHandler

		Me.Cursor = Cursors.WaitCursor

		Call SaveSettings()

		With mobjSession.CurrentUser.FTOPrefs
			.Copy(mobjTempUser.FTOPrefs)

			Call .WriteAllPrefs(False, False, False, False, False)
		End With

		SaveAll = True

	ExitHandler:
		On Error Resume Next
		Me.Cursor = Cursors.Default

		Exit Function

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		' Resume ExitHandler skips the remaining steps, unlike the Resume Next used elsewhere, so
		' SaveAll = True is not reached while the cursor is still reset.
		Resume ExitHandler

	End Function

	''' <summary>
	''' Reverse of LoadPrefsFromDictionary: reads each mapped control and stores its value into
	''' mobjTempUser's matching pref, then empties the mapping.
	''' </summary>
	Private Sub SaveSettings()
		On Error GoTo ErrorHandler

		' Before Load the dictionary is Nothing, and there is nothing to save.
		If mdictPrefControlsDictionary Is Nothing Then Exit Sub

		With mobjFormLayoutEngine

			If Not mdictPrefControlsDictionary Is Nothing Then

				For Each objPrefKVP As KeyValuePair(Of Object, FOXEnum.genmFTO) In mdictPrefControlsDictionary
					' CCCOMBO
					If TypeOf (objPrefKVP.Key) Is ValleMex.CCCombo Then
						mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).SetValue(CType(objPrefKVP.Key, ValleMex.CCCombo).SelectedItemTag, True)

						' UCTEXTBOX
					ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ucTextbox Then
						mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).SetValue(CType(objPrefKVP.Key, ValleMex.ucTextbox).Text, True)

						' CCCHECKBOX
					ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.CCCheckbox Then
						' Stores the checkbox's tag for its current state rather than the Boolean,
						' matching the TrueTag/FalseTag comparison used when loading.
						mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).SetValue(CType(objPrefKVP.Key, ValleMex.CCCheckbox).CheckedValueTag, True)

						' UCRICHTEXTBOX
					ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ucRichTextbox Then

						mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).SetValue(CType(objPrefKVP.Key, ValleMex.ucRichTextbox).Rtf, True)

						' SPEEDSLIDER
					ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ccSpeedSlider Then
						With CType(objPrefKVP.Key, ValleMex.ccSpeedSlider)
							If CType(objPrefKVP.Key, ValleMex.ccSpeedSlider).IsOptionalControl Then
								mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).SetValue(.Value, True)
							Else
								' Undoes the plus one added on load for non-optional sliders.
								mobjTempUser.FTOPrefs.PrefByType(objPrefKVP.Value).SetValue(.Value - 1, True)
							End If
						End With

						' UCPOWERGRID
					ElseIf TypeOf (objPrefKVP.Key) Is ValleMex.ucPowerGrid Then
						With objPrefKVP.Value

						End With
					End If
				Next
			End If

			' The mapping is cleared once values are saved. The next AddControls_* call can then
			' register the rebuilt controls without duplicate keys, and a second SaveSettings
			' finds nothing left to save.
			Call ClearPrefDictionary()
		End With

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

#End Region  ' Load / Save Functions

#Region " Switch View Functions "

	''' <summary>
	''' Saves the current view, builds the requested one, shows its panel and loads its values, in
	''' that order.
	''' </summary>
	Private Sub SwitchView(ByVal venmNewView As menmSettingsFormViews)
		Static blnMVIEW_SWITCHING As Boolean = False
		On Error GoTo ErrorHandler

		If blnMVIEW_SWITCHING Then Exit Sub
		' Asking for the view already shown does nothing: nothing is saved and no controls are
		' rebuilt.
		If mvenmCurrentView = venmNewView Then Exit Sub
		blnMVIEW_SWITCHING = True     ' AVOIDS CIRCULAR CALLS

		' Saving must come before the rebuild, because Reset in AddControls_* replaces the
		' controls the dictionary points at.
		Call SaveSettings()
		mvenmCurrentView = venmNewView

		Select Case venmNewView
			Case menmSettingsFormViews.Running
				Call ccNavBar1.SelectItem(mstrVIEWNAME_RUNNING)
				lblViewName.Text = mobjControlCore.Lang("FORM_MGR_PREFS_RUNNING_RUNNING")
				Call AddControls_RunningView()
		End Select

		With pnlAccount
			.Visible = False
			.Enabled = False
		End With
		With pnlAccount
			.Visible = False
			.Enabled = False
		End With
		With pnlRunning
			' Only the panel of the current view is visible and enabled.
			.Visible = (mvenmCurrentView = menmSettingsFormViews.Running)
			.Enabled = (mvenmCurrentView = menmSettingsFormViews.Running)

		End With
		' Loading comes after the AddControls_* call has registered the new controls, so the new
		' view shows mobjTempUser's values, including any edits saved from the previous view.
		Call LoadPrefsFromDictionary()
		Call mobjFormLayoutEngine.RefreshDisplay()

		' Because the handler resumes at the next statement, this reset is still reached after a
		' failure earlier in the switch.
		blnMVIEW_SWITCHING = False

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

#End Region ' Switch View Functions

#Region " Validate Functions "

#End Region ' Validate Functions

#Region " Control Events "

	''' <summary>
	''' Returns True; blnValid is set True before anything could fail.
	''' </summary>
	Private Function Validation() As Boolean
		Dim blnValid As Boolean = False
		On Error GoTo ErrorHandler

		blnValid = True

		On Error Resume Next
		Validation = blnValid
		Exit Function

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next
	End Function

	''' <summary>
	''' Closes with Cancel. Edits live only in mobjTempUser, so the session user is left unchanged.
	''' </summary>
	Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
		On Error GoTo ErrorHandler

		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

		Me.Close()

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' SaveAll runs before the result is set to OK and the form closes; when it fails the form
	''' stays open.
	''' </summary>
	Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
		On Error GoTo ErrorHandler

		If Not SaveAll() Then Exit Sub

		Me.DialogResult = System.Windows.Forms.DialogResult.OK

		Me.Close()

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Every view opens the same overview page through the session, so this needs the Session
	''' setter.
	''' </summary>
	Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
		On Error GoTo ErrorHandler

		Select Case mvenmCurrentView
			Case Else
				Call mobjSession.ShowHelp("Preferences\Preferences_Overview.htm")

		End Select

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next
	End Sub

  ''' <summary>
  ''' Maps a nav bar key to its view; unknown keys are ignored.
  ''' </summary>
  Private Sub ccNavBar1_ItemClicked(ByVal strKey As String) Handles ccNavBar1.ItemClicked
    On Error GoTo ErrorHandler

    Select Case strKey
      Case mstrVIEWNAME_RUNNING : Call SwitchView(menmSettingsFormViews.Running)
    End Select

    On Error Resume Next
    Exit Sub

  ErrorHandler:

    Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
    Resume Next

  End Sub

	''' <summary>
	''' Routes checkbox changes by control key; only the auto-archive checkbox has a handler.
	''' </summary>
	Private Sub mobjFormLayoutEngine_CheckboxCheckedChanged(ByRef objSender As ValleMex.CCCheckbox, ByVal e As System.EventArgs, ByVal strKey As String) Handles mobjFormLayoutEngine.CheckboxCheckedChanged
		On Error GoTo ErrorHandler

		Select Case strKey
			Case mstrRUNNINGVIEW_CHECK_AUTOARCH
				Call HandleRunningViewCheckChange(strKey, objSender.Checked)

		End Select

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' Routes combo changes by key to the matching Handle* method; keys from every view share this
	''' one dispatch.
	''' </summary>
	Private Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ValleMex.CCCombo, ByVal strKey As String) Handles mobjFormLayoutEngine.ComboSelectionChanged
		On Error GoTo ErrorHandler

		Select Case strKey
			Case mstrDATAVIEW_COMBO_SQLAUTHENTICATION
				Call HandleSQLServerAuthTypeChange(objSender)
			Case mstrDATAVIEW_COMBO_SQLSERVERTYPE
				Call HandleSQLServerTypeChange(objSender)
			Case mstrEMAILVIEW_COMBO_AUTHENTICATION
				Call HandleEmailAuthenticationTypeChange(objSender)
			Case mstrRUNNINGVIEW_COMBO_TIME
				Call HandleRunningViewTimeChange(objSender)
		End Select

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	''' <summary>
	''' The server textbox's button reloads the SQL server list; a button from any other key is only
	''' logged.
	''' </summary>
	Private Sub mobjFormLayoutEngine_TextboxGenericButtonClicked(ByRef sender As ValleMex.ucTextbox, ByRef objClickedButton As ValleMex.CTextboxButton, ByVal strKey As String) Handles mobjFormLayoutEngine.TextboxGenericButtonClicked
		On Error GoTo ErrorHandler

		Select Case strKey
			Case mstrDATAVIEW_TEXTBOX_SQLSERVER
				Call RefreshSQLServerList()
			Case Else
				Call FOXDiag.modDiag.MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "Unexpected key -> (strKey='" & strKey & "')")

		End Select

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

	Private Sub mobjFormLayoutEngine_TextboxTextChanged(ByRef objSender As ValleMex.ucTextbox, ByVal e As System.EventArgs, ByVal strKey As String) Handles mobjFormLayoutEngine.TextboxTextChanged
		On Error GoTo ErrorHandler

		Select Case strKey

		End Select

		On Error Resume Next
		Exit Sub

	ErrorHandler:

		Call FOXDiag.modDiag.MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod(), Err.Number, Err.Description)
		Resume Next

	End Sub

#End Region ' Control Events

End Class ' frmManagerPreferences
