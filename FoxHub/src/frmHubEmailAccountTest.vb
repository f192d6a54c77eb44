' Tests a configured email account by sending a test message over SMTP and/or logging in over
' IMAP, and shows a Passed or Failed status label for each. Callers set Session first, because it
' supplies diagnostics, theme, language text and token translation, then EmailAccountToTest, which
' reads the session's run settings, and optionally RunSend/RunReceive, before showing the form.
' Load builds one label row per direction allowed by the account's Purpose. Shown then runs the
' send test and then the receive test, stopping at the first failure. Most members trap errors
' with On Error, log them through MyPrintErr and resume at the next statement.
Imports System.Reflection
Imports FOXConstants.modConstants_ProductInfo
Imports FOXControls
Imports FOXCore
Imports FOXDiag
Imports FOXEnum
Imports FOXThemes
Imports FOXTechImages
Imports FOXImapAPI
Imports FOXHubAlerts
Imports ValleMex
Imports FOXCollection
Imports FOXSession

Public Class frmHubEmailAccountTest

#Region " Methods & Properties "

#Region " Var "

    ''' <summary>
    ''' Layout-engine keys for the four labels. InitFormLayout creates controls under these keys,
    ''' and the test methods look them up by the same keys to write their status text.
    ''' </summary>
    Private Const mstrKEY_LABEL_SEND As String = "lblSend"
    Private Const mstrKEY_LABEL_SENDSTATUS As String = "lblSendStatus"
    Private Const mstrKEY_LABEL_RECEIVE As String = "lblReceive"
    Private Const mstrKEY_LABEL_RECEIVESTATUS As String = "lblReceiveStatus"

    Private mobjSession As CSession = Nothing
    Private mobjDiag As CDiag = Nothing
    Private mobjMainImageList As ImageList = Nothing
    Private mobjTheme As CTheme = Nothing
    Private WithEvents mobjFormLayoutEngine As CFormLayoutEngine = Nothing
    Private mobjEmailAccount As CEmailAlert = Nothing
    ''' <summary>
    ''' Both flags default to True, so both tests run in Shown unless the caller clears them.
    ''' </summary>
    Private mblnRunSend As Boolean = True
    Private mblnRunReceive As Boolean = True

#End Region

    ''' <summary>
    ''' Fills a new CEmailAlert through CopyFromEmailAccountObject instead of keeping the caller's
    ''' reference. Session must be set before this property, because the run settings come from
    ''' mobjSession.Run; otherwise the error is logged and execution continues.
    ''' </summary>
    Public WriteOnly Property EmailAccountToTest() As CEmailAlert
        Set(Value As CEmailAlert)
            On Error GoTo ErrHandler
            mobjEmailAccount = New CEmailAlert
            Call mobjEmailAccount.CopyFromEmailAccountObject(Value, False)
            mobjEmailAccount.RunSettings = mobjSession.Run.RunSettings
            On Error Resume Next
            Exit Property
ErrHandler:
            Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Set
    End Property

    Public WriteOnly Property RunReceive() As Boolean
        Set(Value As Boolean)
            mblnRunReceive = Value

        End Set
    End Property

    Public WriteOnly Property RunSend() As Boolean
        Set(Value As Boolean)
            mblnRunSend = Value

        End Set
    End Property

    ''' <summary>
    ''' Caches the session's Diag, Theme and MainImageList, passes the session to the layout engine,
    ''' copies its stay-on-top setting and applies the theme. Setting Nothing stores Nothing and
    ''' exits early, leaving the cached fields and the appearance unchanged.
    ''' </summary>
    Public WriteOnly Property Session() As CSession
        Set(Value As CSession)
            On Error GoTo ErrHandler
            mobjSession = Value
            If mobjSession Is Nothing Then Exit Property
            With mobjSession
                mobjDiag = .Diag
                mobjTheme = .Theme
                mobjMainImageList = .MainImageList
            End With
            Me.mobjFormLayoutEngine.Session = mobjSession
            Me.TopMost = mobjSession.StayOnTop
            Call ApplyTheme()
            On Error Resume Next
            Exit Property
ErrHandler:
            Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
            Resume Next
        End Set
    End Property

    ''' <summary>
    ''' Builds a fixed, non-resizable dialog. DialogResult starts as Cancel, and only
    ''' HandleCloseClick changes it to OK.
    ''' </summary>
    Public Sub New()
        On Error GoTo ErrHandler
        ' This call is required by the designer.
        Call InitializeComponent()
        Me.mobjFormLayoutEngine = New FOXControls.CFormLayoutEngine
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Text = "Email Test"
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ClientSize = New System.Drawing.Size(250, 140)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        ' Add any initialization after the InitializeComponent() call.
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Layout is built at Load rather than in the constructor because it depends on
    ''' mobjEmailAccount.Purpose and mobjSession.Lang, which are only available after the properties
    ''' are set.
    ''' </summary>
    Private Sub frmEmailAccountTest_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo ErrHandler
        Call InitFormLayout()
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Replaces the default "Email Test" caption with the localized title. It is reached only
    ''' through ApplyTheme, so with no theme the caption stays in English.
    ''' </summary>
    Private Sub ApplyLang()
        On Error GoTo ErrHandler
        If mobjSession Is Nothing Then Exit Sub
        Me.Text = mobjSession.Lang("EMAILTESTFORM_EMAILTEST", genmLanguage.Current)
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    Private Sub ApplyTheme()
        On Error GoTo ErrHandler
        If mobjTheme Is Nothing Then Exit Sub
        With mobjTheme
            Me.BackColor = .FormBackcolor
            Call ApplyLang()
        End With
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Help only writes a diagnostic message. No help content is shown.
    ''' </summary>
    Private Sub HandleHelpClick()
        On Error GoTo ErrHandler
        Call MyPrintMsg(MethodBase.GetCurrentMethod, "TODO: Implement Help")
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' OK marks that the user closed the dialog after the tests. Every other way of closing keeps
    ''' the Cancel set in the constructor.
    ''' </summary>
    Private Sub HandleCloseClick()
        On Error GoTo ErrHandler
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Builds a two-column section: column 1 holds the captions and column 2 holds empty status
    ''' labels that the tests fill in later. For example, Purpose Send adds only the send row,
    ''' Receive adds only the receive row, and SendReceive adds both with send above receive.
    ''' </summary>
    Private Sub InitFormLayout()
        Dim strErrmsg As String = String.Empty
        On Error GoTo ErrHandler
        With Me.mobjFormLayoutEngine
            With .AddSection("SECTION1", 2)
                With .Column(1)

                    ' Send and SendReceive both need the send row, so they share one Case.
                    Select Case mobjEmailAccount.Purpose
                        Case genmEmailAccountPurpose.Send, genmEmailAccountPurpose.SendReceive
                            With .AddLabel(mstrKEY_LABEL_SEND, mobjSession.Lang("EMAILTESTFORM_SEND", genmLanguage.Current) & ":", CLayoutControl.genmLayoutWidth_Label.Normal, 0, 1, 1, 0)
                                .Font = New Font("Segoe UI Semibold", 10)
                            End With
                    End Select

                    Select Case mobjEmailAccount.Purpose
                        Case genmEmailAccountPurpose.Receive, genmEmailAccountPurpose.SendReceive
                            With .AddLabel(mstrKEY_LABEL_RECEIVE, mobjSession.Lang("EMAILTESTFORM_RECEIVE", genmLanguage.Current) & ":", CLayoutControl.genmLayoutWidth_Label.Normal, 0, 1, 1, 0)
                                .Font = New Font("Segoe UI Semibold", 10)
                            End With
                    End Select

                End With

                With .Column(2)

                    Select Case mobjEmailAccount.Purpose
                        Case genmEmailAccountPurpose.Send, genmEmailAccountPurpose.SendReceive
                            With .AddLabel(mstrKEY_LABEL_SENDSTATUS, "", CLayoutControl.genmLayoutWidth_Label.Normal, 0, 1, 1, 0)
                                .Font = New Font("Segoe UI Semibold", 10)
                            End With
                    End Select

                    Select Case mobjEmailAccount.Purpose
                        Case genmEmailAccountPurpose.Receive, genmEmailAccountPurpose.SendReceive
                            With .AddLabel(mstrKEY_LABEL_RECEIVESTATUS, "", CLayoutControl.genmLayoutWidth_Label.Normal, 0, 1, 1, 0)
                                .Font = New Font("Segoe UI Semibold", 10)
                            End With
                    End Select

                End With

            End With

            ' Help_Close adds the two buttons that mobjFormLayoutEngine_ButtonBarItemClick routes.
            Call .AddBottomButtonBar(CFormLayoutEngine.menmButtonBarButtonCombo.Help_Close, False)
            ' Escape is bound to Close, so pressing it closes the dialog with OK once
            ' ProcessCmdKey passes the key to the button bar.
            With Me.mobjFormLayoutEngine.BottomButtonBar.ButtonBarItem(CStr(CFormLayoutEngine.menmButtonBarButton.Close))
                .HotKeys = New KeyEventArgs(Keys.Escape)
            End With

            ' Display renders the built section and the button bar onto this form.
            Call .Display(Me)
        End With
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Gives the bottom button bar the first chance at each key, so bound hotkeys such as Escape
    ''' reach its buttons before normal form handling.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Windows.Forms.Message, keyData As Windows.Forms.Keys) As Boolean
        On Error GoTo ErrHandler
        If mobjFormLayoutEngine.BottomButtonBar IsNot Nothing Then
            If mobjFormLayoutEngine.BottomButtonBar.HandleHotkeys(keyData) Then
                ' handled
                ProcessCmdKey = True
                GoTo ExitHere
            End If
        End If
        ' When the button bar handles the key, this line is skipped and the function returns
        ' True.
        Return MyBase.ProcessCmdKey(msg, keyData)
ExitHere:
        On Error Resume Next
        Exit Function
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Checks the post-login folder setup through the account object's GetCommonFolders. On failure
    ''' it returns False with a localized message, and on success it returns True with strErrMsg
    ''' cleared.
    ''' </summary>
    Private Function RunInitCommonFolders(ByRef strErrMsg As String) As Boolean
        Dim blnSuccess As Boolean = False
        Dim strDisplayMessage As String = String.Empty
        On Error GoTo ErrHandler

        If Not mobjEmailAccount.GetCommonFolders(True, "", Nothing) Then
            strErrMsg = mobjSession.Lang("EMAILTESTFORM_ERRMSG_COMMONFOLDERS", genmLanguage.Current)
        Else
            blnSuccess = True
        End If

        On Error Resume Next
        If blnSuccess Then strErrMsg = String.Empty

        RunInitCommonFolders = blnSuccess
        Exit Function
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Resolves tokens in the IMAP server, port and email, decrypts the stored password, connects
    ''' with Login authentication and the account's SSL flag, and then checks the common folders.
    ''' The result is both returned and shown in the receive status label.
    ''' </summary>
    Private Function RunReceiveTest(ByRef strErrMsg As String) As Boolean
        Dim blnSuccess As Boolean = False
        Dim objImap As ImapClient = Nothing
        Dim strIMAPServer As String = String.Empty
        Dim strIMAPPort As String = String.Empty
        Dim intIMAPPort As Integer = 0
        Dim blnIMAPSSL As Boolean = False
        Dim strEmail As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strTestResult As String = String.Empty
        On Error GoTo ErrHandler

        ' Init
        Me.mobjFormLayoutEngine.Control(mstrKEY_LABEL_RECEIVESTATUS).Text = mobjSession.Lang("EMAILTESTFORM_TESTING", genmLanguage.Current) & "..."
        ' Refresh paints "Testing..." before the blocking connection starts, since nothing else
        ' repaints the form during the test.
        Me.Refresh()

        ' Get Vals
        With mobjEmailAccount
            strIMAPServer = mobjSession.Engine_Tokens.TranslateEntireString(.IMAPServer, False, False)
            strIMAPPort = mobjSession.Engine_Tokens.TranslateEntireString(.IMAPPort, False, False)
            ' The port is text that may contain tokens. For example, "993" becomes 993, while a
            ' non-numeric result such as "imap" fails the test before any connection is attempted.
            If Not IsNumeric(strIMAPPort) Then
                strErrMsg = mobjSession.Lang("EMAILTESTFORM_ERRMSG_IMAPPORT", genmLanguage.Current)
                GoTo ExitHere
            Else
                intIMAPPort = CInt(strIMAPPort)
            End If
            strEmail = mobjSession.Engine_Tokens.TranslateEntireString(.Email, False, False)
            strPassword = mobjSession.Core.Encryption.Decrypt(.Password)
            blnIMAPSSL = .IMAPSSL
        End With

        ' Connect
        objImap = New ImapClient(strIMAPServer, intIMAPPort, strEmail, strPassword, AuthMethod.Login, blnIMAPSSL, Nothing)
        ' The message is set only if the client reference is Nothing after construction.
        If objImap Is Nothing Then
            strErrMsg = mobjSession.Lang("EMAILTESTFORM_ERRMSG_FAILEDTOCONNECT", genmLanguage.Current)
            GoTo ExitHere
        End If

        ' Trigger postlogin functionality
        blnSuccess = RunInitCommonFolders(strErrMsg)

' Every path ends here, whether it succeeded, returned early or hit a logged error, so the status
' label is always updated and any open client is logged out.
ExitHere:
        On Error Resume Next
        ' The message is cleared only on success, so the caller sees text only when the test
        ' failed.
        If blnSuccess Then strErrMsg = String.Empty
        ' Display Result
        If blnSuccess Then
            strTestResult = mobjSession.Lang("EMAILTESTFORM_PASSED", genmLanguage.Current)
        Else
            strTestResult = mobjSession.Lang("EMAILTESTFORM_FAILED", genmLanguage.Current)
        End If
        Me.mobjFormLayoutEngine.Control(mstrKEY_LABEL_RECEIVESTATUS).Text = strTestResult
        ' Log out
        If Not objImap Is Nothing Then
            objImap.Logout()
            objImap = Nothing
        End If

        RunReceiveTest = blnSuccess
        Exit Function
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Sends a test message through the account's SMTP settings and shows the result in the send
    ''' status label. Unlike the receive test, values are translated with Core.TranslateEntireString
    ''' rather than Engine_Tokens.
    ''' </summary>
    Private Function RunSendTest(ByRef strErrMsg As String) As Boolean
        Dim blnSuccess As Boolean = False
        Dim objEmail As CEmailMessage = Nothing
        Dim strEmail As String = String.Empty
        Dim strPassword As String = String.Empty
        Dim strDisplayName As String = String.Empty
        Dim strSMTPServer As String = String.Empty
        Dim strSMTPPort As String = String.Empty
        Dim intSMTPPort As Integer = 0
        Dim blnSMTPSSL As Boolean = True
        Dim strTestResult As String = String.Empty
        On Error GoTo ErrHandler

        ' Init
        Me.mobjFormLayoutEngine.Control(mstrKEY_LABEL_SENDSTATUS).Text = mobjSession.Lang("EMAILTESTFORM_TESTING", genmLanguage.Current) & "..."
        Me.Refresh()

        ' Get Vals
        With mobjEmailAccount
            strEmail = mobjSession.Core.TranslateEntireString(.Email)
            ' Accounts that do not require authentication get an empty password instead of a
            ' decrypted one.
            If .RequireAuth Then
                strPassword = mobjSession.Core.Encryption.Decrypt(.Password)
            Else
                strPassword = ""
            End If
            strDisplayName = mobjSession.Core.TranslateEntireString(.DisplayName)
            strSMTPServer = mobjSession.Core.TranslateEntireString(.SMTPServer)
            strSMTPPort = mobjSession.Core.TranslateEntireString(.SMTPPort)
            ' For example, "587" becomes 587, while a non-numeric value sets the port error and
            ' skips straight to the result display.
            If IsNumeric(strSMTPPort) Then
                intSMTPPort = CInt(strSMTPPort)
            Else
                strErrMsg = mobjSession.Lang("EMAILTESTFORM_ERRMSG_SSLPORT", genmLanguage.Current)
                GoTo ExitHere
            End If
            ' blnSMTPSSL starts as True but is always overwritten here once the port check passes.
            blnSMTPSSL = .SMTPSSL
        End With

        ' Init Email Object
        objEmail = New CEmailMessage()
        ' mobjDiag is handed to the message object, so its logging goes to the session's
        ' diagnostics.
        With objEmail
            .Diag = mobjDiag
            ' The account's own address is passed in several address positions. The subject is the
            ' localized test text between ■ markers, and the body replaces ~#1 with the product
            ' name. InitializeEmail and SendEmail report their failure text through strErrMsg.
            If Not .InitializeEmail(strSMTPServer, strEmail, strPassword, intSMTPPort, blnSMTPSSL, strEmail, strDisplayName, strEmail, strEmail, "", "", genmEmailActionPriority.Normal, "■ " & mobjSession.Lang("EMAILTESTFORM_TESTEMAIL", genmLanguage.Current) & " ■", mobjSession.Lang("EMAILTESTFORM_SENTUSING", genmLanguage.Current).Replace("~#1", gstrPRODUCT_NAME_FOXTROT), genmEmailActionFormat.HTML, strErrMsg) Then GoTo ExitHere
            If Not .SendEmail(strErrMsg) Then GoTo ExitHere
        End With

        ' SUCCESS

        blnSuccess = True

' Runs on every path so the status label always ends as Passed or Failed and the message is
' cleared only on success.
ExitHere:
        On Error Resume Next
        ' Display Result
        If blnSuccess Then
            strTestResult = mobjSession.Lang("EMAILTESTFORM_PASSED", genmLanguage.Current)
        Else
            strTestResult = mobjSession.Lang("EMAILTESTFORM_FAILED", genmLanguage.Current)
        End If
        Me.mobjFormLayoutEngine.Control(mstrKEY_LABEL_SENDSTATUS).Text = strTestResult

        objEmail = Nothing

        If blnSuccess Then strErrMsg = String.Empty

        RunSendTest = blnSuccess
        Exit Function
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Function

    ''' <summary>
    ''' Maps button-bar clicks to their handlers. Any other button is only logged.
    ''' </summary>
    Private Sub mobjFormLayoutEngine_ButtonBarItemClick(venmButton As CFormLayoutEngine.menmButtonBarButton,
                                                        rectItemLoc As Rectangle) _
    Handles mobjFormLayoutEngine.ButtonBarButtonClick
        On Error GoTo ErrHandler
        Select Case venmButton
            Case CFormLayoutEngine.menmButtonBarButton.Help
                Call HandleHelpClick()
            Case CFormLayoutEngine.menmButtonBarButton.Close
                Call HandleCloseClick()
            Case Else
                Call MyPrintMsg(MethodBase.GetCurrentMethod, "TODO: -> (venmButton=" & CInt(venmButton) & ")")
        End Select
        On Error Resume Next
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' The tests run at Shown so the dialog and its "Testing..." labels are visible while the
    ''' blocking network calls run. Send runs before receive. The first failure shows a warning with
    ''' the collected message and closes the form, so a failed send skips the receive test. If
    ''' everything passes, the dialog stays open until Close.
    ''' </summary>
    Private Sub frmEmailAccountTest_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' The same message variable serves both tests. Each test clears it on success, so a later
        ' failure never shows leftover text.
        Dim strErrmsg As String = String.Empty
        On Error GoTo ErrHandler

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Me.Refresh()

        If mblnRunSend Then
            If Not RunSendTest(strErrmsg) Then
                MsgBox(mobjSession.Lang("EMAILTESTFORM_SENDFAILED", genmLanguage.Current) & vbNewLine & strErrmsg, MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", genmLanguage.Current))
                Me.Close()
                GoTo ExitHere
            End If
        End If

        If mblnRunReceive Then
            If Not RunReceiveTest(strErrmsg) Then
                MsgBox(mobjSession.Lang("EMAILTESTFORM_RECEIVEFAILED", genmLanguage.Current) & vbNewLine & strErrmsg, MsgBoxStyle.Exclamation, mobjSession.Lang("GENERAL_MSGBOX_TITLEBARTEXT_WARNING", genmLanguage.Current))
                Me.Close()
            End If
        End If

ExitHere:
        On Error Resume Next
        ' The wait cursor is restored on every exit path, including after a failure has closed the
        ' form.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        Exit Sub
ErrHandler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

#End Region

End Class
