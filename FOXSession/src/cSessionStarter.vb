' Builds and drives the start-up of a session. The constructor stores the supplied session,
' tracer, theme and image list, then creates the Win32 helper, settings, history logger, core,
' workstation, globals, license objects and encryption engine, and hands the shared ones to the
' session. InitializePaths moves the session-control file and databases into the program-data
' folder when needed, reads the workstation paths and prepares the core databases. SetUsers then
' builds the users object that StartSession and SecurityLogin read. StartSession opens the session
' table, lets the session start with its recordset, and writes the seat row; UpdateSessionRecord
' and CloseSessionRecord find that row by session number and open and close the DAO connection
' around their own work. Events from the users object and the activation helper are relayed to the
' host, and Dispose blanks the seat row before releasing license handles and helpers.
Option Strict Off
Option Explicit On

Imports DAO
Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection

Imports FOXConstants.modConstants_ClientLicensing
Imports FOXConstants.modConstants_CustomTiers
Imports FOXConstants.modConstants_ErrConstants
Imports FOXConstants.modConstants_FieldConstants_Options
Imports FOXConstants.modConstants_FieldConstants_Sessions
Imports FOXConstants.modConstants_ProductInfo
Imports FOXConstants.modConstants_RegistrySettings
Imports FOXConstants.modConstants_RegistryValues
Imports FOXConstants.modConstants_SecurityConstants
Imports FOXConstants.modConstants_tblName
Imports FOXClientLicense.modLicense
Imports FOXClientLicense.modppAPI
Imports FOXEncryptionHelper.modEncryptionConstants
Imports FOXEnum.modEnums_Session
Imports FOXEnum.modEnums_Exe
Imports FOXEnum.modEnums_History
Imports FOXDiag.modDiag
Imports FOXEnum.modEnums_Licensing
Imports FOXEnum.modEnums_File
Imports FOXEnum.modEnums_Script
Imports FOXEnum.modEnums_Window
Imports FOXEnum.modEnums_Task
Imports FOXWin32.modWin32
Imports FOXWin32.modWin32_Constants
Imports FOXWin32.modWin32_Declarations
Imports FOXCore
Imports FOXCore.modMessage
Imports FOXClientLicense
Imports FOXEnum
Imports FOXLanguage
Imports FOXEncryptionHelper
Imports FOXDiag
Imports FOXWin32
Imports FOXThemes
Imports FOXProject

Public Class CSessionStarter
    Implements IDisposable

#Region "CLASS CONSTANTS"

    'Activation Constants
    Private Const mstrACTIVATION_REGISTRATION_KEY = "YOUR_ACTIVATION_REGISTRATION_KEY"

#End Region
#Region "CLASS VARIABLES"

    ''' <summary>
    ''' Diagnostics tracer, passed to several helpers during setup. Methods here check it for
    ''' Nothing and IsTraceOn before tracing, and Dispose clears it last so the whole teardown can
    ''' still be traced.
    ''' </summary>
    Private mobjDiag As CDiag = Nothing

    ''' <summary>
    ''' The session being started, supplied by the constructor. WithEvents lets its
    ''' BeginSessionRecordUpdate event run UpdateSessionRecord. StartSession sets it to Nothing when
    ''' the session fails to start, and the Diag, Theme, MainImageList and BuildDef setters then
    ''' stop forwarding to it.
    ''' </summary>
    Private WithEvents mobjSession As ISession
    Private mobjTheme As CTheme = Nothing
    ''' <summary>
    ''' Created in SetUpSessionStarter and handed to the session, so both read one settings object.
    ''' The exe, version, demo and silent-mode properties read and write through it, so they fail
    ''' once Dispose has set it to Nothing.
    ''' </summary>
    Private mobjSessionSettings As CSessionSettings = Nothing
    ''' <summary>
    ''' Core services built at setup. Its history logger, application security and Access database
    ''' helper are reused by OpenSessionsConn, SetUsers, SecurityLogin and InitializePaths.
    ''' </summary>
    Private mobjCore As CCore = Nothing
    ''' <summary>
    ''' License object registered during setup with the class constant and then handed to the
    ''' activation helper. Dispose disposes it after the helper.
    ''' </summary>
    Private WithEvents mobjLicActivation As CLicense = Nothing
    ''' <summary>
    ''' Activation helper whose events are relayed to the host by the handlers at the end of the
    ''' class. It supplies the current product that picks the session table and the product key that
    ''' StartSession copies into the settings.
    ''' </summary>
    Private WithEvents mobjLicActivationHelper As CLicenseActivationHelper = Nothing
    ''' <summary>
    ''' Closed and cleared in StartSession's exit path when set.
    ''' </summary>
    Private mobjFileStream As FileStream = Nothing
    Private mobjWorkstation As CWorkstation = Nothing
    Private mobjGlobals As CGlobals = Nothing
    Private WithEvents mobjUsers As CUsers = Nothing
    ''' <summary>
    ''' Closed at the end of StartSession and disposed by Dispose when set; both paths also clear
    ''' the field.
    ''' </summary>
    Private mobjStreamWriter As StreamWriter = Nothing
    ''' <summary>
    ''' Created first during setup because the session and both license objects receive it. Path
    ''' joining, file copies, INI access and OS checks in this class all go through it.
    ''' </summary>
    Private mobjFTWin32 As CWin32Helper = Nothing
    Private mobjDatabaseEngine As CEngine_Database = Nothing

    ''' <summary>
    ''' DAO handles for the session table. OpenSessionsConn fills them and CloseSessionsConn
    ''' releases them, and the methods here pair the two around each read or write of the seat row.
    ''' </summary>
    Private mobjDataSession As TableDef = Nothing
    Private mobjDataBase As Database = Nothing            'CORE File
    Private mobjRecordSet As Recordset = Nothing
    ''' <summary>
    ''' History logger created during setup and shared with the core, its security and its prep
    ''' component. InitializePaths switches it on from UseMsgLog, and the edition handler decides
    ''' whether logging is allowed.
    ''' </summary>
    Private mobjHistoryLogger As CHistoryLogger = Nothing
    Private mobjMainImageList As ImageList = Nothing
    ''' <summary>
    ''' Forced to True during setup; the RequireLicense property can change it afterwards.
    ''' </summary>
    Private mblnRequireLicense As Boolean
    ''' <summary>
    ''' Build definition set through BuildDef. StartSession and UpdateSessionRecord read
    ''' IgnoreLicensing from it without a Nothing check, so it must be set before either runs.
    ''' </summary>
    Private mobjBuildDef As CBuildDef

    ''' <summary>
    ''' Encryption engine created last during setup and disposed in Dispose.
    ''' </summary>
    Private mobjEncryption As CEngine_Encryption
    'DDE Related
    Private mstrDDEStatusMessage As String

    ''' <summary>
    ''' Full path of the session-control configuration file. EnsureConfigFilesAreInProgramDataFolder
    ''' sets it and InitializePaths passes it to the workstation; it stays empty until then.
    ''' </summary>
    Private mstrFTSessionControlPath As String
    ''' <summary>
    ''' Set to False during setup and to True as Dispose begins.
    ''' </summary>
    Private mblnTerminating As Boolean
    Private mblnDailyTipDisplayed As Boolean
    ''' <summary>
    ''' Copied from the build definition when BuildDef is set. The
    ''' OverrideProductVersionMaintenanceFlag property changes only this field and leaves the
    ''' matching global alone.
    ''' </summary>
    Private mblnOverrideProductVersionMaintenanceFlag As Boolean


#End Region
#Region "CLASS EVENTS"
    Event RequestViewChange(ByVal venmNewView As genmViewCenterView)
    Event HandleBusyOleServer(ByVal blnHandle As Boolean, ByVal intRetryTimeMilliseconds As Integer)
    Event AfterSetCurrentTask(ByRef objTask As CTask)
    Event RefreshRecentDocs()
    Event SelectorTargetingStarted()
    Event SelectorTargetingStopped()
    Event FindFormHandleChanged(ByVal hwndNewWindowHandle As IntPtr)
    Event ImageEditorFormHandleChanged(ByVal hwndImageViewerForm As IntPtr)
    ''' <summary>
    ''' Raised with the helper's arguments unchanged, from the handler for the activation helper's
    ''' event of the same name.
    ''' </summary>
    Event DisplayReleaseUpdateNotificationBar(venmProductVersionUpdate As genmProductVersionUpdate,
                                              strIconKey As String,
                                              strNotificationBarText As String,
                                              strLinkText As String)
    Event HideReleaseUpdateNotificationBar()
    Event OpModeChanged()
    Event ClearRecentDocs()
    Event SendDDECommand(ByVal strCommand As String, ByVal strChannel As String)
    ''' <summary>
    ''' Raised after the users object finishes a user change, once this class has updated the seat
    ''' row and the session's user.
    ''' </summary>
    Event UserChangeCompleted()

    '** WARNING: You *MUST* use a trace tool which creates a separate file to see these tracings. As these events trace from the main Form_Click() event,
    '            your main trace file will become corrupt. Gather err.number from the main Form_Click() event, then view the corresponding number here for the source.
    Private Sub mobjUsers_UserChangeCompleted(ByRef strPrevUserName As String) Handles mobjUsers.UserChangeCompleted
        On Error GoTo Err_
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        ' UpdateSessionRecord runs before the session's user is replaced, so the AppUsername it
        ' writes from mobjSession.CurrentUser is still the previous user. With its default
        ' arguments it does nothing unless the workstation uses the message log.
        UpdateSessionRecord()

        'Must process login history before updating the session record
        mobjSession.CurrentUser = mobjUsers.CurrentUser

        ' A change that leaves no current user is recorded as a history event. UserChangeCompleted
        ' is raised whether or not a user is present.
        If mobjUsers.CurrentUser Is Nothing Then
            mobjHistoryLogger.LogHistory(genmHistoryEventID.genmHistoryEventID_NoLoginOrNoValidUser)
        End If

        RaiseEvent UserChangeCompleted()

        ' From here errors are ignored, so the exit trace cannot send control back into the
        ' handler.
        On Error Resume Next
        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If
        Exit Sub

Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If
        ' The error is traced and reported, and Resume Next continues after the failing statement,
        ' so the handler still reaches RaiseEvent when an earlier step fails.
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        Resume Next
    End Sub

    Event RunStateChanged(ByVal intRunState As genmRunState)
    Event ToggleDiagnosticTools(ByVal blnToolsOn As Boolean)
    Event StopTrace()
    Event ClipboardAvailable()
    Event ClipboardUnavailable()
    Event DirtyChanged()
    Event AfterCloseScriptProject()
    Event BeforeOpenScriptProject(ByVal strScriptProjectName As String)
    Event AfterOpenScriptProject(ByVal strScriptProjectName As String)
    Event ReadProjectFailed()
    Event RefreshDeploymentGrid()
    Event SynchAllLoopActions(ByVal strOldName As String, ByVal strNewName As String)
    Event AfterOpenDatabase(ByVal strNewTableName As String)
    Event AfterCloseDatabase(ByVal strTableName As String)
    ''' <summary>
    ''' Raised by StartSession after a successful start.
    ''' </summary>
    Event SessionInit()
    Event StatusChanged()
    Event InterfaceEvent(ByVal nUIEvent As genmMainFormShowState)
    Event DDEDataPoke(ByVal strDDEData As String)
    Event StayOnTopChanged()
    Event StateChange()
    Event ShowOfflineMsg()
    Event ShowUnauthorizedVersionMsg(ByRef objCurrentVersionInfo As CVersionInfo, ByRef objLastAllowedOfficialVersionInfo As CVersionInfo)
    Event ShowUnsupportedVersionMsg(ByRef objCurrentVersionInfo As CVersionInfo, ByRef objLastAllowedOfficialVersionInfo As CVersionInfo)
    ''' <summary>
    ''' Raised by SecurityLogin. The handler reports the chosen profile ID, user name and success
    ''' through the ByRef parameters; the profile ID and user name start as 0 and empty.
    ''' </summary>
    Event ShowLoginForm(ByVal strUserDatabasePath As String, ByVal intParentWindowHandle As Integer,
                        ByVal objEdition As CEdition, ByVal blnUseLDAPAuth As Boolean, ByVal strTitlebarCaption As String,
                        ByRef intProfileID As Integer, ByRef strUsername As String, ByVal blnRequireAdminPrivileges As Boolean,
                        ByRef blnLoginSuccessful As Boolean)

#End Region
#Region "FULLY HANDLED PROPERTIES"
    ''' <summary>
    ''' Setting the tracer also gives it to the held session. Helpers created during setup keep the
    ''' tracer they were given then.
    ''' </summary>
    Public Property Diag() As CDiag
        Get
            Diag = mobjDiag
        End Get
        Set(ByVal Value As CDiag)
            mobjDiag = Value
            If Not mobjSession Is Nothing Then
                mobjSession.Diag = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Empty until EnsureConfigFilesAreInProgramDataFolder has run, normally through
    ''' InitializePaths.
    ''' </summary>
    Public ReadOnly Property FTSessionControlPath As String
        Get
            FTSessionControlPath = mstrFTSessionControlPath
        End Get
    End Property

    ''' <summary>
    ''' Returns the held session as CSession; this is Nothing after a failed StartSession or after
    ''' Dispose.
    ''' </summary>
    Public ReadOnly Property Session() As CSession
        Get
            Session = mobjSession
        End Get
    End Property

    ''' <summary>
    ''' Pass-through to the session settings, like the ExePath and ExeVersion properties below, so
    ''' these fail after Dispose.
    ''' </summary>
    Public Property AppExeName() As String
        Get
            AppExeName = Me.mobjSessionSettings.AppExeName
        End Get
        Set(ByVal Value As String)
            Me.mobjSessionSettings.AppExeName = Value
        End Set
    End Property

    Public Property BuildDef As CBuildDef
        Get
            BuildDef = Me.mobjBuildDef
        End Get
        Set(value As CBuildDef)
            ' Errors in the setter are reported and skipped one statement at a time, so a failing
            ' flag still lets the other flags copy and the session receive the definition.
            On Error GoTo Err_
            Me.mobjBuildDef = value

            ' Each build flag is copied into process-wide globals that other modules read.
            ' gblnDistributorMode and gblnDistributor both take DistributorMode, so the
            ' DistributorVersion property reports it until that property is set separately.
            If Not Me.mobjBuildDef Is Nothing Then
                With Me.mobjBuildDef
                    Me.mblnOverrideProductVersionMaintenanceFlag = .OverrideServerMaintFlag
                    ' The pre-release flag goes both to the session settings, where
                    ' ExeVersionPreRelease reads it, and to the gblnPrerelease global below.
                    Me.mobjSessionSettings.ExeVersionPreRelease = .PreRelease

                    gblnAlviTroBrinovoBuild = .IsAlvitroBuild
                    gblnSingleSeat = .SingleSeat
                    gblnIgnore_Licensing = .IgnoreLicensing
                    gblnIgnore_Login = .IgnoreLogins
                    gblnPrerelease = .PreRelease
                    gblnShow_Prerelease_Msg = .ShowPreReleaseMsg
                    gblnApply_Hard_Expiration_Date = .ApplyHardExpirationDate
                    gdtHard_Expiration_Date = .HardExpirationDate
                    gblnAllowAutoActivation = .AllowAutoTrial
                    gintAutoActivationDays = .AutoTrialDays
                    gblnOverrideProductVersionMaintenanceFlag = .OverrideServerMaintFlag
                    gblnDistributorMode = .DistributorMode
                    gblnDistributor = .DistributorMode
                    ' Demo mode here goes to the licensing module. The DemoMode property of this
                    ' class reads the session settings instead, so the two values can differ.
                    FOXClientLicense.modLicense.DemoMode = .DemoMode

                End With

            End If

            ' The definition is forwarded even when it is Nothing, so the session always matches
            ' this object while a session is held.
            If Me.mobjSession IsNot Nothing Then
                Me.mobjSession.BuildDef = value
            End If
            On Error Resume Next
            Exit Property
Err_:
            Dim lngErrNumber As Integer = Err.Number
            Dim strErrDesc As String = Err.Description
            ' This setter reports errors but does not trace them, unlike most methods here.
            Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            Resume Next
        End Set
    End Property

    Public ReadOnly Property HistoryLogger As CHistoryLogger
        Get
            HistoryLogger = mobjHistoryLogger
        End Get
    End Property

    Public Property DailyTipDisplayed As Boolean
        Get
            DailyTipDisplayed = mblnDailyTipDisplayed
        End Get
        Set(ByVal value As Boolean)
            mblnDailyTipDisplayed = value
        End Set
    End Property

    Public Property DemoMode As Boolean
        Get
            DemoMode = mobjSessionSettings.DemoMode
        End Get
        Set(ByVal blnValue As Boolean)
            mobjSessionSettings.DemoMode = blnValue
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the same global that the BuildDef setter fills from DistributorMode.
    ''' </summary>
    Public Property DistributorVersion As Boolean
        Get
            DistributorVersion = gblnDistributor
        End Get
        Set(ByVal Value As Boolean)
            gblnDistributor = Value
        End Set
    End Property

    Public ReadOnly Property EncryptonEngine As CEngine_Encryption
        Get
            EncryptonEngine = mobjEncryption
        End Get
    End Property

    Public Property ExePath() As String
        Get
            ExePath = Me.mobjSessionSettings.ExePath
        End Get
        Set(ByVal strExePath As String)
            Me.mobjSessionSettings.ExePath = strExePath
        End Set
    End Property

    ''' <summary>
    ''' The four ExeVersion parts are filled from the assembly version during setup, and the license
    ''' helper copies three of them from these properties.
    ''' </summary>
    Public Property ExeVersionBuild() As Integer
        Get
            ExeVersionBuild = Me.mobjSessionSettings.ExeVersionBuild
        End Get
        Set(ByVal Value As Integer)
            Me.mobjSessionSettings.ExeVersionBuild = Value
        End Set
    End Property

    Public Property ExeVersionMajor() As Integer
        Get
            ExeVersionMajor = Me.mobjSessionSettings.ExeVersionMajor
        End Get
        Set(ByVal intExeVersionMajor As Integer)
            Me.mobjSessionSettings.ExeVersionMajor = intExeVersionMajor
        End Set
    End Property

    Public Property ExeVersionMinor() As Integer
        Get
            ExeVersionMinor = Me.mobjSessionSettings.ExeVersionMinor
        End Get
        Set(ByVal intExeVersionMinor As Integer)
            Me.mobjSessionSettings.ExeVersionMinor = intExeVersionMinor
        End Set
    End Property

    Public Property ExeVersionRevision() As Integer
        Get
            ExeVersionRevision = Me.mobjSessionSettings.ExeVersionRevision
        End Get
        Set(intExeVersionRevision As Integer)
            Me.mobjSessionSettings.ExeVersionRevision = intExeVersionRevision
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the BuildDef setter fills it from PreRelease.
    ''' </summary>
    Public ReadOnly Property ExeVersionPreRelease() As Boolean
        Get
            ExeVersionPreRelease = Me.mobjSessionSettings.ExeVersionPreRelease
        End Get
    End Property

    Public ReadOnly Property ExpireMode() As Integer
        Get
            ExpireMode = gintExpireMode
        End Get
    End Property

    ''' <summary>
    ''' The handle is stored both in the ghwndFTAppHandle global, which SecurityLogin passes to the
    ''' login form as its parent, and in the session settings, which the getter reads.
    ''' </summary>
    Public Property FTAppHandle() As IntPtr
        Get
            FTAppHandle = mobjSessionSettings.FTAppHandle
        End Get
        Set(ByVal Value As IntPtr)
            ghwndFTAppHandle = Value
            Me.mobjSessionSettings.FTAppHandle = Value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the activation helper, so it fails before setup creates the helper and after
    ''' Dispose clears it.
    ''' </summary>
    Public Property BotMode() As Boolean
        Get
            BotMode = Me.mobjLicActivationHelper.BotMode
        End Get
        Set(ByVal Value As Boolean)
            Me.mobjLicActivationHelper.BotMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Process-wide flag. Together with SilentMode it makes StartSession switch the op mode to
    ''' macro, and StartSessionHistoryRecord uses it to pick the product label.
    ''' </summary>
    Public Property FoxtrotX() As Boolean
        Get
            FoxtrotX = gblnFoxtrotX
        End Get
        Set(ByVal Value As Boolean)
            gblnFoxtrotX = Value
        End Set
    End Property

    Public ReadOnly Property FTWin32Helper() As CWin32Helper
        Get
            FTWin32Helper = mobjFTWin32
        End Get
    End Property

    ''' <summary>
    ''' Replacing the globals here does not reach the session, which keeps the instance it was given
    ''' during setup. InitializePaths, StartSession, SetUsers and SecurityLogin use the current one.
    ''' </summary>
    Public Property Globals As CGlobals
        Get
            Globals = mobjGlobals
        End Get
        Set(ByVal objGlobals As CGlobals)
            mobjGlobals = objGlobals
        End Set
    End Property

    Public Property HelpFilePath() As String
        Get
            HelpFilePath = gstrHelpFilePath
        End Get
        Set(ByVal xHelpFilePath As String)
            gstrHelpFilePath = xHelpFilePath
        End Set
    End Property

    ''' <summary>
    ''' Reads the licensing module's global computer ID; this class does not set it.
    ''' </summary>
    Public ReadOnly Property LicenseComputerID() As Integer
        Get
            LicenseComputerID = gintComputerID
        End Get
    End Property

    Public ReadOnly Property LicenseActivation() As CLicense
        Get
            LicenseActivation = mobjLicActivation
        End Get
    End Property

    Public ReadOnly Property LicActivationHelper As CLicenseActivationHelper
        Get
            LicActivationHelper = mobjLicActivationHelper
        End Get
    End Property

    ''' <summary>
    ''' Reset to False during setup and by CloseSessionRecord whenever it opens the session table.
    ''' </summary>
    Public ReadOnly Property Licensed() As Boolean
        Get
            Licensed = gblnLicensed
        End Get
    End Property

    ''' <summary>
    ''' Filled once during setup from the Win32 helper's computer name.
    ''' </summary>
    Public ReadOnly Property LocalMachineName() As String
        Get
            LocalMachineName = gstrLocalMachineName
        End Get
    End Property

    ''' <summary>
    ''' Forwarded to the session when one is held, like Theme.
    ''' </summary>
    Public Property MainImageList() As ImageList
        Get
            MainImageList = mobjMainImageList
        End Get
        Set(ByVal Value As ImageList)
            mobjMainImageList = Value

            If Not mobjSession Is Nothing Then
                mobjSession.MainImageList = Value
            End If
        End Set
    End Property

    Public Property MgrHelpFilePath() As String
        Get
            MgrHelpFilePath = gstrMgrHelpFilePath
        End Get
        Set(ByVal xMgrHelpFilePath As String)
            gstrMgrHelpFilePath = xMgrHelpFilePath
        End Set
    End Property

    Public Property OverrideProductVersionMaintenanceFlag As Boolean
        Set(value As Boolean)
            mblnOverrideProductVersionMaintenanceFlag = value
        End Set
        Get
            OverrideProductVersionMaintenanceFlag = mblnOverrideProductVersionMaintenanceFlag
        End Get
    End Property
    ''' <summary>
    ''' Required to indicate when a license must be present in order to proceed
    ''' besides Editions that are not Full/Enterprise/Business, 
    ''' a license must also be present when another license-dependant scenario requires it (i.e., a Foxt802a -> Full conversion)
    ''' </summary>
    ''' <value>True/False</value>
    ''' <returns>True/False</returns>
    ''' <remarks></remarks>
    Public Property RequireLicense() As Boolean
        Get
            ' The constructor's setup forces the field to True, so only values set after
            ' construction take effect.
            RequireLicense = mblnRequireLicense
        End Get
        Set(ByVal value As Boolean)
            mblnRequireLicense = value
        End Set
    End Property

    Public ReadOnly Property RequireLogin() As Boolean
        Get
            ' Reads the current globals, so it fails if Globals has been set to Nothing or after
            ' Dispose.
            RequireLogin = mobjGlobals.RequireLogins
        End Get
    End Property

    Public Property Server() As String
        Get
            ' The workstation's license server path. InitializePaths copies it into the activation
            ' helper and StartSession copies it into the settings, so a later change here does not
            ' update those copies.
            Server = mobjWorkstation.LicenseSvrPath
        End Get
        Set(strServer As String)
            mobjWorkstation.LicenseSvrPath = strServer
        End Set
    End Property

    Public ReadOnly Property SessionSettings() As CSessionSettings
        Get
            SessionSettings = mobjSessionSettings
        End Get
    End Property

    ''' <summary>
    ''' StartSession reads this through the settings, together with the FoxtrotX flag, to choose the
    ''' macro op mode.
    ''' </summary>
    Public WriteOnly Property SilentMode As Boolean
        Set(ByVal value As Boolean)
            mobjSessionSettings.SilentMode = value
        End Set
    End Property

    Public Property Theme() As CTheme
        Get
            Theme = mobjTheme
        End Get
        Set(ByVal Value As CTheme)
            mobjTheme = Value

            If Not mobjSession Is Nothing Then
                mobjSession.Theme = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing until SetUsers runs; each SetUsers call replaces it.
    ''' </summary>
    Public ReadOnly Property Users() As CUsers
        Get
            Users = mobjUsers
        End Get
    End Property

    Public ReadOnly Property Version() As String
        Get
            ' A fixed string, unrelated to the assembly version behind the ExeVersion properties.
            Version = "1.0"
        End Get
    End Property

    ''' <summary>
    ''' Replacing the workstation here affects later path, session-table and seat-row work. The
    ''' session receives it only when StartSession hands it over.
    ''' </summary>
    Public Property Workstation As CWorkstation
        Get
            Workstation = mobjWorkstation
        End Get
        Set(ByVal objWorkstation As CWorkstation)
            mobjWorkstation = objWorkstation
        End Set
    End Property

#End Region
#Region "CLASS SUBROUTINES"
    ''' <summary>
    ''' The session is stored before the other assignments because the Diag, Theme and MainImageList
    ''' setters forward to it. Setup then builds the helpers and shares them with the session. Setup
    ''' traps its own errors; any other exception is swallowed here, leaving the object as far as
    ''' construction got.
    ''' </summary>
    Public Sub New(ByRef objSession As ISession, ByRef objDiag As CDiag, ByRef objTheme As CTheme, ByRef objImageList As ImageList)
        Try
            Me.mobjSession = objSession
            Me.Diag = objDiag
            Me.Theme = objTheme
            Me.MainImageList = objImageList
            ' Runs after the assignments above so the tracer is already held and can be given to
            ' the helpers that setup creates.
            SetUpSessionStarter()
        Catch ex As Exception

        End Try

    End Sub

    ' IDisposable
    Private mblnDisposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal blnDisposing As Boolean)
        ' Tears down in a fixed order: the seat row is blanked, the license file handles are
        ' closed, the users object and helpers are released, the message queue is pumped briefly,
        ' and the session is disposed near the end with the tracer cleared last. Errors resume at
        ' the next statement, so one failed step does not stop the rest.
        On Error GoTo Err_
        ' The disposed flag set at the end makes repeat calls skip all teardown.
        If Not Me.mblnDisposedValue Then

            'Deregistration & event unsubscription should take place first
            If Not Me.mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
                    If blnDisposing Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "blnDisposing = True -> Explicitly called programmatically")
                    Else
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "blnDisposing = False -> Called by Garbage Collection via Finalize() method")
                    End If
                End If
            End If

            mblnTerminating = True
            ' The seat row is cleared at shutdown, while the workstation and session are still held.
            CloseSessionRecord()

            ' Closes the license-protection handles held in module globals. Only the semaphore
            ' handle is reset here; the disposed flag keeps a second pass from reaching these
            ' calls again.
            If gptrSemaphoreFileHandle <> Nothing Then
                pp_semclose(gptrSemaphoreFileHandle)
                gptrSemaphoreFileHandle = Nothing
            End If

            If gptrPPLicFileHandle <> Nothing Then
                pp_lfclose(gptrPPLicFileHandle)
            End If

            If gptrPPRPA2FileHandle <> Nothing Then
                pp_lfclose(gptrPPRPA2FileHandle)
            End If

            ' Setting the WithEvents field to Nothing also detaches its UserChangeCompleted
            ' handler, so no user change reaches this object during the rest of the teardown.
            If Not Me.mobjUsers Is Nothing Then
                mobjUsers.Dispose()
                Me.mobjUsers = Nothing
            End If

            ' The workstation, globals and history logger are dropped here without being disposed.
            Me.mobjWorkstation = Nothing
            Me.mobjGlobals = Nothing
            Me.mobjHistoryLogger = Nothing

            If Not Me.mobjStreamWriter Is Nothing Then
                Me.mobjStreamWriter.Dispose()
                Me.mobjStreamWriter = Nothing
            End If

            ' The activation helper is disposed before the license object it wraps. Assigning
            ' Nothing to both WithEvents fields detaches the relay handlers.
            If Not Me.mobjLicActivationHelper Is Nothing Then
                Me.mobjLicActivationHelper.Dispose()
                Me.mobjLicActivationHelper = Nothing
            End If

            If Not Me.mobjLicActivation Is Nothing Then
                Me.mobjLicActivation.Dispose()
                Me.mobjLicActivation = Nothing
            End If

            If Not Me.mobjCore Is Nothing Then
                Me.mobjCore = Nothing
            End If

            ' After this line, the properties that pass through the session settings fail.
            Me.mobjSessionSettings = Nothing

            If Not mobjFTWin32 Is Nothing Then
                mobjFTWin32.Dispose()
                mobjFTWin32 = Nothing
            End If

            If Not mobjTheme Is Nothing Then
                Me.mobjTheme = Nothing
            End If

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    If Not mobjEncryption Is Nothing Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> mobjEncryption.Dispose: mobjEncryption is not Nothing")
                    Else
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> mobjEncryption.Dispose: mobjEncryption is Nothing")
                    End If
                End If
            End If

            If Not mobjEncryption Is Nothing Then
                mobjEncryption.Dispose()
                mobjEncryption = Nothing
            End If
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> mobjEncryption.Dispose")
                End If
            End If

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Bef -> Run of FOXTimer.CHighPerformanceTimer in Dispose")
                End If
            End If

            ' Repeats Pause(50) and DoEvents until the first timer reports more than 100 elapsed
            ' milliseconds, so window messages queued during teardown are processed while the
            ' session still exists.
            Dim pobjHighPerformanceTimer As New FOXTimer.CHighPerformanceTimer
            Dim pobjHighPerformanceTimer2 As New FOXTimer.CHighPerformanceTimer

            pobjHighPerformanceTimer.StartTimer()
            Dim dblWaitTime As Double = 0

            Do
                pobjHighPerformanceTimer2.Pause(50)
                dblWaitTime = pobjHighPerformanceTimer.GetElapsedMillisecs()
                Application.DoEvents()
            Loop Until dblWaitTime > 100

            If Not mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Aft -> Run of FOXTimer.CHighPerformanceTimer in Dispose")
                End If
            End If
            pobjHighPerformanceTimer2 = Nothing
            pobjHighPerformanceTimer = Nothing

            ' The session is disposed near the end, so the seat-row blanking and the message
            ' pumping above still had it available.
            If Not Me.mobjSession Is Nothing Then
                Me.mobjSession.Dispose()
                Me.mobjSession = Nothing
            End If

            If Not mobjDiag Is Nothing Then
                If Me.mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
                End If
                ' The tracer is cleared after its final exit trace, so every earlier step could
                ' still log.
                mobjDiag = Nothing
            End If
        End If
        Me.mblnDisposedValue = True
        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Not Me.mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        Resume Next
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal blnDisposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


#End Region

    ''' <summary>
    ''' Moves the session-control file and four databases from the older layout into the
    ''' program-data folder, then points the file's path entries at wherever each database ends up.
    ''' Migration runs only when the session-control file is missing from the prefs folder;
    ''' otherwise the method only traces. The result is True once the end is reached, because
    ''' migration failures are traced rather than returned.
    ''' </summary>
    Public Function EnsureConfigFilesAreInProgramDataFolder() As Boolean
        On Error GoTo Err_

        'We need to inspect the Foxtrot Path Maps in the FTSessionControl_Path file for any PREPdata element 
        'that needs to be updated to the new C:\programdata\Foxtrot values.

        'This function shall migrate the mdbs if they are necessary from C:\Foxtrot to C:\Programdata\Foxtrot and retarget the session control file.

        'Example : PREPdata = "c:\foxtrot"
        'Needs to become PREPdata = "c:\programdata\foxtrot suite"

        Dim strFoxtrotPrepdata As String = ""
        Dim strLicenseSvrPath As String = ""
        Dim strGlobalSettingsPath As String = ""
        Dim strUserCfgPath As String = ""
        Dim strMsgLogPath As String = ""
        Dim strCurrentExePath As String = ""

        Dim blnFoundFileInVirtualStore As Boolean = False

        ' The session-control path uses the prefs folder returned for True, while the migration
        ' target comes from the call returned for False; the existence check below tests the
        ' former.
        mstrFTSessionControlPath = mobjFTWin32.FinishPath(mobjFTWin32.GetDefaultPrefsPath("", True), "FTSessionControl.cfg")

        strFoxtrotPrepdata = mobjFTWin32.GetDefaultPrefsPath("", False) 'gets C:\programdata\Foxtrot Suite
        If mobjFTWin32.FileExists(mstrFTSessionControlPath, True, False) = False Then
            'The session control file is not in the c:\programdata\foxtrot suite folder.  That means that we must migrate it.

            strGlobalSettingsPath = strFoxtrotPrepdata
            ' Presetting these paths to the program-data folder covers a missing old file. In that
            ' case MigrateFile reads nothing, the restricted-folder checks below test the
            ' program-data folder, and because strLicenseSvrPath stays empty rather than
            ' NO_SERVER_PATH, the branches write the program-data folder into the new file.
            strUserCfgPath = strFoxtrotPrepdata
            strMsgLogPath = strFoxtrotPrepdata
            strCurrentExePath = strFoxtrotPrepdata

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The FTSessionControl file Does not EXISTS! in the C:\ProgramData\Foxtrot Suite folder.")
                End If
            End If

            'We want to determine if the C:\Foxtrot files ever landed on the workstation.
            If MigrateFile(strFileName:="FTSessionControl.cfg", strLicenseSvrPath:=strLicenseSvrPath,
                                       strGlobalSettingsPath:=strGlobalSettingsPath, strUserCfgPath:=strUserCfgPath,
                                       strMsgLogPath:=strMsgLogPath, strManagerSettingsPath:=strCurrentExePath,
                                       blnFoundFileInVirtualStore:=blnFoundFileInVirtualStore, blnCFG:=True) = True Then

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The " & mstrFTSessionControlPath & "\FTSessionControl.cfg file has migrated.")
                    End If
                End If

                ' Each database is judged by the folder that the old file named for it. A folder
                ' Windows restricts is migrated out; an unrestricted folder is kept in the file
                ' unless the install is new.
                If mobjFTWin32.IsInWindowsRestrictedFolder(strUserCfgPath) = True Then

                    ' The database migrations pass empty path arguments, so MigrateFile reads
                    ' nothing and only moves the file. blnFoundFileInVirtualStore is shared by all
                    ' five calls, and MigrateFile only ever sets it to True, so a virtual-store
                    ' find for an earlier file also steers the later branches.
                    If MigrateFile(strFileName:="FTConfiguration.mdb",
                                           strLicenseSvrPath:="",
                                           strGlobalSettingsPath:="",
                                           strUserCfgPath:="",
                                           strMsgLogPath:="",
                                           strManagerSettingsPath:="",
                                           blnFoundFileInVirtualStore:=blnFoundFileInVirtualStore,
                                           blnCFG:=False) = True Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strUserCfgPath & "\FTConfiguration.mdb file has SUCCEEDED.")
                            End If
                        End If

                        ' NO_SERVER_PATH is the default that ReadFTSessionControlCFG returns when
                        ' the old file has no Server entry. It is taken here as a new install
                        ' whose file was never filled in, so the database path goes to the
                        ' program-data folder.
                        If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTConfiguration.mdb is in a new install and the CFG file has not been initialized.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "UsersPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                        ElseIf blnFoundFileInVirtualStore = True Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strUserCfgPath & "\FTConfiguration.mdb was in the virtual store it has been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            ' With a virtual-store find, MigrateFile has copied from the virtual
                            ' store into the program-data folder, so the entry points there.
                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "UsersPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                        Else

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strUserCfgPath & "\FTConfiguration.mdb was not in the virtual store it has not been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            ' Otherwise MigrateFile copied nothing for this database, and the
                            ' entry keeps its old restricted folder.
                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "UsersPath", strUserCfgPath, mstrFTSessionControlPath)

                        End If

                    Else

                        ' When the database move fails, UsersPath is left unwritten.
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strUserCfgPath & "\FTConfiguration.mdb file has FAILED.")
                            End If
                        End If

                    End If

                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The " & strUserCfgPath & "\FTConfiguration.mdb file is NOT IN A RESTRICTED FOLDER.")
                        End If
                    End If

                    If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTConfiguration.mdb is in a new install and the CFG file has not been initialized")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("PATHS", "UsersPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTConfiguration.mdb is in an existing install with the mdbs in the local exe directory")
                            End If
                        End If

                        ' An existing install in an unrestricted folder keeps that folder for
                        ' UsersPath, with nothing copied.
                        Call mobjFTWin32.WritePrivateProfileString("PATHS", "UsersPath", strUserCfgPath, mstrFTSessionControlPath)

                    End If

                End If

                ' The same decision is repeated for the globals database, whose entry lives under
                ' SessionMgr rather than PATHS.
                If mobjFTWin32.IsInWindowsRestrictedFolder(strGlobalSettingsPath) = True Then

                    If MigrateFile(strFileName:="FTGlobals.mdb",
                                           strLicenseSvrPath:="",
                                           strGlobalSettingsPath:="",
                                           strUserCfgPath:="",
                                           strMsgLogPath:="",
                                           strManagerSettingsPath:="",
                                           blnFoundFileInVirtualStore:=blnFoundFileInVirtualStore,
                                           blnCFG:=False) = True Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strGlobalSettingsPath & "\FTGlobals.mdb file has SUCCEEDED.")
                            End If
                        End If

                        If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTGlobals.mdb is in a new install and the CFG file has not been initialized")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("SessionMgr", "GlobalPath", strFoxtrotPrepdata, mstrFTSessionControlPath)
                        ElseIf blnFoundFileInVirtualStore = True Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strGlobalSettingsPath & "\FTGlobals.mdb was in the virtual store it has been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("SessionMgr", "GlobalPath", strFoxtrotPrepdata, mstrFTSessionControlPath)
                        Else

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strGlobalSettingsPath & "\FTGlobals.mdb was not in the virtual store it has not been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("SessionMgr", "GlobalPath", strGlobalSettingsPath, mstrFTSessionControlPath)

                        End If

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strGlobalSettingsPath & "\FTGlobals.mdb file has FAILED.")
                            End If
                        End If

                    End If

                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The " & strGlobalSettingsPath & "\FTGlobals.mdb file is NOT IN A RESTRICTED FOLDER.")
                        End If
                    End If

                    If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTGlobals.mdb is in a new install and the CFG file has not been initialized.")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("SessionMgr", "GlobalPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strGlobalSettingsPath & "\FTGlobals.mdb is in an existing install with the mdbs in a non restricted directory.")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("SessionMgr", "GlobalPath", strGlobalSettingsPath, mstrFTSessionControlPath)

                    End If

                End If

                ' The same decision is repeated for the manager database and its ManagerPath
                ' entry.
                If mobjFTWin32.IsInWindowsRestrictedFolder(strCurrentExePath) = True Then

                    If MigrateFile(strFileName:="FTManager.mdb",
                                           strLicenseSvrPath:="",
                                           strGlobalSettingsPath:="",
                                           strUserCfgPath:="",
                                           strMsgLogPath:="",
                                           strManagerSettingsPath:="",
                                           blnFoundFileInVirtualStore:=blnFoundFileInVirtualStore,
                                           blnCFG:=False) = True Then
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strCurrentExePath & "\FTManager.mdb file has SUCCEEDED.")
                            End If
                        End If

                        If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTManager.mdb is in a new install and the CFG file has not been initialized")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "ManagerPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                        ElseIf blnFoundFileInVirtualStore = True Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strCurrentExePath & "\FTManager.mdb was in the virtual store it has been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "ManagerPath", strFoxtrotPrepdata, mstrFTSessionControlPath)
                        Else
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strCurrentExePath & "\FTManager.mdb was not in the virtual store it has not been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "ManagerPath", strCurrentExePath, mstrFTSessionControlPath)

                        End If

                    Else
                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strCurrentExePath & "\FTManager.mdb file has FAILED.")
                            End If
                        End If

                    End If

                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The " & strCurrentExePath & "\FTManager.mdb file is NOT IN A RESTRICTED FOLDER.")
                        End If
                    End If

                    If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTManager.mdb is in a new install and the CFG file has not been initialized.")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("SessionMgr", "ManagerPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strCurrentExePath & "\FTManager.mdb is in an existing install with the mdbs in a non restricted directory.")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("PATHS", "ManagerPath", strCurrentExePath, mstrFTSessionControlPath)
                    End If

                End If

                ' Last, the same decision is made for the system database, which OpenSessionsConn
                ' opens for the session tables, under PATHS MessageLogPath.
                If mobjFTWin32.IsInWindowsRestrictedFolder(strMsgLogPath) = True Then

                    If MigrateFile(strFileName:="FTSystem.mdb",
                                   strLicenseSvrPath:="",
                                   strGlobalSettingsPath:="",
                                   strUserCfgPath:="",
                                   strMsgLogPath:="",
                                   strManagerSettingsPath:="",
                                   blnFoundFileInVirtualStore:=blnFoundFileInVirtualStore,
                                   blnCFG:=False) = True Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strMsgLogPath & "\FTSystem.mdb file has SUCCEEDED.")
                            End If
                        End If

                        If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTSystem.mdb is in a new install and the CFG file has not been initialized.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "MessageLogPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                        ElseIf blnFoundFileInVirtualStore = True Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strMsgLogPath & "\FTSystem.mdb was in the virtual store it has been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "MessageLogPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                        Else

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strMsgLogPath & "\FTSystem.mdb was not in the virtual store it has not been copied to C:\ProgramData\Foxtrot Suite.")
                                End If
                            End If

                            Call mobjFTWin32.WritePrivateProfileString("PATHS", "MessageLogPath", strMsgLogPath, mstrFTSessionControlPath)

                        End If

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate " & strMsgLogPath & "\FTSystem.mdb file has FAILED.")
                            End If
                        End If

                    End If

                Else
                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The " & strMsgLogPath & "\FTSystem.mdb file is NOT IN A RESTRICTED FOLDER.")
                        End If
                    End If

                    If Trim(strLicenseSvrPath) = "NO_SERVER_PATH" Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This FTSystem.mdb is in a new install and the CFG file has not been initialized.")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("PATHS", "MessageLogPath", strFoxtrotPrepdata, mstrFTSessionControlPath)

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The file " & strMsgLogPath & "\FTSystem.mdb is an existing install with the mdbs in the local exe directory.")
                            End If
                        End If

                        Call mobjFTWin32.WritePrivateProfileString("PATHS", "MessageLogPath", strMsgLogPath, mstrFTSessionControlPath)
                    End If

                End If

            Else
                ' If the session-control file could not be migrated, none of the path entries are
                ' written.
                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The migrate FTSessionControl.cfg file has FAILED.")
                    End If
                End If
            End If

        Else
            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The FTSessionControl file EXISTS! in the C:\ProgramData\Foxtrot Suite folder.")
                End If
            End If
        End If

        EnsureConfigFilesAreInProgramDataFolder = True
        On Error Resume Next
        Exit Function
Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        Resume Next
    End Function

    ''' <summary>
    ''' Releases the session-table connection in dependency order: the recordset is closed, the
    ''' table definition reference is dropped, then the database is closed. With nothing open, each
    ''' step is skipped. Errors resume at the next step, so the result is True in either case.
    ''' </summary>
    Public Function CloseSessionsConn() As Boolean

        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        CloseSessionsConn = False

        ' The recordset is closed first because it was opened from a table definition of this
        ' database.
        If Not mobjRecordSet Is Nothing Then
            mobjRecordSet.Close()
            mobjRecordSet = Nothing
        End If

        If Not mobjDataSession Is Nothing Then
            mobjDataSession = Nothing
        End If

        If Not mobjDataBase Is Nothing Then
            mobjDataBase.Close()
            mobjDataBase = Nothing
        End If

        CloseSessionsConn = True

        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If
        Exit Function

Err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Prepares the paths and databases the session needs, in an order where each step uses the
    ''' result of the one before. Migration sets the session-control path, the workstation reads its
    ''' paths from that file, the globals and license helper take their paths from the workstation,
    ''' and the core prepares the four databases. Only then are the globals and workstation settings
    ''' read from those databases. A failing step is reported and the remaining steps still run.
    ''' </summary>
    Public Sub InitializePaths()
        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        EnsureConfigFilesAreInProgramDataFolder()

        mobjWorkstation.FTSessionControlPath = mstrFTSessionControlPath

        ' The second argument is the folder above the exe folder; for an exe in C:\Apps\Suite\Bin
        ' it is C:\Apps\Suite.
        Call mobjWorkstation.ReadWorkstationCFGPaths(gblnSingleSeat, Directory.GetParent(My.Application.Info.DirectoryPath).ToString)

        'The Globals Path is NEVER changed on the Client side.  It only gets updated on the server side.
        mobjGlobals.GlobalPath = mobjWorkstation.GlobalSettingsPath
        ' The license helper gets the server path here, before StartSession copies the same path
        ' into the settings.
        Me.mobjLicActivationHelper.LicensePath = mobjWorkstation.LicenseSvrPath

        With Me.mobjCore
            ' The four database files are joined to the workstation folders read above:
            ' configuration under UserCfgPath, globals under GlobalSettingsPath, system under
            ' MsgLogPath and manager under ManagerConfigPath.
            Call .CorePrep.PrepAllCoreFiles(mobjFTWin32.FinishPath(mobjWorkstation.UserCfgPath, "FTConfiguration.mdb"), mobjFTWin32.FinishPath(mobjWorkstation.GlobalSettingsPath, "FTGlobals.mdb"),
                                   mobjFTWin32.FinishPath(mobjWorkstation.MsgLogPath, "FTSystem.mdb"), mobjFTWin32.FinishPath(mobjWorkstation.ManagerConfigPath, "FTManager.mdb"),
                                   False, False)
        End With

        'Files will either be in the PREPdata path path or the EXE path, so we only need to read the globals option table once.
        Call mobjGlobals.ReadGlobals()
        'Initialize some client side Workstation defaults directly from the options table
        Call mobjWorkstation.ReadWorkstationSettings(mobjGlobals)

        'Set the HistoryLoggingOn property
        mobjHistoryLogger.IsHistoryLoggingOn = mobjWorkstation.UseMsgLog

        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If
        Exit Sub
Err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub


    ''' <summary>
    ''' Copies one file into the program-data folder from where the older layout kept it, and for
    ''' the session-control file reads its path entries into the ByRef arguments. Sources are tried
    ''' in this order: a given folder for databases; then, when the OS has restricted folders and
    ''' the exe sits in one, the exe's virtual-store folder and then the exe folder; otherwise the
    ''' exe folder, which older systems use only when the program-data folder exists. A failed read,
    ''' a failed rename, or a failed copy from the exe folder returns False.
    ''' </summary>
    Private Function MigrateFile(ByVal strFileName As String, Optional ByVal strSpecificMdbPath As String = "",
                                 Optional ByRef strLicenseSvrPath As String = "",
                                 Optional ByRef strGlobalSettingsPath As String = "",
                                 Optional ByRef strUserCfgPath As String = "",
                                 Optional ByRef strMsgLogPath As String = "",
                                 Optional ByRef strManagerSettingsPath As String = "",
                                 Optional ByRef blnFoundFileInVirtualStore As Boolean = False, Optional blnCFG As Boolean = False) As Boolean
        On Error GoTo Err_

        Dim strVirtualStorePath As String = ""
        Dim strCurrentExePath As String = ""
        Dim strProgramDataPath As String = ""
        Dim strSourceFile As String = ""
        Dim strDestinationFile As String = ""
        Dim strRenameFile As String = ""
        Dim blnCopiedToProgramDDataFolder As Boolean = False

        ' Sources that are moved are renamed with an .OLD suffix, so the same name is not found
        ' there again.
        strRenameFile = strFileName & ".OLD"

        strProgramDataPath = mobjFTWin32.GetFoxtrotProgramDataFolder()
        strCurrentExePath = mobjFTWin32.GetLocalExePath
        strDestinationFile = mobjFTWin32.FinishPath(strProgramDataPath, strFileName)

        ' A given folder applies to databases only; the session-control file ignores
        ' strSpecificMdbPath.
        If blnCFG = False Then
            If Len(strSpecificMdbPath) > 0 Then

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This file has a specific directory to copy it from. -> " & strSpecificMdbPath)
                    End If
                End If

                strSourceFile = mobjFTWin32.FinishPath(strSpecificMdbPath, strFileName)

                If mobjFTWin32.FileExists(strSourceFile, True, False) Then

                    If mobjFTWin32.CopyFile(strSourceFile, strDestinationFile, False) = True Then

                        ' Marks a successful copy from the given folder, so the virtual-store
                        ' branch below only renames its own file instead of copying over the one
                        ' just placed.
                        blnCopiedToProgramDDataFolder = True

                        If mobjFTWin32.RenameFile(strSourceFile, strRenameFile) = False Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The rename failed! -> " & strSourceFile)
                                End If
                            End If
                            ' A failed rename leaves the copy in place but returns False, because
                            ' the jump skips the success assignment.
                            GoTo Exit_

                        End If

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The copy failed! -> " & strSourceFile)
                            End If
                        End If


                    End If

                End If

            End If
        End If

        If mobjFTWin32.IsRestrictedFolderOperatingSystem = True Then

            strVirtualStorePath = mobjFTWin32.GetLocalExeVirtualDirectory

            ' The virtual store is consulted only when the exe sits in a Windows-restricted
            ' folder, since Windows file virtualization redirects there the writes made beside
            ' such an exe.
            If mobjFTWin32.IsInWindowsRestrictedFolder(strCurrentExePath) = True Then

                strSourceFile = mobjFTWin32.FinishPath(strVirtualStorePath, strFileName)

                If mobjFTWin32.FileExists(strSourceFile, True, False) Then

                    ' Tells the caller the file came from the virtual store; this is the only
                    ' place that sets the flag.
                    blnFoundFileInVirtualStore = True

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strSourceFile & " is in the Virtual Store!")
                        End If
                    End If

                    ' The session-control file is read before it is copied, so a read failure
                    ' returns False with nothing copied or renamed.
                    If blnCFG = True Then

                        If ReadFTSessionControlCFG(strSourceFile, strLicenseSvrPath, strGlobalSettingsPath, strUserCfgPath,
                                                   strMsgLogPath, strManagerSettingsPath) = False Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to READ -> " & strSourceFile & "!")
                                End If
                            End If
                            GoTo Exit_

                        Else

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully read from " & strSourceFile)
                                End If
                            End If

                        End If

                    End If

                    If blnCopiedToProgramDDataFolder = True Then

                        If mobjFTWin32.RenameFile(strSourceFile, strRenameFile) = False Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Rename failed! -> " & strSourceFile)
                                End If
                            End If
                            GoTo Exit_

                        End If

                    Else
                        ' Copy, then rename. A failed rename returns False, while a failed copy is
                        ' only traced and the method still returns True.
                        If mobjFTWin32.CopyFile(strSourceFile, strDestinationFile, False) = True Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully copied from " & strSourceFile & "to " & strDestinationFile)
                                End If
                            End If

                            If mobjFTWin32.RenameFile(strSourceFile, strRenameFile) = False Then

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Rename failed! -> " & strSourceFile)
                                    End If
                                End If
                                GoTo Exit_

                            Else

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully renamed " & strSourceFile & "to " & strRenameFile)
                                    End If
                                End If

                            End If

                        Else

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The copy failed! -> " & strSourceFile)
                                End If
                            End If

                        End If

                    End If

                Else

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This File could not be found in the virtual store! -> " & strSourceFile)
                        End If
                    End If

                    ' The file is not in the virtual store, so the exe folder is tried. Here only
                    ' the session-control file is copied; a database found in the exe folder stays
                    ' where it is, which is why the caller then keeps that folder in the
                    ' database's path entry.
                    strSourceFile = mobjFTWin32.FinishPath(strCurrentExePath, strFileName)

                    If mobjFTWin32.FileExists(strSourceFile, True, False) Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, strSourceFile & " IS NOT in the Virtual Store!")
                            End If
                        End If

                        If blnCFG = True Then

                            If ReadFTSessionControlCFG(strSourceFile, strLicenseSvrPath, strGlobalSettingsPath, strUserCfgPath,
                                                      strMsgLogPath, strManagerSettingsPath) = False Then

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to READ -> " & strSourceFile & "!")
                                    End If
                                End If
                                GoTo Exit_

                            Else

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully read from " & strSourceFile)
                                    End If
                                End If

                                ' Unlike the virtual-store path, the source here is copied but not
                                ' renamed.
                                If mobjFTWin32.CopyFile(strSourceFile, strDestinationFile, False) = False Then

                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn = True Then
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The COPY FAILED! " & strSourceFile)
                                        End If
                                    End If
                                    GoTo Exit_

                                Else

                                    If mobjDiag IsNot Nothing Then
                                        If mobjDiag.IsTraceOn = True Then
                                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully copied from " & strSourceFile & "to " & strDestinationFile)
                                        End If
                                    End If

                                End If
                            End If

                        End If

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This file could not be found! -> '" & strSourceFile & "'")
                            End If
                        End If

                    End If

                End If

            Else

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This Exe is running in a non restricted folder! -> '" & strCurrentExePath & "'")
                    End If
                End If

                ' An exe in an unrestricted folder uses its own folder as the source, with the
                ' same session-control-only copy as above.
                strSourceFile = mobjFTWin32.FinishPath(strCurrentExePath, strFileName)

                If mobjFTWin32.FileExists(strSourceFile, True, False) Then

                    If blnCFG = True Then
                        If ReadFTSessionControlCFG(strSourceFile, strLicenseSvrPath, strGlobalSettingsPath, strUserCfgPath,
                                                   strMsgLogPath, strManagerSettingsPath) = False Then
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to READ -> " & strSourceFile & "!")
                                End If
                            End If
                            GoTo Exit_

                        Else
                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully read from " & strSourceFile)
                                End If
                            End If

                            If mobjFTWin32.CopyFile(strSourceFile, strDestinationFile, False) = False Then
                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The COPY FAILED! " & strSourceFile)
                                    End If
                                End If
                                GoTo Exit_

                            Else

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully copied from '" & strSourceFile & "' to '" & strDestinationFile & "'.")
                                    End If
                                End If

                            End If

                        End If

                    End If

                Else

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This File could not be found! -> " & strSourceFile)
                        End If
                    End If

                End If

            End If

        Else

            If mobjDiag IsNot Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "This is an operating system that is XP or Older.")
                End If
            End If

            ' On older systems nothing is copied unless the program-data folder already exists.
            If mobjFTWin32.DirectoryExists(strProgramDataPath) Then

                strSourceFile = mobjFTWin32.FinishPath(strCurrentExePath, strFileName)

                If mobjFTWin32.FileExists(strSourceFile, True, False) Then


                    If blnCFG = True Then
                        If ReadFTSessionControlCFG(strSourceFile, strLicenseSvrPath, strGlobalSettingsPath, strUserCfgPath,
                                                   strMsgLogPath, strManagerSettingsPath) = False Then

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to READ -> " & strSourceFile & "!")
                                End If
                            End If
                            GoTo Exit_

                        Else

                            If mobjDiag IsNot Nothing Then
                                If mobjDiag.IsTraceOn = True Then
                                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully read from " & strSourceFile)
                                End If
                            End If

                            If mobjFTWin32.CopyFile(strSourceFile, strDestinationFile, False) = False Then

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The COPY FAILED! " & strSourceFile)
                                    End If
                                End If
                                GoTo Exit_

                            Else

                                If mobjDiag IsNot Nothing Then
                                    If mobjDiag.IsTraceOn = True Then
                                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully copied from " & strSourceFile & " to " & strDestinationFile)
                                    End If
                                End If

                            End If

                        End If

                    End If

                Else

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "COULD NOT FIND THE FILE -> " & strSourceFile)
                        End If
                    End If

                End If

            Else

                If mobjDiag IsNot Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "COULD NOT FIND THE ProgramData Foxtrot Suite FOLDER -> " & strProgramDataPath)
                    End If
                End If

            End If

        End If

        ' Reached when no step jumped to Exit_. The jumps skip this line, so those paths return
        ' the default False.
        MigrateFile = True

Exit_:
        On Error Resume Next
        Exit Function

Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        ' Runtime errors resume at the next statement, so the method can still reach the success
        ' assignment after one.
        Resume Next

    End Function

    ''' <summary>
    ''' Opens the system database in the workstation's message-log folder and an editable recordset
    ''' on the current product's session table. Returns True only when the database, the table and
    ''' the recordset all open. Each failure jumps to the Err_ label, which here is the normal exit
    ''' and not the error handler. Fields set before a failure stay set until CloseSessionsConn
    ''' runs.
    ''' </summary>
    Public Function OpenSessionsConn() As Boolean

        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        Dim strSessionsTName As String = String.Empty
        Dim strSystemMDBName As String = String.Empty
        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 1)
            End If
        End If

        OpenSessionsConn = False

        ' The system database is found through MsgLogPath, the same folder that InitializePaths
        ' prepared it in.
        strSystemMDBName = mobjFTWin32.FinishPath(mobjWorkstation.MsgLogPath, "FTSystem.mdb")

        ' The table is chosen by the activation helper's current product, with a second flag
        ' deciding for two products; for example, the manager product uses ManagerSessions. A
        ' product not listed leaves the name empty.
        Select Case mobjLicActivationHelper.CurrentProduct
            Case genmProduct.genmProduct_FoxBot
                If mobjSession.IsBotLicOverRide = True Then
                    strSessionsTName = "Sessions"
                Else
                    strSessionsTName = "FoxBotSessions"
                End If
            Case genmProduct.genmProduct_FoxtrotX
                If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX Then
                    strSessionsTName = "FTXSessions"
                Else
                    strSessionsTName = "Sessions"
                End If
            Case genmProduct.genmProduct_FTX
                strSessionsTName = "Sessions"
            Case genmProduct.genmProduct_Manager
                strSessionsTName = "ManagerSessions"
            Case genmProduct.genmProduct_Admin
                strSessionsTName = "AdminSessions"
        End Select

        ' A failed open is detected by a Nothing result rather than by an error.
        mobjDataBase = mobjCore.Generic_AccessDatabase.OpenAccessDatabase(strSystemMDBName,
                                                                              False, False, "", True)
        If mobjDataBase Is Nothing Then

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to connect to the database " & strSystemMDBName & "!", 1, 0, True)
                End If
            End If
            GoTo Err_
        Else
            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully connected to the database " & strSystemMDBName & ".", 1)
                End If
            End If
        End If

        ' A missing table ends the open with the result False, before any table definition is
        ' fetched.
        If Not mobjCore.Generic_AccessDatabase.TableExists(mobjDataBase, strSessionsTName) Then

            If Not mobjDiag Is Nothing Then
                If mobjDiag.IsTraceOn = True Then
                    mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The session table " & strSessionsTName & " does NOT EXIST.", 1)
                End If
            End If
            GoTo Err_

        Else

            mobjDataSession = mobjDataBase.TableDefs(strSessionsTName)

            If Not mobjDataSession Is Nothing Then

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Successfully connected to session table " & strSessionsTName & ".", 1)
                    End If
                End If

            Else

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to connect to session table " & strSessionsTName & ".", 1, 0, True)
                    End If
                End If
                GoTo Err_
            End If

            ' A dynaset is opened because the seat-row methods position it with AbsolutePosition
            ' and edit rows in place.
            mobjRecordSet = mobjDataSession.OpenRecordset(RecordsetTypeEnum.dbOpenDynaset)

            If Not mobjRecordSet Is Nothing Then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The recordset is open and ready.", 1)
                    End If
                End If
            Else
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The recordset FAILED to open.", 1, 0, True)
                    End If
                End If
                GoTo Err_
            End If
            OpenSessionsConn = True
        End If

Err_:
        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 1)
            End If
        End If
        Exit Function

Err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        ' A runtime error resumes at the next statement instead of ending the method, so the
        ' checks that follow see whatever did open.
        Resume Next

    End Function

    ''' <summary>
    ''' Reads five entries from the given INI-style file through the Win32 helper and returns them
    ''' through the ByRef arguments, which are assigned together after all reads. A missing Server
    ''' entry gives NO_SERVER_PATH and a missing path entry gives the exe folder; for example, a
    ''' file holding only UsersPath=D:\Data returns D:\Data as the user path, the exe folder for the
    ''' other three paths and NO_SERVER_PATH as the server. Errors resume, so the result is True
    ''' once the end is reached.
    ''' </summary>
    Public Function ReadFTSessionControlCFG(ByVal strFTSessionControlCFG As String,
                                            ByRef strLicenseSvrPath As String,
                                            ByRef strGlobalSettingsPath As String,
                                            ByRef strUserCfgPath As String,
                                            ByRef strMsgLogPath As String,
                                            ByRef strManagerSettingsPath As String) As Boolean

        Dim strCurrentDir As String = String.Empty
        Dim strRegServer As String = String.Empty
        Dim strRegList As String = String.Empty
        Dim lngRegListLen As Integer = 0
        Dim strUserDatabaseCfgPath As String = String.Empty
        Dim strGlobalSettingsCfgPath As String = String.Empty
        Dim strMsgLogPathLocation As String = String.Empty
        Dim strManagerSettingsPathLocation As String = String.Empty
        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        ReadFTSessionControlCFG = False
        strRegServer = ""
        strRegList = Space(255)
        lngRegListLen = Len(strRegList)

        strUserDatabaseCfgPath = ""
        strGlobalSettingsCfgPath = ""
        strMsgLogPathLocation = ""

        strCurrentDir = mobjFTWin32.GetLocalExePath

        strRegServer = Me.mobjFTWin32.GetPrivateProfileString("SessionMgr", "Server", "NO_SERVER_PATH", strFTSessionControlCFG)
        strGlobalSettingsCfgPath = mobjFTWin32.GetPrivateProfileString(
                                    "SessionMgr", "GlobalPath",
                                    strCurrentDir, strFTSessionControlCFG)
        strUserDatabaseCfgPath = mobjFTWin32.GetPrivateProfileString(
                                       "PATHS", "UsersPath",
                                       strCurrentDir, strFTSessionControlCFG)

        strMsgLogPathLocation = mobjFTWin32.GetPrivateProfileString(
                                           "PATHS", "MessageLogPath",
                                           strCurrentDir, strFTSessionControlCFG)

        strManagerSettingsPathLocation = mobjFTWin32.GetPrivateProfileString(
                                               "PATHS", "ManagerPath",
                                               strCurrentDir, strFTSessionControlCFG)

        strLicenseSvrPath = strRegServer
        strGlobalSettingsPath = strGlobalSettingsCfgPath
        strUserCfgPath = strUserDatabaseCfgPath
        strMsgLogPath = strMsgLogPathLocation
        strManagerSettingsPath = strManagerSettingsPathLocation

        ReadFTSessionControlCFG = True

        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If
        Exit Function
Err_Handler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' Starts the held session. It copies license data into the settings, opens the session table
    ''' and lets the session start with its recordset. On success it reopens the table so the
    ''' session can re-read its row, writes the seat row, starts the 64-bit helper process on 64-bit
    ''' Windows and raises SessionInit. BuildDef, the workstation and the users object from SetUsers
    ''' must be set first. The Err_ label is the common exit for both outcomes.
    ''' </summary>
    Public Function StartSession(Optional ByRef strSplashScreenMessage As String = "", Optional ByRef venmStartupStep As menmStartupStep = Nothing) As Boolean

        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        StartSession = False

        Me.mobjSessionSettings.LicensePath = mobjWorkstation.LicenseSvrPath

        ' With licensing on, the helper's product key is copied into the settings; with licensing
        ' ignored, the helper fills in enterprise edition details instead.
        If Me.mobjBuildDef.IgnoreLicensing = False Then
            Me.mobjSessionSettings.ProductKey = Me.mobjLicActivationHelper.ProductKey
        Else
            Call mobjLicActivationHelper.PopulateEnterpriseEditionInfo()
        End If

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Create a NEW CSession object", 0)
            End If
        End If

        ' A silent run with the FoxtrotX flag set starts in macro op mode.
        If mobjSessionSettings.SilentMode = True AndAlso gblnFoxtrotX = True Then
            mobjSessionSettings.OpMode = genmOpMode.genmOpMode_Macro
        End If

        If mobjGlobals IsNot Nothing Then
            ' The credential-provider toggle follows the globals' blocked-feature unlock action,
            ' and is skipped when no globals are held.
            mobjFTWin32.ToggleCredentialProvider(mobjGlobals.BlockedFeatures.UnlockAction)
        End If

        ' If the open fails, the recordset is Nothing and is handed to the session as Nothing; the
        ' session's own start then decides the outcome.
        OpenSessionsConn()

        'Pass off the workstation
        mobjSession.Workstation = mobjWorkstation

        ' On failure the session reference is dropped, so the later property setters and
        ' UpdateSessionRecord stop acting on it and the Session property returns Nothing.
        If mobjSession.StartSession(strSplashScreenMessage, venmStartupStep, mobjRecordSet) = False Then
            StartSession = False
            mobjSession = Nothing
        Else
            ' The connection is closed and reopened around the user assignment, so
            ' ReInitSessionRecord gets a newly opened recordset rather than the one the session's
            ' start already used.
            CloseSessionsConn()
            'Assign the user first
            mobjSession.CurrentUser = mobjUsers.CurrentUser
            ' Later logins check against the configuration database in the users object's folder,
            ' the same path that SecurityLogin sets.
            mobjCore.AppSecurity.DatabasePath = mobjFTWin32.FinishPath(mobjUsers.UserCfgPath, "FTConfiguration.mdb")

            OpenSessionsConn()

            mobjSession.ReInitSessionRecord(mobjRecordSet)

            CloseSessionsConn()

            ' Called with the connection closed because UpdateSessionRecord opens and closes its
            ' own.
            UpdateSessionRecord()

            Dim strFTX64ExeFullPath As String = ""
            Dim strFTX64ExePath As String = ""
            Dim strParentDirectory As String = ""
            Dim strDriveRoot As String = ""
            Dim strAfterRoot As String = ""
            Dim blnIncludeTrailingSeperator As Boolean = False

            ' On 64-bit Windows the 64-bit helper executable is looked up from ExePath. When it is
            ' missing, a warning box is shown and startup continues; when found, it is started
            ' from its own folder, with a second warning if it will not start. Neither case
            ' changes the result.
            If mobjFTWin32.GetOperatingSystemBitness = genmOperatingSystemBitness.genmOperatingSystemBitness_64Bit Then
                strFTX64ExeFullPath = mobjFTWin32.GetExistingFilePath("Foxtrot64.exe", Me.mobjSessionSettings.ExePath, False)
                If strFTX64ExeFullPath = "" Then

                    If mobjDiag IsNot Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "File Foxtrot64.exe is MISSING!", 0, 0, True)
                        End If
                    End If

                    MsgBox("Warning: A support file (Foxtrot64.exe) is missing from the installation directory. It is required for support of 64-bit applications. Please re-run your installation in order to reinstall the missing file.", MsgBoxStyle.Exclamation, FOXConstants.modConstants_ProductInfo.gstrPRODUCT_NAME_FOXTROT)

                Else
                    ' GetPathElements splits the found path, and its second argument receives the
                    ' folder that is passed to the start call below.
                    Call mobjFTWin32.GetPathElements(strFTX64ExeFullPath, strFTX64ExePath, strParentDirectory, strDriveRoot, strAfterRoot, blnIncludeTrailingSeperator)

                    If mobjFTWin32.StartFoxtrot64Exe(strFTX64ExePath, "") = True Then

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "SUCCESSFULLY Started Foxtrot64.exe -> '" & mobjFTWin32.FinishPath(strFTX64ExePath, "Foxtrot64.exe") & "'")
                            End If
                        End If

                    Else

                        If mobjDiag IsNot Nothing Then
                            If mobjDiag.IsTraceOn = True Then
                                mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "FAILED to Start Foxtrot64.exe -> '" & mobjFTWin32.FinishPath(strFTX64ExePath, "Foxtrot64.exe") & "'")
                            End If
                        End If

                        MsgBox("A background process (Foxtrot64.exe) could not be started.  Without this running process, " &
                               FOXConstants.modConstants_ProductInfo.gstrPRODUCT_NAME_FOXTROT & " will be unable to interact with 64-bit applications." & vbNewLine & vbNewLine &
                               "To resolve the issue, try closing then restarting the application.", MsgBoxStyle.Exclamation, "Warning")

                    End If

                End If

            End If

            ' Raised after the seat row is written and the helper process has been handled.
            RaiseEvent SessionInit()

            StartSession = True
        End If

' Common exit. Errors are ignored, the connection is closed again (which skips what is already
' closed), and any open stream writer and file stream are closed.
Err_:
        On Error Resume Next
        CloseSessionsConn()

        If Not mobjStreamWriter Is Nothing Then
            mobjStreamWriter.Close()
            mobjStreamWriter = Nothing
        End If

        If Not mobjFileStream Is Nothing Then
            mobjFileStream.Close()
            mobjFileStream = Nothing
        End If

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Function

Err_Handler:

        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If

        ' Restores the default cursor and marks the start as failed before the error is handled.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        StartSession = False

        Select Case lngErrNumber
            ' For the server-not-found case the user is shown the license server path that was
            ' tried, and control goes to the common exit.
            Case 463
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The Foxtrot Server on '" & mobjWorkstation.LicenseSvrPath & "' could not be found.")
                    End If
                End If
                MsgBox("The Foxtrot Server on '" & mobjWorkstation.LicenseSvrPath & "' could not be found." &
                          "  Please check your client configuration and network availability.", MsgBoxStyle.Exclamation, System.Reflection.MethodBase.GetCurrentMethod)
                GoTo Err_
            ' For the corrupt-database case, the system database in the message-log folder is
            ' deleted and replaced with the default copy from the license server folder. Resume
            ' then retries the statement that failed.
            Case 3343
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Database Corrupt or Unrecognized Format: '" & mobjFTWin32.FinishPath(mobjWorkstation.MsgLogPath, "FTSystem.mdb") & "'")
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Deleting the following File: '" & mobjFTWin32.FinishPath(mobjWorkstation.MsgLogPath, "FTSystem.mdb") & "'")
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Restoring by copying over FTSystemDefault.mdb")

                    End If
                End If
                On Error Resume Next
                Kill(mobjFTWin32.FinishPath(mobjWorkstation.MsgLogPath, "FTSystem.mdb"))
                Call FileCopy(mobjFTWin32.FinishPath(mobjWorkstation.LicenseSvrPath, "FTSystemDefault.mdb"), mobjFTWin32.FinishPath(mobjWorkstation.MsgLogPath, "FTSystem.mdb"))
                Resume
        End Select

        ' Other errors resume at the statement after the failing one.
        Resume Next

    End Function


    ''' <summary>
    ''' Starts a history record in the system database, stores its ID in the settings, then writes
    ''' that ID into the seat row. The override argument makes UpdateSessionRecord write even when
    ''' the workstation does not use the message log. Errors are reported without tracing, and the
    ''' method continues.
    ''' </summary>
    Public Sub StartSessionHistoryRecord()
        Dim strFoxtrotVersion As String = String.Empty
        Dim intSessionID As Integer = 0
        On Error GoTo Err_Handler
        ' The running application's version is recorded with the history entry.
        strFoxtrotVersion = mobjFTWin32.GetApplicationVersion
        ' The standard product name is used unless gblnFoxtrotX is set; in that case one of two
        ' extender names is chosen by gblnAlviTroBrinovoBuild.
        intSessionID = mobjHistoryLogger.StartSessionHistoryRecord(Microsoft.VisualBasic.FileIO.FileSystem.CombinePath(mobjWorkstation.MsgLogPath,
                                                                               "FTSystem.mdb"),
                                                                   If(gblnFoxtrotX,
                                                                        If(gblnAlviTroBrinovoBuild,
                                                                           "Brinovo Enabler",
                                                                           "Foxtrot Extender"),
                                                                      gstrPRODUCT_NAME_FOXTROT),
                                                                   strFoxtrotVersion,
                                                                   "0",
                                                                   mobjWorkstation.LicenseType,
                                                                   "")
        mobjSessionSettings.SessionHistoryID = intSessionID
        UpdateSessionRecord(False, True)
        On Error Resume Next
        Exit Sub

Err_Handler:
        Call MyPrintErr(MethodBase.GetCurrentMethod, Err.Number, Err.Description)
        Resume Next
    End Sub

    ''' <summary>
    ''' Writes this session's live details into its seat row, or blanks the row when
    ''' blnClearTheRecord is True; it also runs when the session raises BeginSessionRecordUpdate. It
    ''' does nothing when no session is held, when licensing is ignored, or when the workstation
    ''' does not use the message log, unless blnOverrideUseMsgLog is True. Paths that open the
    ''' connection close it before leaving.
    ''' </summary>
    Public Sub UpdateSessionRecord(Optional ByVal blnClearTheRecord As Boolean = False, Optional blnOverrideUseMsgLog As Boolean = False) Handles mobjSession.BeginSessionRecordUpdate
        On Error GoTo Err_UpdateSessionRecord

        If mobjSession Is Nothing Then
            GoTo Quit
        End If

        ' These exits come before the connection is opened, so nothing needs closing.
        If mobjBuildDef.IgnoreLicensing Then Exit Sub
        If Not blnOverrideUseMsgLog Then
            If Not mobjWorkstation.UseMsgLog Then Exit Sub
        End If

        OpenSessionsConn()

        If mobjRecordSet Is Nothing Then
            CloseSessionsConn()
            GoTo Quit
        End If

        ''Move to the end to get the number of records. 
        ''This does seem to impact the performance on big tables,
        ''but it seems to be the only way to get it reliably.
        With mobjRecordSet
            .MoveLast(0)

            ''Return to the first record. 
            .MoveFirst()

            'absoluteposition doesn't really work with access.  SO I am going to turn off "UseMsgLog"
            ' and make it so that this code is is never run and just kill the sessions.  That code is
            'issued to be inconsistent.

            Select Case mobjLicActivationHelper.CurrentProduct
                Case genmProduct.genmProduct_FTX, genmProduct.genmProduct_FoxtrotX, genmProduct.genmProduct_FoxBot

                    ' The row is found by position from the session number. An FTX license counts
                    ' from 1, so it uses SessionNumber - 1, while other license types use the
                    ' number directly. Example: session 3 under FTX sets position 2, the third
                    ' row; under a bot license it sets position 3, the fourth row.
                    If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX Then
                        .AbsolutePosition = mobjSession.SessionNumber - 1
                    ElseIf mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FoxBot OrElse
                        mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_admbot Then
                        .AbsolutePosition = mobjSession.SessionNumber
                        If Me.mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                            Me.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "The absolute position is ->" & .AbsolutePosition.ToString &
                                                        ", the mintbotLicNum is -> " & mobjSession.SessionNumber.ToString())
                        End If
                    Else
                        .AbsolutePosition = mobjSession.SessionNumber
                    End If


                    ' A missing row is detected in three cases: the position reads back as -1 for
                    ' the MultiAdmin or FoxBot license types, or the FTX session number is 0 or
                    ' less. The case is logged, the connection is closed and nothing is written.
                    If (mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_MultiAdmin AndAlso .AbsolutePosition = -1) OrElse
                    (mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FoxBot AndAlso .AbsolutePosition = -1) OrElse
                        (mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX AndAlso mobjSession.SessionNumber <= 0) Then
                        If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX Then
                            mobjHistoryLogger.LogHistory(genmHistoryEventID.genmHistoryEventID_FTXSessionRecordNotFound, "FTXSession Record not found!", System.Reflection.MethodBase.GetCurrentMethod.Name)
                        ElseIf mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FoxBot Then
                            mobjHistoryLogger.LogHistory(genmHistoryEventID.genmHistoryEventID_FTXSessionRecordNotFound, "FoxBotSession Record not found!", System.Reflection.MethodBase.GetCurrentMethod.Name)
                        Else
                            mobjHistoryLogger.LogHistory(genmHistoryEventID.genmHistoryEventID_FTXSessionRecordNotFound, "Session Record not found!", System.Reflection.MethodBase.GetCurrentMethod.Name)
                        End If
                        CloseSessionsConn()
                        Exit Sub
                    End If

                Case Else
                    ' Other products set the position with no not-found check. An error raised
                    ' while positioning goes to Err_UpdateSessionRecord and ends at Quit.
                    .AbsolutePosition = mobjSession.SessionNumber
            End Select

            ' From here an error in a single field assignment is skipped, so the remaining fields
            ' and the Update still run.
            On Error GoTo Err_DoUpdate
            ' The edit proceeds when the row still carries this session's ID, leaving a row that
            ' holds another session's ID untouched.
            If DirectCast(mobjRecordSet.Fields("SessionID").Value, String) = mobjSession.SessionID Then
                If Me.mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                    Me.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Session ID matches this record [" & mobjSession.SessionID.ToString() & "]")
                End If
                .Edit()
                If blnClearTheRecord = True Then
                    If Me.mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Clear the record for Session " & mobjSession.SessionID.ToString() & ".")
                    End If
                    ' A cleared row gets a placeholder ID made of the last eight characters of
                    ' 000000. plus its position: position 5 gives 000000.5 and position 12 gives
                    ' 00000.12.
                    .Fields("SessionID").Value = Right("000000." & CStr(.AbsolutePosition), 8)
                    .Fields("SessionHistoryID").Value = 0
                    If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX Then
                        'Do not clear the Workstation or Domain
                    Else
                        .Fields("Workstation").Value = ""
                        .Fields("Domain").Value = ""
                    End If
                    .Fields("IPAddress").Value = ""

                    .Fields("AppUsername").Value = ""
                    .Fields("WindowsUsername").Value = ""
                    .Fields("Application").Value = ""

                    .Fields("Version").Value = ""
                    .Fields("Project").Value = ""
                    .Fields("CurrentTask").Value = ""
                    .Fields("Database").Value = ""
                    .Fields("RunStatus").Value = ""
                    .Fields("SpeedPerMin").Value = ""
                    .Fields("RecsRemaining").Value = ""
                    .Fields("TimeRemaining").Value = ""
                    .Fields("SessionStartTime").Value = ""
                    .Fields("OSName").Value = ""
                    .Fields("OSVersion").Value = ""
                    .Fields("BrowserName").Value = ""
                    .Fields("BrowserVersion").Value = ""
                    .Fields("LastReported").Value = ""

                Else
                    If Me.mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "NOT Clearing the record for Session " & mobjSession.SessionID.ToString() & ".")
                    End If
                    ' In a live update the history ID, local-network IP and user name are written
                    ' here, then the session fills its own fields, and LastReported is stamped
                    ' last.
                    .Fields("SessionHistoryID").Value = mobjSessionSettings.SessionHistoryID
                    .Fields("IPAddress").Value = mobjFTWin32.GetLocalIPAddress(genmIPAddressTypes.genmIPAddressType_LocalNetwork)
                    If Me.mobjSession.CurrentUser IsNot Nothing Then
                        .Fields("AppUsername").Value = Me.mobjSession.CurrentUser.UserName
                    Else
                        .Fields("AppUsername").Value = ""
                    End If
                    Me.mobjSession.UpdateSessionRecord(mobjRecordSet)
                    .Fields("LastReported").Value = Now
                End If

                ' A regular DAO update without forcing commits the edited row.
                .Update(1, False)
            End If

        End With

' Quit closes the connection for the early-quit, error and normal paths alike.
Quit:
        On Error Resume Next
        CloseSessionsConn()
        Exit Sub

Err_DoUpdate:
        Resume Next

Err_UpdateSessionRecord:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description
        If Not mobjDiag Is Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Me.mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If

        ' Each error code, whether listed or not, ends at Quit, which closes the connection.
        Select Case lngErrNumber
            Case 3021, 3159, 3167, 3197
                GoTo Quit
            Case Else
                GoTo Quit
        End Select
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
        Resume Next
    End Sub

    ''' <summary>
    ''' Blanks this session's seat row when the workstation uses the message log; Dispose calls it
    ''' while the workstation and session are still held. Unlike UpdateSessionRecord, it does not
    ''' compare the row's SessionID with this session's: a row at the position with a positive
    ''' numeric ID is cleared. Whenever the table opened, the licensed flag is reset and the
    ''' connection is closed.
    ''' </summary>
    Private Sub CloseSessionRecord()

        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        Dim strSessionID As String = String.Empty
        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        If mobjWorkstation Is Nothing Then
            Exit Sub
        End If
        If mobjWorkstation.UseMsgLog = False Then
            Exit Sub
        End If

        OpenSessionsConn()

        If Not mobjRecordSet Is Nothing Then
            With mobjRecordSet
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Before set AbsolutePosition")
                    End If
                End If

                ' FTX session numbers start at 1 (row SessionNumber - 1), as in UpdateSessionRecord.
                If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX Then
                    .AbsolutePosition = mobjSession.SessionNumber - 1
                ElseIf mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FoxBot OrElse
                    mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_admbot Then

                    .AbsolutePosition = mobjSession.SessionNumber
                    If Me.mobjDiag IsNot Nothing AndAlso mobjDiag.IsTraceOn = True Then
                        Me.mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "AbsolutePosition is set to mintBotLicNum ->" & mobjSession.SessionNumber.ToString())
                    End If
                Else
                    .AbsolutePosition = mobjSession.SessionNumber
                End If

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "After set AbsolutePosition")
                    End If
                End If

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "Before strSessionID = gstrFIELD_SESSIONS_SESSIONID strSessionID = " & strSessionID.ToString())
                    End If
                End If

                ' The ID decides whether to clear, and a non-numeric value counts as 0. A
                ' placeholder such as 000000.5 left by UpdateSessionRecord is numeric, but CInt
                ' rounds it to 0, so that row is skipped too; an ID such as 17 is cleared.
                strSessionID = .Fields("SessionID").Value

                If Not IsNumeric(strSessionID) Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "INVALID strSessionID = " & strSessionID.ToString())
                        End If
                    End If
                    strSessionID = "0"
                End If

                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "After strSessionID = gstrFIELD_SESSIONS_SESSIONID strSessionID = " & strSessionID.ToString())
                    End If
                End If
                If CInt(strSessionID) > 0 Then
                    If Not mobjDiag Is Nothing Then
                        If mobjDiag.IsTraceOn = True Then
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "After If gstrFIELD_SESSIONS_SESSIONID = 0")
                            mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "strSessionID = " & strSessionID.ToString() & ".")
                        End If
                    End If
                    .Edit()
                    ' Here SessionID becomes empty, not the positional placeholder that
                    ' UpdateSessionRecord writes.
                    .Fields("SessionID").Value = ""
                    .Fields("SessionHistoryID").Value = 0
                    If mobjWorkstation.LicenseType = genmLicenseType.genmLicenseType_FTX Then
                        'Do not clear the Workstation or Domain
                    Else
                        .Fields("Workstation").Value = ""
                        .Fields("Domain").Value = ""
                    End If
                    .Fields("IPAddress").Value = ""
                    .Fields("AppUsername").Value = ""
                    .Fields("WindowsUsername").Value = ""
                    .Fields("Application").Value = ""
                    .Fields("Version").Value = ""
                    .Fields("Project").Value = ""
                    .Fields("CurrentTask").Value = ""
                    .Fields("Database").Value = ""
                    .Fields("RunStatus").Value = ""
                    .Fields("SpeedPerMin").Value = ""
                    .Fields("RecsRemaining").Value = ""
                    .Fields("TimeRemaining").Value = ""
                    .Fields("SessionStartTime").Value = ""
                    .Fields("OSName").Value = ""
                    .Fields("OSVersion").Value = ""
                    .Fields("BrowserName").Value = ""
                    .Fields("BrowserVersion").Value = ""
                    .Fields("LastReported").Value = ""
                    .Update(1, False)
                End If     'strSessionID = 0 then
                If Not mobjDiag Is Nothing Then
                    If mobjDiag.IsTraceOn = True Then
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "After End If gstrFIELD_SESSIONS_SESSIONID = 0 ")
                        mobjDiag.AddTraceItem(MethodBase.GetCurrentMethod, "strSessionID = " & strSessionID.ToString() & ".")
                    End If
                End If
            End With 'mobjRecordSet

            ' The licensed flag is reset whenever the table opened, whether or not the row was
            ' cleared.
            gblnLicensed = False
            CloseSessionsConn()
        End If     'mobjRecordSet is nothing then

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If
        Exit Sub

Err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub

    ''' <summary>
    ''' Shows the login through the host. It points application security at the configuration
    ''' database in the users folder and raises ShowLoginForm, whose handler reports success through
    ''' the ByRef flag. With no handler attached the flag stays False, so the result is False. Admin
    ''' rights are not required, and LDAP is requested when the globals' authentication method is
    ''' LDAP.
    ''' </summary>
    Public Function SecurityLogin(ByVal objEdition As CEdition) As Boolean
        Dim intSuccessfulLoginProfileID As Integer = 0
        Dim blnLoginSuccessful As Boolean = False
        Dim strUsername As String = String.Empty
        Dim strSystemMDBName As String = String.Empty

        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        blnLoginSuccessful = False

        strSystemMDBName = mobjFTWin32.FinishPath(mobjUsers.UserCfgPath, "FTConfiguration.mdb")

        mobjCore.AppSecurity.DatabasePath = strSystemMDBName

        ' The parent window handle comes from the global that the FTAppHandle property sets,
        ' passed as a 32-bit value.
        RaiseEvent ShowLoginForm(strSystemMDBName, ghwndFTAppHandle.ToInt32(), objEdition,
                             IIf(mobjGlobals.AuthMethod = genmAuthenticationMethods.genmAuthenticationMethod_LDAP, True, False),
                             FOXConstants.modConstants_ProductInfo.gstrPRODUCT_NAME_FOXTROT,
                             intSuccessfulLoginProfileID, strUsername, False, blnLoginSuccessful)

        SecurityLogin = blnLoginSuccessful

Terminate:
        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Function

Err_Handler:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDescription As String = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Function

    ''' <summary>
    ''' Builds a new users object wired to the current globals, the core's security and database
    ''' helper, and the workstation's configuration folder. With blnDefaultUser True it loads the
    ''' profile named default user from the configuration database, writes the seat row even when
    ''' the message log is off, and records that name in the session history.
    ''' </summary>
    Public Sub SetUsers(Optional blnDefaultUser As Boolean = True)

        'Currently emulates: prvSetDefaultInfo() at app Startup
        Dim strDefaultUserName As String = String.Empty
        Dim intDefaultProfileID As Integer = 0
        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        Dim strConfigDBName As String = String.Empty

        On Error GoTo Err_Handler

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        ' Assigning the WithEvents field moves the UserChangeCompleted handler to the new object.
        mobjUsers = New CUsers
        mobjUsers.Globals = mobjGlobals

        With mobjUsers
            .AppSecurity = mobjCore.AppSecurity
            .Generic_AccessDatabase = mobjCore.Generic_AccessDatabase
        End With

        mobjUsers.UserCfgPath = mobjWorkstation.UserCfgPath

        If blnDefaultUser Then
            strDefaultUserName = "default user"
            strConfigDBName = mobjFTWin32.FinishPath(mobjWorkstation.UserCfgPath, "FTConfiguration.mdb")
            ' The profile ID is looked up by user name in the configuration database, and ReadUser
            ' then loads that profile as the current user.
            intDefaultProfileID = mobjCore.AppSecurity.GetProfileIDFromUsername(strConfigDBName, strDefaultUserName)
            'Basically, the defaultuser is always 0 when the user has NOT logged in.
            mobjUsers.ReadUser(intDefaultProfileID)
            'Updating the session with the default user in case it is not present within the login history.
            UpdateSessionRecord(False, True)

            mobjHistoryLogger.UpdateSessionHistoryRecord(strDefaultUserName, True)
        End If

        On Error Resume Next
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If
        Exit Sub
Err_Handler:
        lngErrNumber = Err.Number
        strErrDescription = Err.Description
        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next
    End Sub


    ''' <summary>
    ''' Builds the helpers in dependency order and shares them with the session. The Win32 helper
    ''' comes first, then the settings with the exe path and assembly version, then the history
    ''' logger and core, the workstation and globals, the registered license object, the activation
    ''' helper, and last the encryption engine. It also resets process-wide license state. Errors
    ''' resume at the next statement, so a failed step still leaves the later objects built and the
    ''' result True.
    ''' </summary>
    Private Function SetUpSessionStarter() As Boolean

        Dim lngErrNumber As Integer
        Dim strErrDescription As String
        On Error GoTo Err_Handler

        SetUpSessionStarter = False


        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        mblnTerminating = False
        mblnRequireLicense = True 'turn this back on to force a license or trial before use
        If mblnRequireLicense = False Then
            MsgBox("Remember to set ''mblnRequireLicense'' = TRUE in ''ucSession [UserControl_Initialize]'' before building a release!", MsgBoxStyle.Critical, "ALERT")
        End If

        mobjFTWin32 = New CWin32Helper
        mobjFTWin32.Diag = mobjDiag
        ' The session must already be held, as the constructor arranges, because setup assigns
        ' helpers to it.
        mobjSession.FTWin32Helper = mobjFTWin32


        mobjSessionSettings = New CSessionSettings
        mobjSessionSettings.Diag = mobjDiag
        ' ExePath writes through the settings, so the settings object has to exist first.
        ExePath = My.Application.Info.DirectoryPath

        ' The version text is the Win32 helper's application version with a v in front.
        mobjSessionSettings.FoxtrotVersion = "v" & mobjFTWin32.GetApplicationVersion

        ExeVersionMajor = My.Application.Info.Version.Major
        ExeVersionMinor = My.Application.Info.Version.Minor
        ExeVersionBuild = My.Application.Info.Version.Build
        ExeVersionRevision = My.Application.Info.Version.Revision

        mobjSession.SessionSettings = mobjSessionSettings

        'Create a new history logger
        mobjHistoryLogger = New CHistoryLogger
        mobjCore = New CCore
        With mobjCore
            ' The core and its security and prep parts share one history logger, so their entries
            ' go to the same log.
            .HistoryLogger = mobjHistoryLogger
            .AppSecurity.HistoryLogger = mobjHistoryLogger
            .CorePrep.HistoryLogger = mobjHistoryLogger
            .Generic_AccessDatabase.Diag = Me.mobjDiag
        End With

        mobjSessionSettings.Core = mobjCore

        mobjSession.Core = mobjCore
        'The following object's dependencies MUST be created in the order specified
        mobjWorkstation = New CWorkstation
        mobjGlobals = New CGlobals
        'Pass reference to the session
        Me.mobjSession.Globals = Me.mobjGlobals

        mobjLicActivation = New CLicense
        With mobjLicActivation
            .FTWin32Helper = mobjFTWin32
            .Diag = mobjDiag

            .Register(mstrACTIVATION_REGISTRATION_KEY)

        End With

        ' The tracer's element-visibility flag is set when the settings report a browser version
        ' of 9 or more.
        If mobjSessionSettings.IEVersion >= 9 Then
            mobjDiag.BrowserView_Include_ElemVisibility = True
        Else
            mobjDiag.BrowserView_Include_ElemVisibility = False
        End If

        mobjLicActivationHelper = New CLicenseActivationHelper
        With mobjLicActivationHelper
            .Diag = mobjDiag
            .LicenseActivation = mobjLicActivation
            .FTWin32Helper = mobjFTWin32

            .ExePath = My.Application.Info.DirectoryPath

            .FTSuiteVersionMajor = Me.ExeVersionMajor
            .FTSuiteVersionMinor = Me.ExeVersionMinor
            .FTSuiteVersionRevision = Me.ExeVersionBuild
        End With

        mobjSession.LicenseActivationHelper = mobjLicActivationHelper

        ' Process-wide state starts fresh on each construction: single-seat off, not licensed, no
        ' trial days and trial mode off. The BuildDef setter can turn single-seat on again.
        gblnSingleSeat = False

        'Determine the current PC name
        gstrLocalMachineName = mobjFTWin32.GetComputerName

        'Set the License status for the current session
        gblnLicensed = False

        'Default trial days remaining
        mobjLicActivationHelper.TrialDaysRemaining = 0

        '[TrialMode]
        mobjLicActivationHelper.TrialMode = False

        mobjEncryption = New CEngine_Encryption
        mobjEncryption.Diag = mobjDiag

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        SetUpSessionStarter = True

        On Error Resume Next
        Exit Function

Err_Handler:

        lngErrNumber = Err.Number
        strErrDescription = Err.Description

        If Not mobjDiag Is Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
            End If
        End If
        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDescription)
        Resume Next

    End Function

    ''' <summary>
    ''' History logging is allowed only when the edition's system-services feature is marked
    ''' Allowed; any other permission value disallows it. Nothing changes while no history logger is
    ''' held.
    ''' </summary>
    Private Sub mobjLicActivationHelper_AftObtainingEditionInfo(objEdition As CEdition) Handles mobjLicActivationHelper.AftObtainingEditionInfo
        On Error GoTo Err_

        If Me.mobjHistoryLogger IsNot Nothing Then

            If DirectCast(objEdition.Features.ItemByFeatureID(genmFeatureID.genmFeatureID_SystemServices).Value, genmFeaturePermissionType1) = genmFeaturePermissionType1.genmFeaturePermissionType1_Allowed Then
                mobjHistoryLogger.IsHistoryLoggingAllowed = True
            Else
                mobjHistoryLogger.IsHistoryLoggingAllowed = False
            End If

        End If

        On Error Resume Next
        Exit Sub
Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If Me.mobjDiag IsNot Nothing Then
            If Me.mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If

        Call MyPrintErr(MethodBase.GetCurrentMethod(), lngErrNumber, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Relays the helper's request to hide the release update bar to the host, with tracing around
    ''' the relay.
    ''' </summary>
    Private Sub mobjLicActivationHelper_HideReleaseUpdateNotificationBar() Handles mobjLicActivationHelper.HideReleaseUpdateNotificationBar
        On Error GoTo Err_

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        RaiseEvent HideReleaseUpdateNotificationBar()

        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Sub
Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If

        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Relays the helper's request to show the update bar; the host does the display and this class
    ''' keeps no state about it.
    ''' </summary>
    Public Sub mobjLicActivationHelper_DisplayReleaseUpdateNotificationBar(ByVal venmProductVersionUpdate As genmProductVersionUpdate,
                                                                           ByVal strIconKey As String,
                                                                           ByVal strNotificationBarText As String,
                                                                           ByVal strLinkText As String) Handles mobjLicActivationHelper.DisplayReleaseUpdateNotificationBar

        On Error GoTo Err_

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceEnter(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        RaiseEvent DisplayReleaseUpdateNotificationBar(venmProductVersionUpdate, strIconKey, strNotificationBarText, strLinkText)

        On Error Resume Next

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                mobjDiag.AddTraceExit(MethodBase.GetCurrentMethod, 0)
            End If
        End If

        Exit Sub
Err_:
        Dim lngErrNumber As Integer = Err.Number
        Dim strErrDesc As String = Err.Description

        If mobjDiag IsNot Nothing Then
            If mobjDiag.IsTraceOn = True Then
                Call mobjDiag.AddTraceErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)
            End If
        End If

        Call MyPrintErr(MethodBase.GetCurrentMethod, lngErrNumber, strErrDesc)

        Resume Next
    End Sub

    ''' <summary>
    ''' Passes the helper's offline and unauthorized-version notices on to the host.
    ''' </summary>
    Private Sub mobjLicActivationHelper_ShowOfflineMsg() Handles mobjLicActivationHelper.ShowOfflineMsg
        RaiseEvent ShowOfflineMsg()
    End Sub

    ''' <summary>
    ''' The version arguments are ByRef from end to end, so changes the host's handler makes reach
    ''' the helper.
    ''' </summary>
    Private Sub mobjLicActivationHelper_ShowUnauthorizedVersionMsg(ByRef objCurrentVersionInfo As CVersionInfo, ByRef objLastAllowedOfficialVersionInfo As CVersionInfo) Handles mobjLicActivationHelper.ShowUnauthorizedVersionMsg
        RaiseEvent ShowUnauthorizedVersionMsg(objCurrentVersionInfo, objLastAllowedOfficialVersionInfo)
    End Sub

#End Region
End Class
