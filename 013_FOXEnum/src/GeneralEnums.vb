Option Explicit On
Option Strict On
Option Infer Off

#Region "General Enums"

Public Enum genmActionKeywordLists
    ''' <summary>
    ''' The Action_ entries take 1000, 1001 and 1002. This block can grow up to 2000 before it
    ''' meets Category_Alerts at 2001.
    ''' </summary>
    Action_CopyDataAndOCR = 1000
    Action_EmptyRecycleBin
    Action_SwitchView

    ''' <summary>
    ''' Categories are numbered 2001 to 2049 by declaration order, not by name.
    ''' Category_Credentials sits after Category_Parse and is 2032. Adding a category in
    ''' alphabetical place renumbers every category after it.
    ''' </summary>
    Category_Alerts = 2001
    Category_Browser
    Category_Calculation
    Category_CD
    Category_Clipboard
    Category_Computhink
    Category_Data
    Category_Detect
    Category_Email
    Category_Emulator
    Category_EmulatorKeys
    Category_Encryption
    Category_Errors
    Category_Excel
    Category_ExcelColumn
    Category_ExcelRow
    Category_ExcelSheet
    Category_ExcelWorkbook
    Category_FilesFolders
    Category_Flow
    Category_FormulaFunctionNames
    Category_FTP
    Category_Images
    Category_Keys
    Category_Lists
    Category_Logic
    Category_Logging
    Category_Me
    Category_Mouse
    Category_Notes
    Category_Parse
    Category_Credentials
    Category_PDF
    Category_Power
    Category_Printing
    Category_Programming
    Category_Prompts
    Category_SAP
    Category_Search
    Category_Security 'This is not a display focus, it is a system thing
    Category_SelectItem
    Category_SendData
    Category_Services
    Category_Sound
    Category_SQL
    Category_Table
    Category_TextMessage
    Category_Timing
    Category_Windows
End Enum

Public Enum genmActionLibraryGroup
    None
    EmulatorKeys
End Enum

Public Enum genmActionSelection
    NoChange
    Toggle
    [Select]
    DeSelect
End Enum

''' <summary>
''' Numbering starts at 1, so 0 names no comparison.
''' </summary>
Public Enum genmActionVersion
    IsLessThan = 1
    IsLessThanOrEqualTo
    IsGreaterThan
    IsGreaterThanOrEqualTo
    IsEqualTo
    IsNotEqualTo
End Enum

Public Enum genmActiveDirectoryAuthenticationResult
    UnexpectedError = 0
    Success = 1
    AccountDisabled = 2
    AccountLocked = 3
    PasswordExpired = 4
    InvalidUsername = 5
    InvalidPassword = 6
End Enum

''' <summary>
''' Unknown is 0 and therefore the default. AllowFeature is 1 and RestrictFeature is 2.
''' </summary>
Public Enum genmAddFeatureMode
    'This could be a restricted feature or a denied feature
    'This is NOT an allowed feature
    Unknown
    AllowFeature
    RestrictFeature
End Enum

''' <summary>
''' Blank lines do not reset the numbering: RestartLoop is 1 and GoToLoop is 5.
''' </summary>
Public Enum genmAdjustLoopType
    Unknown

    RestartLoop
    PreviousLoop
    NextLoop
    LastLoop

    GoToLoop
End Enum

Public Enum genmAppThemes
    FoxBot = -1
    ''' <summary>
    ''' Unknown follows FoxBot = -1, so it is 0, the value a variable holds before it is set.
    ''' </summary>
    Unknown 'Not Used or Defined But There Just In Case
    DefaultTheme = 4
    ''' <summary>
    ''' Blue restarts the count at 1, so Dark is 2, Raspberry 3 and Cytemex 4, the same value as
    ''' DefaultTheme. The two names compare equal, and a stored 4 cannot tell them apart.
    ''' </summary>
    Blue = 1
    Dark
    Raspberry
    Cytemex
    FOXTECH_V3 = 5
    FOXTROT = 6
    genmAppTheme_Tronic = 7
    gintTHEME_REPORT = 8
    Invalid = 9
    modAutoTheme = 10
    modWeekdayTheme = 11
End Enum

Public Enum genmApplicationlMode
    Unknown
    Foxtrot
    FoxBot
    FoxHub
End Enum

Public Enum genmArrangeWorkbookStyle
    Unknown

    Vertical
    Horizontal
    Tiled
    Cascade
End Enum

Public Enum genmAuthenticationMethods
    StandardProfiles
    ActiveDirectoryProfiles
    Auth_Method_Provided = 2
    authWindows = 3
    genmAuthenticationMethod_LDAP = 4
End Enum

Public Enum genmBeforeAfterTaskTurnState
    Unknown

    [On]
    Off
End Enum

''' <summary>
''' Each product owns a block of 1000. Members after a block's base count up from it:
''' SimpleLogins is 1003, Foxtrot_CommandLineSupport is 2019 and BotMgt_APIAccess is 5005. Blank
''' lines do not reset the count, so a member inserted mid-block shifts every later value in
''' that block.
''' </summary>
Public Enum genmBlockableFeatures
    Unknown

    ActiveDirectoryAuth = 1001
    AuditLogs
    SimpleLogins

    Foxtrot = 2000
    Foxtrot_WindowsTargeting
    Foxtrot_BrowserTargeting
    Foxtrot_EmulatorTargeting
    Foxtrot_ExcelTargeting
    Foxtrot_FtpActions
    Foxtrot_FileFolderActions
    Foxtrot_ProgrammingTools
    Foxtrot_PDFTargeting
    ''' <summary>
    ''' RPA_OCRActions and FoxHub fall in the Foxtrot block despite their names, at 2009 and
    ''' 2016.
    ''' </summary>
    RPA_OCRActions
    Foxtrot_IMAPEmail
    Foxtrot_Images
    Foxtrot_BrowserIntranetTargeting
    Foxtrot_MaxSpeedSlider
    Foxtrot_SQLActions
    Foxtrot_SlackActions
    FoxHub
    Foxtrot_SAPTargeting
    Foxtrot_WorkflowActions
    Foxtrot_CommandLineSupport


    FoxtrotExtender = 3000


    FoxtrotLegacy = 4000


    FoxBot = 5000
    BotMgt_UnattendedBots
    BotMgt_CentralDashboard
    BotMgt_Scheduler
    BotMgt_Triggers
    BotMgt_APIAccess

    Browser_BrowseIntranet = 5006
    DatabaseConnections = 5007
    enmBF_ER = 5008
    enmBF_Fox_OCR = 5009
    enmBF_FOXBOT = 5010
    enmBF_Review = 5011
    FeatureBlk_FTMgr_MaxNbrQueueItems = 5012
    FeatureBlk_FTMgr_NoLicCfg = 5013
    FT_HISTORY_PANEL = 5014
    FT_SCHEDULE_PANEL = 5015
    FT_TRIGGERS = 5016
    None = 5017
End Enum

''' <summary>
''' Every value is explicit, so reordering lines leaves the numbers unchanged.
''' </summary>
Public Enum genmBotRunState
    Unknown = 0
    Connecting = 1
    Offline = 2
    Online = 3
    Starting = 4
    Ready = 5
    ReceivingProject = 6
    CopyingProject = 7
    ReceivingRecord = 8
    Running = 9
    Waiting = 10
    Complete = 11 'May mean success, or may mean failure
    [Stopped] = 12
    Resetting = 13
    [Paused] = 14
    Resuming = 15
    AddedToQueue = 16
    After_Task = 17
    Assigning = 18
    AutomationIsDown = 19
    Bot_Error = 20
    BotRunState_Archive = 21
    BotRunState_Check_In = 22
    BotRunState_Configure = 23
    BotRunState_Error = 24
    BotRunState_Fetch = 25
    BotRunState_Finished = 26
    BotRunState_Idle = 27
    BotRunState_Launch = 28
    BotRunState_NA = 29
    BotRunState_RegisterQItem = 30
    BotRunState_Rest = 31
    BotRunState_Software = 32
    BotRunState_Terminated = 33
    Check = 34
    CloseByMgrError = 35
    CloseToMgrErrorActive = 36
    CloseToMgrSuccess = 37
    Completed = 38
    Connect = 39
    Connected = 40
    ConnectionErrorPaused = 41
    Disconnected = 42
    enmBRS_Offline = 43
    enmBRS_Online = 44
    enmBRS_Unknown = 45
    [Error] = 46
    Error_RunTab = 47
    Errored = 48
    Exception = 49
    ExecuteTask = 50
    Faulted = 51
    Framework_Version_Mismatch = 52
    genmBotRunState_Cancelled = 53
    genmBotRunState_Done = 54
    genmBotRunState_Holding = 55
    genmBotRunState_MonitoredWakeup_Requeueing = 56
    genmBotRunState_NotRunning = 57
    genmBotRunState_Running = 58
    genmBotRunState_UnexpectedlyClosed = 59
    genmBotRunState_UnhandledError = 60
    genmBotRunState_WaitCancelled = 61
    genmBotRunState_Waiting = 62
    genmBotRunState_Waiting_To_Holding = 63
    genmBotRunState_WaitingForDemonThread = 64
    Idle = 65
    Idle_RunTab = 66
    InitializingService = 67
    Killed = 68
    Load = 69
    LoadScriptProjectSuccess = 70
    LOCKED = 71
    LossOfComm = 72
    MM_BRS_ABORTED = 73
    MM_BRS_COMPLETED = 74
    MM_BRS_ERROR = 75
    MM_BRS_INITIALIZING = 76
    MM_BRS_NOTACTIVATED = 77
    MM_BRS_PAUSED = 78
    MM_BRS_RETRY_REQUESTED = 79
    MM_BRS_STARTING = 80
    MM_BRS_STOPPED = 81
    MM_BRS_STOPPING = 82
    MM_BRS_UNDETERMINED = 83
    MM_BRS_WAITING = 84
    MM_BRS_WORKING = 85
    MonitorEmail = 86
    MonitorProcess = 87
    None = 88
    Not_Checked = 89
    NOT_RUNNING_BOT_SHUTDOWN_COMPLETE = 90
    NOT_RUNNING_FOLDER_WATCH_SHUTDOWN_COMPLETE = 91
    Paused_RunTab = 92
    Processing = 93
    ProcessingRecord = 94
    PullQueueSuccess = 95
    ReceivingJobFromServer = 96
    ReceivingRecordFromServer = 97
    Reconnecting = 98
    Run = 99
    Running__Restarting = 100
    Running_RunTab = 101
    Sending_Project = 102
    SoloJobFinished = 103
    SoloJobFinished_ManuallyAborted = 104
    SoloJobFinished_Successfully = 105
    Start = 106
    Started = 107
    STILL_ALIVE_BOT_PAUSED_JOB = 108
    STILL_ALIVE_BOT_PAUSED_QUEUE_ITEM = 109
    STILL_ALIVE_BOT_READY = 110
    STILL_ALIVE_BOT_RUNNING = 111
    STILL_ALIVE_BOT_RUNNING_JOB = 112
    STILL_ALIVE_BOT_RUNNING_JOB_QUEUE_ITEM = 113
    STILL_ALIVE_BOT_SELECTING_QUEUE_ITEM = 114
    STILL_ALIVE_BOT_SHUTDOWN = 115
    STILL_ALIVE_BOT_SHUTDOWN_DO_NOT_RESET_AFTER_SHUTDOWN = 116
    STILL_ALIVE_BOT_SHUTDOWN_RESET_AFTER_SHUTDOWN = 117
    Stopping = 118
    Success = 119
    ToOld = 120
    Update_Running_Bot = 121
    venmBotRunStateCompleteWithErrors = 122
    venmBotRunStateNoScanYet = 123
    WAIT_3_FoxBotVerification = 124
    WaitingForClaim = 125
    WaitingForComputerAccess = 126
    WaitingForRun = 127
    Warning = 128
    Working = 129
End Enum

''' <summary>
''' None is set to 1 explicitly, so a zero-initialised detail reads Unknown, not None.
''' </summary>
Public Enum genmBotRunState_Detail
    Unknown = 0

    [None] = 1
    Success = 2
    ServiceConnectionFailed = 3
    ManualFoxBotRunning = 4
    NoLicense = 5
    PCInUse = 6
    RPABotNotInstalled = 7
    ServiceFailedToStartBot = 8
    UnSupportedCoreCount = 9
    AutomatedFoxBotRunning = 10
    NoProject = 11
    NoDatabaseRecord = 12
    MissingTarget = 13
    ErrorWhileRunning = 14
    FoxBotStoppedCommunicating = 15
    FoxBotIsClosed = 16
    MissingConnection = 17
    AfterTaskNotFound = 18
    PausedByUser = 19
    PausedByMgr = 20
    ClosedByCloseMeAction = 21
    Bad_Log_On_Attempt = 22
    Bot_Needs_Restart = 23
    Bot_Not_Responding = 24
    BotClosed = 25
    BotError = 26
    botErrorOccurred = 27
    BotPaused = 28
    botRecognitionError = 29
    BotRunning = 30
    BotRunState_Detail_ActivateRecording = 31
    BotRunState_Detail_BotAttached = 32
    BotRunState_Detail_Next = 33
    BotRunState_Detail_Pause = 34
    BotRunState_Detail_Previous = 35
    BotRunState_Detail_Reboot = 36
    BotRunState_Detail_Recovery = 37
    BotRunState_Detail_ShutDown = 38
    botUserInterrupted = 39
    BotView = 40
    BotViewOffload = 41
    botWarningOccurred = 42
    botWindowNotFoundError = 43
    CloseMe = 44
    CloseProject_No_Error = 45
    CommunicationFailed = 46
    Connected_Idle = 47
    Disconnected_ServiceNotRunning = 48
    enmBRSD_Unknown_Docid = 49
    Err_NoDBRecord = 50
    Error_Occurred = 51
    ErrorState_Detail_RunTab = 52
    ExecuteAPIScript = 53
    ExecuteDataScript = 54
    ExecuteExit = 55
    ExecuteHeader = 56
    ExecuteItem = 57
    ExecuteTask = 58
    Firewall_Inbound_Rule_Wrong = 59
    Framework_License_Invalid = 60
    genmBotRunState_Detail_Cancelled = 61
    genmBotRunState_Detail_Done = 62
    genmBotRunState_Detail_ProjectLoadBotProjectTempCopyFailure = 63
    genmBotRunState_Detail_ProjectLoadSharedFileMapCreationFailure = 64
    genmBotRunState_Detail_UnexpectedlyClosed = 65
    genmBotRunState_Detail_UnhandledError = 66
    genmBotRunState_Detail_WaitCancelled = 67
    IdleCloseMeAction_RunTab = 68
    IdleNormal_RunTab = 69
    Instantiate = 70
    License_Invalid = 71
    Missing_Firewall_Inbound_Rule_Fix_It_For_Me = 72
    MM_BRSD_PAUSED = 73
    MM_BRSD_QUEUEITEM_BUSINESSLOGIC_ERROR = 74
    MM_BRSD_RECONNECT_CONNECT_APP_HARD = 75
    MM_BRSD_RECONNECT_CONNECT_APP_SOFT = 76
    MM_BRSD_RECONNECT_CONNECTSFAIL = 77
    MM_BRSD_RECONNECTFAIL = 78
    MM_BRSD_RECONNECTING = 79
    Must_Update_Run_Package = 80
    NotSet = 81
    Paused2_RunTab = 82
    Paused3_RunTab = 83
    PC_offline = 84
    ProjectLoadFailed = 85
    RUNNING_CLOSING_PROGRAM = 86
    RunningNormalTask_RunTab = 87
    RunScriptToBBExecuteTask = 88
    Service_Missing_Fix_It_Error = 89
    Service_Missing_Fix_It_Not_Run = 90
    Service_Missing_Fix_It_Pending = 91
    SoloJobFinished_ManuallyAborted = 92
    SoloJobFinished_ManuallyAborted_PAUSED_BY_MGR = 93
    SoloJobFinished_NotSuccessfully = 94
    SoloJobFinished_Successfully = 95
    Status_Mismatch = 96
    Status_Ready = 97
    venmBotRunState_DetailNothing = 98
End Enum

Public Enum genmBotStatusForSpecificUser
    ''' <summary>
    ''' Invalid is 0, so an unset value of this type reads Invalid rather than Unknown.
    ''' </summary>
    Unknown = -1
    Invalid = 0
    Valid = 1
End Enum

Public Enum genmBotTileSize
    Unknown 'Not Used or Defined But There Just In Case
    Small
    Large
    GridView
    Grid = 4
End Enum


''' <summary>
''' Values follow declaration order, from SendProjectToBot = 1 up to TestBotUserIsValid = 13.
''' Inserting a member in the middle renumbers everything after it.
''' </summary>
Public Enum genmBotTransactionEventType
    Unknown = 0
    SendProjectToBot = 1 'GetProjectBegin
    SendProjectToBot_UsingSharedFolder
    ProcessRecord
    Reconnect
    RequestBotRunSate
    CloseBot
    RecoverErroredBot
    RunSoloJob
    RunAfterTask
    PauseRunningBot
    ResumeRunningBot
    CloseProject
    TestBotUserIsValid
    CopyProjectFromShare = 14
    GetBotRunState = 15
    PauseBot = 16
    ProcessSoloJob = 17
    ProjectToBot = 18
    ReceiveProject = 19
    ResumeBot = 20
End Enum

Public Enum genmBoxColor
    Unknown
    Maroon
    Red
    Orange
    Gold
    Yellow
    Lime
    Green
    Aqua
    Blue
    Navy
    Purple
    Violet
    Pink
    Silver
    Gray
    Black
    bclrInvalid_00000 = 17
    bclrRed = 18
End Enum

Public Enum genmBoxDisplayTimeType
    Unknown
    Seconds
    Milliseconds
    bdpltypeInvalidNone = 3
    bdpltypeTimed = 4
End Enum

Public Enum genmBoxThickness
    Unknown
    Tiny
    Small
    Medium
    Large
    bthkInvalid_00000 = 5
    bthkMedium = 6
End Enum

Public Enum genmBoxTransparency
    Unknown
    None
    Some
    Very
    btrnsInvalid_00000 = 4
    btrnsTransparent = 5
End Enum

Public Enum genmBringTopMostBehavior
    NoChange 'Setting will be "RestoreCurrent" 
    OnThenOff 'Setting will be "RestoreOnClose_AllBots"
    OnAndStayOn 'Setting will be "RestorePermanentlyEnabled_AllBots"
End Enum

Public Enum genmBrowserStatus
    Ready
    Loading
    Loading_ShellWindows_WindowRegistered
End Enum

Public Enum genmBrowserTarget
    InternetExplorer
    AttachmateReflection
End Enum

Public Enum genmBrowserTiming
    Unknown
    WaitUpTo
    WaitForever
End Enum

Public Enum genmBrowserType
    Unknown
    IEBrowserTab
    EmbeddedBrowser
    TridentDlgFrame
    AmisysTridentDlgFrame
    HTABrowser
    ParentlessBrowser
    ReflectionBrowser
    WindowsExplorer
End Enum

Public Enum genmCSharpMethod
    Unknown
    Code
    File
    ScriptFile = 3
End Enum

Public Enum genmCaptionValidation
    BestMatch
    WholeCaption
    LeadingChars
    TrailingChars
End Enum

Public Enum genmCaseAdjustment
    NoChange
    AllUpper
    AllLower
    FirstUpper
End Enum


Public Enum genmClassNameMatchType
    ''' <summary>
    ''' ExactMatch is 0 and therefore the default. Ignore has to be set explicitly.
    ''' </summary>
    Ignore = -1
    ExactMatch
    Leading
    EXACT_MATCH = 2
    NOT_AVAILABLE = 3
    PARTIAL_TO_RIGHT = 4
End Enum

Public Enum genmClearCredentialClearType
    Unknown
    SpecificCredentials
    AllExceptSpecificCredentials
    AllCredentials
    genmCCCT_All = 4
    genmCCCT_Except = 5
    genmCCCT_Specific = 6
End Enum

Public Enum genmClearCredentialElement
    Unknown
    All
    Username
    Password
    Fields
End Enum

Public Enum genmClearFieldClearType
    Unknown
    SpecificField
    UnselectedFields
    AllFields
    genmCFCT_All = 4
    genmCFCT_Except = 5
    genmCFCT_Specific = 6
End Enum

Public Enum genmClearFieldTargetRecord
    Unknown
    CurrentRecord
    AllRecords
    RecordRange
    ExactRecord
    genmCFTR_All = 5
    genmCFTR_Current = 6
    genmCFTR_Range = 7
    genmCFTR_Specific = 8
End Enum

Public Enum genmClearInputInhibitSettings
    ClearInputInhibit
    DoNotClearInputInhibit
End Enum

Public Enum genmClearVariableClearType
    Unknown
    SpecificVariables
    AllExceptSpecificVariables
    AllVariables
    genmClearVariableClearTypeAll = 4
    genmClearVariableClearTypeAllExcept = 5
    genmClearVariableClearTypeName = 6
End Enum

Public Enum genmClickActionClickType
    Toggle
    Check
    Uncheck
End Enum

Public Enum genmClickType
    Unknown
    LeftClick
    RightClick
    DoubleClick
    Hover
    MouseDown
    MouseUp
    MoveMouse
    SuperClick
End Enum

Public Enum genmClipboardActionType
    Unknown
    Cut
    Past
    Move
    UndoCut
    UndoPast
    UndoMove
    genmClipboardMoveActions = 7
    genmClipboardUndoMoveActions = 8
End Enum

Public Enum genmCloseAppSaveOptions
    ''' <summary>
    ''' No member is 0, so an unset value matches none of the three options.
    ''' </summary>
    SaveChanges = 1
    DiscardChanges = 2
    PromptToSave = 3
    genmCloseAppSaveOptionsDontSave = 4
    genmCloseAppSaveOptionsPrompt = 5
    genmCloseAppSaveOptionsSave = 6
End Enum


Public Enum genmCollectionKeyType
    Legacy
    Credential
End Enum

Public Enum genmColumnHorizontalAlignment
    Unknown

    Left
    Center
    COLUMN_LEFT_ALIGNED = 3
    COLUMN_RIGHT_ALIGNED = 4
End Enum

''' <summary>
''' An enumeration of the command-line parameters supported by the application.
''' For general information on using the command-line in FoxBot,
''' refer to the product documentation, which includes examples of usage.
''' </summary>
Public Enum genmCommandLineType
    ''' <summary>
    ''' enmInvalid is 0, so a value that was never parsed reads as invalid.
    ''' </summary>
    enmInvalid
    enmAdd
    enmClose
    enmDDEMode
    enmDiagnostics
    enmExit
    enmMark
    enmOpen
    enmRemove
    enmRun
    enmRunMode
    enmRunSpeed
    enmSetStartup
    enmFoxtrotX
    enmSilentMode
    enmUnMark
    enmOpMode
    enmServer
End Enum


Public Enum genmConfirmDisplayType
    GenericYesNo
    AddCallToNextScript
    AddChkScrnAfterEnter
    Calculations
    CheckHostStatus
    ClearLogtext
    DeleteTask
    MarkAll
    PositionCursor
    PositionRelative
    SaveBefClose
    SendWoutClear
    SetMark
    StopScript
    UnmarkAll
    Wait
End Enum


Public Enum genmConnectableObjectDetectedFormView
    Add
    Replace
End Enum

Public Enum genmControlType
    Unknown
    General

    Checkbox
    [Option]
    List
    Tab
    Listview
    Treeview
    ComboBox
    BrowserTable
    [Select]
    ReflectionScreen
    ''' <summary>
    ''' The explicit 12 is the value ExcelCell would get anyway, since ReflectionScreen is 11. A
    ''' member added above ExcelCell would also become 12 and share its value.
    ''' </summary>
    ExcelCell = 12
    ExcelColumn
    ExcelRow
    ExcelSheet
    ExcelWorkbook
    HllapiCell
    HllapiOIA
    PdfDocument
    PdfNode
    ExcelTable
    Grid
    Toolbar
    ceControlNone = 24
    ceExcelCell = 25
    ceExcelColumn = 26
    ceExcelRow = 27
    ceExcelSheets = 28
    ceExcelTable = 29
    ceExcelWorkbook = 30
End Enum

Public Enum genmConvertErrorCode
    Success
    CreationDefs_NoFieldsDefined
    CreationDefs_NoFieldsEnabled

    InvalidOutputFilename
    OverwriteDeclined
    ConvertFail_Generic
    ConvertFail_FailedOverwriteDelete
    ConvertFail_FailedOverwriteCopy
    ConvertFail_DuplicateNames
    ConvertFail_Access2010Missing
    genmConvertSuccessful = 10
    NoError = 11
End Enum

Public Enum genmCreateListColumnColumnPosition
    Unknown 'Not Used or Defined But There Just In Case
    FirstColumn
    LastColumn
    SpecificColumn
    Beginning = 4
    Ending = 5
    Previous = 6
End Enum

Public Enum genmCreateListRowRowPosition
    Unknown 'Not Used or Defined But There Just In Case
    FirstRow
    LastRow
    SpecificRow
    Beginning = 4
    Current = 5
End Enum

Public Enum genmCsvDelimiter
    Unknown 'Not Used or Defined But There Just In Case
    Comma
    Pipe
    Semicolon
    [Space]
    Tab
    Other
    emCD_Comma = 7
    emCD_CommaSurrounded = 8
    emCD_Custom = 9
    emCD_pipe = 10
    emCD_semicolon = 11
    emCD_Space = 12
    emCD_Tab = 13
End Enum
Public Enum genmCustomWaitUnit
    ''' <summary>
    ''' Seconds is 0 and therefore the default. Unknown is only present when set on purpose.
    ''' </summary>
    Unknown = -1
    Seconds
    Minutes
    Hours
    cwuHours = 3
    cwuMin = 4
    cwuSec = 5
    cwuUndefined = 6
    genmWAITUNIT_HOURS = 7
    genmWAITUNIT_MINUTES = 8
    genmWAITUNIT_SECONDS = 9
End Enum

Public Enum genmCtrlKeyType
    UNKNOWN
    Alt
    AltCursor
    Attention
    BackSpace
    BackTab
    Blue
    CapsLock
    Clear
    ClearChange
    ClearPage
    Command
    Control
    CursorDown
    CursorDownDouble
    CursorEndOfField
    CursorEndOfLine
    CursorLeft
    CursorLeftDouble
    CursorRight
    CursorRightDouble
    CursorSelect
    CursorStartOfLine
    CursorUp
    CursorUpDouble
    [Delete]
    DeleteLine
    DeleteWord
    DeviceCancel
    Dup
    [End]
    EndOfText
    Enter
    EraseEOF
    EraseEOL
    EraseInput
    F1
    F2
    F3
    F4
    F5
    F6
    F7
    F8
    F9
    F10
    F11
    F12
    F13
    F14
    F15
    F16
    F17
    F18
    F19
    F20
    F21
    F22
    F23
    F24
    FCCClear
    FCCEnable
    FCCGenerate
    FCCLocate
    FieldBackward
    FieldExit
    FieldForward
    FieldMark
    FieldMinus
    FieldMinusSymbol
    FieldPlus
    FieldPlusSymbol
    Green
    Help
    Hexadecimal
    [Home]
    Insert
    InsertLine
    InsertToggle
    Jump
    LocalMode
    LocalPrint
    NewLine
    NumLock
    PA1
    PA2
    PA3
    PA4
    PA5
    PA6
    PA7
    PA8
    PA9
    PA10
    PageDown
    PageUp
    Pink
    PrintPS
    PrintScreen
    QueueOverrun
    ReceiveMode
    RecordBackspace
    Red
    Reserved
    Reset
    ResetHostColors
    ResetReverseVideo
    ReverseVideoOn
    ScreenLock
    Shift
    SystemRequest
    Tab
    Test
    TransmitLine
    Turquoise
    Underscore
    White
    WordTabBack
    WordTabForward
    Yellow
    [Space]
End Enum

''' <summary>
''' No member is 0, so an unset value matches no name. The OLD_ formats run from 1 to 20
''' (OLD_Access2007). The file filters start at 100 and 200, ending with MySqlFiles at 207.
''' </summary>
Public Enum genmDataSourceType
    OLD_Access = 1
    OLD_dBaseIII
    OLD_dBaseIV
    OLD_dBase5
    OLD_Paradox3
    OLD_Paradox4
    OLD_Paradox5
    OLD_FoxPro3
    OLD_Excel3
    OLD_Excel4
    OLD_Excel5
    OLD_Excel8
    OLD_LotusWK1
    OLD_LotusWK3
    OLD_LotusWK4
    OLD_CSV
    OLD_SDF
    OLD_ODBC
    OLD_Excel12
    OLD_Access2007
    AllFiles = 100
    AllSupportedFiles
    AccessFiles = 200
    CSVFiles
    DBaseFiles
    ExcelFiles
    FixedWidthFiles
    SQLFiles
    XMLFiles
    MySqlFiles
    ACCDB = 208
    Access = 209
    AccessFiles_200 = 210
    CSV = 211
    DATASOURCE_DBF = 212
    DATASOURCE_MS_ACCESS_2000_OR_HIGHER = 213
    DBase3 = 214
    DBase3Backup = 215
    DBaseFiles_202 = 216
    defDataSourceType_MySql = 217
    defDataSourceType_SQLServer = 218
    Delimited = 219
    dstAccess = 220
    dstConnectedDirectory = 221
    dstCSV = 222
    dstDBase = 223
    dstDBASE3 = 224
    dstDBASE4 = 225
    dstDBASE5 = 226
    dstDBASEReportTable = 227
    dstExcel = 228
    dstExcel30 = 229
    dstExcel40 = 230
    dstExcel50 = 231
    dstExcel90 = 232
    dstExcelReportTable = 233
    dstEXL = 234
    dstFoxPro30 = 235
    dstLocalDirectory = 236
    dstLocalOrPrinter = 237
    dstLotus1 = 238
    dstLotus3 = 239
    dstLotus4 = 240
    dstMsSqlSvr = 241
    dstOdbc = 242
    dstParadox3 = 243
    dstParadox4 = 244
    dstParadox5 = 245
    dstSDF = 246
    dstSQLDB = 247
    dstText = 248
    dstTextReport = 249
    dstTextReportTable = 250
    dstXML = 251
    eDAOAccess = 252
    EDB_C_ALL_NO_3NDPRTY = 253
    EDB_C_ALL_THIS_YEAR = 254
    EDB_Cases = 255
    EDB_Committals = 256
    EDB_Correspondence = 257
    EDB_IRTPA_Vol1 = 258
    EDB_NoBackup = 259
    EDB_OWL = 260
    EDB_Rights_Vol2 = 261
    EDB_Standard = 262
    enmDST_DBF = 263
    enmDST_MDB = 264
    enmMySQLDataSource = 265
    enmODBCDataSource = 266
    Excel = 267
    fdstAccess = 268
    fdstExcel = 269
    fdstODBC = 270
    fdstVisionExclusive = 271
    fixedwidth = 272
    Foxpro = 273
    genmDataSourceActiveDatabase = 274
    genmDataSourceCSV = 275
    genmDataSourceDatabase = 276
    genmDataSourceFixed = 277
    genmDataSourceQuery = 278
    genmDataSourceTypeUnknown = 279
    genmDataSourceXLS = 280
    genmDataSourceXLS12 = 281
    gintCONNECTION_DBASE = 282
    gintCONNECTION_LOTUS_WK4 = 283
    gintCONNECTION_ODBC_DBASE = 284
    gintCONNECTION_ODBC_MSACCESS = 285
    gintCONNECTION_ODBC_MSEXCEL = 286
    gintCONNECTION_ODBC_TEXT = 287
    gintCONNECTION_PARADOX_3X = 288
    gintCONNECTION_SPREADSHEET_MULTIPLE = 289
    gintCONNECTION_SPREADSHEET_SINGLE = 290
    gintDataSourceType_MySQL = 291
    gintDataSourceType_SQLServer = 292
    MSJetOLEDB = 293
    None = 294
    POLImport = 295
    TextFile = 296
    Unknown = 297
End Enum

Public Enum genmDataViewContent
    NoDatabase = 0
    NewDatabase = 1
    RefreshDatabase = 2
    SetSession = 3
End Enum

Public Enum genmDateOperator
    OlderThan
    OlderThanOrEqualTo
    NewerThan
    NewerThanOrEqualTo
    EqualTo
    EQUAL_TO = 5
    GREATER_THAN = 6
    GREATER_THAN_OR_EQUAL_TO = 7
    LESS_THAN = 8
    LESS_THAN_OR_EQUAL_TO = 9
End Enum

Public Enum genmDayInMonth
    Unknown
    FirstWeekday
    LastWeekday
    FirstWeekendDay
    LastWeekendDay
    [Specified]
End Enum

Public Enum genmDeclareFormMode
    Unknown
    AddWebsite
    WebsiteLimitReached
    LockedWebsite
    AddBotFlow
    BotFlowLimitReached
    LockedBotFlow
End Enum

''' <summary>
''' Seconds is 0 and therefore the default. Unknown comes last, at 3, not 0.
''' </summary>
Public Enum genmDelayUnitsOfTime
    Seconds
    Milliseconds
    Minutes
    Unknown
    delaytimeunitofTimeMilliseconds = 4
    delaytimeunitofTimeMinutes = 5
    delaytimeunitofTimeSeconds = 6
End Enum

Public Enum genmDeleteCredentialDeleteType
    Unknown
    SpecificCredentials
    AllExceptSpecificCredentials
    AllCredentials
    Delete_All_credentials = 4
    Delete_All_Except_listed = 5
    Delete_Credentials_list = 6
End Enum

Public Enum genmDeleteListColumnPosition
    Unknown
    AllEmpty
    ExactColumn
    enLpColumnName = 3
    enLpEmpty = 4
End Enum

Public Enum genmDeleteListRowPosition
    Unknown
    AllEmpty
    ExactRow
    enLpEmpty = 3
    enLpRowNumber = 4
End Enum

Public Enum genmDeleteListType
    Unknown
    SelectListName
    SpecificListName
    AllExceptSelected
    AllLists
    Delete_All_lists = 5
    Delete_All_lists_except_listed_lists = 6
    Delete_the_Listed_List = 7
    Delete_The_listsed_list = 8
End Enum

Public Enum genmDeleteVariableDeleteType
    Unknown
    SpecificVariables
    AllExceptSpecificVariables
    AllVariables
    ExactVariable
    enVsAllVariables = 5
    enVsExistingVariable = 6
    enVsSelectedVariable = 7
    enVsSpecificVariable = 8
End Enum

Public Enum genmDiagToolsMode
    Off = 0
    FullDiagTools = 1
    StartLogToolsOnly = 2
    Close = 3
    DevMode = 4
    DIAG_TOOLS_MODE_Standard = 5
    DiagnosticsOff = 6
    DiagToolsMode_AllPreferences = 7
    DiagToolsMode_CoreOnly = 8
    DiagToolsMode_Off = 9
    Disabled = 10
    Enabled = 11
    genmDiagToolsMode_None = 12
    genmDiagToolsModePopup = 13
    mdtmNone = 14
    NoDiagTools = 15
    None = 16
    Normal = 17
    recHidden = 18
    UserMode = 19
    venmDiagToolsDisplayNormal = 20
End Enum

''' <summary>
''' SAPInspector is 8, between retired members that hold slots 1 to 7, 9 and 10. Removing any
''' retired member above it changes its number.
''' </summary>
Public Enum genmDiagnosticViewDisplayType
    BrowserDetails = 1      'Foxtrot 8 no longer use this displaytype (only used for BrowserDetailsInspector old form that is no longer used)
    OpenBrowserDetailsFile  'Foxtrot 8 no longer use this displaytype (only used for BrowserDetailsInspector old form that is no longer used)
    ExcelDetails            'Foxtrot 8 no longer uses this displaytype
    EmulatorDetails         'Foxtrot 8 no longer uses this displaytype
    PdfDetails              'Foxtrot 8 no longer uses this displaytype
    UIAInspector            'Foxtrot 8 no longer uses this displaytype (only used for UIAInspector old form that is no longer used)
    OpenUIAFile             'Foxtrot 8 no longer uses this displaytype (only used for UIAInspector old form that is no longer used)
    SAPInspector
    OpenSAPFile             'Foxtrot 8 no longer uses this displaytype (only used for SAPInspector old form that is no longer used)
    UIADelayInspector         'Foxtrot 8 no longer uses this displaytype
End Enum

Public Enum genmDownloadHTMLSaveTo
    Unknown
    File
    Variable
    Genm_DownloadHTMLSaveTo_File = 3
    Genm_DownloadHTMLSaveTo_Variable = 4
End Enum

Public Enum genmDriveType
    ''' <summary>
    ''' Values 2 to 6 line up with System.IO.DriveType (Removable, Fixed, Network, CDRom, Ram).
    ''' The values 0 and 1 have no name here.
    ''' </summary>
    Removable = 2
    Fixed
    Remote
    CdRom
    RamDisk
End Enum

Public Enum genmDropZoneDynamicType
    LargeItem
    SmallItem
    Line
End Enum

''' <summary>
''' Enumeration of the various possible dropzone modes, often by application.
''' </summary>
''' <remarks>
''' Numbers are arbitrary, not auto-incremented.
''' </remarks>
Public Enum genmDropZoneMode
    Unknown = 0
    ''' <summary>
    ''' AdobeReader gets no explicit number and takes 101. Likewise ExcelCell through ExcelTable
    ''' take 301 to 304.
    ''' </summary>
    AdobeAcrobat = 100
    AdobeReader
    Emulator = 200
    Excel = 300
    ExcelCell
    ExcelColumn
    ExcelRow
    ExcelTable
    Image = 400
    WebTable = 500
    Dynamic = 600
    Email = 700
    UIA_Table = 800
    SAP_Table = 900
    Toolbar = 1000
End Enum

''' <summary>
''' Identifies the known dropzones, in order to match what a user drags.
''' </summary>
''' <remarks>
''' dropzone mode is appended to make it impossible to put add the same type of dropzone target in different modes.
''' Changes to dropzone targets (deleting/inserting) will likely require editing a few files across Foxtrot including:
''' *DropZones.mdb
''' *clsDropZone.vb
''' *DelayMgmt.vb
''' *new/deleted enum targets are added to ReportsFPW Access Db in a module.
''' </remarks>
Public Enum genmDropZoneTarget
    ''' <summary>
    ''' Block bases match genmDropZoneMode only for Hllapi/Emulator (200), Excel (300), Email,
    ''' UIA, SAP and Toolbar. WebTable targets start at 400 while WebTable mode is 500, PDF
    ''' targets start at 500 against 100, and Image targets start at 600 against 400. So a mode
    ''' cannot be worked out as the target value rounded down to its hundred.
    ''' </summary>
    Unknown = 0

    None = 1

    Hllapi_Screen = 200
    Hllapi_CurrentPosition
    Hllapi_ExactPosition

    ''' <summary>
    ''' Excel targets fill 300 to 318. An insertion renumbers every Excel target below it, and
    ''' there is room up to 399 before WebTable_Table.
    ''' </summary>
    Excel_Excel = 300
    Excel_Workbook
    Excel_Sheets
    Excel_Cells
    Excel_Columns
    Excel_Rows
    Excel_Tables
    Excel_Cells_CurrentCell
    Excel_Cells_ExactCell
    Excel_Cells_CellRange
    Excel_Cells_NamedRange
    Excel_Columns_CurrentColumn
    Excel_Columns_ExactColumn
    Excel_Columns_ColumnRange
    Excel_Rows_CurrentRow
    Excel_Rows_ExactRow
    Excel_Rows_RowRange
    Excel_Tables_CurrentTable
    Excel_Tables_TableFromCell

    WebTable_Table = 400
    WebTable_ExactTarget
    WebTable_HighlightedTarget

    PDF_AdobeAcrobat = 500
    PDF_AdobeReader
    PDF_PDFDocument

    Image_OpenImage = 600
    Image_ImageFile

    Email_Active = 700
    Email_All

    UIATable_Table = 800
    UIATable_ExactTarget

    SAPTable_Table = 900
    SAPTable_ExactTarget

    Toolbar_Toolbar = 1000
    Toolbar_ToolbarButton = 1001
End Enum
Public Enum genmDuplicateListColumnColumnPosition
    Unknown

    FirstColumn
    LastColumn
    LeftOfCopiedColumn
    RightOfCopiedColumn
    ExactPosition
    genmDuplicateListColumnColumnPositionAfterSelected = 6
    genmDuplicateListColumnColumnPositionAtPosition = 7
    genmDuplicateListColumnColumnPositionBeforeSelected = 8
    genmDuplicateListColumnColumnPositionFirst = 9
    genmDuplicateListColumnColumnPositionLast = 10
End Enum

''' <summary>
''' Numbering starts at 1, so 0 has no name and Checked is 12.
''' </summary>
Public Enum genmElemAttribute
    'Do NOT Change Values Unless conversion code is added
    Name = 1
    Type
    Value
    HRef
    Alt
    Src
    Headers
    CellIndex
    Caption
    Summary
    Columns
    Checked
End Enum

''' <summary>
''' Ignore is 0 here, so BestMatch is 1, against 0 in genmCaptionValidation. Carrying the
''' integer across the two enums shifts the meaning by one place.
''' </summary>
Public Enum genmElemCaptionValidation
    'Do NOT Change Values Unless conversion code is added
    Ignore
    BestMatch
    CompleteMatch
    LeadingCharMatch
    TrailingCharMatch
End Enum

Public Enum genmElemClassNameValidation
    'Do NOT Change Values Unless conversion code is added
    Ignore
    BestMatch
    CompleteMatch
    LeadingCharMatch
    TrailingCharMatch
End Enum

Public Enum genmElemFrameNameValidation
    'Do NOT Change Values Unless conversion code is added
    Ignore
    BestMatch
    CompleteMatch
    LeadingCharMatch
    TrailingCharMatch
    ''' <summary>
    ''' BestLeftMatch (5) and BestRightMatch (6) extend the shared five values. The other Elem
    ''' validation enums stop at 4.
    ''' </summary>
    BestLeftMatch
    BestRightMatch
End Enum

Public Enum genmElemIDValidation
    'Do NOT Change Values Unless conversion code is added
    Ignore
    BestMatch
    CompleteMatch
    LeadingCharMatch
    TrailingCharMatch
End Enum

Public Enum genmElemNameValidation
    'Do NOT Change Values Unless conversion code is added
    Ignore
    BestMatch
    CompleteMatch
    LeadingCharMatch
    TrailingCharMatch
End Enum

Public Enum genmElemURLValidation
    'Do NOT Change Values Unless conversion code is added
    Ignore
    BestMatch
    CompleteMatch
    LeadingCharMatch
    TrailingCharMatch
End Enum

Public Enum genmEmailAccountPurpose
    Unknown
    SendAndReceive
    SendOnly
    ReceiveOnly
    defEmailAccountPurpose_ReceiveOnly = 4
    defEmailAccountPurpose_SendOnly = 5
    defEmailAccountPurpose_SendReceive = 6
    ENUM_EMAILACCOUNT_PURPOSE_ALL = 7
    ENUM_EMAILACCOUNT_PURPOSE_RECEIVE = 8
    ENUM_EMAILACCOUNT_PURPOSE_SEND = 9
    Receive = 10
    Send = 11
    SendReceive = 12
End Enum

Public Enum genmEmailActionFormat
    PlainText
    HTML
End Enum

Public Enum genmEmailActionPriority
    Normal
    HighImportance
    LowImportance
End Enum

Public Enum genmEmailDeleteType
    Unknown
    SendToRecycleBin
    Permanent
End Enum

Public Enum genmEmailTargetType
    Unknown
    AllEmail
    CurrentEmail
End Enum

''' <summary>
''' TopParent is 0 and therefore the default coordinate space.
''' </summary>
Public Enum genmEmulCoordinates
    TopParent
    PresentationSpace
    EMUL_COORDINATES_ONE_BASED = 2
    EMUL_COORDINATES_ZERO_BASED = 3
End Enum


Public Enum genmEmulatorAddressFormView
    ''' <summary>
    ''' These numbers equal genmEmulatorAddressType (ExactPosition 1, CurrentPosition 2, Screen
    ''' 3), so an integer conversion maps one enum onto the other. Changing either enum breaks
    ''' that mapping.
    ''' </summary>
    ExactPosition = 1
    CursorPosition = 2
    Screen = 3
End Enum

Public Enum genmEmulatorAddressType
    Unknown 'Not Used or Defined But There Just In Case
    ExactPosition
    CurrentPosition
    Screen
    ceEmulatorAddressCursorPosition = 4
    ceEmulatorAddressRowCol = 5
    ceEmulatorAddressScreen = 6
End Enum

Public Enum CommandType
    cmdComment = 0
    cmdComment_NoOperation = 1
    cmdEndTask = 2
    cmdRemark = 3
    cmdRunApplication = 4
    cmdStartLoop = 5
 End Enum

Public Enum genmAbortCondition
    AbortFromCloseMeAction = 0
    AbortFromPauseButton = 1
    AbortFromRenewedErrorDuringCleanupOfError = 2
    gabtnActionError_Abort = 3
    genmAbortCondition_CloseApp = 4
    genmAbortCondition_Logoff = 5
    genmAbortCondition_RestartWorkstation = 6
    genmAbortCondition_ShutdownWorkstation = 7
    genmAbortConditionNoTargetSleep = 8
    girtnScriptAborted_UserInteraction = 9
    PauseFailureForManualRunMode = 10
    RestartEngine = 11
    ScriptAbort = 12
    Success = 13
    UserBreak = 14
    UserPause = 15
 End Enum

Public Enum genmAccountPanelMenuType
    eExperienceLevel = 0
    eLanguage = 1
    eTheme = 2
    genmAccountPanelMenuType_ExperienceLevel = 3
    genmAccountPanelMenuType_Language = 4
    ThemesMenu = 5
 End Enum

Public Enum genmAction
    actBreak_Loop_Certain = 0
    actCallTask = 1
    actElse = 2
    actEnd_Loop = 3
    actEnd_Of_If = 4
    actIf = 5
    actionPRINT_REPORT_ACTIVITY_LOG = 6
    actionPRINT_REPORT_LATEST_RESULT = 7
    actionPRINT_REPORT_PARAMETERS = 8
    actLoop = 9
    actMouseMove = 10
    actMousePress = 11
    actMouseRelease = 12
    ceActionComment = 13
    ceActionExcelAddSheet = 14
    enmActionMouseSequence = 15
    genmActionBEGIN_IF = 16
    genmActionBEGIN_WHILE = 17
    genmActionBeginForEach = 18
    genmActionCloseApp = 19
    genmActionEndForEach = 20
    genmActionEndIF = 21
    genmActionEndWhile = 22
    genmActionLogoff = 23
    genmActionLoop = 24
    genmActionMute = 25
    genmActionReboot = 26
    genmActionShutdown = 27
    genmActionSUBCOMM_MOUSE_SEQ = 28
    genmActionToggleMuteUnmute = 29
    genmActionUnLockWorkstation = 30
    genmActionUnmute = 31
    None = 32
    TEXTMESSAGE = 33
    TOGGLEVARIABLE = 34
    WorkstationUnlock = 35
 End Enum

Public Enum genmActionColors
    genmActionColors_Black = 0
    genmActionColors_Blue = 1
    genmActionColors_Cyan = 2
    genmActionColors_DarkBlue = 3
    genmActionColors_DarkCyan = 4
    genmActionColors_DarkGreen = 5
    genmActionColors_DarkLime = 6
    genmActionColors_DarkOrange = 7
    genmActionColors_DarkPurple = 8
    genmActionColors_DarkRed = 9
    genmActionColors_DarkSilver = 10
    genmActionColors_DarkYellow = 11
    genmActionColors_Green = 12
    genmActionColors_LightBlue = 13
    genmActionColors_LightCyan = 14
    genmActionColors_LightGreen = 15
    genmActionColors_LightLime = 16
    genmActionColors_LightOrange = 17
    genmActionColors_LightPurple = 18
    genmActionColors_LightRed = 19
    genmActionColors_LightSilver = 20
    genmActionColors_LightYellow = 21
    genmActionColors_Lime = 22
    genmActionColors_Orange = 23
    genmActionColors_Purple = 24
    genmActionColors_Red = 25
    genmActionColors_Silver = 26
    genmActionColors_Yellow = 27
 End Enum

Public Enum genmActionDefPropertyConst
    Box_DisplayTime = 0
    Box_DisplayTimeType = 1
    BoxColor = 2
    BoxThickness = 3
    BoxTransparency = 4
    FileTemplateNames = 5
 End Enum

Public Enum genmActionErrorType
    Action_Execution_Initializaiton = 0
    ActionError_BadValue = 1
    ActionError_Invalid = 2
    ActionError_VarNotFound = 3
    ActionFailure = 4
    ActionTargetErr = 5
    AEFieldNameNotFound = 6
    AEGeneralError = 7
    AENoRecordLoaded = 8
    aetAppBrowserError = 9
    aetAppObjectNotFoundError = 10
    aetAppWindowNotVisibleError = 11
    aetBrowserObjectRecognitionError = 12
    aetError = 13
    aetFlagErrorOccurred = 14
    aetFlagUserTerminated = 15
    aetFlagWarningOccurred = 16
    AEVariableNotDefined = 17
    aFieldError = 18
    atErr_AppError = 19
    atErr_VariableDoesNotExist = 20
    aVariableError = 21
    aVariableNotFound = 22
    emACT_FieldDoesNotExist = 23
    emACT_NothingRecord = 24
    emACT_OtherError = 25
    emACT_UnknownSubError = 26
    emACT_VariableDoesNotExist = 27
    enGeErrorCodeError = 28
    enGeErrorValidation = 29
    enmActionError_Unknown = 30
    enmActionErrorTypeRuleDefinedError = 31
    enmActionErrorTypeTargetValueError = 32
    ERR_PATH_TOO_LONG = 33
    ErrActionFailed = 34
    ErrAlert = 35
    ERROR_ACTION = 36
    ERROR_INVALID_VALUE = 37
    ExpectedObjNotFoundErr = 38
    FailScript = 39
    ferrError = 40
    field_dataenvrecnotset = 41
    field_notfound = 42
    FieldNotFound = 43
    general_failure = 44
    genmActionError = 45
    genmActionErrorDataError = 46
    genmActionErrorFormattingError = 47
    genmActionErrorFoxActionFailed = 48
    genmActionErrorFoxActionSpecificError = 49
    genmActionErrorType_General = 50
    genmActionErrorType_SystemError = 51
    genmActionErrorType_VariableNameNotFound = 52
    genmActionErrorTypeClient = 53
    genmActionErrorTypeExecution = 54
    genmActionErrorTypeFieldDoesNotExist = 55
    genmActionErrorTypeInvalidParameter = 56
    genmActionErrorTypeListNotFound = 57
    genmActionErrorTypeNoListError = 58
    genmActionErrorTypeObjectNotFound = 59
    genmActionErrorTypeRunTime = 60
    genmActionErrorTypeVariableDoesNotExist = 61
    genmActionErrorTypeVariableNotFound = 62
    genmAET_InvalidParameter = 63
    genmAET_NotFound = 64
    genmCodingError = 65
    genmErrorBadParam = 66
    genmErrorFailed = 67
    gintActionErrorDialogNoCancel = 68
    gintActionErrorType_Warning = 69
    gintERROR_INTERNAL = 70
    iGRPSvcNotFound = 71
    iGRPSvcStartErrors = 72
    InvalidArgument = 73
    InvalidField = 74
    InvalidVariable = 75
    list_failure = 76
    LogAndContinue = 77
    LogAndStop = 78
    mintErrorWarning_DOMTargetEmpty = 79
    mintErrorWarning_ExecutionError = 80
    mintErrorWarning_FieldNotFound = 81
    mintErrorWarning_GeneralError = 82
    mintErrorWarning_VariableNotFound = 83
    NoDatabase = 84
    RecordNothing = 85
    ScriptRuntimeErr = 86
    variable_notfound = 87
    VariableNotFound = 88
 End Enum

Public Enum genmActions
    atVariableExists = 0
 End Enum

Public Enum genmActionType
    aCREATEVARIABLE = 0
    aCREDENTIALEXISTS = 1
    CREATECREDENTIAL = 2
    emTG_Target_SetCredential = 3
    genmActionSubtractList = 4
    genmActionTypeRenameList = 5
    mintActionType_DOSCommand = 6
    mintActionType_DuplicateList = 7
 End Enum

Public Enum genmActionTypes
    gintACTION_RENAMEVARIABLE = 0
    SOPExecDuplicateVariable = 1
    SOPListInfo = 2
 End Enum

Public Enum genmClickActionType
    ListColumnExists = 0
    ListExists = 1
    ListMergeLists = 2
 End Enum

Public Enum genmCulture
    None = 0
 End Enum

Public Enum genmDAO_Type
    gintTypeCharacter = 0
    gintTypeNumeric = 1
 End Enum

Public Enum genmDatabaseFieldType
    [Boolean] = 0
    [Char] = 1
 End Enum

Public Enum genmDbDataTypes
    genmDbDataTypeBool = 0
    genmDbDataTypeCurrency = 1
    genmDbDataTypeDate = 2
    genmDbDataTypeDouble = 3
    genmDbDataTypeFloat = 4
    genmDbDataTypeID = 5
    genmDbDataTypeInt = 6
    genmDbDataTypeLong = 7
    genmDbDataTypeNull = 8
    genmDbDataTypeSignedLong = 9
    genmDbDataTypeUnknown = 10
 End Enum

Public Enum genmEditionID
    Edition_Enterprise = 0
 End Enum

Public Enum genmEmulatorType
    EMUL_AVIVA = 0
    EMUL_BLUEZONE_AS400 = 1
    EMUL_BLUEZONE_MAINFRAME = 2
    EMUL_CAIL = 3
    EMUL_ESKER_TUN = 4
    EMUL_EXTRA = 5
    EMUL_HOSTEXPLORER = 6
    EMUL_IBM_ACCESS = 7
    EMUL_IBM_ACCESS_ACS = 8
    EMUL_INFOCONNECT = 9
    EMUL_PASSPORT = 10
    EMUL_QWS3270PLUS = 11
    EMUL_REFLECTION_8 = 12
    EMUL_REFLECTION_WORKSPACE = 13
    EMUL_RUMBA_3270 = 14
    EMUL_RUMBA_5250 = 15
    EMUL_RUMBA_AS400 = 16
    EMUL_RUMBA_DESKTOP_3270_PATH = 17
    EMUL_RUMBA_DESKTOP_5250_PATH = 18
    EMUL_RUMBA_UNIX = 19
    EMUL_RUMBA_UNIX_PATH = 20
    EMUL_TINYTERM_PLUS = 21
    EMUL_TN3270Plus = 22
 End Enum

Public Enum genmEnableServiceStartupType
    Automatic = 0
    Manual = 1
 End Enum

Public Enum genmEventHandlerProperty
    NotSet = 0
 End Enum

Public Enum genmExcelAddressType
    ceExcelAddressCell = 0
    ceExcelAddressCurrent = 1
    ceExcelAddressNamedRange = 2
    ceExcelAddressNone = 3
    ceExcelAddressRange = 4
 End Enum

Public Enum genmExecuteReturn
    glngERROR = 0
    glngSUCCESS_CONTINUE = 1
 End Enum

Public Enum genmExpBuilderShowEmulatorKeyType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowFieldsType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowImageType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowInsertType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowKeysType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowListType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowLoopType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowSpecialType
    Unknown = 0
 End Enum

Public Enum genmExpBuilderShowVariablesType
    Unknown = 0
 End Enum

Public Enum genmExperienceLevel
    Advanced = 0
    Beginner = 1
    enmMgrBasic = 2
    Expert = 3
    ExpLev_A1_Initiate = 4
    ExpLev_A2_HighPotential = 5
    ExpLev_A3_FoxMaster = 6
    genmExperienceLevelAdministrator = 7
    Inactive = 8
    Inexperienced = 9
    Intermediate = 10
    Michelangelo = 11
    NotDefined = 12
    NotSet = 13
    Pro = 14
    Raffaello = 15
    UNKNOWN = 16
 End Enum

Public Enum genmExperienceLevel_OLD
    Beginner = 0
    Intermediate = 1
 End Enum

Public Enum genmExpressionBuilderMode
    Unknown = 0
 End Enum

Public Enum genmExpressionBuilderView
    Unknown = 0
 End Enum

Public Enum genmFeatureBotLicenseType
    Unattended = 0
 End Enum

Public Enum genmFeatureID
    BotflowCooldown = 0
    BotLicense = 1
    BrowserDeclaredWebsiteLimit = 2
    BrowserDeclaredWebsiteLimitType = 3
    BrowserLocalFileHandling = 4
    BrowserWebsiteTargeting = 5
    c_ManagerHistory_AllowHistoryLogging = 6
    enmAllowOfflineLicensing = 7
    enmFB_CreateRuleProcess = 8
    enmFT_ER_F_DOCS_PERMIT_TO_REVIEW_DOCS_AND_DATA_FT_ER_R_REVIEW_DOCS_AND_INDEXING_DATA = 9
    enmFT_ES_F_ALLOW_SCHEDULING_TODO_ITEM_DELETION_FOX_OCR_PERMIT_TO_DELETE_TODO_LIST_ITEM_FOR_FOX_OCR = 10
    enmFTX_SERVER_PERMIT_TO_RUN = 11
    Feature_FoxtrotManager = 12
    Feature_FoxtrotManager_MaxNbrQueueItems = 13
    File_Triggers = 14
    FT_HISTORY_PANEL = 15
    FT_SCHEDULE_PANEL = 16
    genmFeatureID_SystemServices = 17
    genmFtIDLimitEncoderSpeed = 18
    GetBrowserHandle = 19
    Idle_Triggers = 20
    Language_US_English = 21
    LicensingModel = 22
    MaxBotProjectVersion = 23
    meBotflows = 24
    NoFeature = 25
    NoFeature_Undefined = 26
    SoftwareUpdates = 27
    TRIGGERS_FT = 28
    TRIGGERS_FT_FSO = 29
 End Enum

Public Enum genmFeatureLicensingModel
    meBotflow = 0
    Professional = 1
    Standard = 2
    Trail = 3
 End Enum

Public Enum genmFeatureLimit
    genmFeatureLimitInfinite = 0
    Limited = 1
    None = 2
    Unlimited = 3
    Unlimited_NoDownload = 4
 End Enum

Public Enum genmFeaturePermissionType1
    Allowed = 0
    enmFeatureCustomSettingPermitted = 1
    enmFeatureNotPermitted = 2
    genmFeaturePermissionType1_Allowed = 3
    No = 4
    Red_stop_Permimission = 5
    Yes = 6
 End Enum

Public Enum genmFeaturePermissionType2
    Activation_Not_Permitted = 0
    Blocked = 1
    BlockUsage = 2
    Disallowed = 3
    eFeaturePermissionType_Allow = 4
    FeatureDisabled = 5
    NO = 6
    Red_Stop_Permimission = 7
    Red_Warning_OK_Permimission = 8
    TimeLimited = 9
 End Enum

Public Enum genmFeaturePermissionType3
    genmFeaturePermissionType3No = 0
 End Enum

Public Enum genmFieldTypeDAO
    emDT_DAO_Boolean = 0
    emDT_DAO_Decimal = 1
    emDT_DAO_Doub = 2
    emDT_DAO_Float = 3
    emDT_DAO_Int = 4
    emDT_DAO_Long = 5
    emDT_DAO_Numeric = 6
    emDT_DAO_Sing = 7
    emDT_DAO_Text = 8
 End Enum

Public Enum genmFormatListColumnColumn
    genstrColumn = 0
 End Enum

Public Enum genmFormatListColumnFormulaMethod
    genAppend = 0
    genExtract = 1
    genGroupingDelimiter = 2
    genInsert = 3
    genReplace = 4
    genSuppressTrailingDecimals = 5
    genThousandsSeparator = 6
 End Enum

Public Enum genmFormatListColumnFormulaType
    genNumber = 0
 End Enum

Public Enum genmFormMode
    _Edit = 0
    Add = 1
    ccEditMode = 2
    Creation = 3
    Edit = 4
    EditMode = 5
    ENUM_FORMMODE_ADD = 6
    FORMMODE_EDIT = 7
    genmFormMode_Activation = 8
    genmFormMode_Add = 9
    genmFormMode_Create = 10
    genmFormMode_Edit = 11
    genmFormMode_View = 12
    genmFormModeAdd = 13
    modeEdit = 14
    Modify = 15
    Modify_Declared = 16
    Modify_Published = 17
    zzmEditMode = 18
    zzmFormNone = 19
 End Enum

Public Enum genmFormModeOwner
    Foxtrot = 0
 End Enum

Public Enum genmFoxHubAPITransactionEventType
    AddNewBotProject = 0
    AddNewBotProjectAndQueueAJob = 1
    AddNewJobToQueue = 2
    CheckHubManagerStatus = 3
    CheckQueueItemStatus = 4
    GetBotList = 5
    GetQueueItemDetails = 6
    LoginUser = 7
    RequeueQueueItem = 8
 End Enum

Public Enum genmFoxtrotBuildType
    BuildType_RPA_PowerUp = 0
    genmFoxtrotBuildType_Prerelease = 1
 End Enum

Public Enum genmFTDataTypes
    ftdBoolean = 0
    ftdCurrency = 1
    ftdDate = 2
    ftdDecimal = 3
    ftdDouble = 4
    ftdGUID = 5
    ftdInteger = 6
    ftdLong = 7
    ftdMemo = 8
    ftdNumber = 9
    ftdNumeric = 10
    ftdText = 11
    ftdUndefined = 12
 End Enum

Public Enum genmFTO
    AdminSkillLevel = 0
    defPref_FH_RUNNING_AUTOARCH = 1
    defPref_FH_RUNNING_AUTOARCHTIMER = 2
    defPref_FH_RUNNING_AUTOARCHTIMERUNIT = 3
    eMRUCurrentLanguage = 4
    ExperienceLevel = 5
    FilterBuiltInTokens = 6
    ftoDefaultDirectoryForDatabases = 7
    General_App_Theme = 8
    genmFTO_1528_ShowFutureFeatures = 9
    genmFTO_1532_TestLanguageEngine = 10
    genmFTO_1534_TestLanguageNumbered = 11
    genmFTOStayOnTopPreference = 12
    genmFTOUserProfile__General_Archive_Queue_Interval_Number = 13
    genmFTOUserProfile__General_Archive_Queue_Interval_Time_Unit = 14
    genmFTOUserProfile__General_Archive_Queue_Items = 15
    genmFTOUserProfile__General_Theme = 16
    LanguageEnum = 17
    QueueDetails = 18
    SelectedTheme = 19
    System_ExperienceLevel = 20
    System_ExperienceLevel_OLD = 21
    System_FutureFeatures = 22
    System_TestLanguageEngine = 23
    System_TestLanguageEngine_Numbered = 24
    UserExperienceLevel = 25
 End Enum

Public Enum genmGetEmail_AttachmentFilterOperator
    AttachmentExtensionDoesNotEqual = 0
    AttachmentNameContains = 1
    AttachmentNameDoesNotContain = 2
    AttachmentNameDoesNotEndWith = 3
    AttachmentNameDoesNotEqual = 4
    AttachmentNameDoesNotStartWith = 5
    AttachmentNameEndsWith = 6
    AttachmentNameStartsWith = 7
    AttachmentRootNameEquals = 8
    HavingAttachments = 9
    IsAnyAttachment = 10
    NoAttachments = 11
 End Enum

Public Enum genmGetEmail_FilterOperator
    DoesNotEndWith = 0
    DoesNotStartWith = 1
    EndsWith = 2
    IsEqual = 3
    IsLike = 4
    IsNotEqual = 5
    IsNotLike = 6
    StartsWith = 7
 End Enum

Public Enum genmGetEmail_PriorityType
    High = 0
    Low = 1
    Normal = 2
 End Enum

Public Enum genmGetListInfoGet
    genGetColumnNum = 0
    genGetColumns = 1
    genGetRows = 2
    genGetType = 3
 End Enum

Public Enum genmGoToRecRecord
    First = 0
    Last = 1
    Nxt = 2
    Previous = 3
    Record = 4
 End Enum

Public Enum genmHistoryEventCategory
    Unknown = 0
 End Enum

Public Enum genmHistoryEventID
    Agent_Start_Time = 0
    DllNotTested = 1
    eCloseDatabase = 2
    GENM_HISTORYEVENTID_SESSIONSTART = 3
    genmHistoryEventID_FTXSessionRecordNotFound = 4
    genmHistoryEventID_NoLoginOrNoValidUser = 5
    gintHistTXTDatabaseOpen = 6
    heFoxtrotSessionStarted = 7
    hevtEnterpriseHistoryPartiallyPurged = 8
    hevtEnterpriseHistoryPurged = 9
    HistoryEventID_2029_ForceUnConnectionOfWebsite = 10
    MaxUserCountReached = 11
    meBotflowRemoved = 12
    PPOpenFileFail = 13
    WACLicenseRequestFailedBotLicensesExhaustedControllerPC = 14
 End Enum

Public Enum genmHistoryEventType
    Unknown = 0
 End Enum

Public Enum genmHllapiType
    EHLLAPI_EHLLAPI = 0
    EHLLAPI_HLLAPI = 1
    EHLLAPI_PCSHLL32 = 2
    EHLLAPI_Template_Entity_Support_Module = 3
 End Enum

Public Enum genmHostType
    Unknown = 0
 End Enum

Public Enum genmHTMLDocStatus
    DOCSTAT_COMPLETE = 0
 End Enum

Public Enum genmHTMLEventType
    OnClick = 0
    OnMouseMove = 1
    OnMouseOver = 2
    OnMouseUp = 3
 End Enum

Public Enum genmHubTransactionEventType
    ClientRequest_PauseClient = 0
    ClientRequest_ResumeClient = 1
    ClientRequest_StartClient = 2
    ServerRequest_GetBotRefIDByComputerName = 3
 End Enum

Public Enum genmIdleTriggerTimeType
    CTITT_Minutes = 0
    CTITT_Seconds = 1
    HOURS = 2
    MINUTES = 3
    SECONDS = 4
 End Enum

Public Enum genmIPAddressTypes
    genmIPAddressType_LocalNetwork = 0
 End Enum

Public Enum genmIsSoftwareVersionAllowed_Result
    enmResultVersionNotSupported = 0
    enmResultVersionTooNew = 1
    VersionChkQuerySuccessful_VersionAllowed = 2
    VersionChkQuerySuccessful_VersionNotAllowed = 3
    VersionNotAllowed = 4
 End Enum

Public Enum genmItemsToSearch
    Unknown = 0
 End Enum

Public Enum genmJScriptNETMethod
    jscriptnetScriptFromFile = 0
 End Enum

Public Enum genmKnownFolder
    KF_Contacts = 0
    KF_Desktop = 1
    KF_Documents = 2
    KF_Downloads = 3
    KF_Favorites = 4
    KF_Games = 5
    KF_HistoryFolder = 6
    KF_Music = 7
    KF_Pictures = 8
    KF_Playlists = 9
    KF_PublicDesktop = 10
    KF_PublicDocuments = 11
    KF_PublicDownloads = 12
    KF_PublicMusic = 13
    KF_PublicPictures = 14
    KF_PublicVideos = 15
    KF_StartMenu = 16
    KF_Startup = 17
    KF_Videos = 18
 End Enum

Public Enum genmLanguage
    ceEnglish = 0
    Current = 1
    Default_Lang = 2
    DefaultLanguage = 3
    emLNG_Default = 4
    English = 5
    English_Canada = 6
    EnglishUSA = 7
    enmLanguageDefault = 8
    ENUM_LANG_USERLANG = 9
    genLanguageDefault = 10
    genmLang_Default = 11
    genmLanguageDefault = 12
    genmLanguageEngine = 13
    genmNoLanguage = 14
    InvalidLanguage = 15
    LANG_DEFAULT = 16
    Language_Null = 17
    Language_Unknown = 18
    Language_US_English = 19
    Lng_Language = 20
    menmLanguage_English = 21
    modlngCurLang = 22
    None = 23
    NOTDEFINED = 24
    NotSet = 25
    PrimaryLanguage = 26
    recENG = 27
    User_Language = 28
    zzmLanguageDefault = 29
 End Enum

Public Enum genmLayoutWidth_Combo
    Medium = 0
 End Enum

Public Enum genmLayoutWidth_Textbox
    Medium = 0
 End Enum

Public Enum genmLicensableProducts
    genmLicensableProduct_FOX = 0
 End Enum

Public Enum genmLicensePoolError
    enmAllPropertiesMatch = 0
    enmPoolError_LicensePathIncorrect = 1
    enmPoolError_PKInUseDifferentServer = 2
    enmPoolError_PKInUseUnexpectedProperty = 3
    LicensePathIncorrect = 4
    LicensePoolIdentical = 5
    LicensingNotConfigured = 6
    NoError = 7
    PoolDomain = 8
    PoolMachine = 9
    PoolNone = 10
    PoolOk = 11
    PoolPath = 12
 End Enum

Public Enum genmLicenseType
    FoxBotMassLicense = 0
    GENM_LICENSETYPE_FOXTROT = 1
    GENM_LICENSETYPE_RPABOT = 2
    GENM_LICENSETYPE_TARGET_ALL = 3
    genmLicenseType_admbot = 4
    genmLicenseType_FoxBot = 5
    genmLicenseType_FTX = 6
    genmLicenseType_MultiAdmin = 7
    genmLicenseTypeLitePlus = 8
    licBASIC = 9
    License_Type_Full = 10
    licFOXBOT = 11
    licUNLIMITED = 12
 End Enum

Public Enum genmListType
    Data = 0
    enmListDefault = 1
    Processes = 2
    Services = 3
    VARIABLE = 4
 End Enum

Public Enum genmListWriteType
    ACCDB = 0
    CSV = 1
    emLWT_ToAccess = 2
    emLWT_ToCSV = 3
    emLWT_ToTXT = 4
    emLWT_ToXLS = 5
    EXCEL = 6
 End Enum

Public Enum genmLockType
    RestartEngine = 0
    Wait = 1
 End Enum

Public Enum genmLogTemplateRequest
    Unknown = 0
 End Enum

Public Enum genmMainFormShowState
    Unknown = 0
 End Enum

Public Enum genmManagerStartupStep
    ActivatingLicense = 0
    ApplyingCountriesPreferences = 1
    AppStartup_Ended = 2
    AuthenticateLicense = 3
    CredentialsForm = 4
    CurrentUserCheck = 5
    DisplayBotGrid = 6
    ExperienceLevel = 7
    FinalStep = 8
    genmFTStartupEndspring = 9
    genmFTStartupGodzilla = 10
    genmManagerStartupStepUpdateAllBotsQueueItems = 11
    GetLoginInfo = 12
    InitializeSplash = 13
    InitializingDiagProcess = 14
    Loading = 15
    LockedHub_Startup = 16
    LockHub_Startup = 17
    LogIn = 18
    ManagerStartupComplete = 19
    SelectExperienceLevel = 20
    SetCurrentDirectory = 21
    sNone = 22
    StartFoxManager = 23
    Starting = 24
    Startup_Embedded = 25
    Startup_Step_Done = 26
    Startup_Step_Logon = 27
    Startup_Step_ShowMsgBoxBlkFeat = 28
    Startup_Step_Users = 29
    startupStepComplete = 30
    STEP0_UNINITIALIZED = 31
    Step1_Splash = 32
    Step2_LoginPage = 33
    Step3_CreateRPB = 34
    Step4_CreateTrigger = 35
    Step5_StartApp = 36
    Step800_Abort = 37
    UnLockedHub_Startup = 38
    UpgradeEnvironment = 39
    UserAccessCheck = 40
 End Enum

Public Enum genmMessageType
    ERR = 0
    INFO = 1
    WARNING = 2
 End Enum

Public Enum genmMgrFrmDiagDetailsType
    Bot = 0
    BotDiagnostics = 1
    Job = 2
    Jobs = 3
    QueueItem = 4
    rpaBot = 5
    rpaJob = 6
    rpaSchedule = 7
    Schedule = 8
 End Enum

Public Enum genmMgrJobType
    AssignedRecords = 0
    BOT = 1
    BotRunner = 2
    ConvertFile = 3
    Data = 4
    DATA_JOB = 5
    Data_Project = 6
    DataJob = 7
    FoxBot = 8
    Fusion = 9
    genmMgrJobTypeData = 10
    genmMgrJobTypeDataJob = 11
    genmMgrJobTypeSolo = 12
    genmMgrJobTypeSoloJob = 13
    Import = 14
    InputOutput = 15
    Job = 16
    jobData = 17
    mgrJobType_Data = 18
    MgrJobTypeBotExec = 19
    MgrJobTypeRecordProcessNoBot = 20
    none = 21
    PackageServer = 22
    Process = 23
    Project = 24
    Routine = 25
    rpaDatabase = 26
    Solo = 27
    SOLO_JOB = 28
    SoloBot = 29
    Team = 30
    Trigger_Project = 31
    venmMgrJobTypeSolo = 32
    workflow = 33
    zzmMgrNone = 34
    zzmMgrSoloJob = 35
 End Enum

Public Enum genmMgrQueueItemRunState
    Aborted = 0
    Cancelled = 1
    COMPLETE = 2
    Completed = 3
    DataEngFinalized = 4
    Dispatched = 5
    [Error] = 6
    Errored = 7
    Fail = 8
    Failed = 9
    Finished = 10
    genmMgrQueueItemRunState_Cancelled = 11
    genmMgrQueueItemRunStateExecuting = 12
    genmMgrQueueItemRunStateFailed = 13
    genmMgrQueueItemRunStateFinished = 14
    genmMgrQueueItemRunStatePaused = 15
    genmMgrQueueItemRunStatePausing = 16
    genmMgrQueueItemRunStateReady = 17
    genmMgrQueueItemRunStateStopped = 18
    genmMgrQueueItemRunStateStopping = 19
    genmMgrQueueItemRunStateUnassigned = 20
    Interrupted = 21
    Is_Completed = 22
    Loaded = 23
    LOADING = 24
    mgrQueueItemRunState_Completed = 25
    mgrQueueItemRunState_NonRecoverableError = 26
    mgrQueueItemRunState_PartialError = 27
    mgrQueueItemRunState_Paused = 28
    mgrQueueItemRunState_Ready = 29
    mgrQueueItemRunState_Running = 30
    mgrQueueItemRunState_Stopped = 31
    MgrQueueItemRunStateCancelled = 32
    MgrQueueItemRunStatePaused = 33
    MgrQueueItemRunStatePending = 34
    MgrQueueItemRunStateRunning = 35
    MgrQueueItemRunStateRunningActive = 36
    MgrQueueItemRunStateRunPaused = 37
    MgrQueueItemRunStateStartFailed = 38
    MgrQueueItemRunStateStopped = 39
    MgrQueueItemRunStateSuspended = 40
    MgrQueueItemRunStateWaitingToRun = 41
    None = 42
    NonRecoverable = 43
    NotScheduled = 44
    Paused = 45
    Pausing = 46
    ProjectCompleted = 47
    Publish = 48
    Queued = 49
    QueueItemAborted = 50
    QueueItemRunState_Error = 51
    QueueItemRunState_Initialized = 52
    QueueItemRunState_New = 53
    QueueItemRunState_Resume = 54
    Ready = 55
    recMgrRun_Preparing = 56
    recMgrRun_Retrying = 57
    recRunning = 58
    Running = 59
    Starting = 60
    Stopped = 61
    StoppedCanBeRestarted = 62
    StoppedWithErrors = 63
    Stopping = 64
    Success = 65
    Unknown = 66
    Wait = 67
    Waiting = 68
    WaitingToRun = 69
 End Enum

Public Enum genmMgrSourceType
    API = 0
    Application_Programming_Interface = 1
    Code = 2
    CodeBuilder = 3
    genmMgrSourceTypeManual = 4
    JobMgr = 5
    Manually = 6
    Manually_Called = 7
    ManualStart = 8
    None = 9
    Schedule = 10
    Scheduled = 11
    Scheduler = 12
    SoloUser = 13
    System = 14
    Trigger = 15
    Triggered_Job = 16
    Triggers = 17
    UNDEFINED = 18
    User = 19
 End Enum

Public Enum genmMgrTimeUnit
    defMgrTimeUnit_Days = 0
    defMgrTimeUnit_Hours = 1
    defMgrTimeUnit_Immediate = 2
    defMgrTimeUnit_Minutes = 3
    genmMgrTimeUnit_Days = 4
    genmMgrTimeUnit_Hours = 5
    genmMgrTimeUnit_Minutes = 6
    genmMgrTimeUnit_Seconds = 7
 End Enum

Public Enum genmMgrTriggerType
    File_Trigger = 0
    genmMgrTriggerTypeIdle = 1
    genmMgrTriggerTypePath = 2
    Idle_Trigger = 3
    ScheduleItem = 4
    Stopped = 5
    TT_File = 6
    TT_Idle = 7
    TT_IdleTask = 8
 End Enum

Public Enum genmMgrView
    Add_Project = 0
    AlertScreen = 1
    All_Bots = 2
    Bot = 3
    Bots = 4
    BotScreen = 5
    BotView = 6
    BotView_BotsRunning = 7
    BotView_BotsScheduled = 8
    BotView_FTMgr = 9
    Credentials = 10
    CredentialScreen = 11
    CredentialView_FTMgr = 12
    Dashboard = 13
    Email_Settings = 14
    enmMgrAll = 15
    enmView_Dashboard_Bots = 16
    Finished = 17
    FTMgr_Hub_QueueItem_Properties = 18
    FTMgrJobs = 19
    genmMgrViewBots = 20
    genmMgrViewCredentials = 21
    genmMgrViewDashboard = 22
    genmMgrViewDispatching = 23
    genmMgrViewExecution = 24
    genmMgrViewHistory = 25
    genmMgrViewJobs = 26
    genmMgrViewQueue = 27
    genmMgrViewQueueItem = 28
    genmMgrViewRunning = 29
    genmMgrViewRunningAndBots = 30
    genmMgrViewSchedule = 31
    genmMgrViewSchedulingPackages = 32
    genmMgrViewTracking = 33
    genmMgrViewTriggers = 34
    genmMgrViewTriggerwLogs = 35
    History = 36
    History_FTMgr = 37
    HistoryScreen = 38
    HistoryView = 39
    Jobs = 40
    Jobs_FTMgr = 41
    JobScreen = 42
    JobView = 43
    mgrView_RunningView = 44
    mgrViewBots = 45
    mgrViewCredentials = 46
    mgrViewDashboard = 47
    mgrViewHistory = 48
    mgrViewJobs = 49
    mgrViewQueueItems = 50
    mgrViewRunning = 51
    mgrViewSchedule = 52
    mgrViewTracking = 53
    mgrViewTrigger = 54
    NotSet = 55
    Queue = 56
    Queue_Item_Workspace = 57
    QueueItemForm = 58
    QueueItems = 59
    QUEUES = 60
    RUNNING = 61
    Running_FTMgr = 62
    RunningQueue = 63
    RunningScreen = 64
    RunningView = 65
    RunningViewDetails = 66
    Schedule = 67
    Schedule_FTMgr = 68
    Schedules = 69
    ScheduleScreen = 70
    ScheduleView = 71
    TileGrid = 72
    Tracking = 73
    Tracking_FTMgr = 74
    TrackingScreen = 75
    Trigger = 76
    Trigger_FTMgr = 77
    Triggers = 78
    TriggerScreen = 79
    TriggersView = 80
    Unassigned = 81
    Unknown = 82
    venmGrpMgrIsFTMgr = 83
 End Enum

Public Enum genmMode
    genmModeNA = 0
    genmModeRun = 1
    genmModeX = 2
    Normal = 3
 End Enum

Public Enum genmMonitorSelection
    genmMonitorSelectionActive = 0
    genmMonitorSelectionAll = 1
 End Enum

Public Enum genmMoveListColumnDirection
    genmMoveListColumnDirectionCustom = 0
    genmMoveListColumnDirectionLeadingEdge = 1
    genmMoveListColumnDirectionLeft = 2
    genmMoveListColumnDirectionRight = 3
    genmMoveListColumnDirectionTrailingEdge = 4
 End Enum

Public Enum genmMoveListRowDirection
    genmMoveListRowDirectionCustom = 0
    genmMoveListRowDirectionDown = 1
    genmMoveListRowDirectionLeadingEdge = 2
    genmMoveListRowDirectionTrailingEdge = 3
    genmMoveListRowDirectionUp = 4
 End Enum

Public Enum genmMsgBoxResult
    OK = 0
 End Enum

Public Enum genmMuteUnmuteType
    genmMute = 0
    genmToggleMuteUnmute = 1
    genmUnmute = 2
 End Enum

Public Enum genmOpenData_Delimiter
    odlmComma = 0
    odlmOtherChar = 1
    odlmPipe = 2
    odlmSemiColon = 3
    odlmSpace = 4
    odlmTab = 5
 End Enum

Public Enum genmOpenDataStartAt
    odrFirst = 0
    odrSpecified = 1
 End Enum

Public Enum genmOpenDataStopAt
    odeLast = 0
    odeLastMinus = 1
    odeSpecified = 2
 End Enum

Public Enum genmOpenListSaveTo
    Unknown = 0
 End Enum

Public Enum genmOperatingSystemBitness
    genmOperatingSystemBitness_64Bit = 0
    genmOperatingSystemBitness_32Bit = 1
 End Enum

Public Enum genmOpMode
    forOpModeTest = 0
    genmOpEDIT = 1
    genmOpMode_Macro = 2
    genmOpModeTarget = 3
    Hidden = 4
    OpMode_Live = 5
 End Enum

Public Enum genmOutputDatabaseType
    FOXEngine = 0
    FOXEngineFile = 1
    genmAccess = 2
    genmFixed = 3
    genmSQLServerADO = 4
    odtAccess = 5
    odtUnknown = 6
    ProjectDatabase = 7
 End Enum

Public Enum genmPingResult
    Failure = 0
    None = 1
    NoResult = 2
    Success = 3
    Unknown = 4
 End Enum

Public Enum genmPingTimeoutUnits
    Milliseconds = 0
    Minutes = 1
    Seconds = 2
 End Enum

Public Enum genmPlayListItemType
    Action_DeleteCredential = 0
 End Enum

Public Enum genmPowerTargetingMode
    None = 0
 End Enum

Public Enum genmPrefDataType
    modDataType_Long = 0
    PrefDataType_Integer = 1
 End Enum

Public Enum genmProduct
    defProd_FoxHub = 0
    enmFoxBot = 1
    enmFTX_ER = 2
    enmFTX_OCR = 3
    enmFTX_Server = 4
    FOXTRAN = 5
    Foxtrot = 6
    FOXTROT_ADMINISTRATOR = 7
    FOXTROT_EXTENDER = 8
    FOXTROT_LEGACY = 9
    FOXTROT_SUITE = 10
    genmProduct_Admin = 11
    genmProduct_FoxBot = 12
    genmProduct_FoxtrotX = 13
    genmProduct_FTX = 14
    genmProduct_Manager = 15
    genmProductEdit = 16
    genmProductHub = 17
    genmProductSemaphore = 18
    Product_FoxHub = 19
 End Enum

Public Enum genmProductVersionUpdate
    enmProductVersionUpdate_MajorUpdateAvailable = 0
    enmProductVersionUpdate_MinorUpdateAvailable = 1
    enmProductVersionUpdate_None = 2
    enmProductVersionUpdate_NoUpdate = 3
    enmProductVersionUpdate_ProductVersionMaintenance = 4
    enmProductVersionUpdate_UnsupportedVersion = 5
 End Enum

Public Enum genmProjectAlreadyConvertedNoticeResponse
    Cancel = 0
    ConvertAnother = 1
    OpenOldBotflow = 2
    zzmFileAlreadyConvetedYesNoCancel = 3
    zzmFileAlreadyConvetedYesNoOK = 4
    zzmFileAlreadyConvetedYesNoRetry = 5
 End Enum

Public Enum genmProjectReadType
    ProjectFileFSP = 0
    zzmProjectTypeFSP = 1
 End Enum

Public Enum genmPropertyDataType
    prpString = 0
 End Enum

Public Enum genmPropertyType
    prpCustom = 0
 End Enum

Public Enum genmQueryListAndOr
    genmQueryListAndOr_AND = 0
 End Enum

Public Enum genmQueryListColumn
    genmQueryListColumn_AllColumns = 0
    genmQueryListColumn_String = 1
 End Enum

Public Enum genmQueryListRule
    genmQueryListRule_BeginsWith = 0
    genmQueryListRule_Blank = 1
    genmQueryListRule_Contains = 2
    genmQueryListRule_DoesNotBeginWith = 3
    genmQueryListRule_DoesNotContain = 4
    genmQueryListRule_DoesNotEndWith = 5
    genmQueryListRule_EndsWith = 6
    genmQueryListRule_GreaterThan = 7
    genmQueryListRule_GreaterThanOrEqualTo = 8
    genmQueryListRule_Is = 9
    genmQueryListRule_IsNot = 10
    genmQueryListRule_LessThan = 11
    genmQueryListRule_LessThanOrEqualTo = 12
    genmQueryListRule_NotBlank = 13
 End Enum

Public Enum genmQueryType
    qtSelectFromQuery = 0
    qtSelectSpecificRecords = 1
    qtUndefined = 2
    qtUseQueryBuilder = 3
 End Enum

Public Enum genmRegularExpressionMethod
    genmRegularExpressionMethodMatch = 0
    genmRegularExpressionMethodReplace = 1
 End Enum

Public Enum genmRegularExpressionMethodSub
    genmRegularExpressionMethodSubCount = 0
    genmRegularExpressionMethodSubFirst = 1
    genmRegularExpressionMethodSubLast = 2
    genmRegularExpressionMethodSubListAll = 3
    genmRegularExpressionMethodSubValueNumber = 4
 End Enum

Public Enum genmRegularExpressionSaveTo
    genmRegularExpressionSaveToList = 0
    genmRegularExpressionSaveToListColumn = 1
    genmRegularExpressionSaveToListRow = 2
    genmRegularExpressionSaveToVariable = 3
 End Enum

Public Enum genmRemoveListDuplicatesColumn
    genmRemoveListDuplicatesColumnsAll = 0
    genmRemoveListDuplicatesColumnsColumn = 1
 End Enum

Public Enum genmReportType
    emRT_Unknown = 0
    gintREPORTTYPE_BOTFLOW = 1
    gintREPORTTYPE_CONNECTION = 2
    gintREPORTTYPE_CREDENTIAL = 3
    gintREPORTTYPE_DICTIONARY = 4
    gintREPORTTYPE_LIST = 5
    gintREPORTTYPE_LOG = 6
    gintREPORTTYPE_TASK = 7
    gintREPORTTYPE_VARIABLE = 8
    LatestResults = 9
    ParameterReport = 10
 End Enum

Public Enum genmResponseCodes
    genmCSPWaiting = 0
 End Enum

Public Enum genmRESTAccept
    genmRESTAccept_ApplicationsXWWWFormUrlEncoded = 0
    genmRESTAccept_Custom = 1
    genmRESTAccept_HTML = 2
    genmRESTAccept_JSON = 3
    genmRESTAccept_TextPlain = 4
    genmRESTAccept_TEXTXML = 5
    genmRESTAccept_XML = 6
 End Enum

Public Enum genmRESTAuthentication
    Basic = 0
    Bearer = 1
 End Enum

Public Enum genmRESTContentType
    genmRESTContentType_ApplicationsXWWWFormUrlEncoded = 0
    genmRESTContentType_Custom = 1
    genmRESTContentType_HTML = 2
    genmRESTContentType_JSON = 3
    genmRESTContentType_TextPlain = 4
    genmRESTContentType_TEXTXML = 5
    genmRESTContentType_XML = 6
 End Enum

Public Enum genmRESTEncoding
    genmRESTEncoding_ASCII = 0
    genmRESTEncoding_Custom = 1
    genmRESTEncoding_Default = 2
    genmRESTEncoding_Unicode = 3
    genmRESTEncoding_UTF32 = 4
    genmRESTEncoding_UTF7 = 5
    genmRESTEncoding_UTF8 = 6
 End Enum

Public Enum genmRESTMethod
    genmRESTMethod_GET = 0
 End Enum

Public Enum genmRESTSaveTo
    genmRESTSaveTo_FileName = 0
    genmRESTSaveTo_Variable = 1
 End Enum

Public Enum genmRowVerticalAlignment
    ROW_MIDDLE_ALIGNED = 0
    ROW_TOP_ALIGNED = 1
 End Enum

Public Enum genmRunRepeatOpt
    genmRunRepeatHub = 0
 End Enum

Public Enum genmRunState
    CancelNow = 0
    DESIGNMODE = 1
    emRS_Stopped = 2
    enmRunState_Script_Running = 3
    Executing_stop = 4
    genmRSStop = 5
    genmRunStateAborting = 6
    genmRunStatePaused = 7
    genmRunStateRunning = 8
    IDLE = 9
    KILL_RUN = 10
    Pause = 11
    Paused = 12
    RestartingEngine = 13
    rsImportPause = 14
    rsRun = 15
    rsStop = 16
    rstRunning = 17
    Run = 18
    Running = 19
    SoloJob = 20
    Started = 21
    Stopped = 22
 End Enum

Public Enum genmRunWorkflowFieldCollectionType
    iGRPRWC_FILES = 0
 End Enum

Public Enum genmSaveList_FileType
    emST_Access = 0
    emST_CSV = 1
    emST_Excel = 2
    emST_Text = 3
    emST_Variable = 4
 End Enum

Public Enum genmScheduleEndType
    EndDate = 0
    Manual = 1
    NoEndDate = 2
    NumberOfIterations = 3
    NumberOfRuns = 4
    ScheduledDate = 5
 End Enum

Public Enum genmScheduleItemType
    Job = 0
 End Enum

Public Enum genmScheduleRecurrenceRule
    Days = 0
    Hours = 1
    Minutes = 2
    NONE = 3
    Once = 4
    Weekdays = 5
    Weeks = 6
 End Enum

Public Enum genmScheduleType
    BatcheFile = 0
    ConditionBased = 1
    Once = 2
    OneTime = 3
    Recurring = 4
    RecurringOnce = 5
    venmSchdContinuous = 6
    venmSchdNumOfRuns = 7
    venmSchdOnce = 8
    venmSchdRecurring = 9
 End Enum

Public Enum genmServiceTransactionEventType
    ClientRequest_CheckServiceAlive = 0
    StartBot = 1
 End Enum

Public Enum genmSessionStatus
    genmSessionStatusPaused = 0
    genmSessionStatusRunning = 1
    genmSessionStatusStopped = 2
    genmSessionStatusTargeting = 3
    sesSTATUS_DISCONNECTED = 4
 End Enum

Public Enum genmSOAPAccept
    genmSOAPAcceptCustom = 0
    genmSOAPAcceptHTML = 1
    genmSOAPAcceptJSON = 2
    genmSOAPAcceptNone = 3
    genmSOAPAcceptOmitted = 4
    genmSOAPAcceptTextXML = 5
    genmSOAPAcceptXML = 6
 End Enum

Public Enum genmSOAPAuthentication
    genmSOAPAuthenticationBasic = 0
    genmSOAPAuthenticationOauth = 1
 End Enum

Public Enum genmSOAPContentType
    genmSOAPContentTypeCustom = 0
    genmSOAPContentTypeHTML = 1
    genmSOAPContentTypeJSON = 2
    genmSOAPContentTypeNone = 3
    genmSOAPContentTypeOmitted = 4
    genmSOAPContentTypeTextXML = 5
    genmSOAPContentTypeXML = 6
 End Enum

Public Enum genmSOAPEncoding
    genmSOAPEncodingASCII = 0
    genmSOAPEncodingCustom = 1
    genmSOAPEncodingDefault = 2
    genmSOAPEncodingUnicode = 3
    genmSOAPEncodingUTF32 = 4
    genmSOAPEncodingUTF7 = 5
    genmSOAPEncodingUTF8 = 6
 End Enum

Public Enum genmSOAPSaveTo
    genmSOAPSaveToFile = 0
    genmSOAPSaveToVariable = 1
 End Enum

Public Enum genmSortListComparisonType
    NumericDate = 0
 End Enum

Public Enum genmSortListSortMode
    Unknown = 0
 End Enum

Public Enum genmSortOrder
    Ascending = 0
    AscendingOrder = 1
    DESC = 2
    Sort_ASC = 3
    Sort_Ascending = 4
    TopToBottom = 5
    Undefined = 6
 End Enum

Public Enum genmSounds
    Unknown = 0
 End Enum

Public Enum genmSpecialItems
    T_Hub_CreateDate = 0
    T_Hub_JobID = 1
    T_Hub_Nickname = 2
    T_Hub_QueueItemID = 3
    T_Hub_StartDate = 4
    T_Hub_TriggerFilepath = 5
 End Enum

Public Enum genmSpecialItemsCategory
    emSIC_None = 0
 End Enum

Public Enum genmSQLAuthenticationType
    Unknown = 0
 End Enum

Public Enum genmSQLServerType
    enmSQLSTMySql = 0
    MySQL = 1
 End Enum

Public Enum genmStackType
    ErrorTaskStack = 0
    genmStackTypeError = 1
    genmStackTypeNormal = 2
    TaskListStack = 3
 End Enum

Public Enum genmStartupStep
    genmStartBeginLoadFinish = 0
 End Enum

Public Enum genmStayOnTopPreference
    genmStayOnTopNever = 0
    genmStayOnTopOnlyWhileRunning = 1
 End Enum

Public Enum genmSubtractListColumn
    genmSubtractListColumnAllPopulated = 0
    genmSubtractListColumnCustomColumn = 1
 End Enum

Public Enum genmTaggedRecordType
    All = 0
    eAllRecords = 1
    ftagTaggedRecords = 2
    ftagUntaggedRecords = 3
    LoggedOnly = 4
    UnloggedOnly = 5
 End Enum

Public Enum genmTargetRecord
    enmTargetRecord_AllRecords = 0
    enmTargetRecord_CurrentRecord = 1
    enmTargetRecord_ExactRecord = 2
    enmTargetRecord_MarkRecords = 3
    enmTargetRecord_NextRecord = 4
    enmTargetRecord_PreviousRecord = 5
 End Enum

Public Enum genmTaskType
    enmTaskNormal = 0
    ERROR_1 = 1
    genmTaskTypeErrorTask = 2
    gintTASKTYPE_EXTERNAL = 3
    gintTASKTYPE_STARTTASK = 4
    taskNormal = 5
    taskStandard = 6
    taskSub = 7
    zzmOnStartup = 8
 End Enum

Public Enum genmTechnology
    actAS400 = 0
    actEmail = 1
    actExcel = 2
    actPDF = 3
    ceTechExcel = 4
    ceTechHLLAPI = 5
    genm_Emulator = 6
    genm_Excel = 7
    genm_FTP = 8
    genm_NWC = 9
    genm_PDF = 10
    genm_Slack = 11
    gentSQL = 12
 End Enum

Public Enum genmTiming
    [Default] = 0
    ExecuteImmediately = 1
    FOX_UIA_NOWAIT = 2
    FOX_UIA_UNTILFOUND = 3
    FOX_UIA_WAITTIME = 4
    Timeout = 5
    TIMING_CUSTOM = 6
    TIMING_IMMEDIATE = 7
    TIMING_INDEFINITE = 8
    TIMING_NOWAIT = 9
    tmCustomTime = 10
    tmDefault = 11
    tmNonTimeout = 12
    tmTillSuccess = 13
    tmUndefined = 14
    WaitForever = 15
 End Enum

Public Enum genmTokenFunctionConst
    DatabasePrefix = 0
    Semicolon = 1
    VariablePrefix = 2
 End Enum

Public Enum genmTokenType
    DatabaseField = 0
    emTT_DatabaseField = 1
    emTT_Variable = 2
    Genm_TokenType_Field = 3
    Genm_TokenType_Variable = 4
    Variable = 5
 End Enum

Public Enum genmTraceElapsedTime
    meOff = 0
 End Enum

Public Enum genmTraceLineColor
    AdminLevel = 0
    Begin = 1
    Black = 2
    BlackOnWhite = 3
    blkEntryExit = 4
    blkError = 5
    Blue = 6
    ceTraceBlack = 7
    ceTraceRed = 8
    clrDefault = 9
    clrError = 10
    clrNormal = 11
    clrRed = 12
    Cyan = 13
    DarkBlue = 14
    DarkRed = 15
    [Default] = 16
    DEFAULT_COLOR = 17
    defaultColor = 18
    eBlack = 19
    emTLC_Black = 20
    emTLC_Red = 21
    enmColorDefault = 22
    enmColorError = 23
    enmColorWarning = 24
    enmTLC_Error = 25
    enmTLC_Normal = 26
    enmTraceBlack = 27
    enmTraceLineColor_Red = 28
    enmTraceRed = 29
    enmTraceYellow = 30
    eRed = 31
    [Error] = 32
    ERROR_COLOR = 33
    ErrorText = 34
    eTraceLineBlack = 35
    eTraceLineRed = 36
    Faulted = 37
    FORCE_RED = 38
    ftcError = 39
    generic = 40
    genmTLC_Default = 41
    genmTLC_Error = 42
    genmTraceLineColor_Black = 43
    genmTraceLineColor_Error = 44
    genmTraceLineColor_Excluded = 45
    genmTraceLineColor_Magenta = 46
    genmTraceLineColor_Red = 47
    genmTraceLineColorBlack = 48
    genmTraceLineColorDefault = 49
    genmTraceLineColorError = 50
    genmTraceLineColorNormal = 51
    genmTraceLineColorRed = 52
    gintTraceLineColor_Default = 53
    gintTRACELINECOLOR_RED = 54
    gintTraceLineColorError = 55
    gintTraceLineColorException = 56
    gintTraceLineColorFailed = 57
    gintTraceLineColorNormal = 58
    Gray = 59
    Info = 60
    LevelFour = 61
    LightRed = 62
    LineColor_Black = 63
    meDefault = 64
    mediumRed = 65
    meGrayBackground = 66
    menmTraceLineColor_Red = 67
    meRed = 68
    MM_TRACELINECOLOR_ERROR = 69
    mtlcRegular = 70
    None = 71
    Normal = 72
    Normal_GrayOnWhite = 73
    Null = 74
    Orange = 75
    recBlack = 76
    recBlue = 77
    Red = 78
    RedBrush = 79
    RedOnWhite = 80
    tlcError = 81
    tlcNormal = 82
    tlcRed = 83
    Trace_Black = 84
    Trace_Red = 85
    TraceErrSQLErr = 86
    TraceLine_Error = 87
    TraceLine_NA = 88
    TraceLineColor_Highlight = 89
    TraceLineColor_Normal = 90
    traceLineColorBlack = 91
    traceLineColorRed = 92
    TraceSubItemColor = 93
    TraceTopItemColor = 94
    TRC_EXCL_COLOR = 95
 End Enum

Public Enum genmTraceLineType
    genmTraceLineAlways = 0
 End Enum

Public Enum genmTraceProcessType
    meDefault = 0
    mePubliclyExposed = 1
 End Enum

Public Enum genmTriggerItemRunState
    Armed = 0
    Disabled = 1
    ITRS_NotStarted = 2
    ITRS_Started = 3
    Paused = 4
    Started = 5
    Stopped = 6
    TriggerItemCompleted = 7
    TriggerItemNotExecuted = 8
    TriggerItemRunStatePending = 9
 End Enum

Public Enum genmTriggerJobRunState
    Idle = 0
    Is_InProgress = 1
    JRS_InProgress = 2
    JRS_NotStarted = 3
    JRS_TriggerJobCompleted = 4
    JRS_Unknown = 5
 End Enum

Public Enum genmUndoItemType
    ciUndoItemAddExcelConnection = 0
    ciUndoItemAddMultipleExcelConnections = 1
    ciUndoItemDeleteEmulatorConnection = 2
    ciUndoItemDeleteExcelConnection = 3
    ciUndoItemEditEmulatorConnection = 4
    ciUndoItemEditExcelConnection = 5
    eAddMultipleSlackConnections = 6
    eAddMultipleSQLConnections = 7
    eAddSQLConnection = 8
    eDeleteSlackConnection = 9
    eDeleteSQLConnection = 10
    eEditSlackConnection = 11
    eEditSQLConnection = 12
    eitFileTemplateDelete = 13
    eitFileTemplateInsert = 14
    eitFileTemplateUpdate = 15
    eitFtpConnectionDelete = 16
    eitFtpConnectionInsert = 17
    eitFtpConnectionUpdate = 18
    eitLookupListInsert = 19
    enmTasksAdd = 20
    enmTasksAddMultiple = 21
    enmTasksDelete = 22
    enmTasksDeleteMultiple = 23
    enmTasksEdit = 24
    enmTasksSetAfterTask = 25
    genmUndoAction = 26
    genmUndoBookmark = 27
    genmUndoDisable = 28
    genmUndoItem_Actions_Change_Emulator_Connection = 29
    genmUndoItem_Actions_Change_Excel_Connection = 30
    genmUndoItem_Actions_Change_FTP_Connection = 31
    genmUndoItem_Actions_Change_NWC_Connection = 32
    genmUndoItem_Actions_Change_PDF_Connection = 33
    genmUndoItem_Actions_Change_Slack_Connection = 34
    genmUndoItemActionBreakpoint = 35
    genmUndoItemActionColor = 36
    genmUndoItemActionDelete = 37
    genmUndoItemActionLock = 38
    genmUndoItemType_AddDeploymentButton = 39
    genmUndoItemType_DeleteDeploymentButton = 40
    genmUndoItemType_EditDeploymentButton = 41
    genmUndoItemTypeAddMultipleVariables = 42
    genmUndoItemTypeAddVariable = 43
    genmUndoItemTypeEditGeneralNotes = 44
    genmUndoItemTypeEditProjectProperties = 45
    genmUndoItemTypeLookupListDelete = 46
    genmUndoItemTypeLookupListEdit = 47
    genmUndoItemTypeNWCConnectionAdd = 48
    genmUndoItemTypeNWCConnectionAddMultiple = 49
    genmUndoItemTypeNWCConnectionDelete = 50
    genmUndoItemTypeNWCConnectionEdit = 51
    genmUndoItemTypeSetBeforeTask = 52
    genmUndoItemTypeSetStartupTask = 53
    genmUndoLinkedProjAdd = 54
    genmUndoLinkedProjDelete = 55
    genmUndoLinkedProjEdit = 56
    genmUndoMoveActions = 57
    genmUndoVarClearMany = 58
    genmUndoVarDeleteMany = 59
    genmUndoVarEdit = 60
    genuitClearAllBookmarks = 61
    genuitClearAllBreakpoints = 62
    genuitIgnoreBreakpoints = 63
    genuitImport = 64
    genuitSQLConnectionQuickEdit = 65
    gintUndoEmailAccountAdd = 66
    gintUndoEmailAccountAddMultiple = 67
    gintUndoEmailAccountDelete = 68
    gintUndoEmailAccountEdit = 69
    gintUndoEmulatorAddConnection = 70
    gintUndoEmulatorAddMultipleConnections = 71
    itmAction = 72
    itmEmailConnectionQuickEdit = 73
    PasswordAdd = 74
    PasswordDelete = 75
    PasswordEdit = 76
    PdfConnectionAdd = 77
    PdfConnectionDelete = 78
    PdfConnectionEdit = 79
    SlackConnectionAdd = 80
 End Enum

Public Enum genmUserAccessLevel
    Unknown = 0
 End Enum

Public Enum genmVariableActionRequest
    Unknown = 0
 End Enum

Public Enum genmVariableDataType
    [BOOLEAN] = 0
    genmVariableDataTypeDate = 1
    genmVariableDataTypeDouble = 2
    genmVariableDataTypeInt = 3
    genmVariableDataTypeLong = 4
    gintVTypeBoolean = 5
    gintVTypeByte = 6
    gintVTypeDate = 7
    gintVTypeDecimal = 8
    gintVTypeNumber = 9
    gintVTypeShort = 10
    gintVTypeSingle = 11
    gintVTypeText = 12
 End Enum

Public Enum genmVBNETMethod
    vbnetExecuteFromFile = 0
    vbnetUndefined = 1
 End Enum

Public Enum genmVersionComparison
    enmFirstVersionLowerThanSecond = 0
    enmVersionLess = 1
    enmVersionNewer_EqualTo = 2
 End Enum

Public Enum genmVersionOperator
    GreaterThanOrEqualTo = 0
 End Enum

Public Enum genmViewCenterView
    enmViewSQLConnections = 0
    enmViewTasks = 1
    eSes_CredentialsCenWind = 2
    eViewSlackConnections = 3
    eViewSQLConnections = 4
    ExcelConnectionsView = 5
    FileTemplatesView = 6
    FtpConnectionsView = 7
    genmVIEWCENTERLinkedProjects = 8
    genmVIEWCENTERVariables = 9
    genmViewCenterView_Panels_Deployment = 10
    genmViewCenterView_Rule_RulesNode = 11
    genmViewCenterView_Task = 12
    genmViewCenterViewProjectPanel = 13
    genmViewCenterViewVariables = 14
    genmViewEmulatorConnection = 15
    genmViewExcelConnection = 16
    genmViewid_ActionGrid = 17
    genmViewid_LinkedProjectsGrid = 18
    genmViewTaskView = 19
    genmvwCredentials = 20
    genmvwEmailAccounts = 21
    genmvwEmulatorConnections = 22
    genmvwExcelConnections = 23
    genmvwFileTemplates = 24
    genmvwFTPConnections = 25
    genmvwLookupLists = 26
    genmvwNWCConnections = 27
    genmvwPdfConnections = 28
    genmvwSlackConnections = 29
    genmvwSQLConnections = 30
    genmvwTasksView = 31
    genmvwVariables = 32
    gintViewEmailSenderAccounts = 33
    gintViewEmulatorConnections = 34
    LookupListsView = 35
    NWCConnectionsView = 36
    ViewCredentials = 37
    ViewPdfConnections = 38
    ViewSlackConnections = 39
    viewSQLConnections = 40
    viewVariables = 41
    vk_Workstation = 42
 End Enum

Public Enum genmViewCenterViewFTMgr
    Bot = 0
    Bots = 1
    Functions = 2
    genmViewCenterViewFTMgr_None = 3
    GRID_BOTS = 4
    GRID_JOBS = 5
    GRID_SCHEDULE_ITEMS = 6
    ItemsView_FTMgr_Bots = 7
    ItemsView_FTMgr_Jobs = 8
    Job = 9
    Jobs = 10
    ScheduleItem = 11
    ScheduleItems = 12
    vbots = 13
    venmViewIsJob = 14
    venmViewIsScheduleItem = 15
    vjobs = 16
 End Enum

Public Enum genmVolumeLevel
    vlDecrease = 0
    vlExactLevel = 1
    vlHigh = 2
    vlHighest = 3
    vlIncrease = 4
    vlLow = 5
    vlLowest = 6
    vlMedium = 7
    vlNone = 8
 End Enum

Public Enum genmWaitForDriveWaitFor
    AppearDialog = 0
    DisappearDialog = 1
 End Enum

Public Enum genmWaitForPingTimeoutUnits
    Milliseconds = 0
    Minutes = 1
    Seconds = 2
 End Enum

Public Enum genmWaitForPingWaitFor
    NetworkInterfaceDownThenUp = 0
    NetworkInterfaceUpThenDown = 1
 End Enum

Public Enum genmWaitForProcessWaitFor
    KILL = 0
    START = 1
 End Enum

Public Enum genmWaitForServiceWaitFor
    START = 0
    [STOP] = 1
 End Enum

Public Enum genmWin32Error_Lib_UnZip
    CustomError1 = 0
    CustomError2 = 1
    FileNotExtract = 2
    FileNotFound = 3
    InvalidPath = 4
    Success = 5
    UnableToLoad = 6
 End Enum

Public Enum genmWindowsUser
    BotUser_Action = 0
    BotUser_Owner = 1
    CORP_Service = 2
    CORP_User = 3
    enmWU_UNKNOWN = 4
    menmWindowsUser_Active = 5
    menmWindowsUser_Exact = 6
    NONE = 7
    Robot = 8
    SPECIFY_USER = 9
 End Enum

Public Enum genmZipDuplicatesMode
    Unknown = 0
 End Enum

Public Enum menmStartupStep
    enmStep_BroadcastMsg = 0
    enmStep_Exit = 1
    ErrorOccured = 2
    failedPPLicFileOpen = 3
    OFFLINE_LIMIT_IS_EXCEEDED = 4
    ShowBroadcastMessage = 5
    SS_ActivateProduct = 6
    ssNone = 7
 End Enum

#End Region
