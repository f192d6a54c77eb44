' Modal dialog that edits one email alert account. A caller sets Session, then FormMode and either
' EmailAccount or the individual properties, shows the form, and reads the values back when
' DialogResult is OK. On Load, InitFormLayout builds every row through CFormLayoutEngine and
' LoadValues copies the private fields into those controls. The finish button runs Validation,
' then SaveValues copies the controls back into the same fields, which the property getters
' return. The test button repeats that validate-and-save path and passes a CEmailAlert built from
' the fields to frmHubEmailAccountTest. Each method logs errors through MyPrintErr and resumes at
' the statement after the failing one instead of aborting.
Imports FOXControls
Imports FOXEnum
Imports FOXHubAlerts
Imports FOXDiag
Imports ValleMex
Imports FOXClientLicense
Imports FOXSession

Public Class frmHubEmailAccount

#Region "DECLARATIONS"

#Region "BUSINESS LOGIC DECLARATIONS"

    ''' <summary>
    ''' Needed for language text, password encryption and the layout engine. The Session setter
    ''' fills it and copies the diagnostics, theme and image list below out of it.
    ''' </summary>
    Private mobjSession As CMgrSession = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As FOXThemes.CTheme = Nothing

#End Region

#Region "LAYOUT DECLARATIONS"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the engine's button bar, button,
    ''' combo and checkbox events. It is created in the constructor, so it already exists when the
    ''' Session setter hands it the session.
    ''' </summary>
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing

#End Region

#End Region

#Region "PRIVATE PROPERTY DECLARATIONS"

    ''' <summary>
    ''' Backs both EmailGUID and CEmailAlert.Letter. In add mode LoadValues overwrites it with a
    ''' newly generated GUID, which the caller can read back through EmailGUID.
    ''' </summary>
    Private mstrLetter As String = String.Empty
    Private mstrEmail As String = String.Empty
    ''' <summary>
    ''' Holds plain text after the EmailAccount setter decrypts it. After SaveValues with
    ''' authentication on, it holds encrypted text, so the EmailAccount getter then returns the
    ''' encrypted form, matching what the setter expects to decrypt.
    ''' </summary>
    Private mstrPassword As String = String.Empty
    ''' <summary>
    ''' Only changed by SaveValues when the purpose combo has a selected tag; otherwise it keeps the
    ''' caller's value or this initial one.
    ''' </summary>
    Private mvenmPurpose As genmEmailAccountPurpose = Nothing
    Private mstrDisplayName As String = String.Empty

    Private mstrSMTPServer As String = String.Empty
    ''' <summary>
    ''' Used only when the caller assigns nothing. LoadValues shows this port in both modes but, in
    ''' add mode, forces the SSL combo to No regardless of mblnSMTPSSL.
    ''' </summary>
    Private mstrSMTPPort As String = "25"
    Private mblnSMTPSSL As Boolean = False

    ''' <summary>
    ''' No control is built for the IMAP values, so they pass unchanged from the EmailAccount
    ''' setter, or from these initial values, to the getter.
    ''' </summary>
    Private mstrIMAPServer As String = String.Empty
    Private mstrIMAPPort As String = "993"
    Private mblnIMAPSSL As Boolean = True

    Private mstrNote As String = String.Empty
    ''' <summary>
    ''' Read only by LoadValues, which treats add mode specially and every other value as editing an
    ''' existing account.
    ''' </summary>
    Private mvenmFormMode As genmFormMode = Nothing
    Private mblnFromProjectProperties As Boolean = False

    ''' <summary>
    ''' Drives both password validation and password encryption. LoadValues forces it False in add
    ''' mode, and the authentication combo handler rewrites it on every selection change, before
    ''' SaveValues runs.
    ''' </summary>
    Private mblnRequireAuth As Boolean = True
    ''' <summary>
    ''' In add mode LoadValues resets this to False, whatever the caller set.
    ''' </summary>
    Private mblnSendAlerts As Boolean = False
    Private mstrAlertsTo As String = String.Empty
    Private mstrAlertsCC As String = String.Empty

#End Region

#Region "PRIVATE FIELD DECLARATIONS"

    ''' <summary>
    ''' Each key names one control or cell in the layout engine. LoadValues, SaveValues, Validation
    ''' and the event handlers fetch controls by these same strings, so a key must match the one
    ''' passed when InitFormLayout adds the row.
    ''' </summary>
    Private Const mstrKEY_HEADER_ACCOUNT As String = "hdrAccount"
    Private Const mstrKEY_LABEL_LETTER As String = "lblLetter"
    Private Const mstrKEY_COMBOBOX_LETTER As String = "cboLetter"
    Private Const mstrKEY_LABEL_EMAIL As String = "lblEmail"
    Private Const mstrKEY_TEXTBOX_EMAIL As String = "txtEmail"
    Private Const mstrKEY_LABEL_PASSWORD As String = "lblPassword"
    Private Const mstrKEY_TEXTBOX_PASSWORD As String = "txtPassword"

    Private Const mstrKEY_LABEL_PURPOSE As String = "lblPurpose"
    Private Const mstrKEY_COMBO_PURPOSE As String = "cboPurpose"

    Private Const mstrKEY_BUTTON_TESTSETTINGS As String = "btnTestSettings"

    Private Const mstrKEY_HEADER_SENDEMAIL As String = "hdrSendEmail"

    Private Const mstrKEY_LABEL_NAME As String = "lblName"
    Private Const mstrKEY_TEXTBOX_NAME As String = "txtName"

    Private Const mstrKEY_LABEL_SMTPSERVER As String = "lblSMTPServer"
    Private Const mstrKEY_TEXTBOX_SMTPSERVER As String = "txtSMTPServer"

    Private Const mstrKEY_LABEL_SMTPPORT As String = "lblSMTPPort"
    Private Const mstrKEY_TEXTBOX_SMTPPORT As String = "txtSMTPPort"

    Private Const mstrKEY_LABEL_SMTPSSL As String = "lblSMTPSSL"
    Private Const mstrKEY_COMBO_SMTPSSL As String = "cboSMTPSSL"

    Private Const mstrKEY_HEADER_RECEIVEEMAIL As String = "hdrReceiveEmail"

    Private Const mstrKEY_LABEL_IMAPSERVER As String = "lblIMAPServer"
    Private Const mstrKEY_TEXTBOX_IMAPSERVER As String = "txtIMAPServer"

    Private Const mstrKEY_LABEL_IMAPPORT As String = "lblIMAPPort"
    Private Const mstrKEY_TEXTBOX_IMAPPORT As String = "txtIMAPPort"

    Private Const mstrKEY_LABEL_IMAPSSL As String = "lblIMAPSSL"
    Private Const mstrKEY_COMBO_IMAPSSL As String = "cboIMAPSSL"

    Private Const mstrKEY_LABEL_AUTHENTICATION As String = "lblAuthentication"
    Private Const mstrKEY_COMBO_AUTHENTICATION As String = "cmbAuthentication"

    Private Const mstrKEY_HEADER_ALERTS As String = "hdrAlerts"
    Private Const mstrKEY_CHECKBOX_ALERTS As String = "chkAlerts"
    Private Const mstrKEY_LABEL_ALERTS_TO As String = "lblAlerts_To"
    Private Const mstrKEY_TEXTBOX_ALERTS_TO As String = "txtAlerts_To"
    Private Const mstrKEY_LABEL_ALERTS_CC As String = "lblAlerts_CC"
    Private Const mstrKEY_TEXTBOX_ALERTS_CC As String = "txtAlerts_CC"

#End Region

#Region "PUBLIC PROPERTIES"

    ''' <summary>
    ''' Must be assigned before EmailAccount and before the form loads. The EmailAccount setter
    ''' decrypts through this session's Core, and InitFormLayout reads language text and the theme
    ''' from it.
    ''' </summary>
    Public WriteOnly Property Session() As CMgrSession
        Set(ByVal objValue As CMgrSession)
            On Error GoTo ErrorHandler

            mobjSession = objValue

            ' Assigning Nothing stores it and returns early. The layout engine and the theme are
            ' then left untouched.
            If mobjSession Is Nothing Then Exit Property

            With mobjSession
                mobjDiag = .Diag
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
            End With

            'Assign our session to the layout engine
            mobjFormLayoutEngine.ControlCore = mobjSession

            ' Theming runs here rather than in the constructor because the theme only becomes
            ' available once a session is assigned.
            ApplyTheme()

            On Error Resume Next
            Exit Property
ErrorHandler:
            Dim lngErrorNumber As Integer = Err.Number
            Dim strErrorDesc As String = Err.Description
            MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Shares its field with CEmailAlert.Letter. After an add, it returns the GUID that LoadValues
    ''' generated.
    ''' </summary>
    Public Property EmailGUID As String
        Set(ByVal value As String)
            mstrLetter = value
        End Set
        Get
            Return mstrLetter
        End Get
    End Property

    Public Property Email As String
        Set(ByVal value As String)
            mstrEmail = value
        End Set
        Get
            Return mstrEmail
        End Get
    End Property

    Public Property Password As String
        Set(ByVal value As String)
            mstrPassword = value
        End Set
        Get
            Return mstrPassword
        End Get
    End Property

    Public Property Purpose As genmEmailAccountPurpose
        Set(ByVal value As genmEmailAccountPurpose)
            mvenmPurpose = value
        End Set
        Get
            Return mvenmPurpose
        End Get
    End Property

    Public Property DisplayName As String
        Set(ByVal value As String)
            mstrDisplayName = value
        End Set
        Get
            Return mstrDisplayName
        End Get
    End Property

    Public Property SMTPServer As String
        Set(ByVal value As String)
            mstrSMTPServer = value
        End Set
        Get
            Return mstrSMTPServer
        End Get
    End Property

    Public Property SMTPPort As String
        Set(ByVal value As String)
            mstrSMTPPort = value
        End Set
        Get
            Return mstrSMTPPort
        End Get
    End Property

    Public Property SMTPSSL As Boolean
        Set(ByVal value As Boolean)
            mblnSMTPSSL = value
        End Set
        Get
            Return mblnSMTPSSL
        End Get
    End Property

    Public Property IMAPServer As String
        Set(ByVal value As String)
            mstrIMAPServer = value
        End Set
        Get
            Return mstrIMAPServer
        End Get
    End Property

    Public Property IMAPPort As String
        Set(ByVal value As String)
            mstrIMAPPort = value
        End Set
        Get
            Return mstrIMAPPort
        End Get
    End Property

    Public Property IMAPSSL As Boolean
        Set(ByVal value As Boolean)
            mblnIMAPSSL = value
        End Set
        Get
            Return mblnIMAPSSL
        End Get
    End Property

    Public Property Note As String
        Set(ByVal value As String)
            mstrNote = value
        End Set
        Get
            Return mstrNote
        End Get
    End Property

    Public Property FormMode As genmFormMode
        Set(ByVal value As genmFormMode)
            mvenmFormMode = value
        End Set
        Get
            Return mvenmFormMode
        End Get
    End Property

    Public Property RequireAuth As Boolean
        Set(ByVal value As Boolean)
            mblnRequireAuth = value
        End Set
        Get
            Return mblnRequireAuth
        End Get
    End Property

    ''' <summary>
    ''' The setter copies every CEmailAlert field into the private fields and decrypts the password,
    ''' so Session must already be set. It writes no controls, so it must run before Load for
    ''' LoadValues to display the values.
    ''' </summary>
    Public Property EmailAccount As CEmailAlert
        Set(ByVal value As CEmailAlert)
            With value
                mstrLetter = .Letter
                mstrEmail = .Email
                mstrPassword = mobjSession.Core.Encryption.Decrypt(.Password)
                mvenmPurpose = .Purpose
                mstrDisplayName = .DisplayName

                mstrSMTPServer = .SMTPServer
                mstrSMTPPort = .SMTPPort
                mblnSMTPSSL = .SMTPSSL

                mstrIMAPServer = .IMAPServer
                mstrIMAPPort = .IMAPPort
                mblnIMAPSSL = .IMAPSSL

                mstrNote = .Note
                mblnFromProjectProperties = False

                mblnRequireAuth = .RequireAuth
                mblnSendAlerts = .SendAlerts
                mstrAlertsCC = .AlertsCC
                mstrAlertsTo = .AlertsTo
            End With
        End Set
        Get
            ' Builds a fresh CEmailAlert from the current fields on every call.
            ' FromProjectProperties is always False, and Password carries whatever mstrPassword
            ' holds at that moment.
            Return New CEmailAlert With {
                .Letter = mstrLetter,
                .Email = mstrEmail,
                .Password = mstrPassword,
                .Purpose = mvenmPurpose,
                .DisplayName = mstrDisplayName,
                .SMTPServer = mstrSMTPServer,
                .SMTPPort = mstrSMTPPort,
                .SMTPSSL = mblnSMTPSSL,
                .IMAPServer = mstrIMAPServer,
                .IMAPPort = mstrIMAPPort,
                .IMAPSSL = mblnIMAPSSL,
                .Note = mstrNote,
                .FromProjectProperties = False,
                .RequireAuth = mblnRequireAuth,
                .SendAlerts = mblnSendAlerts,
                .AlertsCC = mstrAlertsCC,
                .AlertsTo = mstrAlertsTo
            }
        End Get
    End Property

#End Region

#Region "CONSTRUCTOR"

    Public Sub New()
        On Error GoTo ErrorHandler
        InitializeComponent()

        ' Created first so that the Session setter, which may run before Load, can assign
        ' ControlCore on it.
        mobjFormLayoutEngine = New CFormLayoutEngine
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Email"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New Size(600, 660)
        ' Cancel is the starting result, so any close other than a successful finish reports
        ' Cancel to the caller.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

#End Region

#Region "PRIVATE METHODS"

    ''' <summary>
    ''' Only the form background is themed here. It does nothing until a session supplying a theme
    ''' has been assigned.
    ''' </summary>
    Private Sub ApplyTheme()
        On Error GoTo ErrorHandler

        If mobjTheme Is Nothing Then Exit Sub
        Me.BackColor = mobjTheme.FormBackcolor

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Routes the bottom bar buttons. FINISH and CANCEL can also be raised by the Enter and Escape
    ''' hot keys through ProcessCmdKey. Any other button only writes a log message.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(venmButton As CFormLayoutEngine.menmButtonBarButton, rectItemLoc As System.Drawing.Rectangle) Handles mobjFormLayoutEngine.ButtonBarButtonClick
        On Error GoTo ErrorHandler

        Select Case venmButton
            Case CFormLayoutEngine.menmButtonBarButton.FINISH
                HandleOKClick()
            Case CFormLayoutEngine.menmButtonBarButton.CANCEL
                HandleCancelClick()
            Case CFormLayoutEngine.menmButtonBarButton.HELP
                HandleHelpClick()
            Case Else
                MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod(), "TODO: -> (venmButton=" & venmButton & ")")
        End Select

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' The fields keep their pre-dialog values unless the test button has already run SaveValues.
    ''' </summary>
    Private Sub HandleCancelClick()
        On Error GoTo ErrorHandler

        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    Private Sub HandleHelpClick()
        On Error GoTo ErrorHandler

        MyPrintMsg(System.Reflection.MethodBase.GetCurrentMethod, "TODO: Implement Help")

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Order matters: Validation reads the controls, SaveValues then overwrites the fields, and
    ''' only then is OK set. If a check fails, the dialog stays open with focus on the offending
    ''' control.
    ''' </summary>
    Private Sub HandleOKClick()
        On Error GoTo ErrorHandler

        If Not Validation() Then Exit Sub

        SaveValues()

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds every row top to bottom in column 1 of a single section, adds the notes field and the
    ''' bottom bar, displays the engine on this form, then loads values. It relies on mobjSession
    ''' and mobjTheme having been set through Session. The order of the Add calls fixes the cell
    ''' positions that HandlePurposeChange addresses by index, so inserting or moving a row changes
    ''' which cells it hides.
    ''' </summary>
    Private Sub InitFormLayout()
        Dim strIcon As String = String.Empty


        On Error GoTo ErrorHandler

        Me.Text = mobjSession.Lang("EMAILFORM_TITLEBAR_TEXT", genmLanguage.ENUM_LANG_USERLANG)

        With mobjFormLayoutEngine
            With .AddSection("SECTION1", 1).Column(1)

                .AddHeader(mstrKEY_HEADER_ACCOUNT, mobjSession.Lang("EMAILFORM_ACCOUNT_HEADER", genmLanguage.ENUM_LANG_USERLANG), "", 0, 0, False)
                .AddLabelTextbox(mstrKEY_LABEL_EMAIL, mobjSession.Lang("EMAILFORM_ACCOUNT_EMAIL", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_EMAIL)

                'Authentication with a connection to the email
                Dim lblAuth As ccCombo = .AddLabelCombo(mstrKEY_LABEL_AUTHENTICATION, mobjSession.Lang("EMAILFORM_ACCOUNT_AUTHENTICATION", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_COMBO_AUTHENTICATION, False, CLayoutControl.genmLayoutWidth_Combo._101)
                ' The display text is translated, but the tags stay "No" and "Yes". SaveValues and
                ' HandleSMTPAuthenticationTypeChange compare against those tags, so a translation
                ' never changes the stored value.
                lblAuth.AddItem(mobjSession.Lang("EMAILFORM_ACCOUNT_AUTHENTICATION_NO", genmLanguage.ENUM_LANG_USERLANG), "No")
                lblAuth.AddItem(mobjSession.Lang("EMAILFORM_ACCOUNT_AUTHENTICATION_YES", genmLanguage.ENUM_LANG_USERLANG), "Yes")

                'Password to the Email account
                Dim txtPassword As ucTextbox = .AddLabelTextbox(mstrKEY_LABEL_PASSWORD, mobjSession.Lang("EMAILFORM_ACCOUNT_PASSWORD", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_PASSWORD)
                txtPassword.UseSystemPasswordChar = True

                Dim lblComboPurpose As ccCombo = .AddLabelCombo(mstrKEY_LABEL_PURPOSE, mobjSession.Lang("EMAILFORM_ACCOUNT_PURPOSE", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_COMBO_PURPOSE, False, CLayoutControl.genmLayoutWidth_Combo._102)
                ' These tags are genmEmailAccountPurpose values, which Validation, SaveValues and
                ' HandlePurposeChange cast back from SelectedItemTag.
                lblComboPurpose.AddItem(mobjSession.Lang("EMAILFORM_ACCOUNT_PURPOSE_SENDANDRECEIVE", genmLanguage.ENUM_LANG_USERLANG), genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_ALL)

                lblComboPurpose.AddItem(mobjSession.Lang("EMAILFORM_ACCOUNT_PURPOSE_SENDONLY", genmLanguage.ENUM_LANG_USERLANG), genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND)

                lblComboPurpose.AddItem(mobjSession.Lang("EMAILFORM_ACCOUNT_PURPOSE_RECEIVEONLY", genmLanguage.ENUM_LANG_USERLANG), genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_RECEIVE)

                ' Hides the cell keyed by the purpose label as soon as it is built.
                mobjFormLayoutEngine.SetCellVisibility(mstrKEY_LABEL_PURPOSE, False)

                .AddSpace(1)

                Dim btnTestSettings As ccButton = .AddButton(mstrKEY_BUTTON_TESTSETTINGS, mobjSession.Lang("EMAILFORM_ACCOUNT_TESTSETTINGS", genmLanguage.ENUM_LANG_USERLANG), CLayoutControl.genmLayoutWidth_Button._2, 100, 20)
                btnTestSettings.Padding = New Padding(0)
                ' The test button takes the purpose combo's width here. Later, once the remaining
                ' rows exist, it is also aligned to the combo's Left.
                btnTestSettings.Width = mobjFormLayoutEngine.Control(mstrKEY_COMBO_PURPOSE).Width


                ' The dark icon variant is paired with a non-dark theme, and the light variant
                ' with a dark theme.
                If mobjTheme.IsThemeDark = False Then
                    strIcon = "ACTIONDARK_EMAIL"
                Else
                    strIcon = "ACTIONLIGHT_EMAIL"
                End If
                .AddHeader(mstrKEY_HEADER_SENDEMAIL, mobjSession.Lang("EMAILFORM_SEND_HEADER", genmLanguage.ENUM_LANG_USERLANG), strIcon, 0, 0, False)
                .AddLabelTextbox(mstrKEY_LABEL_NAME, mobjSession.Lang("EMAILFORM_SEND_NAME", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_NAME)
                .AddLabelTextbox(mstrKEY_LABEL_SMTPSERVER, mobjSession.Lang("EMAILFORM_SEND_SERVER", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_SMTPSERVER)
                .AddLabelTextbox(mstrKEY_LABEL_SMTPPORT, mobjSession.Lang("EMAILFORM_SEND_PORT", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_SMTPPORT)

                'SSL setting
                Dim lblSSL As ccCombo = .AddLabelCombo(mstrKEY_LABEL_SMTPSSL, mobjSession.Lang("EMAILFORM_SEND_SSL", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_COMBO_SMTPSSL, False, CLayoutControl.genmLayoutWidth_Combo._101)
                lblSSL.AddItem(mobjSession.Lang("EMAILFORM_SEND_SSL_NO", genmLanguage.ENUM_LANG_USERLANG), "No")
                lblSSL.AddItem(mobjSession.Lang("EMAILFORM_SEND_SSL_YES", genmLanguage.ENUM_LANG_USERLANG), "Yes")

                If mobjTheme.IsThemeDark = False Then
                    strIcon = "ACTIONDARK_GETEMAIL"
                Else
                    strIcon = "ACTIONLIGHT_GETEMAIL"
                End If
                .AddHeader(mstrKEY_HEADER_ALERTS, mobjSession.Lang("EMAILFORM_ALERTS_HDR", genmLanguage.ENUM_LANG_USERLANG), "", 0, 0, False)

                .AddCheckbox(mstrKEY_CHECKBOX_ALERTS, mobjSession.Lang("EMAILFORM_ALERTS_SEND", genmLanguage.ENUM_LANG_USERLANG))
                .AddLabelTextbox(mstrKEY_LABEL_ALERTS_TO, mobjSession.Lang("EMAILFORM_ALERTS_TO", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_ALERTS_TO)
                .AddLabelTextbox(mstrKEY_LABEL_ALERTS_CC, mobjSession.Lang("EMAILFORM_ALERTS_CC", genmLanguage.ENUM_LANG_USERLANG) & ":", mstrKEY_TEXTBOX_ALERTS_CC)

                ' Runs after the remaining rows are added, using the purpose combo's Left at that
                ' point.
                Dim ctrlTest As Control
                ctrlTest = mobjFormLayoutEngine.Control(mstrKEY_BUTTON_TESTSETTINGS)

                ctrlTest.Left = mobjFormLayoutEngine.Control(mstrKEY_COMBO_PURPOSE).Left
            End With

            .AddNotesField()

            .AddBottomButtonBar()

            ' Binds Enter and Escape to FINISH and CANCEL. ProcessCmdKey offers every key to the
            ' bar first, so pressing Enter inside any text box also attempts to finish.
            mobjFormLayoutEngine.BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.FINISH).HotKeys = New KeyEventArgs(Keys.Enter)
            mobjFormLayoutEngine.BottomButtonBar.ButtonBarItem(CFormLayoutEngine.menmButtonBarButton.CANCEL).HotKeys = New KeyEventArgs(Keys.Escape)

            .Display(Me)

        End With

        ' Runs only after Display, because LoadValues fetches controls by key and writes into
        ' them.
        LoadValues()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies the fields into the controls. Add mode generates a new GUID and turns authentication,
    ''' SMTP SSL and alerts off, overriding anything the caller set. Edit mode shows the stored
    ''' values. Plain text fields receive the same value in both branches.
    ''' </summary>
    Private Sub LoadValues()
        Dim strPurpose As String = String.Empty

        On Error GoTo ErrorHandler

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            mstrLetter = mobjSession.FTWin32Helper.GenerateGUID()
        End If


        Dim txtEmail As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_EMAIL)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtEmail.Text = mstrEmail
        Else
            txtEmail.Text = mstrEmail
        End If

        'Authentiction
        Dim lblAuth As ccCombo = mobjFormLayoutEngine.Control(mstrKEY_COMBO_AUTHENTICATION)

        ' Example: in add mode, with RequireAuth set True by the caller, the combo shows No,
        ' mblnRequireAuth becomes False, and the password cell is hidden a few steps below.
        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            lblAuth.SelectItemByTag("No")
            mblnRequireAuth = False
        Else
            If mblnRequireAuth Then
                lblAuth.SelectItemByTag("Yes")
            Else
                lblAuth.SelectItemByTag("No")
            End If
        End If

        Dim txtPassword As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_PASSWORD)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtPassword.Text = mstrPassword
        Else
            txtPassword.Text = mstrPassword
        End If

        ' Password visibility follows the flag as it stands after the authentication branch above.
        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_PASSWORD, mblnRequireAuth)

        Dim lblPurpose As ccCombo = mobjFormLayoutEngine.Control(mstrKEY_COMBO_PURPOSE)

        ' Both modes select send-only, whatever mvenmPurpose holds. SaveValues later reads the
        ' purpose back from this combo, not from the field.
        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            Dim pInitValue As genmEmailAccountPurpose = genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND
            lblPurpose.SelectItemByTag(pInitValue)
        Else
            Dim pInitValue As genmEmailAccountPurpose = genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND
            lblPurpose.SelectItemByTag(pInitValue)
        End If

        Dim txtName As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_NAME)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtName.Text = mstrDisplayName
        Else
            txtName.Text = mstrDisplayName
        End If

        Dim txtSmtpServer As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_SMTPSERVER)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtSmtpServer.Text = mstrSMTPServer
        Else
            txtSmtpServer.Text = mstrSMTPServer
        End If

        Dim txtSmtpPort As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_SMTPPORT)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtSmtpPort.Text = mstrSMTPPort
        Else
            txtSmtpPort.Text = mstrSMTPPort
        End If

        Dim lblSMTPSSL As ccCombo = mobjFormLayoutEngine.Control(mstrKEY_COMBO_SMTPSSL)

        ' Add mode always shows No. Edit mode maps the stored Boolean onto the "Yes" and "No"
        ' tags.
        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            lblSMTPSSL.SelectItemByTag("No")
        Else
            If mblnSMTPSSL Then
                lblSMTPSSL.SelectItemByTag("Yes")
            Else
                lblSMTPSSL.SelectItemByTag("No")
            End If
        End If

        Dim chkAlerts As ccCheckbox = mobjFormLayoutEngine.Control(mstrKEY_CHECKBOX_ALERTS)

        ' Add mode clears the field first, so the checkbox and the field agree before any save.
        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            mblnSendAlerts = False
            chkAlerts.Checked = mblnSendAlerts
        Else
            chkAlerts.Checked = mblnSendAlerts
        End If

        Dim txtAlertsCC As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ALERTS_CC)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtAlertsCC.Text = mstrAlertsCC
        Else
            txtAlertsCC.Text = mstrAlertsCC
        End If

        Dim txtAlertsTo As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ALERTS_TO)

        If mvenmFormMode = genmFormMode.ENUM_FORMMODE_ADD Then
            txtAlertsTo.Text = mstrAlertsTo
        Else
            txtAlertsTo.Text = mstrAlertsTo
        End If

        ' Notes live in the engine's notes field rather than in a keyed control.
        mobjFormLayoutEngine.NotesText = mstrNote

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Copies the controls back into the fields. Email, display name, server and port are trimmed,
    ''' while the alert addresses and the password are stored exactly as typed.
    ''' </summary>
    Private Sub SaveValues()
        On Error GoTo ErrorHandler

        With mobjFormLayoutEngine

            mstrEmail = .Control(mstrKEY_TEXTBOX_EMAIL).Text.Trim

            Dim lblAuth As ccCombo = .Control(mstrKEY_COMBO_AUTHENTICATION)
            ' CStr of a missing tag yields an empty string, which falls to Case Else. As a result,
            ' no selection counts as authentication required.
            Select Case CStr(lblAuth.SelectedItemTag)
                Case "No"
                    mblnRequireAuth = False
                Case "Yes"
                    mblnRequireAuth = True
                Case Else
                    mblnRequireAuth = True
            End Select

            ' The password is encrypted only when authentication is on. Otherwise it is cleared,
            ' so switching to No drops any previously stored password.
            If mblnRequireAuth Then
                mstrPassword = mobjSession.Core.Encryption.Encrypt(.Control(mstrKEY_TEXTBOX_PASSWORD).Text)
            Else
                mstrPassword = ""
            End If

            Dim lblPurpose As ccCombo = .Control(mstrKEY_COMBO_PURPOSE)
            ' Without a selected purpose, the earlier mvenmPurpose is kept.
            If Not lblPurpose.SelectedItemTag Is Nothing Then
                mvenmPurpose = lblPurpose.SelectedItemTag
            End If

            mstrDisplayName = .Control(mstrKEY_TEXTBOX_NAME).Text.Trim

            mstrSMTPServer = .Control(mstrKEY_TEXTBOX_SMTPSERVER).Text.Trim
            mstrSMTPPort = .Control(mstrKEY_TEXTBOX_SMTPPORT).Text.Trim

            Dim lblSMTPSSL As ccCombo = .Control(mstrKEY_COMBO_SMTPSSL)
            ' Unlike authentication, a missing tag leaves mblnSMTPSSL unchanged. Any tag other
            ' than "No" sets it True.
            If Not lblSMTPSSL.SelectedItemTag Is Nothing Then
                Select Case CStr(lblSMTPSSL.SelectedItemTag)
                    Case "No"
                        mblnSMTPSSL = False
                    Case "Yes"
                        mblnSMTPSSL = True
                    Case Else
                        mblnSMTPSSL = True
                End Select
            End If

            ' Notes are read from the engine's notes field, mirroring LoadValues.
            mstrNote = .NotesText

            ' Send Alerts parameters
            If Not .Control(mstrKEY_CHECKBOX_ALERTS) Is Nothing Then
                mblnSendAlerts = CType(.Control(mstrKEY_CHECKBOX_ALERTS), ccCheckbox).Checked
            End If
            If Not .Control(mstrKEY_TEXTBOX_ALERTS_TO) Is Nothing Then
                mstrAlertsTo = CType(.Control(mstrKEY_TEXTBOX_ALERTS_TO), ucTextbox).Text
            End If
            If Not .Control(mstrKEY_TEXTBOX_ALERTS_CC) Is Nothing Then
                mstrAlertsCC = CType(.Control(mstrKEY_TEXTBOX_ALERTS_CC), ucTextbox).Text
            End If

        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Runs the same Validation and SaveValues as finish, so the fields are updated even if the
    ''' user cancels afterwards. The password handed to the test is therefore the encrypted one when
    ''' authentication is on.
    ''' </summary>
    Private Function TestEmailSettings() As Boolean
        Dim objTestEmail As frmHubEmailAccountTest = Nothing
        Dim objEmailAccount As CEmailAlert = Nothing
        Dim objLicenseHelper As CLicenseActivationHelper = Nothing
        ' A separate CSession built with a Nothing license helper. It shares Core, Diag, images,
        ' theme and language engine with this form's session.
        Dim objMyTestSession As New CSession(objLicenseHelper)

        On Error GoTo ErrorHandler

        If Not Validation() Then Exit Function
        SaveValues()

        With objMyTestSession
            .Core = mobjSession.Core
            .Diag = mobjSession.Diag
            .MainImageList = mobjSession.MainImageList
            .Theme = mobjSession.Theme
            .LanguageEngine = mobjSession.LanguageEngine
        End With

        ' Snapshot of the fields just saved, built by the EmailAccount getter.
        objEmailAccount = EmailAccount

        objTestEmail = New frmHubEmailAccountTest
        With objTestEmail
            .Session = objMyTestSession
            .EmailAccountToTest = objEmailAccount

            ' The purpose decides which directions are tested: ALL runs both, RECEIVE only
            ' receive, and SEND only send. Any other value leaves both flags untouched.
            Select Case mvenmPurpose
                Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_ALL
                    .RunReceive = True
                    .RunSend = True
                Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_RECEIVE
                    .RunReceive = True
                    .RunSend = False
                Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND
                    .RunReceive = False
                    .RunSend = True
            End Select

            .ShowDialog()
        End With

        ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
        ' Errors during this cleanup are ignored.
        On Error Resume Next
        If Not objTestEmail Is Nothing Then
            objTestEmail.Dispose()
            objTestEmail = Nothing
        End If

        objMyTestSession = Nothing

        Exit Function
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Checks the controls in screen order and stops at the first failure: it focuses that control,
    ''' shows a warning, and uses Exit Function, which returns the Boolean default False. blnValid
    ''' becomes True only after every check passes.
    ''' </summary>
    Private Function Validation() As Boolean
        Dim blnValid As Boolean = False
        Dim blnSMTP As Boolean = False
        Dim blnIMAP As Boolean = False

        On Error GoTo ErrorHandler

        With mobjFormLayoutEngine

            'validate email
            Dim txtEmail As ucTextbox = .Control(mstrKEY_TEXTBOX_EMAIL)
            ' The email is trimmed before comparison, so an address made only of spaces is
            ' rejected.
            If txtEmail.Text.Trim = String.Empty Then
                txtEmail.Focus()
                MsgBox("Please enter the email address.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            End If
            txtEmail = Nothing

            ' Reads the field that the authentication handler keeps current rather than the combo
            ' itself. The password is not trimmed, so a password of spaces passes.
            If mblnRequireAuth Then
                'validate password
                Dim txtPassword As ucTextbox = .Control(mstrKEY_TEXTBOX_PASSWORD)
                If txtPassword.Text = String.Empty Then
                    txtPassword.Focus()
                    MsgBox("Please enter the password.", MsgBoxStyle.Exclamation, "Warning")
                    Exit Function
                End If
                txtPassword = Nothing
            End If


            'validate purpose
            Dim lblPurpose As ccCombo = .Control(mstrKEY_COMBO_PURPOSE)
            If lblPurpose.SelectedItemTag Is Nothing Then
                lblPurpose.Focus()
                MsgBox("Please select the purpose.", MsgBoxStyle.Exclamation, "Warning")
                Exit Function
            Else
                ' Case Else treats an unexpected tag like ALL and requires the SMTP fields.
                Select Case CType(lblPurpose.SelectedItemTag, genmEmailAccountPurpose)
                    Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_ALL
                        blnSMTP = True
                        blnIMAP = True
                    Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND
                        blnSMTP = True
                        blnIMAP = False
                    Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_RECEIVE
                        blnSMTP = False
                        blnIMAP = True
                    Case Else
                        blnSMTP = True
                        blnIMAP = True
                End Select
            End If
            lblPurpose = Nothing


            ' Example: with purpose RECEIVE, blnSMTP is False and the server, port and SSL checks
            ' are all skipped.
            If blnSMTP Then
                'validate SMTP server
                Dim txtSMTPServer As ucTextbox = .Control(mstrKEY_TEXTBOX_SMTPSERVER)
                ' An empty or whitespace-only value fails here, because SaveValues trims it to an
                ' empty string. Any non-blank port text, for example
                ' "abc", is accepted.
                If txtSMTPServer.Text.Trim = String.Empty Then
                    txtSMTPServer.Focus()
                    MsgBox("Please enter the SMTP server.", MsgBoxStyle.Exclamation, "Warning")
                    Exit Function
                End If
                txtSMTPServer = Nothing

                'validate SMTP port
                Dim txtSMTPPort As ucTextbox = .Control(mstrKEY_TEXTBOX_SMTPPORT)
                If txtSMTPPort.Text.Trim = String.Empty Then
                    txtSMTPPort.Focus()
                    MsgBox("Please enter the SMTP port.", MsgBoxStyle.Exclamation, "Warning")
                    Exit Function
                End If
                txtSMTPPort = Nothing

                'validate SMTP SSL
                Dim cboSMTPSSL As ccCombo = .Control(mstrKEY_COMBO_SMTPSSL)
                ' The SSL combo is checked by its displayed Text rather than by its tag.
                If cboSMTPSSL.Text = String.Empty Then
                    cboSMTPSSL.Focus()
                    MsgBox("Please select the SMTP SSL setting.", MsgBoxStyle.Exclamation, "Warning")
                    Exit Function
                End If
                cboSMTPSSL = Nothing
            End If

            ' Validate Send Alerts parameters
            If Not mobjFormLayoutEngine.Control(mstrKEY_CHECKBOX_ALERTS) Is Nothing Then
                Dim chkSendAlerts As ccCheckbox = .Control(mstrKEY_CHECKBOX_ALERTS)
                If chkSendAlerts.Checked Then
                    'Validate To parameter
                    If Not mobjFormLayoutEngine.Control(mstrKEY_CHECKBOX_ALERTS) Is Nothing Then
                        Dim txtAlertsTo As ucTextbox = mobjFormLayoutEngine.Control(mstrKEY_TEXTBOX_ALERTS_TO)
                        If txtAlertsTo.Text = String.Empty Then
                            txtAlertsTo.Focus()
                            MsgBox("Please enter an email address to send the alert to.", MsgBoxStyle.Exclamation, "Warning")
                            Exit Function
                        End If
                        txtAlertsTo = Nothing
                    End If
                End If
                chkSendAlerts = Nothing
            End If

            blnValid = True

        End With

        On Error Resume Next
        Return blnValid

ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next

    End Function

    ''' <summary>
    ''' Shows the sending rows when the purpose includes sending and hides them for receive-only.
    ''' With no selection or another value, blnSend stays False and the rows are hidden.
    ''' </summary>
    Private Sub HandlePurposeChange()
        Dim blnSend As Boolean = False

        On Error GoTo ErrorHandler

        Dim lblPurpose As ccCombo = CType(mobjFormLayoutEngine.Control(mstrKEY_COMBO_PURPOSE), ccCombo)
        If Not lblPurpose.SelectedItemTag Is Nothing Then
            Select Case CType(lblPurpose.SelectedItemTag, genmEmailAccountPurpose)
                Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_ALL
                    blnSend = True
                Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_SEND
                    blnSend = True
                Case genmEmailAccountPurpose.ENUM_EMAILACCOUNT_PURPOSE_RECEIVE
                    blnSend = False
            End Select
        End If

        lblPurpose = Nothing

        Dim clFormEngine = mobjFormLayoutEngine
        With clFormEngine

            ' Redraw is off while the visibility changes are made, so the engine repaints once at
            ' RefreshDisplay.
            .Redraw = False
            .CellFromControl(mstrKEY_HEADER_SENDEMAIL).SetVisiblity(blnSend)
            ' These cells are addressed by position in the first section's column rather than by
            ' key. Their indexes depend on the row order built in InitFormLayout.
            .SectionsList(0).Column(1).CellList(10).SetVisiblity(blnSend)
            .CellFromControl(mstrKEY_TEXTBOX_NAME).SetVisiblity(blnSend)

            .CellFromControl(mstrKEY_TEXTBOX_SMTPSERVER).SetVisiblity(blnSend)
            .CellFromControl(mstrKEY_TEXTBOX_SMTPPORT).SetVisiblity(blnSend)
            .CellFromControl(mstrKEY_COMBO_SMTPSSL).SetVisiblity(blnSend)
            .SectionsList(0).Column(1).CellList(15).SetVisiblity(blnSend)

            .Redraw = True
            .RefreshDisplay()
        End With

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Any tag other than "Yes" hides the password cell and turns authentication off.
    ''' </summary>
    Private Sub HandleSMTPAuthenticationTypeChange(ByRef objSender As ccCombo)
        Dim blnVisible As Boolean = False

        On Error GoTo ErrorHandler

        If objSender.SelectedItemTag.ToString = "Yes" Then
            blnVisible = True
        End If

        ' Stored immediately so Validation checks the password against the current choice even
        ' before SaveValues runs.
        mblnRequireAuth = blnVisible

        mobjFormLayoutEngine.SetCellVisibility(mstrKEY_TEXTBOX_PASSWORD, blnVisible)

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

#End Region

#Region "EVENT NOTIFICATIONS"

    ''' <summary>
    ''' Only the test button is handled; other keys fall through without action.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonClicked(ByRef objSender As ccButton, ByVal e As EventArgs, strKey As String) Handles mobjFormLayoutEngine.ButtonClicked
        Dim lngErrorNumber As Integer = 0
        Dim strErrorDesc As String = String.Empty

        On Error GoTo ErrorHandler

        Select Case strKey
            Case mstrKEY_BUTTON_TESTSETTINGS
                TestEmailSettings()
        End Select

        On Error Resume Next
        Exit Sub
ErrorHandler:
        lngErrorNumber = Err.Number
        strErrorDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Changes to the SMTP SSL combo are not handled here. That choice is read only when SaveValues
    ''' runs.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ComboSelectionChanged(ByRef objSender As ccCombo, strKey As String) Handles mobjFormLayoutEngine.ComboSelectionChanged
        Dim lngErrorNumber As Integer = 0
        Dim strErrorDesc As String = String.Empty

        On Error GoTo ErrorHandler

        Select Case strKey
            Case mstrKEY_COMBO_PURPOSE
                HandlePurposeChange()
            Case mstrKEY_COMBO_AUTHENTICATION
                HandleSMTPAuthenticationTypeChange(objSender)
        End Select

        On Error Resume Next
        Exit Sub
ErrorHandler:
        lngErrorNumber = Err.Number
        strErrorDesc = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' The layout is built on Load, so Session, FormMode and the account values must all be set
    ''' before the form is shown.
    ''' </summary>
    Private Sub frmHubEmailAccount_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error GoTo ErrorHandler

        Me.CenterToParent()

        InitFormLayout()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Reacts to every checkbox without looking at strKey; the alerts checkbox is the only one the
    ''' layout adds. On error it also writes a trace entry when tracing is on.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_CheckBoxCheckedChanged(ByRef objSender As ccCheckbox, e As EventArgs, strKey As String) Handles mobjFormLayoutEngine.CheckboxCheckedChanged
        Dim lngErrorNumber As Integer
        Dim strErrorDesc As String

        On Error GoTo ErrorHandler

        HandleCheckBoxCheckedChanged()

        On Error Resume Next
        Exit Sub
ErrorHandler:
        lngErrorNumber = Err.Number
        strErrorDesc = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
            End If
        End If

        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Checking the alerts box unlocks both address boxes, and unchecking locks them. Their text is
    ''' kept either way, so SaveValues still stores it.
    ''' </summary>
    Private Sub HandleCheckBoxCheckedChanged()
        On Error GoTo ErrorHandler

        If Not mobjFormLayoutEngine Is Nothing Then
            If Not mobjFormLayoutEngine.Control(mstrKEY_CHECKBOX_ALERTS) Is Nothing Then
                With mobjFormLayoutEngine
                    If CType(.Control(mstrKEY_CHECKBOX_ALERTS), ValleMex.ccCheckbox).Checked Then
                        If Not .Control(mstrKEY_TEXTBOX_ALERTS_TO) Is Nothing Then
                            With CType(.Control(mstrKEY_TEXTBOX_ALERTS_TO), ucTextbox)
                                .Locked = False
                            End With
                        End If
                        If Not .Control(mstrKEY_TEXTBOX_ALERTS_CC) Is Nothing Then
                            With CType(.Control(mstrKEY_TEXTBOX_ALERTS_CC), ucTextbox)
                                .Locked = False
                            End With
                        End If
                    Else
                        If Not .Control(mstrKEY_TEXTBOX_ALERTS_TO) Is Nothing Then
                            With CType(.Control(mstrKEY_TEXTBOX_ALERTS_TO), ucTextbox)
                                .Locked = True
                            End With
                        End If
                        If Not .Control(mstrKEY_TEXTBOX_ALERTS_CC) Is Nothing Then
                            With CType(.Control(mstrKEY_TEXTBOX_ALERTS_CC), ucTextbox)
                                .Locked = True
                            End With
                        End If
                    End If
                    ' Repaints so the locked state shows at once.
                    .RefreshDisplay()
                End With
            End If
        End If

        On Error Resume Next
        Exit Sub
ErrorHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' Gives the bottom bar first chance at every key. When the bar handles one, such as the Enter
    ''' and Escape hot keys, the key is consumed and the base form never sees it. If no bar exists,
    ''' the key goes straight to the base handler.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, keyData As System.Windows.Forms.Keys) As Boolean
        On Error GoTo errHandler

        If Not mobjFormLayoutEngine.BottomButtonBar Is Nothing Then
            If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) = True Then
                On Error Resume Next
                Return True
            End If
        End If

        Return MyBase.ProcessCmdKey(msg, keyData)

errHandler:
        Dim lngErrorNumber As Integer = Err.Number
        Dim strErrorDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodBase.GetCurrentMethod, lngErrorNumber, strErrorDesc)
        Resume Next
    End Function

#End Region

End Class
