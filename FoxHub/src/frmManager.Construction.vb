' Holds the manager window's construction, startup, shutdown and resize handling. The constructor
' scans running processes; if another process named "FoxHub" is running, it asks a hub object to
' show that instance and ends this one. Load runs pre-splash initialization and then step 1.
' Closing is governed by shared state: it is refused while mblnInitializing is set, hidden to the
' tray during the hub startup steps unless exit is allowed, and otherwise saves preferences,
' closes the helper executable and writes closing history. Resize lays out the diagnostic toolbar
' and master panel, then chooses a layout routine from mvenmStartupStep and mvenmCurrentMgrView.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports ValleMex
Imports FOXConstants
Imports FOXControls
Imports FOXEnum
Imports MibeVik
Imports FOXTechSlack
Imports FOXTechImages
Imports DraroRa
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports System.Threading
Imports FOXClientLicense
Imports FOXProject
Imports FOXTokens
Imports System.Security.Policy
Imports FoxHubAPI
Imports FOXWin32
Imports FOXDiag.modDiag
Imports GalvaTor
Imports FOXHubAlerts
Imports FOXTechPDF
Imports IxsaZo
Imports LandeZa
Imports FOXTechFTP
Imports FOXTechHllapi
Imports FOXTimer
Imports FOXImapAPI
Imports FOXThemes
Imports FOXLanguage
Imports FOXCore
Imports FOXSession
Imports FOXCollection
Partial Public Class frmManager
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When False, a close during one of the hub startup steps is turned into a minimize to tray,
    ''' if MinimizeToTray reports success.
    ''' </summary>
    Private mblnAllowExit As Boolean = False

    ''' <summary>
    ''' Backing field for BuildType, starting at the raw enum value 100 until a value is assigned.
    ''' </summary>
    Private mvenmBUILD_TYPE As genmFoxtrotBuildType = 100

    Public Property BuildType() As genmFoxtrotBuildType
        Get
            BuildType = mvenmBUILD_TYPE
        End Get
        Set(ByVal value As genmFoxtrotBuildType)
            mvenmBUILD_TYPE = value
        End Set
    End Property

    Public ReadOnly Property MainNavBarWidth() As Integer
        Get
            MainNavBarWidth = mintMAIN_NAVBAR_WIDTH
        End Get
    End Property

    ''' <summary>
    ''' Captured as a field initializer, so it holds the thread's culture at the moment the form is
    ''' constructed, before the constructor body runs.
    ''' </summary>
    Private mobjDefaultCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

    ''' <summary>
    ''' Declared WithEvents so Handles clauses can bind to these objects' events; each starts as
    ''' Nothing until an instance is assigned.
    ''' </summary>
    Private WithEvents mobjStartupMsg_SelectExperienceLevel As ucStartupMsg_SelectExperienceLevel = Nothing

    Private WithEvents mobjLicenseActivationHelper As CLicenseActivationHelper = Nothing

    Private WithEvents mobjAPIListener As CHubAPIListener = Nothing

    Private WithEvents mobjNotifyForm As frmFoxBot_Diag = Nothing
    Private WithEvents mobjLiveDiagForm As frmDiag_FoxBotViewer = Nothing

    'Variables used to start services
    Private WithEvents mobjScanBotsThread As CScanBotsThread = Nothing

    ' multilist of Bots that should re-boot

    Private WithEvents mobjSchedulerThread As CScheduleThread = Nothing

    Private WithEvents mobjAccountPanel As ucAccountPanel = Nothing
    Private WithEvents mobjLanguagePanel As ucAccountSubPanel = Nothing
    Private WithEvents mobjExperienceLevelPanel As ucAccountSubPanel = Nothing
    Private WithEvents mobjThemePanel As ucAccountSubPanel = Nothing
    Private WithEvents mobjPhotoEditorForm As frmImageEditor = Nothing

    Private WithEvents mobjCalendar As ccCalendar = Nothing

    Private WithEvents mobjStartupMsg_Login As ucStartupMsg_Login = Nothing
    Private WithEvents mobjStartupMsg_MsgWithClose As ucStartupMsg_MsgWithClose = Nothing
    Private WithEvents mobjStartupMsg_MsgWithOk As ucStartupMsg_MsgWithOk = Nothing

    Private mstrCommandLine As String = String.Empty
    ''' <summary>
    ''' Starts True, so any close request that arrives before initialization clears this is
    ''' cancelled in FormClosing.
    ''' </summary>
    Private mblnInitializing As Boolean = True
    ''' <summary>
    ''' Set by FormClosing when a close is refused during initialization, so the request is recorded
    ''' rather than lost.
    ''' </summary>
    Private mblnCloseRequested As Boolean = False
    Private mblnMovingMainDivider As Boolean = False
    ''' <summary>
    ''' Drives both FormClosing (tray behaviour in the hub startup steps) and Resize (splash layout
    ''' versus view layout).
    ''' </summary>
    Private mvenmStartupStep As genmManagerStartupStep = genmManagerStartupStep.STEP0_UNINITIALIZED
    Private mvenmLockHubStep As genmManagerStartupStep = genmManagerStartupStep.STEP0_UNINITIALIZED


    ''' <summary>
    ''' Default divider position of 50.
    ''' </summary>
    Private mintDividerLocPercent As Integer = 50

    Private mvenmCurrentFoxtrotLogoPosition As menmFoxtrotLogoPosition = menmFoxtrotLogoPosition.Middle

    Private mblnLogoIsMoving As Boolean = False
    Private mblnToolbarInitialized As Boolean = False
    Private mblnSuppressMessages As Boolean = False
    Private mblnLoadingProjectsOnStartup As Boolean = False
    Private mblnLoggedOut As Boolean = False
    Private mblnLoggedOutComplete As Boolean = False
    Private mblnHubLocked As Boolean = False
    Private mblnFinalized As Boolean = False
    Private mblnStopStatusUpdate As Boolean = False

    Private mblnSendEmailAlerts As Boolean = False


    ''' <summary>
    ''' Resize selects its view layout from this; values without a layout case are traced and
    ''' printed as unexpected.
    ''' </summary>
    Private mvenmCurrentMgrView As genmMgrView = genmMgrView.Unknown

    ''' <summary>
    ''' Both CFoxHub constructor arguments are the machine name. ShowHub runs only if Init returns
    ''' True, and the hub is disposed in every path through MyExit.
    ''' </summary>
    Private Sub ShowFoxHub()

        On Error GoTo MyErrorHandler
        Dim strHostName As String = System.Environment.MachineName
        Dim objFoxHub As CFoxHub = New CFoxHub(strHostName, strHostName)
        If Not objFoxHub.Init() Then
            GoTo MyExit
        End If

        objFoxHub.ShowHub()

MyExit:
        ' Errors during cleanup are ignored so they cannot re-enter MyErrorHandler.
        On Error Resume Next
        ' The Nothing check covers the case where the constructor call failed and the handler
        ' resumed with objFoxHub unassigned.
        If Not objFoxHub Is Nothing Then
            objFoxHub.Dispose()
            objFoxHub = Nothing
        End If
        Exit Sub
MyErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        ' After logging, execution resumes at the statement following the failing one instead of
        ' leaving the method.
        Resume Next

    End Sub


    ''' <summary>
    ''' InitializeComponent runs before the single-instance check, so the designer controls exist
    ''' even if this process then terminates.
    ''' </summary>
    Public Sub New()

        On Error GoTo MyErrorHandler
        Dim intErrNum As Integer
        Dim strErrDesc As String

        ' This call is required by the designer.
        InitializeComponent()

        Dim CurrentProcess As Process = Process.GetCurrentProcess()
        Dim processes() As Process = Process.GetProcesses()
        For Each objProcess As Process In processes
            ' Excluding the current process Id stops this instance from matching itself. On a
            ' match the existing hub is shown and End terminates this process at once, so no
            ' second manager window opens.
            If GetProcessName(objProcess) = "FoxHub" AndAlso objProcess.Id <> CurrentProcess.Id Then
                ShowFoxHub()
                End
            End If
        Next
        CurrentProcess = Nothing

        ' Add any initialization after the InitializeComponent() call.
        On Error Resume Next

        Exit Sub
MyErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        ' A failing step is logged and skipped, so one error does not abort construction of the
        ' form.
        Resume Next


    End Sub

    Private Sub frmManager_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        On Error GoTo MyErrorHandler

        Dim intErrNum As Integer
        Dim strErrDesc As String

        ' Cancelling here prevents shutdown code from running against a form that is only partly
        ' initialized.
        If mblnInitializing Then
            e.Cancel = True
            mblnCloseRequested = True
            GoTo MyExit
        End If

        ' In these three hub startup steps the window goes to the tray instead of closing; if
        ' MinimizeToTray returns False, the close proceeds to the shutdown steps below.
        If mvenmStartupStep = genmManagerStartupStep.LockedHub_Startup _
            OrElse mvenmStartupStep = genmManagerStartupStep.UnLockedHub_Startup _
            OrElse mvenmStartupStep = genmManagerStartupStep.LockHub_Startup Then

            If Not mblnAllowExit Then
                If MinimizeToTray() Then
                    e.Cancel = True
                    GoTo MyExit
                End If
            End If
        End If

        ' Preferences are written before the helper executable is closed and history is logged.
        mobjSession.CurrentUser.FTOPrefs.WriteAllPrefs(False, False, False, False, False)

        ' The trace entries bracket CloseFoxtrot64Exe, so a trace holding only the BEFORE entry
        ' shows the call did not return.
        If mobjSession.FTWin32Helper IsNot Nothing Then
            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "BEFORE calling mobjSession.FTWin32Helper.CloseFoxtrot64Exe(False).", 0, 0, False, 0, True, False, -1)
            End If
            mobjSession.FTWin32Helper.CloseFoxtrot64Exe(False)

            If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod, "AFTER calling mobjSession.FTWin32Helper.CloseFoxtrot64Exe(False).", 0, 0, False, 0, True, False, -1)
            End If
        End If

        ' Entry 4002 is logged only when logins are not ignored and a user name is set; 5003 is
        ' always logged. StopSessionHistoryRecord comes last so both entries fall inside the
        ' session record.
        With mobjSessionStarter.HistoryLogger

            If mobjBuildDef.IgnoreLogins Then
                ' log nothing
            Else
                If mobjUsers.CurrentUser.UserName <> "" Then
                    .LogHistory(4002, "", "", "", "", "", "", "", "", "", False, "", False, "", 0)
                End If
            End If
            .LogHistory(5003, "", "", "", "", "", "", "", "", "", False, "", False, "", 0)

            .StopSessionHistoryRecord()

        End With

MyExit:
        ' Done
        On Error Resume Next
        Exit Sub
MyErrorHandler:
        intErrNum = Err.Number
        strErrDesc = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub


    ''' <summary>
    ''' Init_PreSplashScreen must finish before ShowStep(1) starts the step sequence.
    ''' </summary>
    Private Sub frmManager_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' This is called at app startup
        On Error GoTo MyErrorHandler

        Init_PreSplashScreen()
        ShowStep(1)

        ' Done
        On Error Resume Next
        Exit Sub
MyErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next
    End Sub


    Private Sub frmManager_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        On Error GoTo MyErrorHandler

        ' Minimizing through the title bar takes the same tray path as a refused close.
        If Me.WindowState = FormWindowState.Minimized Then
            MinimizeToTray()
        End If
        If mobjDiag IsNot Nothing AndAlso mobjDiag.DiagToolsMode <> genmDiagToolsMode.NoDiagTools Then
            With tbrDiag
                .SetBounds(0, 0, Me.ClientSize.Width, .StandardHeight)
            End With
        End If

        ' With diagnostic tools shown, the master panel starts below the toolbar. For example, a
        ' client height of 600 and a toolbar bottom of 30 give a panel at y 30 with height 570;
        ' without tools the panel fills the whole client area.
        If mobjDiag IsNot Nothing AndAlso mobjDiag.DiagToolsMode <> genmDiagToolsMode.NoDiagTools Then
            With pnlMaster
                .SetBounds(0, tbrDiag.Bottom,
                       Me.ClientSize.Width,
                       Me.ClientSize.Height - tbrDiag.Bottom)
            End With
        Else
            With pnlMaster
                .SetBounds(0, 0,
                       Me.ClientSize.Width,
                       Me.ClientSize.Height)
            End With
        End If

        ' During these early startup steps only the splash layout applies; after them the current
        ' manager view decides the layout.
        Select Case mvenmStartupStep
            Case genmManagerStartupStep.InitializingDiagProcess, genmManagerStartupStep.SetCurrentDirectory, genmManagerStartupStep.AuthenticateLicense, genmManagerStartupStep.Starting
                DoResize_Splash()
            Case Else
                Select Case mvenmCurrentMgrView
                    Case genmMgrView.Queue
                        DoResize_QueueItem()
                    Case genmMgrView.Bot
                        DoResize_BotView()
                    Case genmMgrView.Credentials
                        DoResize_CredentialView()
                    Case genmMgrView.History
                        DoResize_HistoryView()
                    Case genmMgrView.Jobs
                        DoResize_JobView()
                    Case genmMgrView.Running
                        DoResize_RunningView()
                    Case genmMgrView.Schedule
                        DoResize_ScheduleItemsView()
                    Case genmMgrView.Tracking
                        DoResize_TrackingView()
                    Case genmMgrView.Trigger
                        DoResize_TriggerView()
                    ' The raw value 9 is matched explicitly so it neither resizes anything nor
                    ' gets reported as unexpected.
                    Case 9
                    ' Unhandled views are traced only when tracing is on, but are always printed
                    ' through MyPrintMsg.
                    Case Else
                        If mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn Then
                            mobjDiag.AddTraceItem(System.Reflection.MethodInfo.GetCurrentMethod,
                        "Unexpected Manager view -> " & mvenmCurrentMgrView.ToString, 0, 0, False, 0, True, False, -1)
                        End If
                        MyPrintMsg(System.Reflection.MethodInfo.GetCurrentMethod,
                    "Unexpected Manager view -> " & mvenmCurrentMgrView.ToString)
                End Select


        End Select

        ' Done
        On Error Resume Next
        Exit Sub
MyErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub

    ''' <summary>
    ''' ResizeBegin fires once at the start of a user drag-resize, so the divider location is stored
    ''' before the Resize events of that drag relayout the panels.
    ''' </summary>
    Private Sub frmManager_ResizeBegin(sender As Object, e As EventArgs) Handles Me.ResizeBegin

        On Error GoTo MyErrorHandler

        RememberDividerLoc()

        ' Done
        On Error Resume Next
        Exit Sub
MyErrorHandler:
        Dim intErrNum As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        MyPrintErr(System.Reflection.MethodInfo.GetCurrentMethod, intErrNum, strErrDesc)
        Resume Next

    End Sub

End Class
